' A small working stand-in for the maker's library: CommonLibClass, common text helpers.
Imports System.Text.RegularExpressions

Namespace Global.TechnoStyle
    Public Class CommonLibClass
        ''' <summary>The first group of the first match (the match itself when the pattern has no group), "" when none.</summary>
        Public Shared Function GetStringWithRegEx(ByVal vText As String, ByVal vPattern As String, ByVal vOptions As RegexOptions) As String
            Dim lMatch As Match = Regex.Match(vText, vPattern, vOptions)
            If Not lMatch.Success Then Return ""
            If lMatch.Groups.Count > 1 Then Return lMatch.Groups(1).Value
            Return lMatch.Value
        End Function
    End Class
End Namespace
