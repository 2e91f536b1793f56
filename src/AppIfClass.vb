' Evaluates a conditional step by combining the stored results of earlier steps chosen in a
' checklist with And or Or, optionally negating each, and runs its child steps only when the
' combination is true. Exec first walks the sibling steps in tree order up to this step's own
' entry to collect the names of result-producing steps. It then folds the results of the checked
' ones from mData. Children run through mAppExec.ExcProc one level deeper, with this object passed
' as parent.
Imports BelvoRo.Control

Public Class AppIfClass
    Inherits AppBaseFunctionClass
    Private mFileListAfterEdit As DataClass

    Public Sub New(ByVal vAppExec As AppExecClass,
                   ByVal vBatchKey As String,
                   ByVal vCurrent As TreeDBClass,
                   ByVal vData As AppDataManagerClass,
                   ByVal vFileList As AppFileListClass,
                   ByVal vMsg As MessageControlClass,
                   ByVal vProcLevel As Integer,
                   ByVal vParent As Object)
        MyBase.New(vAppExec, vBatchKey, vCurrent, vData, vFileList, vMsg, vProcLevel, vParent)
    End Sub

    Public Overrides Sub Exec()
        Dim lTempList As New ArrayList 'XML上の実行結果格納しているコントロール名を取得
        Dim lBoolParse As Boolean
        Dim lOkNg As String = mCurrent.Thread("cboIfOkNg").DataValue("SelectedValue")
        Dim lAndOr As String = mCurrent.Thread("cboIfAndOr").DataValue("SelectedValue")
        Dim lProcCount As Integer = 0
        Try
            '論理演算の初期値　And→true　Or→False
            If lAndOr = "And" Then
                ' The starting values are identities for the fold, True for And and False for Or,
                ' so the first checked result decides the value on its own.
                lBoolParse = True
            Else
                lBoolParse = False
            End If
            '実行結果を格納したコントロール名のリストを作る(リストの順が処理の順番と一致していることが必要)
            For Each lProc As String In mCurrent.Parent.Parent.Keys
                If mCurrent.Parent.Parent.DataType(lProc) = TreeDBClass.eDataType.Thread Then
                    With mCurrent.Parent.Parent.Thread(lProc)
                        If .Exists("Tag") Then
                            Select Case .DataValue("Tag")
                                Case "ConvertXdwType",
                                     "FileMoveType",
                                     "FileCopyType",
                                     "SendMailType",
                                     "DeleteFileType"
                                    '結果を格納できる処理の場合、実行結果をセットしているコントロール名をリストに追加(ラベル名_コントロール名)
                                    lTempList.Add(.DataValue("Text"))
                                ' Reaching this step's own entry ends the scan, so only steps
                                ' placed before it can be selected.
                                Case "IfType"
                                    If ProcName = .DataValue("Text") Then Exit For
                            End Select
                        End If
                    End With
                End If
            Next
            With mCurrent.Thread("lstIfProcList").Thread("Checked") 'XMLの値を評価
                For i As Integer = 0 To lTempList.Count - 1

                    ' Names absent from the checklist or not checked are ignored and not counted.
                    If .Exists(lTempList(i)) AndAlso _
                       .DataValue(lTempList(i)) = "True" Then
                        If lTempList.Count - 1 >= i Then
                            ' Example: And with Ok over results True and False gives True And
                            ' True, then And False, which is False, so the children are skipped.
                            ' Or with Ng over the same results gives False Or Not True, then Or
                            ' Not False, which is True.
                            If lOkNg = "Ok" Then
                                '論理演算による結果をパースし続ける
                                If lAndOr = "And" Then
                                    lBoolParse = lBoolParse And mData.GetProcResultByName(lTempList(i))
                                Else
                                    lBoolParse = lBoolParse Or mData.GetProcResultByName(lTempList(i))
                                End If
                            Else
                                '論理演算による結果をパースし続ける
                                If lAndOr = "And" Then
                                    lBoolParse = lBoolParse And Not mData.GetProcResultByName(lTempList(i))
                                Else
                                    lBoolParse = lBoolParse Or Not mData.GetProcResultByName(lTempList(i))
                                End If
                            End If
                        End If
                        lProcCount = lProcCount + 1
                    End If
                Next
            End With
            '対象となる処理がない場合は無条件でスキップとする
            If lProcCount = 0 Then
                ' With nothing checked, the starting True of And would otherwise run the children.
                lBoolParse = False
            End If
            If lBoolParse Then
                '子コントロールに制御を移す
                mAppExec.ExcProc(mCurrent.Parent, mProcLevel + 1, Me)
            Else
                'If文の条件に後続処理を処理していることを、動作履歴に表示するだけ
                mMsg.MessageOut("条件分岐[" & ProcName & "] 条件に合致しないためスキップします。", "正常")
            End If

        Catch ex2 As AppException
            ' An AppException passes through unchanged; any other exception is rewrapped with this
            ' step's name as title.
            Throw ex2
        Catch ex As Exception
            Dim lEx As New AppException(ex.Message)
            lEx.TitleMessage = ProcName & "でエラー"
            Throw lEx
        End Try
    End Sub

End Class
