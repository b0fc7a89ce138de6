Namespace Enums

    ''' <summary>
    ''' The rule by which a SingleClient function picks one saved account. Each family of five
    ''' services reads its own five rules; a rule a function does not handle gives Nothing.
    ''' </summary>
    Public Enum SingleWith
        Active
        ByDefaultMark
        [Default]
        DefaultItem
        EMail
        FindeOneMark
        FindOneTheDefaulElse
        First
        FirstAny
        FirstByDefaultMarkORNull
        FirstNullMark
        firstofall
        FirstOne
        FirstOrDefault
        FirstOrDefaultWhereTheDefaultMark
        FirstRank
        first_have_this_mark
        For_Refresh_Token
        IndexFirst
        IndexLast
        Last
        LastOne
        LastOrDefault
        last_Active
        Max
        Random
        [Select]
        SpecMark
        TheDefaultMark
        ThisID
        Type
        WithFirst
        WithLast
        WithLogin
        WithSmart
        WithTheDefaultMark
    End Enum

    ''' <summary>
    ''' One member per service. Its name is the name of the LiteDB collection that holds the
    ''' service's saved accounts.
    ''' </summary>
    Public Enum CloudsEnum
        Koofer
        HiDrive
        Box
        DriveOnWeb
        PowerFolder
        CloudMe
        OpenDrive
        OwnDrive
        SmartFile
        FourShared
        Zaclys
        oCloud
        FilesFM
        BlauCloud
        PicturePush
        TeraCloud
        AllSync
        Zoho
        Yandex
        Fembed
        MediaFire
        UploadMagnet
        Dracoon
        AllwayCloud
        UpThere
        Cloudinary
        Hostr
        RGHost
        Gett
        VeryStream
        Hxload
        Saruch
        PushBullet
        DDLto
        JetLoad
        RapidVideo
        VidCloud
        Streamango
        FlipDrive
        Jheberg
        WeTransfer
        BackBlaze
        Depositfiles
        Uptobox
        MixDrop
        MagentaCLOUD
        StorageMadeEasy
        MyDrive
        SwissDisk
        Woelkli
    End Enum

    ''' <summary>
    ''' The mark that a service's own default account carries, read by the Type and Select rules.
    ''' </summary>
    Public Enum Clouds
        Hxload
        Saruch
        PushBullet
        DDLto
        JetLoad
    End Enum

End Namespace
