' Lays out the main window in code. InitializeComponent creates the controls and passes them to
' Place, which gives each a caption, bounds and anchor and adds it to its parent, so a parent must
' exist before its children are placed. The output group holds two same-sized panels in one spot:
' the picture with its movie controls, and the chart. The chart panel starts hidden, so the
' picture shows first. The file also declares user32 SendMessage imports and edit-control message
' numbers for driving the rich text boxes directly.
Imports ns_ResultsProcess.ExternalMethods
Imports VB = Microsoft.VisualBasic
Imports System.math
#Const Debug_ = 1

Partial Public Class frm_Main
    Inherits System.Windows.Forms.Form

    Dim SaveCancelled As Boolean

    Public RenderingOnly As Boolean
    Public DirectX_ As DirectXClass

    ''' <summary>
    ''' This is the Win32 redraw message: wParam 0 stops a window repainting and 1 lets it repaint
    ''' again.
    ''' </summary>
    Const WM_SETREDRAW As Integer = 11

    Declare Function SendMessageLong Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    ''' <summary>
    ''' Both imports reach SendMessageA, but this one takes an IntPtr, so a control's Handle can be
    ''' passed without narrowing it to Integer.
    ''' </summary>
    Private Declare Function SendMessageDontUpdate Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Public Const EM_LINEINDEX As Long = 187&
    Public Const EM_LINELENGTH As Long = 193&
    Public Const EM_GETLINE As Int32 = 196
    Public Const EM_LINEFROMCHAR As Long = 201&
    Public Const EM_SETSEL As Long = &HB1&
    Public Const EM_GETLINECOUNT As Long = 186&
    Public Const EM_LINESCROLL As Long = 182&
    Public Const EM_GETFIRSTVISIBLELINE As Long = 206&
    ''' <summary>
    ''' This is a rich-edit message and not a plain edit one, so it only suits RichTextBox targets
    ''' such as txt_Input.
    ''' </summary>
    Public Const EM_GETSELTEXT As Int32 = &H43E
    Public Const EM_REPLACESEL As Int32 = 194

    'Scroll positions to ensure script is visible in input window (entered by user)
    Dim ScrollPositionType As ScrollPositionType_Names

    Friend WithEvents grp_Inbox As System.Windows.Forms.GroupBox
    Friend WithEvents grp_Results As System.Windows.Forms.GroupBox
    Friend WithEvents cmd_Render As System.Windows.Forms.Button
    Friend WithEvents cmd_Panel As System.Windows.Forms.Button
    Friend WithEvents cmd_Run As System.Windows.Forms.Button
    Friend WithEvents grp_Output As System.Windows.Forms.GroupBox
    Friend WithEvents cmb_Input As System.Windows.Forms.ComboBox
    Friend WithEvents txt_Input As System.Windows.Forms.RichTextBox
    Friend WithEvents txt_Results As System.Windows.Forms.RichTextBox
    Friend WithEvents pan_Graphs As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ChartTTAMResults As AxMicrosoft.Office.Interop.Owc11.AxChartSpace
    Friend WithEvents trk_Time As System.Windows.Forms.TrackBar
    Friend WithEvents chk_Graph As System.Windows.Forms.CheckBox
    Private CCName As String
    Friend WithEvents chk_Expand As System.Windows.Forms.CheckBox
    Friend WithEvents cmb_Values As System.Windows.Forms.ComboBox
    Friend WithEvents cmb_ChartZones As System.Windows.Forms.ComboBox
    Friend WithEvents pan_Graphics As System.Windows.Forms.Panel
    ''' <summary>
    ''' InitializeComponent makes this a vertical slider from -1 to 20, starting at 20, with the
    ''' tooltip "Clip height (m)".
    ''' </summary>
    Friend WithEvents trk_Clipper As System.Windows.Forms.TrackBar
    Friend WithEvents cmd_Copy As System.Windows.Forms.Button
    Friend WithEvents pic_DirectX As System.Windows.Forms.PictureBox
    Friend WithEvents cmd_StopMovie As System.Windows.Forms.Button
    Friend WithEvents link_VTT As System.Windows.Forms.LinkLabel
    Friend WithEvents mnu_AnalysisOptions As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_Movie As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_EditMovie As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_Line3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_RecordMovie As System.Windows.Forms.MenuItem
    Friend WithEvents cmb_GraphicZones As System.Windows.Forms.ComboBox
    Friend WithEvents mnu_About As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_Line2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_OpenManual As System.Windows.Forms.MenuItem

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ClientSize = New Size(1024, 720)
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.grp_Inbox = New GroupBox : Me.cmb_Input = New ComboBox : Me.txt_Input = New RichTextBox : Me.chk_Expand = New CheckBox
        Me.cmd_Panel = New Button : Me.cmd_Render = New Button : Me.cmd_Run = New Button
        Me.grp_Results = New GroupBox : Me.chk_Graph = New CheckBox : Me.cmb_ChartZones = New ComboBox : Me.cmb_Values = New ComboBox
        Me.cmd_ShowTab = New Button : Me.dataViewResults = New DataGridView : Me.chk_ViewExitInfo = New CheckBox : Me.pan_ExitsData = New Panel : Me.Label1 = New Label
        Me.grp_Output = New GroupBox : Me.pan_Graphics = New Panel : Me.pic_DirectX = New PictureBox : Me.trk_Time = New TrackBar : Me.cmb_GraphicZones = New ComboBox
        Me.cmd_Axis = New Button : Me.cmd_Copy = New Button : Me.trk_Clipper = New TrackBar : Me.cmd_Rewind = New Button : Me.cmd_PlayPause = New Button
        Me.cmd_FastForward = New Button : Me.cmd_StopMovie = New Button : Me.pan_Graphs = New TableLayoutPanel : Me.ChartTTAMResults = New AxMicrosoft.Office.Interop.Owc11.AxChartSpace
        Dim Fill As AnchorStyles = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Dim BottomLeft As AnchorStyles = AnchorStyles.Bottom Or AnchorStyles.Left

        'Input
        Place(Me, grp_Inbox, "Input", 8, 4, 340, 214)
        Place(grp_Inbox, cmb_Input, "", 8, 18, 176, 21)
        Place(grp_Inbox, cmd_Panel, "Insert", 188, 17, 60, 23)
        Place(grp_Inbox, chk_Expand, "Expand", 254, 17, 80, 23)
        Place(grp_Inbox, txt_Input, "", 8, 44, 324, 132, Fill)
        Place(grp_Inbox, cmd_Render, "Render", 8, 180, 100, 26, BottomLeft)
        Place(grp_Inbox, cmd_Run, "Run", 112, 180, 100, 26, BottomLeft)
        cmb_Input.DropDownStyle = ComboBoxStyle.DropDownList
        txt_Input.WordWrap = False

        'Results
        Place(Me, grp_Results, "Results", 8, 222, 340, 490, AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left)
        Place(grp_Results, chk_Graph, "Graph (Off)", 8, 18, 110, 24)
        Place(grp_Results, cmb_ChartZones, "", 8, 46, 160, 21)
        Place(grp_Results, cmb_Values, "", 172, 46, 160, 21)
        Place(grp_Results, cmd_ShowTab, "Select a zone", 8, 72, 160, 26)
        Place(grp_Results, chk_ViewExitInfo, "Exit info", 172, 72, 160, 26)
        Place(grp_Results, dataViewResults, "", 8, 104, 324, 250, Fill)
        Place(grp_Results, pan_ExitsData, "", 8, 360, 324, 122, BottomLeft)
        Place(pan_ExitsData, Label1, "", 0, 0, 324, 122)
        cmb_ChartZones.DropDownStyle = ComboBoxStyle.DropDownList
        cmb_Values.DropDownStyle = ComboBoxStyle.DropDownList
        cmd_ShowTab.Visible = False
        dataViewResults.Visible = False
        dataViewResults.ReadOnly = True
        pan_ExitsData.Visible = False
        Label1.Dock = DockStyle.Fill
        grp_Inbox.BringToFront()

        'Output: the picture and its movie controls, or the graph in the same place
        Place(Me, grp_Output, "Output", 354, 4, 662, 708, Fill)
        Place(grp_Output, pan_Graphics, "", 4, 16, 654, 688, Fill)
        Place(pan_Graphics, pic_DirectX, "", 0, 0, 600, 600, Fill)
        trk_Clipper.Orientation = Orientation.Vertical
        Place(pan_Graphics, trk_Clipper, "", 606, 0, 45, 600, AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Right)
        Place(pan_Graphics, trk_Time, "", 0, 606, 600, 45, AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right)
        Place(pan_Graphics, cmb_GraphicZones, "", 0, 656, 150, 21, BottomLeft)
        Place(pan_Graphics, cmd_Axis, "Axis", 156, 654, 50, 26, BottomLeft)
        Place(pan_Graphics, cmd_Copy, "Copy", 210, 654, 50, 26, BottomLeft)
        Place(pan_Graphics, cmd_Rewind, "<<", 300, 654, 40, 26, BottomLeft)
        Place(pan_Graphics, cmd_PlayPause, "Play", 344, 654, 60, 26, BottomLeft)
        Place(pan_Graphics, cmd_FastForward, ">>", 408, 654, 40, 26, BottomLeft)
        Place(pan_Graphics, cmd_StopMovie, "Stop", 452, 654, 50, 26, BottomLeft)
        Place(grp_Output, pan_Graphs, "", 4, 16, 654, 688, Fill)
        Place(pan_Graphs, ChartTTAMResults, "", 0, 0, 654, 688, Fill)
        cmb_GraphicZones.DropDownStyle = ComboBoxStyle.DropDownList
        trk_Clipper.Minimum = -1
        trk_Clipper.Maximum = 20
        trk_Clipper.Value = 20
        ChartTTAMResults.Dock = DockStyle.Fill
        pan_Graphs.Visible = False
        ToolTips.SetToolTip(trk_Clipper, "Clip height (m)")
        ToolTips.SetToolTip(cmd_Copy, "Copy the picture")

        'Menus
        mnu_New = New MenuItem("&New") : mnu_Open = New MenuItem("&Open...") : mnu_Save = New MenuItem("&Save") : mnu_SaveAs = New MenuItem("Save &As...")
        mnu_Line0 = New MenuItem("-") : mnu_LoadData = New MenuItem("&Load results...") : mnu_OpenExcel = New MenuItem("Open E&xcel")
        mnu_ExampleFolder = New MenuItem("Open example...") : mnu_ExampleFolderMain = New MenuItem("Examples folder")
        MenuItem1 = New MenuItem("E&xamples", New MenuItem() {mnu_ExampleFolder, mnu_ExampleFolderMain})
        mnu_Line1 = New MenuItem("-") : mnu_Exit = New MenuItem("E&xit")
        mnu_File = New MenuItem("&File", New MenuItem() {mnu_New, mnu_Open, mnu_Save, mnu_SaveAs, mnu_Line0, mnu_LoadData, mnu_OpenExcel, MenuItem1, mnu_Line1, mnu_Exit})
        mnu_AnalysisOptions = New MenuItem("&Analysis options...")
        mnu_Options = New MenuItem("&Options", New MenuItem() {mnu_AnalysisOptions})
        mnu_EditMovie = New MenuItem("Movie &speed...") : mnu_Line3 = New MenuItem("-") : mnu_RecordMovie = New MenuItem("&Record movie...")
        mnu_Movie = New MenuItem("&Movie", New MenuItem() {mnu_EditMovie, mnu_Line3, mnu_RecordMovie})
        mnu_OpenManual = New MenuItem("&Manual") : mnu_Line2 = New MenuItem("-") : mnu_About = New MenuItem("&About")
        mnu_Help = New MenuItem("&Help", New MenuItem() {mnu_OpenManual, mnu_Line2, mnu_About})
        mnu_Main = New MainMenu(New MenuItem() {mnu_File, mnu_Options, mnu_Movie, mnu_Help})

        Me.Menu = mnu_Main
        Me.Text = "TSEA"
        Me.Icon = My.Resources.Icon
    End Sub
    ''' <summary>
    ''' The anchor keeps the gaps to the parent's edges as the parent resizes. For example,
    ''' txt_Input at 8,44 with size 324x132 inside the 340x214 grp_Inbox keeps a right gap of
    ''' 340-8-324=8 and a bottom gap of 214-44-132=38.
    ''' </summary>
    Private Sub Place(ByVal Parent As Control, ByVal c As Control, ByVal Text As String, ByVal X As Integer, ByVal Y As Integer, ByVal W As Integer, ByVal H As Integer, Optional ByVal Anchor As AnchorStyles = AnchorStyles.Top Or AnchorStyles.Left)
        c.Text = Text
        c.SetBounds(X, Y, W, H)
        c.Anchor = Anchor
        Parent.Controls.Add(c)
    End Sub

#End Region


    Dim ExampleFolder As String

End Class 'Class frm_Main
