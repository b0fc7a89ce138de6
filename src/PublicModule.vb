''' <summary>
''' Settings shared by every SingleClient call.
''' </summary>
Public Module PublicModule

    ''' <summary>
    ''' The LiteDB file that holds the saved accounts. The calling program sets it before it asks
    ''' SingleClient for an account.
    ''' </summary>
    Public dbPath As String = "CloudsLoginAPI.db"

End Module
