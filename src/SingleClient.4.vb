' Fetches one stored account record per cloud provider from the LiteDB file at dbPath, where each
' provider has its own collection named after its CloudsEnum value. Each function takes a
' SingleWith mode that chooses how the record is picked: by the _TheDefaultMark field, by the
' IsDefault flag, or by position in the collection, with a chain of fallbacks for Active. Each
' branch opens and disposes its own database, so calls share no state except the file at dbPath,
' which is declared elsewhere in the partial class. LiteDB errors come back as a plain Exception
' carrying only the message, and a mode with no branch returns Nothing.
Imports CloudsLoginAPI.Model
Imports LiteDB

Partial Public Class SingleClient
    Implements ISingle
 

''' <summary>
''' Request To Call Single TeraCloud Clouds
''' </summary>
''' <param name="WithA">The Type Of Call For Single TeraCloud Clouds</param>
''' <param name="TheDefaultMark">Search By Id Mark For Single TeraCloud Clouds</param>
''' <returns>TeraCloudSingle Model Data</returns>
Public Function TeraCloud(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As TeraCloud Implements ISingle.TeraCloud
    ' Only LiteException is caught and wrapped; any other exception, including one raised inside
    ' the IsDefault filters, reaches the caller unchanged.
    Try
        ' Each branch returns from inside its own Using block, so the database is disposed before
        ' the caller receives the record.
        Select Case WithA
            Case Enums.SingleWith.First
                Using db As New LiteDatabase(dbPath)
                    ' The collection name is the enum member's text, so renaming a CloudsEnum
                    ' member sends this lookup to a different, possibly empty, collection.
                    Dim cln = db.GetCollection(Of TeraCloud)(Enums.CloudsEnum.TeraCloud.ToString)
                    ' FindOne gives back the first document whose stored _TheDefaultMark field
                    ' equals the argument, or Nothing when none matches.
                    Dim AModel = cln.FindOne(LiteDB.Query.EQ("_TheDefaultMark", TheDefaultMark))
                    Return AModel
                End Using
            Case Enums.SingleWith.Last
                Using db As New LiteDatabase(dbPath)
                    Dim cln = db.GetCollection(Of TeraCloud)(Enums.CloudsEnum.TeraCloud.ToString)
                    Dim AModel = cln.FindAll()
                    ' An empty collection returns Nothing at once; the filter below would also
                    ' give Nothing, so this check only skips the search.
                    If AModel.Count.Equals(0) Then Return Nothing
                    ' This mode returns the first record flagged IsDefault = True, not the last
                    ' one stored, and gives Nothing when no record is flagged, with no fallback as
                    ' in Active.
                    Return AModel.Where(Function(model) model.IsDefault = True).FirstOrDefault
                End Using
            Case Enums.SingleWith.Default
                Using db As New LiteDB.LiteDatabase(dbPath)
                    Dim cln = db.GetCollection(Of TeraCloud)(Enums.CloudsEnum.TeraCloud.ToString)
                    ' Default ignores IsDefault and returns whatever record FindAll yields first,
                    ' or Nothing for an empty collection.
                    Return cln.FindAll.FirstOrDefault
                End Using
            Case Enums.SingleWith.DefaultItem
                Using db As New LiteDB.LiteDatabase(dbPath)
                    Dim cln = db.GetCollection(Of TeraCloud)(Enums.CloudsEnum.TeraCloud.ToString)
                    ' DefaultItem returns the final record FindAll yields; LastOrDefault has to
                    ' walk the whole result to reach it.
                    Return cln.FindAll.LastOrDefault
                End Using
            Case Enums.SingleWith.Active
                Using db As New LiteDatabase(dbPath)
                    Dim cln = db.GetCollection(Of TeraCloud)(Enums.CloudsEnum.TeraCloud.ToString)
                    Dim clouds = cln.FindAll()
                    ' The empty check here is what makes the clouds(0) fallback below safe to
                    ' index.
                    If clouds.Count.Equals(0) Then Return Nothing
                    ' The first choice is the first record flagged IsDefault = True, for example
                    ' the second of three records when only it is flagged.
                    Dim acc = clouds.Where(Function(m) m.IsDefault = True).FirstOrDefault
                    If acc Is Nothing Then
                        ' In Visual Basic, comparing with Nothing tests against the property
                        ' type's default value (False for a plain Boolean), so this picks the
                        ' first record whose flag holds that default.
                        Dim withoutdefault = clouds.Where(Function(acm) acm.IsDefault = Nothing).FirstOrDefault
                        If withoutdefault Is Nothing Then
                            ' Reached only when neither filter matched anything; for example, with
                            ' two records and neither passing either filter, the first stored
                            ' record is returned.
                            Return clouds(0)
                        Else
                            Return withoutdefault
                        End If
                    End If
                    Return acc
                End Using
        End Select
    Catch ex As LiteException
        ' The new Exception keeps only the message text; the original LiteException is not
        ' attached as an inner exception.
        Throw New Exception(ex.Message)
    End Try
    ' Reached only when WithA matches none of the five cases above.
    Return Nothing
End Function

''' <summary>
''' Request To Call Single AllSync Clouds
''' </summary>
''' <param name="WithA">The Type Of Call For Single AllSync Clouds</param>
''' <param name="TheDefaultMark">Search By Id Mark For Single AllSync Clouds</param>
''' <returns>AllSyncSingle Model Data</returns>
Public Function AllSync(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As AllSync Implements ISingle.AllSync
    ' Uses the same five-mode lookup as TeraCloud, over the AllSync collection; a change to one
    ' mode's rules has to be repeated in every provider function for them to keep behaving alike.
    Try
        Select Case WithA
            Case Enums.SingleWith.First
                Using db As New LiteDatabase(dbPath)
                    Dim cln = db.GetCollection(Of AllSync)(Enums.CloudsEnum.AllSync.ToString)
                    ' No mark given means TheDefaultMark is Nothing, and the result then depends
                    ' on how LiteDB matches that value.
                    Dim AModel = cln.FindOne(LiteDB.Query.EQ("_TheDefaultMark", TheDefaultMark))
                    Return AModel
                End Using
            Case Enums.SingleWith.Last
                Using db As New LiteDatabase(dbPath)
                    Dim cln = db.GetCollection(Of AllSync)(Enums.CloudsEnum.AllSync.ToString)
                    Dim AModel = cln.FindAll()
                    If AModel.Count.Equals(0) Then Return Nothing
                    ' Returns Nothing when records exist but none is flagged default; callers
                    ' wanting a guaranteed record should use Active.
                    Return AModel.Where(Function(model) model.IsDefault = True).FirstOrDefault
                End Using
            Case Enums.SingleWith.Default
                Using db As New LiteDB.LiteDatabase(dbPath)
                    Dim cln = db.GetCollection(Of AllSync)(Enums.CloudsEnum.AllSync.ToString)
                    Return cln.FindAll.FirstOrDefault
                End Using
            Case Enums.SingleWith.DefaultItem
                Using db As New LiteDB.LiteDatabase(dbPath)
                    Dim cln = db.GetCollection(Of AllSync)(Enums.CloudsEnum.AllSync.ToString)
                    Return cln.FindAll.LastOrDefault
                End Using
            Case Enums.SingleWith.Active
                Using db As New LiteDatabase(dbPath)
                    Dim cln = db.GetCollection(Of AllSync)(Enums.CloudsEnum.AllSync.ToString)
                    Dim clouds = cln.FindAll()
                    If clouds.Count.Equals(0) Then Return Nothing
                    ' Active falls back in order: flagged True, then flag equal to the type's
                    ' default value, then the first record.
                    Dim acc = clouds.Where(Function(m) m.IsDefault = True).FirstOrDefault
                    If acc Is Nothing Then
                        Dim withoutdefault = clouds.Where(Function(acm) acm.IsDefault = Nothing).FirstOrDefault
                        If withoutdefault Is Nothing Then
                            ' The earlier Count check guarantees that index 0 exists here.
                            Return clouds(0)
                        Else
                            Return withoutdefault
                        End If
                    End If
                    Return acc
                End Using
        End Select
    Catch ex As LiteException
        ' The caller can no longer catch LiteException specifically, only Exception.
        Throw New Exception(ex.Message)
    End Try
    Return Nothing
End Function

''' <summary>
''' Request To Call Single Zoho Clouds
''' </summary>
''' <param name="WithA">The Type Of Call For Single Zoho Clouds</param>
''' <param name="TheDefaultMark">Search By Id Mark For Single Zoho Clouds</param>
''' <returns>ZohoSingle Model Data</returns>
Public Function Zoho(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Zoho Implements ISingle.Zoho
    ' Same lookup as the other providers, against the Zoho collection and the Zoho model type.
    Try
        Select Case WithA
            Case Enums.SingleWith.First
                Using db As New LiteDatabase(dbPath)
                    Dim cln = db.GetCollection(Of Zoho)(Enums.CloudsEnum.Zoho.ToString)
                    ' The field name is given as a literal string, so it has to match the stored
                    ' document's key exactly, underscore included.
                    Dim AModel = cln.FindOne(LiteDB.Query.EQ("_TheDefaultMark", TheDefaultMark))
                    Return AModel
                End Using
            Case Enums.SingleWith.Last
                Using db As New LiteDatabase(dbPath)
                    Dim cln = db.GetCollection(Of Zoho)(Enums.CloudsEnum.Zoho.ToString)
                    Dim AModel = cln.FindAll()
                    If AModel.Count.Equals(0) Then Return Nothing
                    ' Of several flagged records, only the first in collection order is returned.
                    Return AModel.Where(Function(model) model.IsDefault = True).FirstOrDefault
                End Using
            Case Enums.SingleWith.Default
                Using db As New LiteDB.LiteDatabase(dbPath)
                    Dim cln = db.GetCollection(Of Zoho)(Enums.CloudsEnum.Zoho.ToString)
                    Return cln.FindAll.FirstOrDefault
                End Using
            Case Enums.SingleWith.DefaultItem
                Using db As New LiteDB.LiteDatabase(dbPath)
                    Dim cln = db.GetCollection(Of Zoho)(Enums.CloudsEnum.Zoho.ToString)
                    Return cln.FindAll.LastOrDefault
                End Using
            Case Enums.SingleWith.Active
                Using db As New LiteDatabase(dbPath)
                    Dim cln = db.GetCollection(Of Zoho)(Enums.CloudsEnum.Zoho.ToString)
                    Dim clouds = cln.FindAll()
                    ' Count and the filters below each run over the FindAll result while the
                    ' database is still open inside this Using block.
                    If clouds.Count.Equals(0) Then Return Nothing
                    Dim acc = clouds.Where(Function(m) m.IsDefault = True).FirstOrDefault
                    If acc Is Nothing Then
                        ' Records whose flag is neither True nor the default value are left for
                        ' the index-0 fallback.
                        Dim withoutdefault = clouds.Where(Function(acm) acm.IsDefault = Nothing).FirstOrDefault
                        If withoutdefault Is Nothing Then
                            Return clouds(0)
                        Else
                            Return withoutdefault
                        End If
                    End If
                    Return acc
                End Using
        End Select
    Catch ex As LiteException
        ' LiteException is rewrapped here as in the other providers.
        Throw New Exception(ex.Message)
    End Try
    Return Nothing
End Function

''' <summary>
''' Request To Call Single Yandex Clouds
''' </summary>
''' <param name="WithA">The Type Of Call For Single Yandex Clouds</param>
''' <param name="TheDefaultMark">Search By Id Mark For Single Yandex Clouds</param>
''' <returns>YandexSingle Model Data</returns>
Public Function Yandex(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Yandex Implements ISingle.Yandex
    ' Same lookup again, against the Yandex collection.
    Try
        Select Case WithA
            Case Enums.SingleWith.First
                Using db As New LiteDatabase(dbPath)
                    Dim cln = db.GetCollection(Of Yandex)(Enums.CloudsEnum.Yandex.ToString)
                    Dim AModel = cln.FindOne(LiteDB.Query.EQ("_TheDefaultMark", TheDefaultMark))
                    Return AModel
                End Using
            Case Enums.SingleWith.Last
                Using db As New LiteDatabase(dbPath)
                    Dim cln = db.GetCollection(Of Yandex)(Enums.CloudsEnum.Yandex.ToString)
                    Dim AModel = cln.FindAll()
                    If AModel.Count.Equals(0) Then Return Nothing
                    ' The early return above keeps an empty collection from reaching this filter,
                    ' though the filter would give Nothing for it anyway.
                    Return AModel.Where(Function(model) model.IsDefault = True).FirstOrDefault
                End Using
            Case Enums.SingleWith.Default
                Using db As New LiteDB.LiteDatabase(dbPath)
                    Dim cln = db.GetCollection(Of Yandex)(Enums.CloudsEnum.Yandex.ToString)
                    Return cln.FindAll.FirstOrDefault
                End Using
            Case Enums.SingleWith.DefaultItem
                Using db As New LiteDB.LiteDatabase(dbPath)
                    Dim cln = db.GetCollection(Of Yandex)(Enums.CloudsEnum.Yandex.ToString)
                    ' For a collection holding a single record, Default and DefaultItem return
                    ' that same record.
                    Return cln.FindAll.LastOrDefault
                End Using
            Case Enums.SingleWith.Active
                Using db As New LiteDatabase(dbPath)
                    Dim cln = db.GetCollection(Of Yandex)(Enums.CloudsEnum.Yandex.ToString)
                    Dim clouds = cln.FindAll()
                    If clouds.Count.Equals(0) Then Return Nothing
                    Dim acc = clouds.Where(Function(m) m.IsDefault = True).FirstOrDefault
                    If acc Is Nothing Then
                        ' This is the second stage of the Active fallback; its result is used only
                        ' when no record is flagged True.
                        Dim withoutdefault = clouds.Where(Function(acm) acm.IsDefault = Nothing).FirstOrDefault
                        If withoutdefault Is Nothing Then
                            Return clouds(0)
                        Else
                            Return withoutdefault
                        End If
                    End If
                    Return acc
                End Using
        End Select
    Catch ex As LiteException
        Throw New Exception(ex.Message)
    End Try
    ' Reached only for an unhandled mode value; no exception is raised for it.
    Return Nothing
End Function

''' <summary>
''' Request To Call Single Fembed Clouds
''' </summary>
''' <param name="WithA">The Type Of Call For Single Fembed Clouds</param>
''' <param name="TheDefaultMark">Search By Id Mark For Single Fembed Clouds</param>
''' <returns>FembedSingle Model Data</returns>
Public Function Fembed(WithA As Enums.SingleWith, Optional TheDefaultMark As String = Nothing) As Fembed Implements ISingle.Fembed
    ' Same lookup for the Fembed collection and model type.
    Try
        Select Case WithA
            Case Enums.SingleWith.First
                Using db As New LiteDatabase(dbPath)
                    Dim cln = db.GetCollection(Of Fembed)(Enums.CloudsEnum.Fembed.ToString)
                    ' Each call opens the file anew, so a record saved just before is visible here
                    ' once that write has finished.
                    Dim AModel = cln.FindOne(LiteDB.Query.EQ("_TheDefaultMark", TheDefaultMark))
                    Return AModel
                End Using
            Case Enums.SingleWith.Last
                Using db As New LiteDatabase(dbPath)
                    Dim cln = db.GetCollection(Of Fembed)(Enums.CloudsEnum.Fembed.ToString)
                    Dim AModel = cln.FindAll()
                    If AModel.Count.Equals(0) Then Return Nothing
                    Return AModel.Where(Function(model) model.IsDefault = True).FirstOrDefault
                End Using
            Case Enums.SingleWith.Default
                Using db As New LiteDB.LiteDatabase(dbPath)
                    Dim cln = db.GetCollection(Of Fembed)(Enums.CloudsEnum.Fembed.ToString)
                    Return cln.FindAll.FirstOrDefault
                End Using
            Case Enums.SingleWith.DefaultItem
                Using db As New LiteDB.LiteDatabase(dbPath)
                    Dim cln = db.GetCollection(Of Fembed)(Enums.CloudsEnum.Fembed.ToString)
                    Return cln.FindAll.LastOrDefault
                End Using
            Case Enums.SingleWith.Active
                Using db As New LiteDatabase(dbPath)
                    Dim cln = db.GetCollection(Of Fembed)(Enums.CloudsEnum.Fembed.ToString)
                    Dim clouds = cln.FindAll()
                    If clouds.Count.Equals(0) Then Return Nothing
                    ' When several records are flagged True, the first in collection order wins.
                    Dim acc = clouds.Where(Function(m) m.IsDefault = True).FirstOrDefault
                    If acc Is Nothing Then
                        Dim withoutdefault = clouds.Where(Function(acm) acm.IsDefault = Nothing).FirstOrDefault
                        If withoutdefault Is Nothing Then
                            ' For example, with three records whose flags match neither filter,
                            ' the first record stored is returned.
                            Return clouds(0)
                        Else
                            Return withoutdefault
                        End If
                    End If
                    Return acc
                End Using
        End Select
    Catch ex As LiteException
        ' Only the message survives this rethrow.
        Throw New Exception(ex.Message)
    End Try
    ' Falls through here only when the Select matches no case.
    Return Nothing
End Function

End Class
