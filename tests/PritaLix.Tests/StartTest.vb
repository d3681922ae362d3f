''' <summary>
''' Checks what Form1 shows at start: one tab for each of the first Zenlists jobs of log.ini, the
''' first job in the boxes, and every job in ListView1. With INITextIO.logNo set, it reads log2.ini
''' and names it in the title.
''' </summary>
Public Class StartTest

    ''' <summary>Job 1: the window opens with the jobs of log.ini and env.ini.</summary>
    <Fact>
    Public Sub OpensTheSavedJobsAsTabs()
        ' There are three jobs but Zenlists is 2, so two tabs open while the list still shows all
        ' three.
        Setup({Job("ジョブA", "/tmp/a1", "/tmp/b1"), Job("ジョブB", "/tmp/a2", "/tmp/b2"), Job("ジョブC", "/tmp/a3", "/tmp/b3")}, tabs:=2)
        Run(Sub(f)
                Assert.Equal(New String() {"ジョブA", "ジョブB"}, f.TabControl1.TabPages.Cast(Of TabPage).Select(Function(p) p.Text).ToArray())
                Assert.Equal("/tmp/a1", f.TextBox1.Text)
                Assert.Equal("/tmp/b1", f.TextBox2.Text)
                Assert.Equal(New String() {"ジョブA", "ジョブB", "ジョブC"}, f.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
                Assert.Equal("PritaLix", f.Text)
            End Sub)
    End Sub

    ''' <summary>Job 1, started with the number 2: log2.ini, named in the title.</summary>
    <Fact>
    Public Sub StartedWithANumberUsesItsLog()
        Setup({Job("ジョブA", "/tmp/a1", "/tmp/b1")})
        File.WriteAllText(Path.Combine(Dir, "log2.ini"), Job("二番", "/tmp/x", "/tmp/y") & vbCrLf)
        ' logNo is shared state read when Form1 starts; the Finally resets it so that later tests
        ' read log.ini.
        PritaLix.INITextIO.logNo = 2
        Try
            Run(Sub(f)
                    Assert.Equal("PritaLix (Log2.ini使用)", f.Text)
                    Assert.Equal("二番", f.TabControl1.TabPages(0).Text)
                End Sub)
        Finally
            PritaLix.INITextIO.logNo = 0
        End Try
    End Sub

End Class
