' Looks up one stored account record for each of five cloud providers from a LiteDB database file
' at dbPath, as part of SingleClient's implementation of ISingle. Every method has the same shape:
' inside one selection case it opens the database, takes the collection named after the matching
' CloudsEnum member, and picks one document according to the SingleWith mode passed in. The modes
' select by the _TheDefaultMark field, by the first logged-in record, by first or last position,
' or by a smart fallback chain of logged-in, then pro, then first. No connection is kept between
' calls, so each call reads the file afresh. LiteDB failures reach callers as a plain Exception
' that carries only the message.
Imports CloudsLoginAPI.Enums
Imports CloudsLoginAPI.Model

Partial Public Class SingleClient
    Implements ISingle
#Region "SingleOverride"

    ''' <summary>
    ''' Returns one MediaFire record chosen by WithA. TheDefaultMark is read only in the
    ''' WithTheDefaultMark mode and is ignored otherwise. A WithA value that matches no case leaves
    ''' the Select without a Return, so the function yields Nothing.
    ''' </summary>
    Public Function MediaFire(WithA As SingleWith, Optional TheDefaultMark As String = Nothing) As MediaFire Implements ISingle.MediaFire
        Try
            Select Case WithA
                Case SingleWith.WithTheDefaultMark
                    ' The Using block disposes the database as soon as the case returns, so the
                    ' file is opened and closed once per call. The returned value is a
                    ' deserialized document object, not a live handle into the file.
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        ' The collection name is the enum member's name, here "MediaFire", so each
                        ' provider's records live in their own collection.
                        Dim col As LiteDB.LiteCollection(Of Model.MediaFire) = db.GetCollection(Of Model.MediaFire)(CloudsEnum.MediaFire.ToString)
                        ' FindOne gives one document whose stored _TheDefaultMark equals the
                        ' argument, or Nothing when none matches. If several documents share the
                        ' mark, only one of them comes back.
                        Return col.FindOne(LiteDB.Query.EQ("_TheDefaultMark", TheDefaultMark))
                    End Using
                Case SingleWith.WithLogin

                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col As LiteDB.LiteCollection(Of Model.MediaFire) = db.GetCollection(Of Model.MediaFire)(CloudsEnum.MediaFire.ToString)
                        Dim results = col.FindAll()
                        ' With zero documents the filter below would also yield Nothing, so this
                        ' early return does not change the result.
                        If results.Count.Equals(0) Then
                            Return Nothing
                        Else
                            ' Picks the first document whose LoginStatus is True, in enumeration
                            ' order. If no account is logged in, the result is Nothing and nothing
                            ' else is tried.
                            Return results.Where(Function(q) q.LoginStatus = True).FirstOrDefault
                        End If
                    End Using

                Case Enums.SingleWith.WithFirst
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col As LiteDB.LiteCollection(Of Model.MediaFire) = db.GetCollection(Of Model.MediaFire)(CloudsEnum.MediaFire.ToString)
                        ' First and last follow the order in which FindAll yields documents. Both
                        ' give Nothing for an empty collection.
                        Return col.FindAll.FirstOrDefault
                    End Using
                Case Enums.SingleWith.WithLast
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col As LiteDB.LiteCollection(Of Model.MediaFire) = db.GetCollection(Of Model.MediaFire)(CloudsEnum.MediaFire.ToString)
                        Return col.FindAll.LastOrDefault
                    End Using
                Case Enums.SingleWith.WithSmart
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col As LiteDB.LiteCollection(Of Model.MediaFire) = db.GetCollection(Of Model.MediaFire)(CloudsEnum.MediaFire.ToString)
                        Dim results = col.FindAll()
                        ' This check guarantees at least one document below, so the final fallback
                        ' always has an element to return.
                        If results.Count.Equals(0) Then
                            Return Nothing
                        End If
                        ' First priority is the first logged-in account, whether or not it is pro.
                        Dim proresults As Model.MediaFire = results.Where(Function(q) q.LoginStatus = True).FirstOrDefault
                        If proresults Is Nothing Then
                            ' Second priority, reached only when nobody is logged in, is the first
                            ' account flagged IsPro.
                            Dim proresults2 As Model.MediaFire = results.Where(Function(q) q.IsPro = True).FirstOrDefault
                            If proresults2 Is Nothing Then
                                ' The last resort is the first document. Example: with A (not
                                ' logged in, not pro), B (pro) and C (logged in), C is returned;
                                ' without C, B is returned; with only A, A is returned.
                                Return results.ElementAtOrDefault(0)
                            End If
                            Return proresults2
                        End If
                        Return proresults
                    End Using

            End Select


        Catch ex As LiteDB.LiteException
            ' Only the message is kept, and the new Exception has no inner exception. Callers
            ' therefore cannot catch LiteException or see its original type and stack. Exceptions
            ' that are not LiteException pass through unchanged.
            Throw New Exception(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors MediaFire step for step but reads the "UploadMagnet" collection. A change to the
    ''' selection rules in one method has to be repeated in every provider method to keep them
    ''' consistent.
    ''' </summary>
    Public Function UploadMagnet(WithA As SingleWith, Optional TheDefaultMark As String = Nothing) As UploadMagnet Implements ISingle.UploadMagnet
        Try
            Select Case WithA
                Case SingleWith.WithTheDefaultMark
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col As LiteDB.LiteCollection(Of Model.UploadMagnet) = db.GetCollection(Of Model.UploadMagnet)(CloudsEnum.UploadMagnet.ToString)
                        ' Matching relies on documents storing a field under the exact name
                        ' _TheDefaultMark. Documents that lack that field never match.
                        Return col.FindOne(LiteDB.Query.EQ("_TheDefaultMark", TheDefaultMark))
                    End Using
                Case SingleWith.WithLogin

                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col As LiteDB.LiteCollection(Of Model.UploadMagnet) = db.GetCollection(Of Model.UploadMagnet)(CloudsEnum.UploadMagnet.ToString)
                        Dim results = col.FindAll()
                        If results.Count.Equals(0) Then
                            Return Nothing
                        Else
                            Return results.Where(Function(q) q.LoginStatus = True).FirstOrDefault
                        End If
                    End Using

                Case Enums.SingleWith.WithFirst
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col As LiteDB.LiteCollection(Of Model.UploadMagnet) = db.GetCollection(Of Model.UploadMagnet)(CloudsEnum.UploadMagnet.ToString)
                        Return col.FindAll.FirstOrDefault
                    End Using
                Case Enums.SingleWith.WithLast
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col As LiteDB.LiteCollection(Of Model.UploadMagnet) = db.GetCollection(Of Model.UploadMagnet)(CloudsEnum.UploadMagnet.ToString)
                        Return col.FindAll.LastOrDefault
                    End Using
                Case Enums.SingleWith.WithSmart
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col As LiteDB.LiteCollection(Of Model.UploadMagnet) = db.GetCollection(Of Model.UploadMagnet)(CloudsEnum.UploadMagnet.ToString)
                        ' The same results sequence is used for the count and for each filter, so
                        ' it is walked more than once while the database is still open.
                        Dim results = col.FindAll()
                        If results.Count.Equals(0) Then
                            Return Nothing
                        End If
                        ' Uses the same logged-in, then pro, then first order as MediaFire. For
                        ' example, two pro accounts and no login give the pro account that is
                        ' enumerated first.
                        Dim proresults As Model.UploadMagnet = results.Where(Function(q) q.LoginStatus = True).FirstOrDefault
                        If proresults Is Nothing Then
                            Dim proresults2 As Model.UploadMagnet = results.Where(Function(q) q.IsPro = True).FirstOrDefault
                            If proresults2 Is Nothing Then
                                Return results.ElementAtOrDefault(0)
                            End If
                            Return proresults2
                        End If
                        Return proresults
                    End Using

            End Select


        Catch ex As LiteDB.LiteException
            ' The Using block sits inside the Try. A LiteException raised while opening the file,
            ' querying or disposing the database is therefore converted in the same way.
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same lookup modes to Dracoon records in the "Dracoon" collection.
    ''' </summary>
    Public Function Dracoon(WithA As SingleWith, Optional TheDefaultMark As String = Nothing) As Dracoon Implements ISingle.Dracoon
        Try
            Select Case WithA
                Case SingleWith.WithTheDefaultMark
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col As LiteDB.LiteCollection(Of Model.Dracoon) = db.GetCollection(Of Model.Dracoon)(CloudsEnum.Dracoon.ToString)
                        Return col.FindOne(LiteDB.Query.EQ("_TheDefaultMark", TheDefaultMark))
                    End Using
                Case SingleWith.WithLogin

                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col As LiteDB.LiteCollection(Of Model.Dracoon) = db.GetCollection(Of Model.Dracoon)(CloudsEnum.Dracoon.ToString)
                        Dim results = col.FindAll()
                        If results.Count.Equals(0) Then
                            Return Nothing
                        Else
                            ' Unlike WithSmart, this mode has no fallback. Nothing means either
                            ' the collection is empty or no record has LoginStatus True.
                            Return results.Where(Function(q) q.LoginStatus = True).FirstOrDefault
                        End If
                    End Using

                Case Enums.SingleWith.WithFirst
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col As LiteDB.LiteCollection(Of Model.Dracoon) = db.GetCollection(Of Model.Dracoon)(CloudsEnum.Dracoon.ToString)
                        ' WithFirst can return a record that is neither logged in nor pro.
                        ' WithSmart is the mode that prefers a logged-in or pro account.
                        Return col.FindAll.FirstOrDefault
                    End Using
                Case Enums.SingleWith.WithLast
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col As LiteDB.LiteCollection(Of Model.Dracoon) = db.GetCollection(Of Model.Dracoon)(CloudsEnum.Dracoon.ToString)
                        Return col.FindAll.LastOrDefault
                    End Using
                Case Enums.SingleWith.WithSmart
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col As LiteDB.LiteCollection(Of Model.Dracoon) = db.GetCollection(Of Model.Dracoon)(CloudsEnum.Dracoon.ToString)
                        Dim results = col.FindAll()
                        If results.Count.Equals(0) Then
                            Return Nothing
                        End If
                        ' A logged-in account wins here even when it is not pro and another record
                        ' is.
                        Dim proresults As Model.Dracoon = results.Where(Function(q) q.LoginStatus = True).FirstOrDefault
                        If proresults Is Nothing Then
                            Dim proresults2 As Model.Dracoon = results.Where(Function(q) q.IsPro = True).FirstOrDefault
                            If proresults2 Is Nothing Then
                                Return results.ElementAtOrDefault(0)
                            End If
                            Return proresults2
                        End If
                        Return proresults
                    End Using

            End Select


        Catch ex As LiteDB.LiteException
            Throw New Exception(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the same lookup modes to AllwayCloud records in the "AllwayCloud" collection.
    ''' </summary>
    Public Function AllwayCloud(WithA As SingleWith, Optional TheDefaultMark As String = Nothing) As AllwayCloud Implements ISingle.AllwayCloud
        Try
            Select Case WithA
                Case SingleWith.WithTheDefaultMark
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col As LiteDB.LiteCollection(Of Model.AllwayCloud) = db.GetCollection(Of Model.AllwayCloud)(CloudsEnum.AllwayCloud.ToString)
                        ' When TheDefaultMark is omitted it defaults to Nothing, and only this
                        ' case ever reads it.
                        Return col.FindOne(LiteDB.Query.EQ("_TheDefaultMark", TheDefaultMark))
                    End Using
                Case SingleWith.WithLogin

                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col As LiteDB.LiteCollection(Of Model.AllwayCloud) = db.GetCollection(Of Model.AllwayCloud)(CloudsEnum.AllwayCloud.ToString)
                        Dim results = col.FindAll()
                        If results.Count.Equals(0) Then
                            Return Nothing
                        Else
                            ' Only documents with LoginStatus True are considered. The remaining
                            ' documents are filtered out rather than ranked.
                            Return results.Where(Function(q) q.LoginStatus = True).FirstOrDefault
                        End If
                    End Using

                Case Enums.SingleWith.WithFirst
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col As LiteDB.LiteCollection(Of Model.AllwayCloud) = db.GetCollection(Of Model.AllwayCloud)(CloudsEnum.AllwayCloud.ToString)
                        Return col.FindAll.FirstOrDefault
                    End Using
                Case Enums.SingleWith.WithLast
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col As LiteDB.LiteCollection(Of Model.AllwayCloud) = db.GetCollection(Of Model.AllwayCloud)(CloudsEnum.AllwayCloud.ToString)
                        ' The last document is taken in FindAll order, so with documents A, B and
                        ' C the result is C.
                        Return col.FindAll.LastOrDefault
                    End Using
                Case Enums.SingleWith.WithSmart
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col As LiteDB.LiteCollection(Of Model.AllwayCloud) = db.GetCollection(Of Model.AllwayCloud)(CloudsEnum.AllwayCloud.ToString)
                        Dim results = col.FindAll()
                        If results.Count.Equals(0) Then
                            Return Nothing
                        End If
                        Dim proresults As Model.AllwayCloud = results.Where(Function(q) q.LoginStatus = True).FirstOrDefault
                        If proresults Is Nothing Then
                            ' The IsPro pass runs only after the LoginStatus pass has found
                            ' nothing. A record that is both logged in and pro is therefore caught
                            ' by the first pass.
                            Dim proresults2 As Model.AllwayCloud = results.Where(Function(q) q.IsPro = True).FirstOrDefault
                            If proresults2 Is Nothing Then
                                Return results.ElementAtOrDefault(0)
                            End If
                            Return proresults2
                        End If
                        Return proresults
                    End Using

            End Select


        Catch ex As LiteDB.LiteException
            ' Callers see System.Exception with LiteDB's message text, not LiteException.
            Throw New Exception(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the same lookup modes to UpThere records in the "UpThere" collection.
    ''' </summary>
    Public Function UpThere(WithA As SingleWith, Optional TheDefaultMark As String = Nothing) As UpThere Implements ISingle.UpThere
        Try
            Select Case WithA
                Case SingleWith.WithTheDefaultMark
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col As LiteDB.LiteCollection(Of Model.UpThere) = db.GetCollection(Of Model.UpThere)(CloudsEnum.UpThere.ToString)
                        ' When no document carries the given mark, the result is Nothing, with no
                        ' fallback to another mode.
                        Return col.FindOne(LiteDB.Query.EQ("_TheDefaultMark", TheDefaultMark))
                    End Using
                Case SingleWith.WithLogin

                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col As LiteDB.LiteCollection(Of Model.UpThere) = db.GetCollection(Of Model.UpThere)(CloudsEnum.UpThere.ToString)
                        Dim results = col.FindAll()
                        If results.Count.Equals(0) Then
                            Return Nothing
                        Else
                            ' If several accounts are logged in at once, only the one enumerated
                            ' first is returned.
                            Return results.Where(Function(q) q.LoginStatus = True).FirstOrDefault
                        End If
                    End Using

                Case Enums.SingleWith.WithFirst
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col As LiteDB.LiteCollection(Of Model.UpThere) = db.GetCollection(Of Model.UpThere)(CloudsEnum.UpThere.ToString)
                        Return col.FindAll.FirstOrDefault
                    End Using
                Case Enums.SingleWith.WithLast
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col As LiteDB.LiteCollection(Of Model.UpThere) = db.GetCollection(Of Model.UpThere)(CloudsEnum.UpThere.ToString)
                        ' LastOrDefault returns Nothing only when the collection has no documents.
                        Return col.FindAll.LastOrDefault
                    End Using
                Case Enums.SingleWith.WithSmart
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col As LiteDB.LiteCollection(Of Model.UpThere) = db.GetCollection(Of Model.UpThere)(CloudsEnum.UpThere.ToString)
                        Dim results = col.FindAll()
                        If results.Count.Equals(0) Then
                            Return Nothing
                        End If
                        ' Each priority step filters the full results set again rather than
                        ' narrowing the previous step's result.
                        Dim proresults As Model.UpThere = results.Where(Function(q) q.LoginStatus = True).FirstOrDefault
                        If proresults Is Nothing Then
                            Dim proresults2 As Model.UpThere = results.Where(Function(q) q.IsPro = True).FirstOrDefault
                            If proresults2 Is Nothing Then
                                ' ElementAtOrDefault(0) takes the first enumerated document.
                                ' Because the empty case returned earlier, this branch returns the
                                ' collection's first document.
                                Return results.ElementAtOrDefault(0)
                            End If
                            Return proresults2
                        End If
                        Return proresults
                    End Using

            End Select


        Catch ex As LiteDB.LiteException
            ' The conversion is the same as in the other provider methods, so error handling stays
            ' uniform across all five lookups.
            Throw New Exception(ex.Message)
        End Try
    End Function

#End Region


End Class
