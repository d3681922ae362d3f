''' <summary>
''' Checks that edits made in Form1's fields stay with their tab and reach log.ini. Each test writes
''' log.ini with Setup and drives the window on the UI thread through Run. It reads the file back
''' with Lines only after Run returns, because the window writes the jobs when it closes. Drop
''' raises OnDragDrop directly with a one-item file-drop payload, since a drop has no PerformClick.
''' </summary>
Public Class EditTest

    Private Shared Function Lines() As String()
        ' Read only after Run has returned; until the window closes, the file still holds what
        ' Setup wrote.
        Return File.ReadAllLines(Path.Combine(Dir, "log.ini"))
    End Function

    Private Shared Sub Drop(box As TextBox, item As String)
        ' The payload is a FileDrop list of one path, with key state and point all zero and Copy
        ' as both the allowed and the chosen effect.
        Dim e As New DragEventArgs(New DataObject(DataFormats.FileDrop, {item}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)
        Raise(box, "OnDragDrop", e)
    End Sub

    ''' <summary>Job 2: a tab's edits (a folder dropped on its box among them) are kept when the
    ''' tab changes, and saved on closing.</summary>
    <Fact>
    Public Sub EditsOfATabAreSaved()
        ' The folder is real so that the drop is accepted; the file inside it serves the second
        ' drop.
        Dim dropped = NewDir("file.txt", "x")
        ' Setting tabs to 2 writes Zenlists=2 to env.ini, so both jobs open as tabs.
        Setup({Job("A", "/tmp/a1", "/tmp/b1"), Job("B", "/tmp/a2", "/tmp/b2")}, tabs:=2)
        Run(Sub(f)
                Drop(f.TextBox2, dropped)
                ' Dropping a file after the folder leaves the box holding the folder, as the next
                ' assert shows.
                Drop(f.TextBox2, Path.Combine(dropped, "file.txt"))
                Assert.Equal(dropped, f.TextBox2.Text)
                f.TextBox1.Text = "/tmp/新しい元"
                f.TextBox3.Text = "新しい名前"
                f.CheckBox1.Checked = True
                f.CheckBox3.Checked = True
                ' It is typed with a full-width comma but saved as "jpg;/tmp;", so the column is
                ' stored split at semicolons, each item followed by one.
                f.TextBox9.Text = "jpg，/tmp"
                Assert.Equal("新しい名前", f.TabControl1.TabPages(0).Text)
                ' Changing the tab is what stores tab 0's edits; TextBox1 then shows tab 1's
                ' source.
                f.TabControl1.SelectedIndex = 1
                Assert.Equal("/tmp/a2", f.TextBox1.Text)
            End Sub)
        ' Against Job's line, the checked CheckBox1 and CheckBox3 show as the 1 in the third and
        ' the eighth column, and the dropped folder becomes the destination.
        Assert.Equal("/tmp/新しい元," & dropped & ",1,0,0," & New String("0"c, 24) & ",0000000,1,0,新しい名前,1,0,0,jpg;/tmp;,0,0,0,0," & New String("0"c, 31) & ",0,", Lines()(0))
        Assert.Equal(Job("B", "/tmp/a2", "/tmp/b2"), Lines()(1))
    End Sub

    ''' <summary>Job 3: a tab is added by double-clicking the strip and deleted with Button7;
    ''' a tab with an empty folder box is not saved.</summary>
    <Fact>
    Public Sub TabsAreAddedAndDeleted()
        Setup({Job("A", "/tmp/a1", "/tmp/b1")})
        Run(Sub(f)
                ' A double-click on the strip adds an empty tab and selects it.
                Raise(f.TabControl1, "OnDoubleClick", EventArgs.Empty)
                Assert.Equal(2, f.TabControl1.TabPages.Count)
                Assert.Equal(1, f.TabControl1.SelectedIndex)
                Assert.Equal("", f.TextBox1.Text)
                ' Only the source is set and the folder box stays empty, so this tab must not be
                ' saved.
                f.TextBox1.Text = "/tmp/only-source"
                f.TextBox3.Text = "片方だけ"
                ' Going away and back stores the new tab's edits before it is deleted.
                f.TabControl1.SelectedIndex = 0
                f.TabControl1.SelectedIndex = 1
                f.Button7.PerformClick()
                Assert.Equal(1, f.TabControl1.TabPages.Count)
                Assert.Equal("/tmp/a1", f.TextBox1.Text)
                ' With one tab left, a second press leaves the count at 1.
                f.Button7.PerformClick()
                Assert.Equal(1, f.TabControl1.TabPages.Count)
            End Sub)
        Assert.Equal({Job("A", "/tmp/a1", "/tmp/b1")}, Lines())
    End Sub

    ''' <summary>Job 11: the jobs ticked in Form2a move to the front and become the tabs.</summary>
    <Fact>
    Public Sub PickedJobsBecomeTheTabs()
        Dim jobs = {Job("A", "/tmp/a1", "/tmp/b1"), Job("B", "/tmp/a2", "/tmp/b2"), Job("C", "/tmp/a3", "/tmp/b3")}
        Setup(jobs)
        Run(Sub(f)
                ' Button4 opens Form2a as a modal window; Press ticks the items in it and then
                ' answers OK.
                Press(Sub() f.Button4.PerformClick(), DialogResult.OK, Sub(dlg)
                                                                           Dim list = CType(dlg, PritaLix.Form2a).ListView1
                                                                           ' The items are ticked in the order 2, then 0, yet
                                                                           ' the tabs come out in list order, A then C.
                                                                           list.Items(2).Checked = True
                                                                           list.Items(0).Checked = True
                                                                       End Sub)
                Assert.Equal({"A", "C"}, f.TabControl1.TabPages.Cast(Of TabPage).Select(Function(p) p.Text).ToArray())
                ' While the window is open, log.ini is left as it was.
                Assert.Equal(jobs, Lines())
                f.TabControl1.SelectedIndex = 1
                Assert.Equal("/tmp/a3", f.TextBox1.Text)
                ' Cancel leaves the picked tabs as they are.
                Press(Sub() f.Button4.PerformClick(), DialogResult.Cancel)
                Assert.Equal(2, f.TabControl1.TabPages.Count)
            End Sub)
    End Sub

End Class
