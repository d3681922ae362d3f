Imports System.IO

''' <summary>
''' コピー先の履歴フォルダ (szdir の下の番号フォルダ) を一覧し、選んだものをシェルで開く。
''' </summary>
Public Class Form8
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
        Me.ListView1.Columns.Add("履歴", 80)
        Me.ListView1.Columns.Add("更新日時", 180)
        Me.ListView1.FullRowSelect = True
        Me.ListView1.HideSelection = False
        Me.ListView1.MultiSelect = False
        Me.ListView1.Location = New System.Drawing.Point(8, 8)
        Me.ListView1.Size = New System.Drawing.Size(296, 240)
        Me.ListView1.View = System.Windows.Forms.View.Details
        Me.ListView1.Name = "ListView1"
        '
        'Button1
        '
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button1.Location = New System.Drawing.Point(120, 256)
        Me.Button1.Size = New System.Drawing.Size(88, 28)
        Me.Button1.Text = "開く"
        Me.Button1.Name = "Button1"
        '
        'Button2
        '
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Location = New System.Drawing.Point(216, 256)
        Me.Button2.Size = New System.Drawing.Size(88, 28)
        Me.Button2.Text = "キャンセル"
        Me.Button2.Name = "Button2"
        '
        'Form8
        '
        Me.AcceptButton = Me.Button1
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(312, 292)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "履歴フォルダ"
        Me.Name = "Form8"
        Me.ResumeLayout(False)
    End Sub

    Public Sub CreateDlg(ByVal owner As IWin32Window, ByVal szdir As String, ByVal arrDir As ArrayList)
        ' Each arrDir entry must unbox to Integer and name a subfolder szdir\n; that folder's last
        ' write time fills the second column.
        For Each n As Integer In arrDir
            ListView1.Items.Add(New ListViewItem(New String() {n.ToString, Directory.GetLastWriteTime(szdir & "\" & n.ToString).ToString("yyyy/MM/dd HH:mm:ss")}))
        Next

        ' Or evaluates both sides here; with MultiSelect off, SelectedItems(0) is the single
        ' chosen row, and OK with nothing selected opens nothing.
        If ShowDialog(owner) <> DialogResult.OK Or ListView1.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        Try
            ' 選んだ履歴フォルダをシェルで開く。失敗は無視する。
            Process.Start(szdir & "\" & ListView1.SelectedItems(0).Text)
        Catch ex As Exception
        End Try
    End Sub

End Class
