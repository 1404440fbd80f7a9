' Thumbnail control for one side of a model. The public constructor stores the ModelSide and sizes
' the template from its Width and Height. A left click on the preview image passes the stored
' side's WindowLink to WindowActionFactoryCommand under the action name "ChangeWindowFocusAction".
' The parameterless constructor is private, so every instance goes through the ModelSide
' constructor.
Imports System.Windows
Imports System.Windows.Controls

Imports SELBETIX.Core


Namespace Controls.UIControls
Public Class TemplateSidePicker


#Region "Dependency Property"
    Public Shared ReadOnly TemplatesListProperty As DependencyProperty

    Public Property TemplateWidth() As GridLength
        Get
            Return f_TemplateWidth
        End Get
        Set(ByVal value As GridLength)
            f_TemplateWidth = Value
        End Set
    End Property
    Private f_TemplateWidth As GridLength

    Public Property TemplateHeight() As GridLength
        Get
            Return f_TemplateHeight
        End Get
        Set(ByVal value As GridLength)
            f_TemplateHeight = Value
        End Set
    End Property
    Private f_TemplateHeight As GridLength

    Private Property ModelSideInfo() As ModelSide
        Get
            Return f_SideInfo
        End Get
        Set(ByVal value As ModelSide)
            f_SideInfo = value
        End Set
    End Property
    Private f_SideInfo As ModelSide
#End Region

#Region "Constructors"
    Private Sub New()
        Call InitializeComponent()
    End Sub

    ''' <summary>
    ''' The parameter is ByRef but never reassigned, so the caller's variable is left as it was.
    ''' </summary>
    Public Sub New(ByRef sideInfo As ModelSide)
        ' Chaining to the private constructor runs InitializeComponent first, so the XAML elements
        ' exist before the fields are set.
        Call Me.New()

        f_SideInfo = sideInfo

        ' New GridLength(Double) makes a fixed pixel length. For example, a side Width of 120
        ' gives a 120-pixel template width.
        Me.TemplateWidth = New GridLength(sideInfo.Width)
        Me.TemplateHeight = New GridLength(sideInfo.Height)
    End Sub

    Shared Sub New()

    End Sub
#End Region

#Region "Control Event"

    ''' <summary>
    ''' The Image in the XAML names this handler, so the signature must stay. A click on the
    ''' thumbnail makes this side's window the active one.
    ''' </summary>
    Private Sub iPreviewImage_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim factory As New WindowActionFactoryCommand
        factory.Execute(New CommandParameterObject("ChangeWindowFocusAction", ModelSideInfo.WindowLink))
    End Sub
#End Region

End Class
End Namespace
