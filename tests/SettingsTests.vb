Imports System.IO
Imports RenleVan
Imports Xunit

Public Class SettingsTests

    Public Sub New()
        ' Deleting the file first means each test starts from a freshly created settings file.
        File.Delete(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "DrarolorAddin.Config"))
        AppConfigFileSettings.CreateAppSettingsFile()
    End Sub

    <Fact>
    Public Sub CreateNeverOverwritesAndAnUnmatchedKeyIsNeitherReadNorAdded()
        AppConfigFileSettings.UpdateAppSettings("DrarolorWsUrl", "http://localhost:1/Service.asmx")
        ' A second create leaves the updated URL in place.
        AppConfigFileSettings.CreateAppSettingsFile()
        Assert.Equal("http://localhost:1/Service.asmx", AppConfigFileSettings.ReadAppSettings("DrarolorWsUrl"))
        ' Updating a key the file lacks adds nothing, so reading that key gives "".
        AppConfigFileSettings.UpdateAppSettings("Missing", "value")
        Assert.Equal("", AppConfigFileSettings.ReadAppSettings("Missing"))
    End Sub

    <Fact>
    Public Sub AddedKeyIsReadAndUpdated()
        ' Only AddToAppSettings adds a key, which UpdateAppSettings can then change.
        AppConfigFileSettings.AddToAppSettings("Added", "first")
        Assert.Equal("first", AppConfigFileSettings.ReadAppSettings("Added"))
        AppConfigFileSettings.UpdateAppSettings("Added", "second")
        Assert.Equal("second", AppConfigFileSettings.ReadAppSettings("Added"))
    End Sub

End Class
