''' <summary>
''' Holds a single SaveListItems flag, False until set, exposed through a property that performs no
''' checks.
''' </summary>
Public Class ComboBoxOptionClass
    Private mSaveListItems As Boolean = False
    Public Property SaveListItems As Boolean
        Get
            Return mSaveListItems
        End Get
        Set(value As Boolean)
            mSaveListItems = value
        End Set
    End Property
End Class
