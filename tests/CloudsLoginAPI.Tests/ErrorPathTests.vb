''' <summary>
''' What every family gives when no account fits: an empty collection, a rule the function does not
''' handle, and a LiteDB error.
''' </summary>
Public Class ErrorPathTests
    Inherits AccountFile

    ''' <summary>
    ''' Nothing is saved, so each family's collection holds no account. There is one call per
    ''' family, each with a rule that family handles, and each must give Nothing rather than throw.
    ''' </summary>
    <Fact>
    Public Sub EmptyCollection_GivesNothing()
        Assert.Null(Client.Koofer(SingleWith.For_Refresh_Token))
        Assert.Null(Client.SmartFile(SingleWith.EMail, "x@mail"))
        Assert.Null(Client.Zaclys(SingleWith.FindOneTheDefaulElse, "a"))
        Assert.Null(Client.TeraCloud(SingleWith.Active))
        Assert.Null(Client.MediaFire(SingleWith.WithSmart))
        Assert.Null(Client.Cloudinary(SingleWith.Default, "a"))
        Assert.Null(Client.Hxload(SingleWith.Select, "a"))
        ' VidCloud is called on Direct, the SingleClient itself, because ISingle declares no
        ' VidCloud function.
        Assert.Null(Direct.VidCloud(SingleWith.first_have_this_mark, "a"))
        Assert.Null(Client.WeTransfer(SingleWith.Max))
        Assert.Null(Client.MagentaCLOUD(SingleWith.FirstByDefaultMarkORNull, "a"))
    End Sub

    ''' <summary>
    ''' One account per family is saved first, so an empty collection is not the reason these calls
    ''' give Nothing. Each rule belongs to another family: for example Hxload gets ThisID, a
    ''' VidCloud rule, and VidCloud gets Select, a Hxload rule.
    ''' </summary>
    <Fact>
    Public Sub RuleTheFunctionDoesNotHandle_GivesNothing()
        Save(CloudsEnum.Koofer, New Koofer With {._TheDefaultMark = "a", .Token = "t"})
        Save(CloudsEnum.SmartFile, New SmartFile With {._TheDefaultMark = "a", .EMail = "x@mail", .IsLoggedIn = "Yes"})
        Save(CloudsEnum.Zaclys, New Zaclys With {._TheDefaultMark = "a", ._TheDefault = "True"})
        Save(CloudsEnum.TeraCloud, New TeraCloud With {._TheDefaultMark = "a", .IsDefault = True})
        Save(CloudsEnum.MediaFire, New MediaFire With {._TheDefaultMark = "a", .LoginStatus = True})
        Save(CloudsEnum.Cloudinary, New Cloudinary With {._TheDefaultMark = "a", ._IsDefault = True})
        Save(CloudsEnum.Hxload, New Hxload With {._TheDefaultMark = "a"})
        Save(CloudsEnum.VidCloud, New VidCloud With {._TheDefaultMark = "a"})
        Save(CloudsEnum.WeTransfer, New WeTransfer With {._TheDefaultMark = "a", .IsDefault = True})
        Save(CloudsEnum.MagentaCLOUD, New MagentaCLOUD With {.DefaultMark = "a"})
        Assert.Null(Client.Koofer(SingleWith.FirstOrDefault, "a"))
        Assert.Null(Client.SmartFile(SingleWith.FirstAny, "a"))
        ' Names that recur in other families, like First, still fall outside this family's set:
        ' Zaclys reads FirstOrDefault and MediaFire reads WithFirst instead.
        Assert.Null(Client.Zaclys(SingleWith.First, "a"))
        Assert.Null(Client.TeraCloud(SingleWith.TheDefaultMark, "a"))
        Assert.Null(Client.MediaFire(SingleWith.First, "a"))
        Assert.Null(Client.Cloudinary(SingleWith.First, "a"))
        Assert.Null(Client.Hxload(SingleWith.ThisID, "a"))
        Assert.Null(Direct.VidCloud(SingleWith.Select, "a"))
        Assert.Null(Client.WeTransfer(SingleWith.First, "a"))
        Assert.Null(Client.MagentaCLOUD(SingleWith.Last, "a"))
    End Sub

    <Fact>
    Public Sub LiteDbError_ReachesTheCallerAsPlainException_WithItsMessage()
        ' The file is written with a password, so opening it by plain path, as the next step does,
        ' throws a LiteException.
        Using db As New LiteDatabase("Filename=" & TestFile & ";Password=secret")
            db.GetCollection(Of Koofer)(CloudsEnum.Koofer.ToString).Insert(New Koofer With {._TheDefaultMark = "a"})
        End Using
        ' ThrowsAny accepts LiteException or a subclass. This direct open yields the exact message
        ' that the client calls are expected to pass on.
        Dim liteError = Assert.ThrowsAny(Of LiteException)(Sub() Call New LiteDatabase(TestFile).Dispose())
        Dim calls As New List(Of Func(Of Object)) From {
            Function() Client.Koofer(SingleWith.First),
            Function() Client.SmartFile(SingleWith.First),
            Function() Client.Zaclys(SingleWith.FirstOrDefault),
            Function() Client.TeraCloud(SingleWith.Active),
            Function() Client.MediaFire(SingleWith.WithSmart),
            Function() Client.Cloudinary(SingleWith.Default),
            Function() Client.Hxload(SingleWith.First),
            Function() Direct.VidCloud(SingleWith.firstofall),
            Function() Client.WeTransfer(SingleWith.Max),
            Function() Client.MagentaCLOUD(SingleWith.FirstOrDefault)}
        For Each lookUp In calls
            ' Assert.Throws matches the exact type, so each client call must raise
            ' System.Exception itself, not a LiteException, while keeping LiteDB's message word
            ' for word.
            Dim thrown = Assert.Throws(Of Exception)(Function() lookUp())
            Assert.Equal(liteError.Message, thrown.Message)
        Next
    End Sub

End Class
