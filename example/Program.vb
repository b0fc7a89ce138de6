''' <summary>
''' A calling program's part: it saves a few accounts into a LiteDB file, then asks SingleClient
''' for one account by a rule and prints the mark of the account that came back.
''' </summary>
Module Program

    Sub Main()
        dbPath = IO.Path.Combine(IO.Path.GetTempPath(), "clouds-example-" & Guid.NewGuid().ToString("N") & ".db")
        Using db As New LiteDatabase(dbPath)
            db.GetCollection(Of CloudMe)(CloudsEnum.CloudMe.ToString).InsertBulk({
                New CloudMe With {._TheDefaultMark = "home", .EMail = "home@example.org", .IsLoggedIn = "No"},
                New CloudMe With {._TheDefaultMark = "work", .EMail = "work@example.org", .IsLoggedIn = "Yes"}})
            db.GetCollection(Of MediaFire)(CloudsEnum.MediaFire.ToString).InsertBulk({
                New MediaFire With {._TheDefaultMark = "free"},
                New MediaFire With {._TheDefaultMark = "pro", .IsPro = True},
                New MediaFire With {._TheDefaultMark = "spare"}})
        End Using

        Dim clouds As ISingle = New SingleClient
        Console.WriteLine("CloudMe   EMail home@example.org: " & clouds.CloudMe(SingleWith.EMail, "home@example.org")._TheDefaultMark)
        Console.WriteLine("CloudMe   First:                  " & clouds.CloudMe(SingleWith.First)._TheDefaultMark)
        Console.WriteLine("MediaFire WithSmart:              " & clouds.MediaFire(SingleWith.WithSmart)._TheDefaultMark)

        IO.File.Delete(dbPath)
    End Sub

End Module
