' dbPath is one shared setting, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A LiteDB file of the test's own, set as dbPath, into which a test saves accounts as a calling
''' program would: into the collection named by CloudsEnum.
''' </summary>
Public MustInherit Class AccountFile
    Implements IDisposable

    Protected ReadOnly Direct As New SingleClient
    Protected ReadOnly Client As ISingle = Direct
    Protected ReadOnly TestFile As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db")

    Protected Sub New()
        dbPath = TestFile
    End Sub

    Protected Sub Save(Of T)(service As CloudsEnum, ParamArray accounts As T())
        Using db As New LiteDatabase(TestFile)
            db.GetCollection(Of T)(service.ToString).InsertBulk(accounts)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(TestFile)
        IO.File.Delete(IO.Path.ChangeExtension(TestFile, Nothing) & "-log.db")
    End Sub

End Class
