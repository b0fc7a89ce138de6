' Reads a single saved account record for each of five cloud services (WeTransfer, BackBlaze,
' Depositfiles, Uptobox, MixDrop) from a LiteDB database file, through the ISingle interface. The
' five methods are identical except for the model type and collection they use. Each takes a
' SingleWith selector and returns one record or Nothing: a match on a mark field, the default
' record, the first or last stored record, or a fallback from default to recent to first. Every
' call opens its own LiteDatabase on dbPath and disposes it before returning, so calls share no
' open handle and need no set-up order.
Imports LiteDB
Imports CloudsLoginAPI.Enums
Imports CloudsLoginAPI.Model
Imports CloudsLoginAPI.Extension

Partial Public Class SingleClient
    Implements ISingle

#Region "LiteDB"

    ''' <summary>
    ''' Picks one WeTransfer record as chosen by WithA. TheDefaultMark is read only by the
    ''' TheDefaultMark case. A WithA value that matches none of the five cases leaves the Select
    ''' without a Return, so the function yields Nothing.
    ''' </summary>
    Public Function WeTransfer(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.WeTransfer Implements ISingle.WeTransfer
        ' Only LiteException is caught and rewrapped. Any other exception, such as a failure to
        ' open the file at dbPath, reaches the caller with its original type.
        Try
            Select Case WithA
                Case Enums.SingleWith.TheDefaultMark
                    ' Each branch opens the database and the Using block closes it. The returned
                    ' record is already a materialized object, so the caller can keep using it
                    ' after disposal.
                    Using db As New LiteDatabase(dbPath)
                        ' The collection name is the enum member's name as text, "WeTransfer"
                        ' here. Records saved under any other collection name are not seen.
                        Dim col = db.GetCollection(Of Model.WeTransfer)(Enums.CloudsEnum.WeTransfer.ToString)
                        ' FindOne returns the first document whose stored "_TheDefaultMark" field
                        ' equals the given mark, or Nothing if none does. The field name is
                        ' hard-coded, so it must match how the model is stored.
                        Dim results = col.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return results
                    End Using
                ' FirstRank gives only the record flagged IsDefault. Unlike Max, it never falls
                ' back to another record.
                Case Enums.SingleWith.FirstRank
                    Using db As New LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Model.WeTransfer)(Enums.CloudsEnum.WeTransfer.ToString)
                        Dim results = col.FindAll
                        ' An empty collection returns Nothing at once, before any filtering.
                        If results.Count.Equals(0) Then Return Nothing
                        ' If several records are flagged IsDefault, the first one in FindAll order
                        ' wins. If none is flagged, the result is Nothing even when the collection
                        ' has records.
                        Return results.Where(Function(x) x.IsDefault = True).FirstOrDefault
                    End Using
                Case Enums.SingleWith.IndexFirst
                    Using db As New LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Model.WeTransfer)(Enums.CloudsEnum.WeTransfer.ToString)
                        ' Returns the first record in the order FindAll yields them, or Nothing
                        ' for an empty collection.
                        Dim results = col.FindAll().FirstOrDefault()
                        Return results
                    End Using
                Case Enums.SingleWith.IndexLast
                    Using db As New LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Model.WeTransfer)(Enums.CloudsEnum.WeTransfer.ToString)
                        ' LastOrDefault walks the whole collection to reach its final record, so
                        ' its cost grows with the number of stored records. An empty collection
                        ' gives Nothing.
                        Dim results = col.FindAll().LastOrDefault()
                        Return results
                    End Using
                ' Max always returns some record when the collection has any. It tries, in
                ' priority order, the first IsDefault record, then the first IsRecent record, then
                ' the very first record.
                Case Enums.SingleWith.Max
                    Using db As New LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Model.WeTransfer)(Enums.CloudsEnum.WeTransfer.ToString)
                        Dim results = col.FindAll
                        If results.Count.Equals(0) Then Return Nothing
                        ' Worked example: the stored records are A (not default, not recent), B
                        ' (recent) and C (recent). No record is default, so the code moves to the
                        ' recent check and returns B, the first recent one in order.
                        Dim TheDefault = results.Where(Function(x) x.IsDefault = True).FirstOrDefault
                        If TheDefault Is Nothing Then
                            Dim TheRecent = results.Where(Function(x) x.IsRecent = True).FirstOrDefault
                            If TheRecent Is Nothing Then
                                ' Reached only when the collection is non-empty but no record is
                                ' default or recent. Index 0 is then the same record IndexFirst
                                ' would give.
                                Return results.ElementAtOrDefault(0)
                            Else
                                Return TheRecent
                            End If
                        Else
                            Return TheDefault
                        End If
                    End Using
            End Select
        Catch ex As LiteException
            ' The new Exception carries only the message text. The LiteException type and its
            ' inner details are not kept, so callers cannot catch LiteException from this method.
            Throw New Exception(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same selection rules as WeTransfer, applied to Model.BackBlaze records in the collection
    ''' named "BackBlaze". Changes to the selection logic must be repeated in all five methods to
    ''' keep them in step.
    ''' </summary>
    Public Function BackBlaze(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.BackBlaze Implements ISingle.BackBlaze
        Try
            Select Case WithA
                Case Enums.SingleWith.TheDefaultMark
                    Using db As New LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Model.BackBlaze)(Enums.CloudsEnum.BackBlaze.ToString)
                        ' Only the "_TheDefaultMark" field is compared. Two BackBlaze records with
                        ' the same mark cannot be told apart here; FindOne simply gives the first
                        ' match.
                        Dim results = col.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return results
                    End Using
                Case Enums.SingleWith.FirstRank
                    Using db As New LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Model.BackBlaze)(Enums.CloudsEnum.BackBlaze.ToString)
                        Dim results = col.FindAll
                        If results.Count.Equals(0) Then Return Nothing
                        Return results.Where(Function(x) x.IsDefault = True).FirstOrDefault
                    End Using
                Case Enums.SingleWith.IndexFirst
                    Using db As New LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Model.BackBlaze)(Enums.CloudsEnum.BackBlaze.ToString)
                        Dim results = col.FindAll().FirstOrDefault()
                        Return results
                    End Using
                Case Enums.SingleWith.IndexLast
                    Using db As New LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Model.BackBlaze)(Enums.CloudsEnum.BackBlaze.ToString)
                        Dim results = col.FindAll().LastOrDefault()
                        Return results
                    End Using
                ' The fallback order default, then recent, then first, matches the WeTransfer
                ' method exactly.
                Case Enums.SingleWith.Max
                    Using db As New LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Model.BackBlaze)(Enums.CloudsEnum.BackBlaze.ToString)
                        Dim results = col.FindAll
                        If results.Count.Equals(0) Then Return Nothing
                        Dim TheDefault = results.Where(Function(x) x.IsDefault = True).FirstOrDefault
                        If TheDefault Is Nothing Then
                            Dim TheRecent = results.Where(Function(x) x.IsRecent = True).FirstOrDefault
                            If TheRecent Is Nothing Then
                                Return results.ElementAtOrDefault(0)
                            Else
                                Return TheRecent
                            End If
                        Else
                            Return TheDefault
                        End If
                    End Using
            End Select
        Catch ex As LiteException
            ' Other exception types are not caught here and pass through unchanged.
            Throw New Exception(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Depositfiles lookup, reading the "Depositfiles" collection with the same five selector cases
    ''' and the same result rules for an empty collection or a non-matching selector.
    ''' </summary>
    Public Function Depositfiles(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.Depositfiles Implements ISingle.Depositfiles
        Try
            Select Case WithA
                Case Enums.SingleWith.TheDefaultMark
                    Using db As New LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Model.Depositfiles)(Enums.CloudsEnum.Depositfiles.ToString)
                        Dim results = col.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return results
                    End Using
                Case Enums.SingleWith.FirstRank
                    Using db As New LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Model.Depositfiles)(Enums.CloudsEnum.Depositfiles.ToString)
                        Dim results = col.FindAll
                        If results.Count.Equals(0) Then Return Nothing
                        Return results.Where(Function(x) x.IsDefault = True).FirstOrDefault
                    End Using
                Case Enums.SingleWith.IndexFirst
                    Using db As New LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Model.Depositfiles)(Enums.CloudsEnum.Depositfiles.ToString)
                        Dim results = col.FindAll().FirstOrDefault()
                        Return results
                    End Using
                Case Enums.SingleWith.IndexLast
                    Using db As New LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Model.Depositfiles)(Enums.CloudsEnum.Depositfiles.ToString)
                        Dim results = col.FindAll().LastOrDefault()
                        Return results
                    End Using
                Case Enums.SingleWith.Max
                    Using db As New LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Model.Depositfiles)(Enums.CloudsEnum.Depositfiles.ToString)
                        Dim results = col.FindAll
                        ' When the collection is empty, Max returns Nothing. This is the only case
                        ' where Max gives no record.
                        If results.Count.Equals(0) Then Return Nothing
                        Dim TheDefault = results.Where(Function(x) x.IsDefault = True).FirstOrDefault
                        If TheDefault Is Nothing Then
                            Dim TheRecent = results.Where(Function(x) x.IsRecent = True).FirstOrDefault
                            If TheRecent Is Nothing Then
                                Return results.ElementAtOrDefault(0)
                            Else
                                Return TheRecent
                            End If
                        Else
                            Return TheDefault
                        End If
                    End Using
            End Select
        Catch ex As LiteException
            Throw New Exception(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uptobox lookup over the "Uptobox" collection. Its branch structure and its LiteException
    ''' rewrapping are the same as in the methods above.
    ''' </summary>
    Public Function Uptobox(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.Uptobox Implements ISingle.Uptobox
        Try
            Select Case WithA
                Case Enums.SingleWith.TheDefaultMark
                    Using db As New LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Model.Uptobox)(Enums.CloudsEnum.Uptobox.ToString)
                        Dim results = col.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return results
                    End Using
                Case Enums.SingleWith.FirstRank
                    Using db As New LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Model.Uptobox)(Enums.CloudsEnum.Uptobox.ToString)
                        Dim results = col.FindAll
                        If results.Count.Equals(0) Then Return Nothing
                        ' Nothing is returned when no Uptobox record has IsDefault set. Use Max
                        ' instead if a fallback record is wanted.
                        Return results.Where(Function(x) x.IsDefault = True).FirstOrDefault
                    End Using
                Case Enums.SingleWith.IndexFirst
                    Using db As New LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Model.Uptobox)(Enums.CloudsEnum.Uptobox.ToString)
                        Dim results = col.FindAll().FirstOrDefault()
                        Return results
                    End Using
                Case Enums.SingleWith.IndexLast
                    Using db As New LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Model.Uptobox)(Enums.CloudsEnum.Uptobox.ToString)
                        ' The last record in FindAll order, not necessarily the most recently
                        ' saved one by any date field.
                        Dim results = col.FindAll().LastOrDefault()
                        Return results
                    End Using
                Case Enums.SingleWith.Max
                    Using db As New LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Model.Uptobox)(Enums.CloudsEnum.Uptobox.ToString)
                        Dim results = col.FindAll
                        If results.Count.Equals(0) Then Return Nothing
                        Dim TheDefault = results.Where(Function(x) x.IsDefault = True).FirstOrDefault
                        If TheDefault Is Nothing Then
                            Dim TheRecent = results.Where(Function(x) x.IsRecent = True).FirstOrDefault
                            If TheRecent Is Nothing Then
                                Return results.ElementAtOrDefault(0)
                            Else
                                Return TheRecent
                            End If
                        Else
                            Return TheDefault
                        End If
                    End Using
            End Select
        Catch ex As LiteException
            Throw New Exception(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' MixDrop lookup over the "MixDrop" collection, following the same selection rules. It also
    ''' opens a fresh database connection for each call.
    ''' </summary>
    Public Function MixDrop(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.MixDrop Implements ISingle.MixDrop
        Try
            Select Case WithA
                Case Enums.SingleWith.TheDefaultMark
                    Using db As New LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Model.MixDrop)(Enums.CloudsEnum.MixDrop.ToString)
                        Dim results = col.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return results
                    End Using
                Case Enums.SingleWith.FirstRank
                    Using db As New LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Model.MixDrop)(Enums.CloudsEnum.MixDrop.ToString)
                        Dim results = col.FindAll
                        If results.Count.Equals(0) Then Return Nothing
                        Return results.Where(Function(x) x.IsDefault = True).FirstOrDefault
                    End Using
                Case Enums.SingleWith.IndexFirst
                    Using db As New LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Model.MixDrop)(Enums.CloudsEnum.MixDrop.ToString)
                        Dim results = col.FindAll().FirstOrDefault()
                        Return results
                    End Using
                Case Enums.SingleWith.IndexLast
                    Using db As New LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Model.MixDrop)(Enums.CloudsEnum.MixDrop.ToString)
                        Dim results = col.FindAll().LastOrDefault()
                        Return results
                    End Using
                Case Enums.SingleWith.Max
                    Using db As New LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Model.MixDrop)(Enums.CloudsEnum.MixDrop.ToString)
                        Dim results = col.FindAll
                        If results.Count.Equals(0) Then Return Nothing
                        Dim TheDefault = results.Where(Function(x) x.IsDefault = True).FirstOrDefault
                        If TheDefault Is Nothing Then
                            ' Reached only when no MixDrop record is flagged IsDefault. Among the
                            ' IsRecent records, the earliest in FindAll order is chosen.
                            Dim TheRecent = results.Where(Function(x) x.IsRecent = True).FirstOrDefault
                            If TheRecent Is Nothing Then
                                Return results.ElementAtOrDefault(0)
                            Else
                                Return TheRecent
                            End If
                        Else
                            Return TheDefault
                        End If
                    End Using
            End Select
        Catch ex As LiteException
            ' The message text is preserved, so the caller still sees LiteDB's description of the
            ' failure, only under the general Exception type.
            Throw New Exception(ex.Message)
        End Try
    End Function

#End Region

End Class
