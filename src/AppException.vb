''' <summary>
''' An error of the program's own steps. The steps add a title, details, the DocuWorks API message,
''' the step name and the macro text; CreateMessage gives each part that is set on its own line.
''' </summary>
Public Class AppException
    Inherits Exception

    Public Property TitleMessage As String = ""
    Public Property DetailMessage As String = ""
    Public Property DwApi As String = ""
    Public Property ProcName As String = ""
    Public Property MacroName As String = ""

    Public Sub New(ByVal vMessage As String)
        MyBase.New(vMessage)
    End Sub

    Public Function CreateMessage() As String
        Dim vLines As New List(Of String)
        For Each vLine As String In {Me.TitleMessage, Me.Message, Me.MacroName, Me.DwApi, Me.DetailMessage}
            If vLine <> "" Then vLines.Add(vLine)
        Next
        If Me.ProcName <> "" Then vLines.Add("処理名=""" & Me.ProcName & """")
        Return String.Join(Environment.NewLine, vLines)
    End Function

End Class
