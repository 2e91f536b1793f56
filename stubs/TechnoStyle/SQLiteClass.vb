' A small working stand-in for the maker's library: SQLiteClass and MySQLiteDataReader, SQLite access through System.Data.SQLite.
Imports System.Data.SQLite

Namespace Global.TechnoStyle
    ''' <summary>
    ''' One connection to an SQLite file, created when missing. SQL holds the last statement given,
    ''' for error messages. Values passed after the statement bind to @p0, @p1, ...
    ''' </summary>
    Public Class SQLiteClass
        Private mConnection As SQLiteConnection
        Private mTransaction As SQLiteTransaction
        Private mSql As String = ""

        Public Sub New(ByVal vPathFileName As String, Optional ByVal vVersion As Integer = 3)
            Dim lFolder As String = Path.GetDirectoryName(Path.GetFullPath(vPathFileName))
            If lFolder <> "" Then Directory.CreateDirectory(lFolder)
            mConnection = New SQLiteConnection(New SQLiteConnectionStringBuilder With {.DataSource = vPathFileName}.ToString)
            mConnection.Open()
        End Sub
        Public ReadOnly Property SQL As String
            Get
                Return mSql
            End Get
        End Property
        Private Function CreateCommand(ByVal vSql As String, ByVal vParams() As Object) As SQLiteCommand
            mSql = vSql
            Dim lCommand As SQLiteCommand = mConnection.CreateCommand()
            lCommand.CommandText = vSql
            lCommand.Transaction = mTransaction
            For i As Integer = 0 To vParams.Length - 1
                lCommand.Parameters.AddWithValue("@p" & i, vParams(i))
            Next
            Return lCommand
        End Function
        Public Function ExecuteNonQuery(ByVal vSql As String, ByVal ParamArray vParams() As Object) As Integer
            SyncLock Me
                Using lCommand As SQLiteCommand = CreateCommand(vSql, vParams)
                    Return lCommand.ExecuteNonQuery()
                End Using
            End SyncLock
        End Function
        ''' <summary>The reader is returned open; the caller closes it.</summary>
        Public Function GetReader(ByVal vSql As String, ByVal ParamArray vParams() As Object) As MySQLiteDataReader
            SyncLock Me
                Return New MySQLiteDataReader(CreateCommand(vSql, vParams).ExecuteReader())
            End SyncLock
        End Function
        ''' <summary>The first column of the first row as a number, 0 when there is none.</summary>
        Public Function GetRecordCount(ByVal vSql As String, ByVal ParamArray vParams() As Object) As Integer
            SyncLock Me
                Using lCommand As SQLiteCommand = CreateCommand(vSql, vParams)
                    Dim lValue As Object = lCommand.ExecuteScalar()
                    If lValue Is Nothing OrElse IsDBNull(lValue) Then Return 0
                    Return CInt(lValue)
                End Using
            End SyncLock
        End Function
        ''' <summary>All rows read at once, each as its column values.</summary>
        Friend Function GetRows(ByVal vSql As String, ByVal ParamArray vParams() As Object) As List(Of Object())
            Dim lRows As New List(Of Object())
            SyncLock Me
                Using lCommand As SQLiteCommand = CreateCommand(vSql, vParams), lReader As SQLiteDataReader = lCommand.ExecuteReader()
                    Do While lReader.Read
                        Dim lRow(lReader.FieldCount - 1) As Object
                        lReader.GetValues(lRow)
                        lRows.Add(lRow)
                    Loop
                End Using
            End SyncLock
            Return lRows
        End Function
        Public Function ExistsTable(ByVal vTableName As String) As Boolean
            Return GetRecordCount("select count(*) from sqlite_master where type = 'table' and name = @p0", vTableName) > 0
        End Function
        ''' <summary>A second call while a transaction is open does nothing.</summary>
        Public Sub BeginTransaction()
            SyncLock Me
                If mTransaction Is Nothing Then mTransaction = mConnection.BeginTransaction()
            End SyncLock
        End Sub
        Public Sub Commit()
            SyncLock Me
                If mTransaction IsNot Nothing Then
                    mTransaction.Commit()
                    mTransaction = Nothing
                End If
            End SyncLock
        End Sub
        ''' <summary>With no open transaction this does nothing.</summary>
        Public Sub Rollback()
            SyncLock Me
                If mTransaction IsNot Nothing Then
                    mTransaction.Rollback()
                    mTransaction = Nothing
                End If
            End SyncLock
        End Sub
        Public Sub Disconnect()
            SyncLock Me
                If mConnection IsNot Nothing Then
                    Rollback()
                    mConnection.Close()
                    mConnection = Nothing
                End If
            End SyncLock
        End Sub
    End Class

    ''' <summary>Reads the rows of a query; columns are read by name.</summary>
    Public Class MySQLiteDataReader
        Private mReader As SQLiteDataReader
        Public Sub New(ByVal vReader As SQLiteDataReader)
            mReader = vReader
        End Sub
        Public Function Read() As Boolean
            Return mReader.Read()
        End Function
        Public Sub Close()
            mReader.Close()
        End Sub
        Public Function GetString(ByVal vColumn As String) As String
            Dim lValue As Object = mReader(vColumn)
            If IsDBNull(lValue) Then Return ""
            Return Convert.ToString(lValue)
        End Function
        Public Function GetInt32(ByVal vColumn As String) As Integer
            Return CInt(mReader(vColumn))
        End Function
    End Class
End Namespace
