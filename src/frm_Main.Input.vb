' Handles the main form's input editor and the views fed from it. The Render and Run buttons first
' check that the editor's lines load through Load_Data. Render keeps the loaded result in
' TTAMdata_Result, resets the 3D view and fills the zone list, which the graph panel, the chart
' combos and the time track bar then read. As the user types, TextChanged recolours the key=value
' pairs inside angle brackets. The shared InTextChanged flag and the form's Update_ flag stop its
' own selection changes from re-entering it or being parsed in SelectionChanged. ScrollPositions
' must be called with SP_Get before the text is recoloured and with SP_Set after, because SP_Set
' works from the values that SP_Get stored.
Imports System.IO


Partial Public Class frm_Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Renders or respawns the current xml file in the input window.
    ''' </summary>
    Sub cmdRender_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Render.Click

        ' Load_Data runs twice here. The first result only decides whether to continue, and the
        ' second, built from the same lines and options, becomes TTAMdata_Result, which the zones,
        ' graphs and rendering read.
        If Load_Data(SelectedCase.Options, txt_Input.Lines, True, SelectedCase.Options.Analysis.Iteration).LoadedOK1 Then

            TTAMdata_Result = Load_Data(SelectedCase.Options, txt_Input.Lines, True, SelectedCase.Options.Analysis.Iteration)

            InitializeZones()

            ' Clearing the check raises chkGraph_CheckedChanged when the box was checked, which
            ' swaps the graph panel back to the 3D panel.
            chk_Graph.Checked = False

            ' Zeroes rotation, zoom and pan so the new model is drawn from the default view once
            ' the device is reset.
            DirectX_.SpinX = 0
            DirectX_.SpinY = 0
            DirectX_.ZoomZ = 0
            DirectX_.UpDown = 0
            DirectX_.LeftRight = 0
            DirectX_.Pause = False

            DirectX_.OnResetDevice(DirectX_.device, Nothing)

        End If

        ' The list is rebuilt even when loading failed. It then shows the zones of the last good
        ' load, or only '(all zones)' if there has been none.
        cmb_GraphicZones.Items.Clear()
        cmb_GraphicZones.Items.Add("(all zones)")

        If TTAMdata_Result IsNot Nothing AndAlso TTAMdata_Result.AllZones IsNot Nothing Then
            Dim Z2 As Zones
            For Each Z2 In TTAMdata_Result.AllZones
                If Z2.isOutside Then
                    'Do not add outside zone, this is not shown.
                Else
                    cmb_GraphicZones.Items.Add(Z2.Name)
                End If
            Next
        End If
        ' Index 0 is '(all zones)'. It is selected only when at least one inside zone was added.
        If cmb_GraphicZones.Items.Count > 1 Then
            cmb_GraphicZones.SelectedIndex = 0
        End If
        DirectX_.Render("(all zones)", -1)
        Me.Cursor = Cursors.Default

    End Sub
    ''' <summary>
    ''' Opens the analysis dialog only for input that loads. frm_Run gets the raw lines and the case
    ''' options and is shown modally, so the device reset waits until it closes.
    ''' </summary>
    Private Sub cmdRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Run.Click

        If Load_Data(SelectedCase.Options, txt_Input.Lines, True, SelectedCase.Options.Analysis.Iteration).LoadedOK1 Then
            Dim f As New frm_Run(txt_Input.Lines, SelectedCase.Options)
            f.ShowDialog()
            f.Dispose()
            f = Nothing
            DirectX_.OnResetDevice(DirectX_.device, e) 'Resets zones
        End If

    End Sub
    ''' <summary>
    ''' Intercepts Ctrl+V so only the clipboard's plain text is inserted at the selection, without
    ''' the formatting a normal rich paste would bring. Setting Handled stops the control from
    ''' pasting a second time.
    ''' </summary>
    Private Sub txtInput_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_Input.KeyDown

        Dim txtBox As RichTextBox
        Dim clipString As String
        Dim iData As IDataObject
        Try
            'Paste normal text
            If e.Modifiers = Keys.Control And e.KeyCode = Keys.V Then
                txtBox = CType(sender, RichTextBox)
                iData = Clipboard.GetDataObject()
                ' If the clipboard holds no text, GetData returns Nothing and ToString throws
                ' before Handled is set. The empty Catch then leaves the key to the control's own
                ' handling.
                clipString = iData.GetData(DataFormats.Text, True).ToString()
                txtBox.SelectedText = clipString
                e.Handled = True
            End If

        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Parses only the selected text as a lone input line to label cmd_Panel: Edit when the
    ''' selection is a loadable entry, Insert otherwise. Update_ is False while TextChanged
    ''' recolours, so the many selections that handler makes are not parsed.
    ''' </summary>
    Private Sub txtInput_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txt_Input.SelectionChanged

        Dim Analysis As TTAMAnalysis
        Dim SelectText(0) As String

        SelectText(0) = txt_Input.SelectedText

        If Update_ Then
            Analysis = Load_Data(SelectedCase.Options, SelectText, False, SelectedCase.Options.Analysis.Iteration)
            If Analysis.LoadedOK1 Then
                cmd_Panel.Text = "Edit"
            Else
                cmd_Panel.Text = "Insert"
            End If
        End If

    End Sub
    ''' <summary>
    ''' Swaps between the graph panel and the 3D panel. Turning the graph on reloads the chart from
    ''' TTAMdata_Result, and turning it off also hides the results table and its button.
    ''' </summary>
    Private Sub chkGraph_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Graph.CheckedChanged

        Dim chk As CheckBox
        chk = CType(sender, CheckBox)

        pan_Graphs.Visible = chk.Checked
        pan_Graphics.Visible = Not chk.Checked

        If chk.Checked Then
            frmG_Graph_Load(ChartTTAMResults, cmb_ChartZones, cmb_Values, SelectedCase.Options, TTAMdata_Result)
            chk.Text = "Graph (On)"
            cmd_ShowTab.Visible = True
        Else
            chk.Text = "Graph (Off)"
            dataViewResults.Visible = False
            cmd_ShowTab.Visible = False
        End If

        UpdateTableResultsButton()

    End Sub

    ''' <summary>
    ''' While '(all zones)' is chosen in the chart combo, the table button is disabled and shows a
    ''' prompt. Otherwise it is enabled and labelled with the chosen zone.
    ''' </summary>
    Private Sub UpdateTableResultsButton()

        'as all zones table shows nothing
        If cmb_ChartZones.SelectedItem = "(all zones)" Then
            cmd_ShowTab.Text = "Select a zone"
            cmd_ShowTab.Enabled = False
        Else
            cmd_ShowTab.Text = "Table: " & cmb_ChartZones.SelectedItem
            cmd_ShowTab.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Line of the selection's last character and first visible line, stored by ScrollPositions
    ''' SP_Get for SP_Set to compare against. Because they are Shared, every instance of the form
    ''' uses the same pair.
    ''' </summary>
    Shared mypriorselectionfirst As Long
    Shared myprioravailableheight As Long
    Shared InTextChanged As Boolean 'Code to avoid endless loop during events
    ''' <summary>
    ''' Tells ScrollPositions whether to save (SP_Get) or restore (SP_Set) the scroll state.
    ''' </summary>
    Enum ScrollPositionType_Names
        SP_Get = 1
        SP_Set = 2
    End Enum
    ''' <summary>
    ''' Colours each key=value pair between '&lt;' and '&gt;' by its key and paints lines without
    ''' such a tag black. Redraw is switched off and the scroll state saved first, then both are
    ''' restored at the end, so the many Select calls neither flicker nor move the view.
    ''' </summary>
    Private Sub txtInput_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Input.TextChanged

        Dim txt As RichTextBox
        Dim s() As String
        Dim mytemptext As String
        Dim T1 As String
        Dim OGC As Color
        Dim x As Object
        Dim y As Object
        ' Hidden copy of the text with word wrap off, so its line numbers and first-character
        ' indexes match the entries of txt.Lines even when the visible box wraps.
        Static Dummy As New RichTextBox
        Dim ThisTopCharIndex As Integer
        Dim TopCharBeingPdated As Integer
        Dim SelectionPoint As Integer

        ' txt.Select and SelectionColor inside this handler can raise TextChanged again, and the
        ' flag makes such nested calls return at once.
        If InTextChanged = True Then Exit Sub
        InTextChanged = True

        txt = CType(sender, RichTextBox)

        Dummy.WordWrap = False

        ScrollPositions(txt, ScrollPositionType_Names.SP_Get)
        SendMessageDontUpdate(txt.Handle, WM_SETREDRAW, 0, 0)

        SelectionPoint = txt.SelectionStart
        s = txt.Lines
        TopCharBeingPdated = 0
        ThisTopCharIndex = 0

        'When nothing is selected, only recolour the line with the cursor.
        If txt.SelectedText.Length = 0 Then
            Try
                Dummy.Lines = txt.Lines
                ' The caret's line replaces the whole array. If that line is empty or the caret is
                ' at position 0, the whole array is kept and every line is recoloured from index
                ' 0. Any error here also leaves the whole array in place.
                mytemptext = s(Dummy.GetLineFromCharIndex(txt.SelectionStart))
                If (mytemptext <> "") And (txt.SelectionStart <> 0) Then
                    ReDim s(0)
                    s(0) = mytemptext
                    ThisTopCharIndex = Dummy.GetFirstCharIndexFromLine(Dummy.GetLineFromCharIndex(txt.SelectionStart))
                End If
            Catch ex As Exception

            End Try
        End If
        ' Stops SelectionChanged from parsing each of the selections made below until recolouring
        ' ends.
        Update_ = False

        Try

            For Each so As String In s
                'mark the command word
                so = UCase(so)
                T1 = so
                ' A tag needs a '<' that comes before the first '>'. InStr returns 0 when a
                ' character is absent, so a line with a '>' but no '<' also fails this test and is
                ' painted black.
                If (InStr(so, "<") < InStr(so, ">")) And (InStr(so, "<") <> 0) Then
                    ' InStr is 1-based, so the position of '<' equals the 0-based index of the
                    ' character after it. For '<TYPE=ROOM,L=5>' at index 0, colouring starts at 1,
                    ' the T.
                    TopCharBeingPdated = (ThisTopCharIndex + (InStr(so, "<")))
                    so = Mid(so, InStr(so, "<") + 1, InStr(so, ">") - InStr(so, "<") - 1)
                    y = Split(so, ",")
                    'select each word command in turn setting the colour as you go.
                    For Each x1 As Object In y
                        x = Split(x1, "=")
                        ' Select Case takes the first Case that matches, so a key listed twice,
                        ' such as W, L or SPEED, keeps the colour of its first entry. Keys that
                        ' are not listed are painted black.
                        Select Case Trim(x(0))
                            Case "TYPE"
                                OGC = Color.Red
                            Case "LENGTH", "L"
                                OGC = Color.Orange
                            Case "WIDTH", "W"
                                OGC = Color.Green
                            Case "HEIGHT", "H"
                                OGC = Color.DarkRed
                            Case "TREADWIDTH", "T"
                                OGC = Color.DarkKhaki
                            Case "FLOORS", "F"
                                OGC = Color.LawnGreen
                            Case "DIRECTION", "D"
                                OGC = Color.MediumBlue
                            Case "BLOCKAGE"
                                OGC = Color.DarkOliveGreen
                            Case "ORIGIN", "O"
                                OGC = Color.Red
                            Case "EXIT", "E"
                                OGC = Color.Indigo
                            Case "POPULATION", "P"
                                OGC = Color.DarkOrange
                            Case "DENSITY", "DEN"
                                OGC = Color.DarkGreen
                            Case "PREMOVEMENTTIME", "PRE"
                                OGC = Color.DarkBlue
                            Case "WALKINGSPEED"
                                OGC = Color.DarkRed
                            Case "FIREAFFECTED"
                                OGC = Color.Tomato
                            Case "EXITTOSTAIR"
                                OGC = Color.DarkBlue
                            Case "EXITTOLIFT"
                                OGC = Color.DarkBlue
                            Case "AVAILABLE", "A"
                                OGC = Color.Orange
                            Case "EXIT_WIDTH", "W"
                                OGC = Color.YellowGreen
                            Case "EXIT_TYPE"
                                OGC = Color.Green
                            Case "VENTPROB"
                                OGC = Color.Brown
                            Case "NAME", "N"
                                OGC = Color.Blue
                            Case "HRR", "Q"
                                OGC = Color.Blue
                            Case "VENT", "V"
                                OGC = Color.Green
                            Case "MAXAREA"
                                OGC = Color.YellowGreen
                            Case "HRRPERUNITAREA"
                                OGC = Color.Orange
                            Case "USEZONEAREA"
                                OGC = Color.DarkMagenta
                            Case "GROWING"
                                OGC = Color.Tomato
                            Case "ALPHA"
                                OGC = Color.DarkBlue
                            Case "FLASHOVER"
                                OGC = Color.DarkGreen
                            Case "FLASHOVERTIME"
                                OGC = Color.DarkOrange
                            Case "L"
                                OGC = Color.Indigo
                            Case "CALORIFICVALUE"
                                OGC = Color.Chocolate
                            Case "SPRINKLERS"
                                OGC = Color.MediumBlue
                            Case "T_ACTIVATE"
                                OGC = Color.LawnGreen
                            Case "RTI"
                                OGC = Color.DarkKhaki
                            Case "VERTDIST"
                                OGC = Color.DarkRed
                            Case "HORIDIST"
                                OGC = Color.Orange
                            Case "LIMITTEMP"
                                OGC = Color.Green
                            Case "MAXSMKTEMP"
                                OGC = Color.Red
                            Case "LIMITHRR"
                                OGC = Color.Orange
                            Case "NATURAL"
                                OGC = Color.LawnGreen
                            Case "VENTAREA"
                                OGC = Color.LawnGreen
                            Case "INLETAREA"
                                OGC = Color.OliveDrab
                            Case "COEFFICIENT"
                                OGC = Color.Peru
                            Case "WINDOW"
                                OGC = Color.Plum
                            Case "WINDOWHEIGHT"
                                OGC = Color.PowderBlue
                            Case "ROOF"
                                OGC = Color.Purple
                            Case "NATURALSOFFIT"
                                OGC = Color.Red
                            Case "NATURALACTIVATION"
                                OGC = Color.RosyBrown
                            Case "NATACTIVATIONVALUE"
                                OGC = Color.SaddleBrown
                            Case "MECHANICAL"
                                OGC = Color.Salmon
                            Case "EXTRACTRATE"
                                OGC = Color.SeaGreen
                            Case "EXTRACTPOINTS"
                                OGC = Color.DarkSlateBlue
                            Case "MECHANICALSOFFIT"
                                OGC = Color.MidnightBlue
                            Case "MECHANICALACTIVATION"
                                OGC = Color.Sienna
                            Case "MECHACTIVATIONVALUE"
                                OGC = Color.Violet
                            Case "SPINVERT"
                                OGC = Color.SandyBrown
                            Case "SPINHORZ"
                                OGC = Color.DarkOrange
                            Case "SPEED"
                                OGC = Color.DarkBlue
                            Case "SPEED"
                                OGC = Color.SandyBrown
                            Case "MAXWAITTIME"
                                OGC = Color.DarkOrange
                            Case "DOOROPENTIME"
                                OGC = Color.Sienna
                            Case "TIMETOMAXSPEED"
                                OGC = Color.SlateBlue
                            Case "PICTUREFILEPATH"
                                OGC = Color.Blue
                            Case "SCALE"
                                OGC = Color.DarkOrange
                            Case "COORDINATES"
                                OGC = Color.DarkOliveGreen
                            Case "FILEPATH"
                                OGC = Color.DarkRed
                            Case Else
                                OGC = Color.Black
                        End Select
                        ' The span covers the key, the '=' and the value, and the step adds one
                        ' more for the comma. In the example, TYPE=ROOM colours 9 characters from
                        ' index 1, and the next pair starts at 11, the L of L=5, which colours 3.
                        ' A token without '=' has no x(1), so the access throws and the Catch ends
                        ' the pass.
                        txt.Select(TopCharBeingPdated, x(0).length + x(1).length + 1)
                        txt.SelectionColor = OGC
                        TopCharBeingPdated = TopCharBeingPdated + (x(0).length + x(1).length + 2)
                    Next

                Else
                    txt.Select(ThisTopCharIndex, T1.Length)
                    txt.SelectionColor = Color.Black
                End If
                ' In the RichTextBox text each line is followed by a single newline character,
                ' hence the +1 to reach the first index of the next line.
                ThisTopCharIndex = ThisTopCharIndex + (T1.Length + 1)
            Next
            ' Puts the caret back and makes black the colour for whatever the user types next.
            txt.Select(SelectionPoint, 0)
            txt.SelectionColor = Color.Black
            SendMessageDontUpdate(txt.Handle, WM_SETREDRAW, 1, 0)
            ScrollPositions(txt, ScrollPositionType_Names.SP_Set)
            txt.Refresh()
        Catch ex As Exception
            ' Restores redraw, scroll and caret as the normal path does, so a failed colouring
            ' pass does not leave the box frozen.
            SendMessageDontUpdate(txt.Handle, WM_SETREDRAW, 1, 0)
            ScrollPositions(txt, ScrollPositionType_Names.SP_Set)
            txt.Select(SelectionPoint, 0)
            txt.SelectionColor = Color.Black
            txt.Refresh()

        End Try

        ' Re-enables selection parsing and lets the next TextChanged run again.
        Update_ = True
        InTextChanged = False

    End Sub
    ''' <summary>
    ''' Keeps the view steady across recolouring. SP_Set adds the change in the selection's last
    ''' line to the drop in the first visible line and scrolls by that sum. For example, with the
    ''' first visible line at 40 before and 0 after and the caret line unchanged, the offset is 0 +
    ''' 40, so EM_LINESCROLL scrolls 40 lines down, back to where the user was.
    ''' </summary>
    Sub ScrollPositions(ByVal RTB As RichTextBox, ByVal Choice As ScrollPositionType_Names)

        Select Case Choice
            Case ScrollPositionType_Names.SP_Get
                ' save position

                mypriorselectionfirst = SendMessageLong(RTB.Handle.ToInt32(), EM_LINEFROMCHAR, (RTB.SelectionStart + RTB.SelectionLength - 1), 0)
                myprioravailableheight = SendMessageLong(RTB.Handle.ToInt32(), EM_GETFIRSTVISIBLELINE, 0, 0)
            Case ScrollPositionType_Names.SP_Set
                Dim myselectionfirst As Long
                Dim myavailableheight As Long
                Dim Offset As Long
                myselectionfirst = SendMessageLong(RTB.Handle.ToInt32(), EM_LINEFROMCHAR, (RTB.SelectionStart + RTB.SelectionLength - 1), 0)
                myavailableheight = SendMessageLong(RTB.Handle.ToInt32(), EM_GETFIRSTVISIBLELINE, 0, 0)
                Offset = (myselectionfirst - mypriorselectionfirst) + (myprioravailableheight - myavailableheight)
                SendMessageLong(RTB.Handle.ToInt32(), EM_LINESCROLL, 0, CType(Offset, Integer))

        End Select

    End Sub
    ''' <summary>
    ''' Toggles the input group box between a tall and a short height, and the label names the
    ''' action the next click will take.
    ''' </summary>
    Private Sub chkExpand_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Expand.CheckedChanged

        Dim chk As CheckBox
        chk = CType(sender, CheckBox)

        If chk.Checked Then
            chk.Text = "Reduce"
            grp_Inbox.Height = 614
        Else
            chk.Text = "Expand"
            grp_Inbox.Height = 214
        End If

    End Sub
    ''' <summary>
    ''' Handles every value change, not only scrolling. The tooltip shows the value times
    ''' TimeStepSmk to two decimals, so a value of 25 with a step of 2 gives 'Time: 50.00sec'. It is
    ''' set even when nothing is rendered.
    ''' </summary>
    Private Sub timeTrack_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trk_Time.ValueChanged
        Try

            'Stop the track bar ticker when not active
            Dim trackTime As TrackBar
            trackTime = CType(sender, TrackBar)
            Dim Zaxis As String = Format(trackTime.Value * SelectedCase.Options.Analysis.TimeStepSmk, "0.00")
            ToolTips.SetToolTip(trackTime, "Time: " & Zaxis & "sec")

            If DirectX_ IsNot Nothing Then 'Only run if we are valid
                ' While MovieRunning is set, only the tooltip is updated.
                If MovieRunning Then
                    Exit Sub
                End If
                ' Render runs paused when the form is minimised or hidden, and Pause is cleared
                ' again afterwards in both cases.
                If Me.WindowState = FormWindowState.Minimized Or Me.Visible = False Then
                    DirectX_.Pause = True
                Else
                    DirectX_.Pause = False
                End If
                Call DirectX_.Render(CStr(cmb_GraphicZones.SelectedItem), -1)

                DirectX_.Pause = False

            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Both chart combos reload the whole chart from TTAMdata_Result with the current zone and
    ''' value choices, but only the zone combo updates the table button.
    ''' </summary>
    Private Sub cmb_ChartZones_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmb_ChartZones.SelectedIndexChanged

        Call frmG_Graph_Load(ChartTTAMResults, cmb_ChartZones, cmb_Values, SelectedCase.Options, TTAMdata_Result)
        UpdateTableResultsButton()
    End Sub
    Private Sub cmb_Values_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmb_Values.SelectedIndexChanged
        Call frmG_Graph_Load(ChartTTAMResults, cmb_ChartZones, cmb_Values, SelectedCase.Options, TTAMdata_Result)
    End Sub


End Class
