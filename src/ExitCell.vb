''' <summary>
''' Represents one cell of an exit grid: float position, integer indices, the ZoneCell it sits on, a
''' random value, and flags and directions set by other code. AddCellNeighbours_2 links each
''' non-null cell of a 2D array to its eight surrounding cells and then drops null and blocked ones,
''' so Blocked must already be set on every cell. AddNearNeighbours walks those links from a start
''' cell and collects nearby cells with a similar TD, so TD must be assigned first. The Sort
''' functions are ascending comparers for List.Sort.
''' </summary>
<Serializable()> _
Public Class ExitCell
    Public Direction As Single
    Public AverageDirection As Single
    Public DirectionSet As Boolean
    Public X As Single
    Public Y As Single
    Public X_Int As Integer
    Public Y_Int As Integer
    Public myZoneCell As ZoneCell
    Public rndValue As Single
    Public RemoveEdge As Boolean
    Public RemoveClose As Boolean
    Public Blocked As Boolean
    Public DirectionChosenLst As New List(Of Single)
    Public DirectionChosen As Single
    ''' <summary>
    ''' X_Int and Y_Int are Integer fields filled from Single parameters, so the implicit conversion
    ''' rounds to the nearest integer with halves to even. rndValue holds the generator's next
    ''' double narrowed to Single.
    ''' </summary>
    Public Sub New(ByVal newX As Single, ByVal newY As Single, ByVal newXInt As Single, ByVal newYInt As Single, ByVal newZoneCell As ZoneCell, ByVal rnd As BuildingQRARandom.SharpNeatLib.Maths.FastRandom, ByVal Options As TTAMdataCls_00.cls_Options)
        With Me
            .myZoneCell = newZoneCell
            .X = newX
            .X_Int = newXInt
            .Y = newY
            .Y_Int = newYInt
            .rndValue = rnd.NextDouble
        End With
    End Sub
    Public NeighbouringCells As New List(Of ExitCell)
    ''' <summary>
    ''' Each dimension of Cells needs at least two entries, because the corner and edge branches
    ''' read row or column 1 directly. Corner cells get three candidates, other border cells five
    ''' and interior cells eight.
    ''' </summary>
    Public Shared Sub AddCellNeighbours_2(ByVal Cells(,) As ExitCell, ByVal FewNeighbourCells As List(Of ExitCell))
        For I As Integer = 0 To UBound(Cells, 1)
            For J As Integer = 0 To UBound(Cells, 2)
                If Not Cells(I, J) Is Nothing Then
                    If I = 0 And J = 0 Then
                        Cells(I, J).NeighbouringCells.Add(Cells(0, 1))
                        Cells(I, J).NeighbouringCells.Add(Cells(1, 1))
                        Cells(I, J).NeighbouringCells.Add(Cells(1, 0))
                    ElseIf I = 0 And J = UBound(Cells, 2) Then
                        Cells(I, J).NeighbouringCells.Add(Cells(1, J))
                        Cells(I, J).NeighbouringCells.Add(Cells(1, J - 1))
                        Cells(I, J).NeighbouringCells.Add(Cells(0, J - 1))
                    ElseIf I = UBound(Cells, 1) And J = 0 Then
                        Cells(I, J).NeighbouringCells.Add(Cells(I - 1, 0))
                        Cells(I, J).NeighbouringCells.Add(Cells(I - 1, 1))
                        Cells(I, J).NeighbouringCells.Add(Cells(I, 1))
                    ElseIf I = UBound(Cells, 1) And J = UBound(Cells, 2) Then
                        Cells(I, J).NeighbouringCells.Add(Cells(I - 1, J))
                        Cells(I, J).NeighbouringCells.Add(Cells(I - 1, J - 1))
                        Cells(I, J).NeighbouringCells.Add(Cells(I, J - 1))
                    ElseIf I = 0 Then
                        Cells(I, J).NeighbouringCells.Add(Cells(0, J - 1))
                        Cells(I, J).NeighbouringCells.Add(Cells(1, J - 1))
                        Cells(I, J).NeighbouringCells.Add(Cells(1, J))
                        Cells(I, J).NeighbouringCells.Add(Cells(1, J + 1))
                        Cells(I, J).NeighbouringCells.Add(Cells(0, J + 1))
                    ElseIf I = UBound(Cells, 1) Then
                        Cells(I, J).NeighbouringCells.Add(Cells(I, J - 1))
                        Cells(I, J).NeighbouringCells.Add(Cells(I - 1, J - 1))
                        Cells(I, J).NeighbouringCells.Add(Cells(I - 1, J))
                        Cells(I, J).NeighbouringCells.Add(Cells(I - 1, J + 1))
                        Cells(I, J).NeighbouringCells.Add(Cells(I, J + 1))
                    ElseIf J = 0 Then
                        Cells(I, J).NeighbouringCells.Add(Cells(I - 1, 0))
                        Cells(I, J).NeighbouringCells.Add(Cells(I - 1, 1))
                        Cells(I, J).NeighbouringCells.Add(Cells(I, 1))
                        Cells(I, J).NeighbouringCells.Add(Cells(I + 1, 1))
                        Cells(I, J).NeighbouringCells.Add(Cells(I + 1, 0))
                    ElseIf J = UBound(Cells, 2) Then
                        Cells(I, J).NeighbouringCells.Add(Cells(I - 1, J))
                        Cells(I, J).NeighbouringCells.Add(Cells(I - 1, J - 1))
                        Cells(I, J).NeighbouringCells.Add(Cells(I, J - 1))
                        Cells(I, J).NeighbouringCells.Add(Cells(I + 1, J - 1))
                        Cells(I, J).NeighbouringCells.Add(Cells(I + 1, J))
                    Else
                        Cells(I, J).NeighbouringCells.Add(Cells(I, J + 1))
                        Cells(I, J).NeighbouringCells.Add(Cells(I + 1, J + 1))
                        Cells(I, J).NeighbouringCells.Add(Cells(I + 1, J))
                        Cells(I, J).NeighbouringCells.Add(Cells(I + 1, J - 1))
                        Cells(I, J).NeighbouringCells.Add(Cells(I, J - 1))
                        Cells(I, J).NeighbouringCells.Add(Cells(I - 1, J - 1))
                        Cells(I, J).NeighbouringCells.Add(Cells(I - 1, J))
                        Cells(I, J).NeighbouringCells.Add(Cells(I - 1, J + 1))
                    End If
                    ' Null entries are removed before blocked ones because RemoveBlockedNeighbours
                    ' reads Blocked and would throw on Nothing.
                    Cells(I, J).NeighbouringCells.RemoveAll(AddressOf RemoveEmptyNeighbours)
                    Cells(I, J).NeighbouringCells.RemoveAll(AddressOf RemoveBlockedNeighbours)
                    ' Every border cell ends with at most five neighbours and is always collected.
                    ' An interior cell is collected only if a neighbour was null or blocked; for
                    ' example, one blocked neighbour leaves it with 7.
                    If Cells(I, J).NeighbouringCells.Count < 8 Then FewNeighbourCells.Add(Cells(I, J))
                End If
            Next
        Next
    End Sub
    Public Shared Function RemoveEmptyNeighbours(ByVal aCell As ExitCell) As Boolean
        If aCell Is Nothing Then Return True
        Return False
    End Function
    Public Shared Function RemoveBlockedNeighbours(ByVal aCell As ExitCell) As Boolean
        If aCell.Blocked = True Then Return True
        Return False
    End Function

    Public ExitTowardsCells As New List(Of ExitCell)
    Public Parent As ExitCell
    Public TD As Single   'TD of the cell
    ''' <summary>
    ''' Depth-first walk outward from this cell's neighbours. Counter is ByRef and shared across the
    ''' whole recursion, so it counts calls rather than depth, and the caller must reset it before
    ''' each search. A cell is taken if it is new, strictly within MaxDistance of aCell_org, has a
    ''' non-zero TD below the origin's TD plus 1.5, and is not the origin. With an origin TD of 10,
    ''' a cell with TD 11.4 is taken but 11.5 is not.
    ''' </summary>
    Public Sub AddNearNeighbours(ByRef CurrentNearCells As List(Of ExitCell), ByVal aCell_org As ExitCell, ByVal MaxDistance As Single, ByRef Counter As Integer)
        Counter += 1
        If Counter > 30 Then Exit Sub
        For Each aCell As ExitCell In NeighbouringCells
            If CurrentNearCells.Contains(aCell) = False AndAlso _
             Distance(aCell_org.X, aCell.X, aCell_org.Y, aCell.Y) < MaxDistance AndAlso _
             aCell.TD < aCell_org.TD + 1.5 AndAlso _
             aCell.TD <> 0 AndAlso _
             aCell Is aCell_org = False Then
                CurrentNearCells.Add(aCell)
                aCell.AddNearNeighbours(CurrentNearCells, aCell_org, MaxDistance, Counter)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Arguments are ordered X0, X1, Y0, Y1 rather than point by point, and the call above passes
    ''' them in that order.
    ''' </summary>
    Private Function Distance(ByVal X0 As Single, _
                              ByVal X1 As Single, _
                              ByVal Y0 As Single, _
                              ByVal Y1 As Single) As Single
        Distance = (((X0 - X1) ^ 2 + (Y0 - Y1) ^ 2) ^ (1 / 2))
    End Function
    ''' <summary>
    ''' Atan2 receives the X difference first, so the result is a bearing in degrees measured from
    ''' +Y toward +X, in the range -180 to 180: a cell directly along +X gives 90, and one along +Y
    ''' gives 0.
    ''' </summary>
    Public Function chkAngle(aCell As ExitCell) As Single
        chkAngle = Math.Atan2((aCell.X - X), (aCell.Y - Y)) / ((Math.PI) / 180)
    End Function

    ''' <summary>
    ''' Sorts by ascending TD. If either TD is NaN, no branch matches and the function returns 0.
    ''' </summary>
    Public Function SortNeighboursByTD(ByVal X As ExitCell, ByVal Y As ExitCell) As Integer
        If Y.TD = X.TD Then
            Return 0
        ElseIf Y.TD < X.TD Then
            Return 1
        ElseIf Y.TD > X.TD Then
            Return -1
        End If
    End Function
    ''' <summary>
    ''' Sorts by ascending people count. Both cells need a myZoneCell with a People list, and
    ''' ZoneCell creates that list only for zone cells.
    ''' </summary>
    Public Function SortNeighboursByPopulation(ByVal X As ExitCell, ByVal Y As ExitCell) As Integer
        If Y.myZoneCell.People.Count = X.myZoneCell.People.Count Then
            Return 0
        ElseIf Y.myZoneCell.People.Count < X.myZoneCell.People.Count Then
            Return 1
        ElseIf Y.myZoneCell.People.Count > X.myZoneCell.People.Count Then
            Return -1
        End If
    End Function
    ''' <summary>
    ''' Sorts by ascending rndValue, an order fixed when each cell is constructed.
    ''' </summary>
    Public Function SortNeighboursByRnd(ByVal X As ExitCell, ByVal Y As ExitCell) As Integer
        If Y.rndValue = X.rndValue Then
            Return 0
        ElseIf Y.rndValue < X.rndValue Then
            Return 1
        ElseIf Y.rndValue > X.rndValue Then
            Return -1
        End If
    End Function

End Class
