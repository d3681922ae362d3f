''' <summary>
''' 保存済みのジョブ stProject(0 .. nProjects - 1) から、タブに開くものを選ぶダイアログ。
''' </summary>
Public Class Form2a
    Inherits System.Windows.Forms.Form

    Friend WithEvents ListView1 As ListView
    Friend WithEvents Button1 As Button
    Friend WithEvents Button2 As Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ListView1
        '
        Me.ListView1.CheckBoxes = True
        Me.ListView1.Columns.Add("名前", 150)
        Me.ListView1.Columns.Add("コピー元", 220)
        Me.ListView1.Columns.Add("コピー先", 220)
        Me.ListView1.FullRowSelect = True
        Me.ListView1.Location = New System.Drawing.Point(8, 8)
        Me.ListView1.Size = New System.Drawing.Size(616, 300)
        Me.ListView1.View = System.Windows.Forms.View.Details
        Me.ListView1.Name = "ListView1"
        '
        'Button1
        '
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button1.Location = New System.Drawing.Point(440, 316)
        Me.Button1.Size = New System.Drawing.Size(88, 28)
        Me.Button1.Text = "OK"
        Me.Button1.Name = "Button1"
        '
        'Button2
        '
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Location = New System.Drawing.Point(536, 316)
        Me.Button2.Size = New System.Drawing.Size(88, 28)
        Me.Button2.Text = "キャンセル"
        Me.Button2.Name = "Button2"
        '
        'Form2a
        '
        Me.AcceptButton = Me.Button1
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(632, 352)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "タブに開くジョブを選択"
        Me.Name = "Form2a"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' OK でチェックしたジョブの binc(i) を 1 にし、その数を返す。キャンセルは 0。
    ''' </summary>
    Public Function CreateRirekiDlg(ByVal owner As IWin32Window, ByRef binc() As Integer) As Integer
        Dim i, n As Integer

        ' Rows go in stProject order and are never sorted, so each row's Index is its job index.
        For i = 0 To INITextIO.nProjects - 1
            ListView1.Items.Add(New ListViewItem(New String() {INITextIO.stProject(i).name, INITextIO.stProject(i).szFrom, INITextIO.stProject(i).szTo}))
        Next

        If ShowDialog(owner) <> DialogResult.OK Then
            Return 0
        End If

        n = 0
        ' binc needs at least nProjects slots, and entries for unchecked jobs keep their old
        ' values; checking rows 0 and 2 sets binc(0) and binc(2) and returns 2.
        For Each item As ListViewItem In ListView1.CheckedItems
            binc(item.Index) = 1
            n += 1
        Next
        Return n
    End Function

End Class
