' Places an editable text box on the drawing canvas at the start point and freezes it once it
' loses focus. One TextBox is created with the action object and reused. Each execution clears its
' text, makes it wrap with a transparent background, publishes it through GlobalDrawingState.Text,
' positions it with Canvas.Left and Canvas.Top, and adds it to the canvas.
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace Actions.EditorFieldActions
Public Class InsertTextIntoEditorWindowAction
    Inherits NonStackCommandAction(Of ActionStates.TextState)

    Sub New(ByVal actionStateValue As ActionState(Of ActionStates.TextState))
        MyBase.New(actionStateValue)

        ' The handler is subscribed once, in the constructor, so it runs on every focus loss of
        ' this text box.
        textbox.AddHandler(System.Windows.Controls.TextBox.LostFocusEvent, New System.Windows.RoutedEventHandler(AddressOf LostFocusFromTextBox))
    End Sub


    ''' <summary>
    ''' Textbox object
    ''' </summary>
    Private textbox As New System.Windows.Controls.TextBox

    'ejecutar
    Private canExecuteValue As Boolean = True
    Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of ActionStates.TextState)) As ActionGenerals.ExecuteStatus
        GlobalDrawingState.Text = textbox
        textbox.Text = ""
        textbox.TextWrapping = System.Windows.TextWrapping.WrapWithOverflow
        textbox.Background = System.Windows.Media.Brushes.Transparent
        With p_actionState.State
            textbox.SetValue(Canvas.LeftProperty, .StartPoint.X)
            textbox.SetValue(Canvas.TopProperty, .StartPoint.Y)
           .CanvasField.Children.Add(textbox)
        End With
    End Function

    Public Overrides ReadOnly Property IsCanExecuteAction() As Boolean
        Get
            Return canExecuteValue
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return ActionName
        End Get
    End Property

    Public Shared ReadOnly Property ActionName() As String
        Get
            Return "SetTextIntoEditorWindowActionName"
        End Get
    End Property

    'el textbox pierde el control
    Private Sub LostFocusFromTextBox(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' After focus leaves, the text can no longer be edited and the border disappears, so only
        ' the text shows.
        textbox.IsReadOnly = True
        textbox.BorderBrush = Brushes.Transparent
    End Sub
End Class
End Namespace
