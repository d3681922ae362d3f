''' <summary>
''' 曜日を選ぶダイアログ。チェックボックスの並びは Form6 (時刻)、Form7 (日付) も使う。
''' マスクは 1 文字が 1 つのチェックボックスで、"1" が選択。
''' </summary>
Public Class Form5
    Inherits System.Windows.Forms.Form

    Friend WithEvents Button1 As Button
    Friend WithEvents Button2 As Button
    ''' <summary>
    ''' Holds the checkboxes in label order; the result mask is read back from this list, so
    ''' character i always belongs to label i.
    ''' </summary>
    Friend arrCheck As New ArrayList

    ''' <summary>
    ''' 7 文字のマスク (日月火水木金土) を編集する。OK で新しいマスク、キャンセルで元のマスクを返す。
    ''' </summary>
    Public Function CreateDlg(ByVal owner As IWin32Window, ByVal mask As String) As String
        Dim labels(6) As String
        For i As Integer = 1 To 7
            labels(i - 1) = Cmn_GetWeekSpellKanji(i)
        Next
        Return CreateMaskDlg(owner, mask, labels, "曜日の選択")
    End Function

    Protected Function CreateMaskDlg(ByVal owner As IWin32Window, ByVal mask As String, ByVal labels() As String, ByVal title As String) As String
        Dim i As Integer
        Dim chk As CheckBox

        For i = 0 To labels.Length - 1
            chk = New CheckBox()
            chk.Text = labels(i)
            ' Seven boxes per row, 56 px apart, with rows 26 px apart: label 9 sits in column 2,
            ' row 1, at (120, 34).
            chk.Location = New System.Drawing.Point(8 + (i Mod 7) * 56, 8 + (i \ 7) * 26)
            chk.Size = New System.Drawing.Size(54, 24)
            ' Mid past the end of mask gives an empty string, so a mask shorter than the labels
            ' leaves the rest unchecked.
            chk.Checked = (Mid(mask, i + 1, 1) = "1")
            arrCheck.Add(chk)
            Controls.Add(chk)
        Next

        ' (count + 6) \ 7 rounds the row count up: 24 hour labels make 4 rows and y = 120, while 7
        ' weekday labels make 1 row and y = 42.
        Dim y As Integer = 16 + ((labels.Length + 6) \ 7) * 26
        Button1 = New Button()
        Button1.DialogResult = DialogResult.OK
        Button1.Location = New System.Drawing.Point(214, y)
        Button1.Size = New System.Drawing.Size(80, 28)
        Button1.Text = "OK"
        Button2 = New Button()
        Button2.DialogResult = DialogResult.Cancel
        Button2.Location = New System.Drawing.Point(300, y)
        Button2.Size = New System.Drawing.Size(96, 28)
        Button2.Text = "キャンセル"
        Controls.Add(Button1)
        Controls.Add(Button2)

        AcceptButton = Button1
        CancelButton = Button2
        ClientSize = New System.Drawing.Size(404, y + 36)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        Text = title

        ' Cancel or closing the dialog returns the caller's mask unchanged, whatever its length.
        If ShowDialog(owner) <> DialogResult.OK Then
            Return mask
        End If

        ' On OK the mask has exactly one character per label, so its length can differ from the
        ' mask passed in.
        Dim sz As String = ""
        For Each chk In arrCheck
            If chk.Checked Then
                sz &= "1"
            Else
                sz &= "0"
            End If
        Next
        Return sz
    End Function

End Class
