''' <summary>
''' Holds one HeaderOnly flag, False by default, behind a property that stores and returns it
''' unchanged.
''' </summary>
Public Class ListViewOptionClass
    Private mHeaderOnly As Boolean = False
    Public Property HeaderOnly As Boolean
        Get
            Return mHeaderOnly
        End Get
        Set(value As Boolean)
            mHeaderOnly = value
        End Set
    End Property
End Class
