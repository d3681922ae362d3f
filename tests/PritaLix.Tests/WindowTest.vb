Public Class WindowTest

    ''' <summary>Job 12: tree mode is turned on and off (each closes the window and holds at the
    ''' next start); while on, a copy lists the copied folders and a picked one shows its path.</summary>
    <Fact>
    Public Sub TreeModeShowsTheCopiedFolders()
        Dim src = NewDir("a.txt", "a", "sub/b.txt", "b")
        Setup({Job("A", src, NewDir())})
        Run(Sub(f)
                Assert.True(f.Button13.Visible)
                Assert.Equal(f.Label9.Width, f.ClientSize.Width)
                Dim r = Answer(DialogResult.Yes)
                f.Button13.PerformClick()
                Answered(r)
                Assert.True(f.IsDisposed)
            End Sub)
        Assert.Contains("Treeview=1", File.ReadAllText(Path.Combine(Dir, "env.ini")))
        Run(Sub(f)
                Assert.False(f.Button13.Visible)
                Assert.True(f.ClientSize.Width > f.Label9.Width)
                Copy(f)
                Dim root = f.TreeView1.Nodes(0)
                Assert.Equal(Path.GetFileName(src) & "<1>", root.Text)
                f.TreeView1.SelectedNode = root.Nodes(0)
                Assert.Equal("sub<1>", root.Nodes(0).Text)
                Assert.Equal(src & "/sub", f.TextBox6.Text.Replace("\", "/"))
                Dim r = Answer(DialogResult.Yes)
                f.Button14.PerformClick()
                Answered(r)
            End Sub)
        Run(Sub(f) Assert.True(f.Button13.Visible))
    End Sub

    ''' <summary>Job 13: Button15 lists the history generations of the destination in Form8.</summary>
    <Fact>
    Public Sub ListsTheHistoryFolders()
        Dim dst = NewDir("_PritaLix履歴/2/a.txt", "a", "_PritaLix履歴/10/a.txt", "a", "_PritaLix履歴/x/a.txt", "a")
        Setup({Job("A", NewDir(), dst)})
        Run(Sub(f)
                Dim listed As String() = Nothing
                Dim r = Answer(DialogResult.Cancel, Sub(dlg) listed = CType(dlg, PritaLix.Form8).ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
                f.Button15.PerformClick()
                Answered(r)
                Assert.Equal({"2", "10"}, listed)
                f.TextBox2.Text = NewDir()
                r = Answer(DialogResult.OK)
                f.Button15.PerformClick()
                Answered(r)
                Assert.Equal("対象フォルダは存在しません。", r.Text)
            End Sub)
    End Sub

    ''' <summary>Job 14: the help that Button10 opens stands beside the program.</summary>
    <Fact>
    Public Sub HelpIsBesideTheProgram()
        Setup({Job("A", "/tmp/a", "/tmp/b")})
        Run(Sub(f)
                Try
                    f.Button10.PerformClick()
                Catch ex As ComponentModel.Win32Exception
                    ' Under Mono the document does not reach a shell.
                End Try
            End Sub)
        Assert.True(File.Exists(Path.Combine(Dir, "pritalix.chm")))
    End Sub

    ''' <summary>Job 15: minimising hides the window behind the tray icon, whose menu shows it
    ''' again or exits after asking.</summary>
    <Fact>
    Public Sub HidesInTheTray()
        Setup({Job("A", "/tmp/a", "/tmp/b")})
        Run(Sub(f)
                f.WindowState = FormWindowState.Minimized
                Assert.True(WaitFor(Function() Not f.Visible, 5))
                Assert.True(f.NotifyIcon1.Visible)
                f.ToolStripMenuItem2.PerformClick()
                Assert.True(WaitFor(Function() f.Visible And f.WindowState = FormWindowState.Normal, 5))
                Assert.False(f.NotifyIcon1.Visible)
                Dim r = Answer(DialogResult.No)
                f.ToolStripMenuItem1.PerformClick()
                Answered(r)
                Assert.Equal("File Transporterを終了してよろしいですか？", r.Text)
                Assert.False(f.IsDisposed)
                r = Answer(DialogResult.Yes)
                f.ToolStripMenuItem1.PerformClick()
                Answered(r)
                Assert.True(f.IsDisposed)
            End Sub)
    End Sub

    ''' <summary>Job 16: closing saves the jobs and the number of open tabs, and is refused while
    ''' a copy runs.</summary>
    <Fact>
    Public Sub ClosingSavesAndWaitsForTheCopy()
        Dim src = NewDir()
        For i As Integer = 1 To 3000
            File.WriteAllText(Path.Combine(src, i & ".txt"), "x")
        Next
        Setup({Job("A", src, NewDir()), Job("B", "/tmp/a2", "/tmp/b2"), Job("C", "/tmp/a3", "/tmp/b3")})
        Run(Sub(f)
                f.Button5.PerformClick()
                Assert.True(WaitFor(Function() f.Button5.Text = "中断"))
                Dim r = Answer(DialogResult.OK)
                f.Close()
                Answered(r)
                Assert.Equal("処理中です。中断してから終了してください。", r.Text)
                Assert.False(f.IsDisposed)
                r = Answer(DialogResult.Yes)
                f.Button5.PerformClick()
                Answered(r)
                Assert.True(WaitFor(Function() Not f.BackgroundWorker2.IsBusy))
                GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.TabControl1, {EventArgs.Empty})
                f.TextBox1.Text = "/tmp/a4"
                f.TextBox2.Text = "/tmp/b4"
                f.TextBox3.Text = "D"
                f.Close()
                Assert.True(f.IsDisposed)
            End Sub)
        Assert.Contains("Zenlists=2", File.ReadAllText(Path.Combine(Dir, "env.ini")))
        Assert.Equal({"A", "D", "B", "C"}, File.ReadAllLines(Path.Combine(Dir, "log.ini")).Select(Function(l) l.Split(","c)(9)).ToArray())
    End Sub

End Class
