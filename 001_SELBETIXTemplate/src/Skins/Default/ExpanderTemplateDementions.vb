' Holds the dimensions of the default expander template. The three settable values are stored as
' given, and ExpanderWidth is computed from them on each read. No change notification is raised,
' so a binding to ExpanderWidth does not refresh when one of its parts changes.
Imports System, System.ComponentModel, System.Collections.Generic
Imports System.Linq, Microsoft.VisualBasic
Imports System.Windows, System.Windows.Controls
Imports System.Windows.Media, System.Windows.Media.Animation
Imports System.Windows.Data, System.Windows.Markup, System.Globalization

Namespace Skins.Default
    Public Class ExpanderTemplateDementions
        Private f_ActionButtonWidth As Double
        Public Property ActionButtonWidth() As Double
            Get
                Return Me.f_ActionButtonWidth
            End Get
            Set(ByVal value As Double)
                Me.f_ActionButtonWidth = value
            End Set
        End Property

        Private f_TemplateWidth As Double
        Public Property TemplateWidth() As Double
            Get
                Return Me.f_TemplateWidth
            End Get
            Set(ByVal value As Double)
                Me.f_TemplateWidth = value
            End Set
        End Property

        Public ReadOnly Property ExpanderWidth() As Double
            Get
                ' Template 200, action button 24 and margins of 5 left and 5 right give 234. Top
                ' and bottom margins are not counted.
                Return Me.f_TemplateWidth + Me.f_ActionButtonWidth + Me.f_ContentMargin.Left + Me.f_ContentMargin.Right
            End Get
        End Property

        Private f_ContentMargin As Thickness
        Public Property ContentMargin() As Thickness
            Get
                Return Me.f_ContentMargin
            End Get
            Set(ByVal value As Thickness)
                Me.f_ContentMargin = value
            End Set
        End Property

    End Class
End Namespace
