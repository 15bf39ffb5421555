Imports Microsoft.Office.Interop.Owc11

Namespace Global.ns_ResultsProcess
    Public Module ExternalMethods
        ''' <summary>
        ''' Fills the value and zone lists when they do not match the result, then plots the chosen
        ''' value of the chosen zone (every zone for "(all zones)") against time.
        ''' </summary>
        Public Sub frmG_Graph_Load(ByVal Chart As AxMicrosoft.Office.Interop.Owc11.AxChartSpace, ByVal cmbZones As ComboBox, ByVal cmbValues As ComboBox, ByVal Options As TTAMdataCls_00.cls_Options, ByVal Result As TTAMAnalysis)
            If Result Is Nothing Then Exit Sub
            If cmbValues.Items.Count = 0 Then
                cmbValues.Items.AddRange(New Object() {"Population", "HRR"})
                cmbValues.SelectedIndex = 0
            End If
            ' The list holds "(all zones)" plus one entry per zone, so a different count means it
            ' is rebuilt and the choice goes back to index 0, all zones.
            If cmbZones.Items.Count <> Result.AllZones.Length + 1 Then
                cmbZones.Items.Clear()
                cmbZones.Items.Add("(all zones)")
                For Each z As Zones In Result.AllZones
                    cmbZones.Items.Add(z.Name)
                Next
                cmbZones.SelectedIndex = 0
            End If
            ' Every call clears the chart space and builds one new chart, so repeated calls from
            ' the combo handlers replace the series rather than adding to them.
            Chart.Clear()
            Dim aChart As ChChart = Chart.Charts.Add()
            For Each z As Zones In Result.AllZones
                ' With "(all zones)" each zone in AllZones gets its own series, the outside zone
                ' that Load_Data adds among them.
                If cmbZones.SelectedItem = "(all zones)" Or cmbZones.SelectedItem = z.Name Then
                    Dim Values As IList = z.PopulationResults
                    If cmbValues.SelectedItem = "HRR" Then Values = z.HRRResults
                    ' There is one category per recorded value. An empty list gives Times(-1), an
                    ' empty array, and the series has no points.
                    Dim Times(Values.Count - 1) As Object
                    For k As Integer = 0 To Values.Count - 1
                        ' Example: with TimeStepSmk 0.5, three values are plotted at 0, 0.5 and 1
                        ' s.
                        Times(k) = k * Options.Analysis.TimeStepSmk
                    Next
                    With aChart.SeriesCollection.Add()
                        .Caption = z.Name
                        .SetData(ChartDimensionsEnum.chDimCategories, ChartSpecialDataSourcesEnum.chDataLiteral, Times)
                        .SetData(ChartDimensionsEnum.chDimValues, ChartSpecialDataSourcesEnum.chDataLiteral, Values)
                    End With
                End If
            Next
        End Sub
    End Module
End Namespace
