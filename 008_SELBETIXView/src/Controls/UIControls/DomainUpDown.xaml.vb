' Implements a numeric up/down box whose Double Value is changed by two buttons in steps of Pitch
' or by typing into tbValue. Every write to Value passes through CoerceTextValue, which clamps it
' into MinValue..MaxValue. An actual change then raises the bubbling ValueChanged routed event
' from OnValueChanged. After a button click or a text edit, the box is rewritten from the clamped
' Value, so the shown text matches it.
Imports System.Windows
Imports System.Windows.Controls

Namespace Controls.UIControls
''' <summary>
''' Interaction logic for DomainUpDown.xaml
''' </summary>
Partial Public Class DomainUpDown

    #Region "Constructor"

    Public Sub New()
        ' InitializeComponent() aufrufen. It is required for designer support.
        Me.InitializeComponent()

        ' Hinzufügen von Erstellungscode und Verwenden von Initialisierungen ist.

    End Sub
    #End Region

    #Region "Public Properties"

    Public Shared ReadOnly MinValueProperty As DependencyProperty = DependencyProperty.Register("MinValue", GetType(Double), GetType(DomainUpDown), New PropertyMetadata(0.0))

    ''' <summary>
    ''' Neither MinValue nor MaxValue registers a callback, so changing a bound later does not
    ''' re-clamp a Value that is already set.
    ''' </summary>
    Public Shared ReadOnly MaxValueProperty As DependencyProperty = DependencyProperty.Register("MaxValue", GetType(Double), GetType(DomainUpDown), New PropertyMetadata(1.0))

    Public Shared ReadOnly PitchProperty As DependencyProperty = DependencyProperty.Register("Pitch", GetType(Double), GetType(DomainUpDown), New PropertyMetadata(1.0))

    ''' <summary>
    ''' Coercion runs before the change callback, and WPF calls OnValueChanged only when the coerced
    ''' result differs from the old value. Example with Max 1: Value is at 1, setting 5 coerces to
    ''' 1, nothing changes and no event is raised.
    ''' </summary>
    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(Double), GetType(DomainUpDown), New PropertyMetadata(0.0, _
                              New PropertyChangedCallback(AddressOf OnValueChanged), _
                              New CoerceValueCallback(AddressOf CoerceTextValue)))

    Public Shared ReadOnly WidthTextProperty As DependencyProperty = DependencyProperty.Register("WidthText", GetType(Integer), GetType(DomainUpDown), New PropertyMetadata(40))

    Public Property MinValue() As Double
        Get
            Return CDbl(GetValue(MinValueProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(MinValueProperty, value)
        End Set
    End Property

    Public Property MaxValue() As Double
        Get
            Return CDbl(GetValue(MaxValueProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(MaxValueProperty, value)
        End Set
    End Property

    Public Property Pitch() As Double
        Get
            Return CDbl(GetValue(PitchProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(PitchProperty, value)
        End Set
    End Property

    Public Property Value() As Double
        Get
            Return CDbl(GetValue(ValueProperty))
        End Get
        Set(ByVal Value As Double)
            SetValue(ValueProperty, Value)
        End Set
    End Property

    Public Property WidthText As Integer
        Get
            Return CInt(GetValue(WidthTextProperty))
        End Get
        Set(ByVal Value As Integer)
            SetValue(WidthTextProperty, Value)
            ' The width reaches the text box only through this CLR setter; a direct SetValue on
            ' WidthTextProperty, as bindings use, skips this line.
            tbValue.Width = Value
        End Set
    End Property

#End Region

    #Region "Private Methods"

    ''' <summary>
    ''' The lower bound is checked first, so if MinValue is above MaxValue any value below MinValue
    ''' becomes MinValue. Example with range 0..1: 2 becomes 1, -3 becomes 0, and 0.5 stays.
    ''' </summary>
    Private Shared Function CoerceTextValue(ByVal element As DependencyObject, ByVal Value As Object) As Object

        Dim tmpDouble = CType(Value, Double)
        Dim udControl As DomainUpDown = CType(element, DomainUpDown)

        If CType(Value, Double) < udControl.MinValue Then
            Return udControl.MinValue
        ElseIf CType(Value, Double) > udControl.MaxValue Then
            Return udControl.MaxValue
        Else
            Return tmpDouble
        End If

    End Function

    Private Shared Sub OnValueChanged(ByVal obj As DependencyObject, ByVal args As DependencyPropertyChangedEventArgs)

        Dim udControl As DomainUpDown = DirectCast(obj, DomainUpDown)

        ' Packs the old and new values into arguments tagged with ValueChangedEvent, so the event
        ' bubbles from this control to its ancestors.
        Dim udValueChangedArgs As New RoutedPropertyChangedEventArgs(Of Double)(CType(args.OldValue, Double), CType(args.NewValue, Double), ValueChangedEvent)

        udControl.RaiseEvent(udValueChangedArgs)

    End Sub

    Private Sub btnIncrement_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        ' The sum is clamped on assignment. With Max 1 and Pitch 1, a second click from 0 leaves
        ' Value at 1, and the text is then set from that clamped value.
        Me.Value = Me.Value + Me.Pitch
        tbValue.Text = CType(Me.Value, String)

    End Sub

    Private Sub btnDecrement_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Me.Value = Me.Value - Me.Pitch
        tbValue.Text = CType(Me.Value, String)

    End Sub

    Private Sub tbValue_DataContextChanged(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs)

        Me.Value = tbValue.Text

    End Sub

#End Region

#Region "Events"

    Public Shared ValueChangedEvent As RoutedEvent = EventManager.RegisterRoutedEvent("ValueChanged", RoutingStrategy.Bubble, GetType(RoutedPropertyChangedEventHandler(Of Double)), GetType(DomainUpDown))

    ''' <summary>
    ''' Maps ValueChaned onto the shared routed event, so handlers attached here are stored by the
    ''' routed-event system on this element.
    ''' </summary>
    Public Custom Event ValueChaned As RoutedPropertyChangedEventHandler(Of Double)

        AddHandler(ByVal value As RoutedPropertyChangedEventHandler(Of Double))
            Me.AddHandler(ValueChangedEvent, value)
        End AddHandler

        RemoveHandler(ByVal value As RoutedPropertyChangedEventHandler(Of Double))
            Me.RemoveHandler(ValueChangedEvent, value)
        End RemoveHandler

        RaiseEvent(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double))
            Me.RaiseEvent(e)
        End RaiseEvent

    End Event

    Private Sub tbValue_PreviewTextInput(sender As System.Object, e As System.Windows.Input.TextCompositionEventArgs)

        ' Marks the input handled, which keeps it out of the box, when any character fails
        ' Char.IsNumber. A decimal point or a minus sign is therefore rejected, so only
        ' non-negative whole numbers can be typed.
        e.Handled = Not AreAllValidNumericChars(e.Text)

        Me.OnPreviewTextInput(e)

    End Sub

    ''' <summary>
    ''' Returns True for an empty string, since the loop never runs.
    ''' </summary>
    Private Function AreAllValidNumericChars(ByVal Str As String) As Boolean

        For Each c As Char In Str

            If Not Char.IsNumber(c) Then

                Return False

            End If

        Next

        Return True

    End Function

    Private Sub tbValue_TextChanged(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs)

        ' Non-empty text is converted into Value. Text that cannot convert raises
        ' InvalidCastException, which is swallowed and leaves Value as it was. Either way the box
        ' is then rewritten from Value, so typing 5 into a 0..1 control shows 1.
        If Not tbValue.Text.Length = 0 Then

            Try
                Me.Value = tbValue.Text
            Catch ex As InvalidCastException
            End Try

            tbValue.Text = CType(Me.Value, String)

        Else

            ' Empty text resets the value to the lower bound; for example, clearing a 0..1 control
            ' shows 0.
            Me.Value = Me.MinValue

            tbValue.Text = CType(Me.Value, String)

        End If

    End Sub

#End Region

End Class
End Namespace
