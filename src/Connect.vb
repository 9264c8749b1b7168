' Word add-in that keeps a list of text snippets in a combo box on the Standard toolbar; choosing
' an entry types its value at the cursor. The snippets come from the DraroLorWs web service and
' are cached as an XML file in the user's Documents folder. The Refresh button runs
' PopulateDataInComboBox, which calls UpdateTagList. That calls DownLoadXml, which compares local
' and server sync times, writes the XML and records the new sync time. ReadXml then fills the
' shared list and hashtable, and FillCombo loads the combo box. The flags tagListUpdated and
' ErrorOnDownLoading carry results between these steps, and shutdown deletes both toolbar
' controls.
Imports Extensibility
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core
Imports System.IO
Imports Word = Microsoft.Office.Interop.Word

<GuidAttribute("9457AA89-4BC7-4285-A4C1-2ECAA3F1A689"), ProgIdAttribute("WordAddin.Connect")> _
Partial Public Class Connect
    Implements IDTExtensibility2
    ''' <summary>
    ''' Display texts in the order read from the XML; FillCombo uses this list, so the combo keeps
    ''' the file's row order.
    ''' </summary>
    Dim optionArrayList As New ArrayList
    ''' <summary>
    ''' Maps each trimmed text to its trimmed value; Add throws on a duplicate text, which ReadXml
    ''' catches, leaving the entries read before it.
    ''' </summary>
    Dim optionHashTable As New Hashtable
    ''' <summary>
    ''' Both sync times fall back to Date.MinValue when unknown; IsSyncDateTimeChanged treats
    ''' MinValue on either side as a change, so a download happens.
    ''' </summary>
    Dim serverSyncDateTime As Date
    Dim localSyncDateTime As Date
    ''' <summary>
    ''' Whether this file exists decides whether DownLoadXml checks sync times or downloads
    ''' unconditionally.
    ''' </summary>
    Dim xmlPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal) + "\DrarolorData.xml"
    ''' <summary>
    ''' Index 0 is the web service URL key; index 1 holds the last server sync time, written after a
    ''' successful download.
    ''' </summary>
    Dim configKeys() As String = {AppConfigFileSettings.DrarolorAddinWsUrlKey, "LastSyncDateTime"}
    Dim applicationObject As Object
    Dim addInInstance As Object
    ''' <summary>
    ''' Assigned in RemoveCommandBarControls; the combo Change handler types through it, so it must
    ''' be set before an entry is chosen.
    ''' </summary>
    Private WithEvents _oApp As Word.Application

    Dim objCustomToolBar As CommandBar
    Dim WithEvents objCommandComboBox As Microsoft.Office.Core.CommandBarComboBox
    Dim WithEvents objCommandRefreshButton As Microsoft.Office.Core.CommandBarButton

    ''' <summary>
    ''' Tag strings double as lookup names for the bar and controls, and RemoveCommandBarControls
    ''' compares against them to decide which control to rebuild.
    ''' </summary>
    Dim objCustomCommandBarTag As String = "Standard"
    Dim objCommandComboBoxTag As String = "Drarolor"
    Dim MsgBoxTitle As String = "Drarolor"
    Dim objCommandRefreshButtonTag As String = "Refresh"

    Dim ofrmProgress As frmProgress
    ''' <summary>
    ''' Set by DownLoadXml, read by PopulateDataInComboBox and the refresh message, then cleared at
    ''' the end of each refresh.
    ''' </summary>
    Dim tagListUpdated As Boolean = False
    ''' <summary>
    ''' When True, a cache synced fewer than 10 days ago is reported as updated without downloading
    ''' tags.
    ''' </summary>
    Dim tagAutoUpdate As Boolean = False
    ''' <summary>
    ''' Set when a download fails but the cached file was reread, so PopulateDataInComboBox still
    ''' refills the combo.
    ''' </summary>
    Dim ErrorOnDownLoading As Boolean = False
    Dim flagDone As Boolean = False

    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate
    End Sub
    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        ' Later calls reach Word through this late-bound Object, so it must be set before any
        ' toolbar method runs.
        applicationObject = CType(application, Word.Application)
        addInInstance = addInInst


    End Sub
    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
    End Sub
    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown
        ' Deletes the combo box and button without rebuilding them; errors such as a missing
        ' control are swallowed inside.
        RemoveCommandBarControls(objCommandComboBoxTag, False)
        RemoveCommandBarControls(objCommandRefreshButtonTag, False)
    End Sub

    ''' <summary>
    ''' The fourth argument True makes the bar temporary; Nothing is returned instead of an
    ''' exception if Word rejects the name.
    ''' </summary>
    Private Function AddToolbar(ByVal projApp As Word.Application, ByVal toolbarName As String) As Microsoft.Office.Core.CommandBar
        Dim objToolBar As Microsoft.Office.Core.CommandBar = Nothing
        Try
            objToolBar = projApp.CommandBars.Add(toolbarName, Microsoft.Office.Core.MsoBarPosition.msoBarTop, , True)


            objToolBar.Visible = True
            Return objToolBar
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' A failed lookup or delete is ignored, so a rebuild still runs with whatever bar was found,
    ''' which may be Nothing.
    ''' </summary>
    Private Sub RemoveCommandBarControls(ByVal controlName As String, ByVal reCreateControls As Boolean)
        Dim objCustomCommandBar As Microsoft.Office.Core.CommandBar = Nothing
        Try
            Dim objCommandBars As Microsoft.Office.Core.CommandBars = applicationObject.CommandBars
            objCustomCommandBar = objCommandBars.Item(objCustomCommandBarTag)
            objCustomCommandBar.Controls.Item(controlName).Delete()
        Catch ex As Exception
        End Try
        ' Runs even when the delete failed, so the WithEvents Word application is always assigned
        ' here.
        _oApp = applicationObject.Application
    
        If reCreateControls = True Then
            If controlName = objCommandComboBoxTag Then
                CreateCommandBarComboBox(objCustomCommandBar)
            End If
            If controlName = objCommandRefreshButtonTag Then
                CreateCommandBarRefreshButton(objCustomCommandBar)
            End If
        End If

    End Sub
    Private Sub RemoveCustomCommandBar(ByVal commandBarName As String, ByVal reCreateControls As Boolean)
        ' Only COM errors are caught, so deleting a bar that does not exist is silent.
        Try
            applicationObject.CommandBars.Item(commandBarName).Delete()

        Catch ex As COMException

        End Try

    End Sub


    ''' <summary>
    ''' Example: choosing "Custom Field1" types "##customField1". A text missing from the table
    ''' makes Item return Nothing, so ToString throws and the error is shown in a message box.
    ''' </summary>
    Private Sub objCommandComboBox_Change(ByVal Ctrl As Microsoft.Office.Core.CommandBarComboBox) Handles objCommandComboBox.Change
        Dim str As String = ""
        Try
            str = optionHashTable.Item(Ctrl.Text.Trim).ToString
            _oApp.Selection.TypeText(str)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MsgBoxTitle)
        End Try
    End Sub


    ''' <summary>
    ''' Pumps messages so the progress form paints before the blocking refresh; Finally always
    ''' closes it, reports by tagListUpdated and clears that flag for the next click.
    ''' </summary>
    Private Sub CommandBarRefreshButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles objCommandRefreshButton.Click
        Try
            If ofrmProgress Is Nothing Then
                ofrmProgress = New frmProgress
                ofrmProgress.Show()
            End If
            Windows.Forms.Application.DoEvents()

            PopulateDataInComboBox()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, MsgBoxTitle)
        Finally
            If ofrmProgress IsNot Nothing Then
                ofrmProgress.Close()
            End If
            ofrmProgress = Nothing

            If tagListUpdated = True Then
                MsgBox("Data updated successfully.", MsgBoxStyle.OkOnly, MsgBoxTitle)
            Else
                MsgBox("No update from server available.", MsgBoxStyle.OkOnly, MsgBoxTitle)
            End If

            tagListUpdated = False
        End Try


    End Sub
    Private Sub RunProgressWindow()
    End Sub
    Private Sub PopulateDataInComboBox()
        UpdateTagList()

        ' Refills after a successful update, or after a failed download that reread the cache;
        ' otherwise the combo keeps its current items.
        If tagListUpdated = True Then
            FillCombo()
        ElseIf ErrorOnDownLoading = True Then
            FillCombo()


        End If

    End Sub
    Private Sub UpdateTagList()


        ' With a cache, the download depends on sync times; without one, tags are always fetched.
        ' The file is reread only when DownLoadXml returns True.
        If File.Exists(xmlPath) Then
            If DownLoadXml(True) Then
                If File.Exists(xmlPath) Then
                    ReadXml()
                End If
            End If
        Else
            If DownLoadXml(False) Then
                If File.Exists(xmlPath) Then
                    ReadXml()
                End If
            End If
        End If

    End Sub

    Private Function ReadXml() As Boolean

        ' Fresh collections are created first, so a failed read leaves them empty or partial
        ' rather than holding the previous tags.
        optionArrayList = New ArrayList
        optionHashTable = New Hashtable

        Dim ds As New DataSet
        Try
            Dim readerSettings As New System.Xml.XmlReaderSettings
            ' DTDs are refused and no resolver is set, so the cached file cannot pull in external
            ' entities.
            readerSettings.DtdProcessing = System.Xml.DtdProcessing.Prohibit
            readerSettings.XmlResolver = Nothing
            Using reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(xmlPath, readerSettings)
                ds.ReadXml(reader)
            End Using

            ' Only the first table is used, and each row needs text and value columns; otherwise
            ' the error is shown and False is returned.
            If ds.Tables(0) IsNot Nothing Then

                For Each dr As DataRow In ds.Tables(0).Rows
                    optionArrayList.Add(dr.Item("text").ToString.Trim)
                    optionHashTable.Add(dr.Item("text").ToString.Trim, dr.Item("value").ToString.Trim)
                Next
            End If
            Return True

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MsgBoxTitle)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' chkTime True means a cache exists and tags are fetched only when the server time is newer.
    ''' True means there is something to show: fresh data, a recent cache under auto-update, or an
    ''' empty combo.
    ''' </summary>
    Private Function DownLoadXml(ByVal chkTime As Boolean) As Boolean

        Dim objDraroLor As New DraroLorWs.Service
        Dim lettertagsDataSet As DataSet
        objDraroLor.Url = AppConfigFileSettings.ReadAppSettings(configKeys(0))
        Try

            ' Both times are read before any decision, since IsSyncDateTimeChanged compares them.
            SetLocalSyncDateTime()

            SetServerSyncDateTime()

            If chkTime Then

                If tagAutoUpdate = True Then
                    ' DateDiff by Day counts date boundaries: a sync on day 1 at 23:00 with now on
                    ' day 10 at 01:00 gives 9, under the limit.
                    If DateDiff(Microsoft.VisualBasic.DateInterval.Day, localSyncDateTime, Date.Now) < 10 Then
                        tagListUpdated = True
                        Return True
                    End If

                End If


                If IsSyncDateTimeChanged() Then
                    lettertagsDataSet = objDraroLor.GetLetterTags
                Else
                    lettertagsDataSet = Nothing
                End If
            Else
                lettertagsDataSet = objDraroLor.GetLetterTags
            End If
          


            ' The local sync time is updated only after WriteXml succeeds, so a failed write keeps
            ' the old time and retries next refresh.
            If lettertagsDataSet IsNot Nothing Then
                AddCustomFields(lettertagsDataSet)
                lettertagsDataSet.WriteXml(xmlPath)
                ChangeLocalSyncDateTime()
                tagListUpdated = True
                Return True
            ElseIf objCommandComboBox.ListCount = 0 Then
                tagListUpdated = True
                Return True
            Else
                tagListUpdated = False
                Return False
            End If

        Catch ex As Exception
            ' ErrorOnDownLoading lets PopulateDataInComboBox refill the combo from this reread
            ' cache.
            If File.Exists(xmlPath) Then
                ErrorOnDownLoading = True
                ReadXml()

            End If
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MsgBoxTitle)
            tagListUpdated = False
            Return False
        End Try

    End Function
    ''Check LastSyncDateTime for xml tags################START
    Private Function IsSyncDateTimeChanged() As Boolean
        Try
            ' Example: local 10:00:00 and server 10:00:05 give 5 > 0, a change; equal times give
            ' 0, so no download.
            If localSyncDateTime <> DateTime.MinValue And serverSyncDateTime <> DateTime.MinValue Then
                If DateDiff(Microsoft.VisualBasic.DateInterval.Second, localSyncDateTime, serverSyncDateTime) > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return True
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MsgBoxTitle)
            Return False
        End Try
    End Function
    Private Sub SetServerSyncDateTime()
        Try
            Dim value As Object
            Dim objDraroLor As New DraroLorWs.Service
            objDraroLor.Url = AppConfigFileSettings.ReadAppSettings(configKeys(0))
            value = objDraroLor.GetLastSyncDateTime
            ' An empty reply, or any call or conversion error, leaves MinValue, which
            ' IsSyncDateTimeChanged treats as a change.
            If Not (value Is Nothing) AndAlso Not (value.ToString = "") Then
                serverSyncDateTime = Convert.ToDateTime(value)
            Else
                serverSyncDateTime = New Date
            End If
        Catch ex As Exception
            serverSyncDateTime = New Date
        End Try
    End Sub
    Private Sub SetLocalSyncDateTime()
        Dim value As String = ""
        value = AppConfigFileSettings.ReadAppSettings(configKeys(1))
        ' A stored value that is not a valid date throws here; inside DownLoadXml that lands in
        ' its Catch.
        If value <> "" Then
            localSyncDateTime = Convert.ToDateTime(value)
        Else
            localSyncDateTime = New Date
        End If
    End Sub
    Private Function ChangeLocalSyncDateTime() As Boolean
        Try
            ' Written in the current culture's default format, which SetLocalSyncDateTime parses
            ' back with Convert.ToDateTime.
            AppConfigFileSettings.UpdateAppSettings(configKeys(1), serverSyncDateTime.ToString)
            Return True

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MsgBoxTitle)
            Return False
        End Try
    End Function
    ''Check LastSyncDateTime for xml tags###############-END-

    Private Sub FillCombo()
        Dim str As String
        ' Cleared first, so an empty list leaves the combo empty.
        objCommandComboBox.Clear()
        If optionArrayList.Count = 0 Then Exit Sub
        For i As Integer = 0 To optionArrayList.Count - 1
            str = ""
            Try
                str = optionArrayList.Item(i).ToString.Trim
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MsgBoxTitle)
                Exit Sub
            End Try
            ' Index i + 1 appends in list order.
            objCommandComboBox.AddItem(str, i + 1)
        Next
    End Sub

    ''' <summary>
    ''' A count of 2 appends rows "Custom Field1"/"##customField1" and "Custom
    ''' Field2"/"##customField2" to the first table. Any error, such as a non-numeric count, is
    ''' ignored, so the download proceeds without them.
    ''' </summary>
    Private Sub AddCustomFields(ByVal dsLettertags As DataSet)
        Try


            Dim objDraroLor As New DraroLorWs.Service
            objDraroLor.Url = AppConfigFileSettings.ReadAppSettings(configKeys(0))
            Dim value As Object = objDraroLor.GetLetterTagsCustomFieldCounts
            Dim customFieldCounts As Integer = 0
            Dim i As Integer

            If Not (value Is Nothing) AndAlso Not (value.ToString = "") Then
                customFieldCounts = Convert.ToInt32(value)
            Else
                customFieldCounts = 0
            End If

            If customFieldCounts > 0 Then
                For i = 1 To customFieldCounts
                    Dim dr As DataRow
                    dr = dsLettertags.Tables(0).NewRow
                    dr("text") = "Custom Field" & i
                    dr("value") = "##customField" & i
                    ' Inserting at Rows.Count places each row after the server rows.
                    dsLettertags.Tables(0).Rows.InsertAt(dr, dsLettertags.Tables(0).Rows.Count)
                Next i
            End If

        Catch ex As Exception

        End Try
    End Sub

End Class
