''' <summary>
''' One test per family of five services: every rule of the family, on one of its services.
''' </summary>
Public Class RuleFamilyTests
    Inherits AccountFile

    <Fact>
    Public Sub TokenFamily_Koofer()
        ' Account a has only an AccessToken, b only a Token, and c all three, so each token rule
        ' lands on a known account.
        Save(CloudsEnum.Koofer,
             New Koofer With {._TheDefaultMark = "a", .AccessToken = "x"},
             New Koofer With {._TheDefaultMark = "b", .Token = "t"},
             New Koofer With {._TheDefaultMark = "c", .Token = "t", .RefreshToken = "r", .AccessToken = "y"})
        Assert.Equal("b", Client.Koofer(SingleWith.SpecMark, "b")._TheDefaultMark)
        ' First skips a, which has no Token, and gives b, while FirstAny on the next line takes a,
        ' the first stored account.
        Assert.Equal("b", Client.Koofer(SingleWith.First)._TheDefaultMark)
        Assert.Equal("a", Client.Koofer(SingleWith.FirstAny)._TheDefaultMark)
        Assert.Equal("c", Client.Koofer(SingleWith.Last)._TheDefaultMark)
        ' c is the only account with a RefreshToken, so For_Refresh_Token gives c without reaching
        ' its fallback.
        Assert.Equal("c", Client.Koofer(SingleWith.For_Refresh_Token)._TheDefaultMark)
    End Sub

    <Fact>
    Public Sub LoginFamily_SmartFile()
        ' Only b is signed in ("Yes"), so First, which gives b, differs from the first stored
        ' account, a.
        Save(CloudsEnum.SmartFile,
             New SmartFile With {._TheDefaultMark = "a", .EMail = "x@mail", .IsLoggedIn = "No"},
             New SmartFile With {._TheDefaultMark = "b", .EMail = "y@mail", .IsLoggedIn = "Yes"},
             New SmartFile With {._TheDefaultMark = "c", .EMail = "z@mail", .IsLoggedIn = "No"})
        Assert.Equal("a", Client.SmartFile(SingleWith.TheDefaultMark, "a")._TheDefaultMark)
        Assert.Equal("b", Client.SmartFile(SingleWith.First)._TheDefaultMark)
        Assert.Equal("c", Client.SmartFile(SingleWith.Last)._TheDefaultMark)
        ' last_Active gives c, the last stored account, although c is not signed in.
        Assert.Equal("c", Client.SmartFile(SingleWith.last_Active)._TheDefaultMark)
        ' Signed in with the address, then any account with it, then the first account.
        Assert.Equal("b", Client.SmartFile(SingleWith.EMail, "y@mail")._TheDefaultMark)
        ' z@mail belongs only to c, which is not signed in, so the second step finds it. On the
        ' next line, q@mail fits no account and falls to the first account, a.
        Assert.Equal("c", Client.SmartFile(SingleWith.EMail, "z@mail")._TheDefaultMark)
        Assert.Equal("a", Client.SmartFile(SingleWith.EMail, "q@mail")._TheDefaultMark)
    End Sub

    <Fact>
    Public Sub TextDefaultFamily_Zaclys()
        ' b's _TheDefault is "True", a's is "False" and c's is left Nothing, so only b counts as
        ' the default.
        Save(CloudsEnum.Zaclys,
             New Zaclys With {._TheDefaultMark = "a", ._TheDefault = "False"},
             New Zaclys With {._TheDefaultMark = "b", ._TheDefault = "True"},
             New Zaclys With {._TheDefaultMark = "c"})
        Assert.Equal("c", Client.Zaclys(SingleWith.FindeOneMark, "c")._TheDefaultMark)
        Assert.Equal("c", Client.Zaclys(SingleWith.FirstOrDefaultWhereTheDefaultMark, "c")._TheDefaultMark)
        ' FirstOrDefaultWhereTheDefaultMark has no fallback, so an unknown mark gives Nothing.
        Assert.Null(Client.Zaclys(SingleWith.FirstOrDefaultWhereTheDefaultMark, "other"))
        Assert.Equal("a", Client.Zaclys(SingleWith.FirstOrDefault)._TheDefaultMark)
        Assert.Equal("c", Client.Zaclys(SingleWith.LastOrDefault)._TheDefaultMark)
        Assert.Equal("c", Client.Zaclys(SingleWith.FindOneTheDefaulElse, "c")._TheDefaultMark)
        ' With an unknown mark, FindOneTheDefaulElse moves on to b, the account whose _TheDefault
        ' is "True".
        Assert.Equal("b", Client.Zaclys(SingleWith.FindOneTheDefaulElse, "other")._TheDefaultMark)
    End Sub

    <Fact>
    Public Sub FlagFamily_TeraCloud()
        Save(CloudsEnum.TeraCloud,
             New TeraCloud With {._TheDefaultMark = "a"},
             New TeraCloud With {._TheDefaultMark = "b", .IsDefault = True},
             New TeraCloud With {._TheDefaultMark = "c"})
        ' In this family First takes the mark passed with it, so "c" gives c rather than the first
        ' stored account.
        Assert.Equal("c", Client.TeraCloud(SingleWith.First, "c")._TheDefaultMark)
        ' Last expects b, the IsDefault account, rather than c, the last stored account.
        Assert.Equal("b", Client.TeraCloud(SingleWith.Last)._TheDefaultMark)
        Assert.Equal("a", Client.TeraCloud(SingleWith.Default)._TheDefaultMark)
        Assert.Equal("c", Client.TeraCloud(SingleWith.DefaultItem)._TheDefaultMark)
        ' Active gives b, the one account with IsDefault True.
        Assert.Equal("b", Client.TeraCloud(SingleWith.Active)._TheDefaultMark)
    End Sub

    <Fact>
    Public Sub LoginProFamily_MediaFire()
        ' a is pro but not signed in, b is signed in but not pro, and c is neither.
        Save(CloudsEnum.MediaFire,
             New MediaFire With {._TheDefaultMark = "a", .IsPro = True},
             New MediaFire With {._TheDefaultMark = "b", .LoginStatus = True},
             New MediaFire With {._TheDefaultMark = "c"})
        Assert.Equal("c", Client.MediaFire(SingleWith.WithTheDefaultMark, "c")._TheDefaultMark)
        Assert.Equal("b", Client.MediaFire(SingleWith.WithLogin)._TheDefaultMark)
        Assert.Equal("a", Client.MediaFire(SingleWith.WithFirst)._TheDefaultMark)
        Assert.Equal("c", Client.MediaFire(SingleWith.WithLast)._TheDefaultMark)
        ' WithSmart gives b because its first step looks for a signed-in account; a, though first
        ' and pro, is only the fallback.
        Assert.Equal("b", Client.MediaFire(SingleWith.WithSmart)._TheDefaultMark)
    End Sub

    <Fact>
    Public Sub IsDefaultFamily_Cloudinary()
        Save(CloudsEnum.Cloudinary,
             New Cloudinary With {._TheDefaultMark = "a"},
             New Cloudinary With {._TheDefaultMark = "b", ._IsDefault = True},
             New Cloudinary With {._TheDefaultMark = "c"})
        Assert.Equal("c", Client.Cloudinary(SingleWith.TheDefaultMark, "c")._TheDefaultMark)
        ' Random may give any saved account, so the test only checks that the mark is one of the
        ' three.
        Assert.Contains(Client.Cloudinary(SingleWith.Random)._TheDefaultMark, {"a", "b", "c"})
        Assert.Equal("a", Client.Cloudinary(SingleWith.FirstOne)._TheDefaultMark)
        Assert.Equal("c", Client.Cloudinary(SingleWith.LastOne)._TheDefaultMark)
        ' Default with mark "c" still gives b, because the flagged account is tried before the
        ' mark.
        Assert.Equal("b", Client.Cloudinary(SingleWith.Default, "c")._TheDefaultMark)
    End Sub

    <Fact>
    Public Sub OwnNameFamily_Hxload()
        ' The second account's mark equals the service's own name, which is what Type and Select
        ' look for.
        Save(CloudsEnum.Hxload,
             New Hxload With {._TheDefaultMark = "Work"},
             New Hxload With {._TheDefaultMark = "Hxload"},
             New Hxload With {._TheDefaultMark = "Home"})
        ' In this family Default takes the given mark, so "Home" gives Home.
        Assert.Equal("Home", Client.Hxload(SingleWith.Default, "Home")._TheDefaultMark)
        Assert.Equal("Hxload", Client.Hxload(SingleWith.Type)._TheDefaultMark)
        Assert.Equal("Work", Client.Hxload(SingleWith.First)._TheDefaultMark)
        Assert.Equal("Home", Client.Hxload(SingleWith.Last)._TheDefaultMark)
        Assert.Equal("Home", Client.Hxload(SingleWith.Select, "Home")._TheDefaultMark)
        ' An unknown mark makes Select fall back to the own-name account, Hxload. Without that
        ' account, FallbackTests expects the first account instead.
        Assert.Equal("Hxload", Client.Hxload(SingleWith.Select, "Other")._TheDefaultMark)
    End Sub

    <Fact>
    Public Sub LowerCaseMarkFamily_VidCloud()
        Save(CloudsEnum.VidCloud,
             New VidCloud With {._TheDefaultMark = "Main"},
             New VidCloud With {._TheDefaultMark = "work"},
             New VidCloud With {._TheDefaultMark = "Spare"})
        ' Mixed-case marks show which side of the comparison is lower-cased.
        Assert.Equal("work", Direct.VidCloud(SingleWith.ThisID, "work")._TheDefaultMark)
        ' Only the stored mark is lower-cased.
        Assert.Equal("Main", Direct.VidCloud(SingleWith.First, "main")._TheDefaultMark)
        ' First with "Main" finds nothing, because the stored "Main" becomes "main" while the
        ' given mark is used as passed.
        Assert.Null(Direct.VidCloud(SingleWith.First, "Main"))
        Assert.Equal("Main", Direct.VidCloud(SingleWith.firstofall)._TheDefaultMark)
        ' SingleWith.last is SingleWith.Last, since Visual Basic names are not case-sensitive.
        Assert.Equal("Spare", Direct.VidCloud(SingleWith.last)._TheDefaultMark)
        Assert.Equal("Spare", Direct.VidCloud(SingleWith.first_have_this_mark, "spare")._TheDefaultMark)
        ' first_have_this_mark falls back to the first account, Main, when no lower-cased mark
        ' matches.
        Assert.Equal("Main", Direct.VidCloud(SingleWith.first_have_this_mark, "other")._TheDefaultMark)
    End Sub

    <Fact>
    Public Sub DefaultRecentFamily_WeTransfer()
        ' b carries IsDefault and c carries IsRecent, so the first step of Max finds b.
        Save(CloudsEnum.WeTransfer,
             New WeTransfer With {._TheDefaultMark = "a"},
             New WeTransfer With {._TheDefaultMark = "b", .IsDefault = True},
             New WeTransfer With {._TheDefaultMark = "c", .IsRecent = True})
        Assert.Equal("c", Client.WeTransfer(SingleWith.TheDefaultMark, "c")._TheDefaultMark)
        ' FirstRank, like Max, gives b, the flagged default.
        Assert.Equal("b", Client.WeTransfer(SingleWith.FirstRank)._TheDefaultMark)
        Assert.Equal("a", Client.WeTransfer(SingleWith.IndexFirst)._TheDefaultMark)
        Assert.Equal("c", Client.WeTransfer(SingleWith.IndexLast)._TheDefaultMark)
        Assert.Equal("b", Client.WeTransfer(SingleWith.Max)._TheDefaultMark)
    End Sub

    <Fact>
    Public Sub NullMarkFamily_MagentaCLOUD()
        Save(CloudsEnum.MagentaCLOUD,
             New MagentaCLOUD With {.DefaultMark = "a"},
             New MagentaCLOUD With {.DefaultMark = Nothing},
             New MagentaCLOUD With {.DefaultMark = "c"})
        ' The stored field "_TheDefaultMark" and the DefaultMark property are one value.
        Assert.Equal("c", Client.MagentaCLOUD(SingleWith.ByDefaultMark, "c").DefaultMark)
        ' Reading DefaultMark would throw on a Nothing result, so this asserts that an account was
        ' found whose mark is Nothing: the second stored account.
        Assert.Null(Client.MagentaCLOUD(SingleWith.FirstNullMark).DefaultMark)
        Assert.Equal("a", Client.MagentaCLOUD(SingleWith.FirstOrDefault).DefaultMark)
        Assert.Equal("c", Client.MagentaCLOUD(SingleWith.LastOrDefault).DefaultMark)
        Assert.Equal("c", Client.MagentaCLOUD(SingleWith.FirstByDefaultMarkORNull, "c").DefaultMark)
        ' An unknown mark makes FirstByDefaultMarkORNull fall to the account with no mark; only
        ' when no such account exists does FallbackTests expect the first account.
        Assert.Null(Client.MagentaCLOUD(SingleWith.FirstByDefaultMarkORNull, "other").DefaultMark)
    End Sub

End Class
