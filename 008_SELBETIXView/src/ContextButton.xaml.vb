Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports SELBETIX.Core
Imports SELBETIX.Core.DrawingGenerals


<DefaultEvent("ButtonClick")>
Partial Public Class ContextButton
    Inherits UserControl
    Public Shared ReadOnly NormalViewStyleNameProperty As DependencyProperty
    Public Shared ReadOnly ActiveViewStyleNameProperty As DependencyProperty
    Public Shared ReadOnly ActiveClickedViewStyleNameProperty As DependencyProperty

    Public Shared ReadOnly ButtonViewStyleProperty As DependencyProperty
    Public Shared ReadOnly ButtonIconStyleProperty As DependencyProperty


    Public Shared ReadOnly CommandProperty As DependencyProperty
    Public Shared ReadOnly CommandParameterProperty As DependencyProperty
    Public Shared ReadOnly CommandTargetProperty As DependencyProperty

    ''' <summary>
    ''' This field is written by the hook handlers but nothing in this class reads it.
    ''' </summary>
    Private globClickState As ButtonState = ButtonState.NotPressed
    Private buttonClickState As ButtonState = ButtonState.Down

    Shared Sub New()
        Helper.AddDependencyProperty(Of String, ContextButton)(NormalViewStyleNameProperty, "NormalViewStyleName", Nothing, Nothing)
        Helper.AddDependencyProperty(Of String, ContextButton)(ActiveViewStyleNameProperty, "ActiveViewStyleName", Nothing, Nothing)
        Helper.AddDependencyProperty(Of String, ContextButton)(ActiveClickedViewStyleNameProperty, "ActiveClickedViewStyleName", Nothing, Nothing)

        Helper.AddDependencyProperty(Of Style, ContextButton)(ButtonViewStyleProperty, "ButtonViewStyle", Nothing, Nothing)
        Helper.AddDependencyProperty(Of Style, ContextButton)(ButtonIconStyleProperty, "ButtonIconStyle", Nothing, Nothing)

        ' Only Command has a change callback, because only it needs to move the
        ' CanExecuteChanged subscription between the old and new values.
        Helper.AddDependencyProperty(Of ICommand, ContextButton)(CommandProperty, "Command", Nothing, New PropertyChangedCallback(AddressOf CommandChanged))
        Helper.AddDependencyProperty(Of Object, ContextButton)(CommandParameterProperty, "CommandParameter", Nothing, Nothing)
        Helper.AddDependencyProperty(Of IInputElement, ContextButton)(CommandTargetProperty, "CommandTarget", Nothing, Nothing)
    End Sub

    Public Sub New()
        Me.InitializeComponent()
    End Sub


    Public Property NormalViewStyleName As String
        Get
            Return Me.GetValue(NormalViewStyleNameProperty)
        End Get
        Set
            Me.SetValue(NormalViewStyleNameProperty, Value)
        End Set
    End Property

    Public Property ActiveViewStyleName As String
        Get
            Return Me.GetValue(ActiveViewStyleNameProperty)
        End Get
        Set
            Me.SetValue(ActiveViewStyleNameProperty, Value)
        End Set
    End Property

    Public Property ActiveClickedViewStyleName As String
        Get
            Return Me.GetValue(ActiveClickedViewStyleNameProperty)
        End Get
        Set
            Me.SetValue(ActiveClickedViewStyleNameProperty, Value)
        End Set
    End Property


    Public Property ButtonViewStyle() As Style
        Get
            Return DirectCast(GetValue(ButtonViewStyleProperty), Style)
        End Get
        Set(value As Style)
            SetValue(ButtonViewStyleProperty, value)
        End Set
    End Property

    Public Property ButtonIconStyle() As Style
        Get
            Return DirectCast(GetValue(ButtonIconStyleProperty), Style)
        End Get
        Set(value As Style)
            SetValue(ButtonIconStyleProperty, value)
        End Set
    End Property

    ' Provides a secondary event to wire up to when Button is clicked
    Public Event ButtonClick As MouseButtonEventHandler

    ' Responds when the left mouse button has been pressed.
    Private Sub Border_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' The pressed look is applied on any left press on the border, before the state check.
        SetControlStyle(sender, ActiveClickedViewStyleName)

        ' Set clicked state so when the mouse button is released, we can 
        ' check to see this button was previously pressed so we fire the Click event.
        If e.LeftButton = MouseButtonState.Pressed Then
            buttonClickState = ButtonState.Toggled
        End If
    End Sub

    ' Responds when the left mouse button goes up.
    Private Sub Border_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' The click fires only when every flag set in buttonClickState is also set in Toggled,
        ' which the border's own left press sets. After firing, the state becomes Pressed.
        If (buttonClickState And ButtonState.Toggled) = buttonClickState Then
            ' The style goes back to the hover look before the command runs, so a command that
            ' throws still leaves the button out of its pressed look.
            SetControlStyle(sender, ActiveViewStyleName)

            ExecuteClickCommandAction(sender, e)
            buttonClickState = ButtonState.Pressed
        End If
    End Sub

    ' Responds when the mouse cursor leaves this User Control area.
    Private Sub Border_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs)
        SetControlStyle(sender, NormalViewStyleName)
    End Sub

    ' Responds when the mouse cursor enters this User Control area.
    Private Sub Border_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs)
        SetControlStyle(sender, ActiveViewStyleName)
    End Sub


    Private Sub SetControlStyle(ByRef control As Object, ByVal styleResKeyName As String)
        If control Is Nothing Then
            Return
        End If

        ' FindResource throws when the key is not found or the name is Nothing, so every view
        ' style name must name an existing Style resource before the mouse reaches the button.
        Dim resStyle As Object = FindResource(styleResKeyName)

        If resStyle IsNot Nothing Then
            ' DirectCast throws unless the sender is a Border; only btnBorder is wired to
            ' these handlers.
            DirectCast(control, Border).Style = DirectCast(resStyle, Style)
        End If
    End Sub

    ''' <summary>
    ''' Runs the bound command, if any, and then always raises ButtonClick, so listeners are
    ''' notified even when no Command is set.
    ''' </summary>
    Private Sub ExecuteClickCommandAction(sender As Object, e As MouseButtonEventArgs)
        ' Execute the commanding
        If Command IsNot Nothing Then
            Dim currentCommand As ICommand = Command

            ' If we have a RoutedCommand we pass our CommandTarget 
            If TypeOf currentCommand Is RoutedCommand Then
                ' RoutedCommand needs an explicit target to route from. When CommandTarget is
                ' Nothing, WPF routes from the element that has keyboard focus.
                DirectCast(currentCommand, RoutedCommand).Execute(CommandParameter, CommandTarget)
            Else
                ' Else just pass the CommandParameter on
                Command.Execute(CommandParameter)
            End If
        End If

        ' Raise the secondary Click event in case anyone is listing
        RaiseEvent ButtonClick(sender, e)
    End Sub

    Private Sub AddHandlers()
        AddHandler SELBETIX.Core.ListenerHookViewer.ListenerHook.MouseDown, AddressOf MouseDownEventHandler_Execute
        AddHandler SELBETIX.Core.ListenerHookViewer.ListenerHook.MouseUp, AddressOf MouseUpEventHandler_Execute
    End Sub

    ' It is important that we respond to the Command binding telling us when 
    ' the command is enabled or disabled.  If it is disabled we need to disable our button
    Public Shared Sub CommandChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim b As ContextButton = DirectCast(d, ContextButton)
        ' Swapping the command moves the CanExecuteChanged subscription and then re-evaluates
        ' IsEnabled against the new command.
        b.HookUpCommand(DirectCast(e.OldValue, ICommand), DirectCast(e.NewValue, ICommand))
        b.CanExecuteChanged(b, EventArgs.Empty)
    End Sub

    Private Sub HookUpCommand(oldCommand As ICommand, newCommand As ICommand)
        ' If oldCommand is not null, then we need to remove the handlers.
        If oldCommand IsNot Nothing Then
            RemoveCommand(oldCommand, newCommand)
        End If
        ' This runs even when oldCommand is Nothing, so the first command gets subscribed. A
        ' Nothing newCommand just leaves the button unsubscribed.
        AddCommand(oldCommand, newCommand)
    End Sub

    Private Sub RemoveCommand(oldCommand As ICommand, newCommand As ICommand)
        ' RemoveHandler with a freshly made delegate still detaches the one added earlier,
        ' because delegates are equal when their target and method match.
        Dim handler As New EventHandler(AddressOf CanExecuteChanged)
        RemoveHandler oldCommand.CanExecuteChanged, handler
    End Sub

    Private Sub AddCommand(oldCommand As ICommand, newCommand As ICommand)
        Dim handler As New EventHandler(AddressOf CanExecuteChanged)
        If newCommand IsNot Nothing Then
            AddHandler newCommand.CanExecuteChanged, handler
        End If
    End Sub

    Private Sub CanExecuteChanged(sender As Object, e As EventArgs)
        ' With no Command bound, a late CanExecuteChanged from the old command leaves
        ' IsEnabled as it is.
        If Command IsNot Nothing Then
            ' If we have a RoutedCommand we pass our CommandTarget 
            Dim rc As RoutedCommand = TryCast(Command, RoutedCommand)

            ' If it is a RoutedCommand we need to pass it the CommandTarget as a parameter
            If TypeOf rc Is RoutedCommand Then
                ' In the routed case IsEnabled follows CanExecute with the CommandTarget.
                If rc.CanExecute(CommandParameter, CommandTarget) Then
                    Me.IsEnabled = True
                Else
                    Me.IsEnabled = False
                End If
            Else
                ' If it is not a RoutedCommand we can just execute it without the CommandTarget 
                If Command.CanExecute(CommandParameter) Then
                    Me.IsEnabled = True
                Else
                    Me.IsEnabled = False
                End If
            End If
        End If
    End Sub

    Public Property Command() As ICommand
        Get
            Return DirectCast(GetValue(CommandProperty), ICommand)
        End Get
        Set(value As ICommand)
            SetValue(CommandProperty, value)
        End Set
    End Property

    Public Property CommandParameter() As Object
        Get
            Return GetValue(CommandParameterProperty)
        End Get
        Set(value As Object)
            SetValue(CommandParameterProperty, value)
        End Set
    End Property

    Public Property CommandTarget() As IInputElement
        Get
            Return DirectCast(GetValue(CommandTargetProperty), IInputElement)
        End Get
        Set(value As IInputElement)
            SetValue(CommandTargetProperty, value)
        End Set
    End Property

    Public Sub MouseDownEventHandler_Execute(sender As Object, args As SELBETIX.Core.InputListenerHook.ILMouseEventArgs)
        If args.Button = InputListenerHook.ILMouseButtons.Left Then
            globClickState = ButtonState.Toggled
            ' Any left press reported by ListenerHook puts buttonClickState back to Down. A
            ' release then fires a click only if a later border press sets Toggled again.
            buttonClickState = ButtonState.Down
            Return
        End If

        globClickState = ButtonState.NotPressed

    End Sub

    Public Sub MouseUpEventHandler_Execute(sender As Object, args As SELBETIX.Core.InputListenerHook.ILMouseEventArgs)
        If args.Button = InputListenerHook.ILMouseButtons.Left Then
            globClickState = ButtonState.Pressed
            Return
        End If

        globClickState = ButtonState.NotPressed
    End Sub

    Private Sub ContextButton_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Subscription to the shared ListenerHook waits until the control is loaded rather
        ' than happening in the constructor.
        AddHandlers()

    End Sub

    Private Sub ContextButton_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        RemoveHandler SELBETIX.Core.ListenerHookViewer.ListenerHook.MouseDown, AddressOf MouseDownEventHandler_Execute
        RemoveHandler SELBETIX.Core.ListenerHookViewer.ListenerHook.MouseUp, AddressOf MouseUpEventHandler_Execute
    End Sub
End Class
