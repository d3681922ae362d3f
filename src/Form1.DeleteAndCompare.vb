' Deletes folder trees, compares files byte by byte between two trees, collects numeric subfolder
' names and shrinks large JPEG and TIFF images, all as members of the form. DeleteAllFolders and
' CopyFolderFileVF recurse over directories. They share the form's abort flags bWaiting and
' factivate and add failures to per-target counters indexed by idxTarget. CopyFolderFileVF calls
' checkVerify for each file pair. Both report progress through myPrintLine and the dialog text
' delegates, and call Application.DoEvents between items so the form keeps responding on the same
' thread.
Imports System.IO
Imports System.ComponentModel
Imports VB = Microsoft.VisualBasic
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Empties and removes frompath in passes: clear read-only on every file, delete every file,
    ''' recurse into each subfolder, then delete the folder itself. msgon = 0 makes this call print
    ''' and count errors in nDeleteError; other values stay silent. The result is True when the
    ''' folder is gone, or when a reporting call has already counted its error. It is False on abort
    ''' or on a silent failure, which is what the caller's retry loop tests.
    ''' </summary>
    Private Function DeleteAllFolders(frompath As String, msgon As Integer, brecycle As Integer, reenter As Boolean) As Boolean
        ' With reenter True, the call returns False at once while the shared rcReEnter is False,
        ' so the result stored by the previous nested call decides whether the next one runs.
        If reenter And rcReEnter = False Then
            DeleteAllFolders = False
            Exit Function
        End If
        ' A backslash is appended for every listing below, so frompath is expected without a
        ' trailing one.
        Dim myDir As New System.IO.DirectoryInfo(frompath & "\")
        Try
            ' Clears the folder's own read-only flag; a failure is ignored here because the final
            ' delete reports its own error.
            myDir.Attributes = myDir.Attributes And Not FileAttributes.ReadOnly ' 読み取り専用解除
        Catch ex As Exception
        End Try

        ' メイン表示
        Invoke(my_dlg_TextBox6_Text, frompath)

        Dim v As String
        Try
            Dim myFileInfo As String() = System.IO.Directory.GetFiles(frompath & "\", "*.*")
            For Each v In myFileInfo

                ' bWaiting only requests the question. Answering Yes clears factivate, which then
                ' stops every loop at every recursion depth.
                If bWaiting Then
                    If MessageBox.Show("中断しますか？", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = _
                        Windows.Forms.DialogResult.Yes Then
                        factivate = False
                    End If
                    bWaiting = False
                End If
                If factivate = False Then
                    If msgon = 0 Then myPrintLine(1, "中断しました。")
                    DeleteAllFolders = False
                    Exit Function
                End If

                ' File.Delete refuses read-only files, so this first pass clears the flag before
                ' any deletion; Xor acts as a clear because the If has just shown the bit is set.
                If (System.IO.File.GetAttributes(v) And System.IO.FileAttributes.ReadOnly) Then
                    '読み取り専用を解除する
                    Try
                        System.IO.File.SetAttributes(v,
                            System.IO.File.GetAttributes(v) Xor FileAttributes.ReadOnly)
                    Catch ex As Exception
                    End Try
                End If
                ' Lets the form handle clicks during long runs, which is how bWaiting can be set
                ' while work is going on.
                Application.DoEvents()
            Next
        Catch ex As Exception
            ' An unreadable listing ends this folder. Unlike the later catch blocks, this one
            ' returns False even after reporting.
            If msgon = 0 Then
                myPrintLine(1, "  ※ " & frompath & " 削除中のエラー。" & _
                            " フォルダ情報の読み込みに失敗しました。このフォルダの削除を中断しました。")
                nDeleteError(idxTarget) += 1
            End If
            DeleteAllFolders = False
            Exit Function
        End Try

        Try
            ' The folder is listed again, so a file created after the first pass is deleted
            ' without its read-only flag being cleared.
            Dim myFileInfo As String() = System.IO.Directory.GetFiles(frompath & "\", "*.*")
            For Each v In myFileInfo

                If bWaiting Then
                    If MessageBox.Show("中断しますか？", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = _
                        Windows.Forms.DialogResult.Yes Then
                        factivate = False
                    End If
                    bWaiting = False
                End If
                If factivate = False Then
                    If msgon = 0 Then myPrintLine(1, "中断しました。")
                    DeleteAllFolders = False
                    Exit Function
                End If
                Try
                    ' brecycle = 1 sends the file to the recycle bin through the shell; any other
                    ' value deletes it permanently.
                    If brecycle = 1 Then
                        My.Computer.FileSystem.DeleteFile(v, _
                            Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, _
                            Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin)
                    Else
                        System.IO.File.Delete(v)
                    End If
                    myPrintLine(1, "  削除 " & v)
                Catch ex As Exception
                    ' One failed file stops the whole folder. A reporting call returns True so the
                    ' caller stops retrying, the error having been counted; a silent call returns
                    ' False so the caller may try again.
                    If msgon = 0 Then
                        myPrintLine(1, "  ※ " & v & " 削除エラー。")
                        nDeleteError(idxTarget) += 1
                        DeleteAllFolders = True
                        Exit Function
                    End If
                    DeleteAllFolders = False
                    Exit Function
                End Try
                Application.DoEvents()
            Next
        Catch ex As Exception
            If msgon = 0 Then
                myPrintLine(1, "  ※ " & frompath & " 削除中のエラー。" & _
                                " ファイルリストの読み込みに失敗しました。このフォルダの削除を中断しました。")
                nDeleteError(idxTarget) += 1
                DeleteAllFolders = True
                Exit Function
            End If
            DeleteAllFolders = False
            Exit Function
        End Try

        Try
            Dim myDir2 As String()
            myDir2 = System.IO.Directory.GetDirectories(frompath & "\")
            For Each v In myDir2

                If bWaiting Then
                    If MessageBox.Show("中断しますか？", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = _
                        Windows.Forms.DialogResult.Yes Then
                        factivate = False
                    End If
                    bWaiting = False
                End If
                If factivate = False Then
                    If msgon = 0 Then myPrintLine(1, "  中断しました。")
                    DeleteAllFolders = False
                    Exit Function
                End If
                ' Each subfolder gets up to three calls, passing re as msgon: 2, then 1, then 0,
                ' so only the last call prints and counts errors. Example: results False, False,
                ' False take re from 2 to 1 to 0 to -1, and this folder then returns False without
                ' deleting itself. common.Sleep(299) runs between calls.
                Dim re As Integer = 2
                While True
                    ' The result is kept in the shared rcReEnter, which the guard at the top of
                    ' the next nested call reads.
                    rcReEnter = DeleteAllFolders(v, re, brecycle, True)
                    If rcReEnter = True Then Exit While
                    re -= 1
                    If re < 0 Then
                        DeleteAllFolders = False
                        Exit Function
                    End If
                    common.Sleep(299)
                End While

                Application.DoEvents()
            Next
        Catch ex As Exception
            If msgon = 0 Then
                myPrintLine(1, "  ※ " & frompath & " 削除中のエラー。" & _
                                " サブフォルダ情報の読み込みに失敗しました。このフォルダの削除を中断しました。")
                nDeleteError(idxTarget) += 1
                DeleteAllFolders = True
                Exit Function
            End If
            DeleteAllFolders = False
            Exit Function
        End Try
        Try
            ' Recursive delete of whatever the passes above left, including the folder itself.
            myDir.Delete(True) ' 強制的にフォルダごと削除
            myPrintLine(1, "  削除 " & frompath)
        Catch ex As Exception
            ' Fallback when DirectoryInfo.Delete fails: cmd's rd with the \\?\ prefix, which skips
            ' path normalisation and allows paths longer than MAX_PATH. A folder still there after
            ' rd counts as a failure.
            Try
                Dim myProcess As System.Diagnostics.Process
                myProcess = New System.Diagnostics.Process()
                ' Standard input is redirected so commands can be written to the shell, and output
                ' is redirected so it arrives line by line in p_OutputDataReceived.
                myProcess.StartInfo.UseShellExecute = False
                myProcess.StartInfo.RedirectStandardInput = True
                myProcess.StartInfo.RedirectStandardOutput = True
                AddHandler myProcess.OutputDataReceived, _
                    AddressOf p_OutputDataReceived

                ' ComSpec holds the path of the command interpreter.
                myProcess.StartInfo.FileName = Environment.GetEnvironmentVariable("ComSpec")
                myProcess.StartInfo.CreateNoWindow = True
                myProcess.Start()
                myProcess.BeginOutputReadLine()

                Dim myWriter As StreamWriter
                myWriter = myProcess.StandardInput
                If myWriter.BaseStream.CanWrite Then
                    ' The quotes keep paths with spaces intact; exit ends the shell so WaitForExit
                    ' returns.
                    myWriter.WriteLine("rd /s/q ""\\?\" + myDir.FullName + """")
                    myWriter.WriteLine("exit")
                End If
                myWriter.Close()
                myProcess.WaitForExit()
                myProcess.Close()
                Console.ReadLine()
                ' rd reports problems as text rather than as an exception here, so success is
                ' judged only by whether the folder still exists.
                If Directory.Exists(frompath) Then
                    Throw New IOException(frompath)
                End If

                Exit Try


            Catch ex2 As Exception
                ' This branch returns False even for a reporting call.
                If msgon = 0 Then nDeleteError(idxTarget) += 1
                DeleteAllFolders = False
                Exit Function
            End Try
        End Try
        DeleteAllFolders = True

    End Function

    ''' <summary>
    ''' Echoes each line of the shell's output to the console; the last event of the stream carries
    ''' Nothing.
    ''' </summary>
    Private Shared Sub p_OutputDataReceived(ByVal sender As Object, ByVal e As DataReceivedEventArgs)
        Console.WriteLine(e.Data)
    End Sub

    ''' <summary>
    ''' Compares two files in chunks of BUFF_SIZE bytes and returns True only if every chunk has the
    ''' same length and content; any open or read failure gives False. Example, with each Read
    ''' filling its buffer: a 3 MiB file against one a byte longer passes three full chunks, then
    ''' reads 0 and 1 bytes, and the length check returns False.
    ''' </summary>
    Public Function checkVerify(file1 As String, ByRef file2 As String) As Boolean
        Dim BUFF_SIZE As Integer = 1024 * 1024
        ' VB array bounds are inclusive, so each buffer holds BUFF_SIZE + 1 bytes; only BUFF_SIZE
        ' are ever read into it.
        Dim buf1(BUFF_SIZE) As Byte
        Dim buf2(BUFF_SIZE) As Byte
        Dim read1 As Integer, read2 As Integer

        Dim fs1 As IO.FileStream
        Dim fs2 As IO.FileStream
        Try
            ' If this open fails there is nothing to close yet; if the second open fails, the
            ' first stream is closed before returning.
            fs1 = New IO.FileStream(file1, IO.FileMode.Open, IO.FileAccess.Read)
        Catch ex As Exception
            Return False
        End Try
        Try
            fs2 = New IO.FileStream(file2, IO.FileMode.Open, IO.FileAccess.Read)
        Catch ex As Exception
            fs1.Close()
            Return False
        End Try

        '一つ一つ比較
        Dim isMatched As Boolean = True
        While True
            Try
                ' Both streams advance by the same request size, so comparing the counts also
                ' catches files of different length at the chunk where one runs out.
                read1 = fs1.Read(buf1, 0, BUFF_SIZE)
                read2 = fs2.Read(buf2, 0, BUFF_SIZE)

                'ファイルの大きさがちがっていればb=false 違うファイルと判定
                If (read1 <> read2) Then
                    isMatched = False
                    Exit While
                End If

                'ファイルの終端であれば，これまでのすべてのバイトが一致
                If (read1 = 0) Then
                    Exit While
                End If

                'バッファの中身が違うときはb=false 違うファイルと判定
                For i As Integer = 0 To read1 - 1
                    If (buf1(i) <> buf2(i)) Then
                        isMatched = False
                        Exit While
                    End If
                Next i
            Catch ex As Exception
                ' A read error counts as a mismatch; both streams are still closed below.
                isMatched = False
                Exit While
            End Try
        End While

        fs1.Close()
        fs2.Close()
        Return isMatched

    End Function

    ''' <summary>
    ''' Adds to subFolders, as integers, the names of folderName's direct subfolders that are
    ''' numbers from 1 to 999999999, and ignores all other names. Example: C:\data\0042 adds 42,
    ''' while C:\data\2023a adds nothing.
    ''' </summary>
    Public Sub getSubfolders(folderName As String, ByRef subFolders As ArrayList)
        Dim folder As String, nSubfolder As Integer
        For Each folder In System.IO.Directory.GetDirectories(folderName)
            Dim lfolder As Integer = Len(folder)
            Dim subfolderx As String = ""
            ' Walks back from the end to the last \ or / to take the final name.
            Do
                If lfolder = 0 Then Exit Do
                If Mid(folder, lfolder, 1) = "\" Or Mid(folder, lfolder, 1) = "/" Then Exit Do
                subfolderx = Mid(folder, lfolder, 1) & subfolderx
                lfolder -= 1
            Loop
            If IsNumeric(subfolderx) Then
                Try
                    ' Val returns a Double; a value too large for Integer throws on assignment,
                    ' and the empty Catch skips that folder.
                    nSubfolder = Val(subfolderx)
                    If nSubfolder < 1 Or nSubfolder > 999999999 Then Continue For
                    subFolders.Add(nSubfolder)
                Catch ex As Exception

                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the path of the image to use. A JPEG or TIFF whose width or height exceeds size is
    ''' scaled so its longer side equals size and saved as JPEG to temp.jpg in the application
    ''' folder, with the original's creation and write times. Anything else, and any failure before
    ''' that point, returns full unchanged. Each call overwrites the same temp.jpg.
    ''' </summary>
    Private Function jpegPress(full As String, size As Integer) As String
        Dim bmp_w As Integer
        Dim bmp_h As Integer
        jpegPress = full
        Try
            Dim dt As New System.IO.FileInfo(full)
            Dim fext As String = IO.Path.GetExtension(full).ToLower.Replace(".", "")
            Dim bShrink As Boolean = False
            ' The extension is lower-cased and stripped of its dot, so .JPG and .Tif match, while
            ' .tiff does not.
            If fext = "jpg" Or fext = "jpeg" Or fext = "tif" Then
                ' Only the dimensions are read here; the Using releases the file so it can be
                ' opened again below.
                Using original As System.Drawing.Bitmap = CType(System.Drawing.Image.FromFile(full.Replace("\"c, IO.Path.DirectorySeparatorChar)), System.Drawing.Bitmap)
                    If original.Width > size Or original.Height > size Then
                        bmp_w = original.Width
                        bmp_h = original.Height
                        bShrink = True
                    End If
                End Using
            End If
            If bShrink = False Then
                jpegPress = full
                Exit Function
            End If
            Dim w As Integer, h As Integer
            ' The longer side becomes size and the other keeps the ratio. Example: 4000×3000 with
            ' size 1600 gives w = 1600 and h = CInt(1600 × 3000 / 4000) = 1200; a square image
            ' takes the Else branch, and both sides become size.
            If bmp_w > bmp_h Then
                h = CInt(size * bmp_h / bmp_w)
                w = size
            Else
                w = CInt(size * bmp_w / bmp_h)
                h = size
            End If
            Dim fpath As String = My.Application.Info.DirectoryPath & "\temp.jpg"
            Using scaled As System.Drawing.Bitmap = New System.Drawing.Bitmap(w, h)
                Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(scaled)
                Dim img As New Bitmap(full.Replace("\"c, IO.Path.DirectorySeparatorChar))
                g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                g.DrawImage(img, 0, 0, w, h)
                img.Dispose()
                g.Dispose()
                scaled.Save(fpath.Replace("\"c, IO.Path.DirectorySeparatorChar), System.Drawing.Imaging.ImageFormat.Jpeg)
                Dim fi As New IO.FileInfo(fpath)
                ' The temporary copy takes the original file's dates.
                fi.CreationTime = dt.CreationTime
                fi.LastWriteTime = dt.LastWriteTime
                jpegPress = fpath
            End Using
        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' trash = 1 sends the file to the recycle bin. Any exception gives False.
    ''' </summary>
    Private Function myDeleteFile(path As String, Optional trash As Integer = 0) As Boolean
        Try
            If trash = 1 Then
                My.Computer.FileSystem.DeleteFile(path, _
                        Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, _
                        Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin)
            Else
                System.IO.File.Delete(path)
            End If
        Catch ex As Exception
            myDeleteFile = False
            Exit Function
        End Try
        myDeleteFile = True
    End Function

    ''' <summary>
    ''' Compares rather than copies. Each file in frompath that also exists in topath and passes the
    ''' extension filter goes through checkVerify, and a 〇 or × line is printed. Each subfolder
    ''' accepted by isTargetFolder is then handled the same way against the same-named folder under
    ''' topath. Returns 0 when finished, when topath is missing or when the file list cannot be
    ''' read; -1 when subfolders cannot be listed; and -999 on user abort. Any nonzero result from a
    ''' subfolder is returned at once, skipping its remaining siblings.
    ''' </summary>
    Private Function CopyFolderFileVF(frompath As String, topath As String, foverupdate As Boolean, _
                                        fdelete As Integer, fdelask As Integer, frecycle As Integer, _
                                        ftimestamp As Boolean, fverify As Integer, _
                                        arrExt As ArrayList, arrExtXor As ArrayList) As Integer
        Dim fromts As common.ST_DATE
        Dim tots As common.ST_DATE

        Invoke(my_dlg_TextBox6_Text, frompath)
        Invoke(my_dlg_TextBox7_Text, "べリファイ数 " & Format(ncopyall(idxTarget), "0"))

        Dim chkError As Boolean

        ' Both roots lose one trailing backslash so that joining with \ below gives a single
        ' separator.
        Dim totopath As String
        If VB.Right(topath, 1) = "\" Then
            totopath = VB.Left(topath, Len(topath) - 1)
        Else
            totopath = topath
        End If
        Dim fromPath2 As String
        If VB.Right(frompath, 1) = "\" Then
            fromPath2 = VB.Left(frompath, Len(frompath) - 1)
        Else
            fromPath2 = frompath
        End If
        ' With On Error GoTo, a runtime error jumps to a handler that sets chkError and resumes at
        ' the next statement, so failures show up as chkError checks rather than exceptions.
        On Error GoTo myError0
        chkError = False
        If System.IO.Directory.Exists(totopath & "\") Then
        Else
            Exit Function
        End If

        Dim arrFiles As String()
        Dim fn As String
        Dim ndateTo As Date
        Dim ndateFrom As Date
        Dim rc As Integer
        Dim fsubfolder As String
        Dim sublevel As Integer
        Dim nin, nout, nerr As Integer
        On Error GoTo myError1
        nin = 0 : nout = 0 : nerr = 0
        chkError = False
        ' If the listing fails, myError1 sets chkError and the folder is counted as one error and
        ' skipped.
        arrFiles = System.IO.Directory.GetFiles(fromPath2 & "\", "*.*")
        If chkError Then ' エラー発生
            nCopyError(idxTarget) += 1
            Exit Function
        End If

        Dim f As String
        Dim dirinfo As DirectoryInfo

        For Each f In arrFiles

            ' Unlike DeleteAllFolders, the abort message always prints, and -999 is passed up
            ' through every level of the recursion.
            If bWaiting Then
                If MessageBox.Show("中断しますか？", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = _
                    Windows.Forms.DialogResult.Yes Then
                    factivate = False
                End If
                bWaiting = False
            End If
            If factivate = False Then
                myPrintLine(1, "中断しました。")
                Return -999
            End If

            dirinfo = New DirectoryInfo(f)
            fn = dirinfo.Name
            Dim foverw As Boolean = True
            Dim newfile As Boolean = False
            ' newfile is True when the destination already holds a file of the same name; only
            ' such pairs are compared, so files missing at the destination are passed over without
            ' a message.
            If System.IO.File.Exists(totopath & "\" & fn) Then
                newfile = True
                ndateFrom = FileDateTime(f)
                ndateTo = FileDateTime(totopath & "\" & fn)
                tots.year = ndateTo.Year
                tots.month = ndateTo.Month
                tots.day = ndateTo.Day
                tots.hour = ndateTo.Hour
                tots.minute = ndateTo.Minute
                tots.second = ndateTo.Second

                fromts.year = ndateFrom.Year
                fromts.month = ndateFrom.Month
                fromts.day = ndateFrom.Day
                fromts.hour = ndateFrom.Hour
                fromts.minute = ndateFrom.Minute
                fromts.second = ndateFrom.Second
                If common.datecmp(fromts, tots) = 0 Then
                End If
            End If

            If foverw Then ' コピー決定
                ' Files rejected by the extension lists are counted in nin and not compared.
                If INITextIO.isTargetExt(fn, arrExt, arrExtXor) = False Then
                    nin += 1
                    foverw = False
                End If
            End If

            If foverw = True And newfile = True Then ' ファイル比較

                ' Reset so that an earlier On Error jump does not mark this pair as different.
                chkError = False
                Invoke(my_dlg_TextBox7_Text, "べリファイ数 " & Format(ncopyall(idxTarget), "0") & " " & fn)
                Application.DoEvents()
                If chkError = False Then
                    Dim inFile As String = fromPath2 & "\" & fn
                    Dim outFile As String = totopath & "\" & fn
                    If checkVerify(inFile, outFile) = False Then
                        chkError = True
                    End If
                    If chkError Then
                        myPrintLine(1, "× " & fromPath2 & "\" & fn & " <---> " & totopath & "\" & fn)
                        nCopyError(idxTarget) += 1
                        nerr += 1

                    Else
                        myPrintLine(1, "〇 " & fromPath2 & "\" & fn & " <---> " & totopath & "\" & fn)
                        nout += 1
                        ncopyall(idxTarget) += 1
                    End If
                End If
            End If

            Application.DoEvents()
        Next
        ' This folder's mismatches are added to the run-wide nUnmatch and summarised.
        If nerr > 0 Then
            nUnmatch += nerr
            myPrintLine(1, "  " & nerr.ToString & "個のファイルが違います。")
            myPrintLine(1, "  ")
        End If

        chkError = False

        Dim fromFolders() As String
        fromFolders = System.IO.Directory.GetDirectories(fromPath2 & "\")
        If chkError Then ' エラー発生
            nCopyError(idxTarget) += 1
            Return -1
        End If
        For Each folderx In fromFolders ' サブフォルダの処理

            If INITextIO.isTargetFolder(folderx, arrExt, arrExtXor) = False Then Continue For
            ' toのフォルダ名作る
            If bWaiting Then
                If MessageBox.Show("中断しますか？", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = _
                    Windows.Forms.DialogResult.Yes Then
                    factivate = False
                End If
                bWaiting = False
            End If
            If factivate = False Then
                myPrintLine(1, "中断しました。")
                Return -999
            End If

            ' Builds the destination subfolder by appending everything from the last \ of folderx.
            ' Example: folderx D:\src\photos with totopath E:\dst gives E:\dst\photos.
            fsubfolder = totopath
            For sublevel = Len(folderx) To 1 Step -1
                If Mid(folderx, sublevel, 1) = "\" Then
                    fsubfolder += Mid(folderx, sublevel)
                    Exit For
                End If

            Next
            ' The recursive call returns 0 without comparing anything if that destination folder
            ' does not exist.
            rc = CopyFolderFileVF(folderx, fsubfolder, foverupdate, fdelete, fdelask, frecycle, ftimestamp, fverify, arrExt, arrExtXor)
            If rc <> 0 Then Return rc

            Application.DoEvents()
        Next
        Return 0
' Both handlers flag the error and resume at the statement after the one that failed.
myError0:
        chkError = True
        Resume Next
myError1:
        chkError = True
        Resume Next

    End Function

    ''' <summary>
    ''' A path ending in "\" or "/" yields an empty string.
    ''' </summary>
    Private Function getLastPath(lvl As Integer, sz As String) As String
        ' Splits on both separators and returns the last piece. Example: C:\a/b.txt gives b.txt.
        Dim strArray As String() = sz.Split("\"c, "/"c)
        Return strArray(strArray.Length - 1)
    End Function


End Class
