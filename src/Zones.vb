''' <summary>
''' A room, or the outside (isOutside), with its mesh of cells and one exit-cell grid per exit.
''' The floor is x in [X, X+Length], y in [Y, Y+Width], z in [Z, Z+Height).
''' </summary>
<Serializable()> _
Public Class Zones
    Public Const CellSize As Single = 0.5
    Public Name As String
    Public isOutside As Boolean
    Public X, Y, Z, Length, Width, Height As Single
    Public Population As Integer
    Public Density As Single
    Public PreMovementTime As Single = 0
    Public WalkingSpeed As Single = 1.2
    Public FloorArea As Single
    Public AvailableArea As Single
    Public Areas As New List(Of Areas)
    Public HRRs As New List(Of HRRS)
    Public Vents As New List(Of Vents)
    Public Exits As New List(Of Exits)
    Public ExitCells As New List(Of ExitCell(,))
    Public Cells(,) As ZoneCell
    Public PopulationResults As New List(Of Integer)
    Public HRRResults As New List(Of Single)
    Public DoorsToOutside As Integer
    Private Options As TTAMdataCls_00.cls_Options
    Private TTAMdata As TTAMAnalysis

    Public Sub New(ByVal Options_ As TTAMdataCls_00.cls_Options, ByVal TTAMdata_ As TTAMAnalysis)
        Options = Options_
        TTAMdata = TTAMdata_
    End Sub
    Public Function z_Contains(ByVal PX As Single, ByVal PY As Single, ByVal PZ As Single) As Boolean
        Return PX >= X And PX <= X + Length And PY >= Y And PY <= Y + Width And PZ >= Z And PZ < Z + Height
    End Function
    ''' <summary>
    ''' Within 0.01 m of an edge and within that edge's span.
    ''' </summary>
    Public Function z_OnWall(ByVal PX As Single, ByVal PY As Single, ByVal PZ As Single) As Boolean
        If isOutside Or PZ < Z Or PZ >= Z + Height Then Return False
        Dim InX As Boolean = PX >= X - 0.01 And PX <= X + Length + 0.01
        Dim InY As Boolean = PY >= Y - 0.01 And PY <= Y + Width + 0.01
        Return InY And z_OnXWall(PX) Or InX And (Math.Abs(PY - Y) <= 0.01 Or Math.Abs(PY - Y - Width) <= 0.01)
    End Function
    ''' <summary>
    ''' Within 0.01 m of the line of the west or east wall, which run along y.
    ''' </summary>
    Public Function z_OnXWall(ByVal PX As Single) As Boolean
        Return Math.Abs(PX - X) <= 0.01 Or Math.Abs(PX - X - Length) <= 0.01
    End Function
    ''' <summary>
    ''' Inside zones take what lies on their walls; the outside takes what lies on exactly one zone.
    ''' </summary>
    Private Function z_Takes(ByVal PX As Single, ByVal PY As Single, ByVal PZ As Single, ByVal AllZones() As Zones) As Boolean
        If Not isOutside Then Return z_OnWall(PX, PY, PZ)
        Return Array.FindAll(AllZones, Function(aZone) aZone.z_OnWall(PX, PY, PZ)).Length = 1
    End Function
    Public Sub z_InitializeArea(ByVal AllAreas() As Areas)
        FloorArea = Length * Width
        AvailableArea = FloorArea
        For Each a As Areas In AllAreas
            If z_Contains(a.X, a.Y, a.Z) Then
                Areas.Add(a)
                AvailableArea -= a.Length * a.Width
            End If
        Next
    End Sub
    Public Sub z_InitializeHRR(ByVal AllHRRs() As HRRS, ByVal TTAMdata As TTAMAnalysis)
        HRRs.AddRange(Array.FindAll(AllHRRs, Function(h) z_Contains(h.X, h.Y, h.Z)))
    End Sub
    Public Sub z_InitiliseZoneMesh(ByVal AllAreas() As Areas, ByVal AllZones() As Zones)
        ReDim Cells(CInt(Math.Ceiling(Length / CellSize)) - 1, CInt(Math.Ceiling(Width / CellSize)) - 1)
        For i As Integer = 0 To UBound(Cells, 1)
            For j As Integer = 0 To UBound(Cells, 2)
                Dim c As New ZoneCell(X + (i + 0.5) * CellSize, Y + (j + 0.5) * CellSize, i, j, True, Me, Options, TTAMdata)
                c.IsWall = Areas.Exists(Function(a) c.X >= a.X And c.X <= a.X + a.Length And c.Y >= a.Y And c.Y <= a.Y + a.Width)
                Cells(i, j) = c
            Next
        Next
    End Sub
    Public Sub z_InitializeVents(ByVal AllVents() As Vents, ByVal AllZones() As Zones, ByVal TTAMdata As TTAMAnalysis)
        For Each v As Vents In AllVents
            If z_Takes(v.X, v.Y, v.Z, AllZones) Then
                Vents.Add(v)
                v.Zones.Add(Me)
            End If
        Next
    End Sub
    ''' <summary>
    ''' With CalcTD each exit gets a grid whose TD is the walking distance to its doorway cells.
    ''' </summary>
    Public Sub z_InitializeExits(ByVal AllExits() As Exits, ByVal AllZones() As Zones, ByVal AllAreas() As Areas, ByVal CalcTD As Boolean, ByVal TTAMdata As TTAMAnalysis)
        For Each ex As Exits In AllExits
            If ex.IsAvailable And z_Takes(ex.X, ex.Y, ex.Z, AllZones) Then
                Exits.Add(ex)
                ex.Zones.Add(Me)
                If CalcTD And Not isOutside Then ExitCells.Add(z_ExitGrid(ex))
            End If
        Next
    End Sub
    Private Function z_ExitGrid(ByVal ex As Exits) As ExitCell(,)
        Dim Grid(UBound(Cells, 1), UBound(Cells, 2)) As ExitCell
        Dim Door As New List(Of ExitCell)
        Dim Nearest As ExitCell = Nothing
        Dim NearestAlong As Single = Single.MaxValue
        Dim Vertical As Boolean = z_OnXWall(ex.X)
        For i As Integer = 0 To UBound(Cells, 1)
            For j As Integer = 0 To UBound(Cells, 2)
                Dim c As ZoneCell = Cells(i, j)
                Grid(i, j) = New ExitCell(c.X, c.Y, i, j, c, TTAMdata.TTAM_rnd, Options)
                Grid(i, j).Blocked = c.IsWall
                'Doorway: the cells along the exit's wall within half its width of its centre
                Dim Across As Single = If(Vertical, Math.Abs(c.X - ex.X), Math.Abs(c.Y - ex.Y))
                Dim Along As Single = If(Vertical, Math.Abs(c.Y - ex.Y), Math.Abs(c.X - ex.X))
                If Across < CellSize And Not c.IsWall Then
                    If Along <= ex.Width / 2 Then Door.Add(Grid(i, j))
                    If Along < NearestAlong Then
                        Nearest = Grid(i, j)
                        NearestAlong = Along
                    End If
                End If
            Next
        Next
        ExitCell.AddCellNeighbours_2(Grid, New List(Of ExitCell))
        If Door.Count = 0 And Nearest IsNot Nothing Then Door.Add(Nearest)
        'Shortest walking distance from the doorway, in steps between cell centres
        Dim Todo As New Queue(Of ExitCell)
        For Each d As ExitCell In Door
            d.TD = CellSize / 2
            d.myZoneCell.IsNearExit = True
            Todo.Enqueue(d)
        Next
        Do While Todo.Count > 0
            Dim c As ExitCell = Todo.Dequeue()
            For Each n As ExitCell In c.NeighbouringCells
                Dim TD As Single = c.TD + CSng(Math.Sqrt((n.X - c.X) ^ 2 + (n.Y - c.Y) ^ 2))
                If n.TD = 0 Or TD < n.TD - 0.0001 Then
                    n.TD = TD
                    Todo.Enqueue(n)
                End If
            Next
        Loop
        Return Grid
    End Function
    ''' <summary>
    ''' Places the zone's people on its free cells in random order; the outside gets one cell that
    ''' collects everyone who leaves.
    ''' </summary>
    Public Sub z_InitializeCells(ByVal AddPeople As Boolean, ByVal TTAMdata As TTAMAnalysis)
        If isOutside Then
            ReDim Cells(0, 0)
            Cells(0, 0) = New ZoneCell(X, Y, 0, 0, True, Me, Options, TTAMdata)
            Exit Sub
        End If
        If Not AddPeople Then Exit Sub
        Dim Free As List(Of ZoneCell) = z_FreeCells()
        Free.Sort(Function(a, b) a.rndValue.CompareTo(b.rndValue))
        Dim n As Integer = Population
        If n = 0 Then n = CInt(Density * AvailableArea)
        For k As Integer = 0 To n - 1
            Dim p As New Person With {.Cell = Free(k Mod Free.Count), .PreMovementTime = PreMovementTime, .WalkingSpeed = WalkingSpeed}
            p.Cell.People.Add(p)
            TTAMAnalysis.People.Add(p)
            TTAMAnalysis.PopulationCount += 1
        Next
    End Sub
    Public Function z_FreeCells() As List(Of ZoneCell)
        Dim Free As New List(Of ZoneCell)
        For Each c As ZoneCell In Cells
            If Not c.IsWall Then Free.Add(c)
        Next
        Return Free
    End Function
End Class
