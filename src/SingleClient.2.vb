' Looks up one stored account record for each of five cloud types, with each method reading its
' own LiteDB collection and choosing a record by the SingleWith mode passed in. Every branch opens
' the database at dbPath, fetches the typed collection named after the matching CloudsEnum member,
' picks a record, and closes the database when its Using block ends, so no connection is shared
' between calls. All five methods use the same branch shapes: a lookup on the _TheDefaultMark
' field, the first logged-in record, the last record, and an e-mail search with two fallbacks.
' LiteDB failures reach the caller as a plain Exception carrying only the message.
Imports CloudsLoginAPI.Enums
Imports CloudsLoginAPI.Model
Imports LiteDB
Partial Public Class SingleClient
    Implements ISingle
    ''' <summary>
    ''' WithA chooses the selection rule. TheDefaultMark is read only by the TheDefaultMark and
    ''' EMail branches, as a field value or as an e-mail address, and the other branches ignore it.
    ''' </summary>
    Public Function CloudMe(ByVal [WithA] As SingleWith,
                        Optional ByVal TheDefaultMark As String = Nothing) As CloudMe Implements ISingle.CloudMe

        ' Only LiteException is caught here. A NullReferenceException raised inside one of the
        ' lambdas below reaches the caller unchanged.
        Try
            Select Case [WithA]
                Case Enums.SingleWith.TheDefaultMark
                    ' The database is opened inside each branch and disposed when control leaves
                    ' the Using block, including through Return, so the file is not held open
                    ' between calls.
                    Using db As New LiteDatabase(dbPath)
                        ' The collection name is the enum member's name, so
                        ' CloudsEnum.CloudMe.ToString gives "CloudMe". Renaming that enum member
                        ' would make every branch read a different collection.
                        Dim CLOUD_me As LiteCollection(Of CloudMe) =
                            db.GetCollection(Of CloudMe)(CloudsEnum.CloudMe.ToString)
                        ' FindOne gives the first document whose stored _TheDefaultMark equals the
                        ' argument, or Nothing when none does. If several documents share the
                        ' value, only the first is returned.
                        Dim _CloudMe As CloudMe = CLOUD_me.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return _CloudMe
                    End Using

                Case Enums.SingleWith.First
                    Using db As New LiteDatabase(dbPath)
                        Dim CLOUD_mes As LiteCollection(Of CloudMe) =
                            db.GetCollection(Of CloudMe)(CloudsEnum.CloudMe.ToString)
                        Dim CloudMes = CLOUD_mes.FindAll
                        Dim count = CloudMes.Count
                        ' An empty collection returns Nothing here. With at least one record, the
                        ' result below can still be Nothing when no record is logged in.
                        If count.Equals(0) Then
                            Return Nothing
                        Else
                            ' Takes the first record in FindAll order that is logged in. For
                            ' records X "No", Y "Yes", Z "Yes" the result is Y, and for X "No", Y
                            ' "No" it is Nothing.
                            Dim _CloudMe As CloudMe =
                                CloudMes.Where(
                                Function(T As CloudMe)
                                    ' The comparison is exact, so "yes" or "YES" does not count as
                                    ' logged in. A record whose IsLoggedIn is Nothing makes this
                                    ' call throw.
                                    Return T.IsLoggedIn.Equals("Yes")
                                End Function).FirstOrDefault
                            Return _CloudMe
                        End If
                    End Using

                Case Enums.SingleWith.Last
                    Using db As New LiteDatabase(dbPath)
                        Dim CLOUD_me As LiteCollection(Of CloudMe) =
                           db.GetCollection(Of CloudMe)(CloudsEnum.CloudMe.ToString)
                        ' LastOrDefault takes the last document in FindAll order and gives
                        ' Nothing on an empty collection, so no count check is needed.
                        Dim _CloudMe As CloudMe = CLOUD_me.FindAll.LastOrDefault
                        Return _CloudMe
                    End Using

                ' last_Active ignores IsLoggedIn and runs the same query as Last. For A, B, C in
                ' FindAll order it returns C even when only A is logged in.
                Case Enums.SingleWith.last_Active
                    Using db As New LiteDatabase(dbPath)
                        Dim CLOUD_mes As LiteCollection(Of CloudMe) =
                            db.GetCollection(Of CloudMe)(CloudsEnum.CloudMe.ToString)
                        Dim _CloudMe As CloudMe = CLOUD_mes.FindAll.LastOrDefault
                        Return _CloudMe
                    End Using

                ' In this mode TheDefaultMark carries the e-mail address to search for, not a
                ' _TheDefaultMark value.
                Case Enums.SingleWith.EMail
                    Using db As New LiteDatabase(dbPath)
                        Dim CLOUD_mes As LiteCollection(Of CloudMe) =
                            db.GetCollection(Of CloudMe)(CloudsEnum.CloudMe.ToString)
                        Dim CloudMes = CLOUD_mes.FindAll
                        Dim count = CloudMes.Count
                        If count.Equals(0) Then
                            Return Nothing
                        Else
                            ' Tries three picks in order: the first record with this e-mail that
                            ' is logged in, then the first record with this e-mail whatever its
                            ' login state, then the first record of the whole collection.
                            Dim _CloudMe As CloudMe =
                                CloudMes.Where(
                                Function(T As CloudMe)
                                    ' For string values EMail.Equals is exact and case-sensitive,
                                    ' so "A@x" does not match "a@x". A record whose EMail is
                                    ' Nothing makes this call throw.
                                    Return T.EMail.Equals(TheDefaultMark) AndAlso
                                           T.IsLoggedIn.Equals("Yes")
                                End Function).FirstOrDefault
                            ' Example with records a@x "No", b@x "Yes", a@x "Yes": for "a@x" the
                            ' first pick already returns the third record. If the third record is
                            ' "No" instead, this fallback returns the first one.
                            If _CloudMe Is Nothing Then
                                Dim _FirstOrDefault As CloudMe =
                                    CloudMes.Where(
                                    Function(T As CloudMe)
                                        Return T.EMail.Equals(TheDefaultMark)
                                    End Function).FirstOrDefault
                                If _FirstOrDefault Is Nothing Then
                                    ' When no record has the address, the caller still gets the
                                    ' collection's first record, whose EMail differs from the one
                                    ' asked for. In the example above "c@x" returns the first a@x
                                    ' record. A Nothing TheDefaultMark also ends here for string
                                    ' EMail values.
                                    Return CloudMes.ElementAtOrDefault(0)
                                Else
                                    Return _FirstOrDefault
                                End If
                            Else
                                Return _CloudMe
                            End If

                        End If
                    End Using
                ' Any other SingleWith value leaves the Select without a Return. The function then
                ' returns Nothing, since the result type is a class.
                Case Else

            End Select
        Catch ex As LiteException
            ' The failure is rewrapped as a plain Exception with the same message and no inner
            ' exception, so the LiteException type and its stack trace are lost. Callers can only
            ' catch Exception.
            Throw New Exception(ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Applies the same selection rules as CloudMe to the collection named "OpenDrive", returning
    ''' an OpenDrive record or Nothing.
    ''' </summary>
    Public Function OpenDrive(ByVal [WithA] As SingleWith,
                          Optional ByVal TheDefaultMark As String = Nothing) As OpenDrive Implements ISingle.OpenDrive

        Try
            Select Case [WithA]
                Case Enums.SingleWith.TheDefaultMark
                    Using db As New LiteDatabase(dbPath)
                        Dim CLOUD_OpenDrive As LiteCollection(Of OpenDrive) =
                            db.GetCollection(Of OpenDrive)(Enums.CloudsEnum.OpenDrive.ToString)
                        ' A call such as OpenDrive(SingleWith.TheDefaultMark, "main") returns the
                        ' first OpenDrive document whose _TheDefaultMark is "main", or Nothing.
                        Dim _OpenDrive As OpenDrive = CLOUD_OpenDrive.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return _OpenDrive
                    End Using

                Case Enums.SingleWith.First
                    Using db As New LiteDatabase(dbPath)
                        Dim CLOUD_OpenDrives As LiteCollection(Of OpenDrive) =
                            db.GetCollection(Of OpenDrive)(Enums.CloudsEnum.OpenDrive.ToString)
                        Dim _OpenDrives = CLOUD_OpenDrives.FindAll
                        Dim count = _OpenDrives.Count
                        ' The count check only settles the empty case. A non-empty collection with
                        ' no logged-in record also yields Nothing, through FirstOrDefault.
                        If count.Equals(0) Then
                            Return Nothing
                        Else
                            Dim _OpenDrive As OpenDrive =
                                _OpenDrives.Where(
                                Function(T As OpenDrive)
                                    ' The first logged-in record wins. Later logged-in records are
                                    ' never returned by this mode, whatever their order of
                                    ' insertion.
                                    Return T.IsLoggedIn.Equals("Yes")
                                End Function).FirstOrDefault
                            Return _OpenDrive
                        End If
                    End Using

                Case Enums.SingleWith.Last
                    Using db As New LiteDatabase(dbPath)
                        Dim CLOUD_OpenDrive As LiteCollection(Of OpenDrive) =
                            db.GetCollection(Of OpenDrive)(Enums.CloudsEnum.OpenDrive.ToString)
                        ' Last document in FindAll order, or Nothing when empty.
                        Dim _OpenDrive As OpenDrive = CLOUD_OpenDrive.FindAll.LastOrDefault
                        Return _OpenDrive
                    End Using

                Case Enums.SingleWith.last_Active
                    Using db As New LiteDatabase(dbPath)
                        Dim CLOUD_OpenDrives As LiteCollection(Of OpenDrive) =
                            db.GetCollection(Of OpenDrive)(Enums.CloudsEnum.OpenDrive.ToString)
                        ' The result is the same record that the Last branch gives, and login
                        ' state is not consulted.
                        Dim _OpenDrive As OpenDrive = CLOUD_OpenDrives.FindAll.LastOrDefault
                        Return _OpenDrive
                    End Using

                Case Enums.SingleWith.EMail
                    Using db As New LiteDatabase(dbPath)
                        Dim CLOUD_OpenDrives As LiteCollection(Of OpenDrive) =
                            db.GetCollection(Of OpenDrive)(Enums.CloudsEnum.OpenDrive.ToString)
                        Dim _OpenDrives = CLOUD_OpenDrives.FindAll
                        Dim count = _OpenDrives.Count
                        If count.Equals(0) Then
                            Return Nothing
                        Else
                            ' The first pick needs both conditions. Records that match only the
                            ' e-mail are left for the fallback below.
                            Dim _OpenDrive As OpenDrive =
                                _OpenDrives.Where(
                                Function(T As OpenDrive)
                                    Return T.EMail.Equals(TheDefaultMark) AndAlso
                                           T.IsLoggedIn.Equals("Yes")
                                End Function).FirstOrDefault
                            If _OpenDrive Is Nothing Then
                                Dim _FirstOrDefault As OpenDrive =
                                    _OpenDrives.Where(
                                    Function(T As OpenDrive)
                                        Return T.EMail.Equals(TheDefaultMark)
                                    End Function).FirstOrDefault
                                If _FirstOrDefault Is Nothing Then
                                    ' ElementAtOrDefault(0) cannot be Nothing at this point,
                                    ' because the empty case already returned. It therefore always
                                    ' yields the first OpenDrive record, even one with another
                                    ' address.
                                    Return _OpenDrives.ElementAtOrDefault(0)
                                Else
                                    Return _FirstOrDefault
                                End If
                            Else
                                Return _OpenDrive
                            End If
                        End If
                    End Using
                ' Unhandled modes fall out of the Select and the method returns Nothing.
                Case Else
            End Select
        Catch ex As LiteException
            ' Same rewrap as in CloudMe: only the message survives.
            Throw New Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies the same selection rules to the collection named "OwnDrive", returning an OwnDrive
    ''' record or Nothing.
    ''' </summary>
    Public Function OwnDrive(ByVal [WithA] As SingleWith,
                          Optional ByVal TheDefaultMark As String = Nothing) As OwnDrive Implements ISingle.OwnDrive

        Try
            Select Case [WithA]
                Case Enums.SingleWith.TheDefaultMark
                    Using db As New LiteDatabase(dbPath)
                        Dim CLOUD_Own As LiteCollection(Of OwnDrive) =
                            db.GetCollection(Of OwnDrive)(Enums.CloudsEnum.OwnDrive.ToString)
                        ' The query compares the stored field "_TheDefaultMark", so documents
                        ' without that field never match and the result is Nothing.
                        Dim _Own As OwnDrive = CLOUD_Own.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return _Own
                    End Using

                Case Enums.SingleWith.First
                    Using db As New LiteDatabase(dbPath)
                        Dim CLOUD_Owns As LiteCollection(Of OwnDrive) =
                            db.GetCollection(Of OwnDrive)(Enums.CloudsEnum.OwnDrive.ToString)
                        Dim _Owns = CLOUD_Owns.FindAll
                        Dim count = _Owns.Count
                        If count.Equals(0) Then
                            Return Nothing
                        Else
                            Dim _Own As OwnDrive =
                                _Owns.Where(
                                Function(T As OwnDrive)
                                    ' For records P "Yes", Q "Yes" the result is P. Callers that
                                    ' want the most recent record use Last instead.
                                    Return T.IsLoggedIn.Equals("Yes")
                                End Function).FirstOrDefault
                            Return _Own
                        End If
                    End Using

                Case Enums.SingleWith.Last
                    Using db As New LiteDatabase(dbPath)
                        Dim CLOUD_Own As LiteCollection(Of OwnDrive) =
                            db.GetCollection(Of OwnDrive)(Enums.CloudsEnum.OwnDrive.ToString)
                        ' Last document in FindAll order, or Nothing when empty.
                        Dim _Own As OwnDrive = CLOUD_Own.FindAll.LastOrDefault
                        Return _Own
                    End Using

                Case Enums.SingleWith.last_Active
                    Using db As New LiteDatabase(dbPath)
                        Dim CLOUD_Owns As LiteCollection(Of OwnDrive) =
                            db.GetCollection(Of OwnDrive)(Enums.CloudsEnum.OwnDrive.ToString)
                        ' Identical to the Last branch above: the final OwnDrive record in FindAll
                        ' order, or Nothing when the collection is empty.
                        Dim _Own As OwnDrive = CLOUD_Owns.FindAll.LastOrDefault
                        Return _Own
                    End Using

                Case Enums.SingleWith.EMail
                    Using db As New LiteDatabase(dbPath)
                        Dim CLOUD_Owns As LiteCollection(Of OwnDrive) =
                            db.GetCollection(Of OwnDrive)(Enums.CloudsEnum.OwnDrive.ToString)
                        Dim _Owns = CLOUD_Owns.FindAll
                        Dim count = _Owns.Count
                        If count.Equals(0) Then
                            Return Nothing
                        Else
                            ' An address match that is also logged in takes priority over an
                            ' earlier address match that is not. For a@x "No" followed by a@x
                            ' "Yes", the second record is returned.
                            Dim _OwnDrive As OwnDrive =
                                _Owns.Where(
                                Function(T As OwnDrive)
                                    Return T.EMail.Equals(TheDefaultMark) AndAlso
                                           T.IsLoggedIn.Equals("Yes")
                                End Function).FirstOrDefault
                            If _OwnDrive Is Nothing Then
                                Dim _FirstOrDefault As OwnDrive =
                                    _Owns.Where(
                                    Function(T As OwnDrive)
                                        Return T.EMail.Equals(TheDefaultMark)
                                    End Function).FirstOrDefault
                                If _FirstOrDefault Is Nothing Then
                                    ' Reached only when no record carries the address, so the
                                    ' returned record's EMail must be checked by callers that need
                                    ' an exact match.
                                    Return _Owns.ElementAtOrDefault(0)
                                Else
                                    Return _FirstOrDefault
                                End If
                            Else
                                Return _OwnDrive
                            End If
                        End If
                    End Using
                ' Other modes return Nothing, as in the methods above.
                Case Else
            End Select
        Catch ex As LiteException
            ' Non-LiteDB exceptions are not caught and keep their original type.
            Throw New Exception(ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Applies the same selection rules to the collection named "SmartFile", returning a SmartFile
    ''' record or Nothing.
    ''' </summary>
    Public Function SmartFile(ByVal [WithA] As SingleWith,
                      Optional ByVal TheDefaultMark As String = Nothing) As SmartFile Implements ISingle.SmartFile
        Try
            Select Case [WithA]
                Case Enums.SingleWith.TheDefaultMark
                    Using db As New LiteDatabase(dbPath)
                        Dim CLOUD_SmartFile As LiteCollection(Of SmartFile) =
                            db.GetCollection(Of SmartFile)(Enums.CloudsEnum.SmartFile.ToString)
                        ' With duplicates, for example two SmartFile documents both marked "main",
                        ' only the first found is returned.
                        Dim _SmartFile As SmartFile = CLOUD_SmartFile.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return _SmartFile
                    End Using

                Case Enums.SingleWith.First
                    Using db As New LiteDatabase(dbPath)
                        Dim CLOUD_SmartFiles As LiteCollection(Of SmartFile) =
                            db.GetCollection(Of SmartFile)(Enums.CloudsEnum.SmartFile.ToString)
                        Dim SmartFiles = CLOUD_SmartFiles.FindAll
                        Dim count = SmartFiles.Count
                        If count.Equals(0) Then
                            Return Nothing
                        Else
                            Dim _SmartFile As SmartFile =
                                SmartFiles.Where(
                                Function(t As SmartFile)
                                    ' Exact match on "Yes": a record storing "True" or "1" would
                                    ' not be treated as logged in.
                                    Return t.IsLoggedIn.Equals("Yes")
                                End Function).FirstOrDefault
                            Return _SmartFile
                        End If
                    End Using

                Case Enums.SingleWith.Last
                    Using db As New LiteDatabase(dbPath)
                        Dim CLOUD_SmartFile As LiteCollection(Of SmartFile) =
                            db.GetCollection(Of SmartFile)(Enums.CloudsEnum.SmartFile.ToString)
                        ' The last record in FindAll order, or Nothing on an empty collection, so
                        ' no count check is needed.
                        Dim _SmartFile As SmartFile = CLOUD_SmartFile.FindAll.LastOrDefault
                        Return _SmartFile
                    End Using

                Case Enums.SingleWith.last_Active
                    Using db As New LiteDatabase(dbPath)
                        Dim CLOUD_SmartFiles As LiteCollection(Of SmartFile) =
                            db.GetCollection(Of SmartFile)(Enums.CloudsEnum.SmartFile.ToString)
                        ' Same record as the Last branch. For a single stored SmartFile, both
                        ' modes return it, logged in or not.
                        Dim _SmartFile As SmartFile = CLOUD_SmartFiles.FindAll.LastOrDefault
                        Return _SmartFile
                    End Using

                Case Enums.SingleWith.EMail
                    Using db As New LiteDatabase(dbPath)
                        Dim CLOUD_SmartFiles As LiteCollection(Of SmartFile) =
                            db.GetCollection(Of SmartFile)(Enums.CloudsEnum.SmartFile.ToString)
                        Dim _SmartFiles = CLOUD_SmartFiles.FindAll
                        Dim count = _SmartFiles.Count
                        If count.Equals(0) Then
                            Return Nothing
                        Else
                            Dim _SmartFile As SmartFile =
                                _SmartFiles.Where(
                                Function(t As SmartFile)
                                    ' AndAlso evaluates the login test only for records whose
                                    ' address already matches.
                                    Return t.EMail.Equals(TheDefaultMark) AndAlso
                                           t.IsLoggedIn.Equals("Yes")
                                End Function).FirstOrDefault
                            If _SmartFile Is Nothing Then
                                Dim _FirstOrDefault As SmartFile =
                                    _SmartFiles.Where(
                                    Function(t As SmartFile)
                                        Return t.EMail.Equals(TheDefaultMark)
                                    End Function).FirstOrDefault
                                If _FirstOrDefault Is Nothing Then
                                    ' For a collection holding only b@x, a request for "a@x"
                                    ' returns that b@x record.
                                    Return _SmartFiles.ElementAtOrDefault(0)
                                Else
                                    Return _FirstOrDefault
                                End If
                            Else
                                Return _SmartFile
                            End If
                        End If
                    End Using
                ' Unlisted modes return Nothing.
                Case Else
            End Select
        Catch ex As LiteException
            ' Callers see a generic Exception whose message is the LiteDB message.
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same selection rules to the collection named "FourShared", returning a
    ''' FourShared record or Nothing.
    ''' </summary>
    Public Function FourShared(ByVal [WithA] As SingleWith,
                      Optional ByVal TheDefaultMark As String = Nothing) As FourShared Implements ISingle.FourShared

        Try
            Select Case [WithA]
                Case Enums.SingleWith.TheDefaultMark
                    Using db As New LiteDatabase(dbPath)
                        Dim CLOUD_FourShared As LiteCollection(Of FourShared) =
                            db.GetCollection(Of FourShared)(Enums.CloudsEnum.FourShared.ToString)
                        ' Nothing is returned both when no document matches and when the
                        ' collection is empty.
                        Dim _FourShared As FourShared = CLOUD_FourShared.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return _FourShared
                    End Using

                Case Enums.SingleWith.First
                    Using db As New LiteDatabase(dbPath)
                        Dim CLOUD_FourShareds As LiteCollection(Of FourShared) =
                            db.GetCollection(Of FourShared)(Enums.CloudsEnum.FourShared.ToString)
                        Dim FourShareds = CLOUD_FourShareds.FindAll
                        Dim count = FourShareds.Count
                        If count.Equals(0) Then
                            Return Nothing
                        Else
                            Dim _FourShared As FourShared =
                                FourShareds.Where(
                                Function(t As FourShared)
                                    ' For records F1 "No", F2 "No" the result is Nothing even
                                    ' though the collection holds two records.
                                    Return t.IsLoggedIn.Equals("Yes")
                                End Function).FirstOrDefault
                            Return _FourShared
                        End If
                    End Using

                Case Enums.SingleWith.Last
                    Using db As New LiteDatabase(dbPath)
                        Dim CLOUD_FourShared As LiteCollection(Of FourShared) =
                            db.GetCollection(Of FourShared)(Enums.CloudsEnum.FourShared.ToString)
                        ' The last record in FindAll order is returned regardless of its login
                        ' state.
                        Dim _FourShared As FourShared = CLOUD_FourShared.FindAll.LastOrDefault
                        Return _FourShared
                    End Using

                Case Enums.SingleWith.last_Active
                    Using db As New LiteDatabase(dbPath)
                        Dim CLOUD_FourShareds As LiteCollection(Of FourShared) =
                            db.GetCollection(Of FourShared)(Enums.CloudsEnum.FourShared.ToString)
                        ' Gives the same result as Last: for F1, F2, F3 it returns F3.
                        Dim _FourShared As FourShared = CLOUD_FourShareds.FindAll.LastOrDefault
                        Return _FourShared
                    End Using

                Case Enums.SingleWith.EMail
                    Using db As New LiteDatabase(dbPath)
                        Dim CLOUD_FourShareds As LiteCollection(Of FourShared) =
                            db.GetCollection(Of FourShared)(Enums.CloudsEnum.FourShared.ToString)
                        Dim _FourShareds = CLOUD_FourShareds.FindAll
                        Dim count = _FourShareds.Count
                        If count.Equals(0) Then
                            Return Nothing
                        Else
                            Dim _FourShared As FourShared =
                                _FourShareds.Where(
                                Function(t As FourShared)
                                    ' Example with f1 a@x "No" and f2 a@x "Yes": "a@x" returns f2
                                    ' here. If both are "No", the next fallback returns f1.
                                    Return t.EMail.Equals(TheDefaultMark) AndAlso
                                           t.IsLoggedIn.Equals("Yes")
                                End Function).FirstOrDefault
                            If _FourShared Is Nothing Then
                                Dim _FirstOrDefault As FourShared =
                                    _FourShareds.Where(
                                    Function(t As FourShared)
                                        Return t.EMail.Equals(TheDefaultMark)
                                    End Function).FirstOrDefault
                                If _FirstOrDefault Is Nothing Then
                                    ' Falls back to the first FourShared record when no address
                                    ' matches, and is never Nothing here because the empty case
                                    ' returned earlier.
                                    Return _FourShareds.ElementAtOrDefault(0)
                                Else
                                    Return _FirstOrDefault
                                End If
                            Else
                                Return _FourShared
                            End If
                        End If
                    End Using
                ' Other modes return Nothing.
                Case Else
            End Select
        Catch ex As LiteException
            ' The LiteException is replaced by a generic Exception with only its message, as in
            ' the other four methods.
            Throw New Exception(ex.Message)
        End Try

    End Function

End Class
