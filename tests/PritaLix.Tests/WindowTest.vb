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
                Press(Sub() f.Button13.PerformClick(), DialogResult.Yes)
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
                Press(Sub() f.Button14.PerformClick(), DialogResult.Yes)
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
                Press(Sub() f.Button15.PerformClick(), DialogResult.Cancel, Sub(dlg) listed = CType(dlg, PritaLix.Form8).ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
                Assert.Equal({"2", "10"}, listed)
                f.TextBox2.Text = NewDir()
                Assert.Equal("対象フォルダは存在しません。", Press(Sub() f.Button15.PerformClick(), DialogResult.OK))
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
                Assert.Equal("File Transporterを終了してよろしいですか？", Press(Sub() f.ToolStripMenuItem1.PerformClick(), DialogResult.No))
                Assert.False(f.IsDisposed)
                Press(Sub() f.ToolStripMenuItem1.PerformClick(), DialogResult.Yes)
                Assert.True(f.IsDisposed)
            End Sub)
    End Sub

    ''' <summary>Job 16: closing saves the jobs and the number of open tabs, and is refused while
    ''' a copy runs.</summary>
    <Fact>
    Public Sub ClosingSavesAndWaitsForTheCopy()
        Dim src = ManyFiles()
        Setup({Job("A", src, NewDir()), Job("B", "/tmp/a2", "/tmp/b2"), Job("C", "/tmp/a3", "/tmp/b3")})
        Run(Sub(f)
                f.Button5.PerformClick()
                Assert.True(WaitFor(Function() f.Button5.Text = "中断"))
                Assert.Equal("処理中です。中断してから終了してください。", Press(Sub() f.Close(), DialogResult.OK))
                Assert.False(f.IsDisposed)
                Press(Sub() f.Button5.PerformClick(), DialogResult.Yes)
                Assert.True(WaitFor(Function() Not f.BackgroundWorker2.IsBusy))
                Raise(f.TabControl1, "OnDoubleClick", EventArgs.Empty)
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
