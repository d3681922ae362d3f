' Runs the copy, restore or compare job for every tab on a background worker thread, and reaches
' all form controls through Me.Invoke delegates. CopyAllTabs first checks every tab's folders,
' dangerous destinations and schedule settings, and stops at the first problem. It then either
' arms Timer1 for a scheduled run, or processes each tab in turn. For each tab it opens the log
' files, picks or rotates a numbered history folder, calls the copy routine and builds a summary.
' Per-tab counters, messages and settings live in form-level arrays indexed by tab, and idxTarget
' names the tab in progress.
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every path returns 0. Each tab's outcome is reported only through szMSG, the error counters,
    ''' the log files and the text boxes.
    ''' </summary>
    Private Function CopyAllTabs(worker As System.ComponentModel.BackgroundWorker, e As System.ComponentModel.DoWorkEventArgs) As Long
        Dim i As Integer
        Dim d_start As ST_DATE
        Dim d_end As ST_DATE
        Dim sz_from As String
        Dim sz_log As String
        Dim rc As Integer
        Dim nGo As Integer

        ' Saves the tab settings and then the project before any stProject2 entry is read by the
        ' checks below.
        Me.Invoke(my_dlg_saveTab, -1)

        saveProject()

        ' This pass only validates. Any failure shows a message and returns before a single tab is
        ' copied, so either every tab passes or nothing runs.
        For i = 0 To Me.Invoke(my_dlg_TabControl1_TabPages_Count) - 1
            Me.Invoke(my_dlg_TabControl1_SelectedIndex, i)
            ' In restore mode the roles swap: szTo is the folder read from and must exist, and
            ' szFrom is the folder written to.
            If nDir = 1 Then '戻し
                ' チェック
                If Not Directory.Exists(stProject2(i).szTo) Then
                    MessageBox.Show("Tab" + (i + 1).ToString + " 戻し元フォルダの指定誤り。", Me.Text)
                    Return 0
                End If
                If stProject2(i).szFrom = "" Then
                    MessageBox.Show("Tab" + (i + 1).ToString + " 戻し先フォルダの指定誤り。", Me.Text)
                    Return 0
                End If
            Else  'コピー
                If Not Directory.Exists(stProject2(i).szFrom) Then
                    MessageBox.Show("Tab" + (i + 1).ToString + " コピー元フォルダの指定誤り。", Me.Text)
                    Return 0
                End If
                If stProject2(i).szTo = "" Then
                    MessageBox.Show("Tab" + (i + 1).ToString + " コピー先フォルダの指定誤り。", Me.Text)
                    Return 0
                End If
            End If

            If nDir = 1 Then '戻し
                sz_from = stProject2(i).szFrom '復元先
            Else
                sz_from = stProject2(i).szTo '復元先
            End If
            ' The destination warnings are shown only while fGo is 0. Once accepted, fGo is set to
            ' 1 and the tab is saved, so later runs of this tab skip the prompts.
            If stProject2(i).fGo = 0 Then
                Dim bSys As Boolean = False
                ' The first three characters are compared case-insensitively, so "C:\Data"
                ' triggers the warning and "D:\Data" does not.
                If String.Compare(Strings.Left(sz_from, 3), "c:\", True) = 0 Then
                    bSys = True
                    nGo = MessageBox.Show("Tab" + (i + 1).ToString + " システムのあるフォルダへコピーしようとしています。復旧出来ない致命傷を与える可能性があります。実行しますか？", Me.Text, _
                                                MessageBoxButtons.YesNo, _
                                                MessageBoxIcon.Exclamation)
                    If nGo <> DialogResult.Yes Then
                        Return 0
                    End If
                End If
                'ルートにコード
                If GetLastDirectory(sz_from).Length = 0 Then
                    If bSys Then
                        MessageBox.Show("Tab" + (i + 1).ToString + " システムでルートへの直下のフォルダへのコピーは、禁止します。", _
                                        "File Transporter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return 0
                    End If
                    nGo = MessageBox.Show("Tab" + (i + 1).ToString + " ドライブ直下へコピーしようとしています。削除処理により致命傷を与える可能性があります。実行しますか？", Me.Text, _
                                                MessageBoxButtons.YesNo, _
                                                MessageBoxIcon.Exclamation)
                    If nGo <> DialogResult.Yes Then
                        Return 0
                    End If
                End If
                stProject2(i).fGo = 1
                Me.Invoke(my_dlg_saveTab, i)
            End If

            ' Type 1 needs at least one weekday and one time, and type 2 needs at least one day
            ' and one time. Any other type is not checked.
            Select Case stProject2(i).fLoopType
                Case 1
                    If stProject2(i).isSetWeek() = False Then
                        MessageBox.Show("予約曜日を1つ以上設定してください。", Me.Text)
                        Return 0
                    End If
                    If stProject2(i).isSetTime() = False Then
                        MessageBox.Show("予約時刻を1つ以上設定してください。", Me.Text)
                        Return 0
                    End If
                Case 2
                    If stProject2(i).isSetDay() = False Then
                        MessageBox.Show("日付を1つ以上設定してください。", Me.Text)
                        Return 0
                    End If
                    If stProject2(i).isSetTime() = False Then
                        MessageBox.Show("予約時刻を1つ以上設定してください。", Me.Text)
                        Return 0
                    End If
            End Select
        Next

        Dim nSelType As Integer

        nSelType = Me.Invoke(my_dlg_ComboBox1_SelectedIndex)

        ' When schedule type 1 or 2 is chosen and this is not a timer-driven run, the schedule
        ' strings and type are stored for the timer and Timer1 is enabled. The function then
        ' returns without copying anything.
        If bTimer = False And (nSelType = 1 Or nSelType = 2) Then
            'タイマーの設定をチェック

            'タイマーチェック
            stdTimeLoop.init()

            szLoopWeek = Me.Invoke(my_dlg_TextBox5a_Text)
            szLoopTime = Me.Invoke(my_dlg_TextBox8a_Text)
            szLoopDay = Me.Invoke(my_dlg_TextBox10a_Text)

            nLoopType = Me.Invoke(my_dlg_ComboBox1_SelectedIndex)

            Me.Invoke(my_dlg_Timer1_Enabled, True)

            Return 0
        End If

        ' コピー履歴の消去

        Try
            ' Any exception here is ignored, for example when the log folder does not exist yet.
            System.IO.File.Delete(myPath + "\log\exec.txt")
        Catch ex As Exception
        End Try

        factivate = True
        Me.Invoke(my_dlg_Button5, "中断")
        ' 比較モード: 履歴は作らず、コピー元とコピー先 (履歴があれば最新の履歴) を比較する
        Dim bCompare As Boolean = Me.Invoke(my_dlg_CheckBox8_Checked)

        For i = 0 To Me.Invoke(my_dlg_TabControl1_TabPages_Count) - 1
            Dim sz_to As String '格納先
            Dim szFrom As String = ""
            Dim szTo As String = ""
            ' idxTarget tells the error paths below, and the copy routines, which tab's counters
            ' to update.
            uVol = 0
            idxTarget = i

            Me.Invoke(my_dlg_TabControl1_SelectedIndex, i)

            ' The counters are reset per tab because the summary after the copy reads them to
            ' choose between OK and NG.
            ncopyall(i) = 0
            ndeleteall(i) = 0
            ndeldirs(i) = 0
            nDeleteError(i) = 0
            nCopyError(i) = 0
            nVError(i) = 0

            Me.Invoke(my_dlg_TextBox6_Text, "")
            ' 中断したタブに前回の結果を残さない
            szMSG(i) = ""
            Me.Invoke(my_dlg_TextBox7_Text, "")

            Dim start_y As Integer

            Try

                Cmn_GetDate(d_start)

                Try
                    Directory.CreateDirectory(myPath + "\log")
                    ' File 1 is the main log and file 2 the skip list. For tab 0 started on March
                    ' 7, the log name is "log0307_0.txt". Open failures are swallowed, and
                    ' myPrintLine then ignores the writes.
                    FileOpen(1, myPath & "\log\log" & d_start.month.ToString("00") & d_start.day.ToString("00") & "_" & i.ToString & ".txt", OpenMode.Output)
                    FileOpen(2, myPath & "\log\skip_" & i.ToString & ".txt", OpenMode.Output)
                Catch ex As Exception

                End Try


                'コピー元

                If nDir = 1 Then '戻し
                    sz_from = stProject2(i).szFrom
                Else
                    sz_from = stProject2(i).szTo '格納元 コピー先
                End If

                '後ろに￥があれば削除
                If Strings.Right(sz_from, 1) = "\" Then
                    sz_log = Strings.Left(sz_from, Len(sz_from) - 1)
                Else
                    sz_log = sz_from
                End If

                sz_to = ""

                Dim rdir As String = "" '履歴フォルダ


                bRecycle = False
                ' History is kept only when copying and nrireki is above 1. Generations are
                ' numbered subfolders under "<destination>\_PritaLix履歴". Once their count reaches
                ' nrireki, the lowest is renamed to highest+1 and reused. For example, with
                ' nrireki 3 and folders 1,2,3, folder 1 becomes 4 and this run copies into 4.
                If stProject2(i).nrireki > 1 And nDir = 0 And Not bCompare Then
                    ' oldi keeps the newest existing generation number, which becomes the
                    ' reference folder rdir when rmode is 1. It stays -1 when there is no earlier
                    ' generation.
                    Dim oldi As Integer = -1
                    sz_from = sz_log + "\" + "_PritaLix履歴" '履歴を作成するは、コピー元フォルダの
                    Try
                        If Directory.Exists(sz_from) Then
                            Dim arr As New ArrayList ' ArrayListの作成
                            getSubfolders(sz_from, arr)
                            arr.Sort()
                            ' After sorting, the last entry is taken as the newest and the first
                            ' as the oldest. The oldest folder is renamed together with its
                            ' contents, so the reused generation starts out holding that old copy.
                            If arr.Count >= stProject2(i).nrireki Then
                                oldi = arr(arr.Count - 1)
                                start_y = arr(arr.Count - 1) + 1
                                Try
                                    Dim szOldest As String = sz_from + "\" + arr(0).ToString
                                    Dim szNewest As String = sz_from + "\" + start_y.ToString
                                    Rename(szOldest, szNewest)
                                Catch ex As Exception
                                    Call myPrintLine(1, "  ※ " + sz_from + "履歴用フォルダの作成に失敗しました。 このフォルダのコピーを中断しました。")
                                    nCopyError(idxTarget) += 1
                                    FileClose(2, 1) ' このタブのログを閉じてから次のタブへ
                                    Continue For
                                End Try


                                ' The form-level bRecycle is distinct from the tab's own bRecycle
                                ' passed to the copy routines. It marks that this generation
                                ' folder was reused rather than created.
                                bRecycle = True

                            ElseIf arr.Count = 0 Then
                                ' There is an empty history folder, so numbering starts at 1. In
                                ' the else branch below, with generations 1 and 2 and nrireki 3,
                                ' start_y is 3 and oldi is 2.
                                start_y = 1
                            Else
                                start_y = arr(arr.Count - 1) + 1
                                oldi = arr(arr.Count - 1)
                            End If


                        Else
                            Directory.CreateDirectory(sz_from)
                            If Not Directory.Exists(sz_from) Then
                                Call myPrintLine(1, "  ※ " + sz_from + "履歴用フォルダの作成に失敗しました。 このフォルダのコピーを中断しました。")
                                nCopyError(idxTarget) += 1
                                FileClose(2, 1) ' このタブのログを閉じてから次のタブへ
                                Continue For
                            End If
                            start_y = 1

                        End If

                        '新しい日付
                        If Not Directory.Exists(sz_from + "\" + start_y.ToString) Then

                            Directory.CreateDirectory(sz_from + "\" + start_y.ToString)
                            If Not Directory.Exists(sz_from + "\" + start_y.ToString) Then
                                Call myPrintLine(1, "  ※ " + sz_from + "\" + start_y.ToString + "履歴用フォルダの作成に失敗しました。 このフォルダのコピーを中断しました。")
                                nCopyError(idxTarget) += 1
                                FileClose(2, 1) ' このタブのログを閉じてから次のタブへ
                                Continue For
                            End If
                        End If

                        ' With rmode 1, rdir points at the previous generation, for example
                        ' "...\_PritaLix履歴\2" when copying into 3. If that folder has vanished,
                        ' oldi is reset and rdir stays empty.
                        If stProject2(i).rmode = 1 And oldi >= 0 Then
                            If Directory.Exists(sz_log + "\" + "_PritaLix履歴\" + oldi.ToString) Then
                                rdir = sz_log + "\" + "_PritaLix履歴\" + oldi.ToString
                            Else
                                oldi = -1
                            End If
                        End If

                        ' From here on sz_log is the generation folder, so the copy below writes
                        ' into it instead of the plain destination.
                        sz_from = sz_log + "\" + "_PritaLix履歴\" + start_y.ToString
                        sz_log = sz_from

                    Catch ex As Exception
                        Call myPrintLine(1, "  ※ " + sz_from + "履歴用フォルダの作成に失敗しました。 このフォルダのコピーを中断しました。")
                        nCopyError(idxTarget) += 1
                        FileClose(2, 1) ' このタブのログを閉じてから次のタブへ
                        Continue For
                    End Try

                End If


                'コピー先 ToLog
                sz_to = ""
                ' For restore or compare, the folder read from is the destination. If history is
                ' kept, it is the destination's highest generation instead, for example "\6" when
                ' generations 4, 5 and 6 exist. With no generation at all, the tab is abandoned.
                If nDir = 1 Or bCompare Then '戻し
                    sz_to = stProject2(i).szTo '来歴先
                    If stProject2(i).nrireki > 1 Then '戻すときも来歴があれば、戻し先の履歴

                        sz_from = sz_to + "\" + "_PritaLix履歴"
                        Try
                            Dim start_No As Integer
                            If Directory.Exists(sz_from) Then
                                Dim arr As New ArrayList ' ArrayListの作成
                                getSubfolders(sz_from, arr)
                                arr.Sort()
                                If arr.Count >= 1 Then
                                    start_No = arr(arr.Count - 1).ToString

                                Else
                                    Call myPrintLine(1, "  ※ " + sz_from + "履歴用フォルダ無し。 戻せないのでを中断しました。")

                                    nCopyError(idxTarget) += 1

                                    FileClose(2, 1) ' このタブのログを閉じてから次のタブへ
                                    ' Continue For skips the copy, the summary, the exec.txt line
                                    ' and saveNode for this tab, leaving szMSG(i) empty as cleared
                                    ' above.
                                    Continue For

                                End If
                            Else

                                Call myPrintLine(1, "  ※ " + sz_from + "履歴用フォルダ無し。 戻せないのでを中断しました。")

                                nCopyError(idxTarget) += 1

                                FileClose(2, 1) ' このタブのログを閉じてから次のタブへ
                                Continue For

                            End If

                            sz_to = sz_to + "\" + "_PritaLix履歴\" + start_No.ToString


                        Catch ex As Exception
                            Call myPrintLine(1, "  ※ " + sz_from + "履歴用フォルダ無し。 戻せないのでを中断しました。")
                            nCopyError(idxTarget) += 1
                            FileClose(2, 1) ' このタブのログを閉じてから次のタブへ
                            Continue For
                        End Try

                    End If
                End If
                ' Compare mode uses CopyFolderFileVF, which is given neither the tab index nor
                ' rdir, and compares the tab's source with sz_to.
                If bCompare Then
                    szFrom = stProject2(i).szFrom
                    szTo = sz_to
                    rc = CopyFolderFileVF(stProject2(i).szFrom, sz_to, stProject2(i).fOverwriteNewDate <> 0, stProject2(i).fUnmatchDelete, _
                                        stProject2(i).fAskDel, stProject2(i).bRecycle, stProject2(i).fTimeStamp <> 0, stProject2(i).fVerify, _
                                        stProject2(i).arrTarget, stProject2(i).arrTargetXor)
                ElseIf nDir = 1 Then '戻し

                    szFrom = sz_to '来歴先
                    szTo = sz_log
                    ' The tree view is cleared for this tab and given the folder being read.
                    Me.Invoke(my_dlg_TreeView1_Clear, i, sz_to)

                    ' The restore call passes 0 for the final argument, while the copy call below
                    ' passes the tab's jpeg setting.
                    rc = CopyFolderFile(i, nDir, sz_to, sz_log, stProject2(i).fOverwriteNewDate <> 0, stProject2(i).fUnmatchDelete, _
                                        stProject2(i).fAskDel, _
                                        stProject2(i).bRecycle, _
                                        stProject2(i).rmode, _
                                        rdir, _
                                        stProject2(i).fTimeStamp <> 0, stProject2(i).fVerify, _
                                        stProject2(i).arrTarget, stProject2(i).arrTargetXor, 0, 0)
                Else

                    szFrom = stProject2(i).szFrom
                    szTo = sz_log

                    Me.Invoke(my_dlg_TreeView1_Clear, i, stProject2(i).szFrom)

                    rc = CopyFolderFile(i, nDir, stProject2(i).szFrom, sz_log, stProject2(i).fOverwriteNewDate <> 0, stProject2(i).fUnmatchDelete, _
                                        stProject2(i).fAskDel, _
                                        stProject2(i).bRecycle, _
                                        stProject2(i).rmode, _
                                        rdir, _
                                        stProject2(i).fTimeStamp <> 0, stProject2(i).fVerify, _
                                        stProject2(i).arrTarget, stProject2(i).arrTargetXor, 0, stProject2(i).jpeg)
                End If

                ' Both log files are closed before the summary, so file number 1 is free to be
                ' reopened for exec.txt.
                Cmn_GetDate(d_end)
                FileClose(2)

                FileClose(1)
            Catch ex As Exception
                ' d_end is still taken on an exception, so the NG message shows a real end time.
                ' rc -1 forces the NG branch.
                Cmn_GetDate(d_end)
                rc = -1
                FileClose(2, 1) ' このタブのログを閉じてから次のタブへ
            End Try

            Me.Invoke(my_dlg_TextBox6_Text, "")
            ' OK requires rc 0 and zero copy, verify and delete errors; anything else is reported
            ' as interrupted or NG.
            If rc = 0 And nCopyError(i) = 0 And nVError(i) = 0 And nDeleteError(i) = 0 Then
                szMSG(i) = "☆OK " + Format(d_start.hour, "00") + ":" + Format(d_start.minute, "00") + ":" + Format(d_start.second, "00") + "～" + Format(d_end.hour, "00") + ":" + Format(d_end.minute, "00") + ":" + Format(d_end.second, "00") + " " + Cmn_GetPastTimeSecond(d_start, d_end).ToString + "秒　コピー = " + ncopyall(i).ToString + "　削除 = " + ndeleteall(i).ToString + "　フォルダ削除 = " + ndeldirs(i).ToString

            Else
                ' rc -999 means the run was interrupted. The message is shown at once, and Exit
                ' For stops the remaining tabs, skipping exec.txt and saveNode for this tab and
                ' the rest.
                If rc = -999 Then
                    szMSG(i) = "※中断 " + Format(d_start.hour, "00") + ":" + Format(d_start.minute, "00") + ":" + Format(d_start.second, "00") + "～" + Format(d_end.hour, "00") + ":" + Format(d_end.minute, "00") + ":" + Format(d_end.second, "00") + " " + Cmn_GetPastTimeSecond(d_start, d_end).ToString + "秒　コピー = " + ncopyall(i).ToString + "　削除 = " + ndeleteall(i).ToString + "　フォルダ削除 = " + ndeldirs(i).ToString + "　ログをチェックしてください"
                    Me.Invoke(my_dlg_TextBox6_Text, szMSG(i))

                    Exit For
                Else
                    szMSG(i) = "※NG " + Format(d_start.hour, "00") + ":" + Format(d_start.minute, "00") + ":" + Format(d_start.second, "00") + "～" + Format(d_end.hour, "00") + ":" + Format(d_end.minute, "00") + ":" + Format(d_end.second, "00") + " " + Cmn_GetPastTimeSecond(d_start, d_end).ToString + "秒　コピー = " + ncopyall(i).ToString + "　削除 = " + ndeleteall(i).ToString + "　フォルダ削除 = " + ndeldirs(i).ToString + "　ログをチェックしてください"
                End If
            End If

            Try
                FileOpen(1, myPath & "\log\exec.txt", OpenMode.Output)

                Dim nSecond As Integer
                Dim szTime As String
                Dim n_h As Integer

                ' nSecond 45 gives "45s" and 125 gives " 2m5s". With 3725, n_h is 62 and n_k is 1,
                ' giving " 1h02m".
                nSecond = Cmn_GetPastTimeSecond(d_start, d_end)
                szTime = " "
                If nSecond >= 60 Then
                    n_h = nSecond \ 60
                    If n_h >= 60 Then
                        Dim n_k As Integer
                        n_k = n_h \ 60
                        szTime = szTime + n_k.ToString + "h" + (n_h - n_k * 60).ToString("00") + "m"

                    Else
                        szTime = szTime + n_h.ToString + "m" + (nSecond Mod 60).ToString + "s"

                    End If
                Else
                    szTime = nSecond.ToString + "s"

                End If

                ' Writes one line with the two folders actually used, the start and end as hours
                ' and minutes, and the elapsed text.
                Call myPrintLine(1, szFrom + " -> " + szTo + " " + d_start.hour.ToString("00") + ":" + d_start.minute.ToString("00") + "-" + d_end.hour.ToString("00") + ":" + d_end.minute.ToString("00") + "  " + szTime)
                FileClose(1)

            Catch ex As Exception

            End Try

            Me.Invoke(my_dlg_TextBox7_Text, szMSG(i))
            ' saveNode(i) runs only for tabs that reached the end of the loop body.
            saveNode(i)
        Next

        ' Reached after every tab or after Exit For. It restores the button caption and re-enables
        ' Button6.
        factivate = False
        Me.Invoke(my_dlg_Button5, "コピー開始")
        Me.Invoke(my_dlg_Button6_Enabled, True)

        ' Enables Timer1 again when a schedule type is set and this run was timer-driven.
        If nLoopType <> 0 And bTimer = True Then
            Me.Invoke(my_dlg_Timer1_Enabled, True)
        End If

        Return 0

    End Function
    ''' <summary>
    ''' Disables the tab control for the whole run so the user cannot switch tabs while CopyAllTabs
    ''' selects them itself. It re-enables the control and clears bThread afterwards.
    ''' </summary>
    Private Sub BackgroundWorker2_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker2.DoWork
        Dim bw2 As System.ComponentModel.BackgroundWorker
        bw2 = CType(sender, System.ComponentModel.BackgroundWorker)

        Me.Invoke(my_dlg_TabControl1_Enabled, False)

        e.Result = CopyAllTabs(bw2, e)

        Me.Invoke(my_dlg_TabControl1_Enabled, True)
        bThread = False
    End Sub
    Private Sub backgroundworker2_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker2.RunWorkerCompleted
        If e.Error Is Nothing Then
            If e.Cancelled Then
            End If
        End If
    End Sub


    ''' <summary>
    ''' PrintLine errors are swallowed, so logging to a file number whose FileOpen failed or that is
    ''' already closed never aborts a copy.
    ''' </summary>
    Private Sub myPrintLine(fn As Integer, msg As String)
        Try
            PrintLine(fn, msg)
        Catch ex As Exception

        End Try
    End Sub


End Class
