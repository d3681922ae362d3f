''' <summary>
''' 日付を選ぶダイアログ。31 文字のマスクの i 文字目が i 日。
''' </summary>
Public Class Form7
    Inherits Form5

    Public Shadows Function CreateDlg(ByVal owner As IWin32Window, ByVal mask As String) As String
        Dim labels(30) As String
        For i As Integer = 1 To 31
            labels(i - 1) = i.ToString
        Next
        Return CreateMaskDlg(owner, mask, labels, "日付の選択")
    End Function

End Class
