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

    ''' <summary>
    ''' myPath, nDir, idxTarget and imgCM are not read anywhere in this file.
    ''' </summary>
    Private myPath As String
    Private nDir As Integer
    Private idxTarget As Integer
    Private imgCM As Bitmap

    ''' <summary>
    ''' Depth of the next node that _dlg_TreeView1_Add places. That method reads it to choose a
    ''' parent, and _dlg_TreeView1_Clear sets it back to 0 before a new scan.
    ''' </summary>
    Dim nLevel As Integer = 0
    ''' <summary>
    ''' Slots are indexed by tab number, from 0 to TabControlMax.
    ''' </summary>
    Dim arrRoot(mydata.TabControlMax) As String
    ''' <summary>
    ''' Prefix that TreeView1_AfterSelect puts in front of a node's FullPath. Example: a root
    ''' "C:\data\src" gives the prefix "C:\data\", so a node path "src\sub" becomes
    ''' "C:\data\src\sub".
    ''' </summary>
    Dim arrDirS(mydata.TabControlMax) As String 'work String 
    ''' <summary>
    ''' Root node of each tab's tree, stored by _dlg_setNode from TreeView1.Nodes(0).
    ''' </summary>
    Dim arrDirNode(mydata.TabControlMax) As TreeNode
    ''' <summary>
    ''' Holds the latest node at each tree depth, for depths 0 to 512.
    ''' </summary>
    Dim arrDirNodeLevel(512) As TreeNode
    ''' <summary>
    ''' Node most recently made by _dlg_TreeView1_Add. _dlg_TreeView1_SetCount changes this node, so
    ''' a count must follow the Add for the same folder. Before any Add in tree mode it is Nothing.
    ''' </summary>
    Dim lastnode As TreeNode

    ' メイン- UI操作デリゲート実行メソッド名,ｰ デリゲート名 =  "_" + デリゲートインスタンス名を定義する。 
    Delegate Sub pt_dlg_Button5(ByVal str As String)
    ''' <summary>
    ''' Each delegate type matches the signature of one _dlg_ method, so an instance can be handed
    ''' to Invoke with its arguments packed in an Object array.
    ''' </summary>
    Delegate Sub pt_dlg_Button6_Enabled(ByVal b As Boolean)
    Delegate Sub pt_dlg_saveTab(ByVal idx As Integer)
    Delegate Sub pt_dlg_TabControl1_SelectedIndex(ByVal idx As Integer)
    ''' <summary>
    ''' Function delegates let a worker thread read a control's value. Invoke returns that result as
    ''' Object, which the caller must convert.
    ''' </summary>
    Delegate Function pt_dlg_TabControl1_TabPages_Count() As Integer
    Delegate Sub pt_dlg_TabControl1_Enabled(ByVal b As Boolean)
    Delegate Function pt_dlg_ComboBox1_SelectedIndex() As Integer
    Delegate Function pt_dlg_TextBox5_Text() As String
    Delegate Sub pt_dlg_TextBox5_Focus()
    Delegate Sub pt_dlg_TextBox6_Text(ByVal sz As String)
    Delegate Sub pt_dlg_TextBox6_Enabled(ByVal b As Boolean)
    Delegate Sub pt_dlg_Timer1_Enabled(ByVal b As Boolean)
    Delegate Function pt_dlg_CheckBox8_Checked() As Boolean
    Delegate Function pt_dlg_TextBox5a_Text() As String
    Delegate Function pt_dlg_TextBox8a_Text() As String
    Delegate Function pt_dlg_TextBox10a_Text() As String
    Delegate Sub pt_dlg_TreeView1_Add(ByVal tab As Integer, ByVal sz As String, ByVal full As String)
    Delegate Sub pt_dlg_TreeView1_SetCount(ByVal c As Integer)
    Delegate Sub pt_dlg_TreeView1_Clear(ByVal tab As Integer, ByVal sdir As String)
    Delegate Sub pt_dlg_setNode(ByVal tab As Integer)
    ''' <summary>
    ''' The delegate instances are made once as fields, so every Invoke call reuses the same bound
    ''' instance instead of creating one per call.
    ''' </summary>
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
    ''' <summary>
    ''' TextBox7 uses the TextBox6 delegate type because both targets take one String and return
    ''' nothing.
    ''' </summary>
    Dim my_dlg_TextBox7_Text As New pt_dlg_TextBox6_Text(AddressOf _dlg_TextBox7_Text)
    Dim my_dlg_Timer1_Enabled As New pt_dlg_Timer1_Enabled(AddressOf _dlg_Timer1_Enabled)

    Dim my_dlg_CheckBox8_Checked As New pt_dlg_CheckBox8_Checked(AddressOf _dlg_CheckBox8_Checked)
    Dim my_dlg_TextBox5a_Text As New pt_dlg_TextBox5a_Text(AddressOf _dlg_TextBox5a_Text)
    Dim my_dlg_TextBox8a_Text As New pt_dlg_TextBox8a_Text(AddressOf _dlg_TextBox8a_Text)
    Dim my_dlg_TextBox10a_Text As New pt_dlg_TextBox10a_Text(AddressOf _dlg_TextBox10a_Text)

    ''' <summary>
    ''' The tree delegates are meant to be called in order: Clear before a scan, then Add and
    ''' SetCount for each folder, then setNode to keep the finished root.
    ''' </summary>
    Dim my_dlg_TreeView1_Add As New pt_dlg_TreeView1_Add(AddressOf _dlg_TreeView1_Add)
    Dim my_dlg_TreeView1_SetCount As New pt_dlg_TreeView1_SetCount(AddressOf _dlg_TreeView1_SetCount)
    Dim my_dlg_TreeView1_Clear As New pt_dlg_TreeView1_Clear(AddressOf _dlg_TreeView1_Clear)
    Dim my_dlg_setNode As New pt_dlg_setNode(AddressOf _dlg_setNode)

    ''' <summary>
    ''' Visual Basic array bounds give the upper index, so each of these per-log arrays has LOGS + 1
    ''' slots, indexed 0 to LOGS.
    ''' </summary>
    Dim nDeleteError(LOGS) As Integer
    Dim nCopyError(LOGS) As Integer
    Dim nVError(LOGS) As Integer
    Dim szMSG(LOGS) As String

    Dim rcReEnter As Boolean = True

    Dim uVol As ULong
    Dim bTimer As Boolean = False
    Dim factivate As Boolean = False

    Dim ncopyall(LOGS) As Integer
    Dim ndeleteall(LOGS) As Integer
    Dim ndeldirs(LOGS) As Integer
    Dim nUnmatch As Integer
    Dim bRecycle As Boolean
    Dim frompathbk As String = ""
    Dim szCopyTo As String = ""
    Dim bCopyTo As Boolean = True

    Dim bThread As Boolean = False
    Dim bWaiting As Boolean = False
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

    ''' <summary>
    ''' Timer1, NotifyIcon1 and both context menus are created with this container as their owner in
    ''' InitializeComponent.
    ''' </summary>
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
    ''' <summary>
    ''' InitializeComponent gives it a 3000 ms interval, so when enabled it ticks every three
    ''' seconds. Workers turn it on and off through _dlg_Timer1_Enabled.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Button6 As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents CheckBox3 As CheckBox
    ''' <summary>
    ''' Its menu is ContextMenuStrip1, and its icon is made from a blank 16 by 16 bitmap through
    ''' GetHicon.
    ''' </summary>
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
    ''' <summary>
    ''' TextBox5a, TextBox8a and TextBox10a sit at the same spots as TextBox5, TextBox8 and
    ''' TextBox10 but start hidden. Worker threads read their text through the matching _dlg_
    ''' functions.
    ''' </summary>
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

    ''' <summary>
    ''' InitializeComponent must run first, because every handler and _dlg_ method below assumes the
    ''' controls already exist.
    ''' </summary>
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

    ''' <summary>
    ''' Runs saveTab on the UI thread on behalf of a worker that calls Invoke with the tab index.
    ''' </summary>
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
    Public Sub _dlg_TreeView1_Add(ByVal tab As Integer, ByVal sz As String, ByVal full As String)
        ' In list mode, with nTreeView equal to 0, the whole method does nothing, so callers can
        ' send folders without checking the mode.
        If INITextIO.nTreeView <> 0 Then
            Dim node As New TreeNode()
            node.Text = sz
            ' lastnode is set before the node is placed, so a SetCount that follows lands on this
            ' folder even when it is a root.
            lastnode = node
            ' Storing the node at its own depth lets the next node at depth nLevel + 1 find it as
            ' its parent. Entries deeper than nLevel stay stale until a node at that depth
            ' overwrites them.
            arrDirNodeLevel(nLevel) = node
            ' Depth 0 starts a new top-level node and also sets the tab's path slots from the full
            ' folder path.
            If nLevel = 0 Then
                TreeView1.Nodes.Add(node)
                ' Both slots first take the whole path. arrDirS is then cut down to the parent
                ' part inside the Try.
                arrRoot(tab) = full
                arrDirS(tab) = full
                ' If full is Nothing, LastIndexOfAny throws, and the empty Catch leaves both slots
                ' as they were set just above.
                Try
                    Dim n As Integer = full.LastIndexOfAny(New Char() {"\"c, "/"c})
                    ' Both "\" and "/" count as separators. A value with neither that is not two
                    ' characters long keeps the full path set above.
                    If n >= 0 Then
                        ' Keeps the parent part of the root path, including the separator, so it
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
            ' Expands the whole tree after each add so every level stays visible while the scan
            ' runs.
            TreeView1.ExpandAll()
        End If
    End Sub

    Public Sub _dlg_TreeView1_SetCount(ByVal c As Integer)
        ' Only the text and color of lastnode change, so the marker goes on whichever node Add
        ' made last, whatever depth it sits at.
        If INITextIO.nTreeView <> 0 AndAlso c > 0 Then
            ' Adds the count as a "<n>" marker to the node added last, and only when the count is
            ' above zero. TreeView1_AfterSelect removes this marker again before it builds a path.
            lastnode.Text &= "<" & c.ToString() & ">"
            ' Folders with a nonzero count are drawn in MediumBlue so they stand out from folders
            ' without one.
            lastnode.ForeColor = Color.MediumBlue
        End If
    End Sub

    ''' <summary>
    ''' Called before a new scan. It resets the depth and sets both path slots of the tab to the
    ''' scanned folder, so old nodes and prefixes do not mix with the new tree.
    ''' </summary>
    Public Sub _dlg_TreeView1_Clear(ByVal tab As Integer, ByVal sdir As String)
        If INITextIO.nTreeView <> 0 Then
            nLevel = 0
            arrRoot(tab) = sdir
            arrDirS(tab) = sdir
            ' TreeView1 is a single control shared by all tabs, so this removes every tab's nodes.
            ' Earlier roots stay referenced only through arrDirNode.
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

    'Windows フォーム デザイナで必要です。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.dir = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.CheckBox9 = New System.Windows.Forms.CheckBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.CheckBox4 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.CheckBox6 = New System.Windows.Forms.CheckBox()
        Me.CheckBox7 = New System.Windows.Forms.CheckBox()
        Me.CheckBox8 = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TextBox9 = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.TextBox5a = New System.Windows.Forms.TextBox()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.TextBox8 = New System.Windows.Forms.TextBox()
        Me.TextBox8a = New System.Windows.Forms.TextBox()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.TextBox10 = New System.Windows.Forms.TextBox()
        Me.TextBox10a = New System.Windows.Forms.TextBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.NumericUpDown2 = New System.Windows.Forms.NumericUpDown()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.Button13 = New System.Windows.Forms.Button()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        Me.TextBox7 = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.Button14 = New System.Windows.Forms.Button()
        Me.CheckBox5 = New System.Windows.Forms.CheckBox()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.閉じるToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorker2 = New System.ComponentModel.BackgroundWorker()
        Me.TabControl1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(8, 8)
        Me.TabControl1.Size = New System.Drawing.Size(824, 30)
        Me.TabControl1.Name = "TabControl1"
        '
        'TabPage1
        '
        Me.TabPage1.Text = "無題"
        Me.TabPage1.Name = "TabPage1"
        '
        'TabPage2
        '
        Me.TabPage2.Text = "無題"
        Me.TabPage2.Name = "TabPage2"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 44)
        Me.Label1.Text = "コピー元"
        Me.Label1.Name = "Label1"
        '
        'TextBox1
        '
        Me.TextBox1.AllowDrop = True
        Me.TextBox1.Location = New System.Drawing.Point(76, 40)
        Me.TextBox1.Size = New System.Drawing.Size(472, 23)
        Me.TextBox1.Tag = "1"
        Me.TextBox1.Name = "TextBox1"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(554, 39)
        Me.Button1.Size = New System.Drawing.Size(78, 25)
        Me.Button1.Tag = "1"
        Me.Button1.Text = "参照..."
        Me.Button1.Name = "Button1"
        '
        'dir
        '
        Me.dir.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!)
        Me.dir.Location = New System.Drawing.Point(76, 66)
        Me.dir.Size = New System.Drawing.Size(30, 26)
        Me.dir.Text = "↓"
        Me.dir.Name = "dir"
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(112, 67)
        Me.Button3.Size = New System.Drawing.Size(90, 25)
        Me.Button3.Tag = "1"
        Me.Button3.Text = "方向切替"
        Me.Button3.Name = "Button3"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 100)
        Me.Label2.Text = "コピー先"
        Me.Label2.Name = "Label2"
        '
        'TextBox2
        '
        Me.TextBox2.AllowDrop = True
        Me.TextBox2.Location = New System.Drawing.Point(76, 96)
        Me.TextBox2.Size = New System.Drawing.Size(472, 23)
        Me.TextBox2.Tag = "1"
        Me.TextBox2.Name = "TextBox2"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(554, 95)
        Me.Button2.Size = New System.Drawing.Size(78, 25)
        Me.Button2.Tag = "1"
        Me.Button2.Text = "参照..."
        Me.Button2.Name = "Button2"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 132)
        Me.Label3.Text = "名前"
        Me.Label3.Name = "Label3"
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(76, 128)
        Me.TextBox3.Size = New System.Drawing.Size(200, 23)
        Me.TextBox3.Tag = "1"
        Me.TextBox3.Name = "TextBox3"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(290, 132)
        Me.Label4.Text = "履歴数"
        Me.Label4.Name = "Label4"
        '
        'TextBox4
        '
        Me.TextBox4.Location = New System.Drawing.Point(346, 128)
        Me.TextBox4.Size = New System.Drawing.Size(40, 23)
        Me.TextBox4.Tag = "1"
        Me.TextBox4.Name = "TextBox4"
        '
        'Button15
        '
        Me.Button15.Location = New System.Drawing.Point(392, 127)
        Me.Button15.Size = New System.Drawing.Size(100, 25)
        Me.Button15.Tag = "1"
        Me.Button15.Text = "履歴フォルダ"
        Me.Button15.Name = "Button15"
        '
        'CheckBox9
        '
        Me.CheckBox9.AutoSize = True
        Me.CheckBox9.Location = New System.Drawing.Point(500, 130)
        Me.CheckBox9.Tag = "1"
        Me.CheckBox9.Text = "履歴モード"
        Me.CheckBox9.Name = "CheckBox9"
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(8, 158)
        Me.CheckBox1.Tag = "1"
        Me.CheckBox1.Text = "新しいファイルのみ上書き"
        Me.CheckBox1.Name = "CheckBox1"
        '
        'CheckBox3
        '
        Me.CheckBox3.AutoSize = True
        Me.CheckBox3.Enabled = False
        Me.CheckBox3.Location = New System.Drawing.Point(210, 158)
        Me.CheckBox3.Tag = "1"
        Me.CheckBox3.Text = "3秒以内は同じとみなす"
        Me.CheckBox3.Name = "CheckBox3"
        '
        'CheckBox4
        '
        Me.CheckBox4.AutoSize = True
        Me.CheckBox4.Location = New System.Drawing.Point(420, 158)
        Me.CheckBox4.Tag = "1"
        Me.CheckBox4.Text = "ベリファイ"
        Me.CheckBox4.Name = "CheckBox4"
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Location = New System.Drawing.Point(8, 184)
        Me.CheckBox2.Tag = "1"
        Me.CheckBox2.Text = "コピー元に無いものを削除"
        Me.CheckBox2.Name = "CheckBox2"
        '
        'CheckBox6
        '
        Me.CheckBox6.AutoSize = True
        Me.CheckBox6.Enabled = False
        Me.CheckBox6.Location = New System.Drawing.Point(210, 184)
        Me.CheckBox6.Tag = "1"
        Me.CheckBox6.Text = "フォルダ削除前に確認"
        Me.CheckBox6.Name = "CheckBox6"
        '
        'CheckBox7
        '
        Me.CheckBox7.AutoSize = True
        Me.CheckBox7.Location = New System.Drawing.Point(390, 184)
        Me.CheckBox7.Tag = "1"
        Me.CheckBox7.Text = "ごみ箱"
        Me.CheckBox7.Name = "CheckBox7"
        '
        'CheckBox8
        '
        Me.CheckBox8.AutoSize = True
        Me.CheckBox8.Location = New System.Drawing.Point(480, 184)
        Me.CheckBox8.Tag = "1"
        Me.CheckBox8.Text = "比較モード"
        Me.CheckBox8.Name = "CheckBox8"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(8, 214)
        Me.Label5.Text = "フィルタ"
        Me.Label5.Name = "Label5"
        '
        'TextBox9
        '
        Me.TextBox9.Location = New System.Drawing.Point(76, 210)
        Me.TextBox9.Size = New System.Drawing.Size(556, 23)
        Me.TextBox9.Tag = "1"
        Me.TextBox9.Name = "TextBox9"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(8, 244)
        Me.Label6.Text = "実行モード"
        Me.Label6.Name = "Label6"
        '
        'ComboBox1
        '
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.Location = New System.Drawing.Point(76, 240)
        Me.ComboBox1.Size = New System.Drawing.Size(150, 23)
        Me.ComboBox1.Tag = "1"
        Me.ComboBox1.Name = "ComboBox1"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Button8)
        Me.GroupBox1.Controls.Add(Me.TextBox5)
        Me.GroupBox1.Controls.Add(Me.TextBox5a)
        Me.GroupBox1.Controls.Add(Me.Button9)
        Me.GroupBox1.Controls.Add(Me.TextBox8)
        Me.GroupBox1.Controls.Add(Me.TextBox8a)
        Me.GroupBox1.Controls.Add(Me.Button11)
        Me.GroupBox1.Controls.Add(Me.TextBox10)
        Me.GroupBox1.Controls.Add(Me.TextBox10a)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 268)
        Me.GroupBox1.Size = New System.Drawing.Size(400, 108)
        Me.GroupBox1.Tag = "1"
        Me.GroupBox1.Text = "予約"
        Me.GroupBox1.Name = "GroupBox1"
        '
        'Button8
        '
        Me.Button8.Location = New System.Drawing.Point(8, 20)
        Me.Button8.Size = New System.Drawing.Size(60, 25)
        Me.Button8.Text = "曜日"
        Me.Button8.Name = "Button8"
        '
        'TextBox5
        '
        Me.TextBox5.Location = New System.Drawing.Point(74, 21)
        Me.TextBox5.ReadOnly = True
        Me.TextBox5.Size = New System.Drawing.Size(316, 23)
        Me.TextBox5.Name = "TextBox5"
        '
        'TextBox5a
        '
        Me.TextBox5a.Location = New System.Drawing.Point(74, 21)
        Me.TextBox5a.Size = New System.Drawing.Size(316, 23)
        Me.TextBox5a.Visible = False
        Me.TextBox5a.Name = "TextBox5a"
        '
        'Button9
        '
        Me.Button9.Location = New System.Drawing.Point(8, 48)
        Me.Button9.Size = New System.Drawing.Size(60, 25)
        Me.Button9.Text = "時刻"
        Me.Button9.Name = "Button9"
        '
        'TextBox8
        '
        Me.TextBox8.Location = New System.Drawing.Point(74, 49)
        Me.TextBox8.ReadOnly = True
        Me.TextBox8.Size = New System.Drawing.Size(316, 23)
        Me.TextBox8.Name = "TextBox8"
        '
        'TextBox8a
        '
        Me.TextBox8a.Location = New System.Drawing.Point(74, 49)
        Me.TextBox8a.Size = New System.Drawing.Size(316, 23)
        Me.TextBox8a.Visible = False
        Me.TextBox8a.Name = "TextBox8a"
        '
        'Button11
        '
        Me.Button11.Location = New System.Drawing.Point(8, 76)
        Me.Button11.Size = New System.Drawing.Size(60, 25)
        Me.Button11.Text = "日付"
        Me.Button11.Name = "Button11"
        '
        'TextBox10
        '
        Me.TextBox10.Location = New System.Drawing.Point(74, 77)
        Me.TextBox10.ReadOnly = True
        Me.TextBox10.Size = New System.Drawing.Size(316, 23)
        Me.TextBox10.Name = "TextBox10"
        '
        'TextBox10a
        '
        Me.TextBox10a.Location = New System.Drawing.Point(74, 77)
        Me.TextBox10a.Size = New System.Drawing.Size(316, 23)
        Me.TextBox10a.Visible = False
        Me.TextBox10a.Name = "TextBox10a"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.NumericUpDown1)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.NumericUpDown2)
        Me.GroupBox2.Location = New System.Drawing.Point(416, 268)
        Me.GroupBox2.Size = New System.Drawing.Size(216, 108)
        Me.GroupBox2.Tag = "1"
        Me.GroupBox2.Text = "サイズ"
        Me.GroupBox2.Name = "GroupBox2"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(8, 28)
        Me.Label7.Text = "zip (MB)"
        Me.Label7.Name = "Label7"
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.Location = New System.Drawing.Point(120, 24)
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {300, 0, 0, 0})
        Me.NumericUpDown1.Size = New System.Drawing.Size(80, 23)
        Me.NumericUpDown1.Name = "NumericUpDown1"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(8, 62)
        Me.Label8.Text = "JPEG長辺 (px)"
        Me.Label8.Name = "Label8"
        '
        'NumericUpDown2
        '
        Me.NumericUpDown2.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.NumericUpDown2.Location = New System.Drawing.Point(120, 58)
        Me.NumericUpDown2.Maximum = New Decimal(New Integer() {3000, 0, 0, 0})
        Me.NumericUpDown2.Size = New System.Drawing.Size(80, 23)
        Me.NumericUpDown2.Name = "NumericUpDown2"
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(8, 386)
        Me.Button5.Size = New System.Drawing.Size(160, 32)
        Me.Button5.Text = "コピー開始"
        Me.Button5.Name = "Button5"
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(174, 386)
        Me.Button6.Size = New System.Drawing.Size(80, 32)
        Me.Button6.Text = "ログ"
        Me.Button6.Name = "Button6"
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(260, 386)
        Me.Button7.Size = New System.Drawing.Size(80, 32)
        Me.Button7.Tag = "1"
        Me.Button7.Text = "タブ削除"
        Me.Button7.Name = "Button7"
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(346, 386)
        Me.Button4.Size = New System.Drawing.Size(90, 32)
        Me.Button4.Tag = "1"
        Me.Button4.Text = "ジョブ選択"
        Me.Button4.Name = "Button4"
        '
        'Button10
        '
        Me.Button10.Location = New System.Drawing.Point(442, 386)
        Me.Button10.Size = New System.Drawing.Size(70, 32)
        Me.Button10.Text = "ヘルプ"
        Me.Button10.Name = "Button10"
        '
        'Button13
        '
        Me.Button13.Location = New System.Drawing.Point(518, 386)
        Me.Button13.Size = New System.Drawing.Size(114, 32)
        Me.Button13.Text = "ツリー表示"
        Me.Button13.Name = "Button13"
        '
        'ListView1
        '
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.ListView1.Location = New System.Drawing.Point(640, 40)
        Me.ListView1.Size = New System.Drawing.Size(192, 378)
        Me.ListView1.View = System.Windows.Forms.View.Details
        Me.ListView1.Name = "ListView1"
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "保存済みのジョブ"
        Me.ColumnHeader1.Width = 170
        '
        'TextBox6
        '
        Me.TextBox6.Location = New System.Drawing.Point(8, 426)
        Me.TextBox6.ReadOnly = True
        Me.TextBox6.Size = New System.Drawing.Size(1132, 23)
        Me.TextBox6.Name = "TextBox6"
        '
        'TextBox7
        '
        Me.TextBox7.Location = New System.Drawing.Point(8, 454)
        Me.TextBox7.ReadOnly = True
        Me.TextBox7.Size = New System.Drawing.Size(824, 23)
        Me.TextBox7.Name = "TextBox7"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(0, 480)
        Me.Label9.Size = New System.Drawing.Size(840, 24)
        Me.Label9.Text = "フォルダバックアップ PritaLix"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label9.Name = "Label9"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(848, 14)
        Me.Label10.Text = "コピーしたフォルダ"
        Me.Label10.Name = "Label10"
        '
        'TreeView1
        '
        Me.TreeView1.Location = New System.Drawing.Point(848, 40)
        Me.TreeView1.Size = New System.Drawing.Size(292, 340)
        Me.TreeView1.Name = "TreeView1"
        '
        'Button12
        '
        Me.Button12.Location = New System.Drawing.Point(848, 386)
        Me.Button12.Size = New System.Drawing.Size(100, 32)
        Me.Button12.Text = "開く"
        Me.Button12.Name = "Button12"
        '
        'Button14
        '
        Me.Button14.Location = New System.Drawing.Point(954, 386)
        Me.Button14.Size = New System.Drawing.Size(120, 32)
        Me.Button14.Text = "ツリー表示Off"
        Me.Button14.Name = "Button14"
        '
        'CheckBox5
        '
        Me.CheckBox5.Location = New System.Drawing.Point(8, 480)
        Me.CheckBox5.Size = New System.Drawing.Size(20, 20)
        Me.CheckBox5.Visible = False
        Me.CheckBox5.Name = "CheckBox5"
        '
        'Timer1
        '
        Me.Timer1.Interval = 3000
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuStrip1
        ' 空白の仮アイコン (アイコン画像は同梱しない)
        Me.NotifyIcon1.Icon = System.Drawing.Icon.FromHandle(New System.Drawing.Bitmap(16, 16).GetHicon())
        Me.NotifyIcon1.Text = "PritaLix"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ToolStripMenuItem2})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Text = "終了"
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Text = "表示"
        '
        'ContextMenuStrip2
        '
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.閉じるToolStripMenuItem})
        Me.ContextMenuStrip2.Name = "ContextMenuStrip2"
        Me.閉じるToolStripMenuItem.Name = "閉じるToolStripMenuItem"
        Me.閉じるToolStripMenuItem.Text = "閉じる"
        '
        'Form1
        '
        Me.ClientSize = New System.Drawing.Size(1148, 504)
        Me.Controls.Add(Me.CheckBox5)
        Me.Controls.Add(Me.Button14)
        Me.Controls.Add(Me.Button12)
        Me.Controls.Add(Me.TreeView1)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.TextBox7)
        Me.Controls.Add(Me.TextBox6)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.Button13)
        Me.Controls.Add(Me.Button10)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TextBox9)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.CheckBox8)
        Me.Controls.Add(Me.CheckBox7)
        Me.Controls.Add(Me.CheckBox6)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.CheckBox4)
        Me.Controls.Add(Me.CheckBox3)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.CheckBox9)
        Me.Controls.Add(Me.Button15)
        Me.Controls.Add(Me.TextBox4)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TextBox3)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.dir)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "Form1"
        Me.Text = "PritaLix"
        Me.TabControl1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub


    Private Sub Button12_Click_1(sender As System.Object, e As System.EventArgs) Handles Button12.Click
        Try
            ' Passes the displayed path to the shell. Empty or missing paths throw, and this is
            ' ignored.
            Process.Start(TextBox6.Text)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Turns the selected node into a disk path. It strips the count markers from FullPath, then
    ''' puts the tab's arrDirS prefix in front and shows the result in TextBox6 for Button12 to
    ''' open.
    ''' </summary>
    Private Sub TreeView1_AfterSelect(sender As System.Object, e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        'フォルダーの表示パスをコピー
        Dim idx As Integer = TabControl1.SelectedIndex
        ' SelectedIndex is -1 when no tab is selected, and arrDirS cannot be indexed with it.
        If idx >= 0 Then
            Dim str As String
            Dim n As Integer
            ' 表示パスを編集
            str = e.Node.FullPath
            ' Windows folder names cannot contain "<" or ">", so the only such characters in
            ' FullPath come from the markers added by _dlg_TreeView1_SetCount.
            n = str.IndexOf("<")
            Dim k As Integer = str.IndexOf(">")
            While n >= 0 And k > n
                ' Removes each "<n>" marker. Mid is 1-based, so k + 2 points just past ">".
                ' Example: "src<3>\sub<1>" gives n=3 and k=5, then "src\sub<1>", then "src\sub".
                str = Strings.Left(str, n) + Strings.Mid(str, k + 2)
                ' Both positions are searched again from the start, because each removal shifts
                ' the characters after it.
                n = str.IndexOf("<")
                k = str.IndexOf(">")
            End While

            'textの後処理
            TextBox6.Text = arrDirS(idx) + str
        End If
    End Sub

    Private Sub saveNode(ByVal tab As Integer)
        ' Invoke runs the delegate on the UI thread and waits until it finishes, so a worker
        ' thread can call this safely.
        Invoke(my_dlg_setNode, New Object() {tab})
    End Sub

    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button13.Click
        ' The mode is written and the form closed only on Yes. Choosing No leaves both the mode
        ' and the form as they were.
        If MessageBox.Show("階層TreeViewモードをOnにします(低速)。一旦終了します。よろしいですか？", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = vbYes Then
            ' The new mode is only saved here, and the form closes right after, so it takes effect
            ' on the next start.
            INITextIO.nTreeView = 1

            ' 本体
            INITextIO.INITextIO_EnvWrite()

            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Mirrors Button13_Click: it stores 0 in nTreeView, writes the settings and closes the form,
    ''' all only after the user confirms.
    ''' </summary>
    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button14.Click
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
            ' And Not clears only the ReadOnly bit, so other attributes such as Hidden or Archive
            ' are kept.
            dirInfo.Attributes = dirInfo.Attributes And Not System.IO.FileAttributes.ReadOnly
        End If

        '該当フォルダー内のファイルの読み取り属性を解除する
        Dim fi As System.IO.FileInfo
        ' GetFiles lists only the files directly in this folder. Files in subfolders are handled
        ' by the recursive calls below.
        For Each fi In dirInfo.GetFiles()
            '読み取り属性があればFalseにする
            If (fi.Attributes And System.IO.FileAttributes.ReadOnly) = System.IO.FileAttributes.ReadOnly Then
                fi.Attributes = fi.Attributes And Not System.IO.FileAttributes.ReadOnly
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
