''' <summary>
''' Looks up an IAction by name; GetAction returns Nothing for every name.
''' </summary>
Public Class ActionsFactory

    Public Function GetAction(actionName As String) As IAction


        Select Case actionName

            Case "CopyAction"

        End Select

        Return Nothing
    End Function

End Class
