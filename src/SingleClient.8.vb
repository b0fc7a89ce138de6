' Looks up one stored record for each of five host record types. Each type lives in its own LiteDB
' collection, named after the matching CloudsEnum member. Every method takes a SingleWith selector
' and an optional mark string, opens the database file at dbPath for that call only, runs the
' chosen lookup and closes the file when the Using block ends. All five methods share the same
' five selector branches and differ only in record type and collection name, so a change to one
' branch usually has to be repeated in the other four. LiteDB failures reach callers as a plain
' Exception that carries only the message.
Imports CloudsLoginAPI.Enums
Imports CloudsLoginAPI.Model
Imports LiteDB

Partial Public Class SingleClient
    Implements ISingle

    ''' <summary>
    ''' Returns one RapidVideo document chosen by WithA. It returns Nothing when the collection is
    ''' empty, when nothing matches, or when WithA is a SingleWith value with no branch here,
    ''' because the function then leaves the Select without reaching a Return.
    ''' </summary>
    Public Function RapidVideo(WithA As SingleWith, Optional TheDefaultMark As String = Nothing) As RapidVideo
        Try
            Select Case WithA
                Case SingleWith.ThisID
                    ' Each branch opens and disposes its own LiteDatabase. The Return inside Using
                    ' computes its value before Dispose runs at End Using.
                    Using DBx = New LiteDatabase(dbPath)
                        Dim MyCol = DBx.GetCollection(Of RapidVideo)(CloudsEnum.RapidVideo.ToString)
                        ' This is an exact, case-sensitive match on the stored _TheDefaultMark
                        ' field, done by the collection query rather than the lowercasing used by
                        ' the other branches. FindOne returns the first match or Nothing.
                        Return MyCol.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                    End Using


                Case SingleWith.First
                    Using DBx = New LiteDatabase(dbPath)
                        Dim MyCol = DBx.GetCollection(Of RapidVideo)(CloudsEnum.RapidVideo.ToString)
                        Dim Res = MyCol.FindAll
                        ' Count walks the whole FindAll result just to test for emptiness, and the
                        ' query on the next line walks it again.
                        If Res.Count.Equals(0) Then Return Nothing
                        ' Only the stored mark is lowercased, so TheDefaultMark must already be
                        ' lowercase: a stored "Main" matches "main" but never "Main". Documents
                        ' with a null mark yield Nothing from ?. and are skipped, and no match
                        ' returns Nothing.
                        Return (From itm As RapidVideo In Res Where itm._TheDefaultMark?.ToLower.Equals(TheDefaultMark)).FirstOrDefault
                    End Using
                Case SingleWith.firstofall
                    Using DBx = New LiteDatabase(dbPath)
                        Dim MyCol = DBx.GetCollection(Of RapidVideo)(CloudsEnum.RapidVideo.ToString)
                        ' Takes the first document in the order FindAll yields them, with no
                        ' filter on the mark.
                        Return MyCol.FindAll.FirstOrDefault()
                    End Using
                Case SingleWith.last
                    Using DBx = New LiteDatabase(dbPath)
                        Dim MyCol = DBx.GetCollection(Of RapidVideo)(CloudsEnum.RapidVideo.ToString)
                        ' LastOrDefault has to read every document to reach the last one.
                        Return MyCol.FindAll.LastOrDefault()
                    End Using

                ' Falls back in three steps: first the document whose lowercased mark equals
                ' TheDefaultMark, else the first one with no mark, else the first document of all.
                ' Because the collection is known to be non-empty, this branch never returns
                ' Nothing.
                Case SingleWith.first_have_this_mark
                    Using DBx = New LiteDatabase(dbPath)
                        Dim MyCol = DBx.GetCollection(Of RapidVideo)(CloudsEnum.RapidVideo.ToString)
                        Dim Res = MyCol.FindAll
                        If Res.Count.Equals(0) Then Return Nothing
                        Dim directResult As RapidVideo = (From itm As RapidVideo In Res Where itm._TheDefaultMark?.ToLower.Equals(TheDefaultMark)).FirstOrDefault
                        If directResult Is Nothing Then
                            ' Example: with marks "Main", "" and "Alt" and TheDefaultMark
                            ' "backup", there is no direct match, so the document with the empty
                            ' mark is returned. A null mark counts as empty here too.
                            Dim WithoutMark As RapidVideo = (From itm As RapidVideo In Res Where String.IsNullOrEmpty(itm._TheDefaultMark)).FirstOrDefault()

                            If WithoutMark Is Nothing Then
                                ' No document is unmarked, so the first stored one is returned.
                                ' The Count check above guarantees it exists.
                                Return Res(0)
                            Else
                                Return WithoutMark
                            End If
                        Else
                            Return directResult
                        End If
                    End Using
            End Select
        Catch ex As LiteException
            ' Callers must catch Exception, not LiteException, to see LiteDB failures. Exceptions
            ' of any other type are not caught here and propagate unchanged.
            Throw New Exception(ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same selector logic as RapidVideo, reading VidCloud documents from the collection named by
    ''' CloudsEnum.VidCloud.
    ''' </summary>
    Public Function VidCloud(WithA As SingleWith, Optional TheDefaultMark As String = Nothing) As VidCloud
        Try
            Select Case WithA
                Case SingleWith.ThisID
                    Using DBx = New LiteDatabase(dbPath)
                        Dim MyCol = DBx.GetCollection(Of VidCloud)(CloudsEnum.VidCloud.ToString)
                        ' Unlike the First branch, this compares TheDefaultMark without
                        ' lowercasing, so "Main" and "main" find different documents.
                        Return MyCol.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                    End Using


                Case SingleWith.First
                    Using DBx = New LiteDatabase(dbPath)
                        Dim MyCol = DBx.GetCollection(Of VidCloud)(CloudsEnum.VidCloud.ToString)
                        Dim Res = MyCol.FindAll
                        If Res.Count.Equals(0) Then Return Nothing
                        ' If TheDefaultMark is Nothing, String.Equals(Nothing) is False for every
                        ' stored mark, so this branch returns Nothing whenever no mark is passed.
                        Return (From itm As VidCloud In Res Where itm._TheDefaultMark?.ToLower.Equals(TheDefaultMark)).FirstOrDefault
                    End Using
                Case SingleWith.firstofall
                    Using DBx = New LiteDatabase(dbPath)
                        Dim MyCol = DBx.GetCollection(Of VidCloud)(CloudsEnum.VidCloud.ToString)
                        Return MyCol.FindAll.FirstOrDefault()
                    End Using
                Case SingleWith.last
                    Using DBx = New LiteDatabase(dbPath)
                        Dim MyCol = DBx.GetCollection(Of VidCloud)(CloudsEnum.VidCloud.ToString)
                        Return MyCol.FindAll.LastOrDefault()
                    End Using

                Case SingleWith.first_have_this_mark
                    Using DBx = New LiteDatabase(dbPath)
                        Dim MyCol = DBx.GetCollection(Of VidCloud)(CloudsEnum.VidCloud.ToString)
                        Dim Res = MyCol.FindAll
                        If Res.Count.Equals(0) Then Return Nothing
                        ' When no mark is passed, this step finds nothing and the call goes
                        ' straight to the unmarked fallback below.
                        Dim directResult As VidCloud = (From itm As VidCloud In Res Where itm._TheDefaultMark?.ToLower.Equals(TheDefaultMark)).FirstOrDefault
                        If directResult Is Nothing Then
                            Dim WithoutMark As VidCloud = (From itm As VidCloud In Res Where String.IsNullOrEmpty(itm._TheDefaultMark)).FirstOrDefault()

                            If WithoutMark Is Nothing Then
                                ' Reached only when every VidCloud document has a non-empty mark
                                ' that differs from the requested one, for example marks "a" and
                                ' "b" with TheDefaultMark "c", which returns the "a" document.
                                Return Res(0)
                            Else
                                Return WithoutMark
                            End If
                        Else
                            Return directResult
                        End If
                    End Using
            End Select
        Catch ex As LiteException
            ' Only the message text is kept from the LiteException.
            Throw New Exception(ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Lookup for Streamango documents. Given the same arguments, it picks its result exactly as
    ''' the RapidVideo and VidCloud methods do.
    ''' </summary>
    Public Function Streamango(WithA As SingleWith, Optional TheDefaultMark As String = Nothing) As Streamango
        Try
            Select Case WithA
                Case SingleWith.ThisID
                    Using DBx = New LiteDatabase(dbPath)
                        Dim MyCol = DBx.GetCollection(Of Streamango)(CloudsEnum.Streamango.ToString)
                        ' Returns Nothing rather than throwing when no Streamango document carries
                        ' this exact mark.
                        Return MyCol.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                    End Using


                Case SingleWith.First
                    Using DBx = New LiteDatabase(dbPath)
                        Dim MyCol = DBx.GetCollection(Of Streamango)(CloudsEnum.Streamango.ToString)
                        Dim Res = MyCol.FindAll
                        If Res.Count.Equals(0) Then Return Nothing
                        ' Returns Nothing if no document matches, even when unmarked documents
                        ' exist. Use first_have_this_mark when a fallback is wanted.
                        Return (From itm As Streamango In Res Where itm._TheDefaultMark?.ToLower.Equals(TheDefaultMark)).FirstOrDefault
                    End Using
                Case SingleWith.firstofall
                    Using DBx = New LiteDatabase(dbPath)
                        Dim MyCol = DBx.GetCollection(Of Streamango)(CloudsEnum.Streamango.ToString)
                        ' Returns Nothing on an empty collection; no separate Count check is
                        ' needed here.
                        Return MyCol.FindAll.FirstOrDefault()
                    End Using
                Case SingleWith.last
                    Using DBx = New LiteDatabase(dbPath)
                        Dim MyCol = DBx.GetCollection(Of Streamango)(CloudsEnum.Streamango.ToString)
                        Return MyCol.FindAll.LastOrDefault()
                    End Using

                Case SingleWith.first_have_this_mark
                    Using DBx = New LiteDatabase(dbPath)
                        Dim MyCol = DBx.GetCollection(Of Streamango)(CloudsEnum.Streamango.ToString)
                        Dim Res = MyCol.FindAll
                        If Res.Count.Equals(0) Then Return Nothing
                        ' Only the first match is taken, so if two documents share a mark
                        ' differing only in case, the one FindAll yields first wins.
                        Dim directResult As Streamango = (From itm As Streamango In Res Where itm._TheDefaultMark?.ToLower.Equals(TheDefaultMark)).FirstOrDefault
                        If directResult Is Nothing Then
                            Dim WithoutMark As Streamango = (From itm As Streamango In Res Where String.IsNullOrEmpty(itm._TheDefaultMark)).FirstOrDefault()

                            If WithoutMark Is Nothing Then
                                ' The first document in FindAll order, the same document the
                                ' firstofall branch would return.
                                Return Res(0)
                            Else
                                Return WithoutMark
                            End If
                        Else
                            Return directResult
                        End If
                    End Using
            End Select
        Catch ex As LiteException
            Throw New Exception(ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Lookup for FlipDrive documents, kept in the collection named by CloudsEnum.FlipDrive.
    ''' </summary>
    Public Function FlipDrive(WithA As SingleWith, Optional TheDefaultMark As String = Nothing) As FlipDrive
        Try
            Select Case WithA
                Case SingleWith.ThisID
                    Using DBx = New LiteDatabase(dbPath)
                        Dim MyCol = DBx.GetCollection(Of FlipDrive)(CloudsEnum.FlipDrive.ToString)
                        ' An empty collection simply makes FindOne return Nothing.
                        Return MyCol.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                    End Using


                Case SingleWith.First
                    Using DBx = New LiteDatabase(dbPath)
                        Dim MyCol = DBx.GetCollection(Of FlipDrive)(CloudsEnum.FlipDrive.ToString)
                        Dim Res = MyCol.FindAll
                        If Res.Count.Equals(0) Then Return Nothing
                        ' A stored mark of "" never matches a non-empty argument, and with an
                        ' empty argument it matches "" exactly.
                        Return (From itm As FlipDrive In Res Where itm._TheDefaultMark?.ToLower.Equals(TheDefaultMark)).FirstOrDefault
                    End Using
                Case SingleWith.firstofall
                    Using DBx = New LiteDatabase(dbPath)
                        Dim MyCol = DBx.GetCollection(Of FlipDrive)(CloudsEnum.FlipDrive.ToString)
                        Return MyCol.FindAll.FirstOrDefault()
                    End Using
                Case SingleWith.last
                    Using DBx = New LiteDatabase(dbPath)
                        Dim MyCol = DBx.GetCollection(Of FlipDrive)(CloudsEnum.FlipDrive.ToString)
                        Return MyCol.FindAll.LastOrDefault()
                    End Using

                Case SingleWith.first_have_this_mark
                    Using DBx = New LiteDatabase(dbPath)
                        Dim MyCol = DBx.GetCollection(Of FlipDrive)(CloudsEnum.FlipDrive.ToString)
                        Dim Res = MyCol.FindAll
                        If Res.Count.Equals(0) Then Return Nothing
                        ' An empty TheDefaultMark matches a document whose stored mark is "", but
                        ' not one whose mark is null, since ?. skips null marks.
                        Dim directResult As FlipDrive = (From itm As FlipDrive In Res Where itm._TheDefaultMark?.ToLower.Equals(TheDefaultMark)).FirstOrDefault
                        If directResult Is Nothing Then
                            Dim WithoutMark As FlipDrive = (From itm As FlipDrive In Res Where String.IsNullOrEmpty(itm._TheDefaultMark)).FirstOrDefault()

                            If WithoutMark Is Nothing Then
                                ' At least one document exists here, because an empty collection
                                ' returned earlier.
                                Return Res(0)
                            Else
                                Return WithoutMark
                            End If
                        Else
                            Return directResult
                        End If
                    End Using
            End Select
        Catch ex As LiteException
            Throw New Exception(ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Lookup for Jheberg documents, following the same per-call open, query and close sequence as
    ''' the four methods above.
    ''' </summary>
    Public Function Jheberg(WithA As SingleWith, Optional TheDefaultMark As String = Nothing) As Jheberg
        Try
            Select Case WithA
                Case SingleWith.ThisID
                    Using DBx = New LiteDatabase(dbPath)
                        Dim MyCol = DBx.GetCollection(Of Jheberg)(CloudsEnum.Jheberg.ToString)
                        ' Field name "_TheDefaultMark" must match the stored document field, or
                        ' this query finds nothing.
                        Return MyCol.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                    End Using


                Case SingleWith.First
                    Using DBx = New LiteDatabase(dbPath)
                        Dim MyCol = DBx.GetCollection(Of Jheberg)(CloudsEnum.Jheberg.ToString)
                        Dim Res = MyCol.FindAll
                        If Res.Count.Equals(0) Then Return Nothing
                        Return (From itm As Jheberg In Res Where itm._TheDefaultMark?.ToLower.Equals(TheDefaultMark)).FirstOrDefault
                    End Using
                Case SingleWith.firstofall
                    Using DBx = New LiteDatabase(dbPath)
                        Dim MyCol = DBx.GetCollection(Of Jheberg)(CloudsEnum.Jheberg.ToString)
                        ' Each call reopens the database, so two calls in a row may see different
                        ' data if the file changed between them.
                        Return MyCol.FindAll.FirstOrDefault()
                    End Using
                Case SingleWith.last
                    Using DBx = New LiteDatabase(dbPath)
                        Dim MyCol = DBx.GetCollection(Of Jheberg)(CloudsEnum.Jheberg.ToString)
                        Return MyCol.FindAll.LastOrDefault()
                    End Using

                Case SingleWith.first_have_this_mark
                    Using DBx = New LiteDatabase(dbPath)
                        Dim MyCol = DBx.GetCollection(Of Jheberg)(CloudsEnum.Jheberg.ToString)
                        Dim Res = MyCol.FindAll
                        If Res.Count.Equals(0) Then Return Nothing
                        ' Mixed-case input such as "Main" can never match here, because the left
                        ' side is always lowercase.
                        Dim directResult As Jheberg = (From itm As Jheberg In Res Where itm._TheDefaultMark?.ToLower.Equals(TheDefaultMark)).FirstOrDefault
                        If directResult Is Nothing Then
                            Dim WithoutMark As Jheberg = (From itm As Jheberg In Res Where String.IsNullOrEmpty(itm._TheDefaultMark)).FirstOrDefault()

                            If WithoutMark Is Nothing Then
                                ' Guaranteed to exist, because the Count check above returned
                                ' early on an empty collection.
                                Return Res(0)
                            Else
                                Return WithoutMark
                            End If
                        Else
                            Return directResult
                        End If
                    End Using
            End Select
        Catch ex As LiteException
            ' The wrapped exception keeps only the LiteDB message, so callers cannot tell a LiteDB
            ' failure apart from other Exception types.
            Throw New Exception(ex.Message)
        End Try

    End Function

End Class
