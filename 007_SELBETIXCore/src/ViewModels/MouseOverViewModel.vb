' Holds a single string, MouseOverModel, and raises a change notification through the inherited
' NotifyPropertyChanged on every assignment, even when the value is unchanged.
Namespace ViewModels
   Public Class MouseOverViewModel
        Inherits BaseViewModel

#Region " Members "

        Private f_MouseOverModel As String

#End Region

#Region " Properties "

        Public Property MouseOverModel() As String
            Get
                Return f_MouseOverModel
            End Get
            Set(value As String)
                f_MouseOverModel = value
                NotifyPropertyChanged("MouseOverModel")
            End Set
        End Property
#End Region
    End Class
End Namespace
