' Reads one stored record per cloud type from a LiteDB file at dbPath, with a separate function
' for each of five types that all follow the same pattern. The WithA value picks the lookup: a
' query on the caller's mark, the record marked with the type's own name, the first or last
' record, or a fallback chain that tries the caller's mark, then the type-name mark, then the
' first record. Every branch opens and disposes its own LiteDatabase, so no connection is held
' between calls. LiteDB errors surface as a plain Exception carrying only the message, and a WithA
' value matching no case returns Nothing.
Imports CloudsLoginAPI.Model
Imports LiteDB

Partial Public Class SingleClient
    Implements ISingle

#Region "Hxload"
    ''' <summary>
    ''' Returns Nothing when the collection is empty or nothing matches. TheDefaultMark is read only
    ''' by the Default and Select cases and is ignored by Type, First and Last.
    ''' </summary>
    Public Function Hxload(ByVal WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.Hxload Implements ISingle.Hxload
        Try
            ' There is no Case Else, so a WithA value outside these five falls through End Select,
            ' opens no database, and the function returns Nothing.
            Select Case WithA
                Case Enums.SingleWith.Default
                    ' The database is opened inside each case and closed by End Using even when
                    ' Return leaves the block, so the file is released before the caller gets the
                    ' record.
                    Using db = New LiteDatabase(dbPath)
                        ' The collection name is the text of Enums.CloudsEnum.Hxload, so renaming
                        ' that member points every read here at a different collection.
                        Dim Hxload_col = db.GetCollection(Of Model.Hxload)(Enums.CloudsEnum.Hxload.ToString)

                        ' The field is named by the literal "_TheDefaultMark" and must match the
                        ' stored field name, because a mismatch yields Nothing rather than an
                        ' error. FindOne gives only the first match, so further records with the
                        ' same mark are unreachable through this case.
                        Dim DataHxload = Hxload_col.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return DataHxload
                    End Using

                Case Enums.SingleWith.Type

                    Using db = New LiteDatabase(dbPath)

                        Dim Hxload_col = db.GetCollection(Of Model.Hxload)(Enums.CloudsEnum.Hxload.ToString)

                        Dim DataHxload = Hxload_col.FindAll
                        Dim Count_Hxload = DataHxload.Count

                        ' The early return gives the same Nothing that Where...FirstOrDefault
                        ' would give on an empty collection. It only skips the filter.
                        If Count_Hxload.Equals(0) Then
                            Return Nothing
                        End If

                        ' A record counts as the type's default only when its mark equals the text
                        ' of Enums.Clouds.Hxload. This case does not fall back to the first
                        ' record, so a non-empty collection without such a mark still returns
                        ' Nothing.
                        Dim Get_Data = DataHxload.Where(Function(x) x._TheDefaultMark = Enums.Clouds.Hxload.ToString).FirstOrDefault

                        Return Get_Data

                    End Using

                Case Enums.SingleWith.First

                    Using db = New LiteDatabase(dbPath)

                        Dim Hxload_col = db.GetCollection(Of Model.Hxload)(Enums.CloudsEnum.Hxload.ToString)

                        ' First and Last take records in whatever order FindAll yields them.
                        Dim First_Hxload_Options = Hxload_col.FindAll.FirstOrDefault

                        Return First_Hxload_Options

                    End Using

                Case Enums.SingleWith.Last

                    Using db = New LiteDatabase(dbPath)

                        Dim Hxload_col = db.GetCollection(Of Model.Hxload)(Enums.CloudsEnum.Hxload.ToString)

                        ' LastOrDefault has to walk the whole FindAll result to reach its end.
                        Dim Last_Hxload_Options = Hxload_col.FindAll.LastOrDefault

                        Return Last_Hxload_Options

                    End Using

                Case Enums.SingleWith.Select

                    Using db = New LiteDatabase(dbPath)

                        Dim Hxload_col = db.GetCollection(Of Model.Hxload)(Enums.CloudsEnum.Hxload.ToString)
                        Dim DataHxload = Hxload_col.FindAll
                        Dim Count_Hxload = DataHxload.Count

                        If Count_Hxload.Equals(0) Then
                            Return Nothing
                        End If

                        ' If _TheDefaultMark is a String, an omitted TheDefaultMark is Nothing,
                        ' and VB string equality treats Nothing like an empty string, so a record
                        ' with an empty mark would match here.
                        Dim Get_Data = DataHxload.Where(Function(x) x._TheDefaultMark = TheDefaultMark).FirstOrDefault

                        ' Example with stored marks "A", "Hxload", "C" and TheDefaultMark "B":
                        ' there is no exact match, so the record marked "Hxload" is returned. With
                        ' only "A" and "C" stored, neither filter matches and the record marked
                        ' "A" comes back as the first one yielded.
                        If Get_Data Is Nothing Then
                            Dim Getdefault = DataHxload.Where(Function(x) x._TheDefaultMark = Enums.Clouds.Hxload.ToString).FirstOrDefault
                            If Getdefault Is Nothing Then
                                ' The collection is known to be non-empty at this point, so this
                                ' last step returns a record whenever the earlier filters fail.
                                Dim GetIndexDataZero = DataHxload.ElementAtOrDefault(0)

                                Return GetIndexDataZero
                            Else
                                Return Getdefault
                            End If
                        Else
                            Return Get_Data
                        End If

                    End Using
            End Select
        Catch ex As LiteDB.LiteException
            ' Only LiteException is caught. Rewrapping it as a plain Exception with just the
            ' message drops the original type, inner exception and stack trace, so callers cannot
            ' catch LiteException from this method. Other exceptions pass through unchanged.
            Throw New Exception(ex.Message)
        End Try

    End Function
#End Region

#Region "Saruch"

    ''' <summary>
    ''' Same five lookups as Hxload, applied to the Saruch collection. A change to any lookup rule
    ''' has to be repeated in each of these functions to keep them consistent.
    ''' </summary>
    Public Function Saruch(ByVal WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.Saruch Implements ISingle.Saruch
        Try
            Select Case WithA
                Case Enums.SingleWith.Default
                    Using db = New LiteDatabase(dbPath)
                        Dim Saruch_col = db.GetCollection(Of Model.Saruch)(Enums.CloudsEnum.Saruch.ToString)

                        ' Default performs no fallback, so an unmatched mark gives Nothing where
                        ' the Select case would return the type-name record or the first record.
                        Dim DataSaruch = Saruch_col.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return DataSaruch
                    End Using

                Case Enums.SingleWith.Type

                    Using db = New LiteDatabase(dbPath)

                        Dim Saruch_col = db.GetCollection(Of Model.Saruch)(Enums.CloudsEnum.Saruch.ToString)

                        Dim DataSaruch = Saruch_col.FindAll
                        Dim Count_DataSaruch = DataSaruch.Count

                        If Count_DataSaruch.Equals(0) Then
                            Return Nothing
                        End If

                        ' The type-name mark here is the text of Enums.Clouds.Saruch, which is a
                        ' different enum from the Enums.CloudsEnum member that names the
                        ' collection.
                        Dim Get_Data = DataSaruch.Where(Function(x) x._TheDefaultMark = Enums.Clouds.Saruch.ToString).FirstOrDefault

                        Return Get_Data

                    End Using

                Case Enums.SingleWith.First

                    Using db = New LiteDatabase(dbPath)

                        Dim Saruch_col = db.GetCollection(Of Model.Saruch)(Enums.CloudsEnum.Saruch.ToString)

                        ' On an empty collection FirstOrDefault returns Nothing instead of
                        ' throwing.
                        Dim First_Saruch_Options = Saruch_col.FindAll.FirstOrDefault

                        Return First_Saruch_Options

                    End Using

                Case Enums.SingleWith.Last

                    Using db = New LiteDatabase(dbPath)

                        Dim Saruch_col = db.GetCollection(Of Model.Saruch)(Enums.CloudsEnum.Saruch.ToString)

                        Dim Last_Saruch_Options = Saruch_col.FindAll.LastOrDefault

                        Return Last_Saruch_Options

                    End Using

                Case Enums.SingleWith.Select

                    Using db = New LiteDatabase(dbPath)

                        Dim Saruch_col = db.GetCollection(Of Model.Saruch)(Enums.CloudsEnum.Saruch.ToString)
                        Dim DataSaruch = Saruch_col.FindAll
                        Dim Count_DataSaruch = DataSaruch.Count

                        If Count_DataSaruch.Equals(0) Then
                            Return Nothing
                        End If

                        ' The three steps below all filter the same DataSaruch result, and their
                        ' order sets the priority: caller's mark, then type-name mark, then first
                        ' record.
                        Dim Get_Data = DataSaruch.Where(Function(x) x._TheDefaultMark = TheDefaultMark).FirstOrDefault

                        If Get_Data Is Nothing Then
                            Dim Getdefault = DataSaruch.Where(Function(x) x._TheDefaultMark = Enums.Clouds.Saruch.ToString).FirstOrDefault
                            If Getdefault Is Nothing Then
                                Dim GetIndexDataZero = DataSaruch.ElementAtOrDefault(0)

                                Return GetIndexDataZero
                            Else
                                Return Getdefault
                            End If
                        Else
                            Return Get_Data
                        End If

                    End Using
            End Select
        Catch ex As LiteDB.LiteException
            ' A LiteException raised while opening the file or reading the collection arrives here
            ' as a plain Exception carrying only its message text.
            Throw New Exception(ex.Message)
        End Try

    End Function
#End Region

#Region "Pushbullet"

    ''' <summary>
    ''' Same pattern for PushBullet records. The return type Model.PushBullet is also the type into
    ''' which LiteDB maps the stored documents.
    ''' </summary>
    Public Function PushBullet(ByVal WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.PushBullet Implements ISingle.PushBullet
        Try
            Select Case WithA
                Case Enums.SingleWith.Default
                    Using db = New LiteDatabase(dbPath)
                        Dim PushBullet_col = db.GetCollection(Of Model.PushBullet)(Enums.CloudsEnum.PushBullet.ToString)

                        ' FindOne returns Nothing when no document carries this mark.
                        Dim DataPushBullet = PushBullet_col.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return DataPushBullet
                    End Using

                Case Enums.SingleWith.Type

                    Using db = New LiteDatabase(dbPath)

                        Dim PushBullet_col = db.GetCollection(Of Model.PushBullet)(Enums.CloudsEnum.PushBullet.ToString)

                        Dim DataPushBullet = PushBullet_col.FindAll
                        Dim Count_PushBullet = DataPushBullet.Count

                        If Count_PushBullet.Equals(0) Then
                            Return Nothing
                        End If

                        ' Returns Nothing unless some record's mark is exactly the text of
                        ' Enums.Clouds.PushBullet.
                        Dim Get_Data = DataPushBullet.Where(Function(x) x._TheDefaultMark = Enums.Clouds.PushBullet.ToString).FirstOrDefault

                        Return Get_Data

                    End Using

                Case Enums.SingleWith.First

                    Using db = New LiteDatabase(dbPath)

                        Dim PushBullet_col = db.GetCollection(Of Model.PushBullet)(Enums.CloudsEnum.PushBullet.ToString)

                        Dim First_PushBullet_Options = PushBullet_col.FindAll.FirstOrDefault

                        Return First_PushBullet_Options

                    End Using

                Case Enums.SingleWith.Last

                    Using db = New LiteDatabase(dbPath)

                        Dim PushBullet_col = db.GetCollection(Of Model.PushBullet)(Enums.CloudsEnum.PushBullet.ToString)

                        ' When the collection holds a single record, First and Last return that
                        ' same record.
                        Dim Last_PushBullet_Options = PushBullet_col.FindAll.LastOrDefault

                        Return Last_PushBullet_Options

                    End Using

                Case Enums.SingleWith.Select

                    Using db = New LiteDatabase(dbPath)

                        Dim PushBullet_col = db.GetCollection(Of Model.PushBullet)(Enums.CloudsEnum.PushBullet.ToString)
                        Dim DataPushBullet = PushBullet_col.FindAll
                        Dim Count_PushBullet = DataPushBullet.Count

                        If Count_PushBullet.Equals(0) Then
                            Return Nothing
                        End If

                        Dim Get_Data = DataPushBullet.Where(Function(x) x._TheDefaultMark = TheDefaultMark).FirstOrDefault

                        If Get_Data Is Nothing Then
                            ' Reached only when no record carries the caller's mark, including the
                            ' case where TheDefaultMark was omitted.
                            Dim Getdefault = DataPushBullet.Where(Function(x) x._TheDefaultMark = Enums.Clouds.PushBullet.ToString).FirstOrDefault
                            If Getdefault Is Nothing Then
                                Dim GetIndexDataZero = DataPushBullet.ElementAtOrDefault(0)

                                Return GetIndexDataZero
                            Else
                                Return Getdefault
                            End If
                        Else
                            Return Get_Data
                        End If

                    End Using
            End Select
        Catch ex As LiteDB.LiteException
            ' Callers that need to tell database failures apart from other errors can only inspect
            ' the message text.
            Throw New Exception(ex.Message)
        End Try

    End Function

#End Region

#Region "DDLto"
    ''' <summary>
    ''' Same five lookups for DDLto records, with the collection named by Enums.CloudsEnum.DDLto.
    ''' </summary>
    Public Function DDLto(ByVal WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.DDLto Implements ISingle.DDLto
        Try
            Select Case WithA
                Case Enums.SingleWith.Default
                    Using db = New LiteDatabase(dbPath)
                        Dim DDLto_col = db.GetCollection(Of Model.DDLto)(Enums.CloudsEnum.DDLto.ToString)

                        ' If several records share this mark, only the first one FindOne meets is
                        ' returned.
                        Dim DataDDLto = DDLto_col.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return DataDDLto
                    End Using

                Case Enums.SingleWith.Type

                    Using db = New LiteDatabase(dbPath)

                        Dim DDLto_col = db.GetCollection(Of Model.DDLto)(Enums.CloudsEnum.DDLto.ToString)

                        Dim DataDDLto = DDLto_col.FindAll
                        Dim Count_DDLto = DataDDLto.Count

                        If Count_DDLto.Equals(0) Then
                            Return Nothing
                        End If

                        ' The Type case reads all records and filters them in memory instead of
                        ' using a query on the mark field.
                        Dim Get_Data = DataDDLto.Where(Function(x) x._TheDefaultMark = Enums.Clouds.DDLto.ToString).FirstOrDefault

                        Return Get_Data

                    End Using

                Case Enums.SingleWith.First

                    Using db = New LiteDatabase(dbPath)

                        Dim DDLto_col = db.GetCollection(Of Model.DDLto)(Enums.CloudsEnum.DDLto.ToString)

                        ' An empty DDLto collection yields Nothing here.
                        Dim First_DDLto_Options = DDLto_col.FindAll.FirstOrDefault

                        Return First_DDLto_Options

                    End Using

                Case Enums.SingleWith.Last

                    Using db = New LiteDatabase(dbPath)

                        Dim DDLto_col = db.GetCollection(Of Model.DDLto)(Enums.CloudsEnum.DDLto.ToString)

                        Dim Last_DDLto_Options = DDLto_col.FindAll.LastOrDefault

                        Return Last_DDLto_Options

                    End Using

                Case Enums.SingleWith.Select

                    Using db = New LiteDatabase(dbPath)

                        Dim DDLto_col = db.GetCollection(Of Model.DDLto)(Enums.CloudsEnum.DDLto.ToString)
                        Dim DataDDLto = DDLto_col.FindAll
                        Dim Count_DDLto = DataDDLto.Count

                        If Count_DDLto.Equals(0) Then
                            Return Nothing
                        End If

                        ' A caller's mark that happens to equal the text of Enums.Clouds.DDLto
                        ' matches in this first step, so the result is the same as with the
                        ' type-name fallback.
                        Dim Get_Data = DataDDLto.Where(Function(x) x._TheDefaultMark = TheDefaultMark).FirstOrDefault

                        If Get_Data Is Nothing Then
                            Dim Getdefault = DataDDLto.Where(Function(x) x._TheDefaultMark = Enums.Clouds.DDLto.ToString).FirstOrDefault
                            If Getdefault Is Nothing Then
                                Dim GetIndexDataZero = DataDDLto.ElementAtOrDefault(0)

                                Return GetIndexDataZero
                            Else
                                Return Getdefault
                            End If
                        Else
                            Return Get_Data
                        End If

                    End Using
            End Select
        Catch ex As LiteDB.LiteException
            ' Because of the rewrap, callers see a general Exception rather than LiteException.
            Throw New Exception(ex.Message)
        End Try

    End Function
#End Region

#Region "JetLoad"
    ''' <summary>
    ''' Same five lookups for JetLoad records, reading the collection named by
    ''' Enums.CloudsEnum.JetLoad.
    ''' </summary>
    Public Function JetLoad(ByVal WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Model.JetLoad Implements ISingle.JetLoad
        Try
            Select Case WithA
                Case Enums.SingleWith.Default
                    Using db = New LiteDatabase(dbPath)
                        Dim JetLoad_col = db.GetCollection(Of Model.JetLoad)(Enums.CloudsEnum.JetLoad.ToString)

                        ' The lookup is keyed on the stored field literal, not on the JetLoad
                        ' property, so renaming the property alone would break this case.
                        Dim DataJetLoad = JetLoad_col.FindOne(Query.EQ("_TheDefaultMark", TheDefaultMark))
                        Return DataJetLoad
                    End Using

                Case Enums.SingleWith.Type

                    Using db = New LiteDatabase(dbPath)

                        Dim JetLoad_col = db.GetCollection(Of Model.JetLoad)(Enums.CloudsEnum.JetLoad.ToString)

                        Dim DataJetLoad = JetLoad_col.FindAll
                        Dim Count_JetLoad = DataJetLoad.Count

                        If Count_JetLoad.Equals(0) Then
                            Return Nothing
                        End If

                        ' Returns the first record marked with the text of Enums.Clouds.JetLoad,
                        ' or Nothing when none has that mark.
                        Dim Get_Data = DataJetLoad.Where(Function(x) x._TheDefaultMark = Enums.Clouds.JetLoad.ToString).FirstOrDefault

                        Return Get_Data

                    End Using

                Case Enums.SingleWith.First

                    Using db = New LiteDatabase(dbPath)

                        Dim JetLoad_col = db.GetCollection(Of Model.JetLoad)(Enums.CloudsEnum.JetLoad.ToString)

                        Dim First_JetLoad_Options = JetLoad_col.FindAll.FirstOrDefault

                        Return First_JetLoad_Options

                    End Using

                Case Enums.SingleWith.Last

                    Using db = New LiteDatabase(dbPath)

                        Dim JetLoad_col = db.GetCollection(Of Model.JetLoad)(Enums.CloudsEnum.JetLoad.ToString)

                        ' Returns Nothing only when the JetLoad collection is empty.
                        Dim Last_JetLoad_Options = JetLoad_col.FindAll.LastOrDefault

                        Return Last_JetLoad_Options

                    End Using

                Case Enums.SingleWith.Select

                    Using db = New LiteDatabase(dbPath)

                        Dim JetLoad_col = db.GetCollection(Of Model.JetLoad)(Enums.CloudsEnum.JetLoad.ToString)
                        Dim DataJetLoad = JetLoad_col.FindAll
                        Dim Count_JetLoad = DataJetLoad.Count

                        If Count_JetLoad.Equals(0) Then
                            Return Nothing
                        End If

                        Dim Get_Data = DataJetLoad.Where(Function(x) x._TheDefaultMark = TheDefaultMark).FirstOrDefault

                        If Get_Data Is Nothing Then
                            Dim Getdefault = DataJetLoad.Where(Function(x) x._TheDefaultMark = Enums.Clouds.JetLoad.ToString).FirstOrDefault
                            If Getdefault Is Nothing Then
                                ' Index 0 is the first record in FindAll order, the same one the
                                ' First case would return.
                                Dim GetIndexDataZero = DataJetLoad.ElementAtOrDefault(0)

                                Return GetIndexDataZero
                            Else
                                Return Getdefault
                            End If
                        Else
                            Return Get_Data
                        End If

                    End Using
            End Select
        Catch ex As LiteDB.LiteException
            ' The original LiteException and its details are not kept, so only its message reaches
            ' the caller.
            Throw New Exception(ex.Message)
        End Try

    End Function
#End Region

End Class
