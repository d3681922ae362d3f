Imports PritaLix
Imports PritaLix.common

Public Class RulesTest

    ''' <summary>log.ini: every column is read, and written back as it was; a comma in a folder
    ''' or name stays inside its quotes.</summary>
    <Fact>
    Public Sub JobsRoundTripThroughLogIni()
        ' The hour mask is 24 characters long, with its first and last hours set.
        Dim hours = "1" & New String("0"c, 22) & "1"
        ' The day mask is 31 characters long, with its first and last days set.
        Dim days = "1" & New String("0"c, 29) & "1"
        ' Source and name each hold a comma, so they are quoted; the reader must keep quoted text
        ' as one column and the writer must quote it again for the last assert to hold.
        Dim line = """/src/元,1"",/dst/先,1,1,2," & hours & ",0100001,1,1,""日本語の,名前"",5,1,0,jpg;\docs;/tmp;,1,1,50,1600," & days & ",1,"
        Setup({line})
        INITextIO.INITextIO_Read()
        Assert.Equal(1, INITextIO.nProjects)
        Dim p = INITextIO.stProject(0)
        ' The quotes are removed on reading, and the commas stay in the text.
        Assert.Equal({"/src/元,1", "/dst/先", "日本語の,名前", hours, "0100001", days}, {p.szFrom, p.szTo, p.name, p.fLoopTime, p.fLoopWeek, p.fLoopDay})
        ' Each numeric column after the masks lands in its own field: 5 goes to nrireki, 50 to zip
        ' and 1600 to jpeg.
        Assert.Equal({1, 1, 2, 1, 1, 5, 1, 1, 1, 50, 1600, 1}, {p.fOverwriteNewDate, p.fUnmatchDelete, p.fLoopType, p.fTimeStamp, p.fGo, p.nrireki, p.fVerify, p.fAskDel, p.bRecycle, p.zip, p.jpeg, p.rmode})
        ' "jpg;\docs;/tmp;" splits at the semicolons; items without a leading "/", the "\docs"
        ' folder among them, stay in arrTarget.
        Assert.Equal({"jpg", "\docs"}, p.arrTarget.Cast(Of String).ToArray())
        ' An item that starts with "/" goes to arrTargetXor with the slash dropped.
        Assert.Equal({"tmp"}, p.arrTargetXor.Cast(Of String).ToArray())
        INITextIO.INITextIO_Write()
        ' The written line equals the read one exactly, so quoting, masks and target order
        ' survive.
        Assert.Equal({line}, File.ReadAllLines(Path.Combine(Dir, "log.ini")))
    End Sub

    ''' <summary>log.ini: values out of range fall back, and a line without a target or an empty
    ''' line is skipped.</summary>
    <Fact>
    Public Sub BadColumnsFallBack()
        ' The lines are: bad values throughout, an empty line, a line with an empty destination,
        ' and a line of only two columns.
        Setup({"/a,/b,2,x,7,0101,01,5,9,n,,,,,3,3,150,50,01,,", "", "/c,,1", "/d,/e"})
        INITextIO.INITextIO_Read()
        ' The empty line and "/c,,1" are skipped, which leaves 2 jobs.
        Assert.Equal(2, INITextIO.nProjects)
        Dim p = INITextIO.stProject(0)
        ' Each bad value falls back to 0: "2" and "x" in the first flags, zip 150, jpeg 50. The
        ' exception is the empty nrireki, which becomes 1.
        Assert.Equal({0, 0, 0, 0, 0, 1, 0, 0, 0, 0, 0, 0}, {p.fOverwriteNewDate, p.fUnmatchDelete, p.fLoopType, p.fTimeStamp, p.fGo, p.nrireki, p.fVerify, p.fAskDel, p.bRecycle, p.zip, p.jpeg, p.rmode})
        ' Masks of the wrong length ("0101", "01") are replaced by all-zero masks of full length.
        Assert.Equal({New String("0"c, 24), "0000000", New String("0"c, 31)}, {p.fLoopTime, p.fLoopWeek, p.fLoopDay})
        ' A line of two columns is still loaded, the missing columns taking their fallbacks.
        Assert.Equal("/d", INITextIO.stProject(1).szFrom)
    End Sub

    ''' <summary>
    ''' Builds the ArrayList that isTargetExt and isTargetFolder take.
    ''' </summary>
    Private Shared Function list(ParamArray s As String()) As ArrayList
        Return New ArrayList(s)
    End Function

    ''' <summary>The filter: extensions in, "/" extensions out, "\" folders.</summary>
    <Fact>
    Public Sub FilterPicksFilesAndFolders()
        ' Extensions are compared without regard to case: "JPG" matches "jpg".
        Assert.True(INITextIO.isTargetExt("a.JPG", list("jpg"), list()))
        Assert.False(INITextIO.isTargetExt("a.png", list("jpg"), list()))
        ' An empty include list lets every extension in, but the exclude list still removes tmp.
        Assert.False(INITextIO.isTargetExt("a.tmp", list(), list("tmp")))
        ' A folder entry in the include list does not limit extensions, so txt passes.
        Assert.True(INITextIO.isTargetExt("a.txt", list("\docs"), list("tmp")))
        ' A folder entry matches the last folder name without regard to case: "Temp" matches
        ' "\temp".
        Assert.True(INITextIO.isTargetFolder("C:\work\Temp", list("\temp"), list()))
        ' Once a folder entry is present, unnamed folders are out; the "jpg" entry counts only for
        ' files.
        Assert.False(INITextIO.isTargetFolder("C:\work\other", list("\temp", "jpg"), list()))
        ' An include list of extensions only lets every folder in.
        Assert.True(INITextIO.isTargetFolder("/x/other", list("jpg"), list()))
        Assert.False(INITextIO.isTargetFolder("/x/docs", list(), list("\docs")))
        ' The exclusion matches the whole name: "docs2" is not "docs".
        Assert.True(INITextIO.isTargetFolder("/x/docs2", list(), list("\docs")))
    End Sub

    ''' <summary>Text helpers: spaces cut, a byte width never overshot, a sign or dot alone is no number.</summary>
    <Fact>
    Public Sub TextHelpersKeepTheirLimits()
        Dim buf As String = Nothing
        ' The text without spaces is written into buf, and its length, 3, is returned, not the 4
        ' spaces removed.
        Assert.Equal(3, Com_CutSpace(buf, " a b c "))
        Assert.Equal("abc", buf)
        ' Each kana is two bytes wide, so in 4 bytes "a" and "あ" take 3. The next kana would make
        ' 5, so it is left out rather than split.
        Assert.Equal("aあ", Com_LeftB("aあいう", 4))
        ' A text narrower than the width comes back whole.
        Assert.Equal("ab", Com_LeftB("ab", 5))
        For Each s In {"-", ".", ""}
            ' True for a lone sign, a lone dot and the empty text.
            Assert.True(Com_CheckClm(s, 3))
        Next
    End Sub

    Private Shared Function D(y As Integer, mo As Integer, dd As Integer, h As Integer, mi As Integer, s As Integer) As ST_DATE
        Return New ST_DATE With {.year = y, .month = mo, .day = dd, .hour = h, .minute = mi, .second = s}
    End Function

    ''' <summary>Seconds between two times: across midnight, a leap day, either order.</summary>
    <Fact>
    Public Sub CountsTheSecondsBetween()
        ' The times run across midnight into the leap day 29 Feb 2024: 2 seconds plus 3 seconds
        ' gives 5.
        Assert.Equal(5, Cmn_GetPastTimeSecond(D(2024, 2, 28, 23, 59, 58), D(2024, 2, 29, 0, 0, 3)))
        ' From 23:00 on 28 Feb to 01:00 on 1 Mar 2024 passes over 29 Feb: 26 hours, or 93600
        ' seconds.
        Assert.Equal(93600, Cmn_GetPastTimeSecond(D(2024, 2, 28, 23, 0, 0), D(2024, 3, 1, 1, 0, 0)))
        ' The later time is given first, and 2023 has no leap day: the result is still positive, 2
        ' hours or 7200 seconds.
        Assert.Equal(7200, Cmn_GetPastTimeSecond(D(2023, 3, 1, 1, 0, 0), D(2023, 2, 28, 23, 0, 0)))
        Assert.Equal(0, Cmn_GetPastTimeSecond(D(2023, 3, 1, 1, 0, 0), D(2023, 3, 1, 1, 0, 0)))
        ' Month 0 is out of range, so -1 is returned.
        Assert.Equal(-1, Cmn_GetPastTimeSecond(D(2023, 0, 1, 1, 0, 0), D(2023, 3, 1, 1, 0, 0)))
    End Sub

End Class
