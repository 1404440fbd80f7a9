' Code-behind for a WPF control that shows a header, a preview image and a template size, all
' exposed as dependency properties so markup and bindings can set them. The shared constructor
' passes each shared property field to Helper.AddDependencyProperty along with its name and owner
' type. That call has to run before any instance reads or writes a property. The CLR properties
' only forward to GetValue and SetValue. PreviewImage returns the named image element itself
' rather than its source.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Imports SELBETIX.Core


Namespace Controls.UIControls
Partial Public Class ImageInfo

#Region "Dependency Property"
#Region "ImageHeader"
    Public Shared ReadOnly ImageHeaderProperty As DependencyProperty

    ''' <summary>
    ''' The two GridLength properties get GridLength.Auto in the argument slot after the name, and
    ''' PreviewImageSource gets Nothing there.
    ''' </summary>
    Shared Sub New()
        Call Helper.AddDependencyProperty(
            Of String, ImageInfo)(
            ImageHeaderProperty,
            "ImageHeader",
            "ImageHeader",
            Nothing)
        Call Helper.AddDependencyProperty(
            Of System.Windows.GridLength, ImageInfo)(
            TemplateWidthProperty,
            "TemplateWidth",
            System.Windows.GridLength.Auto,
            Nothing)
        Call Helper.AddDependencyProperty(
            Of System.Windows.GridLength, ImageInfo)(
            TemplateHeightProperty,
            "TemplateHeight",
            System.Windows.GridLength.Auto,
            Nothing)
        Call Helper.AddDependencyProperty(
            Of ImageSource, ImageInfo)(
            PreviewImageSourceProperty,
            "PreviewImageSource",
            Nothing,
            Nothing)
    End Sub

    Public Property ImageHeader As String
        Get
            ' GetValue returns Object, so this narrowing to String is implicit and compiles only
            ' with Option Strict off.
            Return GetValue(ImageHeaderProperty)
        End Get
        Set(ByVal value As String)
            SetValue(ImageHeaderProperty, value)
        End Set
    End Property
#End Region

#Region "TemplateWidth"
    Public Shared ReadOnly TemplateWidthProperty As DependencyProperty

    Public Property TemplateWidth As GridLength
        Get
            Return GetValue(TemplateWidthProperty)
        End Get
        Set(ByVal value As GridLength)
            SetValue(TemplateWidthProperty, value)
        End Set
    End Property
#End Region

#Region "TemplateHeight"
    Public Shared ReadOnly TemplateHeightProperty As DependencyProperty

    Public Property TemplateHeight As GridLength
        Get
            Return GetValue(TemplateHeightProperty)
        End Get
        Set(ByVal value As GridLength)
            SetValue(TemplateHeightProperty, value)
        End Set
    End Property
#End Region

#Region "PreviewImage"
    ''' <summary>
    ''' Callers get the element instance, not its source, so they can act on the image control
    ''' directly.
    ''' </summary>
    Public ReadOnly Property PreviewImage() As Image
        Get
            Return iPreviewImage
        End Get
    End Property
#End Region

#Region "PreviewImageSource"
    Public Shared ReadOnly PreviewImageSourceProperty As DependencyProperty

    Public Property PreviewImageSource() As ImageSource
        Get
            Return GetValue(PreviewImageSourceProperty)
        End Get
        Set(ByVal value As ImageSource)
            SetValue(PreviewImageSourceProperty, value)
        End Set
    End Property
#End Region
#End Region

End Class
End Namespace
