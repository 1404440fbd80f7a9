' Adds a child editor window's begin delta point, index and name to the container state, and
' copies these after the base Copy has written its own fields.
Namespace Actions.ActionStates
Public Class ContentFieldState
    Inherits EditorWindowWithContainerState

#Region " Fields "

    Private f_ChildEditorWindowBeginDeltaPoint As PointRef

    Private f_ChildEditorWindowIndexID As IntegerRef

    Private f_windowName As String

#End Region

#Region " Constructors "

    Public Sub New()

    End Sub
#End Region

#Region " Properties "

    Public Property ChildEditorWindowBeginDeltaPoint As PointRef
        Get
            Return f_ChildEditorWindowBeginDeltaPoint
        End Get
        Set(value As PointRef)
            f_ChildEditorWindowBeginDeltaPoint = value
        End Set
    End Property

    Public Property ChildEditorWindowIndexID As IntegerRef
        Get
            Return f_ChildEditorWindowIndexID
        End Get
        Set(value As IntegerRef)
            f_ChildEditorWindowIndexID = value
        End Set
    End Property

    Public Property ChildEditorWindowName As String
        Get
            Return f_windowName
        End Get
        Set(value As String)
            f_windowName = value
        End Set
    End Property

#End Region

#Region " Methods "

    Public Overrides Function Copy() As IActionState
        Return Copy(Nothing)
    End Function

    Public Overrides Function Copy(stateObj As IActionState) As IActionState
        If stateObj Is Nothing Then
            ' A new target gets its own PointRef here because the copy below writes into the
            ' target's PointRef instead of replacing it; a target passed in by a caller must
            ' already have one, or a NullReferenceException follows.
            stateObj = New ContentFieldState() With {.ChildEditorWindowBeginDeltaPoint = New PointRef()}
        End If

        ' The base class fills its fields into the same target before the child-window fields are
        ' set.
        MyBase.Copy(stateObj)

        DirectCast(stateObj, ContentFieldState).ChildEditorWindowBeginDeltaPoint.point = f_ChildEditorWindowBeginDeltaPoint.point
        ' Index and name are assigned as they are, unlike the point, whose value is copied.
        DirectCast(stateObj, ContentFieldState).ChildEditorWindowIndexID = f_ChildEditorWindowIndexID
        DirectCast(stateObj, ContentFieldState).ChildEditorWindowName = f_windowName

        Return DirectCast(stateObj, ContentFieldState)
    End Function

#End Region

End Class
End Namespace
