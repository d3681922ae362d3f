''' <summary>
''' 時刻を選ぶダイアログ。24 文字のマスクの i 文字目が (i - 1) 時。
''' </summary>
Public Class Form6
    Inherits Form5

    Public Shadows Function CreateDlg(ByVal owner As IWin32Window, ByVal mask As String) As String
        Dim labels(23) As String
        For i As Integer = 0 To 23
            labels(i) = i.ToString("00")
        Next
        Return CreateMaskDlg(owner, mask, labels, "時刻の選択")
    End Function

End Class
