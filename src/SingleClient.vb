' Looks up a single stored account record for each of several cloud services in a LiteDB file,
' with one method per service and each method built the same way. Each call opens the database at
' dbPath and reads the collection named after the matching CloudsEnum member. It then picks one
' record according to the SingleWith mode and closes the database when its Using block exits, so
' no connection is held between calls. The modes choose a record by its mark field, the first
' usable record, the first or last record of any kind, or a record that needs token renewal with
' step-by-step fallbacks. LiteDB errors reach callers as a plain Exception carrying only the
' message.
Imports CloudsLoginAPI.Enums
Imports CloudsLoginAPI.Model
Imports LiteDB

Partial Public Class SingleClient
    Implements ISingle

    ''' <summary>
    ''' Returns one Koofer record chosen by WithA. TheDefaultMark is read only in SpecMark mode, and
    ''' in the other modes a record counts as usable when its Token is not empty.
    ''' </summary>
    Public Function Koofer(WithA As SingleWith, Optional TheDefaultMark As String = Nothing) As Model.Koofer Implements ISingle.Koofer

        Try
            ' Any WithA value without a matching case leaves the Select and falls through to the
            ' final Return Nothing.
            Select Case WithA
                Case SingleWith.SpecMark
                    ' Using disposes the database even when Return leaves from inside the block,
                    ' so the file is released before the caller receives the record.
                    Using db = New LiteDatabase(dbPath)
                        ' The collection name is the enum member's name as text, so
                        ' CloudsEnum.Koofer reads the collection named Koofer.
                        Dim Peoples = db.GetCollection(Of Model.Koofer)(CloudsEnum.Koofer.ToString)
                        Dim People As Model.Koofer
                        ' FindOne returns the first document whose stored _TheDefaultMark equals
                        ' the argument, or Nothing when none matches. When the optional argument
                        ' is omitted, the query is built with Nothing.
                        People = Peoples.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return People
                    End Using
                Case SingleWith.First
                    Using db = New LiteDatabase(dbPath)
                        Dim Users = db.GetCollection(Of Model.Koofer)(CloudsEnum.Koofer.ToString)
                        Dim UserList = Users.FindAll
                        Dim CountUser = UserList.Count
                        ' An empty collection returns Nothing at once. Otherwise the first record
                        ' with a non-empty Token is returned, and the result is still Nothing if
                        ' every Token is empty. VB string equality treats Nothing as equal to "",
                        ' so a Token of Nothing counts as empty.
                        If CountUser.Equals(0) Then Return Nothing Else Return UserList.Where(Function(e) Not e.Token = "").FirstOrDefault()
                    End Using
                Case SingleWith.FirstAny
                    Using db = New LiteDatabase(dbPath)
                        Dim Users = db.GetCollection(Of Model.Koofer)(CloudsEnum.Koofer.ToString)
                        ' Ignores token state and returns whichever record FindAll yields first,
                        ' or Nothing for an empty collection.
                        Return Users.FindAll.FirstOrDefault()
                    End Using
                Case SingleWith.Last
                    Using db = New LiteDatabase(dbPath)
                        Dim Users = db.GetCollection(Of Model.Koofer)(CloudsEnum.Koofer.ToString)
                        ' Returns the final record in FindAll order, or Nothing when the
                        ' collection is empty.
                        Return Users.FindAll.LastOrDefault()
                    End Using
                Case SingleWith.For_Refresh_Token                ' اخرین شی برای برای دریافت توکین بعد از اتمام
                    Using db = New LiteDatabase(dbPath)
                        Dim Users = db.GetCollection(Of Model.Koofer)(CloudsEnum.Koofer.ToString)
                        Dim UserList = Users.FindAll
                        Dim CountUser = UserList.Count
                        If CountUser.Equals(0) Then Return Nothing
                        ' ابتدا کسانی که فقط کد دسترسی دارند را برمی گرداند
                        Dim NeedRefeshToken = UserList.Where(Function(e) Not e.RefreshToken = "").FirstOrDefault()
                        ' Priority is: the first record with a RefreshToken, then the first with
                        ' an empty AccessToken, then the first record. For example, with A (no
                        ' RefreshToken, AccessToken "x") and B (RefreshToken "r"), B is returned.
                        ' If B also lacked a RefreshToken, A would still be returned as the first
                        ' record.
                        If NeedRefeshToken Is Nothing Then
                            ' ابتدا کسانی که کد دسترسی خالی
                            Dim AceesToken = UserList.Where(Function(e) e.AccessToken = "").FirstOrDefault()
                            If AceesToken Is Nothing Then
                                ' در آخر کد اولی که کد دسترسی دارد برمیگرداند
                                Return UserList.ElementAtOrDefault(0)
                            End If
                            Return AceesToken
                        End If
                        Return NeedRefeshToken
                    End Using
            End Select
        Catch ex As LiteException
            ' Only LiteException is caught, and it is replaced by a plain Exception with the same
            ' message text. Callers therefore cannot catch LiteException from this method.
            Throw New Exception(ex.Message)
        End Try
        ' Reached only when WithA matches none of the five handled modes.
        Return Nothing
    End Function

    ''' <summary>
    ''' Same selection scheme as Koofer, but HiDrive records are judged by IsExpired and TokenInfo
    ''' rather than by token strings.
    ''' </summary>
    Public Function HiDrive(WithA As SingleWith, Optional TheDefaultMark As String = Nothing) As Model.HiDrive Implements ISingle.HiDrive

        Try
            Select Case WithA
                Case SingleWith.SpecMark
                    Using db = New LiteDatabase(dbPath)
                        Dim Peoples = db.GetCollection(Of Model.HiDrive)(CloudsEnum.HiDrive.ToString)
                        Dim People As Model.HiDrive
                        People = Peoples.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return People
                    End Using
                Case SingleWith.First
                    Using db = New LiteDatabase(dbPath)
                        Dim Users = db.GetCollection(Of Model.HiDrive)(CloudsEnum.HiDrive.ToString)
                        Dim UserList = Users.FindAll
                        Dim CountUser = UserList.Count
                        ' First mode returns the first record that is not expired. If every record
                        ' is expired, the result is Nothing even though the collection holds data.
                        If CountUser.Equals(0) Then Return Nothing Else Return UserList.Where(Function(e) Not e.IsExpired).FirstOrDefault()
                    End Using
                Case SingleWith.FirstAny
                    Using db = New LiteDatabase(dbPath)
                        Dim Users = db.GetCollection(Of Model.HiDrive)(CloudsEnum.HiDrive.ToString)
                        Return Users.FindAll.FirstOrDefault()
                    End Using
                Case SingleWith.Last
                    Using db = New LiteDatabase(dbPath)
                        Dim Users = db.GetCollection(Of Model.HiDrive)(CloudsEnum.HiDrive.ToString)
                        Return Users.FindAll.LastOrDefault()
                    End Using

                Case SingleWith.For_Refresh_Token     ' اخرین شی برای برای دریافت توکین بعد از اتمام
                    Using db = New LiteDatabase(dbPath)
                        Dim Users = db.GetCollection(Of Model.HiDrive)(CloudsEnum.HiDrive.ToString)
                        Dim UserList = Users.FindAll
                        Dim CountUser = UserList.Count
                        If CountUser.Equals(0) Then Return Nothing
                        ' Renewal prefers an expired record, because it already has token data
                        ' that needs renewing.
                        Dim NeedRefeshToken = UserList.Where(Function(e) e.IsExpired).FirstOrDefault()
                        If NeedRefeshToken Is Nothing Then
                            ' With nothing expired, a record whose TokenInfo is Nothing comes
                            ' next. For example, with A (not expired, TokenInfo set) and B
                            ' (TokenInfo Nothing), B is returned. If both had TokenInfo, A would
                            ' be returned by the first-record fallback.
                            Dim AceesToken = UserList.Where(Function(e) e.TokenInfo Is Nothing).FirstOrDefault()
                            If AceesToken Is Nothing Then
                                ' در آخر کد اولی که کد دسترسی دارد برمیگرداند
                                Return UserList.ElementAtOrDefault(0)
                            End If
                            Return AceesToken
                        End If
                        Return NeedRefeshToken
                    End Using
            End Select
        Catch ex As LiteException
            Throw New Exception(ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Box records follow the same scheme, using AccessTokenIsExpired and TokenInfo to judge
    ''' whether a record is usable.
    ''' </summary>
    Public Function Box(WithA As SingleWith, Optional TheDefaultMark As String = Nothing) As Model.Box Implements ISingle.Box

        Try
            Select Case WithA
                Case SingleWith.SpecMark
                    Using db = New LiteDatabase(dbPath)
                        Dim Peoples = db.GetCollection(Of Model.Box)(CloudsEnum.Box.ToString)
                        Dim People As Model.Box
                        ' Matches on the same _TheDefaultMark field name as the other services, so
                        ' the stored field name must be identical across all the model types.
                        People = Peoples.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return People
                    End Using
                Case SingleWith.First
                    Using db = New LiteDatabase(dbPath)
                        Dim Users = db.GetCollection(Of Model.Box)(CloudsEnum.Box.ToString)
                        Dim UserList = Users.FindAll
                        Dim CountUser = UserList.Count
                        ' First mode skips records whose access token is flagged expired and
                        ' returns the first one that is still valid, or Nothing if none is.
                        If CountUser.Equals(0) Then Return Nothing Else Return UserList.Where(Function(e) e.AccessTokenIsExpired = False).FirstOrDefault()
                    End Using
                Case SingleWith.FirstAny
                    Using db = New LiteDatabase(dbPath)
                        Dim Users = db.GetCollection(Of Model.Box)(CloudsEnum.Box.ToString)
                        Return Users.FindAll.FirstOrDefault()
                    End Using
                Case SingleWith.Last
                    Using db = New LiteDatabase(dbPath)
                        Dim Users = db.GetCollection(Of Model.Box)(CloudsEnum.Box.ToString)
                        Return Users.FindAll.LastOrDefault()
                    End Using

                Case SingleWith.For_Refresh_Token
                    Using db = New LiteDatabase(dbPath)
                        Dim Users = db.GetCollection(Of Model.Box)(CloudsEnum.Box.ToString)
                        Dim UserList = Users.FindAll
                        Dim CountUser = UserList.Count
                        If CountUser.Equals(0) Then Return Nothing
                        ' An expired access token takes priority, then a record with no TokenInfo,
                        ' then the first record. In an empty collection the method has already
                        ' returned Nothing two lines above.
                        Dim NewAccessToken = UserList.Where(Function(e) e.AccessTokenIsExpired = True).FirstOrDefault()
                        If NewAccessToken Is Nothing Then
                            Dim AceesToken = UserList.Where(Function(e) e.TokenInfo Is Nothing).FirstOrDefault()
                            If AceesToken Is Nothing Then
                                ' در آخر کد اولی که کد دسترسی دارد برمیگرداند
                                Return UserList.ElementAtOrDefault(0)
                            End If
                            Return AceesToken
                        End If
                        Return NewAccessToken
                    End Using
            End Select
        Catch ex As LiteException
            ' LiteDB failures are rethrown as a plain Exception that keeps only the message text.
            Throw New Exception(ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' DriveOnWeb selection mirrors HiDrive, using IsExpired for usability and TokenInfo Nothing as
    ''' the second renewal choice.
    ''' </summary>
    Public Function DriveOnWeb(WithA As SingleWith, Optional TheDefaultMark As String = Nothing) As Model.DriveOnWeb Implements ISingle.DriveOnWeb
        Try
            Select Case WithA
                Case SingleWith.SpecMark
                    Using db = New LiteDatabase(dbPath)
                        Dim Peoples = db.GetCollection(Of Model.DriveOnWeb)(CloudsEnum.DriveOnWeb.ToString)
                        Dim People As Model.DriveOnWeb
                        People = Peoples.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return People
                    End Using
                Case SingleWith.First
                    Using db = New LiteDatabase(dbPath)
                        Dim Users = db.GetCollection(Of Model.DriveOnWeb)(CloudsEnum.DriveOnWeb.ToString)
                        Dim UserList = Users.FindAll
                        Dim CountUser = UserList.Count
                        ' Returns the first record whose IsExpired is False. Unlike FirstAny, it
                        ' never falls back to an expired record.
                        If CountUser.Equals(0) Then Return Nothing Else Return UserList.Where(Function(e) e.IsExpired = False).FirstOrDefault()
                    End Using
                Case SingleWith.FirstAny
                    Using db = New LiteDatabase(dbPath)
                        Dim Users = db.GetCollection(Of Model.DriveOnWeb)(CloudsEnum.DriveOnWeb.ToString)
                        Return Users.FindAll.FirstOrDefault()
                    End Using
                Case SingleWith.Last
                    Using db = New LiteDatabase(dbPath)
                        Dim Users = db.GetCollection(Of Model.DriveOnWeb)(CloudsEnum.DriveOnWeb.ToString)
                        Return Users.FindAll.LastOrDefault()
                    End Using
                Case SingleWith.For_Refresh_Token
                    Using db = New LiteDatabase(dbPath)
                        Dim Users = db.GetCollection(Of Model.DriveOnWeb)(CloudsEnum.DriveOnWeb.ToString)
                        Dim UserList = Users.FindAll
                        Dim CountUser = UserList.Count
                        If CountUser.Equals(0) Then Return Nothing
                        ' With records A (not expired) and B (expired), B is chosen for renewal
                        ' even though A comes first.
                        Dim NewAccessToken = UserList.Where(Function(e) e.IsExpired = True).FirstOrDefault()
                        If NewAccessToken Is Nothing Then
                            ' Only checked when no record is expired. A record whose TokenInfo is
                            ' Nothing is preferred over the plain first-record fallback below.
                            Dim AceesToken = UserList.Where(Function(e) e.TokenInfo Is Nothing).FirstOrDefault()
                            If AceesToken Is Nothing Then
                                ' در آخر کد اولی که کد دسترسی دارد برمیگرداند
                                Return UserList.ElementAtOrDefault(0)
                            End If
                            Return AceesToken
                        End If
                        Return NewAccessToken
                    End Using
            End Select
        Catch ex As LiteException
            Throw New Exception(ex.Message)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' PowerFolder records carry no token flags, so usability is judged by the SessionKey and
    ''' Captcha strings instead.
    ''' </summary>
    Public Function PowerFolder(WithA As SingleWith, Optional TheDefaultMark As String = Nothing) As Model.PowerFolder Implements ISingle.PowerFolder
        Try
            Select Case WithA
                Case SingleWith.SpecMark
                    Using db = New LiteDatabase(dbPath)
                        Dim Peoples = db.GetCollection(Of Model.PowerFolder)(CloudsEnum.PowerFolder.ToString)
                        Dim People As Model.PowerFolder
                        People = Peoples.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return People
                    End Using
                Case SingleWith.First
                    Using db = New LiteDatabase(dbPath)
                        Dim Users = db.GetCollection(Of Model.PowerFolder)(CloudsEnum.PowerFolder.ToString)
                        Dim UserList = Users.FindAll
                        Dim CountUser = UserList.Count
                        ' First mode returns the first record holding a SessionKey. As with
                        ' Koofer, a SessionKey of Nothing compares equal to "" and is treated as
                        ' empty.
                        If CountUser.Equals(0) Then Return Nothing Else Return UserList.Where(Function(e) Not e.SessionKey = "").FirstOrDefault()
                    End Using
                Case SingleWith.FirstAny
                    Using db = New LiteDatabase(dbPath)
                        Dim Users = db.GetCollection(Of Model.PowerFolder)(CloudsEnum.PowerFolder.ToString)
                        Return Users.FindAll.FirstOrDefault()
                    End Using
                Case SingleWith.Last
                    Using db = New LiteDatabase(dbPath)
                        Dim Users = db.GetCollection(Of Model.PowerFolder)(CloudsEnum.PowerFolder.ToString)
                        Return Users.FindAll.LastOrDefault()
                    End Using
                Case SingleWith.For_Refresh_Token
                    Using db = New LiteDatabase(dbPath)
                        Dim Users = db.GetCollection(Of Model.PowerFolder)(CloudsEnum.PowerFolder.ToString)
                        Dim UserList = Users.FindAll
                        Dim CountUser = UserList.Count
                        If CountUser.Equals(0) Then Return Nothing
                        ' Renewal here looks for the first record without a SessionKey, which is
                        ' the reverse of the test in First mode.
                        Dim NewAccessToken = UserList.Where(Function(e) e.SessionKey = "").FirstOrDefault()
                        If NewAccessToken Is Nothing Then
                            ' When every record has a SessionKey, the first record with an empty
                            ' Captcha is chosen. For example, with A (SessionKey "s", Captcha "c")
                            ' and B (SessionKey "t", Captcha ""), B is returned. If both had a
                            ' Captcha, A would be returned.
                            Dim AceesToken = UserList.Where(Function(e) e.Captcha = "").FirstOrDefault()
                            If AceesToken Is Nothing Then
                                ' در آخر کد اولی که کد دسترسی دارد برمیگرداند
                                Return UserList.ElementAtOrDefault(0)
                            End If
                            Return AceesToken
                        End If
                        Return NewAccessToken
                    End Using
            End Select
        Catch ex As LiteException
            ' The LiteException is replaced by a plain Exception, so its exception type is not
            ' visible to callers.
            Throw New Exception(ex.Message)
        End Try
        ' Reached only for a WithA value outside the handled modes, which then yields Nothing
        ' rather than an error.
        Return Nothing
    End Function


End Class
