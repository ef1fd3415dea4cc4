' Stand-in for the Chart control of System.Web.DataVisualization, a renderer that Mono lacks and no
' registry serves: only the members Default4 calls. It renders each series as a plain HTML table of
' its legend text and its x and y values.

Namespace System.Web.UI.DataVisualization.Charting

    Public Enum SeriesChartType
        Line
        Spline
    End Enum

    Public Class DataPointCollection
        Friend ReadOnly XValues As New List(Of Object)
        Friend ReadOnly YValues As New List(Of Object)

        Public Sub DataBindXY(xValue As IEnumerable, yValue As IEnumerable)
            XValues.Clear()
            YValues.Clear()
            XValues.AddRange(xValue.Cast(Of Object)())
            YValues.AddRange(yValue.Cast(Of Object)())
        End Sub
    End Class

    Public Class Series
        Public Property Name As String = ""
        Public Property ChartType As SeriesChartType
        Public Property LegendText As String = ""
        Public ReadOnly Property Points As New DataPointCollection
    End Class

    Public Class SeriesCollection
        Inherits Collection(Of Series)

        Default Public Overloads ReadOnly Property Item(name As String) As Series
            Get
                Return Me.First(Function(s) s.Name = name)
            End Get
        End Property
    End Class

    ' The series are declared by name in the markup, inside <Series>.
    <ParseChildren(True)>
    Public Class Chart
        Inherits System.Web.UI.WebControls.WebControl

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Series As New SeriesCollection

        Protected Overrides Sub Render(writer As HtmlTextWriter)
            writer.Write("<table id=""" & ClientID & """>")
            For Each s As Series In Series
                writer.Write("<tr><th>" & HttpUtility.HtmlEncode(s.LegendText) & "</th>")
                For i As Integer = 0 To s.Points.XValues.Count - 1
                    writer.Write("<td>" & HttpUtility.HtmlEncode(s.Points.XValues(i) & " " & s.Points.YValues(i)) & "</td>")
                Next
                writer.Write("</tr>")
            Next
            writer.Write("</table>")
        End Sub
    End Class

End Namespace
