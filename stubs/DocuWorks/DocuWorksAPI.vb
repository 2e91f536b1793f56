' A plain stand-in for the DocuWorks host program's API: the create options that the stand-in DocuWorks reads.
Namespace Global.TechnoStyle
    Public Class DocuWorksAPI

        ''' <summary>How a page is sized from its image: FITDEF, FIT, or the paper given in Width/Height.</summary>
        Public Enum XDW_CREATE
            XDW_CREATE_FITDEF = 0
            XDW_CREATE_FIT = 1
            XDW_CREATE_USERDEF = 2
            XDW_CREATE_USERDEF_FIT = 3
        End Enum

        ''' <summary>A number, and for named options its name through En (the name's place in the list).</summary>
        Public Class XdwValue
            Private ReadOnly mNames As String()
            Public Property Value As Integer

            Public Sub New(Optional ByVal vNames As String() = Nothing, Optional ByVal vValue As Integer = 0)
                mNames = vNames
                Value = vValue
            End Sub

            Public Property En As String
                Get
                    Return mNames(Value)
                End Get
                Set(ByVal vName As String)
                    Dim lIndex As Integer = Array.IndexOf(mNames, vName)
                    If lIndex < 0 Then Throw New DocuWorksException("文書作成オプションの値が正しくありません。", "[" & vName & "]", "XdwValue", "En")
                    Value = lIndex
                End Set
            End Property
        End Class

        ''' <summary>Create options: ZoomDetail is the zoom in 1/1000 %, Width and Height the paper in 1/100 mm.</summary>
        Public Class XDW_CREATE_OPTION_EX2
            Public ReadOnly FitImage As New XdwValue({"FITDEF", "FIT", "USERDEF", "USERDEF_FIT"})
            Public ReadOnly Compress As New XdwValue({"NORMAL", "LOSSLESS", "HIGHQUALITY", "HIGHCOMPRESS", "MRC_NORMAL", "MRC_HIGHQUALITY", "MRC_HIGHCOMPRESS"})
            Public ReadOnly ZoomDetail As New XdwValue(Nothing, 100000)
            Public ReadOnly Width As New XdwValue
            Public ReadOnly Height As New XdwValue
        End Class
    End Class
End Namespace
