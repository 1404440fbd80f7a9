' Captures an editor window, its drawing panel and the panel's background brush as an action
' state. Copy fills a new or a given target and is the base step that CurrentShapeState's Copy
' runs before it adds its own fields.
Imports SELBETIX.Core.Windows

Namespace Actions.ActionStates
Public Class EditorWindowState

    Implements IActionState

#Region " Fields "

    Private f_EditorWindowControl As IEditorWindow

    Private f_DrawingPanel As Windows.DrawingFieldControl

    Private f_DrawingFieldBackGround As System.Windows.Media.Brush

#End Region

#Region " Constructors "

    Public Sub New()

    End Sub
#End Region

#Region " Properties "

    Public Property EditorWindowControl As IEditorWindow
        Get
            Return f_EditorWindowControl
        End Get
        Set(value As IEditorWindow)
            f_EditorWindowControl = value
        End Set
    End Property

    Public Property DrawingPanel As Windows.DrawingFieldControl
        Get
            Return f_DrawingPanel
        End Get
        Set(value As Windows.DrawingFieldControl)
            f_DrawingPanel = value
        End Set
    End Property

    Public Property DrawingFieldBackGround As System.Windows.Media.Brush
        Get
            Return f_DrawingFieldBackGround
        End Get
        Set(value As System.Windows.Media.Brush)
            f_DrawingFieldBackGround = value
        End Set
    End Property

#End Region

#Region " Methods "

    Public Overridable Function Copy() As IActionState Implements IActionState.Copy
        Return Copy(Nothing)
    End Function

    Public Overridable Function Copy(stateObj As IActionState) As IActionState

        If stateObj Is Nothing Then
            stateObj = New EditorWindowState()
        End If

        'Clon drawing  panel state
        If TypeOf Me.f_EditorWindowControl Is EditorWindowUIControl Then

            ' Reached only when the window control is an EditorWindowUIControl; for Nothing or any
            ' other IEditorWindow, these three fields stay as the target had them, which on a new
            ' target means Nothing.
            DirectCast(stateObj, EditorWindowState).DrawingPanel = f_DrawingPanel.CloneElement()
            ' The background brush and the window control are assigned as references, while the
            ' drawing panel goes through CloneElement.
            DirectCast(stateObj, EditorWindowState).DrawingFieldBackGround = f_DrawingFieldBackGround

            If TypeOf Me.f_EditorWindowControl Is EditorWindowUIControl Then

                DirectCast(stateObj, EditorWindowState).EditorWindowControl = DirectCast(Me.f_EditorWindowControl, EditorWindowUIControl)

            Else
                ' maybe it is EditorChildWindowUIControl that containe in
                DirectCast(stateObj, EditorWindowState).EditorWindowControl = Me.f_EditorWindowControl

            End If


        End If

        ' Returned as IActionState without a cast, so a subclass can keep filling the same object.
        Return stateObj

    End Function

#End Region

End Class
End Namespace
