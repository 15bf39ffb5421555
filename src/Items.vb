''' <summary>
''' An obstruction: its cells are walls and its floor is not available.
''' </summary>
<Serializable()> _
Public Class Areas
    Public Name As String
    Public X, Y, Z, Length, Width As Single
End Class
''' <summary>
''' A door between the zones in Zones (the outside among them for a way out).
''' </summary>
<Serializable()> _
Public Class Exits
    Public Name As String
    Public X, Y, Z, Width, Available As Single
    Public IsAvailable As Boolean
    Public Zones As New List(Of Zones)
End Class
<Serializable()> _
Public Class Vents
    Public Name As String
    Public X, Y, Z, Width, Height As Single
    Public Zones As New List(Of Zones)
End Class
''' <summary>
''' A t-squared fire up to its peak HRR (kW).
''' </summary>
<Serializable()> _
Public Class HRRS
    Public Name As String
    Public X, Y, Z, HRR, Alpha As Single
    Public Function HRR_t(ByVal t As Single) As Single
        Return Math.Min(Alpha * t ^ 2, HRR)
    End Function
End Class
