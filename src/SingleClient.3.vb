' Reads a single stored record of one of five model types from the LiteDB database file at dbPath,
' choosing the record according to a SingleWith mode. Every public function follows the same path:
' it opens the database, takes the collection named after the matching CloudsEnum member, applies
' the selection rule for the requested mode and returns the document or Nothing. The database is
' opened and disposed inside each Case, so calls share no open connection. Calls need no
' particular order. The five functions differ only in model type and collection name, so a change
' to one selection rule has to be repeated in all of them.
Imports CloudsLoginAPI.Enums
Imports CloudsLoginAPI.Model
Imports LiteDB

Partial Public Class SingleClient
    Implements ISingle

#Region "Singles"
    ''' <summary>
    ''' Returns one Zaclys record, or Nothing when no case matches. A WithA value not listed in the
    ''' Select falls through and returns the function's default of Nothing without touching the
    ''' database.
    ''' </summary>
    Public Function Zaclys(WithA As SingleWith, Optional TheDefaultMark As String = Nothing) As Zaclys Implements ISingle.Zaclys
        Try
            Select Case WithA
                Case SingleWith.FindeOneMark
                    ' The Return inside the Using block works out the result first and then
                    ' disposes the database, so the returned object is already read and does not
                    ' depend on the open file.
                    Using db As New LiteDatabase(dbPath)

                        ' The collection name is the enum member's text, "Zaclys" here, so it must
                        ' match the name the records were saved under or every mode finds nothing.
                        Dim col = db.GetCollection(Of Zaclys)(CloudsEnum.Zaclys.ToString)

                        ' The filter runs inside LiteDB against the stored field name
                        ' "_TheDefaultMark", not a .NET property. FindOne returns the first
                        ' matching document or Nothing.
                        Return col.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))

                    End Using

                Case SingleWith.FirstOrDefaultWhereTheDefaultMark
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Zaclys)(CloudsEnum.Zaclys.ToString)
                        Dim results = col.FindAll
                        ' The count is used only to return Nothing early for an empty collection.
                        ' The Where below reads the results again to find the match.
                        Dim foundCount = results.Count

                        If foundCount.Equals(0) Then
                            Return Nothing
                        End If
                        ' This filters in memory with VB's string "=", which treats Nothing and ""
                        ' as equal. Calling it without TheDefaultMark therefore matches a record
                        ' whose mark is empty or missing.
                        Return results.Where(Function(u) u._TheDefaultMark = TheDefaultMark).FirstOrDefault

                    End Using

                Case SingleWith.FirstOrDefault
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Zaclys)(CloudsEnum.Zaclys.ToString)

                        ' Takes the first document in the order FindAll yields. No mark or default
                        ' flag is consulted.
                        Return col.FindAll.FirstOrDefault

                    End Using

                Case SingleWith.LastOrDefault
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Zaclys)(CloudsEnum.Zaclys.ToString)

                        ' LastOrDefault has to walk the whole enumeration to reach the final
                        ' document, so its cost grows with the collection size.
                        Return col.FindAll.LastOrDefault

                    End Using

                ' Three-step fallback: the record whose mark equals TheDefaultMark, else the first
                ' record whose _TheDefault is "True", else the first record of all. Only an empty
                ' collection yields Nothing.
                Case SingleWith.FindOneTheDefaulElse
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of Zaclys)(CloudsEnum.Zaclys.ToString)
                        Dim results = col.FindAll
                        Dim foundCount = results.Count

                        If foundCount.Equals(0) Then
                            Return Nothing
                        End If
                        Dim Marked = results.Where(Function(u) u._TheDefaultMark = TheDefaultMark).FirstOrDefault
                        If Marked Is Nothing Then
                            ' _TheDefault is compared as text to "True", not as a Boolean. For
                            ' example, with A(mark "x", default "False") and B(mark "y", default
                            ' "True"), TheDefaultMark "z" finds no mark and returns B, while "x"
                            ' returns A.
                            Dim TheReallyDefault = results.Where(Function(u) u._TheDefault = "True").FirstOrDefault
                            If TheReallyDefault Is Nothing Then
                                ' This step is reached only when the count is above zero, so
                                ' ElementAtOrDefault(0) always yields the first record here and
                                ' never Nothing.
                                Return results.ElementAtOrDefault(0)
                            End If
                            Return TheReallyDefault
                        End If

                        Return Marked
                    End Using

            End Select
        Catch ex As LiteException
            ' Only LiteException is caught. It is rethrown as a plain Exception carrying just the
            ' message, so callers lose the original type and stack trace. Any other exception
            ' passes through unchanged.
            Throw New System.Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same selection rules as Zaclys, applied to the "oCloud" collection and typed as oCloud.
    ''' </summary>
    Public Function oCloud(WithA As SingleWith, Optional TheDefaultMark As String = Nothing) As oCloud Implements ISingle.oCloud
        Try
            Select Case WithA
                Case SingleWith.FindeOneMark
                    Using db As New LiteDatabase(dbPath)

                        Dim col = db.GetCollection(Of oCloud)(CloudsEnum.oCloud.ToString)

                        ' FindeOneMark filters inside the database, while
                        ' FirstOrDefaultWhereTheDefaultMark loads the documents and filters them
                        ' in .NET. Both return the first record with the given mark, but null and
                        ' empty marks may not be treated alike by the two paths.
                        Return col.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))

                    End Using

                Case SingleWith.FirstOrDefaultWhereTheDefaultMark
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of oCloud)(CloudsEnum.oCloud.ToString)
                        Dim results = col.FindAll
                        Dim foundCount = results.Count

                        If foundCount.Equals(0) Then
                            Return Nothing
                        End If
                        ' An empty collection has already returned Nothing above, so Nothing here
                        ' means the collection has records but none carries this mark.
                        Return results.Where(Function(u) u._TheDefaultMark = TheDefaultMark).FirstOrDefault

                    End Using

                Case SingleWith.FirstOrDefault
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of oCloud)(CloudsEnum.oCloud.ToString)

                        Return col.FindAll.FirstOrDefault

                    End Using

                Case SingleWith.LastOrDefault
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of oCloud)(CloudsEnum.oCloud.ToString)

                        ' Returns the last document FindAll yields, or Nothing when the collection
                        ' is empty.
                        Return col.FindAll.LastOrDefault

                    End Using

                Case SingleWith.FindOneTheDefaulElse
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of oCloud)(CloudsEnum.oCloud.ToString)
                        Dim results = col.FindAll
                        Dim foundCount = results.Count

                        If foundCount.Equals(0) Then
                            Return Nothing
                        End If
                        ' A record with a matching mark wins even when a different record has
                        ' _TheDefault set to "True".
                        Dim Marked = results.Where(Function(u) u._TheDefaultMark = TheDefaultMark).FirstOrDefault
                        If Marked Is Nothing Then
                            Dim TheReallyDefault = results.Where(Function(u) u._TheDefault = "True").FirstOrDefault
                            If TheReallyDefault Is Nothing Then
                                Return results.ElementAtOrDefault(0)
                            End If
                            Return TheReallyDefault
                        End If

                        Return Marked
                    End Using

            End Select
        Catch ex As LiteException
            ' Wraps LiteDB failures in the same way as the other functions, so callers catch
            ' Exception rather than LiteException.
            Throw New System.Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' FilesFM version of the same selection, reading the "FilesFM" collection.
    ''' </summary>
    Public Function FilesFM(WithA As SingleWith, Optional TheDefaultMark As String = Nothing) As FilesFM Implements ISingle.FilesFM
        Try
            Select Case WithA
                Case SingleWith.FindeOneMark
                    Using db As New LiteDatabase(dbPath)

                        Dim col = db.GetCollection(Of FilesFM)(CloudsEnum.FilesFM.ToString)

                        ' Reads only the first match by stored field name, so when several records
                        ' share a mark, the others are not returned.
                        Return col.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))

                    End Using

                Case SingleWith.FirstOrDefaultWhereTheDefaultMark
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of FilesFM)(CloudsEnum.FilesFM.ToString)
                        Dim results = col.FindAll
                        Dim foundCount = results.Count

                        If foundCount.Equals(0) Then
                            Return Nothing
                        End If
                        ' Uses VB string equality in memory, as in the other in-memory mark
                        ' filters.
                        Return results.Where(Function(u) u._TheDefaultMark = TheDefaultMark).FirstOrDefault

                    End Using

                Case SingleWith.FirstOrDefault
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of FilesFM)(CloudsEnum.FilesFM.ToString)

                        Return col.FindAll.FirstOrDefault

                    End Using

                Case SingleWith.LastOrDefault
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of FilesFM)(CloudsEnum.FilesFM.ToString)

                        Return col.FindAll.LastOrDefault

                    End Using

                ' Fallback order is mark, then the "True" default flag, then the first record.
                ' Reordering these steps changes which account callers get.
                Case SingleWith.FindOneTheDefaulElse
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of FilesFM)(CloudsEnum.FilesFM.ToString)
                        Dim results = col.FindAll
                        Dim foundCount = results.Count

                        If foundCount.Equals(0) Then
                            Return Nothing
                        End If
                        Dim Marked = results.Where(Function(u) u._TheDefaultMark = TheDefaultMark).FirstOrDefault
                        If Marked Is Nothing Then
                            Dim TheReallyDefault = results.Where(Function(u) u._TheDefault = "True").FirstOrDefault
                            If TheReallyDefault Is Nothing Then
                                ' Reached when no record has the mark and none has _TheDefault
                                ' equal to "True".
                                Return results.ElementAtOrDefault(0)
                            End If
                            Return TheReallyDefault
                        End If

                        Return Marked
                    End Using

            End Select
        Catch ex As LiteException
            ' The message text is kept, but the original exception is not attached as an inner
            ' exception.
            Throw New System.Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' BlauCloud version of the selection, reading the "BlauCloud" collection. Results depend only
    ''' on the stored documents and the two arguments.
    ''' </summary>
    Public Function BlauCloud(WithA As SingleWith, Optional TheDefaultMark As String = Nothing) As BlauCloud Implements ISingle.BlauCloud
        Try
            Select Case WithA
                Case SingleWith.FindeOneMark
                    Using db As New LiteDatabase(dbPath)

                        Dim col = db.GetCollection(Of BlauCloud)(CloudsEnum.BlauCloud.ToString)

                        ' Matches the stored "_TheDefaultMark" field inside the database, as in
                        ' the other FindeOneMark cases.
                        Return col.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))

                    End Using

                Case SingleWith.FirstOrDefaultWhereTheDefaultMark
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of BlauCloud)(CloudsEnum.BlauCloud.ToString)
                        Dim results = col.FindAll
                        Dim foundCount = results.Count

                        If foundCount.Equals(0) Then
                            Return Nothing
                        End If
                        ' Returns Nothing both for an empty collection and for a collection with
                        ' no record carrying this mark.
                        Return results.Where(Function(u) u._TheDefaultMark = TheDefaultMark).FirstOrDefault

                    End Using

                Case SingleWith.FirstOrDefault
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of BlauCloud)(CloudsEnum.BlauCloud.ToString)

                        Return col.FindAll.FirstOrDefault

                    End Using

                Case SingleWith.LastOrDefault
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of BlauCloud)(CloudsEnum.BlauCloud.ToString)

                        Return col.FindAll.LastOrDefault

                    End Using

                Case SingleWith.FindOneTheDefaulElse
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of BlauCloud)(CloudsEnum.BlauCloud.ToString)
                        Dim results = col.FindAll
                        Dim foundCount = results.Count

                        If foundCount.Equals(0) Then
                            Return Nothing
                        End If
                        Dim Marked = results.Where(Function(u) u._TheDefaultMark = TheDefaultMark).FirstOrDefault
                        If Marked Is Nothing Then
                            ' When several records have _TheDefault equal to "True",
                            ' FirstOrDefault takes the first one in FindAll order.
                            Dim TheReallyDefault = results.Where(Function(u) u._TheDefault = "True").FirstOrDefault
                            If TheReallyDefault Is Nothing Then
                                Return results.ElementAtOrDefault(0)
                            End If
                            Return TheReallyDefault
                        End If

                        Return Marked
                    End Using

            End Select
        Catch ex As LiteException
            Throw New System.Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' PicturePush version of the selection, reading the "PicturePush" collection. It keeps the
    ''' same mode handling and the same exception wrapping as the other four functions.
    ''' </summary>
    Public Function PicturePush(WithA As SingleWith, Optional TheDefaultMark As String = Nothing) As PicturePush Implements ISingle.PicturePush
        Try
            Select Case WithA
                Case SingleWith.FindeOneMark
                    Using db As New LiteDatabase(dbPath)

                        Dim col = db.GetCollection(Of PicturePush)(CloudsEnum.PicturePush.ToString)

                        Return col.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))

                    End Using

                Case SingleWith.FirstOrDefaultWhereTheDefaultMark
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of PicturePush)(CloudsEnum.PicturePush.ToString)
                        Dim results = col.FindAll
                        Dim foundCount = results.Count

                        If foundCount.Equals(0) Then
                            Return Nothing
                        End If
                        Return results.Where(Function(u) u._TheDefaultMark = TheDefaultMark).FirstOrDefault

                    End Using

                Case SingleWith.FirstOrDefault
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of PicturePush)(CloudsEnum.PicturePush.ToString)

                        ' The result depends only on enumeration order, so it can change when
                        ' records are added or removed.
                        Return col.FindAll.FirstOrDefault

                    End Using

                Case SingleWith.LastOrDefault
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of PicturePush)(CloudsEnum.PicturePush.ToString)

                        Return col.FindAll.LastOrDefault

                    End Using

                Case SingleWith.FindOneTheDefaulElse
                    Using db As New LiteDB.LiteDatabase(dbPath)
                        Dim col = db.GetCollection(Of PicturePush)(CloudsEnum.PicturePush.ToString)
                        Dim results = col.FindAll
                        Dim foundCount = results.Count

                        If foundCount.Equals(0) Then
                            Return Nothing
                        End If
                        ' Marked is Nothing when TheDefaultMark matches no record, which moves the
                        ' search on to the default flag and then the first record.
                        Dim Marked = results.Where(Function(u) u._TheDefaultMark = TheDefaultMark).FirstOrDefault
                        If Marked Is Nothing Then
                            Dim TheReallyDefault = results.Where(Function(u) u._TheDefault = "True").FirstOrDefault
                            If TheReallyDefault Is Nothing Then
                                Return results.ElementAtOrDefault(0)
                            End If
                            Return TheReallyDefault
                        End If

                        Return Marked
                    End Using

            End Select
        Catch ex As LiteException
            ' Errors in the selection logic itself, such as a null argument inside a lambda, are
            ' not LiteException and are not wrapped here.
            Throw New System.Exception(ex.Message)
        End Try

    End Function

#End Region
End Class
