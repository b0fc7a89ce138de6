' Looks up one stored record per service from the LiteDB file at PublicModule.dbPath, with one
' function each for Cloudinary, Hostr, RGHost, Gett and VeryStream and the same five selection
' modes chosen by Enums.SingleWith. Every branch opens its own database inside a Using block and
' reads the collection named by the matching Enums.CloudsEnum member's text, so no state is kept
' between calls and the functions can be called in any order. An empty collection gives Nothing
' rather than an error. LiteDB exceptions reach the caller as a plain Exception that carries only
' the LiteDB message.
Imports LiteDB

Partial Public Class SingleClient
    Implements ISingle

    ''' <summary>
    ''' Returns one Model.Cloudinary record chosen by WithA. TheDefaultMark is read only by the
    ''' TheDefaultMark and Default modes; the other modes ignore it.
    ''' </summary>
    Public Function Cloudinary(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.Cloudinary Implements ISingle.Cloudinary
        ' Only LiteDB.LiteException is caught here; any other exception, such as one from
        ' indexing, reaches the caller unchanged.
        Try
            ' If WithA matches none of the five cases below, no branch runs and the function ends,
            ' returning the default value of its return type.
            Select Case WithA
                Case Enums.SingleWith.TheDefaultMark
                    ' The Using block disposes the database when a Return leaves the block, so
                    ' each call opens and releases the file by itself.
                    Using DB As New LiteDatabase(PublicModule.dbPath)
                        ' The collection name is the text of Enums.CloudsEnum.Cloudinary, so it
                        ' must match the name the records were stored under, or the lookups find
                        ' nothing.
                        Dim GetLDB As LiteCollection(Of Model.Cloudinary) = DB.GetCollection(Of Model.Cloudinary)(Enums.CloudsEnum.Cloudinary.ToString)
                        ' FindOne compares the stored field "_TheDefaultMark" with the argument
                        ' and returns the first match, or Nothing when no record matches.
                        Dim SelectResult = GetLDB.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return SelectResult
                    End Using

                ' Any stored record can be returned here, whether or not it is flagged as the
                ' default.
                Case Enums.SingleWith.Random
                    Using DB As New LiteDatabase(PublicModule.dbPath)
                        Dim GetLDB As LiteCollection(Of Model.Cloudinary) = DB.GetCollection(Of Model.Cloudinary)(Enums.CloudsEnum.Cloudinary.ToString)
                        Dim SelectResult = GetLDB.FindAll()

                        ' The empty check returns Nothing before Random is used, so an empty
                        ' collection is never indexed.
                        If SelectResult.Count.Equals(0) Then
                            Return Nothing
                        End If

                        ' Returns a record picked at random from all the stored records, flagged
                        ' as default or not.
                        Return SelectResult(New Random().Next(SelectResult.Count))
                    End Using

                ' Returns the first record in the order FindAll yields them, or Nothing when the
                ' collection is empty.
                Case Enums.SingleWith.FirstOne
                    Using DB As New LiteDatabase(PublicModule.dbPath)
                        Dim GetLDB As LiteCollection(Of Model.Cloudinary) = DB.GetCollection(Of Model.Cloudinary)(Enums.CloudsEnum.Cloudinary.ToString)
                        Return GetLDB.FindAll().FirstOrDefault
                    End Using

                ' LastOrDefault walks through every record to reach the last one, and returns
                ' Nothing when the collection is empty.
                Case Enums.SingleWith.LastOne
                    Using DB As New LiteDatabase(PublicModule.dbPath)
                        Dim GetLDB As LiteCollection(Of Model.Cloudinary) = DB.GetCollection(Of Model.Cloudinary)(Enums.CloudsEnum.Cloudinary.ToString)
                        Return GetLDB.FindAll().LastOrDefault
                    End Using

                ' Picks by priority: the first record flagged _IsDefault, then the first whose
                ' _TheDefaultMark equals the argument, then the first record. For example, with A
                ' (unflagged, mark "x") and B (unflagged, mark "y"), the argument "y" gives B and
                ' "z" gives A. If B were flagged, B would win whatever the argument.
                Case Enums.SingleWith.Default
                    Using DB As New LiteDatabase(PublicModule.dbPath)
                        Dim GetLDB As LiteCollection(Of Model.Cloudinary) = DB.GetCollection(Of Model.Cloudinary)(Enums.CloudsEnum.Cloudinary.ToString)
                        Dim SelectResult = GetLDB.FindAll()
                        ' This guard lets the fallback below index position 0 without finding an
                        ' empty result.
                        If SelectResult.Count.Equals(0) Then
                            Return Nothing
                        End If
                        ' If several records are flagged as default, the first one in FindAll
                        ' order wins.
                        Dim SearchResult = SelectResult.Where(Function(x) x._IsDefault = True).FirstOrDefault
                        If SearchResult Is Nothing Then
                            ' The mark is compared only when no record is flagged. It uses VB
                            ' string equality in memory, unlike the LiteDB query used by the
                            ' TheDefaultMark mode.
                            Dim Result = SelectResult.Where(Function(a) a._TheDefaultMark = TheDefaultMark).FirstOrDefault
                            If Result Is Nothing Then
                                ' This is the last fallback, used when neither a flag nor the mark
                                ' matches. Because of the guard above, there is at least one
                                ' record here.
                                Return SelectResult(0)
                            Else
                                Return Result
                            End If

                        End If

                        Return SearchResult

                    End Using
            End Select
        Catch ex As LiteDB.LiteException
            ' The new Exception keeps only the message, so the LiteException type and its stack
            ' trace are not passed to the caller.
            Throw New Exception(ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Works like Cloudinary, but reads Model.Hostr records from the collection named by
    ''' Enums.CloudsEnum.Hostr.
    ''' </summary>
    Public Function Hostr(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.Hostr Implements ISingle.Hostr
        Try
            Select Case WithA
                Case Enums.SingleWith.TheDefaultMark
                    Using DB As New LiteDatabase(PublicModule.dbPath)
                        Dim GetLDB As LiteCollection(Of Model.Hostr) = DB.GetCollection(Of Model.Hostr)(Enums.CloudsEnum.Hostr.ToString)
                        ' Returns Nothing when no Hostr record has a matching "_TheDefaultMark"
                        ' value.
                        Dim SelectResult = GetLDB.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return SelectResult
                    End Using

                Case Enums.SingleWith.Random
                    Using DB As New LiteDatabase(PublicModule.dbPath)
                        Dim GetLDB As LiteCollection(Of Model.Hostr) = DB.GetCollection(Of Model.Hostr)(Enums.CloudsEnum.Hostr.ToString)
                        Dim SelectResult = GetLDB.FindAll()

                        ' Returns Nothing for an empty collection, so Random.Next is only used
                        ' when there is at least one record; with 3 records it yields index 0, 1
                        ' or 2.
                        If SelectResult.Count.Equals(0) Then
                            Return Nothing
                        End If

                        ' Returns a record picked at random, as in the Cloudinary Random choice.
                        Return SelectResult(New Random().Next(SelectResult.Count))
                    End Using

                Case Enums.SingleWith.FirstOne
                    Using DB As New LiteDatabase(PublicModule.dbPath)
                        Dim GetLDB As LiteCollection(Of Model.Hostr) = DB.GetCollection(Of Model.Hostr)(Enums.CloudsEnum.Hostr.ToString)
                        ' Returns the first record in FindAll order, or Nothing.
                        Return GetLDB.FindAll().FirstOrDefault
                    End Using

                Case Enums.SingleWith.LastOne
                    Using DB As New LiteDatabase(PublicModule.dbPath)
                        Dim GetLDB As LiteCollection(Of Model.Hostr) = DB.GetCollection(Of Model.Hostr)(Enums.CloudsEnum.Hostr.ToString)
                        ' Returns the last record in FindAll order, or Nothing.
                        Return GetLDB.FindAll().LastOrDefault
                    End Using

                Case Enums.SingleWith.Default
                    Using DB As New LiteDatabase(PublicModule.dbPath)
                        Dim GetLDB As LiteCollection(Of Model.Hostr) = DB.GetCollection(Of Model.Hostr)(Enums.CloudsEnum.Hostr.ToString)
                        Dim SelectResult = GetLDB.FindAll()
                        ' The order is the same as in Cloudinary's Default: a flagged record, then
                        ' a mark match, then the first record. This guard lets position 0 be read
                        ' safely below.
                        If SelectResult.Count.Equals(0) Then
                            Return Nothing
                        End If
                        Dim SearchResult = SelectResult.Where(Function(x) x._IsDefault = True).FirstOrDefault
                        If SearchResult Is Nothing Then
                            Dim Result = SelectResult.Where(Function(a) a._TheDefaultMark = TheDefaultMark).FirstOrDefault
                            If Result Is Nothing Then
                                ' Reached only when no Hostr record is flagged and none matches
                                ' TheDefaultMark.
                                Return SelectResult(0)
                            Else
                                Return Result
                            End If

                        End If

                        Return SearchResult

                    End Using
            End Select
        Catch ex As LiteDB.LiteException
            ' Only the LiteDB message is passed on in a plain Exception.
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like Cloudinary, but reads Model.RGHost records from the collection named by
    ''' Enums.CloudsEnum.RGHost.
    ''' </summary>
    Public Function RGHost(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.RGHost Implements ISingle.RGHost
        Try
            Select Case WithA
                Case Enums.SingleWith.TheDefaultMark
                    Using DB As New LiteDatabase(PublicModule.dbPath)
                        Dim GetLDB As LiteCollection(Of Model.RGHost) = DB.GetCollection(Of Model.RGHost)(Enums.CloudsEnum.RGHost.ToString)
                        ' Returns Nothing when no RGHost record has a matching "_TheDefaultMark"
                        ' value.
                        Dim SelectResult = GetLDB.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return SelectResult
                    End Using

                Case Enums.SingleWith.Random
                    Using DB As New LiteDatabase(PublicModule.dbPath)
                        Dim GetLDB As LiteCollection(Of Model.RGHost) = DB.GetCollection(Of Model.RGHost)(Enums.CloudsEnum.RGHost.ToString)
                        Dim SelectResult = GetLDB.FindAll()

                        ' The empty check comes before Random.Next, so an empty collection returns
                        ' Nothing instead of being indexed.
                        If SelectResult.Count.Equals(0) Then
                            Return Nothing
                        End If

                        ' Returns a record picked at random, as in the Cloudinary Random choice.
                        Return SelectResult(New Random().Next(SelectResult.Count))
                    End Using

                Case Enums.SingleWith.FirstOne
                    Using DB As New LiteDatabase(PublicModule.dbPath)
                        Dim GetLDB As LiteCollection(Of Model.RGHost) = DB.GetCollection(Of Model.RGHost)(Enums.CloudsEnum.RGHost.ToString)
                        ' Returns the first record in FindAll order, or Nothing.
                        Return GetLDB.FindAll().FirstOrDefault
                    End Using

                Case Enums.SingleWith.LastOne
                    Using DB As New LiteDatabase(PublicModule.dbPath)
                        Dim GetLDB As LiteCollection(Of Model.RGHost) = DB.GetCollection(Of Model.RGHost)(Enums.CloudsEnum.RGHost.ToString)
                        ' Returns the last record in FindAll order, or Nothing.
                        Return GetLDB.FindAll().LastOrDefault
                    End Using

                Case Enums.SingleWith.Default
                    Using DB As New LiteDatabase(PublicModule.dbPath)
                        Dim GetLDB As LiteCollection(Of Model.RGHost) = DB.GetCollection(Of Model.RGHost)(Enums.CloudsEnum.RGHost.ToString)
                        Dim SelectResult = GetLDB.FindAll()
                        If SelectResult.Count.Equals(0) Then
                            Return Nothing
                        End If
                        ' A record flagged as default wins over any mark match. TheDefaultMark is
                        ' checked only when no record is flagged.
                        Dim SearchResult = SelectResult.Where(Function(x) x._IsDefault = True).FirstOrDefault
                        If SearchResult Is Nothing Then
                            Dim Result = SelectResult.Where(Function(a) a._TheDefaultMark = TheDefaultMark).FirstOrDefault
                            If Result Is Nothing Then
                                ' Reached only when no RGHost record is flagged and none matches
                                ' TheDefaultMark; the earlier guard means position 0 exists.
                                Return SelectResult(0)
                            Else
                                Return Result
                            End If

                        End If

                        Return SearchResult

                    End Using
            End Select
        Catch ex As LiteDB.LiteException
            ' Only the LiteDB message is passed on in a plain Exception.
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like Cloudinary, but reads Model.Gett records from the collection named by
    ''' Enums.CloudsEnum.Gett.
    ''' </summary>
    Public Function Gett(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.Gett Implements ISingle.Gett
        Try
            Select Case WithA
                Case Enums.SingleWith.TheDefaultMark
                    Using DB As New LiteDatabase(PublicModule.dbPath)
                        Dim GetLDB As LiteCollection(Of Model.Gett) = DB.GetCollection(Of Model.Gett)(Enums.CloudsEnum.Gett.ToString)
                        ' Returns Nothing when no Gett record has a matching "_TheDefaultMark"
                        ' value.
                        Dim SelectResult = GetLDB.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return SelectResult
                    End Using

                Case Enums.SingleWith.Random
                    Using DB As New LiteDatabase(PublicModule.dbPath)
                        Dim GetLDB As LiteCollection(Of Model.Gett) = DB.GetCollection(Of Model.Gett)(Enums.CloudsEnum.Gett.ToString)
                        Dim SelectResult = GetLDB.FindAll()

                        ' The empty check comes before Random.Next, so an empty collection returns
                        ' Nothing instead of being indexed.
                        If SelectResult.Count.Equals(0) Then
                            Return Nothing
                        End If

                        ' Returns a record picked at random, as in the Cloudinary Random choice.
                        Return SelectResult(New Random().Next(SelectResult.Count))
                    End Using

                Case Enums.SingleWith.FirstOne
                    Using DB As New LiteDatabase(PublicModule.dbPath)
                        Dim GetLDB As LiteCollection(Of Model.Gett) = DB.GetCollection(Of Model.Gett)(Enums.CloudsEnum.Gett.ToString)
                        ' Returns the first record in FindAll order, or Nothing.
                        Return GetLDB.FindAll().FirstOrDefault
                    End Using

                Case Enums.SingleWith.LastOne
                    Using DB As New LiteDatabase(PublicModule.dbPath)
                        Dim GetLDB As LiteCollection(Of Model.Gett) = DB.GetCollection(Of Model.Gett)(Enums.CloudsEnum.Gett.ToString)
                        ' Returns the last record in FindAll order, or Nothing.
                        Return GetLDB.FindAll().LastOrDefault
                    End Using

                Case Enums.SingleWith.Default
                    Using DB As New LiteDatabase(PublicModule.dbPath)
                        Dim GetLDB As LiteCollection(Of Model.Gett) = DB.GetCollection(Of Model.Gett)(Enums.CloudsEnum.Gett.ToString)
                        Dim SelectResult = GetLDB.FindAll()
                        If SelectResult.Count.Equals(0) Then
                            Return Nothing
                        End If
                        ' A record flagged as default wins over any mark match. TheDefaultMark is
                        ' checked only when no record is flagged.
                        Dim SearchResult = SelectResult.Where(Function(x) x._IsDefault = True).FirstOrDefault
                        If SearchResult Is Nothing Then
                            Dim Result = SelectResult.Where(Function(a) a._TheDefaultMark = TheDefaultMark).FirstOrDefault
                            If Result Is Nothing Then
                                ' Reached only when no Gett record is flagged and none matches
                                ' TheDefaultMark; the earlier guard means position 0 exists.
                                Return SelectResult(0)
                            Else
                                Return Result
                            End If

                        End If

                        Return SearchResult

                    End Using
            End Select
        Catch ex As LiteDB.LiteException
            ' Only the LiteDB message is passed on in a plain Exception.
            Throw New Exception(ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Works like Cloudinary, but reads Model.VeryStream records from the collection named by
    ''' Enums.CloudsEnum.VeryStream.
    ''' </summary>
    Public Function VeryStream(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.VeryStream Implements ISingle.VeryStream
        Try
            Select Case WithA
                Case Enums.SingleWith.TheDefaultMark
                    Using DB As New LiteDatabase(PublicModule.dbPath)
                        Dim GetLDB As LiteCollection(Of Model.VeryStream) = DB.GetCollection(Of Model.VeryStream)(Enums.CloudsEnum.VeryStream.ToString)
                        ' Returns Nothing when no VeryStream record has a matching
                        ' "_TheDefaultMark" value.
                        Dim SelectResult = GetLDB.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return SelectResult
                    End Using

                Case Enums.SingleWith.Random
                    Using DB As New LiteDatabase(PublicModule.dbPath)
                        Dim GetLDB As LiteCollection(Of Model.VeryStream) = DB.GetCollection(Of Model.VeryStream)(Enums.CloudsEnum.VeryStream.ToString)
                        Dim SelectResult = GetLDB.FindAll()

                        ' The empty check comes before Random.Next, so an empty collection returns
                        ' Nothing instead of being indexed.
                        If SelectResult.Count.Equals(0) Then
                            Return Nothing
                        End If

                        ' Returns a record picked at random, as in the Cloudinary Random choice.
                        Return SelectResult(New Random().Next(SelectResult.Count))
                    End Using

                Case Enums.SingleWith.FirstOne
                    Using DB As New LiteDatabase(PublicModule.dbPath)
                        Dim GetLDB As LiteCollection(Of Model.VeryStream) = DB.GetCollection(Of Model.VeryStream)(Enums.CloudsEnum.VeryStream.ToString)
                        ' Returns the first record in FindAll order, or Nothing.
                        Return GetLDB.FindAll().FirstOrDefault
                    End Using

                Case Enums.SingleWith.LastOne
                    Using DB As New LiteDatabase(PublicModule.dbPath)
                        Dim GetLDB As LiteCollection(Of Model.VeryStream) = DB.GetCollection(Of Model.VeryStream)(Enums.CloudsEnum.VeryStream.ToString)
                        ' Returns the last record in FindAll order, or Nothing.
                        Return GetLDB.FindAll().LastOrDefault
                    End Using

                Case Enums.SingleWith.Default
                    Using DB As New LiteDatabase(PublicModule.dbPath)
                        Dim GetLDB As LiteCollection(Of Model.VeryStream) = DB.GetCollection(Of Model.VeryStream)(Enums.CloudsEnum.VeryStream.ToString)
                        Dim SelectResult = GetLDB.FindAll()
                        If SelectResult.Count.Equals(0) Then
                            Return Nothing
                        End If
                        ' A record flagged as default wins over any mark match. TheDefaultMark is
                        ' checked only when no record is flagged.
                        Dim SearchResult = SelectResult.Where(Function(x) x._IsDefault = True).FirstOrDefault
                        If SearchResult Is Nothing Then
                            Dim Result = SelectResult.Where(Function(a) a._TheDefaultMark = TheDefaultMark).FirstOrDefault
                            If Result Is Nothing Then
                                ' Reached only when no VeryStream record is flagged and none
                                ' matches TheDefaultMark; the earlier guard means position 0
                                ' exists.
                                Return SelectResult(0)
                            Else
                                Return Result
                            End If

                        End If

                        Return SearchResult

                    End Using
            End Select
        Catch ex As LiteDB.LiteException
            ' Only the LiteDB message is passed on in a plain Exception.
            Throw New Exception(ex.Message)
        End Try
    End Function


End Class
