''' <summary>
''' The services whose one saved account SingleClient picks by a SingleWith rule. TheDefaultMark
''' is the mark or e-mail that some rules look for.
''' </summary>
Public Interface ISingle

    ''' <summary>
    ''' Koofer through PowerFolder form one group, and RuleFamilyTests drives Koofer with SpecMark,
    ''' First, FirstAny, Last and For_Refresh_Token. There, First expects the first account that
    ''' holds a Token, while FirstAny expects the first stored account whatever it holds.
    ''' </summary>
    Function Koofer(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.Koofer
    Function HiDrive(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.HiDrive
    Function Box(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.Box
    Function DriveOnWeb(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.DriveOnWeb
    Function PowerFolder(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.PowerFolder
    ''' <summary>
    ''' CloudMe through FourShared form the next group, and the tests use TheDefaultMark, First,
    ''' Last, last_Active and EMail on SmartFile. EMail takes the signed-in account with that
    ''' address, else any account with it, else the first account.
    ''' </summary>
    Function CloudMe(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.CloudMe
    Function OpenDrive(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.OpenDrive
    Function OwnDrive(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.OwnDrive
    Function SmartFile(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.SmartFile
    Function FourShared(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.FourShared
    ''' <summary>
    ''' Zaclys through PicturePush: FindOneTheDefaulElse takes the mark, else the account whose
    ''' _TheDefault is "True", else the first account. FirstOrDefaultWhereTheDefaultMark has no such
    ''' fallback and gives Nothing when no mark fits.
    ''' </summary>
    Function Zaclys(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.Zaclys
    Function oCloud(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.oCloud
    Function FilesFM(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.FilesFM
    Function BlauCloud(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.BlauCloud
    Function PicturePush(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.PicturePush
    ''' <summary>
    ''' TeraCloud through Fembed: in this group First takes the mark passed with it, Default and
    ''' DefaultItem give the first and the last stored account, and Active expects the account with
    ''' IsDefault set.
    ''' </summary>
    Function TeraCloud(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.TeraCloud
    Function AllSync(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.AllSync
    Function Zoho(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.Zoho
    Function Yandex(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.Yandex
    Function Fembed(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.Fembed
    ''' <summary>
    ''' MediaFire through UpThere read the rules starting with "With". WithSmart takes the first
    ''' signed-in account, else the first pro account, so the example program, where nobody is
    ''' signed in, prints "pro".
    ''' </summary>
    Function MediaFire(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.MediaFire
    Function UploadMagnet(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.UploadMagnet
    Function Dracoon(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.Dracoon
    Function AllwayCloud(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.AllwayCloud
    Function UpThere(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.UpThere
    ''' <summary>
    ''' Cloudinary through VeryStream: Default tries the flagged account before the mark, so Default
    ''' with "c" still gives "b" when "b" carries _IsDefault. Random may give any saved account.
    ''' </summary>
    Function Cloudinary(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.Cloudinary
    Function Hostr(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.Hostr
    Function RGHost(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.RGHost
    Function Gett(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.Gett
    Function VeryStream(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.VeryStream
    ''' <summary>
    ''' Hxload through JetLoad: Type looks for an account marked with the service's own name, as
    ''' Hxload's test stores "Hxload". Select tries the given mark first, then that name, then the
    ''' first account.
    ''' </summary>
    Function Hxload(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.Hxload
    Function Saruch(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.Saruch
    Function PushBullet(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.PushBullet
    Function DDLto(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.DDLto
    Function JetLoad(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.JetLoad
    ''' <summary>
    ''' WeTransfer through MixDrop: Max takes the first IsDefault account, else the first IsRecent
    ''' one. RapidVideo, VidCloud, Streamango, FlipDrive and Jheberg have no function here, so the
    ''' tests reach VidCloud on SingleClient itself.
    ''' </summary>
    Function WeTransfer(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.WeTransfer
    Function BackBlaze(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.BackBlaze
    Function Depositfiles(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.Depositfiles
    Function Uptobox(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.Uptobox
    Function MixDrop(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.MixDrop
    ''' <summary>
    ''' MagentaCLOUD through Woelkli: FirstNullMark and FirstByDefaultMarkORNull can return an
    ''' account whose mark is Nothing. A caller therefore has to check the mark as well as the
    ''' result.
    ''' </summary>
    Function MagentaCLOUD(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.MagentaCLOUD
    Function StorageMadeEasy(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.StorageMadeEasy
    Function MyDrive(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.MyDrive
    Function SwissDisk(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.SwissDisk
    Function Woelkli(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.Woelkli

End Interface
