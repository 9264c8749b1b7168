Imports System.IO
Imports RenleVan
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The add-in as the host example joins it, with HOME at a temp folder (tests/run sets it).
Public Class AddInTests
    Implements IDisposable

    ''' <summary>
    ''' All files live in the Personal folder, which the header ties to the temp HOME that tests/run
    ''' sets.
    ''' </summary>
    Private ReadOnly home As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
    Private ReadOnly configFile As String = Path.Combine(home, "DrarolorAddin.Config")
    Private ReadOnly cacheFile As String = Path.Combine(home, "DrarolorData.xml")
    Private ReadOnly dataFile As String = Path.Combine(home, "LetterTags.xml")
    Private service As Net.HttpListener
    Private host As WordHost

    ''' <summary>
    ''' Each test starts with no settings file and no cache. The sample data is copied fresh and
    ''' stamped now, so the service's sync stamp is current.
    ''' </summary>
    Public Sub New()
        File.Delete(configFile)
        File.Delete(cacheFile)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LetterTags.xml"), dataFile, True)
        File.SetLastWriteTime(dataFile, Date.Now)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The host quits before the service closes, so the add-in shuts down while the service can
        ' still be reached.
        If host IsNot Nothing Then host.Quit()
        If service IsNot Nothing Then service.Close()
    End Sub

    ' Points the settings file at a free loopback port, where the service stand-in runs if serve.
    Private Function PointAtService(ByVal serve As Boolean, Optional ByVal customFields As Integer = 2) As String
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        If serve Then service = DraroLorWsStandIn.Start(port, dataFile, customFields)
        Dim url As String = "http://localhost:" & port & "/DraroLorWS/Service.asmx"
        ' The settings file is created first, because UpdateAppSettings adds no key that is
        ' missing.
        AppConfigFileSettings.CreateAppSettingsFile()
        AppConfigFileSettings.UpdateAppSettings("DrarolorWsUrl", url)
        Return url
    End Function

    ' A cache of the sample tags, synced the given number of days ago.
    Private Sub WriteCache(ByVal daysAgo As Integer)
        File.Copy(dataFile, cacheFile, True)
        ' The stamp is written with the default Date format and read back with Date.Parse.
        AppConfigFileSettings.UpdateAppSettings("LastSyncDateTime", Date.Now.AddDays(-daysAgo).ToString)
    End Sub

    <Fact>
    Public Sub StartUpMakesTheSettingsFileAndFillsTheListFromAFreshCache()
        host = New WordHost
        Assert.True(File.Exists(configFile))
        Assert.NotEqual("", AppConfigFileSettings.ReadAppSettings("DrarolorWsUrl"))
        ' A first start with no settings file still puts both the list and the Refresh button on
        ' the Standard bar.
        Assert.Equal(2, host.StandardBar.Controls.Count)
        Assert.Equal("Refresh", host.StandardBar.Controls.Item("Refresh").Caption)
        host.Quit()

        PointAtService(False)
        ' A 3-day-old cache fills the list, and the empty Messages shows that no box appeared.
        WriteCache(3)
        host = New WordHost
        Assert.Equal({"Client Name", "Client Address", "Claim Number", "Letter Date"}, host.Tags())
        Assert.Empty(host.Messages)
    End Sub

    <Fact>
    Public Sub AutoUpdateAtStartUpDownloadsWhenTheCacheIsTenDaysOld()
        PointAtService(True, 1)
        WriteCache(10)
        host = New WordHost
        Assert.Equal("Custom Field1", host.Tags().Last())
    End Sub

    <Fact>
    Public Sub PickingATagTypesItsValueAndAnUnknownTextTypesNothing()
        PointAtService(False)
        WriteCache(1)
        host = New WordHost
        host.Pick("Claim Number")
        Assert.Equal("##claimNumber", host.App.Selection.DocumentText)
        ' An unknown text types nothing, but it does open one message box.
        host.Pick("No Such Tag")
        Assert.Equal("##claimNumber", host.App.Selection.DocumentText)
        Assert.Single(host.Messages)
    End Sub

    <Fact>
    Public Sub ShutDownRemovesTheListAndTheButton()
        PointAtService(False)
        WriteCache(1)
        host = New WordHost
        host.Quit()
        Assert.Equal(0, host.StandardBar.Controls.Count)
    End Sub

    <Fact>
    Public Sub RefreshDownloadsTheTagsWithTheCustomFields()
        PointAtService(False)
        host = New WordHost
        ' The settings are pointed at a second port with a live service of 3 custom fields. The
        ' download lands on that service, so Refresh reads the URL when it runs.
        PointAtService(True, 3)
        host.Refresh()
        Assert.Equal("Data updated successfully.", host.Messages.Last())
        Assert.True(File.Exists(cacheFile))
        Assert.Equal(Date.Now, Date.Parse(AppConfigFileSettings.ReadAppSettings("LastSyncDateTime")), TimeSpan.FromMinutes(1))
        Assert.Equal({"Client Name", "Client Address", "Claim Number", "Letter Date", "Custom Field1", "Custom Field2", "Custom Field3"}, host.Tags())
        host.Pick("Custom Field2")
        Assert.Equal("##customField2", host.App.Selection.DocumentText)
    End Sub

    <Fact>
    Public Sub RefreshDownloadsOnlyWhenTheServerStampIsNewer()
        PointAtService(True)
        host = New WordHost
        host.Refresh()
        Assert.Equal("No update from server available.", host.Messages.Last())

        File.WriteAllText(dataFile, File.ReadAllText(dataFile).Replace("Letter Date", "Letter Day"))
        ' The stamp moves a minute ahead so the server's sync time is newer than the one stored by
        ' the earlier download.
        File.SetLastWriteTime(dataFile, Date.Now.AddMinutes(1))
        host.Refresh()
        Assert.Equal("Data updated successfully.", host.Messages.Last())
        Assert.Contains("Letter Day", host.Tags())
    End Sub

    <Fact>
    Public Sub RefreshWithTheServiceDownShowsTheErrorAndRefillsFromTheCache()
        PointAtService(False)
        WriteCache(30)
        host = New WordHost
        File.WriteAllText(cacheFile, File.ReadAllText(cacheFile).Replace("Letter Date", "Letter Day"))
        ' Messages is cleared so that indices 0 and 1 belong to this refresh alone.
        host.Messages.Clear()
        host.Refresh()
        ' With the service down, the exception is shown first, then the "no update" box. The list
        ' is then refilled from the cache edited after start-up, which "Letter Day" proves.
        Assert.Contains("WebException", host.Messages(0))
        Assert.Equal("No update from server available.", host.Messages(1))
        Assert.Contains("Letter Day", host.Tags())
    End Sub

    <Fact>
    Public Sub TheProxyRaisesGetLetterTagsCompleted()
        Dim proxy As New DraroLorWs.Service With {.Url = PointAtService(True)}
        Dim done As New Threading.ManualResetEvent(False)
        Dim result As Data.DataSet = Nothing
        AddHandler proxy.GetLetterTagsCompleted, Sub(sender, e)
                                                     result = e.Result
                                                     done.Set()
                                                 End Sub
        proxy.GetLetterTagsAsync()
        ' The 10-second bound makes a missing Completed event fail the test instead of hanging it.
        Assert.True(done.WaitOne(10000))
        ' Row 2 is the third tag, in the same order the list shows.
        Assert.Equal("Claim Number", result.Tables(0).Rows(2)("text"))
    End Sub

End Class
