' Represents one grid cell of a zone: position, integer indices, parent zone, a random value drawn
' from the analysis generator, flags and per-cell averages, plus neighbour lists filled by other
' code. Only zone cells get a People list. SortNearest orders cells by distance from the shared
' point NearX, NearY, which must be set before sorting.
Imports TSEA.TTAMAnalysis
<Serializable()> _
Public Class ZoneCell
    Public X As Single
    Public Y As Single
    Public X_Int As Integer
    Public Y_Int As Integer
    Public ParentZone As Zones
    Public InMainLoop As Boolean
    Public People As List(Of Person)
    Public rndValue As Single
    Public IsNearExit As Boolean
    Public IsWall As Boolean
    Public RemoveEdge As Boolean
    Public AverageDirection As Single
    Public AverageSpeed As Single
    Public Density As Single
    Public AverageTD As Single
    Public AverageExitChoice As Single
    Public Sub New(ByVal newX As Single, ByVal newY As Single, ByVal newXInt As Single, ByVal newYInt As Single, ByVal isZone As Boolean, ByVal aZone As Zones, ByVal Options As TTAMdataCls_00.cls_Options, ByVal TTAMdata As TTAMAnalysis)
        With Me
            .ParentZone = aZone
            .rndValue = TTAMdata.TTAM_rnd.NextDouble
            .X = newX
            .X_Int = newXInt
            .Y = newY
            .Y_Int = newYInt
            ' For non-zone cells People stays Nothing, so code reading People.Count must only
            ' handle zone cells.
            If isZone = True Then .People = New List(Of Person)
        End With
    End Sub
    Public Enum CellSizeEnum
        Cell_01 = 0
        Cell_09 = 1
        Cell_25 = 2
    End Enum

    ''' <summary>
    ''' Uses the same convention as ExitCell.chkAngle: degrees measured from +Y toward +X.
    ''' </summary>
    Public Function chkAngle(aCell As ZoneCell) As Single
        chkAngle = Math.Atan2((aCell.X - X), (aCell.Y - Y)) / ((Math.PI) / 180)
    End Function
    Public NearCells As New List(Of ZoneCell)
    Public NeighbouringCells As New List(Of ZoneCell)
    Private Shared Function RemoveEdgeCells(ByVal aCell As ZoneCell) As Boolean
        If aCell.RemoveEdge = True Then Return True
        Return False
    End Function
    Public Function RemoveEmptyNeighbours(ByVal aCell As ZoneCell) As Boolean
        If aCell Is Nothing Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Adds only direct neighbours that are not already present, with no recursion.
    ''' </summary>
    Public Sub AddNearNeighbours(ByRef CurrentNearCells As List(Of ZoneCell))
        For Each aCell As ZoneCell In NeighbouringCells
            If CurrentNearCells.Contains(aCell) = False Then
                CurrentNearCells.Add(aCell)
            End If
        Next
    End Sub
#Region "NEAREST"
    ''' <summary>
    ''' Shared reference point for SortNearest, so two sorts around different points cannot run at
    ''' once.
    ''' </summary>
    Public Shared NearX As Integer
    Public Shared NearY As Integer
    Public Shared Function SortNearest(ByVal A As ZoneCell, ByVal B As ZoneCell) As Integer
        ' For example, with NearX 0 and NearY 0, a cell at (3, 4) has distance 5 and sorts before
        ' a cell at (6, 0).
        Dim aDist As Single = (((A.X - NearX) ^ 2 + (A.Y - NearY) ^ 2) ^ (1 / 2))
        Dim bDist As Single = (((B.X - NearX) ^ 2 + (B.Y - NearY) ^ 2) ^ (1 / 2))
        If aDist = bDist Then
            Return 0
        ElseIf aDist > bDist Then
            Return 1
        ElseIf aDist < bDist Then
            Return -1
        End If
    End Function
#End Region
End Class
