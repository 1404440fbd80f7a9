''' <summary>
''' Mutable Integer box: + adds to value in place and returns that same object; Nill is one shared
''' instance that starts at 0.
''' </summary>
Public Class IntegerRef
    Public value As Integer
    Public Sub New(ByVal val As Integer)
        value = val
    End Sub
    Public Shared Operator +(ByVal intRef As IntegerRef, ByVal intVal As Integer) As IntegerRef

        intRef.value += intVal
        Return intRef
    End Operator
    Public Shared ReadOnly Nill As IntegerRef = New IntegerRef(0)
End Class
