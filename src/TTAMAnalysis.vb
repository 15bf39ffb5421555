''' <summary>
''' Holds the state of one analysis: the options, a load flag, arrays of zones, areas, stairs,
''' lifts, ramps, HRRS, vents and exits, cost inputs and tenability results. Population data and
''' Outside are Shared, so every instance sees the same values and serialization leaves them out.
''' </summary>
<Serializable()> _
Public Class TTAMAnalysis
    Private Options As TTAMdataCls_00.cls_Options
    Public LoadedOK As Boolean
    Public Shared PopulationCount As Integer
    Public Shared People As New List(Of Person)
    Public Shared PersonAreaDensity As Single
    Public Shared CurrentWayPointDist As Single
    ''' <summary>
    ''' An upper bound of -1 means zero elements until the array is resized.
    ''' </summary>
    Public AllZones(-1) As Zones
    Public Shared Outside As Zones
    Public AllAreas(-1) As Areas
    Public AllStairs(-1) As Zones
    Public AllLifts(-1) As Zones
    Public AllRamps(-1) As Zones
    Public AllHRRs(-1) As HRRS
    Public AllVents(-1) As Vents
    Public AllExits(-1) As Exits
    Public Costs As TenabilityCosts
    Public Tenability As TenabilityData
    ''' <summary>
    ''' Seed 0 repeats the same sequence on every run. Because the field is NonSerialized, it is
    ''' Nothing after deserialization and must be reassigned before ZoneCell construction draws from
    ''' it.
    ''' </summary>
    <NonSerialized()> Public TTAM_rnd As New BuildingQRARandom.SharpNeatLib.Maths.FastRandom(0)
    Public Sub New(ByVal Options_ As TTAMdataCls_00.cls_Options)
        Options = Options_
    End Sub
    Public Property LoadedOK1() As Boolean
        Get
            Return LoadedOK
        End Get
        Set(ByVal Value As Boolean)
            LoadedOK = Value
        End Set
    End Property
    <Serializable()> Public Structure TenabilityData
        Dim NumLowVis As Integer
        Dim NumIncapacitated As Integer
        Dim NumFatal As Integer
        Dim EquivalentFatalities As Double
        Dim TotalCost As Double
    End Structure
    <Serializable()> Public Class TenabilityCosts
        Public CostFireUnitArea As Double
        Public CostSmokeUnitArea As Double
        Public BusinessInteruption As Double
    End Class
End Class
