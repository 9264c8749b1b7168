' Stand-in for Microsoft Word: the add-in interface (Extensibility), Office's command bars
' (Microsoft.Office.Core) and Word's Application and Selection (Microsoft.Office.Interop.Word).
' Only the members that the add-in calls, with real state, so that it runs without Word.

Namespace Extensibility

    Public Enum ext_ConnectMode
        ext_cm_AfterStartup = 0
        ext_cm_Startup = 1
    End Enum

    Public Enum ext_DisconnectMode
        ext_dm_HostShutdown = 0
        ext_dm_UserClosed = 1
    End Enum

    Public Interface IDTExtensibility2
        Sub OnConnection(ByVal Application As Object, ByVal ConnectMode As ext_ConnectMode, ByVal AddInInst As Object, ByRef custom As System.Array)
        Sub OnDisconnection(ByVal RemoveMode As ext_DisconnectMode, ByRef custom As System.Array)
        Sub OnAddInsUpdate(ByRef custom As System.Array)
        Sub OnStartupComplete(ByRef custom As System.Array)
        Sub OnBeginShutdown(ByRef custom As System.Array)
    End Interface

End Namespace

Namespace Microsoft.Office.Core

    Public Enum MsoBarPosition
        msoBarTop = 1
    End Enum

    Public Enum MsoControlType
        msoControlButton = 1
        msoControlComboBox = 4
    End Enum

    Public Enum MsoButtonStyle
        msoButtonCaption = 2
    End Enum

    Public Class CommandBars
        Private ReadOnly bars As New List(Of CommandBar)

        ''' <summary>
        ''' Position, MenuBar and Temporary are ignored here, unlike Office, where they place the
        ''' bar and decide whether it outlasts the session.
        ''' </summary>
        Public Function Add(Optional ByVal Name As Object = Nothing, Optional ByVal Position As Object = Nothing, Optional ByVal MenuBar As Object = Nothing, Optional ByVal Temporary As Object = Nothing) As CommandBar
            Dim bar As New CommandBar(CStr(Name))
            bars.Add(bar)
            Return bar
        End Function

        ' Like Word, an unknown name throws.
        Public Function Item(ByVal Index As Object) As CommandBar
            Return bars.First(Function(b) b.Name = CStr(Index))
        End Function
    End Class

    Public Class CommandBar
        Public ReadOnly Name As String
        Public Property Visible As Boolean
        Public ReadOnly Property Controls As New CommandBarControls

        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class CommandBarControls
        Friend ReadOnly List As New List(Of CommandBarControl)

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>
        ''' Id, Parameter, Before and Temporary are ignored, so a control always goes last and every
        ''' type except a combo box becomes a button, unlike Office.
        ''' </summary>
        Public Function Add(Optional ByVal Type As Object = Nothing, Optional ByVal Id As Object = Nothing, Optional ByVal Parameter As Object = Nothing, Optional ByVal Before As Object = Nothing, Optional ByVal Temporary As Object = Nothing) As CommandBarControl
            Dim control As CommandBarControl
            If Type IsNot Nothing AndAlso CType(Type, MsoControlType) = MsoControlType.msoControlComboBox Then
                control = New CommandBarComboBox
            Else
                control = New CommandBarButton
            End If
            control.Parent = Me
            List.Add(control)
            Return control
        End Function

        ' A number is a 1-based position; anything else is a caption. Like Word, no match throws.
        Public Function Item(ByVal Index As Object) As CommandBarControl
            If TypeOf Index Is Integer Then Return List(CInt(Index) - 1)
            Return List.First(Function(c) c.Caption = CStr(Index))
        End Function
    End Class

    Public Class CommandBarControl
        Friend Parent As CommandBarControls
        Public Property Caption As String = ""
        Public Property Tag As String = ""

        Public Sub Delete()
            Parent.List.Remove(Me)
        End Sub

        ' What a click or a pick in Word does.
        Public Overridable Sub Execute()
        End Sub
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl
        Public Property Style As MsoButtonStyle
        Public Event Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        Public Overrides Sub Execute()
            RaiseEvent Click(Me, False)
        End Sub
    End Class

    Public Class CommandBarComboBox
        Inherits CommandBarControl
        Private ReadOnly items As New List(Of String)
        Public Property Text As String = ""
        Public Event Change(ByVal Ctrl As CommandBarComboBox)

        ' Index is 1-based; without it the item goes last.
        Public Sub AddItem(ByVal Text As String, Optional ByVal Index As Object = Nothing)
            items.Insert(If(Index Is Nothing, items.Count, CInt(Index) - 1), Text)
        End Sub

        Public Sub Clear()
            items.Clear()
        End Sub

        Public ReadOnly Property ListCount As Integer
            Get
                Return items.Count
            End Get
        End Property

        Public ReadOnly Property List(ByVal Index As Integer) As String
            Get
                Return items(Index - 1)
            End Get
        End Property

        Public Overrides Sub Execute()
            RaiseEvent Change(Me)
        End Sub
    End Class

End Namespace

Namespace Microsoft.Office.Interop.Word

    ' Word with one open document, whose Standard bar is there from the start.
    Public Class Application
        Public ReadOnly Property CommandBars As New Microsoft.Office.Core.CommandBars
        Public ReadOnly Property Selection As New Selection

        Public Sub New()
            CommandBars.Add("Standard")
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return Me
            End Get
        End Property
    End Class

    ' The cursor at the end of the document.
    Public Class Selection
        ''' <summary>
        ''' Word's Selection has no DocumentText. Here it holds all the text typed so far, so tests
        ''' can read what the add-in typed.
        ''' </summary>
        Public Property DocumentText As String = ""

        Public Sub TypeText(ByVal Text As String)
            DocumentText &= Text
        End Sub
    End Class

End Namespace
