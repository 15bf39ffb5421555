' Stand-in for the Direct3D renderer (Managed DirectX), which can't run here: it draws the
' building top-down with GDI+ into the picture box instead.
Namespace Global.ns_DirectXClassess
    Public Class DirectXClass
        Public SpinX, SpinY, ZoomZ, UpDown, LeftRight As Single
        Public Pause As Boolean
        Public device As Object = Nothing
        Public ShowAxis As Boolean
        Public ClipHeight As Single = Single.MaxValue 'Zones above this height (m) are not drawn
        Private Target As PictureBox
        Private TimeTrack As TrackBar
        Private LastZone As String = "(all zones)"

        Public Sub New(ByVal Target_ As PictureBox, ByVal TimeTrack_ As TrackBar)
            Target = Target_
            TimeTrack = TimeTrack_
            Render(LastZone, -1)
        End Sub
        ''' <summary>
        ''' The time bar gets one position per result step, then the picture is drawn again.
        ''' </summary>
        Public Sub OnResetDevice(ByVal sender As Object, ByVal e As EventArgs)
            Dim Steps As Integer = 0
            If TTAMdata_Result IsNot Nothing AndAlso TTAMdata_Result.AllZones.Length > 0 Then Steps = TTAMdata_Result.AllZones(0).PopulationResults.Count
            TimeTrack.Maximum = Math.Max(0, Steps - 1)
            Render(LastZone, -1)
        End Sub
        ''' <summary>
        ''' Draws ZoneName ("(all zones)" for every zone) at Frame, -1 meaning the time bar's value.
        ''' </summary>
        Public Sub Render(ByVal ZoneName As String, ByVal Frame As Integer)
            If Pause Then Exit Sub
            If ZoneName <> "" Then LastZone = ZoneName
            If Frame = -1 Then Frame = TimeTrack.Value
            Dim bmp As New Bitmap(Math.Max(1, Target.Width), Math.Max(1, Target.Height))
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                Dim Shown As New List(Of Zones)
                If TTAMdata_Result IsNot Nothing Then
                    Shown = Array.FindAll(TTAMdata_Result.AllZones, Function(z) Not z.isOutside And z.Z <= ClipHeight And (LastZone = "(all zones)" Or z.Name = LastZone)).ToList
                End If
                If Shown.Count > 0 Then
                    'Scale the zones' extent to the picture, north up
                    Dim X0 As Single = Shown.Min(Function(z) z.X), Y0 As Single = Shown.Min(Function(z) z.Y)
                    Dim X1 As Single = Shown.Max(Function(z) z.X + z.Length), Y1 As Single = Shown.Max(Function(z) z.Y + z.Width)
                    Dim Scale As Single = Math.Min((bmp.Width - 40) / (X1 - X0), (bmp.Height - 60) / (Y1 - Y0))
                    Dim P As Func(Of Single, Single, PointF) = Function(x, y) New PointF(20 + (x - X0) * Scale, 40 + (Y1 - y) * Scale)
                    Dim Box As Func(Of Single, Single, Single, Single, RectangleF) = Function(x, y, l, w) New RectangleF(P(x, y + w), New SizeF(l * Scale, w * Scale))
                    'An opening of width w centred at (x, y), drawn along the wall of zone z that it lies on
                    Dim Opening As Func(Of Zones, Single, Single, Single, RectangleF) = Function(z, x, y, w) _
                        If(z.z_OnXWall(x), Box(x - 0.1, y - w / 2, 0.2, w), Box(x - w / 2, y - 0.1, w, 0.2))
                    For Each z As Zones In Shown
                        For Each a As Areas In z.Areas
                            g.FillRectangle(Brushes.Gray, Box(a.X, a.Y, a.Length, a.Width))
                        Next
                        Dim r As RectangleF = Box(z.X, z.Y, z.Length, z.Width)
                        g.DrawRectangle(Pens.Black, r.X, r.Y, r.Width, r.Height)
                        For Each ex As Exits In z.Exits
                            g.FillRectangle(Brushes.Green, Opening(z, ex.X, ex.Y, ex.Width))
                        Next
                        For Each v As Vents In z.Vents
                            g.FillRectangle(Brushes.Blue, Opening(z, v.X, v.Y, v.Width))
                        Next
                        For Each h As HRRS In z.HRRs
                            g.FillEllipse(Brushes.Red, New RectangleF(P(h.X, h.Y) - New SizeF(8, 8), New SizeF(16, 16)))
                        Next
                        If z.Cells IsNot Nothing Then
                            For Each c As ZoneCell In z.Cells
                                For k As Integer = 0 To c.People.Count - 1
                                    g.FillEllipse(Brushes.Black, New RectangleF(P(c.X, c.Y) + New SizeF(3 * k - 3, -3), New SizeF(6, 6)))
                                Next
                            Next
                        End If
                        Dim Label As String = z.Name
                        If Frame < z.PopulationResults.Count Then Label &= ": " & z.PopulationResults(Frame) & " people, " & Format(z.HRRResults(Frame), "0") & " kW"
                        g.DrawString(Label, SystemFonts.DefaultFont, Brushes.Black, r.X + 2, r.Y + 2)
                    Next
                    If ShowAxis Then
                        g.DrawLine(Pens.Red, P(X0, Y0), P(X1, Y0))
                        g.DrawLine(Pens.Green, P(X0, Y0), P(X0, Y1))
                        g.DrawString("x", SystemFonts.DefaultFont, Brushes.Red, P(X1, Y0))
                        g.DrawString("y", SystemFonts.DefaultFont, Brushes.Green, P(X0, Y1))
                    End If
                End If
            End Using
            Target.Image = bmp
        End Sub
    End Class
End Namespace
