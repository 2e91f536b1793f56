' Holds the paths of three ini files (proc, info and schedule) and of their all-users
' counterparts, and copies each file to its counterpart. The properties only store paths and
' CopyToAllUsers reads them. The proc and info pairs must be set before calling it, while the
' schedule pair is optional.
Imports System.IO
Public Class AppIniFileClass
    Private mProcIniFileName As String
    Private mInfoIniFileName As String
    Private mScheduleIniFileName As String
    Private mProcIniFileNameInAllUsers As String
    Private mInfoIniFileNameInAllUsers As String
    Private mScheduleIniFileNameInAllUsers As String
    Public Sub New()

    End Sub
    Public Property ProcIniFileName As String
        Get
            Return mProcIniFileName
        End Get
        Set
            mProcIniFileName = Value
        End Set
    End Property
    Public Property InfoIniFileName As String
        Get
            Return mInfoIniFileName
        End Get
        Set
            mInfoIniFileName = Value
        End Set
    End Property
    Public Property ScheduleIniFileName As String
        Get
            Return mScheduleIniFileName
        End Get
        Set(value As String)
            mScheduleIniFileName = value
        End Set
    End Property
    Public Property ProcIniFileNameInAllUsers As String
        Get
            Return mProcIniFileNameInAllUsers
        End Get
        Set
            mProcIniFileNameInAllUsers = Value
        End Set
    End Property
    Public Property InfoIniFileNameInAllUsers As String
        Get
            Return mInfoIniFileNameInAllUsers
        End Get
        Set
            mInfoIniFileNameInAllUsers = Value
        End Set
    End Property
    Public Property ScheduleIniFileNameInAllUsers As String
        Get
            Return mScheduleIniFileNameInAllUsers
        End Get
        Set(value As String)
            mScheduleIniFileNameInAllUsers = value
        End Set
    End Property
    Public Sub CopyToAllUsers()
        ' Only the proc file's folder is created; the info and schedule copies rely on their
        ' folders already existing or sharing this one.
        IO.Directory.CreateDirectory(Path.GetDirectoryName(mProcIniFileNameInAllUsers))
        ' Existing targets are deleted first because File.Copy without the overwrite flag throws
        ' when the destination exists.
        If IO.File.Exists(mProcIniFileNameInAllUsers) Then
            IO.File.Delete(mProcIniFileNameInAllUsers)
        End If
        If IO.File.Exists(mInfoIniFileNameInAllUsers) Then
            IO.File.Delete(mInfoIniFileNameInAllUsers)
        End If
        IO.File.Copy(mProcIniFileName, mProcIniFileNameInAllUsers)
        IO.File.Copy(mInfoIniFileName, mInfoIniFileNameInAllUsers)

        ' In Visual Basic an unset (Nothing) string also compares equal to "", so the schedule
        ' copy is skipped both when the path is empty and when it was never set.
        If mScheduleIniFileName <> "" Then
            If IO.File.Exists(mScheduleIniFileNameInAllUsers) Then
                IO.File.Delete(mScheduleIniFileNameInAllUsers)
            End If
            IO.File.Copy(mScheduleIniFileName, mScheduleIniFileNameInAllUsers)
        End If

    End Sub
End Class
