' Code-behind that gives a slider panel three string dependency properties: a header, button
' content and a button tooltip, each defaulting to Nothing. Each property is registered with
' DependencyProperty.Register in its shared field initializer. That makes each one available for
' bindings and styles before any instance exists. The CLR wrappers only forward to GetValue and
' SetValue.
Imports System.Windows

Imports SELBETIX.Core

Namespace Controls.UIControls
Public Class SliderBoxManager

#Region "Header"
    ''' <summary>
    ''' The registered name must match the wrapper name. Bindings and XAML set the value through the
    ''' dependency property and skip the wrapper, so the setter must not hold logic.
    ''' </summary>
    Public Shared ReadOnly HeaderProperty As DependencyProperty =
                           DependencyProperty.Register("Header", GetType(String), GetType(SliderBoxManager), New PropertyMetadata(Nothing))

    Public Property Header As String
        Get
            Return GetValue(HeaderProperty)
        End Get
        Set(ByVal value As String)
            SetValue(HeaderProperty, value)
        End Set
    End Property
#End Region

#Region "ButtonContent"
    Public Shared ReadOnly ButtonContentProperty As DependencyProperty =
                           DependencyProperty.Register("ButtonContent", GetType(String), GetType(SliderBoxManager), New PropertyMetadata(Nothing))

    Public Property ButtonContent As String
        Get
            Return GetValue(ButtonContentProperty)
        End Get
        Set(ByVal value As String)
            SetValue(ButtonContentProperty, value)
        End Set
    End Property
#End Region

#Region "ButtonToolTip"
    Public Shared ReadOnly ButtonToolTipProperty As DependencyProperty =
                           DependencyProperty.Register("ButtonToolTip", GetType(String), GetType(SliderBoxManager), New PropertyMetadata(Nothing))

    Public Property ButtonToolTip As String
        Get
            Return GetValue(ButtonToolTipProperty)
        End Get
        Set(ByVal value As String)
            SetValue(ButtonToolTipProperty, value)
        End Set
    End Property
#End Region


End Class
End Namespace
