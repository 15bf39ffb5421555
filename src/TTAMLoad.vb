' Turns text lines of <KEY=VALUE,...> entries into a TTAMAnalysis holding zones, obstructions,
' exits, vents and fires, and stops at the first fault. After a clean parse, each exit's
' availability is drawn from a FastRandom seeded by Iteration, and a shared Outside zone is
' appended last. InitializeZones reads TTAMdata_Result rather than Load_Data's return value, so
' the loaded analysis must be assigned there first. Load_Data resets the shared
' TTAMAnalysis.People and PopulationCount, and the cell step of InitializeZones fills them again.
Imports System.Globalization

Public Module TTAMLoad
    ''' <summary>
    ''' The building last rendered, run or loaded; the picture and the graph show it.
    ''' </summary>
    Public TTAMdata_Result As TTAMAnalysis

    ''' <summary>
    ''' Reads one entry a line, as &lt;TYPE=ZONE,NAME=Hall,L=10,W=6,O=0 0 0&gt;. Only the first "&lt;"
    ''' ... "&gt;" of a line counts. LoadedOK1 is False on the first fault, which ShowErrors reports.
    ''' </summary>
    Public Function Load_Data(ByVal Options As TTAMdataCls_00.cls_Options, ByVal Lines() As String, ByVal ShowErrors As Boolean, ByVal Iteration As Integer) As TTAMAnalysis
        Dim TTAMdata As New TTAMAnalysis(Options)
        Dim Zs As New List(Of Zones), As_ As New List(Of Areas), Es As New List(Of Exits), Vs As New List(Of Vents), Hs As New List(Of HRRS)
        Dim Fault As String = ""
        Dim n As Integer
        ' These are reset before parsing, so even a failed load leaves no people from an earlier
        ' building.
        TTAMAnalysis.People.Clear()
        TTAMAnalysis.PopulationCount = 0
        For n = 0 To UBound(Lines)
            Dim s As String = Lines(n)
            ' InStr is 1-based and gives 0 when absent, so a line with no "<", no ">", or ">"
            ' first is skipped. For example, "a > b <c>" has "<" at 7 and ">" at 3, so the whole
            ' line is skipped.
            If Not ((InStr(s, "<") < InStr(s, ">")) And (InStr(s, "<") <> 0)) Then Continue For
            s = Mid(s, InStr(s, "<") + 1, InStr(s, ">") - InStr(s, "<") - 1)
            Dim Keys As New Dictionary(Of String, String)
            For Each Pair As String In Split(s, ",")
                ' Values cannot hold "," or "=": in "A=B=C" only "B" is kept.
                Dim kv() As String = Split(Pair, "=")
                ' A trailing comma gives an empty pair and so the fault "'' has no '='".
                If UBound(kv) < 1 Then
                    Fault = "'" & Trim(Pair) & "' has no '='"
                    Exit For
                End If
                ' Keys are trimmed and upper-cased, so "name" and "NAME" are one key and the later
                ' one wins; values keep their case.
                Keys(UCase(Trim(kv(0)))) = Trim(kv(1))
            Next
            ' The Exit For above only left the pair loop; this leaves the line loop with n still
            ' on the faulty line for the message.
            If Fault <> "" Then Exit For
            Dim Allowed As String
            ' A missing TYPE reads as "" and falls into Case Else, whose Exit For leaves the line
            ' loop.
            Select Case Value(Keys, "", "TYPE").ToUpper
                Case "ZONE"
                    Allowed = "NAME N LENGTH L WIDTH W HEIGHT H ORIGIN O POPULATION P DENSITY DEN PREMOVEMENTTIME PRE WALKINGSPEED"
                Case "AREA"
                    Allowed = "NAME N ORIGIN O LENGTH L WIDTH W"
                Case "EXIT"
                    Allowed = "NAME N ORIGIN O WIDTH W EXIT_WIDTH AVAILABLE A"
                Case "VENT"
                    Allowed = "NAME N ORIGIN O WIDTH W HEIGHT H"
                Case "HRR"
                    Allowed = "NAME N ORIGIN O HRR Q ALPHA"
                Case Else
                    Fault = "unknown TYPE '" & Value(Keys, "", "TYPE") & "'"
                    Exit For
            End Select
            For Each k As String In Keys.Keys
                ' Keys("TYPE") is the type as written. All keys are checked, and the message names
                ' the last unknown one: TYPE=AREA,HEIGHT=2 gives "TYPE=AREA does not take HEIGHT".
                If k <> "TYPE" And Array.IndexOf(Split(Allowed), k) < 0 Then Fault = "TYPE=" & Keys("TYPE") & " does not take " & k
            Next
            If Fault <> "" Then Exit For
            ' A bad origin sets Fault, but the entry is still built. The check after the Select
            ' then stops the loop, and the early return drops every list.
            Dim O() As Single = Origin(Keys, Fault)
            Dim Name As String = Value(Keys, "", "NAME", "N")
            Select Case Keys("TYPE").ToUpper
                Case "ZONE"
                    ' Unset keys fall back to 0, except HEIGHT (3) and WALKINGSPEED (1.2). CInt
                    ' rounds half to even, so P=2.5 gives 2 people.
                    Dim z As New Zones(Options, TTAMdata) With {.Name = Name, .X = O(0), .Y = O(1), .Z = O(2), _
                        .Length = Num(Keys, 0, Fault, "LENGTH", "L"), .Width = Num(Keys, 0, Fault, "WIDTH", "W"), .Height = Num(Keys, 3, Fault, "HEIGHT", "H"), _
                        .Population = CInt(Num(Keys, 0, Fault, "POPULATION", "P")), .Density = Num(Keys, 0, Fault, "DENSITY", "DEN"), _
                        .PreMovementTime = Num(Keys, 0, Fault, "PREMOVEMENTTIME", "PRE"), .WalkingSpeed = Num(Keys, 1.2, Fault, "WALKINGSPEED")}
                    ' LENGTH and WIDTH default to 0, so this check makes both required for a zone.
                    If Fault = "" And (z.Length < 1 Or z.Width < 1) Then Fault = "zone " & Name & " is under 1 m long or wide"
                    Zs.Add(z)
                Case "AREA"
                    As_.Add(New Areas With {.Name = Name, .X = O(0), .Y = O(1), .Z = O(2), .Length = Num(Keys, 0, Fault, "LENGTH", "L"), .Width = Num(Keys, 0, Fault, "WIDTH", "W")})
                Case "EXIT"
                    ' Width comes from WIDTH, W or EXIT_WIDTH, whichever is found first, and
                    ' defaults to 1. Available is the chance the exit is open and also defaults to
                    ' 1.
                    Es.Add(New Exits With {.Name = Name, .X = O(0), .Y = O(1), .Z = O(2), .Width = Num(Keys, 1, Fault, "WIDTH", "W", "EXIT_WIDTH"), .Available = Num(Keys, 1, Fault, "AVAILABLE", "A")})
                Case "VENT"
                    Vs.Add(New Vents With {.Name = Name, .X = O(0), .Y = O(1), .Z = O(2), .Width = Num(Keys, 0, Fault, "WIDTH", "W"), .Height = Num(Keys, 0, Fault, "HEIGHT", "H")})
                Case "HRR"
                    ' With the defaults, the fire reaches 1000 kW at t = sqrt(1000 / 0.047), about
                    ' 146 s.
                    Hs.Add(New HRRS With {.Name = Name, .X = O(0), .Y = O(1), .Z = O(2), .HRR = Num(Keys, 1000, Fault, "HRR", "Q"), .Alpha = Num(Keys, 0.047, Fault, "ALPHA")})
            End Select
            If Fault <> "" Then Exit For
        Next
        If Fault = "" And Zs.Count + As_.Count + Es.Count + Vs.Count + Hs.Count = 0 Then Fault = "no entry found"
        If Fault <> "" Then
            If ShowErrors Then MsgBox("Line " & (n + 1) & ": " & Fault, MsgBoxStyle.Exclamation)
            ' On this path the All arrays stay unset and LoadedOK1 is not set to True.
            Return TTAMdata
        End If

        ' The same Iteration gives the same draws, taken in file order of the exits. NextDouble is
        ' always below 1, so Available 1 always opens an exit and Available 0 never does.
        Dim rnd As New BuildingQRARandom.SharpNeatLib.Maths.FastRandom(Iteration)
        For Each ex As Exits In Es
            ex.IsAvailable = rnd.NextDouble() < ex.Available
        Next
        ' Outside keeps zero size and height, so z_Contains holds for no point and it takes no
        ' obstruction or fire. It is the last entry of AllZones.
        TTAMAnalysis.Outside = New Zones(Options, TTAMdata) With {.Name = "Outside", .isOutside = True}
        Zs.Add(TTAMAnalysis.Outside)
        With TTAMdata
            .AllZones = Zs.ToArray
            .AllAreas = As_.ToArray
            .AllExits = Es.ToArray
            .AllVents = Vs.ToArray
            .AllHRRs = Hs.ToArray
            .LoadedOK1 = True
        End With
        Return TTAMdata
    End Function
    ''' <summary>
    ''' Sets up every zone of TTAMdata_Result as Render and Run need it.
    ''' </summary>
    Public Sub InitializeZones()

        Dim z As Zones

        'Set all areas 
        For Each z In TTAMdata_Result.AllZones
            ' Areas and fires come first because the mesh marks walls from each zone's Areas, and
            ' the cell step needs AvailableArea.
            z.z_InitializeArea(TTAMdata_Result.AllAreas)
            z.z_InitializeHRR(TTAMdata_Result.AllHRRs, TTAMdata_Result)
        Next

        'Set all zone-mesh
        For Each z In TTAMdata_Result.AllZones
            ' The outside gets no mesh here; it gets its single cell in z_InitializeCells. The
            ' next loop must run after this one, because exit grids are built over each zone's
            ' Cells. Each vent and exit also joins the Zones list of every zone that takes it.
            If z.isOutside = False Then
                'First set mesh
                z.z_InitiliseZoneMesh(TTAMdata_Result.AllAreas, TTAMdata_Result.AllZones)
            End If
        Next

        'Set all vents
        For Each z In TTAMdata_Result.AllZones

            'Set all vents
            z.z_InitializeVents(TTAMdata_Result.AllVents, TTAMdata_Result.AllZones, TTAMdata_Result)

            'Set all exits
            z.z_InitializeExits(TTAMdata_Result.AllExits, TTAMdata_Result.AllZones, TTAMdata_Result.AllAreas, True, TTAMdata_Result)

            'Set all cells
            z.z_InitializeCells(True, TTAMdata_Result) 'Note: This has to come after area is set so we can calculate avalible areas.

        Next

    End Sub
    ''' <summary>
    ''' The value of the first of Names given, else Default_.
    ''' </summary>
    Private Function Value(ByVal Keys As Dictionary(Of String, String), ByVal Default_ As String, ByVal ParamArray Names() As String) As String
        For Each k As String In Names
            If Keys.ContainsKey(k) Then Return Keys(k)
        Next
        Return Default_
    End Function
    ''' <summary>
    ''' A number written with "." whatever the culture; one that does not parse sets Fault.
    ''' </summary>
    Private Function Num(ByVal Keys As Dictionary(Of String, String), ByVal Default_ As Single, ByRef Fault As String, ByVal ParamArray Names() As String) As Single
        ' Using Nothing as the default tells an absent key from an empty one: "L=" gives "", which
        ' fails to parse and sets Fault.
        Dim s As String = Value(Keys, Nothing, Names)
        If s Is Nothing Then Return Default_
        ' Num, the function's own result, receives the parsed value and stays 0 on failure. Only
        ' the first fault of a load is kept. NumberStyles.Float reads "1.5e2" as 150.
        If Not Single.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, Num) And Fault = "" Then Fault = "'" & s & "' is not a number for " & Names(0)
    End Function
    ''' <summary>
    ''' ORIGIN as "x y z" in metres.
    ''' </summary>
    Private Function Origin(ByVal Keys As Dictionary(Of String, String), ByRef Fault As String) As Single()
        ' Empty parts are dropped, so "1  2 3" is read. A missing ORIGIN gives 0 0 0.
        Dim xyz() As String = Value(Keys, "0 0 0", "ORIGIN", "O").Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim O(2) As Single
        For i As Integer = 0 To 2
            ' A count other than three, e.g. "1 2", sets Fault and replaces any earlier message.
            If xyz.Length <> 3 OrElse Not Single.TryParse(xyz(i), NumberStyles.Float, CultureInfo.InvariantCulture, O(i)) Then Fault = "'" & Join(xyz) & "' is not an origin x y z"
        Next
        Return O
    End Function
End Module
