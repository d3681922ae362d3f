''' <summary>
''' Checks Form1's timer-driven runs. Pick opens a schedule grid with its button, ticks boxes by
''' zero-based index and answers OK. NextRun builds the caption that Button5 is expected to show.
''' Each test picks a mode in ComboBox1 (1 for weekdays, 2 for dates), sets the weekday or date
''' boxes and the hour boxes, and starts with Button5. It then waits for Timer1 to run the copy or
''' show the next run, and answers Yes to Button5's prompt to stop the timer.
''' </summary>
Public Class ScheduleTest

    ''' <summary>Ticks the check boxes of a Form5 / Form6 / Form7 grid, then presses OK.</summary>
    Private Shared Sub Pick(button As Button, ParamArray boxes As Integer())
        Press(Sub() button.PerformClick(), DialogResult.OK, Sub(dlg)
                                                                For Each i In boxes
                                                                    ' Whichever button opened it, the dialog is cast to
                                                                    ' PritaLix.Form5, and box i is arrCheck(i).
                                                                    CType(CType(dlg, PritaLix.Form5).arrCheck(i), CheckBox).Checked = True
                                                                Next
                                                            End Sub)
    End Sub

    Private Shared Function NextRun(d As Date, hour As Integer) As String
        ' Weekday counts 1 for Sunday to 7 for Saturday; month, day and hour are written without
        ' zero padding.
        Return "次回 " & d.Month & "月" & d.Day & "日(" & PritaLix.common.Cmn_GetWeekSpellKanji(Weekday(d)) & ") " & hour & "時"
    End Function

    ''' <summary>Job 9: in weekday mode the copy waits for its hour, runs, and can be cancelled.</summary>
    <Fact>
    Public Sub RunsWhenTheHourComes()
        Dim src = NewDir("a.txt", "a")
        Dim dst = NewDir()
        Setup({Job("A", src, dst)})
        Run(Sub(f)
                f.ComboBox1.SelectedIndex = 1
                ' Box index is Weekday minus 1, so today and tomorrow are ticked; on a Wednesday
                ' (Weekday 4) that is boxes 3 and 4.
                Pick(f.Button8, Weekday(Now) - 1, Weekday(Now.AddDays(1)) - 1)
                Assert.Contains(PritaLix.common.Cmn_GetWeekSpellKanji(Weekday(Now)) & ",", f.TextBox5.Text)
                ' The hour boxes run from 0 to 23; Mod 24 turns hour 23's neighbour into 0.
                Pick(f.Button9, Now.Hour, (Now.Hour + 1) Mod 24)
                ' TextBox8 lists the picked hours with two digits, each followed by a comma.
                Assert.Contains(Now.Hour.ToString("00") & ",", f.TextBox8.Text)
                f.Button5.PerformClick()
                ' The current weekday and hour are both allowed, so the copy runs without waiting
                ' for the next hour.
                Assert.True(WaitFor(Function() File.Exists(Path.Combine(dst, "a.txt")), 20))
                Assert.True(WaitFor(Function() f.Button5.Text.StartsWith("次回 "), 20))
                ' The source box stays locked while the timer waits.
                Assert.False(f.TextBox1.Enabled)
                Assert.Equal("タイマー中断しますか？", Press(Sub() f.Button5.PerformClick(), DialogResult.Yes))
                Assert.False(f.Timer1.Enabled)
                Assert.Equal("コピー開始", f.Button5.Text)
                Assert.True(f.TextBox1.Enabled)
            End Sub)
    End Sub

    ''' <summary>Job 9: a schedule with no hour, or no weekday or day, is refused.</summary>
    <Fact>
    Public Sub RefusesAnEmptySchedule()
        Setup({Job("A", NewDir(), NewDir())})
        Run(Sub(f)
                ' Mode 1 sets only a weekday, leaving the hours empty; mode 2 sets only an hour,
                ' leaving the dates empty. Each case expects the message for its empty part.
                For Each c In {New With {.Mode = 1, .Button = f.Button8, .Message = "予約時刻を1つ以上設定してください。"},
                               New With {.Mode = 2, .Button = f.Button9, .Message = "日付を1つ以上設定してください。"}}
                    f.ComboBox1.SelectedIndex = c.Mode
                    Pick(c.Button, 3)
                    ' The refusal comes as a message box, and Timer1 must not start.
                    Assert.Equal(c.Message, Press(Sub() Copy(f), DialogResult.OK))
                    Assert.False(f.Timer1.Enabled)
                Next
            End Sub)
    End Sub

    ''' <summary>Timer1: while waiting, Button5 shows the next hour the weekday or date mask allows.</summary>
    <Fact>
    Public Sub ShowsTheNextRun()
        ' Two days ahead keeps the next run off today, whatever the hour.
        Dim d = Today.AddDays(2)
        Setup({Job("A", NewDir(), NewDir())})
        Run(Sub(f)
                f.ComboBox1.SelectedIndex = 1
                Pick(f.Button8, Weekday(d) - 1)
                Pick(f.Button9, 5)
                Copy(f)
                Assert.True(WaitFor(Function() f.Button5.Text.StartsWith("次回"), 10))
                Assert.Equal(NextRun(d, 5), f.Button5.Text)
                Press(Sub() f.Button5.PerformClick(), DialogResult.Yes)
                f.ComboBox1.SelectedIndex = 2
                ' Date mode ticks d's day of the month; hour 5 is still set from before, so the
                ' caption is the same as in weekday mode.
                Pick(f.Button11, d.Day - 1)
                Copy(f)
                Assert.True(WaitFor(Function() f.Button5.Text.StartsWith("次回"), 10))
                Assert.Equal(NextRun(d, 5), f.Button5.Text)
                Press(Sub() f.Button5.PerformClick(), DialogResult.Yes)
            End Sub)
    End Sub

End Class
