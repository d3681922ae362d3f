Imports System.IO
Imports System.Security.Cryptography
Imports System.IO.Compression
Imports System.Text

''' <summary>
''' Gathers general-purpose helpers shared by the rest of the program: numeric and fixed-width
''' string checks, calendar arithmetic on the ST_DATE structure, Japanese era lookup, CSV field
''' extraction, line-by-line file reading, folder size, zip, delete and DES file encryption
''' routines. The date routines build on one another: datecmp combines ymdcmp and hmscmp, and the
''' elapsed-time functions repeatedly advance a copy with Cmn_GetForeDay and compare it with
''' datecmp. Era data lives in module-level state: Cmn_InitWarekiData resets the count,
''' Cmn_SetWarekiBaseData appends start dates, and Cmn_GetWarekiData, also called from Cmn_GetDate,
''' searches them from the newest entry back. makeZip relies on GetDirectoryFileSize for its size
''' limit and on RandomStringClass for the archive name.
''' </summary>
Module common

    ''' <summary>
    ''' Win32 entry points; the string-taking ones bind to the ANSI "A" exports, so String arguments
    ''' are marshalled as ANSI text.
    ''' </summary>
    Public Declare Function MessageBeep Lib "user32" (ByVal wType As Long) As Long
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Long, ByVal lpFileName As String) As Long
    Public Declare Function sndPlaySound Lib "winmm.dll" Alias "sndPlaySoundA" (ByVal lpszSoundName As String, ByVal uFlags As Long) As Long
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Long
    '--------------------------------------------------------------------------------------------------------
    '定      数 NAME
    '--------------------------------------------------------------------------------------------------------
    Public Const PATHSIZE As Long = 1024

    '--------------------------------------------------------------------------------------------------------
    '処理の種類 NAME
    '--------------------------------------------------------------------------------------------------------
    Public Const C_SOUND_PONNE As Integer = 0

    Public Declare Function ExitWindowsEx Lib "user32" (ByVal uFlags As Long, ByVal dwReserved As Long) As Long

    Public Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Long)

    ''' <summary>
    ''' Flag values passed in the uFlags argument of sndPlaySound; they can be combined with Or.
    ''' </summary>
    Public Const SND_ASYNC As Integer = &H1
    Public Const SND_LOOP As Integer = &H8
    Public Const SND_NODEFAULT As Integer = &H2
    Public Const MB_ICONEXCLAMATION As Long = &H30
    ''' <summary>
    ''' Time of day held as three separate integers with no range checking of their own.
    ''' </summary>
    Public Structure ST_TIME
        Dim hour As Integer
        Dim minute As Integer
        Dim second As Integer
    End Structure
    ''' <summary>
    ''' Calendar date and time as separate integer fields; week is filled by Cmn_GetWarekiData from
    ''' Weekday (1 for Sunday), and gengo, gen and nen receive the era names and the year number
    ''' within that era.
    ''' </summary>
    Public Structure ST_DATE
        Dim year As Integer
        Dim month As Integer
        Dim day As Integer
        Dim week As Integer
        Dim gengo As String
        Dim gen As String
        Dim nen As Integer
        Dim hour As Integer
        Dim minute As Integer
        Dim second As Integer
        ''' <summary>
        ''' Resets only the numeric date and time fields; week and the era fields keep whatever they
        ''' held before.
        ''' </summary>
        Public Sub init()
            year = 0
            month = 0
            day = 0
            hour = 0
            minute = 0
            second = 0
        End Sub
    End Structure


    ''' <summary>
    ''' One era table entry: the era's start date plus the two name strings copied into
    ''' ST_DATE.gengo and ST_DATE.gen.
    ''' </summary>
    Public Structure ST_WAREKI
        Dim year As Integer
        Dim month As Integer
        Dim day As Integer
        Dim gengo As String
        Dim gen As String
    End Structure

    ''' <summary>
    ''' Any string CInt cannot convert gives 0 instead of an exception, so 0 is returned both for
    ''' "0" and for bad input; CInt rounds halves to even, so "2.5" gives 2 and "3.5" gives 4.
    ''' </summary>
    Public Function cmn_CInt(ByVal val As String) As Integer
        Try
            cmn_CInt = CInt(val)
            Exit Function
        Catch ex As Exception
        End Try
        cmn_CInt = 0


    End Function
    ''' <summary>
    ''' An empty string passes because the loop body never runs; a minus sign, decimal point or
    ''' space makes it fail.
    ''' </summary>
    Public Function Com_IsDigit(str As String) As Boolean
        Dim i As Integer
        For i = 1 To Len(str)
            If (Mid(str, i, 1) < "0") Or (Mid(str, i, 1) > "9") Then
                Return False
            End If
        Next
        Return (True)

    End Function
    ''' <summary>
    ''' Accepts an optional leading minus, digits and at most one decimal point; cnt counts the
    ''' points seen, so a second point returns False at once.
    ''' </summary>
    Public Function Com_IsSingle(str As String) As Boolean
        Dim i As Integer
        Dim cnt As Integer

        cnt = 0
        For i = 1 To Len(str)

            ' Only the first character may be a minus sign; a minus anywhere else falls through to
            ' the digit check and is rejected.
            If (i = 1) And (Left(str, 1) = "-") Then
                Continue For
            End If

            If (Mid(str, i, 1) < "0") Or (Mid(str, i, 1) > "9") Then
                If Mid(str, i, 1) = "." Then
                    If cnt <> 0 Then
                        Return False
                    End If
                    cnt = cnt + 1

                Else
                    Return False
                End If
            End If
        Next
        ' 数字の無い "-"、"."、"" は数値ではない
        Return (IsNumeric(str))

    End Function

    ''' <summary>
    ''' Returns False only when str is numeric and its absolute value is below 10^(clm+1); a
    ''' non-numeric string or clm below 1 returns True. Example: clm = 2 gives max = 1000, so
    ''' "-999.5" returns False and "1000" returns True.
    ''' </summary>
    Public Function Com_CheckClm(str As String, clm As Long) As Boolean
        Dim val As Double
        Dim max As Double
        Dim rc As Boolean
        rc = True
        If clm >= 1 Then
            If Com_IsSingle(str) = True Then
                val = CDbl(str)
                If val < 0 Then
                    val = val * (-1)
                End If
                max = 10 ^ (clm + 1)
                If val < max Then
                    rc = False
                End If

            End If
        End If
        Return (rc)

    End Function
    ''' <summary>
    ''' Removes every half-width space, not just leading and trailing ones; full-width spaces are
    ''' kept. The cleaned text goes to buf and its length is returned.
    ''' </summary>
    Public Function Com_CutSpace(ByRef buf As String, ByVal str As String) As Integer
        Dim i As Integer
        buf = ""
        For i = 1 To Len(str)
            If Mid(str, i, 1) <> " " Then
                buf = buf & Mid(str, i, 1)
            End If
        Next
        Return (Len(buf))

    End Function


    ''' <summary>
    ''' Takes a prefix of str that fits in l display columns, counting a character with code 0 to
    ''' 255 as one column and any other as two. Example: l = 3 and "aあb" gives a (1), あ (3), then
    ''' stops because cnt equals l, returning "aあ"; "あいう" returns only "あ" because い would reach 4.
    ''' </summary>
    Public Function Com_LeftB(ByVal str As String, ByVal l As Integer) As String
        Dim I As Integer
        Dim c As Integer
        Dim buf As String
        Dim cnt As Integer
        cnt = 0
        buf = ""
        ' No result can hold more than l characters, so the loop never needs to look past position
        ' l.
        For I = 1 To Math.Min(l, Len(str))
            c = AscW(Mid(str, I, 1))
            If (c >= 0 And c <= 255) Then
                cnt = cnt + 1
            Else
                cnt = cnt + 2
            End If
            ' 2バイト文字が幅をはみ出すなら入れない
            If cnt > l Then
                Exit For
            End If
            buf = buf & Mid(str, I, 1)
            If l = cnt Then
                Exit For
            End If

        Next
        Return (buf)

    End Function


    ''' <summary>
    ''' Scales by 5.67 and then divides by 20; the Single result is returned boxed as Object.
    ''' </summary>
    Public Function mmtop(ByVal val As Single) As Object
        Return (CSng(val * 5.67) / 20.0F)
    End Function
    ''' <summary>
    ''' Multiplies by 20 with Integer arithmetic.
    ''' </summary>
    Public Function ptotwip(ByVal val As Integer) As Integer
        Return (val * 20)
    End Function

    ''' <summary>
    ''' Binary unit sizes, each 1024 times the one before, used as thresholds by byteToGbyte.
    ''' </summary>
    Const DEF_K As Double = 1024.0 '2 ^ 10
    Const DEF_M As Double = DEF_K * DEF_K
    Const DEF_G As Double = DEF_M * DEF_K '2 ^ 30
    Const DEF_T As Double = DEF_G * DEF_K

    ''' <summary>
    ''' Picks the largest unit the value strictly exceeds, so exactly 1024 prints as "1024Byte" and
    ''' 1048576 as "1024.0Kbyte"; 1536 prints as "1.5Kbyte". Tera and giga values show two decimals,
    ''' mega and kilo one.
    ''' </summary>
    Public Function byteToGbyte(ByVal val As UInt64) As String

        If (val > DEF_T) Then
            Return ((val / DEF_T).ToString("0.00") & "Tbyte")
        End If

        If (val > DEF_G) Then
            Return ((val / DEF_G).ToString("0.00") & "Gbyte")
        End If

        If (val > DEF_M) Then
            Return ((val / DEF_M).ToString("0.0") & "Mbyte")
        End If

        If (val > DEF_K) Then
            Return ((val / DEF_K).ToString("0.0") & "Kbyte")
        End If
        Return (val.ToString + "Byte")

    End Function

    ''' <summary>
    ''' Fills st with the current local date and time, then adds the weekday and era fields; the
    ''' result is False when no registered era starts before today.
    ''' </summary>
    Public Function Cmn_GetDate(ByRef st As ST_DATE) As Boolean
        Dim rc As Boolean

        st.year = Year(Now)
        st.month = Month(Now)
        st.day = Microsoft.VisualBasic.Day(Now)
        st.hour = Hour(Now)
        st.minute = Minute(Now)
        st.second = Second(Now)
        rc = Cmn_GetWarekiData(st)

        Return rc
    End Function
    ''' <summary>
    ''' Only checks ranges, not the month length, so a 31st day in a 30-day month is still accepted;
    ''' hour, minute and second are not checked.
    ''' </summary>
    Public Function Cmn_isDate(ByVal st As ST_DATE) As Boolean
        If (st.year <= 0) Or st.month <= 0 Or st.month > 12 Or st.day <= 0 Or st.day > 31 Then
            Return (False)
        End If
        Return (True)
    End Function
    ''' <summary>
    ''' And binds tighter than Or, so this is the usual Gregorian rule: 1900 gives 365, 2000 gives
    ''' 366.
    ''' </summary>
    Public Function Cmn_GetYearDays(year As Integer) As Integer
        Dim val As Integer
        If year Mod 4 = 0 And year Mod 100 <> 0 Or year Mod 400 = 0 Then
            val = 366
        Else
            val = 365
        End If
        Return (val)

    End Function
    ''' <summary>
    ''' Both tables have a dummy entry at index 0 so m can index them directly; m outside 1 to 12
    ''' raises an index error.
    ''' </summary>
    Public Function Cmn_GetMonthDays(y As Integer, m As Integer) As Integer
        Dim day() As Integer = {0, 31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
        Dim dayL() As Integer = {0, 31, 29, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
        '    閏年の計算方法

        '1.西暦の年数が4で割り切れる年は閏年
        '2.ただし、4で割りきれても100で割り切れる年は平年
        '3.そして、1と2の条件に当てはまっても400で割り切れる年は閏年
        If (y Mod 4 = 0 And y Mod 100 <> 0) Or (y Mod 400 = 0) Then
            Return (dayL(m))
        End If
        Return (day(m))
    End Function
    ''' <summary>
    ''' Compares year, then month, then day, and returns 1, 0 or -1 as the first date is later,
    ''' equal or earlier.
    ''' </summary>
    Public Function ymdcmp(year1 As Integer, month1 As Integer, day1 As Integer, year2 As Integer, month2 As Integer, day2 As Integer) As Integer

        If year1 = year2 And month1 = month2 And day1 = day2 Then
            Return (0)
        Else
            If (year1 > year2) Or ((year1 = year2) And (month1 > month2)) Or ((year1 = year2) And (month1 = month2) And (day1 > day2)) Then
                Return (1)
            Else
                Return (-1)
            End If
        End If

    End Function
    ''' <summary>
    ''' Same three-way ordering as ymdcmp, applied to hour, minute and second.
    ''' </summary>
    Public Function hmscmp(hour1 As Integer, minute1 As Integer, second1 As Integer, hour2 As Integer, minute2 As Integer, second2 As Integer) As Integer

        If hour1 = hour2 And minute1 = minute2 And second1 = second2 Then
            Return (0)
        Else
            If (hour1 > hour2) Or ((hour1 = hour2) And (minute1 > minute2)) Or ((hour1 = hour2) And (minute1 = minute2) And (second1 > second2)) Then
                Return (1)
            Else
                Return (-1)
            End If
        End If

    End Function
    ''' <summary>
    ''' The time of day only decides the order when both calendar dates are equal.
    ''' </summary>
    Public Function datecmp(d1 As ST_DATE, d2 As ST_DATE) As Integer
        Dim rc As Integer
        rc = ymdcmp(d1.year, d1.month, d1.day, d2.year, d2.month, d2.day)

        If rc <> 0 Then
            Return (rc)
        Else
            Return (hmscmp(d1.hour, d1.minute, d1.second, d2.hour, d2.minute, d2.second))
        End If

    End Function
    ''' <summary>
    ''' Maps a Weekday result to its kanji: 1 gives the Sunday character and 7 the Saturday one. The
    ''' string repeats Sunday at position 8, so 8 also returns Sunday; 0 or a negative value raises
    ''' an error from Mid.
    ''' </summary>
    Public Function Cmn_GetWeekSpellKanji(iweek As Integer) As String
        Dim kweek As String
        kweek = "日月火水木金土日"

        Return (Mid(kweek, iweek, 1))

    End Function

    ''' <summary>
    ''' Returns the seconds from the first time to the second within one day, with no wrap at
    ''' midnight. Example: 23:59:00 to 00:01:00 gives 60 - 86340 = -86280.
    ''' </summary>
    Public Function Cmn_GetPastTime(hour1 As Integer, minute1 As Integer, second1 As Integer, hour2 As Integer, minute2 As Integer, second2 As Integer) As Integer
        Dim time1 As Integer 'hh*60*60+mm*60+second
        Dim time2 As Integer

        time1 = hour1 * 60 * 60 + minute1 * 60 + second1
        time2 = hour2 * 60 * 60 + minute2 * 60 + second2 - time1

        Return (time2)

    End Function
    ''' <summary>
    ''' Declared with upper bound WAREKI_MAXINDEX, so it has 11 slots, but Cmn_SetWarekiBaseData
    ''' stops accepting entries once wareki_entry reaches 10.
    ''' </summary>
    Dim wareki_base() As ST_WAREKI = New ST_WAREKI(WAREKI_MAXINDEX) {}
    ''' <summary>
    ''' Count of registered era entries; the next entry is stored at this index.
    ''' </summary>
    Dim wareki_entry As Integer
    Const WAREKI_MAXINDEX As Integer = 10

    ''' <summary>
    ''' Only resets the count; old entries stay in the array but are no longer searched and get
    ''' overwritten by later registrations.
    ''' </summary>
    Public Sub Cmn_InitWarekiData()
        wareki_entry = (0)


    End Sub

    ''' <summary>
    ''' Returns the absolute difference in seconds, or -1 if either date fails Cmn_isDate. The
    ''' arguments are copies, so swapping them leaves the caller's values alone. It steps the
    ''' earlier date forward greedily: whole days while they do not pass the later date, then hours,
    ''' minutes and finally single seconds. Example: day D at 00:00:00 to day D+1 at 01:01:01 gives
    ''' 86400 + 3600 + 60 + 1 = 90061.
    ''' </summary>
    Public Function Cmn_GetPastTimeSecond(std1 As ST_DATE, std2 As ST_DATE) As Integer
        Dim second As Integer = 0
        Dim std As ST_DATE
        Dim rc As Integer
        Const DAY_SEC As Integer = (3600 * 24)

        If Cmn_isDate(std1) = False Or Cmn_isDate(std2) = False Then
            Return (-1)

        End If
        rc = datecmp(std1, std2)
        If rc > 0 Then
            std = std1
            std1 = std2
            std2 = std
        Else
            If rc = 0 Then
                Return (0)
            End If
        End If
        second = 0
        ' Cmn_GetForeDay advances only the date part, so each step adds exactly one day with the
        ' time unchanged.
        Do
            std = std1
            Call Cmn_GetForeDay(std, 1)
            If datecmp(std, std2) > 0 Then
                Exit Do
            End If
            second = second + DAY_SEC
            std1 = std

        Loop
        ' Hour 23 rolls over to 0 on the next day by hand, since only the date helper knows month
        ' lengths.
        Do
            std = std1
            If (std.hour = 23) Then
                Call Cmn_GetForeDay(std, 1)
                std.hour = 0
            Else
                std.hour += 1

            End If
            If datecmp(std, std2) > 0 Then
                Exit Do
            End If


            second = second + 3600
            std1 = std
        Loop
        ' Minute steps carry into the hour and day the same way the hour loop does.
        Do
            std = std1
            If (std.minute = 59) Then
                If (std.hour = 23) Then
                    Call Cmn_GetForeDay(std, 1)
                    std.hour = 0
                Else
                    std.hour += 1
                End If
                std.minute = 0
            Else
                std.minute += 1
            End If
            If datecmp(std, std2) > 0 Then
                Exit Do
            End If

            second = second + 60
            std1 = std
        Loop
        ' Single-second steps carry through minute, hour and day, so the loop also stops correctly
        ' at a boundary such as 23:59:59.
        Do
            std = std1
            If (std.second = 59) Then
                If std.minute = 59 Then
                    If (std.hour = 23) Then
                        Call Cmn_GetForeDay(std, 1)
                        std.hour = 0
                    Else
                        std.hour += 1
                    End If

                    std.minute = 0
                Else
                    std.minute += 1

                End If


                std.second = 0
            Else
                std.second += 1
            End If
            If datecmp(std, std2) > 0 Then
                Exit Do
            End If

            second = second + 1
            std1 = std
        Loop

        Return (second)

    End Function

    ''' <summary>
    ''' Returns minutes from the earlier to the later value, or -1 for an invalid date, with seconds
    ''' ignored. Example: 10:50 to 12:05 on the same day: 10 minutes to 11:00, then (12 - 11) * 60 +
    ''' 5, giving 75.
    ''' </summary>
    Public Function Cmn_GetPastTimeMinute(std1 As ST_DATE, std2 As ST_DATE) As Integer
        Dim minute As Integer = 0
        Dim std As ST_DATE
        Dim rc As Integer

        If Cmn_isDate(std1) = False Or Cmn_isDate(std2) = False Then
            Return (-1)

        End If
        rc = datecmp(std1, std2)
        If rc > 0 Then
            std = std1
            std1 = std2
            std2 = std
        Else
            If rc = 0 Then
                Return (0)
            End If
        End If
        minute = 0
        ' Both in the same hour: the plain minute difference is the answer.
        If std1.year = std2.year And std1.month = std2.month And std1.day = std2.day And std1.hour = std2.hour Then
            Return (std2.minute - std1.minute)
        End If

        ' Counts the minutes up to the next full hour and moves std1 there, rolling to the next
        ' day after hour 23.
        minute = minute + (60 - std1.minute)
        std1.minute = 0
        std1.hour += 1
        If std1.hour = 24 Then
            std1.hour = 0
            Call Cmn_GetForeDay(std1, 1)
        End If
        If std1.year = std2.year And std1.month = std2.month And std1.day = std2.day Then
            Return (minute + ((std2.hour - std1.hour) * 60) + std2.minute)
        End If
        ' Adds the hours left until midnight and moves to 00:00 of the next day. Example: 22:30 to
        ' 01:15 next day: 30 minutes to 23:00, 60 more to midnight, then the loop adds 1 * 60 +
        ' 15, giving 165.
        minute = minute + (24 - std1.hour) * 60
        std1.hour = 0
        Call Cmn_GetForeDay(std1, 1)

        ' Adds a full day per pass until std1 reaches std2's date; std2 is later after the swap,
        ' so the loop ends.
        Do
            If std1.year = std2.year And std1.month = std2.month And std1.day = std2.day Then

                Return (minute + std2.hour * 60 + std2.minute)
            End If
            minute = minute + (24) * 60

            Call Cmn_GetForeDay(std1, 1)
        Loop

    End Function

    ''' <summary>
    ''' Declared As Integer, so the Boolean results come back as 0 (False, table full) or -1 (True,
    ''' stored). The string is either 10 characters with a four-digit year at positions 1 to 4,
    ''' month at 6 to 7 and day at the end, or a two-digit year form with the month at positions 4
    ''' to 5.
    ''' </summary>
    Public Function Cmn_SetWarekiBaseData(ymd As String, gengo As String, gengo2 As String) As Integer
        If wareki_entry = WAREKI_MAXINDEX Then
            Return (False)
        End If

        If Len(ymd) = 10 Then
            wareki_base(wareki_entry).year = Val(Left(ymd, 4))
            wareki_base(wareki_entry).month = Val(Mid(ymd, 6, 2))
            wareki_base(wareki_entry).day = Val(Right(ymd, 2))

        Else
            ' Two-digit years of 80 and above go to the 1900s, the rest to the 2000s: 85 gives
            ' 1985 and 79 gives 2079.
            If (Val(Left(ymd, 2)) >= 80) Then
                wareki_base(wareki_entry).year = Val(Left(ymd, 2)) + 1900

            Else
                wareki_base(wareki_entry).year = Val(Left(ymd, 2)) + 2000

            End If
            wareki_base(wareki_entry).month = Val(Mid(ymd, 4, 2))
            wareki_base(wareki_entry).day = Val(Right(ymd, 2))

        End If
        wareki_base(wareki_entry).gengo = gengo
        wareki_base(wareki_entry).gen = gengo2
        wareki_entry += 1
        Return (True)

    End Function
    ''' <summary>
    ''' Fills week and the era fields of st; the era table must have been filled by
    ''' Cmn_SetWarekiBaseData in ascending order of start date. The result is False when no entry
    ''' starts strictly before st, including when the table is empty.
    ''' </summary>
    Public Function Cmn_GetWarekiData(ByRef st As ST_DATE) As Boolean
        Dim i As Integer
        Dim rc As Boolean
        rc = True
        st.week = Weekday(CDate(Str(st.year) + "/" + Str(st.month) + "/" + Str(st.day)))

        ' Searches from the newest entry back and takes the first one whose start date is strictly
        ' earlier than st, so a date equal to an entry's start date falls to the previous entry.
        For i = wareki_entry - 1 To 0 Step -1
            If ymdcmp(st.year, st.month, st.day, wareki_base(i).year, wareki_base(i).month, wareki_base(i).day) > 0 Then
                st.gengo = wareki_base(i).gengo
                st.gen = wareki_base(i).gen
                ' The first calendar year of an era counts as year 1, so a start year of Y and
                ' st.year of Y + 2 give nen = 3.
                st.nen = st.year - wareki_base(i).year + 1
                Exit For
            End If
        Next
        ' The For loop leaves i at -1 only when no entry matched.
        If (i < 0) Then
            rc = False
        End If
        Return (rc)
    End Function
    ''' <summary>
    ''' 2000 and later subtract 2000, 1900 to 1999 subtract 1900, and anything smaller is returned
    ''' unchanged; 2105 gives 105.
    ''' </summary>
    Public Function Cmn_GetShortYear(yy As Integer) As Integer
        If yy >= 2000 Then
            Return (yy - 2000)
        ElseIf yy >= 1900 Then
            Return (yy - 1900)
        End If
        Return (yy)
    End Function

    ''' <summary>
    ''' Moves the date held in y, m and d back n days in place; n must be zero or positive, since
    ''' the loop only stops when it counts down to exactly zero.
    ''' </summary>
    Public Sub Cmn_GetBackDay(ByRef y As Integer, ByRef m As Integer, ByRef d As Integer, n As Integer)
        Dim day() As Integer = {0, 31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
        Dim dayL() As Integer = {0, 31, 29, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}

        Dim day2 As Integer
        While n <> 0

            n -= 1
            d -= 1
            If d = 0 Then
                ' Stepping back from the first of January always lands on December 31 of the
                ' previous year, so no table lookup is needed.
                If m = 1 Then
                    y -= 1
                    m = 12
                    d = 31
                Else
                    m -= 1

                    ' The leap test uses the current year, which is correct here because a change
                    ' of year only happens in the branch above.
                    If y Mod 4 = 0 And y Mod 100 <> 0 Or y Mod 400 = 0 Then
                        day2 = dayL(m)
                    Else
                        day2 = day(m)
                    End If
                    d = day2
                End If
            End If

        End While

    End Sub
    ''' <summary>
    ''' Moves the date held in y, m and d forward n days in place; m must be 1 to 12 because it
    ''' indexes the month tables, and n must be zero or positive.
    ''' </summary>
    Public Sub Cmn_GetForeDay(ByRef y As Integer, ByRef m As Integer, ByRef d As Integer, n As Integer)
        Dim day() As Integer = {0, 31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
        Dim dayL() As Integer = {0, 31, 29, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
        Dim day2 As Integer
        While n <> 0

            n -= 1

            ' The length of the current month is fetched before d is incremented, so stepping past
            ' it rolls over to the 1st of the next month or of January.
            If y Mod 4 = 0 And y Mod 100 <> 0 Or y Mod 400 = 0 Then
                day2 = dayL(m)
            Else
                day2 = day(m)
            End If


            d += 1
            If d > day2 Then
                If m = 12 Then
                    y += 1
                    m = 1
                Else
                    m += 1
                End If
                d = 1
            End If
        End While

    End Sub
    ''' <summary>
    ''' Advances only the year, month and day of std; hour, minute and second are kept.
    ''' </summary>
    Public Sub Cmn_GetForeDay(ByRef std As ST_DATE, n As Integer)
        Call Cmn_GetForeDay(std.year, std.month, std.day, n)
    End Sub

    ''' <summary>
    ''' Parses three fixed layouts by length: 10 characters as a four-digit year with month and day
    ''' at positions 6 and 9, 19 characters adding hour, minute and second at 12, 15 and 18, and 14
    ''' digits with no separators. Any other length leaves st as it was, and a 10-character string
    ''' keeps st's old time fields. The result is only Cmn_isDate's range check.
    ''' </summary>
    Public Function Cmn_GetYMDHMSFromString(str As String, ByRef st As ST_DATE) As Boolean
        Dim rc As Boolean
        rc = False

        If Len(str) = 10 Then
            st.year = Val(Left(str, 4))
            st.month = Val(Mid(str, 6, 2))
            st.day = Val(Mid(str, 9, 2))

        End If


        If Len(str) = 19 Then
            st.year = Val(Left(str, 4))
            st.month = Val(Mid(str, 6, 2))
            st.day = Val(Mid(str, 9, 2))
            st.hour = Val(Mid(str, 12, 2))
            st.minute = Val(Mid(str, 15, 2))
            st.second = Val(Mid(str, 18, 2))

        End If
        If Len(str) = 14 Then
            st.year = Val(Left(str, 4))
            st.month = Val(Mid(str, 5, 2))
            st.day = Val(Mid(str, 7, 2))
            st.hour = Val(Mid(str, 9, 2))
            st.minute = Val(Mid(str, 11, 2))
            st.second = Val(Mid(str, 13, 2))
        End If
        rc = Cmn_isDate(st)
        Return (rc)
    End Function

    ''' <summary>
    ''' Copies field number no (counting from 1) of a sep-delimited line into buf and returns its
    ''' length, or 0 when no is below 1 or the line has fewer fields. Separators inside double
    ''' quotes do not split fields.
    ''' </summary>
    Public Function Cmn_GetStringCSV(str As String, ByRef buf As String, no As Integer, sep As String) As Integer
        Dim i As Integer
        Dim ns As Integer
        Dim quotation As Boolean
        Dim num As Integer
        Dim tmp As String
        num = 0
        buf = ""
        If no >= 1 Then
            ns = 1
            tmp = ""
            quotation = False
            ' When field no starts, the loop exits with i at that field's first character; for no
            ' = 1 it exits before reading anything.
            For i = 1 To Len(str)
                If (no = ns) Or (i > Len(str)) Then
                    Exit For
                End If
                If Mid(str, i, 1) = ("""") Then
                    If quotation Then
                        quotation = False

                    Else
                        quotation = True
                    End If
                End If
                If Mid(str, i, 1) = sep And quotation = False Then
                    ns += 1

                End If

            Next
            If (ns = no) Then
                quotation = False
                ' Collects characters up to the next unquoted separator or the end of the line;
                ' quote characters are kept in tmp.
                While i <= Len(str)

                    If (Mid(str, i, 1)) = ("""") Then
                        If quotation Then
                            quotation = False

                        Else
                            quotation = True
                        End If
                    End If
                    If Mid(str, i, 1) = sep And quotation = False Then
                        Exit While
                    End If

                    tmp &= Mid(str, i, 1)
                    i += 1
                End While
                ' One pair of surrounding quotes is removed: field "ab" in quotes yields ab. A
                ' field that is just two quotes is kept as is, and doubled quotes inside a field
                ' stay doubled.
                If Len(tmp) > 2 And Left(tmp, 1) = ("""") And Right(tmp, 1) = ("""") Then
                    buf = Mid(tmp, 2, Len(tmp) - 2)
                Else
                    buf = tmp

                End If
                num = Len(buf)

            End If
        End If
        Return (num)

    End Function

    ''' <summary>
    ''' Splits str on sep with no quote handling, replacing the contents of arg, and returns the
    ''' number of items added. Empty fields between separators are kept but a trailing empty field
    ''' is dropped: "a,,b," gives "a", "", "b" and 3.
    ''' </summary>
    Public Function Cmn_GetStringCSV_STRING(str As String, sep As String, ByRef arg As ArrayList) As Integer
        Dim num As Integer = 0
        Dim i As Integer
        Dim buf As String

        arg.Clear()

        i = 1
        buf = ""
        While i <= Len(str)

            If Mid(str, i, 1) = sep Then
                arg.Add(buf)
                num += 1
                buf = ""

            Else
                buf &= Mid(str, i, 1)
            End If
            i += 1

        End While
        If buf <> "" Then
            arg.Add(buf)
            num += 1

        End If
        Return (num)

    End Function
    ''' <summary>
    ''' Returns the text before the last backslash or slash, without that separator: "dir\sub\f.txt"
    ''' gives "dir\sub".
    ''' </summary>
    Public Function Cmn_DeleteFileNameInFullPath(str As String) As String
        Dim i As Integer
        Dim buf As String
        For i = Len(str) To 1 Step -1
            If Mid(str, i, 1) = "\" Or Mid(str, i, 1) = "/" Then
                buf = Left(str, i - 1)
                Exit For
            End If

        Next
        Return buf

    End Function
    ''' <summary>
    ''' Opens path for sequential input under the caller's file number; any error sets errFlag and
    ''' Resume Next runs on to the check, so failure returns -1 and success returns fileno.
    ''' </summary>
    Public Function Cmn_OpenLineInput(path As String, fileno As Integer) As Integer
        Dim rc As Integer
        Dim errFlag As Integer
        rc = -1
        errFlag = 0
        On Error GoTo err

        FileOpen(fileno, path, OpenMode.Input)
        If (errFlag <> 0) Then
            Return rc
        End If
        Return (fileno)

err:
        errFlag = 1
        Resume Next

    End Function

    ''' <summary>
    ''' Shortens path with PathCompactPath so it fits in size pixels on the control's device
    ''' context. The StringBuilder is given room because the API rewrites it in place. The HDC must
    ''' be released before the Graphics object is disposed.
    ''' </summary>
    Public Function CompactPath(path As String, control As System.Windows.Forms.Control, size As Integer) As String
        Dim sb As New System.Text.StringBuilder(path, 2048)
        Dim v_Graphics As System.Drawing.Graphics = control.CreateGraphics
        Try
            PathCompactPath(v_Graphics.GetHdc(), sb, size)

        Finally
            If Not v_Graphics Is Nothing Then
                v_Graphics.ReleaseHdc()
                v_Graphics.Dispose()
            End If
        End Try

        Return sb.ToString
    End Function

    ''' <summary>
    ''' The body is empty because DllImport supplies the implementation; CharSet Auto selects the
    ''' Unicode export on current Windows.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("shlwapi.dll", EntryPoint:="PathCompactPath", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)>
    Public Function PathCompactPath(ByVal hdc As IntPtr, ByVal lpszPath As System.Text.StringBuilder, ByVal dx As Integer) As Boolean
    End Function

    ''' <summary>
    ''' Reads one line a character at a time into szbuf and returns its length. A CR followed by LF
    ''' ends the line, so an empty line returns 0. A CR is never stored, while a lone LF is stored
    ''' as an ordinary character. At end of file the error handler sets errFlag, and the function
    ''' returns -1, or the count so far if the last line had no line break.
    ''' </summary>
    Public Function Cmn_LineInput(fileno As Integer, ByRef szbuf As String, nlen As Integer) As Integer
        Dim rc As Integer
        Dim errFlag As Integer
        rc = -1
        errFlag = 0
        Dim c As Char
        Dim cnt As Integer
        Dim i As Integer
        Dim CR_FLG As Boolean
        On Error GoTo err
        cnt = 0
        szbuf = ""
        While 1
            c = InputString(fileno, 1)
            i = Asc(c)
            If (errFlag = 1) Then
                Return (rc)
            End If

            ' A character code of 0 ends reading and returns the count so far, or -1 if nothing
            ' was read.
            If i = 0 Then
                Return (rc)

            End If
            If i = 10 And CR_FLG Then
                ' 空行は 0 文字の行 (-1 はファイルの終わり)
                Return (cnt)
            End If
            If i = 13 Then
                CR_FLG = True
            Else
                CR_FLG = False
            End If


            If CR_FLG = False Then
                cnt = cnt + 1
                szbuf &= c
                rc = cnt
            End If

        End While

        Return (rc)
err:
        errFlag = 1
        Resume Next

    End Function

    ''' <summary>
    ''' Any error from closing, such as a file number that is not open, is ignored.
    ''' </summary>
    Public Sub Cmn_CloseLineInput(fileno As Integer)

        On Error GoTo err

        FileClose(fileno)
        Exit Sub
err:
        Resume Next
    End Sub
    ''' <summary>
    ''' Appends the full paths of the immediate subfolders only, without clearing subFolders first;
    ''' errors from Directory.GetDirectories reach the caller.
    ''' </summary>
    Public Sub Cmn_GetSubfolders(folderName As String, ByRef subFolders As ArrayList)
        Dim stFetchedFolderName As String
        Dim FolderList As String() = Directory.GetDirectories(folderName)
        For Each stFetchedFolderName In FolderList
            subFolders.Add(stFetchedFolderName)
        Next

    End Sub
    ''' <summary>
    ''' Splits str into at most max lines of up to size characters each and returns how many were
    ''' stored; buf must already have at least max elements. An LF ends a line early and is dropped.
    ''' Example: size 3 and "abcdefg" give "abc", "def", "g" and 3.
    ''' </summary>
    Public Function Cmn_GetLineStringsForHtml(str As String, ByRef buf() As String, size As Integer, max As Integer, bKinsoku As Boolean) As Integer
        Dim i As Integer
        Dim tmp As String
        Dim lineNo As Integer
        Dim bLast As Boolean
        Dim bEnd As Boolean
        For i = 0 To max - 1
            buf(i) = ""

        Next

        lineNo = 0

        i = 1
        bLast = False

        Do

            tmp = ""
            bEnd = False
            Do
                If (i > Len(str)) Then
                    bLast = True
                    GoTo LINE_END
                End If

                ' The LF is consumed here, so the next line starts after it; a CR just before it
                ' stays in the current line.
                If (Mid(str, i, 1) = ControlChars.Lf) Then
                    i += 1
                    GoTo LINE_END
                End If
                tmp &= Mid(str, i, 1)
                i += 1

            Loop While Len(tmp) < size
            ' With kinsoku on, a 。 that directly follows a full line is stepped over so that no
            ' line starts with it.
            If bKinsoku Then
                If (i < Len(str)) Then
                    If (Mid(str, i, 1) = "。") Then
                        i += 1
                    End If


                End If
            End If
            bEnd = True
LINE_END:

            ' After a full line, a CR at the next position is skipped so that the next line does
            ' not start with it.
            If bEnd And i < Len(str) Then
                If (Mid(str, i, 1) = ControlChars.Cr) Then
                    i += 1

                End If

            End If

            ' At the end of the text an empty remainder is not stored, so text ending in a line
            ' break adds no blank last line.
            If bLast Then
                If (tmp = "") Then
                    Exit Do
                End If
                buf(lineNo) = tmp
                lineNo += 1
                Exit Do
            End If
            buf(lineNo) = tmp
            lineNo += 1
        Loop While lineNo < max
        Return (lineNo)


    End Function
    ''' <summary>
    ''' Fits bytes into an array of exactly newSize bytes. If the input is longer, it is folded in
    ''' with XOR, wrapping round: 10 input bytes into 8 XOR bytes 9 and 10 onto positions 1 and 2.
    ''' </summary>
    Private Function ResizeBytesArray(ByVal bytes As Byte(), ByVal newSize As Integer) As Byte()
        Dim newBytes = New Byte(newSize - 1) {}
        If bytes.Length <= newSize Then
            ' xor時にキーが繰り返されずコピーされ、手動パディングが不要となる
            Dim i As Integer
            For i = 0 To bytes.Length - 1

                newBytes(i) = bytes(i)

            Next
            Return newBytes
        End If

        Dim x = 0
        Dim k As Integer
        For k = 0 To bytes.Length - 1

            newBytes(x) = CByte(newBytes(x) Xor bytes(k))
            x += 1
            If x >= newBytes.Length Then x = 0

        Next
        Return newBytes
    End Function
    ''' <summary>
    ''' Reads the whole file into memory and writes its DES encryption to the same name with ".enc"
    ''' added, replacing any existing file of that name. The key and IV are both derived from the
    ''' UTF-8 bytes of key by ResizeBytesArray, so DecryptFile must receive the same key string.
    ''' </summary>
    Sub EncryptFile(ByVal fileName As String, ByVal key As String)
        Dim fss As FileStream = New FileStream(fileName,
    FileMode.Open, FileAccess.Read)
        Dim plain = New Byte(CInt(fss.Length - 1)) {}
        fss.Read(plain, 0, plain.Length)
        fss.Close()

        Dim desp = New DESCryptoServiceProvider()
        Dim keyBin = Encoding.UTF8.GetBytes(key)
        desp.Key = ResizeBytesArray(keyBin, desp.Key.Length)
        desp.IV = ResizeBytesArray(keyBin, desp.IV.Length)

        Dim outfile As String = fileName & ".enc"
        Dim fsout As FileStream = New FileStream(outfile,
    FileMode.Create, FileAccess.Write)
        Dim encryptor As ICryptoTransform = desp.CreateEncryptor
        Dim cryptoOutput As CryptoStream = New CryptoStream(
        fsout, encryptor, CryptoStreamMode.Write)

        cryptoOutput.Write(plain, 0, plain.Length)
        ' Closing the CryptoStream writes the final padded block; the output is incomplete until
        ' this runs.
        cryptoOutput.Close()
        fsout.Close()
    End Sub

    ''' <summary>
    ''' Undoes EncryptFile using the same key and IV derivation. A name ending in ".enc" (in any
    ''' letter case) has it removed to form the output name; any other name gets ".dec" appended.
    ''' </summary>
    Sub DecryptFile(ByVal fileName As String, ByVal key As String)
        Dim DESP = New DESCryptoServiceProvider()

        Dim keyBin = Encoding.UTF8.GetBytes(key)
        DESP.Key = ResizeBytesArray(keyBin, DESP.Key.Length)
        DESP.IV = ResizeBytesArray(keyBin, DESP.IV.Length)
        Dim fsin As FileStream = New FileStream(fileName, FileMode.Open, FileAccess.Read)

        Dim decryptor As ICryptoTransform = DESP.CreateDecryptor
        Dim cryptoOutput As CryptoStream = New CryptoStream(fsin, decryptor, CryptoStreamMode.Read)
        Dim outfile As String
        If fileName.ToLower.EndsWith(".enc") Then
            outfile = fileName.Substring(0, fileName.Length - 4)
        Else
            outfile = fileName & ".dec"
        End If
        Dim fsout As FileStream = New FileStream(outfile, FileMode.Create, FileAccess.Write)

        ' plain(1024) declares 1025 bytes; each pass writes only the bytesRead actually returned.
        Dim plain(1024) As Byte
        Dim bytesRead As Integer

        Try
            Do
                bytesRead = cryptoOutput.Read(plain, 0, plain.Length)

                If bytesRead > 0 Then
                    fsout.Write(plain, 0, bytesRead)
                End If
            Loop While bytesRead > 0
        Catch
            ' 鍵違いなどで復号できなければ、ファイルを閉じて途中までの出力を消す
            fsin.Close()
            fsout.Close()
            File.Delete(outfile)
            Throw
        End Try

        cryptoOutput.Close()
        fsin.Close()
        fsout.Close()

    End Sub
    ''' <summary>
    ''' Replaces characters that have meaning in HTML with full-width or look-alike characters, and
    ''' a tab with two full-width spaces. No replacement produces a character that a later
    ''' replacement changes, so the order of the calls does not affect the result.
    ''' </summary>
    Function cmn_SanitizeLine(ByVal str As String) As String
        Return str.Replace("&", "＆").Replace("<", "＜").Replace(">", "＞").Replace("""", "’").Replace("'", "’").Replace("\", "￥").Replace(vbTab, "　　")

    End Function

    ''' <summary>
    ''' Starts the total at zero and sums file sizes under the folder and all its subfolders; the
    ''' result is False as soon as the total passes max.
    ''' </summary>
    Public Function GetDirectoryFileSize(stDirPath As String, max As Long, ByRef kei As Long) As Boolean
        kei = 0

        Return GetDirectoryFileSize(New DirectoryInfo(stDirPath), max, kei)
    End Function

    ''' <summary>
    ''' Adds onto the caller's running total in kei. When False is returned, kei holds only the
    ''' partial sum reached when the limit was passed.
    ''' </summary>
    Public Function GetDirectoryFileSize(hDirectoryInfo As DirectoryInfo, max As Long, ByRef kei As Long) As Boolean

        '親フォルダから順位ファイルのサイズ加算
        For Each hFileInfo As FileInfo In hDirectoryInfo.GetFiles()
            kei = kei + hFileInfo.Length
            If kei > max Then
                Return False
            End If
        Next hFileInfo

        '子フォルダがあれば再帰処理
        For Each hChildDirectoryInfo As DirectoryInfo In hDirectoryInfo.GetDirectories()
            If GetDirectoryFileSize(hChildDirectoryInfo, max, kei) = False Then
                Return False
            End If
        Next hChildDirectoryInfo
        Return True
    End Function
    ''' <summary>
    ''' Returns the last path segment after removing one trailing separator: "a\b\c\" gives "c". A
    ''' path with no separator gives "".
    ''' </summary>
    Public Function GetLastDirectory(path As String) As String
        Dim rc As String
        Dim path2 As String
        Dim i As Integer

        If ("\"c = Microsoft.VisualBasic.Right(path, 1)) Or ("/"c = Microsoft.VisualBasic.Right(path, 1)) Then
            path2 = Microsoft.VisualBasic.Left(path, Len(path) - 1)
        Else
            path2 = path

        End If

        i = path2.LastIndexOfAny(New Char() {"\"c, "/"c})

        If (i < 0) Then
            rc = ""
        Else
            ' i is a 0-based index while Mid counts from 1, so Mid starts at the separator itself,
            ' which the Replace calls then remove: "a\b" gives i = 1, Mid gives "\b", and the
            ' result is "b".
            rc = Mid(path2, i + 1).Replace("\", "").Replace("/", "")
        End If

        Return (rc)

    End Function


    ''' <summary>
    ''' Zips the contents of szFromPath, without the folder itself as a root entry, into a randomly
    ''' named file in the application folder, with entry names in Shift_JIS. The zip path is
    ''' returned, or "" if creation failed.
    ''' </summary>
    Public Function makeZip(szFromPath As String) As String
        Dim path As String = My.Application.Info.DirectoryPath & "\" & RandomStringClass.CreateRandomString(8) & ".zip"
        Try
            ZipFile.CreateFromDirectory(szFromPath, path, CompressionLevel.Optimal, False, System.Text.Encoding.GetEncoding("Shift_JIS"))
        Catch ex As Exception
            path = ""
        End Try

        Return (path)
    End Function
    ''' <summary>
    ''' Returns "" without zipping when the folder total exceeds max; otherwise lfs receives the
    ''' total. When par is positive the zip is kept only if smaller than par percent of the total:
    ''' with 1000 bytes and par 50, a zip under 500 bytes is returned and a larger one is deleted,
    ''' giving "".
    ''' </summary>
    Public Function makeZip(szFromPath As String, max As Long, par As Integer, ByRef lfs As ULong) As String
        Dim kei As Long
        Dim stZipFileName As String
        If GetDirectoryFileSize(szFromPath, max, kei) = False Then
            Return ("")
        End If
        lfs = kei
        stZipFileName = makeZip(szFromPath)
        If stZipFileName = "" Then
            Return ""
        End If
        Try

            Dim lgfileinfo As New IO.FileInfo(stZipFileName)
            If par > 0 Then
                If lgfileinfo.Length < kei * (par / 100) Then
                    Return (stZipFileName)
                End If
            Else
                Return (stZipFileName)

            End If

            System.IO.File.Delete(stZipFileName)
        Catch ex As Exception
        End Try
        Return ("")

    End Function

    ''' <summary>
    ''' Empties a folder, deleting its files and subfolders but not the folder itself. It returns
    ''' True only if every step succeeded; any exception, or a failure in a subfolder, returns
    ''' False.
    ''' </summary>
    Public Function DeleteFolder(ByVal astrDesFolderName As String) As Boolean
        Dim lbRtn As Boolean = False

        Try
            Dim lDesDirInfo As New DirectoryInfo(astrDesFolderName)
            Dim lstrSubDir As String

            '-------------------------------------------------
            ' 先に読み取り専用ファイルは解除しておく
            '-------------------------------------------------
            For Each lFileInfo As FileInfo In lDesDirInfo.GetFiles()
                If (lFileInfo.Attributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                    lFileInfo.Attributes = FileAttributes.Normal
                End If
            Next

            '-------------------------------------------------
            ' カレントフォルダのファイルを削除する
            '-------------------------------------------------
            For Each lstrFileName As String In Directory.GetFiles(astrDesFolderName)
                System.IO.File.Delete(lstrFileName)
            Next

            '-------------------------------------------------
            ' サブフォルダのファイルを削除する
            '-------------------------------------------------
            For Each lstrSubDir In Directory.GetDirectories(astrDesFolderName)
                ' The subfolder is emptied by the recursive call first, which clears read-only
                ' flags that would otherwise make the recursive Directory.Delete fail.
                If DeleteFolder(lstrSubDir) = False Then Exit Function

                Directory.Delete(lstrSubDir, True)
            Next

            lbRtn = True

        Catch ex As Exception

        End Try

        Return lbRtn

    End Function
    ''' <summary>
    ''' Deletes the folder and everything under it; unlike DeleteFolder, exceptions reach the
    ''' caller.
    ''' </summary>
    Public Sub DeleteDirectory(ByVal stDirPath As String)

        DeleteDirectory(New DirectoryInfo(stDirPath))

    End Sub
    ''' <summary>
    ''' Children are handled first so that read-only flags are cleared throughout the tree before
    ''' Delete runs.
    ''' </summary>
    Public Sub DeleteDirectory(ByVal hDirectoryInfo As DirectoryInfo)
        '-------------------------------------------------
        ' 先に読み取り専用ファイルは解除しておく
        '-------------------------------------------------
        For Each lFileInfo As FileInfo In hDirectoryInfo.GetFiles()
            If (lFileInfo.Attributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                lFileInfo.Attributes = FileAttributes.Normal
            End If
        Next
        For Each hChildDirectoryInfo As DirectoryInfo In hDirectoryInfo.GetDirectories()
            DeleteDirectory(hChildDirectoryInfo)
        Next
        If (hDirectoryInfo.Attributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
            ' Setting the attributes to Directory alone clears the read-only flag on the folder.
            hDirectoryInfo.Attributes = FileAttributes.Directory
        End If
        hDirectoryInfo.Delete(True)
    End Sub


    ''' <summary>
    ''' Random alphanumeric strings built from cryptographic random bytes; makeZip uses them to name
    ''' archives.
    ''' </summary>
    Public Class RandomStringClass

        'サイコロを振る
        Private Shared Function RollDice(ByVal NumSides As Integer) As Integer
            'RNGCryptoServiceProviderはCryptoAPIのCryptGenRandomをラップしたクラス
            Dim rnd As New System.Security.Cryptography.RNGCryptoServiceProvider()

            'バイトの配列を作成
            Dim randomNumber(0) As Byte
            rnd.GetBytes(randomNumber)
            'Convert.ToInt32を使用して1から始まる整数に変換
            Return Convert.ToInt32(randomNumber(0)) Mod NumSides + 1
        End Function

        'ランダムな英数字文字列を生成する
        Public Shared Function CreateRandomString(ByVal intKeyLen As Integer) As String
            Dim tmpStr As String = ""
            While Len(tmpStr) < intKeyLen
                ' RollDice(75) gives 1 to 75, so the character codes cover 48 ("0") to 122 ("z");
                ' the punctuation codes in between are rejected by the Select Case below.
                Dim w_val As String = Chr(RollDice(75) + 47)
                Select Case w_val
                    Case "0" To "9", "A" To "Z", "a" To "z"
                        tmpStr += w_val
                End Select
            End While
            Return tmpStr
        End Function
    End Class

End Module
