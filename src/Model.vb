' The saved accounts, one class per service. A calling program stores them with LiteDB in the
' collection named by Enums.CloudsEnum, and SingleClient reads them back as these classes. The
' mark of an account is the stored field "_TheDefaultMark".
Namespace Model

    ''' <summary>
    ''' Token, RefreshToken and AccessToken are the fields the token rules test. First wants a Token
    ''' and For_Refresh_Token a RefreshToken, and that rule's fallback takes the first account with
    ''' no AccessToken.
    ''' </summary>
    Public Class Koofer
        Public Property _TheDefaultMark As String
        Public Property Token As String
        Public Property RefreshToken As String
        Public Property AccessToken As String
    End Class

    ''' <summary>
    ''' HiDrive, Box and DriveOnWeb each hold an expiry flag and token text, but in Box the flag is
    ''' named AccessTokenIsExpired instead of IsExpired.
    ''' </summary>
    Public Class HiDrive
        Public Property _TheDefaultMark As String
        Public Property IsExpired As Boolean
        Public Property TokenInfo As String
    End Class

    Public Class Box
        Public Property _TheDefaultMark As String
        Public Property AccessTokenIsExpired As Boolean
        Public Property TokenInfo As String
    End Class

    Public Class DriveOnWeb
        Public Property _TheDefaultMark As String
        Public Property IsExpired As Boolean
        Public Property TokenInfo As String
    End Class

    ''' <summary>
    ''' SessionKey and Captcha decide PowerFolder's For_Refresh_Token pick. When every account has
    ''' both filled, FallbackTests expects the first account.
    ''' </summary>
    Public Class PowerFolder
        Public Property _TheDefaultMark As String
        Public Property SessionKey As String
        Public Property Captcha As String
    End Class

    ''' <summary>
    ''' IsLoggedIn is text, not a Boolean: the tests store "Yes" and "No", and the account holding
    ''' "Yes" is the one that First and the first step of EMail pick.
    ''' </summary>
    Public Class CloudMe
        Public Property _TheDefaultMark As String
        Public Property EMail As String
        Public Property IsLoggedIn As String
    End Class

    Public Class OpenDrive
        Public Property _TheDefaultMark As String
        Public Property EMail As String
        Public Property IsLoggedIn As String
    End Class

    Public Class OwnDrive
        Public Property _TheDefaultMark As String
        Public Property EMail As String
        Public Property IsLoggedIn As String
    End Class

    Public Class SmartFile
        Public Property _TheDefaultMark As String
        Public Property EMail As String
        Public Property IsLoggedIn As String
    End Class

    Public Class FourShared
        Public Property _TheDefaultMark As String
        Public Property EMail As String
        Public Property IsLoggedIn As String
    End Class

    ''' <summary>
    ''' _TheDefault is also text. The tests store "True" or "False" or leave it Nothing, and
    ''' FindOneTheDefaulElse takes the account with "True" when the mark does not fit.
    ''' </summary>
    Public Class Zaclys
        Public Property _TheDefaultMark As String
        Public Property _TheDefault As String
    End Class

    Public Class oCloud
        Public Property _TheDefaultMark As String
        Public Property _TheDefault As String
    End Class

    Public Class FilesFM
        Public Property _TheDefaultMark As String
        Public Property _TheDefault As String
    End Class

    Public Class BlauCloud
        Public Property _TheDefaultMark As String
        Public Property _TheDefault As String
    End Class

    Public Class PicturePush
        Public Property _TheDefaultMark As String
        Public Property _TheDefault As String
    End Class

    ''' <summary>
    ''' IsDefault is a Boolean, so an account saved without setting it holds False and is never
    ''' picked by Active.
    ''' </summary>
    Public Class TeraCloud
        Public Property _TheDefaultMark As String
        Public Property IsDefault As Boolean
    End Class

    Public Class AllSync
        Public Property _TheDefaultMark As String
        Public Property IsDefault As Boolean
    End Class

    Public Class Zoho
        Public Property _TheDefaultMark As String
        Public Property IsDefault As Boolean
    End Class

    Public Class Yandex
        Public Property _TheDefaultMark As String
        Public Property IsDefault As Boolean
    End Class

    Public Class Fembed
        Public Property _TheDefaultMark As String
        Public Property IsDefault As Boolean
    End Class

    ''' <summary>
    ''' LoginStatus and IsPro are Booleans. WithLogin looks at LoginStatus, and WithSmart falls back
    ''' to IsPro only when no account has LoginStatus set.
    ''' </summary>
    Public Class MediaFire
        Public Property _TheDefaultMark As String
        Public Property LoginStatus As Boolean
        Public Property IsPro As Boolean
    End Class

    Public Class UploadMagnet
        Public Property _TheDefaultMark As String
        Public Property LoginStatus As Boolean
        Public Property IsPro As Boolean
    End Class

    Public Class Dracoon
        Public Property _TheDefaultMark As String
        Public Property LoginStatus As Boolean
        Public Property IsPro As Boolean
    End Class

    Public Class AllwayCloud
        Public Property _TheDefaultMark As String
        Public Property LoginStatus As Boolean
        Public Property IsPro As Boolean
    End Class

    Public Class UpThere
        Public Property _TheDefaultMark As String
        Public Property LoginStatus As Boolean
        Public Property IsPro As Boolean
    End Class

    ''' <summary>
    ''' These five carry _IsDefault, with a leading underscore, rather than the IsDefault of
    ''' TeraCloud's group. Their Default rule tries this flag before the mark.
    ''' </summary>
    Public Class Cloudinary
        Public Property _TheDefaultMark As String
        Public Property _IsDefault As Boolean
    End Class

    Public Class Hostr
        Public Property _TheDefaultMark As String
        Public Property _IsDefault As Boolean
    End Class

    Public Class RGHost
        Public Property _TheDefaultMark As String
        Public Property _IsDefault As Boolean
    End Class

    Public Class Gett
        Public Property _TheDefaultMark As String
        Public Property _IsDefault As Boolean
    End Class

    Public Class VeryStream
        Public Property _TheDefaultMark As String
        Public Property _IsDefault As Boolean
    End Class

    ''' <summary>
    ''' Hxload through JetLoad hold only a mark. The Type and Select rules look for a mark equal to
    ''' the service's own name, the names listed in the Clouds enum.
    ''' </summary>
    Public Class Hxload
        Public Property _TheDefaultMark As String
    End Class

    Public Class Saruch
        Public Property _TheDefaultMark As String
    End Class

    Public Class PushBullet
        Public Property _TheDefaultMark As String
    End Class

    Public Class DDLto
        Public Property _TheDefaultMark As String
    End Class

    Public Class JetLoad
        Public Property _TheDefaultMark As String
    End Class

    ''' <summary>
    ''' RapidVideo, VidCloud, Streamango, FlipDrive and Jheberg hold only a mark and have no
    ''' function in ISingle. VidCloud's rules compare the stored mark, lower-cased, with the given
    ''' mark exactly as passed.
    ''' </summary>
    Public Class RapidVideo
        Public Property _TheDefaultMark As String
    End Class

    Public Class VidCloud
        Public Property _TheDefaultMark As String
    End Class

    Public Class Streamango
        Public Property _TheDefaultMark As String
    End Class

    Public Class FlipDrive
        Public Property _TheDefaultMark As String
    End Class

    Public Class Jheberg
        Public Property _TheDefaultMark As String
    End Class

    ''' <summary>
    ''' IsDefault and IsRecent rank the accounts of WeTransfer's group: Max takes the first default
    ''' account, and the first recent one only when none is flagged.
    ''' </summary>
    Public Class WeTransfer
        Public Property _TheDefaultMark As String
        Public Property IsDefault As Boolean
        Public Property IsRecent As Boolean
    End Class

    Public Class BackBlaze
        Public Property _TheDefaultMark As String
        Public Property IsDefault As Boolean
        Public Property IsRecent As Boolean
    End Class

    Public Class Depositfiles
        Public Property _TheDefaultMark As String
        Public Property IsDefault As Boolean
        Public Property IsRecent As Boolean
    End Class

    Public Class Uptobox
        Public Property _TheDefaultMark As String
        Public Property IsDefault As Boolean
        Public Property IsRecent As Boolean
    End Class

    Public Class MixDrop
        Public Property _TheDefaultMark As String
        Public Property IsDefault As Boolean
        Public Property IsRecent As Boolean
    End Class

    ''' <summary>
    ''' MagentaCLOUD through Woelkli name their mark DefaultMark in code, and it may be Nothing.
    ''' FirstNullMark looks for such an unmarked account.
    ''' </summary>
    Public Class MagentaCLOUD
        ''' <summary>
        ''' BsonField stores and reads DefaultMark under "_TheDefaultMark", the field name the other
        ''' services use, so a lookup by that field sees this property.
        ''' </summary>
        <LiteDB.BsonField("_TheDefaultMark")>
        Public Property DefaultMark As String
    End Class

    Public Class StorageMadeEasy
        <LiteDB.BsonField("_TheDefaultMark")>
        Public Property DefaultMark As String
    End Class

    Public Class MyDrive
        <LiteDB.BsonField("_TheDefaultMark")>
        Public Property DefaultMark As String
    End Class

    Public Class SwissDisk
        <LiteDB.BsonField("_TheDefaultMark")>
        Public Property DefaultMark As String
    End Class

    Public Class Woelkli
        <LiteDB.BsonField("_TheDefaultMark")>
        Public Property DefaultMark As String
    End Class

End Namespace
