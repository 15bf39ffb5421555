''' <summary>
''' Moves one evacuee across a zone's cell mesh each time step. p_Move adds walking speed × dt to a
''' distance budget, then loops: it picks an exit grid and either steps to a lower-TD neighbour or
''' crosses the doorway into the next zone, paying for each move until the budget is too small.
''' Every move goes through p_MoveTo, which keeps the person in exactly one cell's People list.
''' Reaching the outside zone's single cell marks them evacuated at time t.
''' </summary>
<Serializable()> _
Public Class Person
    Public Cell As ZoneCell
    Public PreMovementTime As Single
    Public WalkingSpeed As Single
    Public Walked As Single 'Distance walked and not yet used (m)
    Public Evacuated As Boolean
    Public EvacuationTime As Single

    ''' <summary>
    ''' Walks towards the exit whose other zone is fewest doors from the outside, down its grid's TD.
    ''' </summary>
    Public Sub p_Move(ByVal t As Single, ByVal dt As Single)
        If Evacuated Or t < PreMovementTime Then Exit Sub
        Walked += WalkingSpeed * dt
        Do
            Dim z As Zones = Cell.ParentZone
            Dim Best As Integer = -1
            Dim Here As ExitCell = Nothing
            For k As Integer = 0 To z.Exits.Count - 1
                Dim c As ExitCell = z.ExitCells(k)(Cell.X_Int, Cell.Y_Int)
                ' An exit is preferred when its far zone has fewer DoorsToOutside, with ties going
                ' to the smaller TD. TD 0 means the doorway never reached this cell. Example: 1
                ' door at TD 4 beats 2 doors at TD 1.
                If c.TD > 0 AndAlso (Best < 0 OrElse OtherZone(k).DoorsToOutside < OtherZone(Best).DoorsToOutside OrElse _
                    OtherZone(k).DoorsToOutside = OtherZone(Best).DoorsToOutside And c.TD < Here.TD) Then
                    Best = k
                    Here = c
                End If
            Next
            If Best < 0 Then Exit Sub 'No exit reachable: stay
            ' Doorway cells start at TD CellSize/2 = 0.25, so this holds only on a doorway.
            If Here.TD <= Zones.CellSize / 2 Then
                'On the doorway: go through the exit
                If Walked < Zones.CellSize Then Exit Sub
                Walked -= Zones.CellSize
                Dim Other As Zones = OtherZone(Best)
                If Other.isOutside Then
                    p_MoveTo(Other.Cells(0, 0))
                    Evacuated = True
                    EvacuationTime = t
                    Exit Sub
                End If
                Dim Free As List(Of ZoneCell) = Other.z_FreeCells()
                ' NearX and NearY are shared, so they are set just before the sort that puts the
                ' free cell nearest this exit first.
                ZoneCell.NearX = z.Exits(Best).X
                ZoneCell.NearY = z.Exits(Best).Y
                Free.Sort(AddressOf ZoneCell.SortNearest)
                p_MoveTo(Free(0))
            Else
                Here.NeighbouringCells.Sort(AddressOf Here.SortNeighboursByTD)
                Dim NextCell As ExitCell = Here.NeighbouringCells.Find(Function(n) n.TD > 0)
                ' Moving only to a strictly smaller TD means the loop always makes progress or
                ' stops.
                If NextCell Is Nothing OrElse NextCell.TD >= Here.TD Then Exit Sub
                ' Example: 0.5 m to a side neighbour and about 0.707 m to a diagonal one.
                Dim Cost As Single = CSng(Math.Sqrt((NextCell.X - Here.X) ^ 2 + (NextCell.Y - Here.Y) ^ 2))
                If Walked < Cost Then Exit Sub
                Walked -= Cost
                p_MoveTo(NextCell.myZoneCell)
            End If
        Loop
    End Sub
    Private Function OtherZone(ByVal k As Integer) As Zones
        Return Cell.ParentZone.Exits(k).Zones.Find(Function(z) z IsNot Cell.ParentZone)
    End Function
    Private Sub p_MoveTo(ByVal NewCell As ZoneCell)
        Cell.People.Remove(Me)
        NewCell.People.Add(Me)
        Cell = NewCell
    End Sub
End Class
