' Helpers for WPF elements: a resource lookup that reports failure as EmptyResorceException, and
' an extension method that clones an element through GetUIElementClone.
Option Strict ON
Imports System.Windows
Imports System.Reflection
Imports SELBETIX.Core.Mathematic
Imports System.Windows.Media.Animation
Imports SELBETIX.Core.Helper

Public Module GlobExtensions

    Public Function FindResourceObject(Of T As FrameworkElement)(ByVal element As T, ByVal key As String) As Object

        Try

            Return element.FindResource(key)

        Catch ex As Exception

            ' Any lookup failure, including a missing key, becomes EmptyResorceException; the
            ' original exception is dropped rather than attached as the inner exception.
            Throw New EmptyResorceException()

        End Try

    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function CloneElement(Of T As FrameworkElement)(ByVal element As T) As T

        Return GetUIElementClone(Of T)(element)

    End Function


End Module
