' Holds a template's width, height and side name. Anyone can read them, but only this class or a
' subclass can set them, through protected setters.
Imports System.Windows

Namespace Controls.UIControls
Public Class TemplateModelInfo

    Public Property Width() As GridLength
        Get
            Return f_Width
        End Get
        Protected Set(ByVal value As GridLength)
            f_Width = value
        End Set
    End Property
    Private f_Width As GridLength

    Public Property Height() As GridLength
        Get
            Return f_Height
        End Get
        Protected Set(ByVal value As GridLength)
            f_Height = value
        End Set
    End Property
    Private f_Height As GridLength


    ''' <summary>
    ''' No code here assigns a side name, so it stays Nothing until a derived class sets it.
    ''' </summary>
    Public Property SideName() As String
        Get
            Return f_SideName
        End Get
        Protected Set(ByVal value As String)
            f_SideName = value
        End Set
    End Property
    Private f_SideName As String


End Class
End Namespace
