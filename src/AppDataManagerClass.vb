''' <summary>
''' Holds the results that processing steps share during a batch. The main store is keyed by process
''' name, and each name holds typed entries: a Boolean ProcResult, single path strings, or
''' ArrayLists of paths that grow on each add. A second store keyed by path holds only a FileName
''' string. Writers go through AddObjectByName and AddDataByPathKey. Readers use the Exists and Get
''' functions, and the list getters return an empty list on any lookup failure. AfterProc walks
''' every name at the end and deletes the files recorded as temp files.
''' </summary>
Public Class AppDataManagerClass
    Private mDataByName As DataClass    'プロパティ以外のリスト型で参照される。DataClass(Name,Of ProcResult,ConvertXdwFile,MoveFile,CopyFile等)
    ''' <summary>
    ''' Keyed by a path; the only type it stores is FileName, through AddDataByPathKey.
    ''' </summary>
    Private mDataByPathKey As DataClass

    Public Sub New()
        mDataByName = New DataClass
        mDataByPathKey = New DataClass
    End Sub

    Public Function ExistsName(ByVal vName As String) As Boolean
        Return mDataByName.Exists(vName)
    End Function
    Public Function ExistsTypeByName(ByVal vName As String, ByVal vType As enumObjectTypeByName) As Boolean
        ' Any exception during the lookup, including one raised for a name that was never added,
        ' makes the result False instead of propagating.
        Try
            With mDataByName
                Select Case vType
                    Case enumObjectTypeByName.ProcResult
                        Return .Thread(vName).Exists("ProcResult")
                    Case enumObjectTypeByName.ConvertXdwTempFiles
                        Return .Thread(vName).Exists("ConvertXdwTempFiles")
                    Case enumObjectTypeByName.TargetTempFiles
                        Return .Thread(vName).Exists("TargetTempFiles")
                    Case enumObjectTypeByName.ConvertXdwFile
                        Return .Thread(vName).Exists("ConvertXdwFile")
                    Case enumObjectTypeByName.ConvertXdwFiles
                        Return .Thread(vName).Exists("ConvertXdwFiles")
                    Case enumObjectTypeByName.MoveFile
                        Return .Thread(vName).Exists("MoveFile")
                    Case enumObjectTypeByName.MoveFiles
                        Return .Thread(vName).Exists("MoveFiles")
                    Case enumObjectTypeByName.CopyFile
                        Return .Thread(vName).Exists("CopyFile")
                    Case enumObjectTypeByName.CopyFiles
                        Return .Thread(vName).Exists("CopyFiles")
                    Case enumObjectTypeByName.FullPathFiles
                        Return .Thread(vName).Exists("FullPathFiles")
                    Case Else
                        Return False
                End Select
            End With
        Catch ex As System.Exception
            Return False
        End Try
    End Function
    Public Function GetProcResultByName(ByVal vName As String) As Boolean
        ' Unlike the list getters, this and the single-value getters have no Try, so a failed
        ' lookup reaches the caller.
        Return CBool(mDataByName.Thread(vName).DataReference("ProcResult"))
    End Function
    Public Function GetConvertXdwTempFilesByName(ByVal vName As String) As ArrayList
        Return CType(mDataByName.Thread(vName).DataReference("ConvertXdwTempFiles"), ArrayList)
    End Function
    Public Function GetTargetTempFilesByName(ByVal vName As String) As ArrayList
        Return CType(mDataByName.Thread(vName).DataReference("TargetTempFiles"), ArrayList)
    End Function
    Public Function GetConvertXdwFileByName(ByVal vName As String) As String
        Return mDataByName.Thread(vName).DataValue("ConvertXdwFile")
    End Function
    Public Function GetConvertXdwFilesByName(ByVal vName As String) As ArrayList
        Try
            ' On failure a new, unstored ArrayList is returned. Items added to it are not recorded
            ' under the name.
            Return CType(mDataByName.Thread(vName).DataReference("ConvertXdwFiles"), ArrayList)
        Catch ex As System.Exception
            Return New ArrayList
        End Try
    End Function
    Public Function GetMoveFileByName(ByVal vName As String) As String
        Return mDataByName.Thread(vName).DataValue("MoveFile")
    End Function
    Public Function GetMoveFilesByName(ByVal vName As String) As ArrayList
        Try
            Return CType(mDataByName.Thread(vName).DataReference("MoveFiles"), ArrayList)
        Catch ex As System.Exception
            Return New ArrayList
        End Try
    End Function
    Public Function GetCopyFileByName(ByVal vName As String) As String
        Return mDataByName.Thread(vName).DataValue("CopyFile")
    End Function
    Public Function GetCopyFilesByName(ByVal vName As String) As ArrayList
        Try
            Return CType(mDataByName.Thread(vName).DataReference("CopyFiles"), ArrayList)
        Catch ex As System.Exception
            Return New ArrayList
        End Try
    End Function
    Public Function GetFullPathFilesByName(ByVal vName As String) As ArrayList
        Try
            Return CType(mDataByName.Thread(vName).DataReference("FullPathFiles"), ArrayList)
        Catch ex As System.Exception
            Return New ArrayList
        End Try
    End Function
    Public Sub AddObjectByName(ByVal vName As String, ByVal vObject As Object, ByVal vType As enumObjectTypeByName)
        With mDataByName
            Select Case vType
                Case enumObjectTypeByName.ProcResult
                    ' ProcResult is kept as the object passed in, by reference, and converted with
                    ' CBool only when read.
                    .CreateThread(vName).AddReference(vObject, "ProcResult")
                Case enumObjectTypeByName.ConvertXdwTempFiles
                    AddArrayList("ConvertXdwTempFiles", vName, vObject)
                Case enumObjectTypeByName.TargetTempFiles
                    AddArrayList("TargetTempFiles", vName, vObject)
                Case enumObjectTypeByName.ConvertXdwFile
                    ' Single-value types are stored as strings through CStr, while list types go
                    ' through AddArrayList.
                    .CreateThread(vName).AddData(CStr(vObject), "ConvertXdwFile")
                Case enumObjectTypeByName.ConvertXdwFiles
                    AddArrayList("ConvertXdwFiles", vName, vObject)
                Case enumObjectTypeByName.MoveFile
                    .CreateThread(vName).AddData(CStr(vObject), "MoveFile")
                Case enumObjectTypeByName.MoveFiles
                    AddArrayList("MoveFiles", vName, vObject)
                Case enumObjectTypeByName.CopyFile
                    .CreateThread(vName).AddData(CStr(vObject), "CopyFile")
                Case enumObjectTypeByName.CopyFiles
                    AddArrayList("CopyFiles", vName, vObject)
                Case enumObjectTypeByName.FullPathFiles
                    AddArrayList("FullPathFiles", vName, vObject)
            End Select
        End With
    End Sub
    Private Sub AddArrayList(ByVal aTypeName As String, ByVal aName As String, ByVal aObject As Object)
        With mDataByName
            ' The first add for a name and type creates the list; later adds append to the same
            ' list. Each value is converted to a string before it is stored.
            If .CreateThread(aName).Exists(aTypeName) Then
                CType(.CreateThread(aName).DataReference(aTypeName), ArrayList).Add(CStr(aObject))
            Else
                Dim wArrayList As New ArrayList
                wArrayList.Add(CStr(aObject))
                .CreateThread(aName).AddReference(wArrayList, aTypeName)
            End If
        End With
    End Sub
    Public Function GetFileNameByPathKey(ByVal vPathKey As String) As String
        ' Reads the FileName entry stored by AddDataByPathKey for this path.
        Return mDataByPathKey.Thread(vPathKey).DataValue("FileName")
    End Function
    Public Sub AddDataByPathKey(ByVal vPathOfKey As String, ByVal vString As String, ByVal vType As enumObjectTypeByPathKey)
        With mDataByPathKey
            Select Case vType
                Case enumObjectTypeByPathKey.FileName
                    .CreateThread(vPathOfKey).AddData(vString, "FileName")
            End Select
        End With
    End Sub
    ''' <summary>
    ''' Deletes recorded temp files for every name. Entries are not removed afterwards, so a second
    ''' call would try the same deletions again.
    ''' </summary>
    Public Sub AfterProc()
        With mDataByName
            For Each wName In .Key
                With .Thread(wName)
                    If .Exists("ConvertXdwTempFiles") Then
                        For Each aFile In CType(.DataReference("ConvertXdwTempFiles"), ArrayList)
                            FileSystemClass.DeleteFile(CStr(aFile), 5)
                        Next
                    ' The ElseIf means that a name holding ConvertXdwTempFiles has its
                    ' TargetTempFiles left in place.
                    ElseIf .Exists("TargetTempFiles") Then
                        For Each aFile In CType(.DataReference("TargetTempFiles"), ArrayList)
                            FileSystemClass.DeleteFile(CStr(aFile), 5)
                        Next
                    End If
                End With
            Next
        End With
    End Sub
    ''' <summary>
    ''' The Select statements map each member to a fixed key string, so store lookups depend on
    ''' those strings, not on the numeric values.
    ''' </summary>
    Public Enum enumObjectTypeByName
        ProcResult
        ConvertXdwTempFiles
        ConvertXdwFile
        ConvertXdwFiles
        TargetTempFiles
        MoveFile
        MoveFiles
        CopyFile
        CopyFiles
        FullPathFiles
    End Enum
    Public Enum enumObjectTypeByPathKey
        FileName
    End Enum
End Class
