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
    ''' Win32 message: wParam 0 stops the control repainting and nonzero resumes it, so every
    ''' suspend needs a matching resume or the control stays frozen.
    ''' </summary>
    Const WM_SETREDRAW As Integer = 11

    ''' <summary>
    ''' Both declarations bind the same ANSI SendMessageA entry point and differ only in the handle
    ''' type: Integer here and IntPtr below.
    ''' </summary>
    Declare Function SendMessageLong Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Private Declare Function SendMessageDontUpdate Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    ''' <summary>
    ''' Edit-control messages, also understood by RichTextBox. Constants typed Long go to the
    ''' Integer parameters above, and every value fits in 32 bits.
    ''' </summary>
    Public Const EM_LINEINDEX As Long = 187&
    Public Const EM_LINELENGTH As Long = 193&
    ''' <summary>
    ''' Before sending, the first 16-bit word of the buffer must hold its capacity in characters.
    ''' The copied line is not null-terminated.
    ''' </summary>
    Public Const EM_GETLINE As Int32 = 196
    Public Const EM_LINEFROMCHAR As Long = 201&
    ''' <summary>
    ''' wParam is the start and lParam the end position. A start of -1 removes the selection.
    ''' </summary>
    Public Const EM_SETSEL As Long = &HB1&
    Public Const EM_GETLINECOUNT As Long = 186&
    ''' <summary>
    ''' wParam scrolls horizontally by characters and lParam vertically by lines. Negative values
    ''' scroll back.
    ''' </summary>
    Public Const EM_LINESCROLL As Long = 182&
    Public Const EM_GETFIRSTVISIBLELINE As Long = 206&
    ''' <summary>
    ''' Rich-edit-only message (WM_USER + 62). No buffer size is passed, so the buffer must already
    ''' hold the whole selection.
    ''' </summary>
    Public Const EM_GETSELTEXT As Int32 = &H43E
    ''' <summary>
    ''' A nonzero wParam lets the user undo the replacement.
    ''' </summary>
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
    ''' <summary>
    ''' ActiveX wrapper around the Office Web Components ChartSpace, which has to be registered on
    ''' the machine for the form to load.
    ''' </summary>
    Friend WithEvents ChartTTAMResults As AxMicrosoft.Office.Interop.Owc11.AxChartSpace
    Friend WithEvents trk_Time As System.Windows.Forms.TrackBar
    Friend WithEvents chk_Graph As System.Windows.Forms.CheckBox
    Private CCName As String
    Friend WithEvents chk_Expand As System.Windows.Forms.CheckBox
    Friend WithEvents cmb_Values As System.Windows.Forms.ComboBox
    Friend WithEvents cmb_ChartZones As System.Windows.Forms.ComboBox
    Friend WithEvents pan_Graphics As System.Windows.Forms.Panel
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

#End Region


    Dim ExampleFolder As String

End Class 'Class frm_Main
