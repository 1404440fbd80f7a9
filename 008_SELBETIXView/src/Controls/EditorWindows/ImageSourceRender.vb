' Loads a packaged application resource, named by a relative URI string, into a WPF BitmapImage.
' The path is held in one field, set by the constructor or the ImageSoure property, and each read
' of LoadedImage opens and decodes the resource again.
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports System.Windows.Resources
Imports System.IO

Namespace Controls.EditorWindows
Public Class ImageSourceRender

    Private f_ImageSoure As String

    Public Sub New(ImageSoureValue As String)

        Me.f_ImageSoure = ImageSoureValue
    End Sub 'New

    Public Sub New()

    End Sub

    ReadOnly Property LoadedImage As System.Windows.Media.ImageSource
        Get
            Dim myImageUri As New Uri(f_ImageSoure, UriKind.Relative)
            Dim myImageResource As StreamResourceInfo = Application.GetResourceStream(myImageUri)
            Dim myImage As New BitmapImage
            myImage.BeginInit()
            ' OnLoad decodes the whole stream during EndInit, so the stream can be closed right
            ' after without losing the image.
            myImage.CacheOption = BitmapCacheOption.OnLoad
            myImage.StreamSource = myImageResource.Stream
            myImage.EndInit()
            myImageResource.Stream.Close()
            myImageResource.Stream.Dispose()
            Return myImage
        End Get
    End Property

    Public Property ImageSoure() As String
        Get
            Return Me.f_ImageSoure
        End Get
        Set(value As String)
            Me.f_ImageSoure = value
        End Set
    End Property


End Class
End Namespace
