Imports System.Threading
Imports Microsoft.Win32
Imports System.IO
Imports System.IO.Directory
Imports System.IO.File
Imports System.Diagnostics

Imports System.Security.Cryptography
Imports System.Runtime.InteropServices

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private myPath As String
    Private nDir As Integer
    Private idxTarget As Integer
    Private imgCM As Bitmap

    Dim nLevel As Integer = 0
    ''' <summary>
    ''' Slots are indexed by tab number, from 0 to TabControlMax.
    ''' </summary>
    Dim arrRoot(mydata.TabControlMax) As String
    Dim arrDirS(mydata.TabControlMax) As String 'work String 
    Dim arrDirNode(mydata.TabControlMax) As TreeNode
    ''' <summary>
    ''' Holds the latest node at each tree depth, for depths 0 to 512.
    ''' </summary>
    Dim arrDirNodeLevel(512) As TreeNode
    Dim lastnode As TreeNode

    ' メイン- UI操作デリゲート実行メソッド名,ｰ デリゲート名 =  "_" + デリゲートインスタンス名を定義する。 
    Dim my_dlg_Button5 As New pt_dlg_Button5(AddressOf _dlg_Button5)
    Dim my_dlg_Button6_Enabled As New pt_dlg_Button6_Enabled(AddressOf _dlg_Button6_Enabled)
    Dim my_dlg_saveTab As New pt_dlg_saveTab(AddressOf _dlg_saveTab)
    Dim my_dlg_TabControl1_SelectedIndex As New pt_dlg_TabControl1_SelectedIndex(AddressOf _dlg_TabControl1_SelectedIndex)
    Dim my_dlg_TabControl1_TabPages_Count As New pt_dlg_TabControl1_TabPages_Count(AddressOf _dlg_TabControl1_TabPages_Count)
    Dim my_dlg_TabControl1_Enabled As New pt_dlg_TabControl1_Enabled(AddressOf _dlg_TabControl1_Enabled)
    Dim my_dlg_ComboBox1_SelectedIndex As New pt_dlg_ComboBox1_SelectedIndex(AddressOf _dlg_ComboBox1_SelectedIndex)
    Dim my_dlg_TextBox5_Text As New pt_dlg_TextBox5_Text(AddressOf _dlg_TextBox5_Text)
    Dim my_dlg_TextBox5_Focus As New pt_dlg_TextBox5_Focus(AddressOf _dlg_TextBox5_Focus)
    Dim my_dlg_TextBox6_Text As New pt_dlg_TextBox6_Text(AddressOf _dlg_TextBox6_Text)
    Dim my_dlg_TextBox6_Enabled As New pt_dlg_TextBox6_Enabled(AddressOf _dlg_TextBox6_Enabled)
    Dim my_dlg_TextBox7_Text As New pt_dlg_TextBox6_Text(AddressOf _dlg_TextBox7_Text)
    Dim my_dlg_Timer1_Enabled As New pt_dlg_Timer1_Enabled(AddressOf _dlg_Timer1_Enabled)

    Dim my_dlg_CheckBox8_Checked As New pt_dlg_CheckBox8_Checked(AddressOf _dlg_CheckBox8_Checked)
    Dim my_dlg_RadioButton1_SelectedIndex As New pt_dlg_ComboBox1_SelectedIndex(AddressOf _dlg_ComboBox1_SelectedIndex)
    Dim my_dlg_TextBox5a_Text As New pt_dlg_TextBox5a_Text(AddressOf _dlg_TextBox5a_Text)
    Dim my_dlg_TextBox8a_Text As New pt_dlg_TextBox8a_Text(AddressOf _dlg_TextBox8a_Text)
    Dim my_dlg_TextBox10a_Text As New pt_dlg_TextBox10a_Text(AddressOf _dlg_TextBox10a_Text)

    Dim my_dlg_TextBox11_Add As New pt_dlg_TextBox11_Add(AddressOf _dlg_TextBox11_Add)
    Dim my_dlg_TextBox11_update As New pt_dlg_TextBox11_update(AddressOf _dlg_TextBox11_update)
    Dim my_dlg_TextBox11_Clear As New pt_dlg_TextBox11_Clear(AddressOf _dlg_TextBox11_Clear)
    Dim my_dlg_setNode As New pt_dlg_setNode(AddressOf _dlg_setNode)

    Dim nDeleteError(10000) As Integer
    Dim nCopyError(10000) As Integer
    Dim nVError(10000) As Integer
    Dim szMSG(10000) As String

    Dim rcReEnter As Boolean = True

    Dim uVol As ULong
    Dim bTimer As Boolean = False
    Dim factivate As Boolean = False

    Dim ncopyall(10000) As Integer
    Dim ndeleteall(10000) As Integer
    Dim ndeldirs(10000) As Integer
    Dim nunmuch As Integer
    Dim bRecycle As Boolean
    Dim frompathbk As String = ""
    Dim szCopyTo As String = ""
    Dim bCopyTo As Boolean = True

    Dim bThread As Boolean = False
    Dim bWaitig As Boolean = False
    Dim btabDelete As Boolean = False

    Dim nLoopType As Integer
    ''' <summary>
    ''' The masks have one character per weekday, per day of the month and per hour (7, 31 and 24),
    ''' and all start as "0".
    ''' </summary>
    Dim szLoopWeek As String = "0000000"
    Dim szLoopDay As String = "0000000000000000000000000000000"
    Dim szLoopTime As String = "000000000000000000000000"
    Dim stdTimeLoop As ST_DATE

    '*****************************************************************
    ' 各コントロールにコントロール名と印する配列
    ' subProgram : Make_Control_array() ,  Init_VB_Resourece()
    '*****************************************************************

    Dim binitControls As Boolean = False
    Dim arrControls As ArrayList

    Private components As System.ComponentModel.IContainer
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents Button1 As Button
    Friend WithEvents dir As Label
    Friend WithEvents TextBox2 As TextBox
    Friend WithEvents Button2 As Button
    Friend WithEvents Button3 As Button
    Friend WithEvents Button4 As Button
    Friend WithEvents Button5 As Button
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents CheckBox2 As CheckBox
    Friend WithEvents ComboBox1 As ComboBox
    Friend WithEvents TextBox5 As TextBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Button6 As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents CheckBox3 As CheckBox
    Friend WithEvents NotifyIcon1 As NotifyIcon
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents ToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents TextBox3 As TextBox
    Friend WithEvents ContextMenuStrip2 As ContextMenuStrip
    Friend WithEvents 閉じるToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Label4 As Label
    Friend WithEvents TextBox4 As TextBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents TextBox6 As TextBox
    Friend WithEvents TextBox7 As TextBox
    Friend WithEvents Button7 As Button
    Friend WithEvents CheckBox4 As CheckBox
    Friend WithEvents BackgroundWorker2 As System.ComponentModel.BackgroundWorker
    Friend WithEvents TextBox9 As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents CheckBox5 As CheckBox
    Friend WithEvents CheckBox6 As CheckBox
    Friend WithEvents CheckBox7 As CheckBox
    Friend WithEvents CheckBox8 As CheckBox
    Friend WithEvents TextBox8 As TextBox
    Friend WithEvents Button9 As Button
    Friend WithEvents Button8 As Button
    Friend WithEvents TextBox8a As TextBox
    Friend WithEvents TextBox5a As TextBox
    Friend WithEvents ListView1 As ListView
    Friend WithEvents ColumnHeader1 As ColumnHeader
    Friend WithEvents Label5 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents NumericUpDown1 As NumericUpDown
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents Label7 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents NumericUpDown2 As NumericUpDown
    Friend WithEvents Button10 As Button
    Friend WithEvents Button11 As Button
    Friend WithEvents TextBox10 As TextBox
    Friend WithEvents TextBox10a As TextBox
    Friend WithEvents Button12 As Button
    Friend WithEvents TreeView1 As TreeView
    Friend WithEvents Button13 As Button
    Friend WithEvents Button14 As Button
    Friend WithEvents Label9 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents CheckBox9 As CheckBox
    Friend WithEvents Button15 As Button

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The _dlg_ methods are delegate targets for Invoke. Controls may only be touched on the
    ''' thread that created them, so worker threads reach them this way.
    ''' </summary>
    Public Sub _dlg_Button5(ByVal str As String)
        Button5.Text = str
    End Sub

    Public Sub _dlg_Button6_Enabled(ByVal b As Boolean)
        Button6.Enabled = b
    End Sub

    Public Sub _dlg_saveTab(ByVal idx As Integer)
        saveTab(idx)
    End Sub

    Public Sub _dlg_TabControl1_SelectedIndex(ByVal idx As Integer)
        TabControl1.SelectedIndex = idx
    End Sub

    Public Function _dlg_TabControl1_TabPages_Count() As Integer
        Return TabControl1.TabPages.Count
    End Function

    Public Function _dlg_ComboBox1_SelectedIndex() As Integer
        Return ComboBox1.SelectedIndex
    End Function

    Public Function _dlg_TextBox5_Text() As String
        Return TextBox5.Text
    End Function

    Public Sub _dlg_TextBox5_Focus()
        TextBox5.Focus()
    End Sub

    Public Sub _dlg_TextBox6_Text(ByVal sz As String)
        TextBox6.Text = sz
    End Sub

    Public Sub _dlg_TextBox6_Enabled(ByVal b As Boolean)
        TextBox6.Enabled = b
    End Sub

    ''' <summary>
    ''' Button13 and Button14 are locked together with the tabs because they save settings and close
    ''' the form.
    ''' </summary>
    Public Sub _dlg_TabControl1_Enabled(ByVal b As Boolean)
        TabControl1.Enabled = b
        Button13.Enabled = b
        Button14.Enabled = b
    End Sub

    Public Sub _dlg_TextBox7_Text(ByVal sz As String)
        TextBox7.Text = sz
    End Sub

    Public Sub _dlg_Timer1_Enabled(ByVal b As Boolean)
        Timer1.Enabled = b
    End Sub

    Public Function _dlg_CheckBox8_Checked() As Boolean
        Return CheckBox8.Checked
    End Function

    Public Function _dlg_TextBox5a_Text() As String
        Return TextBox5a.Text
    End Function

    Public Function _dlg_TextBox8a_Text() As String
        Return TextBox8a.Text
    End Function

    Public Function _dlg_TextBox10a_Text() As String
        Return TextBox10a.Text
    End Function

    ''' <summary>
    ''' Adds one folder node to the tree when tree mode is on. nLevel picks the parent:
    ''' arrDirNodeLevel(nLevel) keeps the latest node at each depth, so nodes must arrive parent
    ''' first, and depth must stay within 0..512.
    ''' </summary>
    Public Sub _dlg_TextBox11_Add(ByVal tab As Integer, ByVal sz As String, ByVal full As String)
        If INITextIO.nTreeView <> 0 Then
            Dim node As New TreeNode()
            node.Text = sz
            lastnode = node
            arrDirNodeLevel(nLevel) = node
            If nLevel = 0 Then
                TreeView1.Nodes.Add(node)
                arrRoot(tab) = full
                arrDirS(tab) = full
                Try
                    Dim n As Integer = full.LastIndexOf("\")
                    If n >= 0 Then
                        ' Keeps the parent part of the root path, including the backslash, so it
                        ' can be put in front of TreeView FullPath later. Example: "C:\data\src"
                        ' has its last "\" at index 7, so Left(full, 8) gives "C:\data\".
                        arrDirS(tab) = Strings.Left(full, n + 1)
                    ElseIf full.Length = 2 Then
                        ' A bare drive such as "C:" has no backslash, so the prefix is empty.
                        arrDirS(tab) = ""
                    End If
                Catch ex As Exception
                End Try
            ElseIf nLevel > 0 Then
                ' The parent is the node added last at the next shallower depth. It must already
                ' exist, or this line throws.
                arrDirNodeLevel(nLevel - 1).Nodes.Add(node)
            End If
            TreeView1.ExpandAll()
        End If
    End Sub

    Public Sub _dlg_TextBox11_update(ByVal c As Integer)
        If INITextIO.nTreeView <> 0 AndAlso c > 0 Then
            ' Adds the count as a "<n>" marker to the node added last, and only when the count is
            ' above zero. TreeView1_AfterSelect removes this marker again before it builds a path.
            lastnode.Text &= "<" & c.ToString() & ">"
            lastnode.ForeColor = Color.MediumBlue
        End If
    End Sub

    ''' <summary>
    ''' Called before a new scan. It resets the depth and sets both path slots of the tab to the
    ''' scanned folder, so old nodes and prefixes do not mix with the new tree.
    ''' </summary>
    Public Sub _dlg_TextBox11_Clear(ByVal tab As Integer, ByVal sdir As String)
        If INITextIO.nTreeView <> 0 Then
            nLevel = 0
            arrRoot(tab) = sdir
            arrDirS(tab) = sdir
            TreeView1.Nodes.Clear()
        End If
    End Sub

    Public Sub _dlg_setNode(ByVal tab As Integer)
        If INITextIO.nTreeView <> 0 Then
            ' Stores the root of the current tree for this tab. The tree must hold at least one
            ' node, or Nodes(0) throws.
            arrDirNode(tab) = TreeView1.Nodes(0)
        End If
    End Sub

#Region " Windows フォーム デザイナで生成されたコード "


    Private Sub Button12_Click_1(sender As System.Object, e As System.EventArgs)
        Try
            ' Passes the displayed path to the shell. Empty or missing paths throw, and this is
            ' ignored.
            Process.Start(TextBox6.Text)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub TreeView1_AfterSelect(sender As System.Object, e As System.Windows.Forms.TreeViewEventArgs)
        'フォルダーの表示パスをコピー
        Dim idx As Integer = TabControl1.SelectedIndex
        ' SelectedIndex is -1 when no tab is selected, and arrDirS cannot be indexed with it.
        If idx >= 0 Then
            Dim str As String
            Dim n As Integer
            ' 表示パスを編集
            n = e.Node.FullPath.IndexOf("<")
            Dim k As Integer = e.Node.FullPath.IndexOf(">")
            If n >= 0 And k > n Then
                ' Removes the first "<n>" marker and the character right after ">". Mid is
                ' 1-based, so k + 2 points just past that character. Example: "src<3>\sub" gives
                ' n=3 and k=5, and the result is "src" + "\sub" = "src\sub". Any later markers
                ' stay in the path.
                str = Strings.Left(e.Node.FullPath, n) + Strings.Mid(e.Node.FullPath, k + 2)
            Else
                str = e.Node.FullPath
            End If

            'textの後処理
            TextBox6.Text = arrDirS(idx) + str
        End If
    End Sub

    Private Sub saveNode(ByVal tab As Integer)
        ' Invoke runs the delegate on the UI thread and waits until it finishes, so a worker
        ' thread can call this safely.
        Invoke(my_dlg_setNode, New Object() {tab})
    End Sub

    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If MessageBox.Show("階層TreeViewモードをOnにします(低速)。一旦終了します。よろしいですか？", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = vbYes Then
            ' The new mode is only saved here, and the form closes right after, so it takes effect
            ' on the next start.
            INITextIO.nTreeView = 1

            ' 本体
            INITextIO.INITextIO_EnvWrite()

            Me.Close()
        End If
    End Sub

    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If MessageBox.Show("階層TreeViewモードをOffにします。一旦終了します。よろしいですか？", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = vbYes Then
            INITextIO.nTreeView = 0

            ' 本体
            INITextIO.INITextIO_EnvWrite()

            Me.Close()
        End If
    End Sub

    ' フォルダー内（サブフォルダーも含む）の読み取り属性を解除するルーチン
    Public Shared Sub RemoveReadonlyAttribute(ByVal dirInfo As System.IO.DirectoryInfo)
        '　フォルダー内の読み取り属性を解除する。
        ' 　Copy()実行前に使用する場合、Copy先も問題ないかも知れないし、
        '         【アクセスが拒否されました】のエラー発生を救えます。

        '読み取り属性があればFalseにする
        If (dirInfo.Attributes And System.IO.FileAttributes.ReadOnly) = System.IO.FileAttributes.ReadOnly Then
            ' Setting Normal replaces every attribute, not only ReadOnly, so Hidden, System and
            ' Archive are cleared too.
            dirInfo.Attributes = System.IO.FileAttributes.Normal
        End If

        '該当フォルダー内のファイルの読み取り属性を解除する
        Dim fi As System.IO.FileInfo
        For Each fi In dirInfo.GetFiles()
            '読み取り属性があればFalseにする
            If (fi.Attributes And System.IO.FileAttributes.ReadOnly) = System.IO.FileAttributes.ReadOnly Then
                fi.Attributes = System.IO.FileAttributes.Normal
            End If
        Next

        'サブフォルダにも適用
        Dim di As System.IO.DirectoryInfo
        ' Recursion follows the folder depth. If access is denied anywhere, GetFiles or
        ' GetDirectories throws and ends the whole walk.
        For Each di In dirInfo.GetDirectories()
            RemoveReadonlyAttribute(di)
        Next

    End Sub

#End Region

End Class
