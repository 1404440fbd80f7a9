' Lets the user reorder, edit and scroll the list of combine models, turning drag-and-drop
' reorders, keys, menu clicks and mouse input into numeric action codes. List reorders and menu
' items go to GlobalDrawingState.CombineModelSettings.ApplyContextMenuAction; keys go to the
' shared CombineWindow in GlobalDrawingState.cwInstance. A reorder runs a fixed sequence of these
' calls, so their order matters.
Imports System.Windows
Imports System.Windows.Controls
Imports SELBETIX.Core.ViewModels.ToolsModels
Imports SELBETIX.Core
Imports System.Windows.Input
Imports SELBETIX.View.Controls.EditorWindows
Imports SELBETIX.Core.Actions
Imports DragDropListBox

Namespace Controls.PanelUserControls
Partial Public Class CombineSettinsPanel
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
        ' Reorders come from ReorderableListBox's routed ItemsReorderedEvent, attached here in
        ' code rather than in markup.
        ModelListBox.AddHandler(ReorderableListBox.ItemsReorderedEvent, New RoutedEventHandler(AddressOf Me.OnItemsReordered))
    End Sub


    ''' <summary>
    ''' Replays a drag-and-drop move as a series of combine-settings actions. It takes the dragged
    ''' item from its original index and the drop position from SelectedIndex. Any exception is
    ''' shown to the user in a message box, not passed on.
    ''' </summary>
    Private Sub OnItemsReordered(sender As Object, e As RoutedEventArgs)

        Try
            Dim parent As ReorderableListBox = TryCast(sender, ReorderableListBox)
            Dim item As Object = parent.Items.GetItemAt(parent.OriginalItemIndex)
            Dim index As Integer = parent.SelectedIndex

            ' s is the signed distance moved. For example, a drag from 4 to 1 gives s = -3, and a
            ' drop back on the same slot gives 0, which returns without doing anything.
            Dim s = index - parent.OriginalItemIndex
            If s = 0 Then
                Return
            End If

            GlobalDrawingState.CombineModelSettings.ApplyContextMenuAction(2)


            ' Keep this order: the item is flagged as selected before the action 13 call, and
            ' PastleModel is set before the action 12 call.
            TryCast(item, CombineModelInstance).IsSelected = True


            GlobalDrawingState.CombineModelSettings.ApplyContextMenuAction(13)
            ' The target Index depends on direction and on IsTop. With IsTop, a move down keeps
            ' index, and a move up uses index - 1 unless index is 0 (from 4 to 1 gives 0). Without
            ' IsTop, a move up uses index + 1 (from 4 to 1 gives 2).
            If parent.IsTop = True Then
                If s > 0 Then
                    TryCast(item, CombineModelInstance).Index = index
                Else
                    If index = 0 Then
                        TryCast(item, CombineModelInstance).Index = index
                    Else
                        TryCast(item, CombineModelInstance).Index = index - 1
                    End If
                End If
            Else
                If s > 0 Then
                    TryCast(item, CombineModelInstance).Index = index
                Else
                    TryCast(item, CombineModelInstance).Index = index + 1
                End If
            End If
            GlobalDrawingState.CombineModelSettings.PastleModel = CType(item, CombineModelInstance)
            GlobalDrawingState.CombineModelSettings.ApplyContextMenuAction(12)

        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Maps a key to an action code and passes it to the combine window. Keys that match no case
    ''' leave index at 0, and 0 is still sent. Undo and Redo take their codes from
    ''' CombineWindow.WorkMode.
    ''' </summary>
    Private Sub ModelListBox_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        Dim index As Integer = 0
        Select Case e.Key
            Case Key.Delete
                index = 3
            Case Key.C And e.KeyboardDevice.IsKeyDown(Key.LeftCtrl)
                index = 5
            Case Key.V And e.KeyboardDevice.IsKeyDown(Key.LeftCtrl)
                index = 6
            Case Key.X And e.KeyboardDevice.IsKeyDown(Key.LeftCtrl)
                index = 7
            Case Key.Z And e.KeyboardDevice.IsKeyDown(Key.LeftCtrl)
                index = CombineWindow.WorkMode.Undo
            Case Key.Y And e.KeyboardDevice.IsKeyDown(Key.LeftCtrl)
                index = CombineWindow.WorkMode.Redo
            Case Key.Escape
                index = 2
            Case Key.A And e.KeyboardDevice.IsKeyDown(Key.LeftCtrl)
                index = 1
            Case Key.D And e.KeyboardDevice.IsKeyDown(Key.LeftCtrl)
                index = 2
        End Select
        Dim cw As CombineWindow = GlobalDrawingState.cwInstance
        cw.ApplyAction(index, EventArgs.Empty)
    End Sub
    Private Sub MenuItem_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' The menu item's Tag is converted with CInt, so it must hold a value that converts to an
        ' integer.
        GlobalDrawingState.CombineModelSettings.ApplyContextMenuAction(CInt(TryCast(sender, MenuItem).Tag))
    End Sub


    Private Sub ModelListBox_PreviewMouseRightButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Marking the tunneling right-button event handled stops the press from reaching the list
        ' box and its items.
        e.Handled = True
    End Sub

    Private Sub ModelListBox_MouseWheel(sender As Object, e As System.Windows.Input.MouseWheelEventArgs)
        ' Each wheel event scrolls one line, whatever the size of Delta. A zero Delta scrolls
        ' down.
        If e.Delta > 0 Then
            ScrollViewer1.LineUp()
        Else
            ScrollViewer1.LineDown()
        End If
    End Sub

End Class
End Namespace
