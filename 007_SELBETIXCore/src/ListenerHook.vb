Imports System.Windows
Imports System.Windows.Input

Namespace InputListenerHook

    ''' <summary>
    ''' The values are those of System.Windows.Forms.MouseButtons, so either enum can be compared
    ''' with a hook event's Button.
    ''' </summary>
    Public Enum ILMouseButtons
        ''' <summary>
        ''' Each button is its own bit, from &amp;H100000 up to &amp;H1000000, so values can be
        ''' combined with Or and tested with And; for example, Left Or Right gives &amp;H300000.
        ''' None is zero, with no bit set.
        ''' </summary>
        None = 0
        Left = &H100000
        Right = &H200000
        Middle = &H400000
        XButton1 = &H800000
        XButton2 = &H1000000
    End Enum

    ''' <summary>
    ''' Carries one button, fixed when the event is raised; ListenerHook fills it from the WPF
    ''' button that changed.
    ''' </summary>
    Public Class ILMouseEventArgs
        Inherits EventArgs

        Private ReadOnly f_button As ILMouseButtons

        Public Sub New(ByVal button As ILMouseButtons)
            f_button = button
        End Sub

        Public ReadOnly Property Button As ILMouseButtons
            Get
                Return f_button
            End Get
        End Property
    End Class

    ''' <summary>
    ''' KeyData is the key pressed; SysKey is the modifier key held down with it, or Key.None.
    ''' </summary>
    Public Class ILKeyEventArgs
        Inherits EventArgs

        Private ReadOnly f_keyData As Key
        Private ReadOnly f_sysKey As Key

        Public Sub New(ByVal keyData As Key, ByVal sysKey As Key)
            f_keyData = keyData
            f_sysKey = sysKey
        End Sub

        Public ReadOnly Property KeyData As Key
            Get
                Return f_keyData
            End Get
        End Property

        Public ReadOnly Property SysKey As Key
            Get
                Return f_sysKey
            End Get
        End Property
    End Class

End Namespace

''' <summary>
''' Adds nothing to ILMouseEventArgs; ListenerHook raises its mouse events with this type.
''' </summary>
Public Class RawMouseEventArgs
    Inherits InputListenerHook.ILMouseEventArgs

    Public Sub New(ByVal button As InputListenerHook.ILMouseButtons)
        MyBase.New(button)
    End Sub
End Class

''' <summary>
''' Likewise adds nothing to ILKeyEventArgs and is what KeyDown carries.
''' </summary>
Public Class RawKeyEventArgs
    Inherits InputListenerHook.ILKeyEventArgs

    Public Sub New(ByVal keyData As Key, ByVal sysKey As Key)
        MyBase.New(keyData, sysKey)
    End Sub
End Class

Namespace ListenerHookViewer

    ''' <summary>
    ''' Reports mouse presses, releases and key presses in every window of the program, handled
    ''' or not, through shared events. It listens to WPF's own input events; there is no system
    ''' hook, so input outside the program's windows is not seen.
    ''' </summary>
    Public NotInheritable Class ListenerHook

        Public Shared Event MouseDown As RawMouseEventHandler
        Public Shared Event MouseUp As RawMouseEventHandler
        Public Shared Event KeyDown As RawKeyEventHandler

        ''' <summary>
        ''' The order decides which modifier is reported when several are held: Ctrl before Shift
        ''' before Alt, and left before right, so Ctrl+Shift+S reports Ctrl only.
        ''' </summary>
        Private Shared ReadOnly ModifierKeys As Key() = {Key.LeftCtrl, Key.RightCtrl, Key.LeftShift, Key.RightShift, Key.LeftAlt, Key.RightAlt}

        ''' <summary>
        ''' Runs once, before the first use of any shared member such as attaching to an event, so
        ''' input before that point is never reported.
        ''' </summary>
        Shared Sub New()
            ' Class handlers on Window for the tunnelling preview events run before the target
            ' element's handlers. The final True makes them fire even when earlier code marked the
            ' event handled, and the sender is the window.
            EventManager.RegisterClassHandler(GetType(Window), UIElement.PreviewMouseDownEvent, New MouseButtonEventHandler(AddressOf OnMouseDown), True)
            EventManager.RegisterClassHandler(GetType(Window), UIElement.PreviewMouseUpEvent, New MouseButtonEventHandler(AddressOf OnMouseUp), True)
            EventManager.RegisterClassHandler(GetType(Window), UIElement.PreviewKeyDownEvent, New KeyEventHandler(AddressOf OnKeyDown), True)
        End Sub

        Private Shared Function ToHookButton(ByVal button As MouseButton) As InputListenerHook.ILMouseButtons
            Select Case button
                Case MouseButton.Left
                    Return InputListenerHook.ILMouseButtons.Left
                Case MouseButton.Right
                    Return InputListenerHook.ILMouseButtons.Right
                Case MouseButton.Middle
                    Return InputListenerHook.ILMouseButtons.Middle
                Case MouseButton.XButton1
                    Return InputListenerHook.ILMouseButtons.XButton1
                ' MouseButton has five members and four are matched above, so the else branch
                ' stands for XButton2.
                Case Else
                    Return InputListenerHook.ILMouseButtons.XButton2
            End Select
        End Function

        Private Shared Sub OnMouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
            RaiseEvent MouseDown(sender, New RawMouseEventArgs(ToHookButton(e.ChangedButton)))
        End Sub

        Private Shared Sub OnMouseUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
            RaiseEvent MouseUp(sender, New RawMouseEventArgs(ToHookButton(e.ChangedButton)))
        End Sub

        Private Shared Sub OnKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            ' With Alt held, WPF reports Key.System and gives the real key in SystemKey, so Alt+F
            ' arrives as Key.System and is reported as F.
            Dim key As Key = If(e.Key = Key.System, e.SystemKey, e.Key)
            Dim sysKey As Key = Key.None
            For Each modifier As Key In ModifierKeys
                ' The pressed key is skipped so a modifier is not its own modifier: pressing
                ' RightCtrl with LeftShift held reports RightCtrl with SysKey LeftShift, and
                ' pressing LeftShift alone reports None.
                If modifier <> key AndAlso e.KeyboardDevice.IsKeyDown(modifier) Then
                    sysKey = modifier
                    Exit For
                End If
            Next
            RaiseEvent KeyDown(sender, New RawKeyEventArgs(key, sysKey))
        End Sub

    End Class

End Namespace
