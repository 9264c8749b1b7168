Imports Microsoft.Office.Core

Partial Public Class Connect

    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
        AppConfigFileSettings.CreateAppSettingsFile()
        ' The list and the refresh button are removed by their tags before the list is filled.
        RemoveCommandBarControls(objCommandComboBoxTag, True)
        RemoveCommandBarControls(objCommandRefreshButtonTag, True)
        ' At start-up a cache synced under 10 days ago fills the list with no request.
        tagAutoUpdate = True
        PopulateDataInComboBox()
        ' The flag is cleared right after this fill, so later fills, such as one from Refresh, run
        ' with it off.
        tagAutoUpdate = False
    End Sub

    Private Sub CreateCommandBarComboBox(ByVal objCommandBar As CommandBar)
        ' With no bar given, the control goes on a new toolbar from AddToolbar.
        If objCommandBar Is Nothing Then objCommandBar = AddToolbar(_oApp, objCustomCommandBarTag)
        objCommandComboBox = CType(objCommandBar.Controls.Add(MsoControlType.msoControlComboBox, , , , True), CommandBarComboBox)
        ' Caption and Tag take the same value, so the control can be found by either. The host
        ' finds it by caption.
        objCommandComboBox.Caption = objCommandComboBoxTag
        objCommandComboBox.Tag = objCommandComboBoxTag
    End Sub

    Private Sub CreateCommandBarRefreshButton(ByVal objCommandBar As CommandBar)
        If objCommandBar Is Nothing Then objCommandBar = AddToolbar(_oApp, objCustomCommandBarTag)
        objCommandRefreshButton = CType(objCommandBar.Controls.Add(MsoControlType.msoControlButton, , , , True), CommandBarButton)
        ' msoButtonCaption shows the button as its caption text alone.
        objCommandRefreshButton.Style = MsoButtonStyle.msoButtonCaption
        objCommandRefreshButton.Caption = objCommandRefreshButtonTag
        objCommandRefreshButton.Tag = objCommandRefreshButtonTag
    End Sub

End Class
