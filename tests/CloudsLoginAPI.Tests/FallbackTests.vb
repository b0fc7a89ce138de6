''' <summary>
''' The fallback rules of each family, when their earlier steps find no account.
''' </summary>
Public Class FallbackTests
    Inherits AccountFile

    <Fact>
    Public Sub FallbackRules_TakeTheirLaterSteps()
        ' No refresh token: the first account without an access token.
        Save(CloudsEnum.Koofer,
             New Koofer With {._TheDefaultMark = "a", .AccessToken = "x"},
             New Koofer With {._TheDefaultMark = "b"})
        Assert.Equal("b", Client.Koofer(SingleWith.For_Refresh_Token)._TheDefaultMark)
        ' No empty session key or captcha: the first account.
        Save(CloudsEnum.PowerFolder,
             New PowerFolder With {._TheDefaultMark = "a", .SessionKey = "s", .Captcha = "c"},
             New PowerFolder With {._TheDefaultMark = "b", .SessionKey = "s", .Captcha = "c"})
        Assert.Equal("a", Client.PowerFolder(SingleWith.For_Refresh_Token)._TheDefaultMark)
        ' No mark and no "True" default: the first account.
        Save(CloudsEnum.Zaclys, New Zaclys With {._TheDefaultMark = "a"}, New Zaclys With {._TheDefaultMark = "b"})
        Assert.Equal("a", Client.Zaclys(SingleWith.FindOneTheDefaulElse, "other")._TheDefaultMark)
        ' Not signed in: the first pro account.
        Save(CloudsEnum.MediaFire, New MediaFire With {._TheDefaultMark = "a"}, New MediaFire With {._TheDefaultMark = "b", .IsPro = True})
        Assert.Equal("b", Client.MediaFire(SingleWith.WithSmart)._TheDefaultMark)
        ' No default flagged: the mark, else the first account.
        Save(CloudsEnum.Cloudinary, New Cloudinary With {._TheDefaultMark = "a"}, New Cloudinary With {._TheDefaultMark = "b"})
        Assert.Equal("b", Client.Cloudinary(SingleWith.Default, "b")._TheDefaultMark)
        Assert.Equal("a", Client.Cloudinary(SingleWith.Default, "other")._TheDefaultMark)
        ' Neither the mark nor the service's own name: the first account.
        Save(CloudsEnum.Hxload, New Hxload With {._TheDefaultMark = "Work"}, New Hxload With {._TheDefaultMark = "Home"})
        Assert.Equal("Work", Client.Hxload(SingleWith.Select, "Other")._TheDefaultMark)
        ' No default: the first recent account.
        Save(CloudsEnum.WeTransfer, New WeTransfer With {._TheDefaultMark = "a"}, New WeTransfer With {._TheDefaultMark = "b", .IsRecent = True})
        Assert.Equal("b", Client.WeTransfer(SingleWith.Max)._TheDefaultMark)
        ' Every account marked, none with this mark: the first account.
        Save(CloudsEnum.MagentaCLOUD, New MagentaCLOUD With {.DefaultMark = "a"}, New MagentaCLOUD With {.DefaultMark = "b"})
        Assert.Equal("a", Client.MagentaCLOUD(SingleWith.FirstByDefaultMarkORNull, "other").DefaultMark)
    End Sub

End Class
