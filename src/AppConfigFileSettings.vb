' Keeps add-in settings in an XML file in the user's Personal folder, shaped like a .NET config
' file whose appSettings element holds add elements with key and value attributes.
' CreateAppSettingsFile writes the defaults. Every other method loads the whole file, walks the
' appSettings children, and saves any change, so the file must exist before they run.
Imports System.IO
Imports System.Xml

Public Class AppConfigFileSettings
    Shared appConfigPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal) + "\DrarolorAddin.Config"
    Public Shared DrarolorAddinWsUrlKey As String = "DrarolorWsUrl"

    Public Shared Sub CreateAppSettingsFile()
        Try
            Dim mydoc As New XmlDocument
            Dim allText As String = "<?xml version=""1.0"" encoding=""utf-8""?><configuration><appSettings><add key=""" + DrarolorAddinWsUrlKey + """ value=""http://reports.example/Service.asmx""></add><add key=""LastSyncDateTime"" value=""""></add></appSettings></configuration>"
            ' An existing file is never overwritten, so repeated calls keep any values saved
            ' earlier.
            If Not File.Exists(appConfigPath) Then
                mydoc.LoadXml(allText)
                mydoc.Save(appConfigPath)
            End If

        Catch e As Exception
            MsgBox(e.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Shared Sub UpdateAppSettings(ByVal KeyName As String, ByVal KeyValue As String)
        Dim doc As New XmlDocument
        doc.Load(appConfigPath)

        For Each element As XmlElement In doc.DocumentElement
            If element.Name = "appSettings" Then
                For Each node As XmlNode In element.ChildNodes
                    ' Matches by attribute position, not name: attribute 0 is the key and
                    ' attribute 1 the value. Every matching entry changes, and if none matches the
                    ' file is saved unchanged.
                    If node.Attributes(0).Value = KeyName Then node.Attributes(1).Value = KeyValue
                Next
            End If
        Next

        doc.Save(appConfigPath)

    End Sub

    Public Shared Function ReadAppSettings(ByVal KeyName As String) As String
        Dim doc As New XmlDocument
        doc.Load(appConfigPath)

        For Each element As XmlElement In doc.DocumentElement
            If element.Name = "appSettings" Then
                For Each node As XmlNode In element.ChildNodes
                    ' The first match wins.
                    If node.Attributes(0).Value = KeyName Then Return node.Attributes(1).Value
                Next
            End If
        Next
        ' A missing key also gives an empty string, the same as the default LastSyncDateTime
        ' value.
        Return ""
    End Function

    Public Shared Sub AddToAppSettings(ByVal KeyName As String, ByVal KeyValue As String)
        Dim doc As New XmlDocument
        doc.Load(appConfigPath)

        For Each element As XmlElement In doc.DocumentElement
            If element.Name = "appSettings" Then
                ' Key first and value second, as ReadAppSettings and UpdateAppSettings read them.
                Dim node As XmlElement = doc.CreateElement("add")
                node.SetAttribute("key", KeyName)
                node.SetAttribute("value", KeyValue)
                ' Appends without checking for an existing key, so a duplicate is possible, and
                ' ReadAppSettings then returns the earlier entry.
                element.AppendChild(node)
            End If
        Next

        doc.Save(appConfigPath)

    End Sub

End Class
