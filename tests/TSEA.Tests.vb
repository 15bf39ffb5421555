Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows.Forms
Imports TSEA
Imports TSEA.TTAMdataCls_00
Imports Xunit

' One class, so the tests that share TTAMAnalysis.People and TTAMdata_Result run one at a time.
Public Class TSEATests
    ''' <summary>
    ''' Read once for the whole class from the test run's working folder; the counts checked below
    ''' (three zones, two exits, 26 people, 20 in Hall and 6 in Office) depend on this file's
    ''' contents.
    ''' </summary>
    Shared ReadOnly Example() As String = File.ReadAllLines("example.txt")

    ''' <summary>
    ''' Matches the zone name exactly; Array.Find returns Nothing when no zone matches, so a
    ''' misspelt name fails as a null reference in the calling assertion.
    ''' </summary>
    Private Shared Function Zone(ByVal Result As TTAMAnalysis, ByVal Name As String) As Zones
        Return Array.Find(Result.AllZones, Function(z) z.Name = Name)
    End Function
    ''' <summary>
    ''' Later tests read TTAMAnalysis.People and TTAMdata_Result after this call, so they depend on
    ''' the run filling that shared state as well as returning its result.
    ''' </summary>
    Private Shared Function Run(ByVal Lines() As String) As TTAMAnalysis
        Return New frm_Run(Lines, New cls_Options).RunAnalysis()
    End Function

    <Fact>
    Public Sub ExampleLoadsAndRenderJoinsTheZones()
        ' The load goes into the shared TTAMdata_Result because InitializeZones takes no arguments
        ' and the checks below read that field.
        TTAMdata_Result = Load_Data(New cls_Options, Example, False, 0)
        Assert.True(TTAMdata_Result.LoadedOK1)
        Assert.Equal({"Hall", "Office", "Outside"}, Array.ConvertAll(TTAMdata_Result.AllZones, Function(z) z.Name))
        Assert.Equal(2, TTAMdata_Result.AllExits.Length)
        InitializeZones()
        ' Joins each exit's zone names in list order, so "Hall,Office" also fixes the order of the
        ' zones.
        Dim Joins = Function(Name As String) String.Join(",", Array.Find(TTAMdata_Result.AllExits, Function(ex) ex.Name = Name).Zones.ConvertAll(Function(z) z.Name))
        Assert.Equal("Hall,Office", Joins("Door"))
        Assert.Equal("Hall,Outside", Joins("Main exit"))
        Assert.Equal({"Window"}, Zone(TTAMdata_Result, "Office").Vents.ConvertAll(Function(v) v.Name))
        ' 26 is the 20 people in Hall plus the 6 in Office that the render test counts.
        Assert.Equal(26, TTAMAnalysis.PopulationCount)
    End Sub

    ''' <summary>
    ''' Any one of these lines on its own must make the load fail: a non-numeric length, a key with
    ''' no value, an unknown TYPE, an exit with only L, a fractional zone length, a two-number O on
    ''' an HRR entry, and text with no bracketed entry.
    ''' </summary>
    <Theory>
    <InlineData("<TYPE=ZONE,NAME=A,L=abc,W=5>")>
    <InlineData("<TYPE=ZONE,NAME=A,L=5,W=5,P>")>
    <InlineData("<TYPE=ROOM,NAME=A,L=5,W=5>")>
    <InlineData("<TYPE=EXIT,NAME=A,L=5>")>
    <InlineData("<TYPE=ZONE,NAME=A,L=0.5,W=5>")>
    <InlineData("<TYPE=HRR,O=1 2>")>
    <InlineData("no entry here")>
    Public Sub FaultyLinesDoNotLoad(ByVal Line As String)
        Assert.False(Load_Data(New cls_Options, {Line}, False, 0).LoadedOK1)
    End Sub

    <Fact>
    Public Sub RenderListsZonesAndPlacesPeople()
        Using f As New frm_Main
            f.txt_Input.Text = String.Join(vbLf, Example)
            f.cmdRender_Click(Nothing, EventArgs.Empty)
            ' Outside is left out of this list, while the graph list at the end of the file
            ' includes it.
            Assert.Equal({"(all zones)", "Hall", "Office"}, f.cmb_GraphicZones.Items.Cast(Of String).ToArray)
            ' Counts people by adding up the People lists of every cell in the zone.
            Dim People = Function(z As Zones) z.Cells.Cast(Of ZoneCell).Sum(Function(c) c.People.Count)
            Assert.Equal(20, People(Zone(TTAMdata_Result, "Hall")))
            Assert.Equal(6, People(Zone(TTAMdata_Result, "Office")))
            Assert.NotNull(f.pic_DirectX.Image)
        End Using
    End Sub

    <Fact>
    Public Sub ExitGridLeadsToTheDoorwayAroundWalls()
        TTAMdata_Result = Load_Data(New cls_Options, Example, False, 0)
        InitializeZones()
        Dim Hall As Zones = Zone(TTAMdata_Result, "Hall")
        ' ExitCells uses the same order as Hall.Exits, so the grid is found by the exit's position
        ' in that list.
        Dim Grid As ExitCell(,) = Hall.ExitCells(Hall.Exits.FindIndex(Function(ex) ex.Name = "Main exit"))
        'The main exit (y 2 to 4 on the west wall) opens onto cells (0, 4) to (0, 7)
        For j As Integer = 0 To UBound(Grid, 2)
            ' Only cells (0, 4) to (0, 7) may have a TD of exactly half a cell; every other cell
            ' in column 0 must have a different value.
            Assert.Equal(j >= 4 And j <= 7, Grid(0, j).TD = Zones.CellSize / 2)
        Next
        ' Along row 5, TD must rise at columns 0, 1, 5 and 19 as the cells get further from the
        ' exit.
        Assert.True(Grid(1, 5).TD > Grid(0, 5).TD And Grid(5, 5).TD > Grid(1, 5).TD And Grid(19, 5).TD > Grid(5, 5).TD)
        'The desk (x 3 to 5, y 2 to 3) is blocked, and the way round it is longer than straight through
        Assert.True(Grid(6, 4).Blocked And Grid(9, 5).Blocked And Grid(6, 4).TD = 0)
        ' Cell (10, 5) lies beyond the blocked cells at (6, 4) and (9, 5), so it is checked
        ' against a lower bound rather than an exact value.
        Assert.True(Grid(10, 5).TD > 5.25)
    End Sub

    <Fact>
    Public Sub RunEvacuatesEveryoneAfterPreMovementAndGrowsTheFire()
        Dim Result As TTAMAnalysis = Run(Example)
        Dim Outside As List(Of Integer) = Zone(Result, "Outside").PopulationResults
        Assert.Equal(26, Outside(Outside.Count - 1))
        ' Every person must be evacuated, and no one may leave before their own pre-movement time.
        Assert.True(TTAMAnalysis.People.TrueForAll(Function(p) p.Evacuated And p.EvacuationTime >= p.PreMovementTime))
        For k As Integer = 1 To Outside.Count - 1
            Assert.True(Outside(k) >= Outside(k - 1))
        Next
        ' No one has reached Outside by sample 30.
        Assert.Equal(0, Outside(30))
        Dim HRR As List(Of Single) = Zone(Result, "Office").HRRResults
        For k As Integer = 0 To HRR.Count - 1
            ' Checked to two decimals, for example 1.2 at k = 10; the 500 cap applies from k =
            ' 205, where 0.012 × 205² is about 504.
            Assert.Equal(Math.Min(0.012 * k ^ 2, 500), HRR(k), 2)
        Next
    End Sub

    <Fact>
    Public Sub UnavailableOnlyExitKeepsThePeople()
        Dim Result As TTAMAnalysis = Run({"<TYPE=ZONE,NAME=Room,L=4,W=4,P=5>", "<TYPE=EXIT,NAME=Door,O=0 2 0,A=0>"})
        ' 601 samples are indexes 0 to 600, so the run goes on to the end even though no one can
        ' leave.
        Assert.Equal(601, Zone(Result, "Room").PopulationResults.Count)
        Assert.Equal(5, Zone(Result, "Room").PopulationResults(600))
        Assert.Equal(0, Zone(Result, "Outside").PopulationResults(600))
    End Sub

    <Fact>
    Public Sub GraphPlotsTheChosenZoneOrEveryZone()
        Dim Result As TTAMAnalysis = Run(Example)
        Dim Chart As New AxMicrosoft.Office.Interop.Owc11.AxChartSpace
        Dim Zones As New ComboBox, Values As New ComboBox
        ' With nothing selected in either list, this call fills both lists and plots three series.
        ns_ResultsProcess.frmG_Graph_Load(Chart, Zones, Values, New cls_Options, Result)
        Assert.Equal({"(all zones)", "Hall", "Office", "Outside"}, Zones.Items.Cast(Of String).ToArray)
        Assert.Equal({"Population", "HRR"}, Values.Items.Cast(Of String).ToArray)
        Assert.Equal(3, Chart.Charts(0).SeriesCollection.Count)
        ' Index 2 selects Office, because index 0 is "(all zones)"; Values index 1 selects HRR.
        Zones.SelectedIndex = 2
        Values.SelectedIndex = 1
        ns_ResultsProcess.frmG_Graph_Load(Chart, Zones, Values, New cls_Options, Result)
        ' Single also checks that the second call left exactly one chart and one series.
        Dim Series = Chart.Charts.Single.SeriesCollection.Single
        Assert.Equal("Office", Series.Caption)
        Assert.Equal(Zone(Result, "Office").HRRResults, Series.Values)
        ' The category at index 10 is 10, so at that point the x value equals the sample index.
        Assert.Equal(10.0F, Series.Categories(10))
    End Sub

    <Fact>
    Public Sub ResultsTableAndExitInfoShowTheRun()
        Using f As New frm_Main
            f.Show()
            ' The returned result is discarded; the form reads the run from the shared state.
            Run(Example)
            f.chk_Graph.Checked = True
            f.cmb_ChartZones.SelectedItem = "Office"
            f.cmd_ShowTab.PerformClick()
            ' The new-row placeholder is left out, so there is one row for each sample.
            Assert.Equal(Zone(TTAMdata_Result, "Office").PopulationResults.Count, f.dataViewResults.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
            Assert.Equal(6, f.dataViewResults.Rows(0).Cells(1).Value)
            f.chk_ViewExitInfo.Checked = True
            ' Each exit is followed by vbLf, the last one included.
            Assert.Equal("Door: 1 m, available (Hall, Office)" & vbLf & "Main exit: 2 m, available (Hall, Outside)" & vbLf, f.Label1.Text)
        End Using
    End Sub

    <Fact>
    Public Sub SavedResultsLoadBackEqual()
        Dim Result As TTAMAnalysis = Run(Example)
        Dim Copy As TTAMAnalysis
        Using s As New MemoryStream
            ' Call is needed because a Visual Basic statement cannot begin with New.
            Call New BinaryFormatter().Serialize(s, Result)
            s.Position = 0
            Copy = New BinaryFormatter().Deserialize(s)
        End Using
        For i As Integer = 0 To Result.AllZones.Length - 1
            Assert.Equal(Result.AllZones(i).PopulationResults, Copy.AllZones(i).PopulationResults)
            Assert.Equal(Result.AllZones(i).HRRResults, Copy.AllZones(i).HRRResults)
        Next
    End Sub

    <Fact>
    Public Sub InputBoxColoursTypeRedAndInsertsTemplates()
        Using f As New frm_Main
            f.Show()
            f.cmb_Input.SelectedIndex = 2
            Assert.StartsWith("<TYPE=EXIT,", f.txt_Input.Text)
            ' Characters 1 to 9 are "TYPE=EXIT", which leaves out the opening "<".
            f.txt_Input.Select(1, 9)
            Assert.Equal(Drawing.Color.Red, f.txt_Input.SelectionColor)
        End Using
    End Sub

    <Fact>
    Public Sub AnalysisOptionsKeepTheOldValueForABadAnswer()
        Assert.Equal(0.5F, frm_Main.NewValue("0.5", 1, 0))
        Assert.Equal(1.0F, frm_Main.NewValue("x", 1, 0))
        ' Zero, text that is not a number and empty text all return the old value, 1.
        Assert.Equal(1.0F, frm_Main.NewValue("0", 1, 0))
        Assert.Equal(1.0F, frm_Main.NewValue("", 1, 0))
    End Sub

    <Fact>
    Public Sub MovieRecordsEveryStepAndStopsAtTheEnd()
        Using f As New frm_Main
            f.txt_Input.Text = String.Join(vbLf, Example)
            f.cmdRender_Click(Nothing, EventArgs.Empty)
            Run(Example)
            f.DirectX_.OnResetDevice(Nothing, Nothing)
            Dim Steps As Integer = Zone(TTAMdata_Result, "Hall").PopulationResults.Count
            Dim Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
            Directory.CreateDirectory(Folder)
            f.RecordMovie(Folder)
            Assert.Equal(Steps, Directory.GetFiles(Folder, "frame_*.png").Length)
            ' Frame numbers count from zero and have four digits, so for example 120 steps end at
            ' frame_0119.png.
            Assert.True(File.Exists(Path.Combine(Folder, "frame_" & (Steps - 1).ToString("0000") & ".png")))
            f.Show()
            ' Playback starts three samples before the end; two ticks reach the last sample, and
            ' the button then reads Play again.
            f.trk_Time.Value = Steps - 3
            f.cmd_PlayPause.PerformClick()
            f.PlayTimer_Tick(Nothing, EventArgs.Empty)
            Assert.Equal("Pause", f.cmd_PlayPause.Text)
            f.PlayTimer_Tick(Nothing, EventArgs.Empty)
            Assert.Equal(Steps - 1, f.trk_Time.Value)
            Assert.Equal("Play", f.cmd_PlayPause.Text)
        End Using
    End Sub
End Class
