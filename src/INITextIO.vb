''' <summary>
''' Keeps backup project entries in a fixed-size module array, loads them from a comma-separated log
''' file beside the executable and saves them back, and reads and writes two display settings in
''' env.ini. INITextIO_Read re-initialises every slot, parses one entry per line into stProject and
''' counts the accepted ones in nProjects. INITextIO_Write emits the same field order back, so the
''' reader and the writer must change together. The lists read from field 14 feed isTargetExt and
''' isTargetFolder, which decide whether an extension or a folder path passes an entry's include and
''' exclude filters. logNo selects which log file both the reader and the writer use.
''' </summary>
Module INITextIO
    'ログファイル分割
    Public logNo As Integer = 0
    ''' <summary>
    ''' Arrays declared with upper bound LOGS have LOGS + 1 slots; the init, reset and write loops
    ''' walk indices 0 to LOGS - 1.
    ''' </summary>
    Public Const LOGS As Integer = 10000
    ''' <summary>
    ''' Main entry table, filled by INITextIO_Read and saved by INITextIO_Write. The reader fills
    ''' only the first nProjects slots, while the writer scans every slot below LOGS.
    ''' </summary>
    Public stProject(LOGS) As ST_PROJECT
    ''' <summary>
    ''' Second table of the same size. Within this module only resetProject touches it,
    ''' re-initialising each slot.
    ''' </summary>
    Public stProject2(LOGS) As ST_PROJECT
    ''' <summary>
    ''' Count of entries accepted by the last read. checkBackupProjectEntry searches only indices
    ''' below it.
    ''' </summary>
    Public nProjects As Integer


    'env.iniデータ
    Public nZenLists As Integer = 1
    ''' <summary>
    ''' Both env.ini values keep these defaults when the file cannot be opened or lacks their lines.
    ''' </summary>
    Public nTreeView As Integer = 0

    ''' <summary>
    ''' One backup entry: source and target paths, flags that the reader mostly limits to 0 or 1,
    ''' schedule masks made of 0/1 characters, and filter lists. Assigning one structure to another
    ''' shares the ArrayList objects, while copy gives the new entry separate lists.
    ''' </summary>
    Public Structure ST_PROJECT
        Public id As Integer
        Public name As String
        Public szFrom As String
        Public szTo As String
        Public fOverwriteNewDate As Integer
        Public fUnmatchDelete As Integer
        Public fAskDel As Integer
        Public fLoopType As Integer
        ''' <summary>
        ''' Schedule masks: fLoopTime has one character per hour (24), fLoopWeek one per weekday
        ''' index 0 to 6 (7), and fLoopDay has 31. A '1' at a position marks it set, and the isSet
        ''' functions treat a mask of any other length as unset.
        ''' </summary>
        Public fLoopTime As String
        Public fLoopWeek As String
        Public fLoopDay As String
        Public fTimeStamp As Integer
        Public fGo As Integer
        Public zip As Integer
        Public fVerify As Integer
        Public jpeg As Integer
        Public nrireki As Integer
        Public rmode As Integer
        ''' <summary>
        ''' Lowercased filter entries from field 14. arrTarget holds include entries and
        ''' arrTargetXor holds exclude entries, stored without their leading slash. An entry
        ''' starting with a backslash is a folder suffix, and any other entry is an extension
        ''' without its dot.
        ''' </summary>
        Public arrTarget As ArrayList
        Public arrTargetXor As ArrayList
        Public bRecycle As Integer
        Public szPassword As String
        ''' <summary>
        ''' Resets the entry to zero or empty defaults with all-zero hour and week masks. It also
        ''' creates two new empty lists, so the entry shares no list with another slot.
        ''' </summary>
        Public Sub init()
            id = 0
            name = ""
            szFrom = ""
            szTo = ""
            fOverwriteNewDate = 0
            fUnmatchDelete = 0
            fAskDel = 0
            fTimeStamp = 0
            fGo = 0
            fVerify = 0
            arrTarget = New ArrayList
            arrTargetXor = New ArrayList
            bRecycle = 0
            zip = 0
            jpeg = 0
            nrireki = 0
            rmode = 0
            fLoopType = 0
            fLoopTime = "000000000000000000000000"
            fLoopWeek = "0000000"
        End Sub
        ''' <summary>
        ''' Copies every field of st into this entry. st's lists must not be Nothing, because Clone
        ''' is called on them.
        ''' </summary>
        Public Sub copy(ByVal st As ST_PROJECT)
            init()
            id = st.id
            name = st.name
            szFrom = st.szFrom
            szTo = st.szTo
            fOverwriteNewDate = st.fOverwriteNewDate
            fUnmatchDelete = st.fUnmatchDelete
            fAskDel = st.fAskDel
            fTimeStamp = st.fTimeStamp
            fGo = st.fGo
            fVerify = st.fVerify

            '//[0.5.3]ディープコピー
            arrTarget = CType(st.arrTarget.Clone(), ArrayList)
            ' Clone gives this entry its own list objects, so adding or removing filters here
            ' leaves st's lists unchanged. The string elements themselves are shared.
            arrTargetXor = CType(st.arrTargetXor.Clone(), ArrayList)

            bRecycle = st.bRecycle

            '//[0.7.2]Zip追加
            zip = st.zip
            '//[0.9.5]jpeg縮小
            jpeg = st.jpeg
            '//[0.9.8]履歴
            nrireki = st.nrireki
            rmode = st.rmode


            szPassword = st.szPassword
            fLoopType = st.fLoopType      'タイマー
            fLoopTime = st.fLoopTime
            fLoopWeek = st.fLoopWeek
            fLoopDay = st.fLoopDay
        End Sub
        '//[0.4.6]時間情報追加
        Public Function isSetTime() As Boolean
            If fLoopTime.Length <> 24 Then
                Return False
            End If
            For i As Integer = 1 To 24
                If Mid(fLoopTime, i, 1) = 1 Then
                    Return True
                End If
            Next
            Return False
        End Function
        ''' <summary>
        ''' Checks one hour: hh from 0 to 23 maps to character hh + 1, so hh = 9 reads the tenth
        ''' character. An out-of-range hour or a wrong-length mask gives False.
        ''' </summary>
        Public Function isSetTime(ByVal hh As Integer) As Boolean
            If hh >= 0 And hh <= 23 And fLoopTime.Length = 24 Then
                If Mid(fLoopTime, hh + 1, 1) = 1 Then
                    Return True
                End If
            End If
            Return False
        End Function

        Public Function isSetWeek() As Boolean
            If fLoopWeek.Length <> 7 Then
                Return False
            End If
            For i As Integer = 1 To 7
                If Mid(fLoopWeek, i, 1) = 1 Then
                    Return True
                End If
            Next
            Return False
        End Function
        ''' <summary>
        ''' Weekday w from 0 to 6 maps to character w + 1, so w = 0 reads the first character.
        ''' </summary>
        Public Function isSetWeek(ByVal w As Integer) As Boolean
            If w >= 0 And w <= 6 And fLoopWeek.Length = 7 Then
                If Mid(fLoopWeek, w + 1, 1) = 1 Then
                    Return True
                End If
            End If
            Return False
        End Function
        ''' <summary>
        ''' Day index d from 0 to 30 maps to character d + 1 of the 31-character mask, so d = 30
        ''' reads the last character.
        ''' </summary>
        Public Function isSetDay(ByVal d As Integer) As Boolean
            If d >= 0 And d < 31 And fLoopDay.Length = 31 Then
                If Mid(fLoopDay, d + 1, 1) = 1 Then
                    Return True
                End If
            End If
            Return False
        End Function

        Public Function isSetDay() As Boolean
            If fLoopDay.Length <> 31 Then
                Return False
            End If
            For i As Integer = 1 To 31
                If Mid(fLoopDay, i, 1) = 1 Then
                    Return True
                End If
            Next
            Return False
        End Function
    End Structure
    ''' <summary>
    ''' Re-initialises slots 0 to LOGS - 1 of stProject2, giving each slot new empty lists.
    ''' </summary>
    Public Sub resetProject()
        For i As Integer = 0 To LOGS - 1
            stProject2(i).init()
        Next i
    End Sub
    ''' <summary>
    ''' Case-insensitive equality: StrConv lowercases both strings before they are compared.
    ''' </summary>
    Private Function strcmpLowercase(ByVal str1 As String, ByVal str2 As String) As Boolean
        Dim s1 As String = StrConv(str1, VbStrConv.Lowercase)
        Dim s2 As String = StrConv(str2, VbStrConv.Lowercase)
        If s1 = s2 Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns the index of the first read entry whose source and target both match st's, ignoring
    ''' case, or -1 when none does. For example, 'C:\A' with 'D:\B' matches a stored 'c:\a' with
    ''' 'd:\b'.
    ''' </summary>
    Public Function checkBackupProjectEntry(ByVal st As ST_PROJECT) As Integer
        For i As Integer = 0 To nProjects - 1
            If strcmpLowercase(stProject(i).szFrom, st.szFrom) And strcmpLowercase(stProject(i).szTo, st.szTo) Then
                Return i
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Moves the entry at idx to the front: entries 0 to idx - 1 each shift one slot higher, and
    ''' the saved entry goes into slot 0. So [A, B, C, D] with idx = 2 becomes [C, A, B, D]. Slots
    ''' after idx are untouched, and idx = 0 changes nothing.
    ''' </summary>
    Public Function INITextIO_Reform(ByVal idx As Integer) As Boolean

        Dim st As ST_PROJECT = stProject(idx)


        ' Running from high index to low means each copy into slot i + 1 overwrites an entry that
        ' has already moved on, or, on the first pass, the one saved in st.
        For i As Integer = idx - 1 To 0 Step -1
            stProject(i + 1) = stProject(i)

        Next

        stProject(0) = st

        Return True
    End Function

    ''' <summary>
    ''' Fields are taken by 1-based position with cmn_GetStringCSV. Malformed or out-of-range values
    ''' fall back to defaults instead of stopping the read.
    ''' </summary>
    Public Function INITextIO_Read() As Boolean

        ' Every slot is reset first, so entries from an earlier read do not linger beyond the new
        ' nProjects.
        For i As Integer = 0 To LOGS - 1
            stProject(i).init()
        Next i
        INITextIO_Read = False



        Dim szLogName As String = "\log.ini"
        ' A logNo of 0 or below selects log.ini in the application folder, and logNo = 3 selects
        ' log3.ini.
        If logNo > 0 Then
            szLogName = "\log" + logNo.ToString + ".ini"
        End If
        Dim szFName As String = My.Application.Info.DirectoryPath + szLogName
        Dim nrc As Integer = cmn_OpenLineInput(szFName, 1)

        ' If the file cannot be opened, the table stays reset and nProjects keeps its previous
        ' value.
        If nrc <> 1 Then
            Exit Function
        End If
        Dim szBufIn As String = Space(4096)
        Dim rc As Integer
        Dim work As String

        nProjects = 0

        Do
            rc = cmn_LineInput(1, szBufIn, 4096)
            If rc < 0 Then
                Exit Do

            End If

            cmn_GetStringCSV(szBufIn, work, 1, ",")
            stProject(nProjects).szFrom = work
            cmn_GetStringCSV(szBufIn, work, 2, ",")
            stProject(nProjects).szTo = work
            cmn_GetStringCSV(szBufIn, work, 3, ",")
            ' Only the exact strings '0' and '1' are accepted for this flag. Anything else, blank
            ' included, becomes 0.
            If work = "0" Or work = "1" Then
                stProject(nProjects).fOverwriteNewDate = CInt(Val(work))
            Else
                stProject(nProjects).fOverwriteNewDate = 0
            End If
            cmn_GetStringCSV(szBufIn, work, 4, ",")
            If work = "0" Or work = "1" Then
                stProject(nProjects).fUnmatchDelete = CInt(Val(work))
            Else
                stProject(nProjects).fUnmatchDelete = 0
            End If
            cmn_GetStringCSV(szBufIn, work, 5, ",")
            ' The loop type must be a single character giving 0, 1 or 2, so '5' and '12' both
            ' become 0.
            If work.Length = 1 Then
                stProject(nProjects).fLoopType = cmn_CInt(work)
                If stProject(nProjects).fLoopType < 0 Or stProject(nProjects).fLoopType > 2 Then
                    stProject(nProjects).fLoopType = 0
                End If
            Else
                stProject(nProjects).fLoopType = 0
            End If
            cmn_GetStringCSV(szBufIn, work, 6, ",")
            ' A mask of the wrong length is replaced by an all-zero one, which the isSet functions
            ' report as unset.
            If work.Length = 24 Then
                stProject(nProjects).fLoopTime = work
            Else
                stProject(nProjects).fLoopTime = "000000000000000000000000"
            End If
            cmn_GetStringCSV(szBufIn, work, 7, ",")
            If work.Length = 7 Then
                stProject(nProjects).fLoopWeek = work
            Else
                stProject(nProjects).fLoopWeek = "0000000"
            End If

            cmn_GetStringCSV(szBufIn, work, 8, ",")
            If work = "0" Or work = "1" Then
                stProject(nProjects).fTimeStamp = CInt(Val(work))
            Else
                stProject(nProjects).fTimeStamp = 0
            End If
            cmn_GetStringCSV(szBufIn, work, 9, ",")
            If work = "0" Or work = "1" Then
                stProject(nProjects).fGo = CInt(Val(work))
            Else
                stProject(nProjects).fGo = 0
            End If
            cmn_GetStringCSV(szBufIn, work, 10, ",")
            stProject(nProjects).name = work
            cmn_GetStringCSV(szBufIn, work, 11, ",")

            '//[0.9.8]
            If work <> "" Then
                ' Val reads leading digits, so '3x' gives 3 and text without digits gives 0.
                stProject(nProjects).nrireki = CInt(Val(work))
            Else
                stProject(nProjects).nrireki = 1
            End If
            ' A history count of 0, including one Val produced from non-numeric text, becomes 1.
            If stProject(nProjects).nrireki = 0 Then
                stProject(nProjects).nrireki = 1
            End If


            cmn_GetStringCSV(szBufIn, work, 12, ",")
            If work <> "" Then
                stProject(nProjects).fVerify = CInt(Val(work))
            Else
                stProject(nProjects).fVerify = 0
            End If


            cmn_GetStringCSV(szBufIn, work, 13, ",")
            If work <> "" Then
            End If

            Dim arList As ArrayList = New ArrayList
            cmn_GetStringCSV(szBufIn, work, 14, ",")

            ' Field 14 is lowercased before it is split on ';', and the filter tests compare
            ' lowercased names against the entries as stored.
            cmn_GetStringCSV_STRING(work.ToLower(), ";", arList)

            '//★[0.5.1]リスト要素削除不具合対応
            stProject(nProjects).arrTarget.Clear()
            ' This slot may still hold lists from a line just skipped for an empty source or
            ' target, so both lists are emptied before refilling.
            stProject(nProjects).arrTargetXor.Clear()
            For Each strff As String In arList

                '追加
                If Left(strff, 1) = "/" Then
                    ' A leading '/' marks an exclude entry: the slash is removed and a bare '/' is
                    ' dropped. For example, '/bak' adds 'bak' to arrTargetXor.
                    strff = Mid(strff, 2)
                    If strff.Length > 0 Then
                        stProject(nProjects).arrTargetXor.Add(strff)
                    End If
                Else
                    stProject(nProjects).arrTarget.Add(strff)

                End If
            Next

            cmn_GetStringCSV(szBufIn, work, 15, ",")
            If work = "0" Or work = "1" Then
                stProject(nProjects).fAskDel = cmn_CInt(work)
            Else
                stProject(nProjects).fAskDel = 0
            End If

            cmn_GetStringCSV(szBufIn, work, 16, ",")
            If work = "0" Or work = "1" Then
                stProject(nProjects).bRecycle = cmn_CInt(work)
            Else
                stProject(nProjects).bRecycle = 0
            End If
            cmn_GetStringCSV(szBufIn, work, 17, ",")
            If work <> "" Then
                stProject(nProjects).zip = cmn_CInt(work)
                If stProject(nProjects).zip < 0 Or stProject(nProjects).zip > 100 Then
                    stProject(nProjects).zip = 0
                End If
            Else
                stProject(nProjects).zip = 0
            End If

            cmn_GetStringCSV(szBufIn, work, 18, ",")
            If work <> "" Then
                stProject(nProjects).jpeg = cmn_CInt(work)
                ' The JPEG value is kept only within 100 to 3000, so 50, 4000 or a blank field
                ' becomes 0.
                If stProject(nProjects).jpeg < 100 Or stProject(nProjects).jpeg > 3000 Then
                    stProject(nProjects).jpeg = 0
                End If
            Else
                stProject(nProjects).jpeg = 0
            End If
            cmn_GetStringCSV(szBufIn, work, 19, ",")
            ' The day mask comes from field 19 and, like the other masks, falls back to all zeros
            ' unless it is exactly 31 characters long.
            If work.Length = 31 Then
                stProject(nProjects).fLoopDay = work
            Else
                stProject(nProjects).fLoopDay = "0000000000000000000000000000000"
            End If

            cmn_GetStringCSV(szBufIn, work, 20, ",")
            If work <> "" Then
                stProject(nProjects).rmode = CInt(Val(work))
            Else
                stProject(nProjects).rmode = 0
            End If

            ' Only an entry with both a source and a target advances nProjects. Otherwise the next
            ' line is parsed into this same slot.
            If stProject(nProjects).szFrom = "" Or stProject(nProjects).szTo = "" Then
            Else
                nProjects = nProjects + 1
            End If
        Loop
        cmn_CloseLineInput(1)
        Exit Function
noFile:
        Resume Next
    End Function

    '----------------
    'log.iniにバックアップ項目登録
    '----------------
    Public Function INITextIO_Write() As Boolean
        ' Returns True only when nothing failed from opening through closing. After an error
        ' mid-loop, the remaining lines and FileClose still run, but the result is False.
        INITextIO_Write = False

        Dim szLogName As String = "\log.ini"
        If logNo > 0 Then
            szLogName = "\log" + logNo.ToString + ".ini"
        End If
        Dim szFName As String = My.Application.Info.DirectoryPath + szLogName
        Dim ercode As Integer = 0
        ' Any error sets ercode and resumes at the next statement; the checks after FileOpen and
        ' FileClose act on it.
        On Error GoTo err0
        FileOpen(1, szFName, OpenMode.Output)
        If ercode <> 0 Then
            Exit Function
        End If

        Dim szBuf As String
        Dim strArr As String
        Dim i As Integer
        ' Scans all LOGS slots, not only nProjects, and writes any slot that has a source or a
        ' target. Fields follow the order INITextIO_Read expects, with a constant 0 in field 13
        ' and a trailing comma.
        For i = 0 To LOGS - 1

            If stProject(i).szTo = "" And stProject(i).szFrom = "" Then
            Else
                ' Filters are joined as include entries, then '/'-prefixed exclude entries, each
                ' followed by ';'. So {jpg, \tmp} and {bak} give 'jpg;\tmp;/bak;', which the
                ' reader splits back into the same two lists.
                strArr = ""

                '//★[0.5.1]
                For Each obj As Object In stProject(i).arrTarget
                    Dim str As String = CStr(obj)
                    strArr = strArr & str + ";"
                Next
                For Each obj As Object In stProject(i).arrTargetXor
                    Dim str As String = CStr(obj)
                    strArr = strArr & "/" & str + ";"
                Next

                '2016/3/24
                'フォルダもこれでOK

                ' A source, target or name holding a comma is quoted, which cmn_GetStringCSV strips.
                szBuf = _
                  csvField(stProject(i).szFrom) + "," + csvField(stProject(i).szTo) + "," + stProject(i).fOverwriteNewDate.ToString() + "," + _
              stProject(i).fUnmatchDelete.ToString() + "," + _
             stProject(i).fLoopType.ToString() + "," + _
              stProject(i).fLoopTime + "," + _
            stProject(i).fLoopWeek + "," + _
              stProject(i).fTimeStamp.ToString() + "," + _
              stProject(i).fGo.ToString + "," + _
              csvField(stProject(i).name) + "," + _
        stProject(i).nrireki.ToString() + "," + stProject(i).fVerify.ToString() + "," + "0," + strArr + "," + stProject(i).fAskDel.ToString() + "," + stProject(i).bRecycle.ToString() + "," + stProject(i).zip.ToString() + "," + stProject(i).jpeg.ToString() + "," + stProject(i).fLoopDay + "," + stProject(i).rmode.ToString() + ","

                PrintLine(1, szBuf)


            End If
        Next i

        FileClose(1)
        If ercode <> 0 Then
            Exit Function
        End If

        INITextIO_Write = True
        Exit Function

err0:
        ercode = 1
        Resume Next
    End Function

    ''' <summary>
    ''' Wraps a value containing a comma in double quotes so that it stays one field. For example,
    ''' a,b gets surrounding quotes, while ab is returned unchanged.
    ''' </summary>
    Private Function csvField(ByVal str As String) As String
        If InStr(str, ",") > 0 Then
            Return """" + str + """"
        End If
        Return str
    End Function


    ''' <summary>
    ''' bTargetHaita 0 treats arrTarget as an include list, and any other value treats it as an
    ''' exclude list. Only entries without a leading backslash count as extensions, and with none of
    ''' them the file passes. A match gives True for include and False for exclude, and no match
    ''' gives the opposite.
    ''' </summary>
    Public Function isTargetExt(ByVal sz As String, ByVal bTargetHaita As Integer, ByVal arrTarget As ArrayList) As Boolean

        ' The extension keeps its dot and is lowercased, so 'photo.JPG' gives '.jpg', which
        ' matches the entry 'jpg'. A name without an extension gives an empty string, which
        ' matches no entry.
        Dim szTmp As String = IO.Path.GetExtension(sz).ToLower()

        Dim bExt As Boolean = False
        For Each obj As Object In arrTarget
            Dim s As String = CStr(obj)
            If Left(s, 1) <> "\" Then
                bExt = True
            End If
        Next
        If arrTarget.Count = 0 Or bExt = False Then
            Return True
        End If

        For Each obj As Object In arrTarget
            Dim t As String = CStr(obj)
            If Left(t, 1) <> "\" Then
                If "." + t = szTmp Then
                    If bTargetHaita = 0 Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If
        Next

        If bTargetHaita = 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' A file passes only if it passes the include list and is not caught by the exclude list.
    ''' Include {jpg} with exclude {jpg} rejects 'a.jpg', while an empty include list with exclude
    ''' {tmp} passes it.
    ''' </summary>
    Public Function isTargetExt(ByVal sz As String, ByVal arrTarget As ArrayList, ByVal arrTargetXor As ArrayList) As Boolean
        Dim ret As Boolean = isTargetExt(sz, 0, arrTarget)
        Dim retXor As Boolean = isTargetExt(sz, 1, arrTargetXor)
        If ret And retXor Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Only entries starting with a backslash count here, and with none of them the path passes.
    ''' After the backslash is removed, an entry matches when the lowercased path ends with its
    ''' characters.
    ''' </summary>
    Public Function isTargetFolder(ByVal sz As String, ByVal bTargetHaita As Integer, ByVal arrTarget As ArrayList) As Boolean

        Dim szTmp As String = sz.ToLower()

        '//[0.0.1]対象ファイルに\がある？
        Dim hit As Boolean = False
        For Each obj As Object In arrTarget
            Dim s As String = CStr(obj)
            If Left(s, 1) = "\" Then
                hit = True
            End If
        Next

        '規定数が０なら無条件でTrue
        If arrTarget.Count = 0 Or hit = False Then
            Return True
        End If

        For Each obj As Object In arrTarget
            Dim t As String = CStr(obj)
            If Left(t, 1) = "\" Then
                t = (Mid(t, 2)).ToLower()
                If szTmp.Length >= t.Length Then
                    ' The match compares trailing characters only: 'c:\data\temp' ends with
                    ' 'temp', so the entry '\temp' matches it.
                    If Right(szTmp.ToLower, t.Length) = t Then
                        If bTargetHaita = 0 Then
                            Return True
                        End If
                        Return False
                    End If
                End If
            End If
        Next

        If bTargetHaita = 0 Then
            Return False
        End If
        Return True

    End Function

    Public Function isTargetFolder(ByVal sz As String, ByVal arrTarget As ArrayList, ByVal arrTargetXor As ArrayList) As Boolean
        Dim ret As Boolean = isTargetFolder(sz, 0, arrTarget)
        Dim retXor As Boolean = isTargetFolder(sz, 1, arrTargetXor)
        If ret And retXor Then
            Return True
        End If
        Return False
    End Function

    '----------------
    'env.iniロード
    '----------------
    Public Function INITextIO_EnvRead(ByVal myPath As String) As Boolean


        ' Only lines beginning exactly with 'Zenlists=' or 'Treeview=' are used, and all other
        ' lines are ignored. Val turns the text after '=' into a number, so 'Zenlists=3' gives 3
        ' and non-numeric text gives 0.
        INITextIO_EnvRead = False
        Dim szFName As String = myPath + "\env.ini"

        Dim nrc As Integer = cmn_OpenLineInput(szFName, 1)
        If nrc <> 1 Then
            Exit Function
        End If
        Dim szBuf As String
        szBuf = Space(4096)
        Dim rc As Integer
        Do
            rc = cmn_LineInput(1, szBuf, 4096)
            If rc < 0 Then
                Exit Do

            End If
            If Left(szBuf, 9) = "Zenlists=" Then
                nZenLists = CInt(Val(Mid(szBuf, 10)))
            End If
            If Left(szBuf, 9) = "Treeview=" Then
                nTreeView = CInt(Val(Mid(szBuf, 10)))
            End If

        Loop
        cmn_CloseLineInput(1)


        Exit Function
noFile:
        Resume Next
    End Function


    '-----------------------------------
    'env.iniファイルを書き込む関数
    '-----------------------------------
    Public Function INITextIO_EnvWrite() As Boolean

        INITextIO_EnvWrite = False
        ' The file is written to a folder derived from the executing assembly's location, while
        ' the reader uses the folder its caller passes. The two refer to the same file only when
        ' those folders agree.
        Dim szFName As String = cmn_DeleteFileNameInFullPath(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\env.ini"

        Dim ercode As Integer = 0
        On Error GoTo err0
        FileOpen(1, szFName, OpenMode.Output)
        If ercode <> 0 Then
            Exit Function
        End If

        ' Each value is written in the 'key=value' form that the reader looks for.
        PrintLine(1, "Zenlists=" + nZenLists.ToString())
        PrintLine(1, "Treeview=" + nTreeView.ToString())

        FileClose(1)
        If ercode <> 0 Then
            Exit Function
        End If

        INITextIO_EnvWrite = True
        Exit Function
err0:
        ercode = 1
        Resume Next
    End Function


End Module
