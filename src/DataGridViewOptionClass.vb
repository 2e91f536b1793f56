''' <summary>
''' Holds three independent Boolean options, HeaderOnly, ListOnly and SaveRowsReadOnly, each False
''' until set. The properties only store and return their fields, so nothing here prevents
''' HeaderOnly and ListOnly from both being True.
''' </summary>
Public Class DataGridViewOptionClass
    Private mHeaderOnly As Boolean = False
    Private mListOnly As Boolean = False
    Private mSaveRowsReadOnly As Boolean = False
    Public Property HeaderOnly As Boolean
        Get
            Return mHeaderOnly
        End Get
        Set(value As Boolean)
            mHeaderOnly = value
        End Set
    End Property
    Public Property ListOnly As Boolean
        Get
            Return mListOnly
        End Get
        Set(value As Boolean)
            mListOnly = value
        End Set
    End Property
    Public Property SaveRowsReadOnly As Boolean
        Get
            Return mSaveRowsReadOnly
        End Get
        Set(value As Boolean)
            mSaveRowsReadOnly = value
        End Set
    End Property
End Class
