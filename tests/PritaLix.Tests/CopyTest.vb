''' <summary>
''' Runs copy jobs end to end on temporary folders and checks the resulting file trees, the result
''' text in TextBox7 and the logs under Dir. Each test builds folders with NewDir from path and
''' content pairs, registers one job with Setup and Job, then drives the form inside Run and calls
''' Copy. Press answers the message that an action raises with the given result, and returns that
''' message's text for comparison.
''' </summary>
Public Class CopyTest

    ''' <summary>
    ''' Reads the day's log, whose name is "log", then the month and day as four digits, then
    ''' "_0.txt".
    ''' </summary>
    Private Shared Function TodaysLog() As String
        Return File.ReadAllText(Path.Combine(Dir, "log", "log" & Now.ToString("MMdd") & "_0.txt"))
    End Function

    ''' <summary>
    ''' Returns paths relative to d, each cut after d and its separator and sorted ordinally;
    ''' subfolder names keep the platform separator, which the expectations write as '/'.
    ''' </summary>
    Private Shared Function Names(d As String) As String()
        Return Directory.GetFiles(d, "*", SearchOption.AllDirectories).Select(Function(x) x.Substring(d.Length + 1)).OrderBy(Function(x) x, StringComparer.Ordinal).ToArray()
    End Function

    ''' <summary>Job 4: a copy with its options and filter, its logs and its result line.</summary>
    <Fact>
    Public Sub CopiesWithTheTabsOptions()
        Dim src = NewDir("a.jpg", "a", "newer.jpg", "new", "same.jpg", "src", "old.jpg", "src", "b.txt", "b", "c.tmp", "c", "skip/d.jpg", "d", "other/e.jpg", "e")
        Dim dst = NewDir("newer.jpg", "dst", "same.jpg", "dst", "old.jpg", "dst", "extra.jpg", "x", "gone/f.jpg", "f")
        ' Times are set an hour back. The source newer.jpg is 10 s newer and gets copied, same.jpg
        ' is only 2 s newer and is left alone, and old.jpg keeps its newer destination, as the
        ' content checks show.
        Dim t As Date = Now.AddHours(-1)
        File.SetLastWriteTime(Path.Combine(dst, "newer.jpg"), t)
        File.SetLastWriteTime(Path.Combine(src, "newer.jpg"), t.AddSeconds(10))
        File.SetLastWriteTime(Path.Combine(dst, "same.jpg"), t)
        File.SetLastWriteTime(Path.Combine(src, "same.jpg"), t.AddSeconds(2))
        File.SetLastWriteTime(Path.Combine(src, "old.jpg"), t)
        File.SetLastWriteTime(Path.Combine(dst, "old.jpg"), t.AddSeconds(10))
        Setup({Job("A", src, dst)})
        Run(Sub(f)
                f.CheckBox1.Checked = True
                f.CheckBox3.Checked = True
                f.CheckBox2.Checked = True
                f.CheckBox4.Checked = True
                ' By the expected tree, only .jpg files arrive, b.txt and c.tmp stay behind, and
                ' of the subfolders only skip's file is copied.
                f.TextBox9.Text = "jpg,/tmp,\skip"
                Copy(f)
                Assert.StartsWith("☆OK", f.TextBox7.Text)
                ' The 3 copies are a.jpg, newer.jpg and skip/d.jpg; the one deletion is extra.jpg
                ' and the one folder deletion is gone. The separators are full-width spaces and
                ' must match exactly.
                Assert.Contains("コピー = 3　削除 = 1　フォルダ削除 = 1", f.TextBox7.Text)
            End Sub)
        Assert.Equal({"a.jpg", "newer.jpg", "old.jpg", "same.jpg", "skip/d.jpg"}, Names(dst))
        Assert.Equal("new", File.ReadAllText(Path.Combine(dst, "newer.jpg")))
        Assert.Equal("dst", File.ReadAllText(Path.Combine(dst, "same.jpg")))
        Assert.Equal("dst", File.ReadAllText(Path.Combine(dst, "old.jpg")))
        Dim log = TodaysLog()
        Assert.Contains("V a.jpg", log)
        Assert.Matches("削除 .*extra\.jpg", log)
        Assert.StartsWith(src & " -> " & dst & " ", File.ReadAllText(Path.Combine(Dir, "log", "exec.txt")))
    End Sub

    ''' <summary>Job 4: a source folder that does not exist stops the run before anything is copied.</summary>
    <Fact>
    Public Sub RefusesAMissingSource()
        Dim dst = NewDir()
        ' The missing source lies inside dst, so an empty dst afterwards also shows that no folder
        ' was made for it.
        Setup({Job("A", dst & "/none", dst)})
        Run(Sub(f)
                Assert.Equal("Tab1 コピー元フォルダの指定誤り。", Press(Sub() Copy(f), DialogResult.OK))
            End Sub)
        Assert.Empty(Directory.GetFileSystemEntries(dst))
    End Sub

    ''' <summary>Job 4 with "ごみ箱": what only the destination holds goes to the trash.</summary>
    <Fact>
    Public Sub DeletesToTheTrash()
        Dim src = NewDir("a.txt", "a")
        Dim dst = NewDir("extra.txt", "x")
        Dim data = NewDir()
        ' TrashFileSystem puts the trash under XDG_DATA_HOME when it is set, so the trash lands in
        ' a temporary folder; the variable stays set for the rest of the process.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", data)
        Setup({Job("A", src, dst)})
        Run(Sub(f)
                f.CheckBox2.Checked = True
                f.CheckBox7.Checked = True
                Copy(f)
                Assert.StartsWith("☆OK", f.TextBox7.Text)
            End Sub)
        Assert.Equal({"a.txt"}, Names(dst))
        Assert.Equal("x", File.ReadAllText(Path.Combine(data, "Trash", "files", "extra.txt")))
        ' The Path line holds the full path run through Uri.EscapeUriString, so this match needs a
        ' dst path that escaping leaves unchanged.
        Assert.Contains("Path=" & dst & "/extra.txt", File.ReadAllText(Path.Combine(data, "Trash", "info", "extra.txt.trashinfo")))
    End Sub

    ''' <summary>Job 4: with "ask first" set, a folder the source lacks is kept when the answer is No.</summary>
    <Fact>
    Public Sub AsksBeforeDeletingAFolder()
        Dim src = NewDir("a.txt", "a")
        Dim dst = NewDir("gone/b.txt", "b")
        Setup({Job("A", src, dst)})
        Run(Sub(f)
                f.CheckBox2.Checked = True
                f.CheckBox6.Checked = True
                ' Answering No keeps gone/b.txt, while a.txt is still copied.
                Assert.StartsWith("このフォルダを削除しますか？", Press(Sub() Copy(f), DialogResult.No))
            End Sub)
        Assert.Equal({"a.txt", "gone/b.txt"}, Names(dst))
    End Sub

    ''' <summary>Job 4: a JPEG is shrunk to the long side set, keeping its time stamp.</summary>
    <Fact>
    Public Sub ShrinksJpegs()
        Dim src = NewDir()
        Dim dst = NewDir()
        ' A 4000 x 3000 image with a long side of 1600 becomes 1600 x 1200, which keeps the 4:3
        ' ratio.
        Using bmp As New Drawing.Bitmap(4000, 3000)
            bmp.Save(Path.Combine(src, "p.jpg"), Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        Dim t As New Date(2020, 5, 6, 7, 8, 10)
        File.SetLastWriteTime(Path.Combine(src, "p.jpg"), t)
        Setup({Job("A", src, dst)})
        Run(Sub(f)
                f.NumericUpDown2.Value = 1600
                Copy(f)
            End Sub)
        Using img = Drawing.Image.FromFile(Path.Combine(dst, "p.jpg"))
            Assert.Equal(New Drawing.Size(1600, 1200), img.Size)
        End Using
        Assert.Equal(t, File.GetLastWriteTime(Path.Combine(dst, "p.jpg")))
        Assert.Contains("【圧縮】p.jpg", TodaysLog())
    End Sub

    ''' <summary>Job 5: with a history count of 2, the oldest generation is reused by the third copy;
    ''' where no generation folder can be made, nothing is copied.</summary>
    <Fact>
    Public Sub RotatesHistoryGenerations()
        Dim src = NewDir("a.txt", "a")
        Dim dst = NewDir()
        ' A file with the history folder's name sits where that folder would be made, so creating
        ' the folder inside blocked fails.
        Dim blocked = NewDir("_PritaLix履歴", "a file")
        Setup({Job("A", src, dst)})
        Run(Sub(f)
                ' With a count of 2, the three copies make generations 1, 2 and 3; after the
                ' third, folder 1 is gone and only 2 and 3 remain, with 3 also holding b.txt.
                f.TextBox4.Text = "2"
                Copy(f)
                Copy(f)
                File.WriteAllText(Path.Combine(src, "b.txt"), "b")
                Copy(f)
                Assert.StartsWith("☆OK", f.TextBox7.Text)
                f.TextBox2.Text = blocked
                Copy(f)
                Assert.DoesNotContain("☆OK", f.TextBox7.Text)
            End Sub)
        Dim gens = Path.Combine(dst, "_PritaLix履歴")
        Assert.Equal({"2", "3"}, Directory.GetDirectories(gens).Select(Function(x) Path.GetFileName(x)).OrderBy(Function(x) x).ToArray())
        Assert.Equal({"a.txt"}, Names(Path.Combine(gens, "2")))
        Assert.Equal({"a.txt", "b.txt"}, Names(Path.Combine(gens, "3")))
        Assert.Equal({"_PritaLix履歴"}, Names(blocked))
        Assert.Contains("履歴用フォルダの作成に失敗しました", TodaysLog())
    End Sub

    ''' <summary>Job 5, history mode: unchanged files move over from the previous generation.</summary>
    <Fact>
    Public Sub HistoryModeMovesUnchangedFiles()
        Dim src = NewDir("same.txt", "s", "changed.txt", "1")
        Dim dst = NewDir()
        Setup({Job("A", src, dst)})
        Run(Sub(f)
                ' With a count of 3 and CheckBox9 set, the second copy leaves generation 1 with
                ' only changed.txt, because same.txt moves into generation 2.
                f.TextBox4.Text = "3"
                f.CheckBox9.Checked = True
                Copy(f)
                File.WriteAllText(Path.Combine(src, "changed.txt"), "2")
                ' Moving the time a minute ahead makes the changed file newer than its copy in
                ' generation 1.
                File.SetLastWriteTime(Path.Combine(src, "changed.txt"), Now.AddMinutes(1))
                Copy(f)
            End Sub)
        Dim gens = Path.Combine(dst, "_PritaLix履歴")
        Assert.Equal({"changed.txt"}, Names(Path.Combine(gens, "1")))
        Assert.Equal({"changed.txt", "same.txt"}, Names(Path.Combine(gens, "2")))
        Assert.Equal("2", File.ReadAllText(Path.Combine(gens, "2", "changed.txt")))
    End Sub

    ''' <summary>Job 6: Button5 during a copy, answered Yes, stops it.</summary>
    <Fact>
    Public Sub StopsARunningCopy()
        Dim src = ManyFiles()
        Dim dst = NewDir()
        Setup({Job("A", src, dst)})
        Run(Sub(f)
                ' After the first click, Button5 reads 中断 while the worker runs; a second click
                ' asks before stopping.
                f.Button5.PerformClick()
                Assert.True(WaitFor(Function() f.Button5.Text = "中断"))
                Assert.Equal("中断しますか？", Press(Sub() f.Button5.PerformClick(), DialogResult.Yes))
                Assert.True(WaitFor(Function() Not f.BackgroundWorker2.IsBusy))
                Assert.StartsWith("※中断", f.TextBox6.Text)
            End Sub)
        ' The count is taken once the worker is idle and must be the same 500 ms later, so nothing
        ' is written after the stop.
        Dim n = Directory.GetFiles(dst).Length
        Assert.InRange(n, 0, 2999)
        Threading.Thread.Sleep(500)
        Assert.Equal(n, Directory.GetFiles(dst).Length)
    End Sub

    ''' <summary>Job 7: with the arrow turned up, files come back from the destination.</summary>
    <Fact>
    Public Sub RestoresFromTheDestination()
        Dim src = NewDir("a.txt", "a", "sub/b.txt", "b")
        Dim dst = NewDir()
        Setup({Job("A", src, dst)})
        Run(Sub(f)
                Copy(f)
                Directory.Delete(src, True)
                Directory.CreateDirectory(src)
                ' Button3 turns the direction arrow to ↑, and after a Yes the copy runs from dst
                ' back to src.
                f.Button3.PerformClick()
                Assert.Equal("↑", f.dir.Text)
                Press(Sub() Copy(f), DialogResult.Yes)
                Assert.StartsWith("☆OK", f.TextBox7.Text)
            End Sub)
        Assert.Equal({"a.txt", "sub/b.txt"}, Names(src))
    End Sub

    ''' <summary>Job 7: a restore with history finds no generation to restore from.</summary>
    <Fact>
    Public Sub RestoreNeedsHistoryFolders()
        Dim src = NewDir("a.txt", "a")
        Dim dst = NewDir("a.txt", "old")
        Setup({Job("A", src, dst)})
        Run(Sub(f)
                ' dst holds a.txt but no _PritaLix履歴 folder, so with a history count set the
                ' restore finds no generation and src keeps "a".
                f.TextBox4.Text = "3"
                f.Button3.PerformClick()
                Press(Sub() Copy(f), DialogResult.Yes)
            End Sub)
        Assert.Equal("a", File.ReadAllText(Path.Combine(src, "a.txt")))
        Assert.Contains("履歴用フォルダ無し", TodaysLog())
    End Sub

    ''' <summary>Job 8: compare mode compares the files in both folders and copies nothing.</summary>
    <Fact>
    Public Sub ComparesWithoutCopying()
        Dim src = NewDir("same.txt", "1", "diff.txt", "2", "only.txt", "3")
        Dim dst = NewDir("same.txt", "1", "diff.txt", "X")
        Setup({Job("A", src, dst)})
        Run(Sub(f)
                ' In compare mode the confirmation is answered Yes; diff.txt and only.txt make the
                ' result ※NG, and neither folder changes.
                f.CheckBox8.Checked = True
                Assert.StartsWith("ファイル比較モードです。", Press(Sub() Copy(f), DialogResult.Yes))
                Assert.StartsWith("※NG", f.TextBox7.Text)
            End Sub)
        Assert.Equal({"diff.txt", "only.txt", "same.txt"}, Names(src))
        Assert.Equal({"diff.txt", "same.txt"}, Names(dst))
        Assert.Equal("X", File.ReadAllText(Path.Combine(dst, "diff.txt")))
        ' Log lines end in CRLF; same.txt gets exactly one 〇 line and diff.txt exactly one × line.
        Dim log = TodaysLog().Split({vbCrLf}, StringSplitOptions.None)
        Assert.Single(log, Function(l) l.StartsWith("〇 ") And l.Contains("same.txt"))
        Assert.Single(log, Function(l) l.StartsWith("× ") And l.Contains("diff.txt"))
    End Sub

    ''' <summary>Job 10: the log that Button6 opens is there after a copy.</summary>
    <Fact>
    Public Sub TodaysLogIsThere()
        Dim src = NewDir("a.txt", "a")
        Setup({Job("A", src, NewDir())})
        Run(Sub(f)
                Copy(f)
                ' Button6 is clicked after the copy; the day's log lists the copied file after two
                ' spaces, and exec.txt is written too.
                f.Button6.PerformClick()
            End Sub)
        Assert.Contains("  a.txt", TodaysLog())
        Assert.True(File.Exists(Path.Combine(Dir, "log", "exec.txt")))
    End Sub

End Class
