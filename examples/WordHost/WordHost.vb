' A host example that does Word's part: it makes the stand-in Word Application, loads the
' add-in WordAddin.Connect, starts it as Word does, and then takes commands from standard input:
' refresh, list, pick TEXT, doc, quit.
Imports System.Windows.Forms
Imports Extensibility
Imports Microsoft.Office.Core
Imports Word = Microsoft.Office.Interop.Word

Public Class WordHost
    Public ReadOnly App As New Word.Application
    Public ReadOnly AddIn As IDTExtensibility2
    ' The text of each message box, in order. No one can click OK under Xvfb, so each box is
    ' printed and answered OK as soon as it opens.
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' A Windows Forms timer ticks only while the thread pumps messages. A message box's modal loop
    ''' pumps them, so Tick runs while the box is open and can close it.
    ''' </summary>
    Private WithEvents answerer As New Timer With {.Interval = 100}
    Private custom As Array = New Object() {}

    ''' <summary>
    ''' The timer starts before the add-in connects, so boxes shown during start-up are answered
    ''' too.
    ''' </summary>
    Public Sub New()
        answerer.Start()
        AddIn = CType(CreateObject("WordAddin.Connect"), IDTExtensibility2)
        ' Word's start-up order is OnConnection, then OnStartupComplete, with the same empty
        ' custom array passed by reference to each.
        AddIn.OnConnection(App, ext_ConnectMode.ext_cm_Startup, Nothing, custom)
        AddIn.OnStartupComplete(custom)
    End Sub

    Public ReadOnly Property StandardBar As CommandBar
        Get
            Return App.CommandBars.Item("Standard")
        End Get
    End Property

    Public ReadOnly Property TagList As CommandBarComboBox
        Get
            ' Controls.Item matches by caption and throws when nothing matches, so TagList, Tags
            ' and Pick throw while the add-in's list is absent.
            Return CType(StandardBar.Controls.Item("Drarolor"), CommandBarComboBox)
        End Get
    End Property

    Public Function Tags() As List(Of String)
        Dim list As New List(Of String)
        ' The box's List is 1-based, so the loop runs from 1 to ListCount; an empty box gives an
        ' empty list.
        For i As Integer = 1 To TagList.ListCount
            list.Add(TagList.List(i))
        Next
        Return list
    End Function

    Public Sub Refresh()
        StandardBar.Controls.Item("Refresh").Execute()
    End Sub

    Public Sub Pick(ByVal text As String)
        ' Text is set before Execute raises Change, so the add-in's handler sees the picked text
        ' as if the user had chosen it.
        TagList.Text = text
        TagList.Execute()
    End Sub

    Public Sub Quit()
        ' Shutdown runs OnBeginShutdown, then OnDisconnection. The timer is disposed last so boxes
        ' shown during shutdown are still answered.
        AddIn.OnBeginShutdown(custom)
        AddIn.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, custom)
        answerer.Dispose()
    End Sub

    Private Sub PrintStandardBar()
        Dim captions As New List(Of String)
        For i As Integer = 1 To StandardBar.Controls.Count
            captions.Add(StandardBar.Controls.Item(i).Caption)
        Next
        Console.WriteLine("Standard bar: {0}", If(captions.Count = 0, "(no controls)", String.Join(", ", captions)))
    End Sub

    Private Sub answerer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles answerer.Tick
        For Each form As Form In Application.OpenForms
            ' A message box is recognised by its non-public msgbox_text field; forms without that
            ' field are skipped.
            Dim text As Reflection.FieldInfo = form.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            If text IsNot Nothing Then
                Messages.Add(CStr(text.GetValue(form)))
                Console.WriteLine("[{0}] {1}", form.Text, Messages.Last())
                ' Close takes the form out of OpenForms, so Exit For stops the loop before it goes
                ' on over the changed collection. Any other open box waits for the next tick.
                form.Close()
                Exit For
            End If
        Next
    End Sub

    Public Shared Sub Main()
        Dim host As New WordHost
        host.PrintStandardBar()
        Console.WriteLine("Commands: refresh, list, pick TEXT, doc, quit")
        Do
            ' ReadLine gives Nothing at the end of input; that counts as quit, so the add-in still
            ' shuts down.
            Dim line As String = If(Console.ReadLine(), "quit").Trim()
            Dim command As String = line.Split(" "c)(0)
            Select Case command
                Case "refresh" : host.Refresh()
                Case "list" : host.Tags().ForEach(AddressOf Console.WriteLine)
                ' "pick Claim Number" passes "Claim Number"; a bare "pick" passes "".
                Case "pick" : host.Pick(line.Substring(command.Length).Trim())
                Case "doc" : Console.WriteLine(host.App.Selection.DocumentText)
                Case "quit"
                    host.Quit()
                    ' Printing the bar after Quit shows which controls the add-in left behind.
                    host.PrintStandardBar()
                    Exit Do
                Case Else : Console.WriteLine("Commands: refresh, list, pick TEXT, doc, quit")
            End Select
        Loop
    End Sub
End Class
