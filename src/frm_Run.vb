Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' Runs the evacuation and fire of the lines given, shows its progress and keeps the result.
''' </summary>
Public Class frm_Run
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The input lines handed to Load_Data; they are kept as given and read only when the run
    ''' starts.
    ''' </summary>
    Dim Lines() As String
    Dim Options As TTAMdataCls_00.cls_Options
    Dim prg_Run As New ProgressBar
    Dim lbl_Run As New Label
    Dim WithEvents cmd_Save As New Button
    Dim WithEvents cmd_Close As New Button

    Public Sub New(ByVal Lines_() As String, ByVal Options_ As TTAMdataCls_00.cls_Options)
        Lines = Lines_
        Options = Options_
        Text = "Run"
        FormBorderStyle = FormBorderStyle.FixedDialog
        ClientSize = New Size(380, 110)
        prg_Run.SetBounds(10, 10, 360, 22)
        lbl_Run.SetBounds(10, 40, 360, 22)
        cmd_Save.SetBounds(10, 72, 110, 28)
        cmd_Save.Text = "Save results"
        cmd_Close.SetBounds(260, 72, 110, 28)
        cmd_Close.Text = "Close"
        Controls.AddRange(New Control() {prg_Run, lbl_Run, cmd_Save, cmd_Close})
    End Sub
    ''' <summary>
    ''' Refresh paints the dialog before RunAnalysis holds the UI thread for the whole run, so the
    ''' form does not sit blank until the run ends.
    ''' </summary>
    Private Sub frm_Run_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Refresh()
        RunAnalysis()
    End Sub

    ''' <summary>
    ''' Steps TimeStepSmk up to TimeEnd, keeping each zone's people and HRR per step, until everyone
    ''' is out.
    ''' </summary>
    Public Function RunAnalysis() As TTAMAnalysis
        Dim z As Zones
        Dim dt As Single = Options.Analysis.TimeStepSmk
        Dim t As Single
        ' If loading fails, the function returns Nothing before TTAMdata_Result is assigned, so
        ' the previous result stays and Save still writes it.
        Dim Loaded As TTAMAnalysis = Load_Data(Options, Lines, True, Options.Analysis.Iteration)
        If Not Loaded.LoadedOK1 Then Return Nothing
        TTAMdata_Result = Loaded
        InitializeZones()

        'Doors to the outside: a breadth-first walk from the outside over the exits
        For Each z In TTAMdata_Result.AllZones
            ' MaxValue marks a zone as not yet reached; a zone that no chain of exits links to the
            ' outside keeps MaxValue.
            z.DoorsToOutside = Integer.MaxValue
        Next
        ' Breadth-first order gives each zone the fewest exits crossed to get out: a zone with an
        ' exit to the outside gets 1, and a zone reached only through that zone gets 2.
        TTAMAnalysis.Outside.DoorsToOutside = 0
        Dim Todo As New Queue(Of Zones)
        Todo.Enqueue(TTAMAnalysis.Outside)
        Do While Todo.Count > 0
            z = Todo.Dequeue()
            For Each ex As Exits In z.Exits
                For Each z2 As Zones In ex.Zones
                    If z2.DoorsToOutside = Integer.MaxValue Then
                        z2.DoorsToOutside = z.DoorsToOutside + 1
                        Todo.Enqueue(z2)
                    End If
                Next
            Next
        Loop

        ' For example, TimeEnd 60 and dt 0.5 give 120 steps, and the inclusive loop records up to
        ' 121 samples, at t = 0 to 60. A dt of zero gives Infinity, and CInt then throws an
        ' OverflowException.
        Dim Steps As Integer = CInt(Math.Floor(Options.Analysis.TimeEnd / dt))
        prg_Run.Maximum = Math.Max(Steps, 1)
        For k As Integer = 0 To Steps
            t = k * dt
            ' Zones are recorded before anyone moves, so sample k is the state at time t = k * dt.
            For Each z In TTAMdata_Result.AllZones
                Dim n As Integer = 0
                Dim Q As Single = 0
                For Each c As ZoneCell In z.Cells
                    n += c.People.Count
                Next
                For Each h As HRRS In z.HRRs
                    Q += h.HRR_t(t)
                Next
                z.PopulationResults.Add(n)
                z.HRRResults.Add(Q)
            Next
            ' The check comes after recording, so the last sample shows the zones already emptied.
            ' An early exit leaves the result lists shorter than Steps + 1. TrueForAll on an empty
            ' list is true, so with no people only t = 0 is kept.
            If TTAMAnalysis.People.TrueForAll(Function(p) p.Evacuated) Then Exit For
            For Each p As Person In TTAMAnalysis.People
                p.p_Move(t, dt)
            Next
            prg_Run.Value = k
        Next
        prg_Run.Value = prg_Run.Maximum

        ' After the loop, t holds the time of the last recorded step.
        Dim Out As Integer = TTAMAnalysis.People.FindAll(Function(p) p.Evacuated).Count
        If Out = TTAMAnalysis.PopulationCount Then
            lbl_Run.Text = Out & " of " & TTAMAnalysis.PopulationCount & " people evacuated in " & t & " s"
        Else
            lbl_Run.Text = Out & " of " & TTAMAnalysis.PopulationCount & " people evacuated; " & (TTAMAnalysis.PopulationCount - Out) & " left at " & t & " s"
        End If
        Return TTAMdata_Result
    End Function

    Private Sub cmd_Save_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_Save.Click
        Dim dlg As New SaveFileDialog With {.Filter = "Results (*.res)|*.res"}
        ' The Nothing check stops the Save button from doing anything before any result exists.
        If TTAMdata_Result IsNot Nothing AndAlso dlg.ShowDialog() = DialogResult.OK Then
            Using fs As FileStream = File.Create(dlg.FileName)
                ' BinaryFormatter needs every object reachable from the result to be serializable.
                ' File.Create overwrites an existing file.
                Call New BinaryFormatter().Serialize(fs, TTAMdata_Result)
            End Using
        End If
    End Sub
    Private Sub cmd_Close_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_Close.Click
        Close()
    End Sub
End Class
