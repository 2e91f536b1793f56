''' <summary>
''' Keeps the DataClass given at construction and passes each added control name to its
''' CreateThread.
''' </summary>
Public Class CtrlSaveLoadGroupClass
    Private mData As DataClass
    Public Sub New(ByVal vData As DataClass)
        mData = vData
    End Sub
    Public Sub AddControlName(ByVal vName As String)
        mData.CreateThread(vName)
    End Sub
End Class
