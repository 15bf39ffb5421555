Imports System.Math
Imports System.Windows.Forms.DataGrid
Imports System.runtime.serialization

Partial Public Class frm_Main
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Nothing that reads the controls may run before InitializeComponent.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        DirectX_ = New DirectXClass(pic_DirectX, trk_Time)
        AddHandler PlayTimer.Tick, AddressOf PlayTimer_Tick
        Speed = 1
        ExampleFolder = Path.Combine(Application.StartupPath, "Examples")
        cmb_Input.Items.AddRange(New Object() {"<TYPE=ZONE,NAME=Zone1,L=10,W=6,H=3,O=0 0 0,P=10,PRE=30>", "<TYPE=AREA,NAME=Area1,L=2,W=1,O=3 2 0>", _
            "<TYPE=EXIT,NAME=Exit1,W=1,O=0 3 0,A=1>", "<TYPE=VENT,NAME=Vent1,W=1,H=1,O=5 6 1.5>", "<TYPE=HRR,NAME=Fire1,Q=1000,ALPHA=0.047,O=5 3 0>"})

    End Sub

#End Region

    'True when code is running else this will be used for when the text boxes do not update because it is not required.
    Dim Update_ As Boolean = True

    ''' <summary>
    ''' Because these fields are WithEvents, any Handles clauses follow the field. Assigning a new
    ''' control to a field moves its handlers to that control and detaches them from the old one.
    ''' </summary>
    Friend WithEvents mnu_OpenExcel As System.Windows.Forms.MenuItem
    Friend WithEvents cmd_Axis As System.Windows.Forms.Button

    'Show tool tip information
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents NumX_Int As System.Windows.Forms.NumericUpDown
    Friend WithEvents cmbShowCellPaths As System.Windows.Forms.ComboBox
    Friend WithEvents NumY_Int As System.Windows.Forms.NumericUpDown
    Friend WithEvents pan_ExitsData As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents num_ExitNumber As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmd_ShowTab As System.Windows.Forms.Button
    Friend WithEvents dataViewResults As System.Windows.Forms.DataGridView
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents num_Person As System.Windows.Forms.NumericUpDown
    Friend WithEvents chk_ViewExitInfo As System.Windows.Forms.CheckBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_LoadData As System.Windows.Forms.MenuItem
    Friend WithEvents cmd_Rewind As System.Windows.Forms.Button
    Friend WithEvents cmd_FastForward As System.Windows.Forms.Button
    Friend WithEvents cmd_PlayPause As System.Windows.Forms.Button
    Friend WithEvents mnu_ExampleFolder As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_ExampleFolderMain As System.Windows.Forms.MenuItem
    Friend WithEvents chk_RenderImage As System.Windows.Forms.CheckBox

    Friend WithEvents mnu_Main As System.Windows.Forms.MainMenu
    Friend WithEvents mnu_File As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_Options As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_Help As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_Line0 As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_Open As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_Save As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_SaveAs As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_Exit As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_New As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_Line1 As System.Windows.Forms.MenuItem

    'Timer Object
    Dim PlayTimer As New System.Windows.Forms.Timer

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is False only when the finalizer calls this. Other managed objects may already
        ' be finalized by then, so they are disposed only on an explicit Dispose.
        If disposing Then
            ' components stays Nothing when no container-based component was added, so the check
            ' prevents a null call.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base call must run on both paths. It releases the form's own window and its child
        ' controls.
        MyBase.Dispose(disposing)
    End Sub

End Class
