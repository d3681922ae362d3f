' Event handlers for the main form, where each tab edits one copy entry (source folder,
' destination folder, options, filter and schedule) held in stProject2 at the same index as its
' tab. Leaving a tab writes the controls back through saveTab, and selecting a tab reloads them
' through showProject. saveProject merges the tab entries with the stored stProject list before
' the settings file is written. The btabDelete flag stops the selection events from saving or
' loading while a tab is being removed. Timer1 drives the weekday or date schedule: it either
' shows the next slot on Button5 or starts ControlCopy(True).
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "変数"

    '

#End Region

#Region "TAB"

    ''' <summary>
    ''' Removes the selected tab only while more than one tab remains. It shifts later stProject2
    ''' entries down one place so tab index and entry index stay aligned; deleting tab 1 of 3 copies
    ''' entry 2 into 1 and entry 3 into 2. btabDelete stays True across the removal and reselection,
    ''' so the Deselecting and SelectedIndexChanged handlers neither save the removed tab's controls
    ''' into the shifted slot nor reload halfway; showProject(0) is then called directly.
    ''' </summary>
    Private Sub Button7_Click_1(sender As Object, e As EventArgs) Handles Button7.Click
        Dim i, n As Integer

        n = TabControl1.TabPages.Count
        If n > 1 Then
            n = TabControl1.SelectedIndex
            If n >= 0 Then
                btabDelete = True

                TabControl1.Controls.RemoveAt(n)
                ' The copy runs up to i + 1 = LOGS - 1, so the last slot keeps its previous value.
                For i = n To LOGS - 2
                    stProject2(i) = stProject2(i + 1)
                Next
                TabControl1.SelectedIndex = 0
                showProject(0)

                btabDelete = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the newly selected entry into the controls, unless no tab is selected or a deletion is
    ''' in progress.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
        Dim idx As Integer

        idx = TabControl1.SelectedIndex
        If idx < 0 Or btabDelete Then
            Exit Sub
        End If

        showProject(idx)
    End Sub

    ''' <summary>
    ''' Runs before the selection moves, while SelectedIndex still names the tab being left, so its
    ''' controls are saved before showProject overwrites them.
    ''' </summary>
    Private Sub TabControl1_Deselecting(sender As Object, e As EventArgs) Handles TabControl1.Deselecting
        Dim idx As Integer

        idx = TabControl1.SelectedIndex
        If idx < 0 Or btabDelete Then
            Exit Sub
        End If

        saveTab(idx)
    End Sub

    ''' <summary>
    ''' Copies the edit controls into stProject2(idx). A negative idx means the current tab. Nothing
    ''' is saved when no tab is selected or either folder box is empty, so such an entry keeps its
    ''' earlier values.
    ''' </summary>
    Private Sub saveTab(idx As Integer)
        Dim szEntry As String
        Dim arFilter As ArrayList
        Dim szFilter As String

        If idx < 0 Then
            idx = TabControl1.SelectedIndex
            If idx < 0 Then
                Exit Sub
            End If
        End If

        If TextBox1.Text.Length = 0 Or TextBox2.Text.Length = 0 Then
            Exit Sub
        End If

        stProject2(idx).name = cmn_SanitizeLine(TextBox3.Text)
        stProject2(idx).szFrom = TextBox1.Text
        stProject2(idx).szTo = TextBox2.Text

        ' Options are stored as the integers 1 and 0 rather than as Booleans.
        If (CheckBox1.Checked) Then
            stProject2(idx).fOverwriteNewDate = 1
        Else
            stProject2(idx).fOverwriteNewDate = 0
        End If

        If (CheckBox2.Checked) Then
            stProject2(idx).fUnmatchDelete = 1
        Else
            stProject2(idx).fUnmatchDelete = 0
        End If

        If (CheckBox6.Checked) Then
            stProject2(idx).fAskDel = 1
        Else
            stProject2(idx).fAskDel = 0
        End If

        If (CheckBox7.Checked) Then
            stProject2(idx).bRecycle = 1
        Else
            stProject2(idx).bRecycle = 0
        End If

        If (CheckBox3.Checked) Then ' バックアップ時にタイムスタンプを押す
            stProject2(idx).fTimeStamp = 1
        Else
            stProject2(idx).fTimeStamp = 0
        End If

        If (CheckBox4.Checked) Then ' コピー検証を行う
            stProject2(idx).fVerify = 1
        Else
            stProject2(idx).fVerify = 0
        End If

        Try
            ' Val reads a leading number and gives 0 for text that does not start with one ("5x"
            ' gives 5, "abc" gives 0). The fallback of 1 applies only if the conversion throws.
            stProject2(idx).nrireki = Val(TextBox4.Text)
        Catch ex As Exception
            stProject2(idx).nrireki = 1
        End Try

        If (CheckBox9.Checked) Then ' 履歴モード
            stProject2(idx).rmode = 1
        Else
            stProject2(idx).rmode = 0
        End If

        ' Clamped to the range 0 to 300.
        stProject2(idx).zip = cmn_CInt(NumericUpDown1.Value)
        If stProject2(idx).zip > 300 Then
            stProject2(idx).zip = 300
        End If
        If stProject2(idx).zip < 0 Then
            stProject2(idx).zip = 0
        End If

        ' Values above 3000 become 3000, and anything under 100 becomes 0 rather than 100: 50 is
        ' stored as 0, while 150 stays 150.
        stProject2(idx).jpeg = cmn_CInt(NumericUpDown2.Value)
        If stProject2(idx).jpeg > 3000 Then
            stProject2(idx).jpeg = 3000
        End If
        If stProject2(idx).jpeg < 100 Then
            stProject2(idx).jpeg = 0
        End If

        ' Full-width commas are turned into ASCII commas so either separator works. Each trimmed,
        ' non-empty item goes to arrTarget, or, when it starts with /, goes without the slash to
        ' arrTargetXor. For example, "*.txt, /tmp" gives arrTarget {*.txt} and arrTargetXor {tmp},
        ' and a lone / is dropped.
        szFilter = TextBox9.Text.Replace("，", ",")
        arFilter = New ArrayList
        Cmn_GetStringCSV_STRING(szFilter, ",", arFilter)
        ' Both lists are cleared so each save rebuilds them instead of appending.
        stProject2(idx).arrTarget.Clear()
        stProject2(idx).arrTargetXor.Clear()
        For Each szEntry In arFilter
            szEntry = szEntry.Trim(" "c)
            If szEntry.Length > 0 Then
                If Microsoft.VisualBasic.Left(szEntry, 1) = "/" Then
                    szEntry = Mid(szEntry, 2)
                    If szEntry.Length > 0 Then
                        stProject2(idx).arrTargetXor.Add(szEntry)
                    End If
                Else
                    stProject2(idx).arrTarget.Add(szEntry)
                End If
            End If
        Next

        ' The schedule is stored as the raw flag strings that Button8, Button9 and Button11 put
        ' into the "a" text boxes.
        stProject2(idx).fLoopType = ComboBox1.SelectedIndex
        stProject2(idx).fLoopWeek = TextBox5a.Text
        stProject2(idx).fLoopTime = TextBox8a.Text
        stProject2(idx).fLoopDay = TextBox10a.Text

    End Sub

    ''' <summary>
    ''' Builds the list for the settings file. First come all tab entries with both folders set, in
    ''' tab order, then the other stProject entries with both folders set. When
    ''' checkBackupProjectEntry finds a tab entry in stProject, the stored copy's szFrom is blanked,
    ''' so the second pass skips it and it appears once, at its tab position. nProjects becomes the
    ''' merged count, and stProject is overwritten with st before INITextIO_Write.
    ''' </summary>
    Private Sub saveProject()
        Dim i, idx As Integer
        Dim nori As Integer
        ' An upper bound of LOGS gives indexes 0 to LOGS. Only 0 to LOGS - 1 are copied back.
        Dim st(LOGS) As ST_PROJECT

        ' st starts as initialised entries, so the unused tail slots are blank after the copy
        ' back.
        nori = 0
        For i = 0 To LOGS - 1
            st(i).init()
        Next

        For i = 0 To TabControl1.TabPages.Count - 1
            'stProject()に登録済みの時
            If stProject2(i).szFrom.Length = 0 Or stProject2(i).szTo.Length = 0 Then
                Continue For
            Else
                idx = checkBackupProjectEntry(stProject2(i))
                If idx >= 0 Then
                    st(nori) = stProject2(i)
                    nori = nori + 1
                    stProject(idx).szFrom = ""
                Else
                    st(nori) = stProject2(i)
                    nori = nori + 1
                End If
            End If
        Next

        For i = 0 To LOGS - 1
            If stProject(i).szFrom.Length = 0 Or stProject(i).szTo.Length = 0 Then
                Continue For
            Else
                st(nori) = stProject(i)
                nori = nori + 1
                ' Stops at LOGS entries in total.
                If nori >= LOGS Then
                    Exit For
                End If
            End If
        Next

        nProjects = nori
        For i = 0 To LOGS - 1
            stProject(i) = st(i)
        Next

        Call INITextIO_Write()
    End Sub


    ''' <summary>
    ''' Keeps the tab caption in step with the name box as the user types. A name that sanitizes to
    ''' empty shows a placeholder caption on the tab, while the entry stores the empty string.
    ''' </summary>
    Private Sub TextBox3_TextChanged(sender As Object, e As EventArgs) Handles TextBox3.TextChanged
        Dim idx As Integer
        Dim x As String
        idx = TabControl1.SelectedIndex
        If idx < 0 Then
            Return
        End If
        x = cmn_SanitizeLine(TextBox3.Text)
        If x.Length = 0 Then
            TabControl1.TabPages(idx).Text = "無題"
        Else
            TabControl1.TabPages(idx).Text = x
        End If
        stProject2(idx).name = x
    End Sub

    ''' <summary>
    ''' Opens today's log for the selected tab through the shell, then exec.txt. The name is "log"
    ''' plus two-digit month and day, an underscore and the tab index: month 3, day 5, tab 2 gives
    ''' log0305_2.txt. A missing first file throws into the empty Catch, and then the second file is
    ''' not opened either.
    ''' </summary>
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        Dim idx As Integer
        Dim sttmp As ST_DATE

        idx = TabControl1.SelectedIndex
        If idx < 0 Or nProjects = 0 Then
            Exit Sub
        End If

        Call Cmn_GetDate(sttmp)
        Try
            System.Diagnostics.Process.Start(myPath + "\log\log" + sttmp.month.ToString("00") + sttmp.day.ToString("00") + "_" + idx.ToString + ".txt")
            System.Diagnostics.Process.Start(myPath + "\log\exec.txt")
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "ボタンイベント"
    ''' <summary>
    ''' The folder dialog starts at the current source path and writes the chosen folder back;
    ''' Button2 does the same for the destination box.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim fbd As New FolderBrowserDialog()

        fbd.Description = "フォルダを指定してください。"
        fbd.RootFolder = Environment.SpecialFolder.Desktop
        fbd.SelectedPath = TextBox1.Text
        fbd.ShowNewFolderButton = True

        If fbd.ShowDialog(Me) = DialogResult.OK Then
            TextBox1.Text = fbd.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Toggles nDir between 0 and 1. The dir label shows a black down arrow for 0 and a red up
    ''' arrow for 1; Button4 and Form1_Load reset it to 0.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If nDir = 0 Then
            nDir = 1
        Else
            nDir = 0
        End If

        If nDir = 0 Then
            dir.Text = "↓"
            dir.ForeColor = Color.Black
        Else
            dir.Text = "↑"
            dir.ForeColor = Color.Red
        End If
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim fbd As New FolderBrowserDialog()

        fbd.Description = "フォルダを指定してください。"
        fbd.RootFolder = Environment.SpecialFolder.Desktop
        fbd.SelectedPath = TextBox2.Text
        fbd.ShowNewFolderButton = True

        If fbd.ShowDialog(Me) = DialogResult.OK Then
            TextBox2.Text = fbd.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Does nothing while factivate is set. The current tab and the merged list are saved first, so
    ''' the dialog sees current entries. Form2a fills binc with 1 for each chosen stProject index
    ''' and returns a count; zero or less cancels. stProject is rebuilt with the chosen entries
    ''' first, then the rest, each group in its original order. With five entries and binc
    ''' 0,1,0,1,0, the new order is 1,3,0,2,4.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Dim frm As New Form2a
        Dim n As Integer
        Dim binc(LOGS) As Integer
        Dim i, j As Integer
        Dim sttmp(LOGS) As ST_PROJECT

        If factivate Then
            Exit Sub
        End If

        ' 現在のファイルを保存
        Call saveTab(TabControl1.SelectedIndex)
        Call saveProject()

        n = frm.CreateRirekiDlg(Me, binc)
        If n <= 0 Then
            Exit Sub
        End If

        ' The snapshot is needed because stProject is overwritten while it is being read; every
        ' szMSG slot is cleared as well.
        For i = 0 To LOGS - 1
            sttmp(i).copy(stProject(i))
            szMSG(i) = ""
        Next

        If n > 30 Then
            n = 30
        End If

        'PROJECT要素を張り替える
        j = 0
        For i = 0 To nProjects - 1
            If binc(i) = 1 Then
                stProject(j).copy(sttmp(i))
                j = j + 1
            End If
        Next

        'PROJECT要素を張り替える
        For i = 0 To nProjects - 1
            If binc(i) = 1 Then
                Continue For
            End If
            stProject(j) = sttmp(i)
            j = j + 1
        Next

        ' The count, capped at 30, becomes the number of tabs, filled from the first entries of
        ' the reordered list.
        nZenLists = n
        Call resetProject()

        For i = 0 To nZenLists - 1
            stProject2(i) = stProject(i)
        Next

        resetTab()
        showProject(0)
        nDir = 0
        dir.Text = "↓"
    End Sub

    ''' <summary>
    ''' Timestamping is offered only while CheckBox1 is on, and turning CheckBox1 off also unchecks
    ''' CheckBox3.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked Then
            CheckBox3.Enabled = True
        Else
            CheckBox3.Checked = False
            CheckBox3.Enabled = False
        End If
    End Sub


    ''' <summary>
    ''' Manual start; a run started by Timer1_Tick passes True instead.
    ''' </summary>
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        ControlCopy(False)
    End Sub

    ''' <summary>
    ''' Unlike CheckBox3, CheckBox6 keeps its checked state while disabled, so saveTab still stores
    ''' whatever state it has.
    ''' </summary>
    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged
        If CheckBox2.Checked Then
            CheckBox6.Enabled = True
        Else
            CheckBox6.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Looks for the history folder directly under the destination. One trailing backslash is
    ''' removed first, so D:\bk\ and D:\bk both lead to the same folder.
    ''' </summary>
    Private Sub Button15_Click(sender As Object, e As EventArgs) Handles Button15.Click
        Dim sz As String

        sz = TextBox2.Text

        Dim szdir As String
        Try
            If Microsoft.VisualBasic.Right(sz, 1) = "\" Then
                szdir = Microsoft.VisualBasic.Left(sz, Len(sz) - 1) + "\" + "_PritaLix履歴"
            Else
                szdir = sz + "\" + "_PritaLix履歴"
            End If
        Catch ex As Exception
            Exit Sub
        End Try

        If Directory.Exists(szdir) = False Then
            System.Windows.Forms.MessageBox.Show("対象フォルダは存在しません。", Me.Text,
            System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim arrDir As New ArrayList
        Call getSubfolders(szdir, arrDir)
        ' Subfolders are sorted by name before Form8 lists them; both a missing folder and an
        ' empty one show the same warning.
        arrDir.Sort()
        If arrDir.Count = 0 Then
            System.Windows.Forms.MessageBox.Show("対象フォルダは存在しません。", Me.Text,
            System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim frm As New Form8
        Call frm.CreateDlg(Me, szdir, arrDir)
    End Sub

#End Region

#Region "初期化／終了"

    ''' <summary>
    ''' While a copy runs, the warning is shown and the close is cancelled, but the saves below
    ''' still run. nZenLists is recounted as the tabs with both folders set. These are the entries
    ''' saveProject placed first in stProject, so Form1_Load can rebuild the same tabs from the
    ''' start of that list.
    ''' </summary>
    Private Sub Form1_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim i As Integer

        If factivate Then
            System.Windows.Forms.MessageBox.Show("処理中です。中断してから終了してください。", Me.Text,
            System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            e.Cancel = True
        End If

        ' 現在のファイルを保存
        Call saveTab(TabControl1.SelectedIndex)
        Call saveProject()

        ' タブを集計
        nZenLists = 0
        For i = 0 To TabControl1.TabPages.Count - 1
            If stProject2(i).szFrom.Length = 0 Or stProject2(i).szTo.Length = 0 Then
                Continue For
            End If
            nZenLists = nZenLists + 1
        Next

        ' env.iniを上書き
        Call INITextIO_EnvWrite()

    End Sub

    ''' <summary>
    ''' A single command-line argument is read as a log number. If conversion fails, the Catch
    ''' leaves logNo unchanged, and a positive number is shown in the window title.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim i As Integer
        myPath = My.Application.Info.DirectoryPath


        Dim cmds As String() = Environment.GetCommandLineArgs()
        Try
            If cmds.Length = 2 Then

                ' 引数のログ番号を取得
                logNo = cmn_CInt(cmds(1))
            End If
        Catch ex As Exception
        End Try

        If logNo > 0 Then
            Text = Text + " (Log" + logNo.ToString + ".ini使用)"
        End If
        '実行モード
        ComboBox1.Items.Add("即実行")
        ComboBox1.Items.Add("曜日バッチ処理")
        ComboBox1.Items.Add("日付バッチ処理")

        Call INITextIO_Read()
        Call INITextIO_EnvRead(myPath)


        Call resetProject()

        ' An out-of-range tab count falls back to a single tab: 5 with nProjects 3 gives 1, not 3.
        If nZenLists > nProjects Or nZenLists <= 0 Then
            nZenLists = 1
        End If

        For i = 0 To nZenLists - 1
            stProject2(i) = stProject(i)
        Next

        Call resetTab()
        showProject(0)

        Call resetListView()

        ' When nTreeView is 0, TextBox6 takes TextBox7's width, Button13 is shown and the client
        ' area narrows to Label9's width.
        If nTreeView = 0 Then

            ' リストビュー使用
            TextBox6.Width = TextBox7.Width
            Button13.Visible = True

            Me.ClientSize = New System.Drawing.Size(Label9.Width, Me.ClientSize.Height)

        Else

            Button13.Visible = False
        End If


        nDir = 0
        dir.Text = "↓"
        BackgroundWorker1.RunWorkerAsync()

    End Sub

    ''' <summary>
    ''' Disables each control directly on the form whose Tag is "1" and remembers them; controls
    ''' nested in containers are not scanned. binitControls makes repeat calls do nothing until
    ''' enableControls has run, so the first list is kept.
    ''' </summary>
    Private Sub disableControls()
        Dim con As Control
        If binitControls = True Then
            Exit Sub
        End If
        binitControls = True

        arrControls = New ArrayList
        arrControls.Clear()

        For Each con In Me.Controls
            If con.Tag = "1" Then
                arrControls.Add(con)
                con.Enabled = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Re-enables exactly the remembered controls, and only after disableControls has run.
    ''' </summary>
    Private Sub enableControls()
        Dim con As Control

        If binitControls = False Then
            Exit Sub
        End If

        For Each con In arrControls
            con.Enabled = True
        Next
        binitControls = False
    End Sub
#End Region

#Region "タスクトレイ"
    ''' <summary>
    ''' Uses the form-level schedule (nLoopType, szLoopTime, szLoopWeek, szLoopDay), not the tab
    ''' entry. It exits unless the type is 1 or 2 and both the hour set and the weekday or day set
    ''' are non-empty. bTimeUp ends True when now is not a set slot or when this day and hour
    ''' already ran. In that case the next slot is shown on Button5 and the tick returns; otherwise
    ''' a run starts.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Dim stdTime As ST_DATE
        Dim bTimeUp As Boolean
        Dim n As Integer
        Dim st As ST_PROJECT

        st = New ST_PROJECT
        st.fLoopTime = szLoopTime
        st.fLoopWeek = szLoopWeek
        st.fLoopDay = szLoopDay

        Select Case nLoopType
            Case 1 ' 曜日
                If st.isSetTime() = False Or st.isSetWeek() = False Then
                    Exit Sub
                End If
            Case 2 ' 日付
                If st.isSetTime() = False Or st.isSetDay() = False Then
                    Exit Sub
                End If
            Case Else
                Exit Sub
        End Select

        '現在日付を確認
        Call Cmn_GetDate(stdTime)
        bTimeUp = False
        Select Case nLoopType
            Case 1 ' 曜日
                ' Slot indexes are 0-based, so weekday and day-of-month are reduced by one, while
                ' the hour is passed as is (0 to 23).
                If st.isSetWeek(stdTime.week - 1) = False Then
                    bTimeUp = True
                End If

                If st.isSetTime(stdTime.hour) = False Then
                    bTimeUp = True
                End If

                ' Only day-of-month and hour are compared with the last run, so a run at this hour
                ' on this day counts as done.
                If stdTimeLoop.day = stdTime.day And stdTimeLoop.hour = stdTime.hour Then
                    bTimeUp = True
                End If

            Case 2 ' 日付
                If st.isSetDay(stdTime.day - 1) = False Then
                    bTimeUp = True
                End If

                If st.isSetTime(stdTime.hour) = False Then
                    bTimeUp = True
                End If

                If stdTimeLoop.day = stdTime.day And stdTimeLoop.hour = stdTime.hour Then
                    ' Moves the search below past the current hour, because the date search tests
                    ' its starting hour before advancing.
                    stdTime.hour += 1
                    bTimeUp = True
                End If

            Case Else
                Exit Sub
        End Select

        If bTimeUp = True Then
            Call disableControls()

            n = 0
            Select Case nLoopType
                Case 1

                    ' Steps one hour at a time from the next hour, rolling to the next day at hour
                    ' 24, until both weekday and hour are set. The search gives up after 201
                    ' steps, a little over eight days.
                    Do

                        stdTime.hour += 1
                        If stdTime.hour = 24 Then
                            stdTime.hour = 0
                            Call Cmn_GetForeDay(stdTime, 1)
                            Call Cmn_GetWarekiData(stdTime)
                        End If

                        bTimeUp = True
                        If st.isSetWeek(stdTime.week - 1) = False Then
                            bTimeUp = False
                        End If

                        If st.isSetTime(stdTime.hour) = False Then
                            bTimeUp = False
                        End If

                        If bTimeUp = True Then
                            Button5.Text = "次回 " + stdTime.month.ToString + "月" + stdTime.day.ToString + "日(" + Cmn_GetWeekSpellKanji(stdTime.week) + ") " + stdTime.hour.ToString + "時"
                            Exit Sub
                        End If

                        n += 1
                        If n > 200 Then
                            Exit Do
                        End If
                    Loop


                Case 2 ' 日付

                    ' Each outer pass covers one day: a day not in the set moves on to the next
                    ' day at hour 0, and a set day tries hours from the current one upward.
                    ' Example: at 22:00 on day 10 with days {10,12} and hour {8}, hours 22 and 23
                    ' fail, day 11 is skipped, and day 12 at 8 is shown. The search stops after
                    ' 365 passes.
                    Do
                        n += 1
                        If n > 365 Then
                            Exit Do
                        End If

                        If st.isSetDay(stdTime.day - 1) = False Then
                            Call Cmn_GetForeDay(stdTime, 1)
                            Call Cmn_GetWarekiData(stdTime)
                            stdTime.hour = 0
                            Continue Do
                        End If

                        Dim i As Integer
                        ' Scans the rest of the current day. Reaching hour 24 moves to the next
                        ' day and restarts the outer loop.
                        For i = 0 To 23

                            If stdTime.hour = 24 Then
                                stdTime.hour = 0
                                Call Cmn_GetForeDay(stdTime, 1)
                                Call Cmn_GetWarekiData(stdTime)
                                Continue Do
                            End If

                            If st.isSetTime(stdTime.hour) = True Then
                                Button5.Text = "次回 " + stdTime.month.ToString + "月" + stdTime.day.ToString + "日(" + Cmn_GetWeekSpellKanji(stdTime.week) + ") " + stdTime.hour.ToString + "時"
                                Exit Sub
                            End If
                            stdTime.hour += 1
                        Next
                    Loop

            End Select


            ' Reached only when neither search found a slot within its limit.
            Button5.Text = "待機中"
            Exit Sub
        End If

        ' Due: controls come back, the timer stops, and the run is recorded so a later tick in the
        ' same hour shows the next slot instead.
        Call enableControls()
        Timer1.Enabled = False

        stdTimeLoop = stdTime
        Call ControlCopy(True)
    End Sub


    ''' <summary>
    ''' Brings the window back from the tray and hides the tray icon, reversing Form1_Resize.
    ''' </summary>
    Private Sub exitTasktray()
        ' Under Mono, showing the minimized window raises Resize while it still reads as minimized,
        ' and Form1_Resize would hide it again; so it is not heard until the window is restored.
        RemoveHandler Me.Resize, AddressOf Form1_Resize
        Me.Visible = True

        If Me.WindowState = FormWindowState.Minimized Then
            Me.WindowState = FormWindowState.Normal
        End If
        AddHandler Me.Resize, AddressOf Form1_Resize
        Me.Activate()

        NotifyIcon1.Visible = False
    End Sub

    Private Sub NotifyIcon1_DoubleClick(sender As Object, e As EventArgs) Handles NotifyIcon1.DoubleClick
        Call exitTasktray()
    End Sub

    Private Sub ToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem2.Click
        Call exitTasktray()
    End Sub

    ''' <summary>
    ''' Minimizing hides the window and shows the tray icon with ContextMenuStrip1 as its menu.
    ''' </summary>
    Private Sub Form1_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If Me.WindowState = FormWindowState.Minimized Then
            Me.Visible = False
            NotifyIcon1.Visible = True
            NotifyIcon1.ContextMenuStrip = ContextMenuStrip1
        End If
    End Sub

    ''' <summary>
    ''' Tray exit refuses while factivate is set and asks for confirmation; Me.Close then runs
    ''' Form1_FormClosing, which saves the settings.
    ''' </summary>
    Private Sub ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem1.Click
        If factivate Then
            System.Windows.Forms.MessageBox.Show("処理中です。中断してから終了してください。", Me.Text,
            System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If System.Windows.Forms.MessageBox.Show("File Transporterを終了してよろしいですか？", Me.Text,
         System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) = DialogResult.Yes Then

            'アプリケーションの終了
            ' Under Mono, the application does not end while the tray icon is still shown.
            NotifyIcon1.Visible = False
            Me.Close()
        End If
    End Sub


#End Region

#Region "テキストへのドラッグドロップ"

    ''' <summary>
    ''' Only the first dropped item is used, and only if it is an existing folder, so dropped files
    ''' leave the box unchanged.
    ''' </summary>
    Private Sub TextBox1_DragDrop(sender As Object, e As DragEventArgs) Handles TextBox1.DragDrop
        Dim fileName() As String
        fileName = CType(e.Data.GetData(DataFormats.FileDrop, False),
                System.String())

        If System.IO.Directory.Exists(fileName(0)) Then
            TextBox1.Text = fileName(0)
        End If

    End Sub

    ''' <summary>
    ''' Any file drop is accepted as a copy; the folder check happens on drop.
    ''' </summary>
    Private Sub TextBox1_DragEnter(sender As Object, e As DragEventArgs) Handles TextBox1.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub TextBox2_DragDrop(sender As Object, e As DragEventArgs) Handles TextBox2.DragDrop
        Dim fileName() As String
        fileName = CType(e.Data.GetData(DataFormats.FileDrop, False),
                System.String())

        If System.IO.Directory.Exists(fileName(0)) Then
            TextBox2.Text = fileName(0)
        End If

    End Sub

    Private Sub TextBox2_DragEnter(sender As Object, e As DragEventArgs) Handles TextBox2.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The Form5 result is read as one "0" or "1" character per weekday, positions 1 to 7. The
    ''' visible box lists the names of the set days with a trailing comma, so "0100100" names days 2
    ''' and 5.
    ''' </summary>
    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        Dim sz As String
        Dim i As Integer
        Dim frm As New Form5

        TextBox5a.Text = frm.CreateDlg(Me, TextBox5a.Text)
        sz = ""
        For i = 1 To 7
            If Mid(TextBox5a.Text, i, 1) = "1" Then
                sz = sz + Cmn_GetWeekSpellKanji(i) + ","
            End If
        Next
        TextBox5.Text = sz
    End Sub

    ''' <summary>
    ''' Position i stands for hour i - 1, shown with two digits, so positions 1 and 14 give
    ''' "00,13,".
    ''' </summary>
    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click
        Dim sz As String
        Dim i As Integer
        Dim frm As New Form6

        TextBox8a.Text = frm.CreateDlg(Me, TextBox8a.Text)
        sz = ""
        For i = 1 To 24
            If Mid(TextBox8a.Text, i, 1) = "1" Then
                sz = sz + (i - 1).ToString("00") + ","
            End If
        Next
        TextBox8.Text = sz
    End Sub

    ''' <summary>
    ''' Position i stands for day i, so positions 1 and 15 give "1,15,".
    ''' </summary>
    Private Sub Button11_Click(sender As Object, e As EventArgs) Handles Button11.Click
        Dim sz As String
        Dim i As Integer
        Dim frm As New Form7

        TextBox10a.Text = frm.CreateDlg(Me, TextBox10a.Text)
        sz = ""
        For i = 1 To 31
            If Mid(TextBox10a.Text, i, 1) = "1" Then
                sz = sz + i.ToString + ","
            End If
        Next
        TextBox10.Text = sz
    End Sub

    Private Sub Button10_Click(sender As Object, e As EventArgs) Handles Button10.Click
        Dim sz As String

        ' The help file is expected next to the executable and opened through its shell
        ' association.
        sz = My.Application.Info.DirectoryPath + "\pritalix.chm"
        ' hh.exe "ファイル名.chm" と実行したことと同様
        System.Diagnostics.Process.Start(sz)

    End Sub

    ''' <summary>
    ''' Designer components are disposed only on an explicit dispose, and the base Dispose runs even
    ''' if that throws.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
