' Forms a tree of primitives. Each node creates its child list on demand, and that list sets
' itself as the Parent of every item it accepts. AddChild, Add and AddRange all throw
' ExistCollectionPrimitiveException for an item that already has a Parent, so these methods cannot
' add a primitive twice. By default Draw does nothing and Bounds is an empty rectangle, so
' ContainsPoint is false for every point until a subclass overrides Bounds.
Imports SELBETIX.Core.Windows

Public MustInherit Class Primitive

    Public Overridable Sub Draw(ByRef window As EditorWindowUIControl)
    End Sub

    Public Overridable Function Bounds() As System.Drawing.RectangleF
        Return New System.Drawing.Rectangle(0, 0, 0, 0)
    End Function

    Public Overridable Function ContainsPoint(ByVal point As System.Drawing.PointF) As Boolean
        Return Me.Bounds().Contains(point.X, point.Y)
    End Function

    Private f_child As PrimitivesCollection

    Public Overridable ReadOnly Property Child() As PrimitivesCollection
        Get
            ' Created on first read, so a primitive that never touches Child has no list.
            If f_child Is Nothing Then
                f_child = New PrimitivesCollection(Me)
            End If
            Return f_child
        End Get
    End Property


    Private f_Parent As Primitive

    Public Overridable Property Parent As Primitive
        Get
            Return f_Parent
        End Get


        Protected Friend Set(ByVal objectPrimitive As Primitive)
            f_Parent = objectPrimitive
        End Set
    End Property

    Public Overridable Sub AddChild(ByVal window As Primitive)
        If window.Parent Is Nothing Then
            Child.Add(window)
        Else
            Throw New ExistCollectionPrimitiveException()
        End If
    End Sub

    Class PrimitivesCollection

        Inherits List(Of Primitive)

        ReadOnly f_parentWindow As Primitive

        Public Sub New(ByVal parentWindow As Primitive)
            f_parentWindow = parentWindow
        End Sub


        Public Overloads Sub Add(ByVal item As Primitive)

            If item.Parent Is Nothing Then
                item.Parent = f_parentWindow
                 MyBase.Add(item)
            Else
                Throw New ExistCollectionPrimitiveException()
            End If
        End Sub


        Public Overloads Sub AddRange(ByVal collection As IEnumerable(Of Primitive))

            ' Items before a parented one stay added and adopted when the exception is thrown.
            For Each item As Primitive In collection
                If item.Parent Is Nothing Then
                    item.Parent = f_parentWindow
                    MyBase.Add(item)
                Else
                    Throw New ExistCollectionPrimitiveException()
                End If
            Next
        End Sub
    End Class
End Class
