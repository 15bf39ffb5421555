Imports System.Security.Permissions
Imports VB = Microsoft.VisualBasic
Imports ns_DirectXClassess
Imports System.Threading
Imports System.math
Imports Microsoft.DirectX
Imports Microsoft.DirectX.DirectDraw
Imports Microsoft.DirectX.Direct3D

#Const Debug_ = 1

Partial Public Class frm_Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The case whose analysis options the options menu edits, and whose smoke time step scales the
    ''' Time column of the results table.
    ''' </summary>
    Public SelectedCase As New TTAMdataCls_00.cls_Case

#Region " Movie Variables "
    ''' <summary>
    ''' Frames the time bar moves on each timer tick, where a negative value runs the movie
    ''' backwards. Stop resets it to 1, Rewind keeps its size, Fast Forward doubles it, and the
    ''' speed menu never stores zero.
    ''' </summary>
    Dim Speed As Integer
    ''' <summary>
    ''' Play/Pause toggles on this flag, and PlayMovie keeps it in step with the timer and the
    ''' button text.
    ''' </summary>
    Dim MovieRunning As Boolean
#End Region

#Region " Files "
    Private Sub mnu_New_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_New.Click
        ' Clearing CCName makes the next Save go through Save As, because mnu_Save_Click treats an
        ' empty name as a file that has never been saved.
        txt_Input.Clear()
        CCName = ""
    End Sub
    Private Sub mnu_Open_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Open.Click, mnu_ExampleFolder.Click
        Dim dlg As New OpenFileDialog With {.Filter = "Input (*.txt)|*.txt|All files (*.*)|*.*"}
        ' Only the example-folder item starts the dialog in ExampleFolder. The plain Open item
        ' keeps the dialog's default directory.
        If sender Is mnu_ExampleFolder Then dlg.InitialDirectory = ExampleFolder
        If dlg.ShowDialog() = DialogResult.OK Then
            txt_Input.Text = File.ReadAllText(dlg.FileName)
            ' The opened path is remembered so that Save writes back to the same file.
            CCName = dlg.FileName
        End If
    End Sub
    Private Sub mnu_Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Save.Click
        ' With no file name yet, Save hands over to Save As, which asks for a path and then sets
        ' CCName.
        If CCName = "" Then
            mnu_SaveAs_Click(sender, e)
        Else
            File.WriteAllLines(CCName, txt_Input.Lines)
        End If
    End Sub
    Private Sub mnu_SaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_SaveAs.Click
        Dim dlg As New SaveFileDialog With {.Filter = "Input (*.txt)|*.txt|All files (*.*)|*.*"}
        ' SaveCancelled is set on every call. It is true for any result other than OK, and in that
        ' case neither CCName nor any file changes.
        SaveCancelled = dlg.ShowDialog() <> DialogResult.OK
        If Not SaveCancelled Then
            CCName = dlg.FileName
            File.WriteAllLines(CCName, txt_Input.Lines)
        End If
    End Sub
    Private Sub mnu_ExampleFolderMain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_ExampleFolderMain.Click
        Process.Start(ExampleFolder)
    End Sub
    Private Sub mnu_LoadData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_LoadData.Click
        Dim dlg As New OpenFileDialog With {.Filter = "Results (*.res)|*.res"}
        If dlg.ShowDialog() = DialogResult.OK Then
            Using fs As FileStream = File.OpenRead(dlg.FileName)
                ' The whole result object is replaced by what the file holds. The Object returned
                ' by Deserialize is converted implicitly.
                TTAMdata_Result = New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Deserialize(fs)
            End Using
            ' The device reset runs only after a successful load, with the new result already in
            ' place, and it is handed this click's event argument.
            DirectX_.OnResetDevice(DirectX_.device, e)
        End If
    End Sub
    Private Sub mnu_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Exit.Click
        Close()
    End Sub
#End Region

#Region " Options and help "
    Private Sub mnu_AnalysisOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_AnalysisOptions.Click
        With SelectedCase.Options.Analysis
            ' The time step must be above 0. End time and iteration take almost any number because
            ' their minimum is Single.MinValue. For example, answering 0 for the step keeps the
            ' old step, while -5 for end time is stored.
            .TimeStepSmk = NewValue(InputBox("Time step (s):", "Analysis options", .TimeStepSmk), .TimeStepSmk, 0)
            .TimeEnd = NewValue(InputBox("End time (s):", "Analysis options", .TimeEnd), .TimeEnd, Single.MinValue)
            .Iteration = NewValue(InputBox("Iteration:", "Analysis options", .Iteration), .Iteration, Single.MinValue)
        End With
    End Sub
    ''' <summary>
    ''' The answer as a number; Old when it is empty (Cancel), not a number or not above Min.
    ''' </summary>
    Public Shared Function NewValue(ByVal Answer As String, ByVal Old As Single, ByVal Min As Single) As Single
        ' Parsing uses the invariant culture, so "0.5" reads as one half in any locale. Float
        ' style has no thousands separator, so "1,000" fails and Old is returned. The check is
        ' strict: with Min 0, the answer "0" gives back Old.
        If Single.TryParse(Answer, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, NewValue) AndAlso NewValue > Min Then Return NewValue
        Return Old
    End Function
    Private Sub mnu_OpenManual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_OpenManual.Click, mnu_Help.Click
        OpenSettingFile("ManualFilePath")
    End Sub
    Private Sub mnu_OpenExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_OpenExcel.Click
        OpenSettingFile("ExcelFilePath")
    End Sub
    ''' <summary>
    ''' Opens the file that the setting names, asking for it first when it is not set or gone.
    ''' </summary>
    Private Sub OpenSettingFile(ByVal Setting As String)
        ' The dialog appears when the setting is empty or its file no longer exists.
        If My.Settings(Setting) = "" OrElse Not File.Exists(My.Settings(Setting)) Then
            Dim dlg As New OpenFileDialog
            ' Cancelling leaves the setting unchanged and opens nothing.
            If dlg.ShowDialog() <> DialogResult.OK Then Exit Sub
            My.Settings(Setting) = dlg.FileName
            ' The path is saved at once so that it carries over to later sessions.
            My.Settings.Save()
        End If
        ' Process.Start opens the file with the application associated with its type.
        Process.Start(My.Settings(Setting))
    End Sub
    Private Sub mnu_About_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_About.Click
        ' The About window is built in code on each click and shown modally.
        Dim f As New Form With {.Text = "About", .ClientSize = New Size(320, 260), .FormBorderStyle = FormBorderStyle.FixedDialog}
        f.Controls.Add(New PictureBox With {.Image = My.Resources.SplashPicture, .Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.Zoom})
        f.Controls.Add(New Label With {.Text = "TSEA " & My.Application.Info.Version.ToString, .Dock = DockStyle.Bottom})
        f.ShowDialog()
    End Sub
#End Region

#Region " Input helpers "
    ''' <summary>
    ''' Puts the chosen template at the caret, or with Panel reading "Edit" edits the selected entry.
    ''' </summary>
    Private Sub cmb_Input_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmb_Input.SelectedIndexChanged, cmd_Panel.Click
        ' The combo box and the Panel button share this handler. Panel edits the selection only
        ' while its text reads "Edit", and otherwise inserts the currently chosen template again.
        If sender Is cmd_Panel AndAlso cmd_Panel.Text = "Edit" Then
            Dim Entry As String = InputBox("Entry:", "Edit", txt_Input.SelectedText)
            ' An empty answer, from Cancel or a blank entry, leaves the selection as it was.
            If Entry <> "" Then txt_Input.SelectedText = Entry
        ElseIf cmb_Input.SelectedIndex >= 0 Then
            ' Setting SelectedText inserts at the caret, or replaces any selected text. The
            ' template is ended with a bare line feed, not CR+LF.
            txt_Input.SelectedText = cmb_Input.SelectedItem & vbLf
        End If
    End Sub
#End Region

#Region " Results "
    Private Sub cmd_ShowTab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_ShowTab.Click
        ' This finds the first zone whose name matches the chosen chart zone. If none matches, z
        ' is Nothing.
        Dim z As Zones = Array.Find(TTAMdata_Result.AllZones, Function(a) a.Name = cmb_ChartZones.SelectedItem)
        dataViewResults.Columns.Clear()
        dataViewResults.Columns.Add("Time", "Time (s)")
        dataViewResults.Columns.Add("Population", "Population")
        dataViewResults.Columns.Add("HRR", "HRR (kW)")
        ' One row is added for each population sample. The HRR list is read at the same index, so
        ' it needs at least as many entries.
        For k As Integer = 0 To z.PopulationResults.Count - 1
            ' Time is the row index times the step currently in SelectedCase's options. For
            ' example, a step of 0.5 s gives row 4 a time of 2.
            dataViewResults.Rows.Add(k * SelectedCase.Options.Analysis.TimeStepSmk, z.PopulationResults(k), z.HRRResults(k))
        Next
        dataViewResults.Visible = True
    End Sub
    Private Sub chk_ViewExitInfo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_ViewExitInfo.CheckedChanged
        pan_ExitsData.Visible = chk_ViewExitInfo.Checked
        ' The label is cleared first so that every toggle rebuilds it, and it stays empty while no
        ' results are loaded.
        Label1.Text = ""
        If TTAMdata_Result Is Nothing Then Exit Sub
        For Each ex As Exits In TTAMdata_Result.AllExits
            ' Each exit gets one line, for example "E1: 1.2 m, available (Lobby, Hall)", with its
            ' zone names joined by commas.
            Label1.Text &= ex.Name & ": " & ex.Width & " m, " & If(ex.IsAvailable, "available", "not available") & " (" & String.Join(", ", ex.Zones.ConvertAll(Function(z) z.Name).ToArray) & ")" & vbLf
        Next
    End Sub
#End Region

#Region " View and movie "
    Private Sub cmb_GraphicZones_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmb_GraphicZones.SelectedIndexChanged, cmd_Axis.Click, trk_Clipper.Scroll
        ' Only the Axis button toggles the axis. The combo box and the clip bar just redraw with
        ' the current clip height.
        If sender Is cmd_Axis Then DirectX_.ShowAxis = Not DirectX_.ShowAxis
        DirectX_.ClipHeight = trk_Clipper.Value
        ' Here the frame argument is -1, while the timer and the recorder pass a time bar
        ' position.
        DirectX_.Render(CStr(cmb_GraphicZones.SelectedItem), -1)
    End Sub
    Private Sub cmd_Copy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Copy.Click
        ' This copies whatever image the picture box shows at the moment.
        Clipboard.SetImage(pic_DirectX.Image)
    End Sub
    Private Sub cmd_PlayPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_PlayPause.Click
        PlayMovie(Not MovieRunning)
    End Sub
    Private Sub PlayMovie(ByVal Running As Boolean)
        ' The timer and the button label follow the flag, so all three always agree.
        MovieRunning = Running
        PlayTimer.Enabled = Running
        cmd_PlayPause.Text = If(Running, "Pause", "Play")
    End Sub
    ''' <summary>
    ''' Moves the time bar by Speed and draws that frame, stopping at either end.
    ''' </summary>
    Sub PlayTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The frame is clamped to 0..Maximum. For example, with Maximum 100, value 98 and Speed 4,
        ' the frame is 100 and playback stops.
        Dim Frame As Integer = Math.Max(0, Math.Min(trk_Time.Maximum, trk_Time.Value + Speed))
        ' Reaching either end stops the timer, but the end frame is still set and drawn below.
        If Frame = 0 Or Frame = trk_Time.Maximum Then PlayMovie(False)
        trk_Time.Value = Frame
        DirectX_.Render(CStr(cmb_GraphicZones.SelectedItem), Frame)
    End Sub
    Private Sub cmd_Rewind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Rewind.Click
        ' Rewind points the movie backwards and keeps its speed, so 4 becomes -4 and -4 stays -4.
        Speed = -Math.Abs(Speed)
    End Sub
    Private Sub cmd_FastForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_FastForward.Click
        ' Fast Forward points the movie forwards and doubles its speed, so -4 becomes 8.
        Speed = Math.Abs(Speed) * 2
    End Sub
    Private Sub cmd_StopMovie_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_StopMovie.Click
        PlayMovie(False)
        ' Stop resets to one frame per tick and moves the bar back to the start. No frame is drawn
        ' here.
        Speed = 1
        trk_Time.Value = 0
    End Sub
    Private Sub mnu_EditMovie_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_EditMovie.Click
        Dim NewSpeed As Integer
        ' Zero is rejected because it would stall the movie. Cancel or text that is not a number
        ' keeps the current speed.
        If Integer.TryParse(InputBox("Frames a tick (negative runs backwards):", "Movie speed", Speed), NewSpeed) AndAlso NewSpeed <> 0 Then Speed = NewSpeed
    End Sub
    Private Sub mnu_RecordMovie_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_RecordMovie.Click
        Dim dlg As New FolderBrowserDialog
        ' Cancelling the folder dialog records nothing.
        If dlg.ShowDialog() = DialogResult.OK Then RecordMovie(dlg.SelectedPath)
    End Sub
    ''' <summary>
    ''' Saves every frame of the time bar as frame_0000.png, frame_0001.png, ... in Folder.
    ''' </summary>
    Sub RecordMovie(ByVal Folder As String)
        ' The loop includes Maximum, so it writes Maximum+1 files. The "0000" format pads to four
        ' digits, so frame 12 becomes frame_0012.png.
        For Frame As Integer = 0 To trk_Time.Maximum
            DirectX_.Render(CStr(cmb_GraphicZones.SelectedItem), Frame)
            pic_DirectX.Image.Save(Path.Combine(Folder, "frame_" & Frame.ToString("0000") & ".png"), Imaging.ImageFormat.Png)
        Next
    End Sub
#End Region

End Class 'Class frm_Main
