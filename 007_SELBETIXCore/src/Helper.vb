Imports System.IO
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

''' <summary>
''' Shared helpers of Core and the View: object and element copies, PNG snapshots of elements and
''' dependency property registration.
''' </summary>
Public NotInheritable Class Helper

    Private Shared ReadOnly MemberwiseCloneMethod As MethodInfo = GetType(Object).GetMethod("MemberwiseClone", BindingFlags.NonPublic Or BindingFlags.Instance)

    ''' <summary>
    ''' Value types and Nothing come back as they are, freezables as their deep Clone and any
    ''' other object as a shallow copy of its fields.
    ''' </summary>
    Public Shared Function CloneObject(Of T)(ByVal value As T) As T
        Dim obj As Object = value
        If obj Is Nothing OrElse obj.GetType().IsValueType Then
            Return value
        End If
        If TypeOf obj Is Freezable Then
            Return CType(CObj(DirectCast(obj, Freezable).Clone()), T)
        End If
        Return CType(MemberwiseCloneMethod.Invoke(obj, Nothing), T)
    End Function

    ''' <summary>
    ''' Copies an element through XAML, so the copy has the element's serializable properties and
    ''' children but no event handlers and no parent.
    ''' </summary>
    Public Shared Function GetUIElementClone(Of T As FrameworkElement)(ByVal element As T) As T
        If element Is Nothing Then
            Return Nothing
        End If
        Return CType(XamlReader.Parse(XamlWriter.Save(element)), T)
    End Function

    ''' <summary>
    ''' Renders the element at its laid-out size and 96 DPI, encodes it as PNG and returns the
    ''' decoded image.
    ''' </summary>
    Public Shared Function ToPngImageSource(ByVal element As FrameworkElement) As BitmapImage
        Dim bitmap As New RenderTargetBitmap(CInt(Math.Ceiling(element.ActualWidth)), CInt(Math.Ceiling(element.ActualHeight)), 96, 96, PixelFormats.Pbgra32)
        bitmap.Render(element)
        Dim encoder As New PngBitmapEncoder()
        encoder.Frames.Add(BitmapFrame.Create(bitmap))
        Dim stream As New MemoryStream()
        encoder.Save(stream)
        stream.Position = 0
        Dim image As New BitmapImage()
        image.BeginInit()
        image.CacheOption = BitmapCacheOption.OnLoad
        image.StreamSource = stream
        image.EndInit()
        Return image
    End Function

    ''' <summary>
    ''' Registers a dependency property of type TProp owned by TOwner.
    ''' </summary>
    Public Shared Sub AddDependencyProperty(Of TProp, TOwner)(ByRef dependencyProperty As DependencyProperty, ByVal propertyName As String, ByVal defaultValue As Object, ByVal callback As PropertyChangedCallback)
        dependencyProperty = System.Windows.DependencyProperty.Register(propertyName, GetType(TProp), GetType(TOwner), New PropertyMetadata(defaultValue, callback))
    End Sub

End Class
