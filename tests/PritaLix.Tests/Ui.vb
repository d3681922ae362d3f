Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives PritaLix.Form1 as its user does: on a UI thread of its own, beside the program's
''' log.ini and env.ini, answering the modal windows it opens.
''' </summary>
Public Module Ui

    ''' <summary>The program's folder, where log.ini, env.ini and log\ are kept.</summary>
    Public ReadOnly Dir As String = Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location)

    ''' <summary>A log.ini line of a job with no options set.</summary>
    Public Function Job(name As String, src As String, dst As String) As String
        Return src & "," & dst & ",0,0,0," & New String("0"c, 24) & ",0000000,0,0," & name & ",1,0,0,,0,0,0,0," & New String("0"c, 31) & ",0,"
    End Function

    ''' <summary>Writes log.ini and env.ini, and empties log\.</summary>
    Public Sub Setup(jobs As String(), Optional tabs As Integer = 1, Optional tree As Integer = 0)
        File.WriteAllText(Path.Combine(Dir, "log.ini"), String.Join(vbCrLf, jobs) & vbCrLf)
        File.WriteAllText(Path.Combine(Dir, "env.ini"), "Zenlists=" & tabs & vbCrLf & "Treeview=" & tree & vbCrLf)
        If Directory.Exists(Path.Combine(Dir, "log")) Then Directory.Delete(Path.Combine(Dir, "log"), True)
    End Sub

    ''' <summary>A new empty folder, with the given files (name, text) in it.</summary>
    Public Function NewDir(ParamArray files As String()) As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "pritalix-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(d)
        For i As Integer = 0 To files.Length - 2 Step 2
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(d, files(i))))
            File.WriteAllText(Path.Combine(d, files(i)), files(i + 1))
        Next
        Return d
    End Function

    ' One UI thread for all tests, as the program has one: Mono's window system serves the
    ' thread that first used it.
    Private ReadOnly Work As New Concurrent.BlockingCollection(Of Action)
    Private ReadOnly UiThread As Thread = StartUiThread()

    Private Function StartUiThread() As Thread
        Dim t As New Thread(Sub()
                                Do
                                    Work.Take()()
                                Loop
                            End Sub)
        t.IsBackground = True
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        Return t
    End Function

    ''' <summary>
    ''' Opens Form1 on the UI thread, runs body there, then closes the window. A failure in body
    ''' fails the test.
    ''' </summary>
    Public Sub Run(body As Action(Of PritaLix.Form1))
        Dim err As Exception = Nothing
        Dim done As New ManualResetEvent(False)
        Work.Add(
            Sub()
                Dim f As PritaLix.Form1 = Nothing
                Try
                    f = New PritaLix.Form1()
                    f.Show()
                    Application.DoEvents()
                    body(f)
                Catch ex As Exception
                    err = ex
                Finally
                    If f IsNot Nothing AndAlso Not f.IsDisposed Then
                        WaitFor(Function() Not f.BackgroundWorker2.IsBusy)
                        f.Close()
                        f.Dispose()
                    End If
                    done.Set()
                End Try
            End Sub)
        done.WaitOne()
        If err IsNot Nothing Then Throw New Exception(err.Message, err)
    End Sub

    ''' <summary>Lets the window work until cond holds; False after the time is up.</summary>
    Public Function WaitFor(cond As Func(Of Boolean), Optional seconds As Integer = 30) As Boolean
        Dim limit As Date = Now.AddSeconds(seconds)
        While Not cond()
            If Now > limit Then Return False
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Return True
    End Function

    ''' <summary>Presses Button5 for a plain run and waits until it has ended.</summary>
    Public Sub Copy(f As PritaLix.Form1)
        f.Button5.PerformClick()
        Assert.True(WaitFor(Function() Not f.BackgroundWorker2.IsBusy))
    End Sub

    ''' <summary>
    ''' Does act, and answers the modal window it opens (a message box or one of the program's
    ''' dialogs) with result, after prepare has set the window as the user would. Returns the
    ''' message box's text, or the dialog's title.
    ''' </summary>
    Public Function Press(act As Action, result As DialogResult, Optional prepare As Action(Of Form) = Nothing) As String
        Dim text As String = Nothing
        Dim done As New ManualResetEvent(False)
        Dim t As New Thread(
            Sub()
                Dim limit As Date = Now.AddSeconds(60)
                While Now < limit
                    Thread.Sleep(50)
                    Dim forms As Form()
                    Try
                        forms = Application.OpenForms.Cast(Of Form).ToArray()
                    Catch ex As InvalidOperationException
                        Continue While
                    End Try
                    Dim dlg As Form = forms.FirstOrDefault(Function(x) x.Modal AndAlso x.Visible)
                    If dlg Is Nothing Then Continue While
                    Dim field = dlg.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                    text = If(field Is Nothing, dlg.Text, CStr(field.GetValue(dlg)))
                    dlg.Invoke(Sub()
                                   If prepare IsNot Nothing Then prepare(dlg)
                                   dlg.DialogResult = result
                               End Sub)
                    While Application.OpenForms.Cast(Of Form).Contains(dlg) And Now < limit
                        Thread.Sleep(20)
                    End While
                    done.Set()
                    Exit Sub
                End While
            End Sub)
        t.IsBackground = True
        t.Start()
        act()
        Assert.True(WaitFor(Function() done.WaitOne(0)), "no window to answer")
        Return text
    End Function

    ''' <summary>Raises a control's event as the window system would, for what has no
    ''' PerformClick: a double-click on the tab strip, a drop onto a box.</summary>
    Public Sub Raise(c As Control, onEvent As String, e As EventArgs)
        GetType(Control).GetMethod(onEvent, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {e})
    End Sub

    ''' <summary>A source folder of 3000 files, for a copy that runs long enough to be stopped.</summary>
    Public Function ManyFiles() As String
        Dim src = NewDir()
        For i As Integer = 1 To 3000
            File.WriteAllText(Path.Combine(src, i & ".txt"), "x")
        Next
        Return src
    End Function

End Module
