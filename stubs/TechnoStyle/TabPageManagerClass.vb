' Small working stand-in for the maker's library: hides and shows a tab control's pages, keeping their first order.
Namespace Global.TechnoStyle
    Public Class TabPageManagerClass
        Private mTabControl As TabControl
        Private mPages As New List(Of TabPage)

        Public Sub New(ByVal vTabControl As TabControl)
            mTabControl = vTabControl
            For Each lPage As TabPage In vTabControl.TabPages
                mPages.Add(lPage)
            Next
        End Sub

        ''' <summary>Hides or shows the page that was at vIndex when this object was made.</summary>
        Public Sub ChangeTabPageVisible(ByVal vIndex As Integer, ByVal vVisible As Boolean)
            Dim lPage As TabPage = mPages(vIndex)
            Dim lPages = mTabControl.TabPages
            If vVisible AndAlso Not lPages.Contains(lPage) Then
                ' Placed after the pages shown that come before it in the first order.
                lPages.Insert(mPages.Take(vIndex).Count(Function(p) lPages.Contains(p)), lPage)
            ElseIf Not vVisible AndAlso lPages.Contains(lPage) Then
                lPages.Remove(lPage)
            End If
        End Sub
    End Class
End Namespace
