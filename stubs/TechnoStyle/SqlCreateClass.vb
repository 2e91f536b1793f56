' A small working stand-in for the maker's library: SqlCreateClass, SqlBlockClass and SqlModuleSQLite, a builder of SQL text.
Namespace Global.TechnoStyle
    ''' <summary>Writes values into SQLite statement text.</summary>
    Public Class SqlModuleSQLite
        ''' <summary>T_STRING quoted with ' doubled, T_NUMERIC written as it is.</summary>
        Public Function ValueText(ByVal vValue As Object, ByVal vType As SqlCreateClass.enumDataType) As String
            Dim lText As String = Convert.ToString(vValue, Globalization.CultureInfo.InvariantCulture)
            If vType = SqlCreateClass.enumDataType.T_NUMERIC Then Return lText
            Return "'" & lText.Replace("'", "''") & "'"
        End Function
    End Class

    ''' <summary>
    ''' Builds select / insert / delete statements from a table, items (with values for insert),
    ''' Where and OtherOption. Where is usually made by a named block of conditions.
    ''' </summary>
    Public Class SqlCreateClass
        Public Enum enumDataType
            T_STRING
            T_NUMERIC
        End Enum
        Private Const NULL_STRING As String = "SqlBlockClassNullString"
        Private mModule As SqlModuleSQLite
        Private mTables As New List(Of String)
        Private mItems As New List(Of String)
        Private mValues As New List(Of String)
        Private mBlocks As New Dictionary(Of String, SqlBlockClass)
        Public Property Where As String = ""
        Public Property OtherOption As String = ""

        Public Sub New(ByVal vModule As SqlModuleSQLite, Optional ByVal vSqlite As SQLiteClass = Nothing)
            mModule = vModule
        End Sub
        Public Sub AddTable(ByVal vTable As String)
            mTables.Add(vTable)
        End Sub
        Public Sub PushItem(ByVal vItem As String)
            mItems.Add(vItem)
        End Sub
        Public Sub PushItemAndValue(ByVal vItem As String, ByVal vValue As Object, ByVal vType As enumDataType)
            mItems.Add(vItem)
            mValues.Add(mModule.ValueText(vValue, vType))
        End Sub
        ''' <summary>
        ''' Block(operator, name) makes a block whose conditions are joined by the operator;
        ''' Block(name) fetches it.
        ''' </summary>
        Public Function Block(ByVal vOperatorOrName As String, Optional ByVal vName As String = NULL_STRING, Optional ByVal vOption As String = "") As SqlBlockClass
            If vName = NULL_STRING Then Return mBlocks(vOperatorOrName)
            Dim lBlock As New SqlBlockClass(mModule, vOperatorOrName)
            mBlocks(vName) = lBlock
            Return lBlock
        End Function
        Private Function WhereText() As String
            If String.IsNullOrEmpty(Where) Then Return ""
            Return " where " & Where
        End Function
        Public Function CreateSelect() As String
            Return "select " & String.Join(", ", mItems) & " from " & String.Join(", ", mTables) & WhereText() &
                If(String.IsNullOrEmpty(OtherOption), "", " " & OtherOption)
        End Function
        Public Function CreateInsert() As String
            Return "insert into " & mTables(0) & " (" & String.Join(", ", mItems) & ") values (" & String.Join(", ", mValues) & ")"
        End Function
        Public Function CreateDelete() As String
            Return "delete from " & mTables(0) & WhereText()
        End Function
        Public Sub AllClear()
            mTables.Clear()
            mItems.Clear()
            mValues.Clear()
            mBlocks.Clear()
            Where = ""
            OtherOption = ""
        End Sub
    End Class

    ''' <summary>Conditions joined by the block's operator (and / or).</summary>
    Public Class SqlBlockClass
        Private mModule As SqlModuleSQLite
        Private mOperator As String
        Private mWhere As New StringBuilder

        Public Sub New(ByVal vModule As SqlModuleSQLite, ByVal vOperator As String)
            mModule = vModule
            mOperator = vOperator
        End Sub
        ''' <summary>Adds "item op value"; vJoin, when given, joins it to the one before instead of the block's operator.</summary>
        Public Sub AddOperator(ByVal vItem As String, ByVal vOperator As String, ByVal vValue As Object, ByVal vType As SqlCreateClass.enumDataType, Optional ByVal vJoin As String = "")
            If mWhere.Length > 0 Then mWhere.Append(" " & If(vJoin = "", mOperator, vJoin) & " ")
            mWhere.Append(vItem & " " & vOperator & " " & mModule.ValueText(vValue, vType))
        End Sub
        Public Function CreateWhere() As String
            Return mWhere.ToString
        End Function
    End Class
End Namespace
