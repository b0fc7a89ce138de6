' Looks up one stored account record per cloud type in a LiteDB file. The five methods differ only
' in the record class and the collection they read, and each collection is named after the
' matching Enums.CloudsEnum member. Every call opens the database at dbPath, reads from it and
' disposes it before returning, so calls share no handle or cache and each result reflects the
' file at that moment. The Enums.SingleWith argument picks the selection rule, and only the
' ByDefaultMark and FirstByDefaultMarkORNull rules read TheDefaultMark. LiteDB failures reach
' callers as a plain Exception that carries only the original message.
Imports LiteDB
Imports CloudsLoginAPI.Model

Partial Public Class SingleClient
    Implements ISingle
    ''' <summary>
    ''' Returns one MagentaCLOUD record chosen by the rule in WithA. It returns Nothing when the
    ''' collection is empty, when nothing matches, or when WithA is a value not handled below.
    ''' </summary>
    Public Function MagentaCLOUD(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As MagentaCLOUD Implements ISingle.MagentaCLOUD
        Try
            Select Case WithA
                Case Enums.SingleWith.ByDefaultMark
                    ' Each branch opens its own LiteDatabase in a Using block, so the file is
                    ' released even when a Return leaves the block early.
                    Using db = New LiteDatabase(dbPath)
                        Dim cldb = db.GetCollection(Of MagentaCLOUD)(Enums.CloudsEnum.MagentaCLOUD.ToString)
                        ' Matches through a LiteDB query on the stored field "_TheDefaultMark",
                        ' not on the DefaultMark property that the other branches compare in
                        ' memory. FindOne gives the first hit or Nothing.
                        Dim singleres = cldb.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return singleres
                    End Using

                Case Enums.SingleWith.FirstNullMark
                    Using db = New LiteDatabase(dbPath)
                        Dim cldb = db.GetCollection(Of MagentaCLOUD)(Enums.CloudsEnum.MagentaCLOUD.ToString)
                        Dim alldata = cldb.FindAll
                        ' Count walks the FindAll results once and the Where below walks them
                        ' again, so the collection is read twice. On an empty collection this
                        ' early Return gives the same Nothing that FirstOrDefault would.
                        If alldata.Count.Equals(0) Then Return Nothing

                        ' Is Nothing matches only records with no mark at all, so a record whose
                        ' mark is an empty string is not picked here.
                        Return alldata.Where(Function(x) x.DefaultMark Is Nothing).FirstOrDefault
                    End Using

                Case Enums.SingleWith.FirstOrDefault
                    Using db = New LiteDatabase(dbPath)
                        Dim cldb = db.GetCollection(Of MagentaCLOUD)(Enums.CloudsEnum.MagentaCLOUD.ToString)
                        ' "First" means first in the order that FindAll yields documents, not
                        ' first by any field of the record.
                        Return cldb.FindAll.FirstOrDefault
                    End Using

                Case Enums.SingleWith.LastOrDefault
                    Using db = New LiteDatabase(dbPath)
                        Dim cldb = db.GetCollection(Of MagentaCLOUD)(Enums.CloudsEnum.MagentaCLOUD.ToString)
                        ' LastOrDefault has to enumerate every document to reach the last one, so
                        ' its cost grows with the size of the collection.
                        Return cldb.FindAll.LastOrDefault
                    End Using

                Case Enums.SingleWith.FirstByDefaultMarkORNull
                    Using db = New LiteDatabase(dbPath)
                        Dim cldb = db.GetCollection(Of MagentaCLOUD)(Enums.CloudsEnum.MagentaCLOUD.ToString)
                        Dim alldata = cldb.FindAll
                        If alldata.Count.Equals(0) Then Return Nothing

                        ' VB string = treats Nothing and "" as equal. So when TheDefaultMark is
                        ' Nothing, this step already picks a record marked Nothing or "".
                        Dim singleres = alldata.Where(Function(x) x.DefaultMark = TheDefaultMark).FirstOrDefault
                        ' The fallback runs in order: exact mark, then the first unmarked record,
                        ' then the first record of any kind. For example, with marks "A", Nothing
                        ' and "B" stored in that order, asking for "B" returns the third record
                        ' and asking for "C" returns the second. If no record were unmarked,
                        ' asking for "C" would return the "A" record.
                        If singleres Is Nothing Then
                            Dim singleres1 = alldata.Where(Function(x) x.DefaultMark Is Nothing).FirstOrDefault
                            If singleres1 Is Nothing Then
                                ' The Count check above guarantees at least one document, so index
                                ' 0 exists here.
                                Return alldata(0)
                            Else
                                Return singleres1
                            End If
                        Else
                            Return singleres
                        End If
                    End Using
            End Select
        Catch ex As LiteException
            ' Only the message survives; the LiteException type and its stack do not. Callers must
            ' catch Exception to see database errors, and other exception types pass through
            ' unchanged.
            Throw New Exception(ex.Message)
        End Try

        ' Reached only when WithA is none of the five handled values, because every case returns
        ' inside its Using block.
        Return Nothing
    End Function
    ''' <summary>
    ''' Applies the same five rules as MagentaCLOUD to the StorageMadeEasy collection and returns
    ''' StorageMadeEasy records.
    ''' </summary>
    Public Function StorageMadeEasy(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As StorageMadeEasy Implements ISingle.StorageMadeEasy
        Try
            Select Case WithA
                Case Enums.SingleWith.ByDefaultMark
                    Using db = New LiteDatabase(dbPath)
                        Dim cldb = db.GetCollection(Of StorageMadeEasy)(Enums.CloudsEnum.StorageMadeEasy.ToString)
                        Dim singleres = cldb.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return singleres
                    End Using

                Case Enums.SingleWith.FirstNullMark
                    Using db = New LiteDatabase(dbPath)
                        Dim cldb = db.GetCollection(Of StorageMadeEasy)(Enums.CloudsEnum.StorageMadeEasy.ToString)
                        Dim alldata = cldb.FindAll
                        If alldata.Count.Equals(0) Then Return Nothing

                        ' An empty collection and a collection where every record is marked both
                        ' end in Nothing, so the result cannot tell these two cases apart.
                        Return alldata.Where(Function(x) x.DefaultMark Is Nothing).FirstOrDefault
                    End Using

                Case Enums.SingleWith.FirstOrDefault
                    Using db = New LiteDatabase(dbPath)
                        Dim cldb = db.GetCollection(Of StorageMadeEasy)(Enums.CloudsEnum.StorageMadeEasy.ToString)
                        Return cldb.FindAll.FirstOrDefault
                    End Using

                Case Enums.SingleWith.LastOrDefault
                    Using db = New LiteDatabase(dbPath)
                        Dim cldb = db.GetCollection(Of StorageMadeEasy)(Enums.CloudsEnum.StorageMadeEasy.ToString)
                        Return cldb.FindAll.LastOrDefault
                    End Using

                Case Enums.SingleWith.FirstByDefaultMarkORNull
                    Using db = New LiteDatabase(dbPath)
                        Dim cldb = db.GetCollection(Of StorageMadeEasy)(Enums.CloudsEnum.StorageMadeEasy.ToString)
                        Dim alldata = cldb.FindAll
                        If alldata.Count.Equals(0) Then Return Nothing

                        ' Example: with TheDefaultMark omitted and stored marks "" and "X", the ""
                        ' record is returned by this step. The unmarked fallback below is never
                        ' reached, because "" = Nothing is True in VB.
                        Dim singleres = alldata.Where(Function(x) x.DefaultMark = TheDefaultMark).FirstOrDefault
                        If singleres Is Nothing Then
                            Dim singleres1 = alldata.Where(Function(x) x.DefaultMark Is Nothing).FirstOrDefault
                            If singleres1 Is Nothing Then
                                ' With no exact and no unmarked record, the caller gets a record
                                ' whose mark differs from the one requested, so a non-Nothing
                                ' result does not prove that the mark matched.
                                Return alldata(0)
                            Else
                                Return singleres1
                            End If
                        Else
                            Return singleres
                        End If
                    End Using
            End Select
        Catch ex As LiteException
            ' Database errors raised anywhere in the branches above, including while opening the
            ' file, end up here as a plain Exception.
            Throw New Exception(ex.Message)
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Applies the same five rules to the MyDrive collection and returns MyDrive records.
    ''' </summary>
    Public Function MyDrive(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As MyDrive Implements ISingle.MyDrive
        Try
            Select Case WithA
                Case Enums.SingleWith.ByDefaultMark
                    Using db = New LiteDatabase(dbPath)
                        Dim cldb = db.GetCollection(Of MyDrive)(Enums.CloudsEnum.MyDrive.ToString)
                        Dim singleres = cldb.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return singleres
                    End Using

                Case Enums.SingleWith.FirstNullMark
                    Using db = New LiteDatabase(dbPath)
                        ' The collection name comes from Enums.CloudsEnum.MyDrive.ToString, so
                        ' renaming that enum member would point this method at a different,
                        ' possibly empty, collection.
                        Dim cldb = db.GetCollection(Of MyDrive)(Enums.CloudsEnum.MyDrive.ToString)
                        Dim alldata = cldb.FindAll
                        If alldata.Count.Equals(0) Then Return Nothing

                        Return alldata.Where(Function(x) x.DefaultMark Is Nothing).FirstOrDefault
                    End Using

                Case Enums.SingleWith.FirstOrDefault
                    Using db = New LiteDatabase(dbPath)
                        Dim cldb = db.GetCollection(Of MyDrive)(Enums.CloudsEnum.MyDrive.ToString)
                        Return cldb.FindAll.FirstOrDefault
                    End Using

                Case Enums.SingleWith.LastOrDefault
                    Using db = New LiteDatabase(dbPath)
                        Dim cldb = db.GetCollection(Of MyDrive)(Enums.CloudsEnum.MyDrive.ToString)
                        Return cldb.FindAll.LastOrDefault
                    End Using

                Case Enums.SingleWith.FirstByDefaultMarkORNull
                    Using db = New LiteDatabase(dbPath)
                        Dim cldb = db.GetCollection(Of MyDrive)(Enums.CloudsEnum.MyDrive.ToString)
                        Dim alldata = cldb.FindAll
                        If alldata.Count.Equals(0) Then Return Nothing

                        ' The comparison runs in memory over all documents that FindAll yields,
                        ' unlike the indexed-style query in the ByDefaultMark branch.
                        Dim singleres = alldata.Where(Function(x) x.DefaultMark = TheDefaultMark).FirstOrDefault
                        If singleres Is Nothing Then
                            Dim singleres1 = alldata.Where(Function(x) x.DefaultMark Is Nothing).FirstOrDefault
                            If singleres1 Is Nothing Then
                                ' Reached only when the collection holds records but none carries
                                ' the requested mark or no mark.
                                Return alldata(0)
                            Else
                                Return singleres1
                            End If
                        Else
                            Return singleres
                        End If
                    End Using
            End Select
        Catch ex As LiteException
            Throw New Exception(ex.Message)
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Applies the same five rules to the SwissDisk collection and returns SwissDisk records.
    ''' </summary>
    Public Function SwissDisk(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As SwissDisk Implements ISingle.SwissDisk
        Try
            Select Case WithA
                Case Enums.SingleWith.ByDefaultMark
                    Using db = New LiteDatabase(dbPath)
                        Dim cldb = db.GetCollection(Of SwissDisk)(Enums.CloudsEnum.SwissDisk.ToString)
                        Dim singleres = cldb.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return singleres
                    End Using

                Case Enums.SingleWith.FirstNullMark
                    Using db = New LiteDatabase(dbPath)
                        Dim cldb = db.GetCollection(Of SwissDisk)(Enums.CloudsEnum.SwissDisk.ToString)
                        Dim alldata = cldb.FindAll
                        ' Returns before the Where runs, so an empty SwissDisk collection yields
                        ' Nothing without a second pass.
                        If alldata.Count.Equals(0) Then Return Nothing

                        Return alldata.Where(Function(x) x.DefaultMark Is Nothing).FirstOrDefault
                    End Using

                Case Enums.SingleWith.FirstOrDefault
                    Using db = New LiteDatabase(dbPath)
                        Dim cldb = db.GetCollection(Of SwissDisk)(Enums.CloudsEnum.SwissDisk.ToString)
                        Return cldb.FindAll.FirstOrDefault
                    End Using

                Case Enums.SingleWith.LastOrDefault
                    Using db = New LiteDatabase(dbPath)
                        Dim cldb = db.GetCollection(Of SwissDisk)(Enums.CloudsEnum.SwissDisk.ToString)
                        Return cldb.FindAll.LastOrDefault
                    End Using

                Case Enums.SingleWith.FirstByDefaultMarkORNull
                    Using db = New LiteDatabase(dbPath)
                        Dim cldb = db.GetCollection(Of SwissDisk)(Enums.CloudsEnum.SwissDisk.ToString)
                        Dim alldata = cldb.FindAll
                        If alldata.Count.Equals(0) Then Return Nothing

                        ' Example: with marks Nothing and "S" stored and TheDefaultMark "S", the
                        ' second record is returned even though an unmarked record comes first,
                        ' because the exact match is tried before the unmarked fallback.
                        Dim singleres = alldata.Where(Function(x) x.DefaultMark = TheDefaultMark).FirstOrDefault
                        If singleres Is Nothing Then
                            Dim singleres1 = alldata.Where(Function(x) x.DefaultMark Is Nothing).FirstOrDefault
                            If singleres1 Is Nothing Then
                                Return alldata(0)
                            Else
                                Return singleres1
                            End If
                        Else
                            Return singleres
                        End If
                    End Using
            End Select
        Catch ex As LiteException
            ' As in the other methods, the wrapped exception keeps only the message text.
            Throw New Exception(ex.Message)
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Applies the same five rules to the Woelkli collection and returns Woelkli records.
    ''' </summary>
    Public Function Woelkli(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Woelkli Implements ISingle.Woelkli
        Try
            Select Case WithA
                Case Enums.SingleWith.ByDefaultMark
                    Using db = New LiteDatabase(dbPath)
                        Dim cldb = db.GetCollection(Of Woelkli)(Enums.CloudsEnum.Woelkli.ToString)
                        Dim singleres = cldb.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return singleres
                    End Using

                Case Enums.SingleWith.FirstNullMark
                    Using db = New LiteDatabase(dbPath)
                        Dim cldb = db.GetCollection(Of Woelkli)(Enums.CloudsEnum.Woelkli.ToString)
                        Dim alldata = cldb.FindAll
                        If alldata.Count.Equals(0) Then Return Nothing

                        ' FirstOrDefault here returns Nothing when every Woelkli record carries a
                        ' mark, including the empty string.
                        Return alldata.Where(Function(x) x.DefaultMark Is Nothing).FirstOrDefault
                    End Using

                Case Enums.SingleWith.FirstOrDefault
                    Using db = New LiteDatabase(dbPath)
                        Dim cldb = db.GetCollection(Of Woelkli)(Enums.CloudsEnum.Woelkli.ToString)
                        Return cldb.FindAll.FirstOrDefault
                    End Using

                Case Enums.SingleWith.LastOrDefault
                    Using db = New LiteDatabase(dbPath)
                        Dim cldb = db.GetCollection(Of Woelkli)(Enums.CloudsEnum.Woelkli.ToString)
                        Return cldb.FindAll.LastOrDefault
                    End Using

                Case Enums.SingleWith.FirstByDefaultMarkORNull
                    Using db = New LiteDatabase(dbPath)
                        Dim cldb = db.GetCollection(Of Woelkli)(Enums.CloudsEnum.Woelkli.ToString)
                        Dim alldata = cldb.FindAll
                        If alldata.Count.Equals(0) Then Return Nothing

                        ' If several records share the requested mark, only the first in
                        ' enumeration order is returned.
                        Dim singleres = alldata.Where(Function(x) x.DefaultMark = TheDefaultMark).FirstOrDefault
                        If singleres Is Nothing Then
                            Dim singleres1 = alldata.Where(Function(x) x.DefaultMark Is Nothing).FirstOrDefault
                            If singleres1 Is Nothing Then
                                ' A single stored record is returned here whatever its mark, since
                                ' it is both the first and the only document.
                                Return alldata(0)
                            Else
                                Return singleres1
                            End If
                        Else
                            Return singleres
                        End If
                    End Using
            End Select
        Catch ex As LiteException
            Throw New Exception(ex.Message)
        End Try

        ' As in each method, this final Return covers only unhandled WithA values.
        Return Nothing
    End Function

End Class
