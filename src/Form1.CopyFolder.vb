' Mirrors folders by copying each file from a source folder to a destination folder, optionally
' deleting destination files and subfolders that the source lacks, then recursing into source
' subfolders. The other members drive the form around that copy: ControlCopy starts
' BackgroundWorker2 or raises an interrupt request, showProject loads one stProject2 entry into
' the controls, and resetListView, resetTab and TabControl1_DoubleClick rebuild or extend the list
' and tabs. The copy routine shares form-level state: factivate and bWaiting for interruption,
' idxTarget to index the per-target counters, and nLevel for tree depth. Runtime errors are not
' thrown. An On Error handler sets bVerror and resumes at the next statement, so each risky call
' is followed by a bVerror check.
Imports System.IO
Imports System.Math
Imports System.IO.Compression
Imports System.ComponentModel
Imports Microsoft.VisualBasic.FileIO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns 0 even when a folder cannot be created or listed; those failures are only counted in
    ''' nCopyError, and the parent then continues with its siblings. It returns -999 when the user
    ''' interrupts and -1 when a subfolder listing fails. Any nonzero result from a recursive call
    ''' is returned at once, so it unwinds the whole tree. bRecycle, tested throughout, is a form
    ''' field and is separate from the frecycle argument, which only chooses recycle-bin deletion.
    ''' </summary>
    Private Function CopyFolderFile(ByVal tab As Integer, ByVal dir As Integer, ByVal frompath As String, ByVal topath As String, ByVal foverupdate As Boolean, ByVal fdelete As Integer, ByVal fdelask As Integer, ByVal frecycle As Integer, ByVal rmode As Integer, ByVal rmodePath As String, ByVal ftimestamp As Boolean, ByVal fverify As Integer, ByVal arrExt As ArrayList, ByVal arrExtXor As ArrayList, ByVal zip As Integer, ByVal jpeg As Integer) As Integer

        ' *********************************
        ' *** / 下の階層へ再帰処理体
        ' ****************
        ' 関数名：CopyFolderFile
        ' 機能：ファイルコピー実体関数
        ' 戻り：Integer
        ' 値  ：0:正常終了  -999:終了指示による中断  -1:異常終了
        ' 引数：Integer  tab    : タブ番号
        ' 　　：Integer  dir   : コピー方向
        ' 　　：String   frompath : コピー元フォルダパス
        ' 　　：String   topath   : コピー先フォルダパス
        ' 　　：Boolean  foverupdate: 新しかったら上書き
        ' 　　：Integer  fdelete  : 不一致ファイル削除
        ' 　　：Integer  fdelask  : 削除要確認
        ' 　　：Integer  frecycle : ごみ箱使用
        ' 　　：Integer rmode  　 : 戻しコピーの判断無視 0:通常 1:履歴参照
        ' 　　：String  rmodePath 　 : 戻しコピーの基点フォルダパス
        ' 　　：Boolean  ftimestamp : タイムスタンプ残し
        ' 　　：Integer  fverify : コピー時のベリファイ
        ' 　　：ArrayList arrExt : 対象拡張子
        ' 　　：ArrayList arrExtXor : 逆方向指定の拡張子
        ' 　　：Integer zip : 自動zip化設定(Mb)
        ' 　　：Integer jpeg : JPG自動圧縮拡張処理(長辺Pixel)
        ' *********************************

        Dim stTo As ST_DATE
        Dim stFrom As ST_DATE
        Dim bTarget As Boolean
        Dim bVerror As Boolean
        Dim Ufrom As String
        Dim Uto As String
        Dim Urmode As String
        Dim td As DateTime
        Dim fd As DateTime
        Dim i As Integer
        Dim j As Integer
        Dim MSG1 As String
        Dim MSG2 As String
        Dim MSG3 As String
        Dim MSG4 As String
        Dim bCopy As Boolean = False
        Dim bMsgOK As Boolean = False
        ' Folder heading for the log. bMsgOK prints it once at level 1 before the first copied
        ' file. bCopy prints it once at level 2 before the first skipped or matched file.
        Dim szMsgOK As String = frompath & " → " & topath
        ' 対象処理フォルダを画面表示する
        Invoke(my_dlg_TextBox6_Text, frompath)
        Invoke(my_dlg_TextBox7_Text, "コピー数 " & Format(ncopyall(idxTarget), "0"))

        ' Only one trailing backslash is stripped, so paths can be rebuilt as Uto & "\" & name.
        ' For example, "D:\bk\" becomes "D:\bk", and a drive root "D:\" becomes "D:".
        If Strings.Right(topath, 1) = "\" Then
            Uto = Strings.Left(topath, Len(topath) - 1)
        Else
            Uto = topath
        End If

        If Strings.Right(frompath, 1) = "\" Then
            Ufrom = Strings.Left(frompath, Len(frompath) - 1)
        Else
            Ufrom = frompath
        End If
        ' 戻しコピーの際に必要
        Urmode = ""
        ' Urmode stays empty when no restore base is given. The recursion then keeps passing an
        ' empty path, so restore mode never switches on below this folder.
        If rmodePath.Length > 0 Then
            If Strings.Right(rmodePath, 1) = "\" Then
                Urmode = Strings.Left(rmodePath, Len(rmodePath) - 1)
            Else
                Urmode = rmodePath
            End If
        End If

        ' エラー防止フォルダが存在しない場合コール元で既に作成している
        Invoke(my_dlg_TreeView1_Add, tab, getLastPath(nLevel, Ufrom), Ufrom)

        ' From here, a failing call jumps to L2, which sets bVerror and resumes at the following
        ' statement. The existence check after CreateDirectory is what detects that the creation
        ' failed.
        On Error GoTo L2:
        bVerror = False
        ' 対象処理フォルダのパスが存在するか
        If Directory.Exists(Uto & "\") = False Then
            ' パスが存在しない場合　作成
            Directory.CreateDirectory(Uto & "\")
            If Directory.Exists(Uto & "\") = False Then
                myPrintLine(1, "  ※ " & Uto & "の作成に失敗しました。 このフォルダのコピーを中断しました。")
                nCopyError(idxTarget) += 1
                Return 0
            End If
        End If

        ' L3 behaves like L2. bVerror must be reset before each guarded call, because the handler
        ' only ever sets it.
        On Error GoTo L3:
        Dim nCopy As Integer = 0
        Dim nDelete As Integer = 0
        Dim nCopyD As Integer = 0
        bVerror = False
        ' 対象フォルダに存在するファイルの一覧を取り出す

        Dim files = Directory.GetFiles(Ufrom & "\", "*.*")
        If bVerror Then
            myPrintLine(1, "  ※ " & Ufrom & "フォルダ情報の読み込みに失敗しました。 このフォルダのコピーを中断しました。")
            nCopyError(idxTarget) += 1
            Return 0
        End If

        ' *******************************
        ' *** / コピーする
        ' *** / 前からコピー
        ' ****************
        Dim fl As String
        Dim fInfo As System.IO.DirectoryInfo
        Dim bPress As Boolean
        bVerror = False
        For Each fl In files
            ' 中断ボタン？
            If bWaiting Then
                If MessageBox.Show("中断しますか？", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
                    factivate = False
                End If
                bWaiting = False
            End If

            ' 中断が指示されている？
            If factivate = False Then
                myPrintLine(1, "中断しました。")
                Return -999
            End If
            ' DirectoryInfo is built on a file path only to read Name, which is the last path
            ' segment, that is, the file name.
            fInfo = New System.IO.DirectoryInfo(fl)

            MSG4 = fInfo.Name

            ' Restore branch. Every file in the source is a candidate regardless of dates. The
            ' only decision is whether to move the copy kept under Urmode or to copy from the
            ' source.
            If rmode = 1 And rmodePath.Length > 0 Then
                ' 戻しコピーの判断

                ' 復旧復元のためごみ箱に捨てて再作成
                If bRecycle Then
                    If System.IO.File.Exists(Uto & "\" & MSG4) Then
                        myDeleteFile(Uto & "\" & MSG4, 0)
                    End If
                End If
                ' 0:コピーしない 1:コピー上書き 2:ファイル移動
                Dim fMove As Integer = 1
                ' コピーする判断
                bTarget = True
                ' Stamps are truncated to whole seconds in ST_DATE. When datecmp reports the
                ' source and the Urmode file as equal, the Urmode file is moved into place instead
                ' of copied. Any other result, or no file in Urmode, leaves fMove at 1, which
                ' means copy from the source.
                If System.IO.File.Exists(Urmode & "\" & MSG4) Then
                    ' 同一ファイルが存在する場合
                    fd = System.IO.File.GetLastWriteTime(fl)
                    stFrom.year = fd.Year
                    stFrom.month = fd.Month
                    stFrom.day = fd.Day
                    stFrom.hour = fd.Hour
                    stFrom.minute = fd.Minute
                    stFrom.second = fd.Second

                    td = System.IO.File.GetLastWriteTime(Urmode & "\" & MSG4)
                    stTo.year = td.Year
                    stTo.month = td.Month
                    stTo.day = td.Day
                    stTo.hour = td.Hour
                    stTo.minute = td.Minute
                    stTo.second = td.Second
                    If datecmp(stFrom, stTo) = 0 Then
                        ' 同一の場合はファイル移動による移設のみ
                        fMove = 2
                    Else
                        fMove = 1
                    End If
                    If bCopy = False Then
                        myPrintLine(2, szMsgOK)
                        bCopy = True
                    End If
                    myPrintLine(2, "  " & MSG4)
                End If

                If bTarget Then
                    ' 逆方向指定を含め対象拡張子判断
                    If INITextIO.isTargetExt(MSG4, arrExt, arrExtXor) = False Then
                        nCopyD += 1
                        bTarget = False
                    End If
                End If
                If bTarget Then
                    bVerror = False
                    Invoke(my_dlg_TextBox7_Text, "コピー数 " & Format(ncopyall(idxTarget), "0") & " " & MSG4)
                    System.Windows.Forms.Application.DoEvents()
                    MSG1 = Ufrom & "\" & MSG4
                    If fMove = 2 Then
                        ' File.Move fails when the destination name already exists, which sets
                        ' bVerror. The file is removed from Urmode when the move succeeds.
                        System.IO.File.Move(Urmode & "\" & MSG4, Uto & "\" & MSG4)
                        If bVerror Then
                            myPrintLine(1, "  ※ " & MSG4 & "のコピーに失敗しました。 ")
                            nCopyError(idxTarget) += 1
                        End If
                    Else
                        ' If the overwrite fails, the ReadOnly bit on the destination is flipped
                        ' with Xor and the copy is tried exactly once more. bVerror after that
                        ' second attempt decides the outcome.
                        System.IO.File.Copy(MSG1, Uto & "\" & MSG4, True)
                        If bVerror Then
                            bVerror = False
                            System.IO.File.SetAttributes(Uto & "\" & MSG4, System.IO.File.GetAttributes(Uto & "\" & MSG4) Xor System.IO.FileAttributes.ReadOnly)
                            System.IO.File.Copy(MSG1, Uto & "\" & MSG4, True)
                        End If
                        If bVerror Then
                            myPrintLine(1, "  ※ " & MSG4 & "のコピーに失敗しました。 ")
                            nCopyError(idxTarget) += 1
                        End If
                    End If
                    ' The heading is printed after the first attempted copy, including one that
                    ' failed, so the error line that follows still appears under the folder name.
                    If bMsgOK = False Then
                        myPrintLine(1, szMsgOK)
                        bMsgOK = True
                    End If

                    ' A verify failure counts in both nVError and nCopyError, and the file is not
                    ' added to nCopy or ncopyall.
                    If bVerror = False Then

                        If fverify = 1 Then
                            Invoke(my_dlg_TextBox7_Text, "コピー数 " & Format(ncopyall(idxTarget), "0") & " " & MSG4 & " V")
                            If checkVerify(MSG1, Uto & "\" & MSG4) = False Then
                                nVError(idxTarget) += 1
                                bVerror = True
                            End If
                        End If

                        If bVerror Then
                            myPrintLine(1, "  ※ " & MSG4 & "のコピーに失敗しました。ベリファイに失敗しました。 ")
                            nCopyError(idxTarget) += 1
                        Else
                            If fverify = 1 Then
                                myPrintLine(1, "V " & MSG4)
                            Else
                                myPrintLine(1, "  " & MSG4)
                            End If
                            nCopy += 1
                            ncopyall(idxTarget) += 1
                        End If
                    End If
                End If
            Else
                ' コピーする判断
                bTarget = True
                ' Dates are consulted only when foverupdate or bRecycle is set. Otherwise every
                ' file that passes the extension filter is copied over any existing destination
                ' file.
                If foverupdate Or bRecycle Then
                    If System.IO.File.Exists(Uto & "\" & MSG4) Then
                        fd = System.IO.File.GetLastWriteTime(fl)

                        td = System.IO.File.GetLastWriteTime(Uto & "\" & MSG4)
                        stTo.year = td.Year
                        stTo.month = td.Month
                        stTo.day = td.Day
                        stTo.hour = td.Hour
                        stTo.minute = td.Minute
                        stTo.second = td.Second

                        stFrom.year = fd.Year
                        stFrom.month = fd.Month
                        stFrom.day = fd.Day
                        stFrom.hour = fd.Hour
                        stFrom.minute = fd.Minute
                        stFrom.second = fd.Second

                        ' With bRecycle, a file is skipped only when the stamps are equal, so an
                        ' older source still overwrites a newer destination. This restores the
                        ' destination to the source state.
                        If bRecycle Then
                            If datecmp(stFrom, stTo) = 0 Then
                                nCopyD += 1
                                bTarget = False
                            ElseIf ftimestamp Then
                                ' With ftimestamp, a difference that Cmn_GetPastTimeSecond reports
                                ' as 3 or less also counts as unchanged. Such a file is skipped
                                ' and logged at level 2 under the folder heading.
                                Select Case Cmn_GetPastTimeSecond(stFrom, stTo)
                                    Case Is <= 3
                                        nCopyD += 1
                                        bTarget = False
                                        If bCopy = False Then
                                            myPrintLine(2, szMsgOK)
                                            bCopy = True
                                        End If
                                        myPrintLine(2, "  " & MSG4)

                                End Select
                            End If
                        Else
                            ' Without bRecycle, the file is copied only when the source is
                            ' strictly newer. datecmp <= 0, meaning same or older at whole-second
                            ' resolution, skips it. The ftimestamp tolerance below then applies
                            ' just as in the bRecycle case.
                            If datecmp(stFrom, stTo) <= 0 Then
                                nCopyD += 1
                                bTarget = False
                            ElseIf ftimestamp Then
                                Select Case Cmn_GetPastTimeSecond(stFrom, stTo)
                                    Case Is <= 3
                                        nCopyD += 1
                                        bTarget = False
                                        If bCopy = False Then
                                            myPrintLine(2, szMsgOK)
                                            bCopy = True
                                        End If
                                        myPrintLine(2, "  " & MSG4)
                                End Select
                            End If
                        End If
                    End If
                End If

                If bTarget Then
                    ' 逆方向指定を含め対象拡張子判断
                    If INITextIO.isTargetExt(MSG4, arrExt, arrExtXor) = False Then
                        nCopyD += 1
                        bTarget = False
                    End If
                End If
                If bTarget Then
                    bVerror = False
                    Invoke(my_dlg_TextBox7_Text, "コピー数 " & Format(ncopyall(idxTarget), "0") & " " & MSG4)
                    System.Windows.Forms.Application.DoEvents()
                    ' ファイル コピー
                    MSG1 = Ufrom & "\" & MSG4
                    ' ファイル コピー実行

                    ' jpeg 自動縮小判定
                    bPress = False
                    ' Compression applies only for 100 to 3000 pixels. jpegPress returns the path
                    ' to copy from, and a path different from the original marks the file as
                    ' compressed. MSG1 then points at the compressed file, so the copy and the
                    ' verify below both use it. For example, jpeg = 50 leaves MSG1 unchanged, and
                    ' showProject turns such values into 0.
                    If jpeg >= 100 And jpeg <= 3000 Then
                        MSG1 = jpegPress(MSG1, jpeg)
                        If MSG1 <> Ufrom & "\" & MSG4 Then
                            bPress = True
                        End If
                    End If

                    System.IO.File.Copy(MSG1, Uto & "\" & MSG4, True)
                    If bVerror Then
                        bVerror = False
                        System.IO.File.SetAttributes(Uto & "\" & MSG4, System.IO.File.GetAttributes(Uto & "\" & MSG4) Xor System.IO.FileAttributes.ReadOnly)
                        System.IO.File.Copy(MSG1, Uto & "\" & MSG4, True)
                    End If
                    If bVerror Then
                        myPrintLine(1, "  ※ " & MSG4 & "のコピーに失敗しました。 ")
                        nCopyError(idxTarget) += 1
                    End If
                    If bMsgOK = False Then
                        myPrintLine(1, szMsgOK)
                        bMsgOK = True
                    End If
                    If bVerror = False Then
                        ' ベリファイ
                        If fverify = 1 Then
                            Invoke(my_dlg_TextBox7_Text, "コピー数 " & Format(ncopyall(idxTarget), "0") & " " & MSG4 & " V")
                            If checkVerify(MSG1, Uto & "\" & MSG4) = False Then
                                nVError(idxTarget) += 1
                                bVerror = True
                            End If
                        End If

                        If bPress Then
                            MSG2 = " 【圧縮】"
                        Else
                            MSG2 = ""
                        End If
                        If bVerror Then
                            myPrintLine(1, "  ※ " & MSG2 & MSG4 & "のコピーに失敗しました。ベリファイに失敗しました。 ")
                            nCopyError(idxTarget) += 1
                        Else
                            If fverify = 1 Then
                                myPrintLine(1, "V " & MSG2 & MSG4)
                            Else
                                myPrintLine(1, "  " & MSG2 & MSG4)
                            End If
                            nCopy += 1
                            ncopyall(idxTarget) += 1
                        End If
                    End If
                End If
            End If

            ' DoEvents lets the form process input between files, including the stop button that
            ' sets bWaiting.
            System.Windows.Forms.Application.DoEvents()
        Next
        ' The tree node count and the summary lines are written only when this folder copied at
        ' least one file. Subfolders report their own counts.
        If nCopy > 0 Then
            ' コピー数を画面表示する
            Invoke(my_dlg_TreeView1_SetCount, nCopy)
            myPrintLine(1, "  " & nCopy.ToString & "個のファイルをコピー")
            myPrintLine(1, "  ")
        End If

        ' *******************************
        ' *** / コピー先に存在するが
        ' *** / コピー元に存在しないものを削除する
        ' ****************
        If fdelete = 1 Or bRecycle Then
            bVerror = False
            Dim files1 = Directory.GetFiles(topath & "\", "*.*")
            If bVerror Then
                myPrintLine(1, "  ※ " & topath & "転送先フォルダ情報の読み込みに失敗しました。 このフォルダ内の不要な削除処理を中断しました。")
                nDeleteError(idxTarget) += 1
            Else
                bVerror = False
                Dim files2 = Directory.GetFiles(Ufrom & "\", "*.*")
                If bVerror Then
                    myPrintLine(1, "  ※ " & Ufrom & "転送元フォルダ情報の読み込みに失敗しました。 このフォルダ内の不要な削除処理を中断しました。")
                    nDeleteError(idxTarget) += 1
                Else
                    ' Plain nested scan comparing names, so the cost is the number of destination
                    ' files times the number of source files. Exit For stops at the first name
                    ' match.
                    For i = 0 To files1.Length - 1
                        MSG4 = Path.GetFileName(files1(i))
                        bTarget = False
                        For j = 0 To files2.Length - 1
                            MSG3 = Path.GetFileName(files2(j))
                            If MSG4 = MSG3 Then
                                bTarget = True
                                If INITextIO.isTargetExt(MSG4, arrExt, arrExtXor) = False Then
                                    bTarget = False
                                End If
                                Exit For
                            End If
                        Next

                        If bTarget = False Then
                            bVerror = False
                            Invoke(my_dlg_TextBox7_Text, "コピー数 " & Format(ncopyall(idxTarget), "0") & " 削除中 " & MSG4)
                            ' With frecycle = 1, files go to the recycle bin with only error
                            ' dialogs shown; otherwise File.Delete removes them permanently. The
                            ' retry below uses the same choice after flipping ReadOnly.
                            If frecycle = 1 Then
                                My.Computer.FileSystem.DeleteFile(files1(i), UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin)
                            Else
                                System.IO.File.Delete(files1(i))
                            End If

                            If bVerror Then
                                bVerror = False
                                System.IO.File.SetAttributes(files1(i), System.IO.File.GetAttributes(files1(i)) Xor System.IO.FileAttributes.ReadOnly)
                                If frecycle = 1 Then
                                    My.Computer.FileSystem.DeleteFile(files1(i), UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin)
                                Else
                                    System.IO.File.Delete(files1(i))
                                End If
                            End If

                            If bVerror Then
                                myPrintLine(1, "  ※ " & files1(i) & "の削除に失敗しました。 ")
                                nDeleteError(idxTarget) += 1
                            Else
                                nDelete += 1
                                ndeleteall(idxTarget) += 1
                                myPrintLine(1, "  削除 " & files1(i))
                            End If
                        End If
                        System.Windows.Forms.Application.DoEvents()
                    Next

                    ' *******************************
                    ' *** / コピー元に存在しないサブフォルダを削除する
                    ' ****************

                    bVerror = False
                    ' Failing to list destination subfolders returns -1, which aborts the whole
                    ' run through the recursion, not just this folder.
                    Dim ddirs As String() = Directory.GetDirectories(Uto & "\")
                    If bVerror Then
                        myPrintLine(1, "  ※ " & Uto & "フォルダ情報の読み込みに失敗しました。 削除を中断しました。")
                        nDeleteError(idxTarget) += 1
                        Return -1
                    End If

                    Dim di As String
                    Dim deInfo As System.IO.DirectoryInfo
                    Dim wait As Integer
                    For Each di In ddirs
                        ' 中断ボタン？
                        If bWaiting Then
                            If MessageBox.Show("中断しますか？", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
                                factivate = False
                            End If
                            bWaiting = False
                        End If

                        ' 中断が指示されている？
                        If factivate = False Then
                            myPrintLine(1, "中断しました。")
                            Return -999
                        End If

                        bVerror = False
                        deInfo = New System.IO.DirectoryInfo(di)
                        If bVerror Then
                            Continue For
                        Else
                            ' コピー元に含まれていれば対象外
                            bVerror = False
                            ' A destination subfolder is kept only when the source has a folder of
                            ' the same name that isTargetFolder accepts. Folders the filter
                            ' excludes are deleted like orphans, after a per-folder confirmation
                            ' when fdelask = 1.
                            If Directory.Exists(Ufrom & "\" & deInfo.Name) And INITextIO.isTargetFolder(Ufrom & "\" & deInfo.Name, arrExt, arrExtXor) Then
                                Continue For
                            End If

                            If bVerror Then
                                Continue For
                            End If

                            If fdelask = 1 Then
                                If MessageBox.Show("このフォルダを削除しますか？" & vbCrLf & di, Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> Windows.Forms.DialogResult.Yes Then
                                    Continue For
                                End If
                            End If


                            ' DeleteAllFolders is tried at most twice, with wait = 1 and then wait
                            ' = 0, with a 299 ms pause between. After the second failure the
                            ' folder is logged and counted in nDeleteError, not in ndeldirs.
                            wait = 1
                            ' rcReEnter is set before every DeleteAllFolders attempt. The Continue
                            ' For inside the While skips straight to the next folder, bypassing
                            ' the ndeldirs increment.
                            Invoke(my_dlg_TextBox7_Text, "コピー数 " & Format(ncopyall(idxTarget), "0") & " 削除中 " & deInfo.Name)
                            While True
                                rcReEnter = True
                                If DeleteAllFolders(di, wait, frecycle, False) = False Then
                                    wait -= 1
                                    If wait < 0 Then
                                        nDeleteError(idxTarget) += 1
                                        myPrintLine(1, "  ※ " & di & "フォルダを削除出来ませんでした。")
                                        Continue For ' 削除出来なかったフォルダは数えない
                                    End If
                                    Sleep(299)

                                Else
                                    Exit While
                                End If
                            End While
                            ndeldirs(idxTarget) += 1
                        End If

                        System.Windows.Forms.Application.DoEvents()
                    Next
                End If
            End If
        End If

        ' *******************************
        ' *** / 下の階層へ再帰処理
        ' ****************
        bVerror = False
        ' Recursion walks the source tree, not the destination tree. A listing failure here
        ' returns -1 and stops the run.
        Dim dirs As String() = Directory.GetDirectories(Ufrom & "\")
        If bVerror Then
            myPrintLine(1, "  ※ " & Ufrom & "フォルダ情報の読み込みに失敗しました。 コピーを中断しました。")
            nCopyError(idxTarget) += 1
            Return -1
        End If

        Dim subDir As String
        For Each subDir In dirs
            ' コピーするフォルダの判断
            If INITextIO.isTargetFolder(subDir, arrExt, arrExtXor) = False Then
                Continue For
            End If

            ' 中断ボタン？
            If bWaiting Then
                If MessageBox.Show("中断しますか？", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
                    factivate = False
                End If
                bWaiting = False
            End If

            ' 中断が指示されている？
            If factivate = False Then
                myPrintLine(1, "中断しました。")
                Return -999
            End If

            ' コピー先と戻しコピー基点のサブフォルダパスを作成
            MSG2 = Uto
            MSG4 = Urmode
            For i = Len(subDir) To 1 Step -1
                If Mid(subDir, i, 1) = "\" Then
                    MSG2 = MSG2 & Mid(subDir, i)
                    If Urmode.Length > 0 Then
                        MSG4 = MSG4 & Mid(subDir, i)
                    End If
                    Exit For
                End If
            Next

            ' nLevel is raised for the duration of the call, since getLastPath uses it for the
            ' tree label, and lowered again before the result is examined.
            nLevel += 1
            Dim r = CopyFolderFile(tab, nDir, subDir, MSG2, foverupdate, fdelete, fdelask, frecycle, rmode, MSG4, ftimestamp, fverify, arrExt, arrExtXor, zip, jpeg)
            nLevel -= 1
            ' Both -999 and -1 from a child stop this level immediately, and the remaining
            ' siblings are skipped.
            If r <> 0 Then
                Return r
            End If

            System.Windows.Forms.Application.DoEvents()
        Next

        Return 0
' Shared error target. Resume Next continues at the statement after the one that failed, so the
' code after each guarded call must test bVerror.
L2:
        bVerror = True
        Resume Next
L3:
        bVerror = True
        Resume Next


    End Function

    ' コピー実行
    Private Sub ControlCopy(ByVal bt As Boolean)
        bTimer = bt
        ' While a run is active, the button only sets bWaiting. The copy loop picks that up and
        ' asks the user whether to stop.
        If factivate Then
            If bWaiting = False Then
                bWaiting = True
            End If
        Else
            If bTimer = False And Timer1.Enabled Then
                If (MessageBox.Show("タイマー中断しますか？", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Yes) Then
                    Timer1.Enabled = False
                    Button5.Text = "コピー開始"
                    Button13.Enabled = True
                    enableControls()
                End If
            Else
                ' Compare mode (CheckBox8) and reverse copy (nDir = 1) each require confirmation,
                ' and No returns without starting. bThread is set before RunWorkerAsync, so while
                ' it stays True a further press does not start a second worker.
                If CheckBox8.Checked Then
                    If (MessageBox.Show("ファイル比較モードです。コピーしません。" & vbCrLf & "両方のフォルダに存在するファイルのみ比較します。" & vbCrLf & "履歴指定のあるフォルダは、最新のフォルダを対象とします。" & vbCrLf & "実行しますか?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Information) <> Windows.Forms.DialogResult.Yes) Then
                        Return
                    End If

                ElseIf nDir = 1 Then
                    If (MessageBox.Show("注意！逆方向の戻しコピーは全タブ対象です。" & vbCrLf & "履歴は最新から戻します。zip化フォルダは展開します。" & vbCrLf & "実行しますか？", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> Windows.Forms.DialogResult.Yes) Then
                        Return
                    End If

                End If
                If bThread = False Then
                    bThread = True
                    BackgroundWorker2.RunWorkerAsync()
                End If
            End If
        End If
    End Sub

    ' プロジェクト内容を画面表示する
    Private Sub showProject(ByVal idx As Integer)

        TextBox1.Text = INITextIO.stProject2(idx).szFrom
        TextBox2.Text = INITextIO.stProject2(idx).szTo
        TextBox3.Text = INITextIO.stProject2(idx).name
        If INITextIO.stProject2(idx).fOverwriteNewDate = 1 Then
            CheckBox1.Checked = True
        Else
            CheckBox1.Checked = False
        End If
        If INITextIO.stProject2(idx).fUnmatchDelete = 1 Then
            CheckBox2.Checked = True
        Else
            CheckBox2.Checked = False
        End If
        If INITextIO.stProject2(idx).fAskDel = 1 Then
            CheckBox6.Checked = True
        Else
            CheckBox6.Checked = False
        End If
        If INITextIO.stProject2(idx).bRecycle = 1 Then
            CheckBox7.Checked = True
        Else
            CheckBox7.Checked = False
        End If
        If INITextIO.stProject2(idx).fTimeStamp = 1 Then
            CheckBox3.Checked = True
        Else
            CheckBox3.Checked = False
        End If
        If INITextIO.stProject2(idx).fVerify = 1 Then
            CheckBox4.Checked = True
        Else
            CheckBox4.Checked = False
        End If
        TextBox4.Text = INITextIO.stProject2(idx).nrireki.ToString()
        If INITextIO.stProject2(idx).rmode = 1 Then
            CheckBox9.Checked = True
        Else
            CheckBox9.Checked = False
        End If
        If INITextIO.stProject2(idx).zip > 300 Then
            INITextIO.stProject2(idx).zip = 300
        End If
        If INITextIO.stProject2(idx).zip < 0 Then
            INITextIO.stProject2(idx).zip = 0
        End If
        INITextIO.stProject2(idx).zip = 0
        NumericUpDown1.Value = INITextIO.stProject2(idx).zip
        ' The clamping writes back into stProject2. Values over 3000 become 3000, and values under
        ' 100 become 0, so 50 ends up as 0, which CopyFolderFile treats as no compression.
        If INITextIO.stProject2(idx).jpeg > 3000 Then
            INITextIO.stProject2(idx).jpeg = 3000
        End If
        If INITextIO.stProject2(idx).jpeg < 100 Then
            INITextIO.stProject2(idx).jpeg = 0
        End If
        NumericUpDown2.Value = INITextIO.stProject2(idx).jpeg
        ' Targets are written as "ext," and reverse entries as "/ext,". For example, arrTarget
        ' {"jpg","png"} with arrTargetXor {"tmp"} gives "jpg,png,/tmp,". Empty entries are
        ' dropped.
        Dim MSG As String = ""
        For Each MSG1 As String In INITextIO.stProject2(idx).arrTarget
            If MSG1.Length > 0 Then
                MSG = MSG & MSG1 & ","
            End If
        Next
        For Each MSG1 As String In INITextIO.stProject2(idx).arrTargetXor
            If MSG1.Length > 0 Then
                MSG = MSG & "/" & MSG1 & ","
            End If
        Next
        TextBox9.Text = MSG

        ' fLoopType picks the schedule shown. Type 0 clears the texts and sets all-zero masks of
        ' 7, 24 and 31 characters.
        ComboBox1.SelectedIndex = INITextIO.stProject2(idx).fLoopType
        Select Case INITextIO.stProject2(idx).fLoopType
            Case 0
                TextBox5.Text = ""
                TextBox5a.Text = "0000000"
                TextBox8.Text = ""
                TextBox8a.Text = "000000000000000000000000"
                TextBox10.Text = ""
                TextBox10a.Text = "0000000000000000000000000000000"
            Case 1
                MSG = ""
                ' fLoopWeek is a 7-character mask, and position i gives the day name from
                ' Cmn_GetWeekSpellKanji(i).
                For i As Integer = 1 To 7
                    If Mid(INITextIO.stProject2(idx).fLoopWeek, i, 1) = "1" Then
                        MSG = MSG & Cmn_GetWeekSpellKanji(i) & ","
                    End If
                Next
                TextBox5.Text = MSG
                TextBox5a.Text = INITextIO.stProject2(idx).fLoopWeek
                MSG = ""
                ' fLoopTime is a 24-character mask where position i means hour i - 1. For example,
                ' "1" at positions 1 and 14 gives "00時,13時,".
                For i As Integer = 1 To 24
                    If Mid(INITextIO.stProject2(idx).fLoopTime, i, 1) = "1" Then
                        MSG = MSG & (i - 1).ToString("00") & "時,"
                    End If
                Next
                TextBox8.Text = MSG
                TextBox8a.Text = INITextIO.stProject2(idx).fLoopTime
            Case 2
                MSG = ""
                ' fLoopDay is a 31-character mask where position i means day i of the month.
                For i As Integer = 1 To 31
                    If Mid(INITextIO.stProject2(idx).fLoopDay, i, 1) = "1" Then
                        MSG = MSG & i.ToString & "日,"
                    End If
                Next
                TextBox10.Text = MSG
                TextBox10a.Text = INITextIO.stProject2(idx).fLoopDay
                MSG = ""
                For i As Integer = 1 To 24
                    If Mid(INITextIO.stProject2(idx).fLoopTime, i, 1) = "1" Then
                        MSG = MSG & (i - 1).ToString("00") & "時,"
                    End If
                Next
                TextBox8.Text = MSG
                TextBox8a.Text = INITextIO.stProject2(idx).fLoopTime
        End Select
        TextBox7.Text = szMSG(idx)

        ' フォルダツリーを更新
        Try
            ' The cached tree node is shown only when idx is in range and the project source
            ' equals arrRoot(idx). A two-character root such as "C:" is compared as "C:\". Any
            ' exception leaves the tree as it was.
            If idx < arrDirS.Length Then
                Dim rootDir As String = arrRoot(idx)
                If rootDir.Length = 2 Then
                    rootDir &= "\"
                End If
                If INITextIO.stProject2(idx).szFrom = rootDir Then
                    TreeView1.Nodes.Clear()
                    TreeView1.Nodes.Add(arrDirNode(idx))
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ' 全タブをListViewに登録する
    Private Sub resetListView()

        ListView1.Items.Clear()
        For i As Integer = 0 To INITextIO.nProjects - 1
            ListView1.Items.Add(INITextIO.stProject(i).name)
        Next

    End Sub

    ' 全タブをTabControlに登録する
    Private Sub resetTab()

        ' One page is created for each of the nZenLists entries. A page is titled 無題 when the
        ' stProject2 name is empty; otherwise the stProject name is used.
        TabControl1.TabPages.Clear()
        For i As Integer = 0 To INITextIO.nZenLists - 1
            Dim page As New TabPage
            If INITextIO.stProject2(i).name = "" Then
                page.Text = "無題"
            Else
                page.Text = INITextIO.stProject(i).name
            End If
            TabControl1.Controls.Add(page)
        Next

    End Sub

    ' タブコントロールのダブルクリックイベントで新規タブの追加を行う   
    Private Sub TabControl1_DoubleClick(sender As Object, e As System.EventArgs) Handles TabControl1.DoubleClick
        Dim nTabCount As Integer = TabControl1.TabPages.Count 'タブの個数を取得

        ' A tab is added only when at least one exists and the count is below
        ' mydata.TabControlMax. The new tab's index equals the old count, which selects the
        ' stProject2 entry checked for a name. The page is titled 無題 only when that name is empty.
        ' Otherwise it gets no text.
        If (nTabCount > 0) AndAlso (nTabCount < mydata.TabControlMax) Then

            'タブを表示する
            Dim page As New TabPage 'インスタンスを生成
            If INITextIO.stProject2(nTabCount).name = "" Then
                page.Text = "無題"
            End If
            TabControl1.Controls.Add(page) 'タブコントロールに追加
            TabControl1.SelectedIndex = nTabCount '追加したタブにフォーカス
            TextBox1.Text = ""
            TextBox2.Text = ""
            TextBox3.Text = ""
        End If

    End Sub

End Class
