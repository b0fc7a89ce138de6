''' <summary>
''' Slips once seen to give a wrong account or a throw.
''' </summary>
Public Class SlipTests
    Inherits AccountFile

    <Fact>
    Public Sub EachFunction_ReadsItsOwnServicesCollection()
        Save(CloudsEnum.Hxload, New Hxload With {._TheDefaultMark = "Hxload"})
        Save(CloudsEnum.DDLto, New DDLto With {._TheDefaultMark = "DDLto"})
        Save(CloudsEnum.Saruch, New Saruch With {._TheDefaultMark = "Saruch"})
        Save(CloudsEnum.JetLoad, New JetLoad With {._TheDefaultMark = "JetLoad"})
        Save(CloudsEnum.PushBullet, New PushBullet With {._TheDefaultMark = "pushbullet"})
        Save(CloudsEnum.RapidVideo, New RapidVideo With {._TheDefaultMark = "rapidvideo"})
        ' Each rule that Client accepts is tried in turn, so every rule must land on the one
        ' account saved for DDLto or JetLoad and never on an account saved for another service.
        For Each rule In {SingleWith.Default, SingleWith.Type, SingleWith.First, SingleWith.Last, SingleWith.Select}
            ' Each saved mark names its own service, so a returned mark that differs shows which
            ' collection the lookup actually read.
            Assert.Equal("DDLto", Client.DDLto(rule, "DDLto")._TheDefaultMark)
            Assert.Equal("JetLoad", Client.JetLoad(rule, "JetLoad")._TheDefaultMark)
        Next
        ' Direct is given its own rule list. VB identifiers ignore case, so SingleWith.last is the
        ' same member as SingleWith.Last, and SingleWith.First is the same as SingleWith.first.
        For Each rule In {SingleWith.ThisID, SingleWith.First, SingleWith.firstofall, SingleWith.last, SingleWith.first_have_this_mark}
            Assert.Equal("rapidvideo", Direct.RapidVideo(rule, "rapidvideo")._TheDefaultMark)
        Next
    End Sub

    <Fact>
    Public Sub Last_GivesTheLastAccount()
        ' Two accounts per service, marked "a" then "b", so only the second one should satisfy
        ' Last.
        Save(CloudsEnum.CloudMe, New CloudMe With {._TheDefaultMark = "a"}, New CloudMe With {._TheDefaultMark = "b"})
        Save(CloudsEnum.OpenDrive, New OpenDrive With {._TheDefaultMark = "a"}, New OpenDrive With {._TheDefaultMark = "b"})
        Save(CloudsEnum.OwnDrive, New OwnDrive With {._TheDefaultMark = "a"}, New OwnDrive With {._TheDefaultMark = "b"})
        Assert.Equal("b", Client.CloudMe(SingleWith.Last)._TheDefaultMark)
        Assert.Equal("b", Client.OpenDrive(SingleWith.Last)._TheDefaultMark)
        Assert.Equal("b", Client.OwnDrive(SingleWith.Last)._TheDefaultMark)
    End Sub

    <Fact>
    Public Sub LowerCaseMarkRules_PassOverAnAccountWithNoMark()
        ' Each service gets three accounts: "Main", one with no mark left as Nothing, then "work".
        ' The unmarked one sits in the middle so that each rule has to pass over it or pick it.
        Save(CloudsEnum.RapidVideo, New RapidVideo With {._TheDefaultMark = "Main"}, New RapidVideo, New RapidVideo With {._TheDefaultMark = "work"})
        Save(CloudsEnum.VidCloud, New VidCloud With {._TheDefaultMark = "Main"}, New VidCloud, New VidCloud With {._TheDefaultMark = "work"})
        Save(CloudsEnum.Streamango, New Streamango With {._TheDefaultMark = "Main"}, New Streamango, New Streamango With {._TheDefaultMark = "work"})
        Save(CloudsEnum.FlipDrive, New FlipDrive With {._TheDefaultMark = "Main"}, New FlipDrive, New FlipDrive With {._TheDefaultMark = "work"})
        Save(CloudsEnum.Jheberg, New Jheberg With {._TheDefaultMark = "Main"}, New Jheberg, New Jheberg With {._TheDefaultMark = "work"})
        ' Each lookup returns Object, so the later _TheDefaultMark reads are late-bound member
        ' accesses.
        Dim lookUps As New List(Of Func(Of SingleWith, String, Object)) From {
            Function(rule, mark) Direct.RapidVideo(rule, mark),
            Function(rule, mark) Direct.VidCloud(rule, mark),
            Function(rule, mark) Direct.Streamango(rule, mark),
            Function(rule, mark) Direct.FlipDrive(rule, mark),
            Function(rule, mark) Direct.Jheberg(rule, mark)}
        For Each lookUp In lookUps
            ' No account carries the mark "other", yet the test expects an account back: the
            ' unmarked one, with a Nothing mark, rather than Nothing itself.
            Dim unmarked = lookUp(SingleWith.first_have_this_mark, "other")
            Assert.NotNull(unmarked)
            Assert.Null(unmarked._TheDefaultMark)
            Assert.Equal("work", CStr(lookUp(SingleWith.first_have_this_mark, "work")._TheDefaultMark))
            ' The lower-case "main" still expects the first account, "Main", under First.
            Assert.Equal("Main", CStr(lookUp(SingleWith.First, "main")._TheDefaultMark))
        Next
    End Sub
    <Fact>
    Public Sub Random_PicksAmongAllAccounts()
        ' The second Cloudinary account is flagged as default, and Random must still return both
        ' accounts, so that flag must not narrow the pick.
        Save(CloudsEnum.Cloudinary, New Cloudinary With {._TheDefaultMark = "a"}, New Cloudinary With {._TheDefaultMark = "b", ._IsDefault = True})
        Save(CloudsEnum.Hostr, New Hostr With {._TheDefaultMark = "a"}, New Hostr With {._TheDefaultMark = "b"})
        Save(CloudsEnum.RGHost, New RGHost With {._TheDefaultMark = "a"}, New RGHost With {._TheDefaultMark = "b"})
        Save(CloudsEnum.Gett, New Gett With {._TheDefaultMark = "a"}, New Gett With {._TheDefaultMark = "b"})
        Save(CloudsEnum.VeryStream, New VeryStream With {._TheDefaultMark = "a"}, New VeryStream With {._TheDefaultMark = "b"})
        Dim lookUps As New List(Of Func(Of Object)) From {
            Function() Client.Cloudinary(SingleWith.Random),
            Function() Client.Hostr(SingleWith.Random),
            Function() Client.RGHost(SingleWith.Random),
            Function() Client.Gett(SingleWith.Random),
            Function() Client.VeryStream(SingleWith.Random)}
        For Each lookUp In lookUps
            Dim seen As New HashSet(Of String)
            ' 64 draws leave room for both marks to appear.
            For i = 1 To 64
                ' The ?. operator turns a Nothing account into a Nothing entry in the set, so the
                ' equality below fails instead of a NullReferenceException being thrown.
                seen.Add(lookUp()?._TheDefaultMark)
            Next
            ' The sorted set must equal exactly "a" and "b": a missing mark or any extra value,
            ' Nothing included, fails.
            Assert.Equal({"a", "b"}, seen.OrderBy(Function(mark) mark))
        Next
    End Sub

End Class
