' Stand-in for the chart control (System.Windows.Forms.DataVisualization.Charting), which Mono ships
' only as a shell. Plain: the members the plug-in calls, a serializer of the chart's state as XML,
' and painting of the title and each X's columns, series that share a StackedGroupName stacked.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Xml

Namespace System.Windows.Forms.DataVisualization.Charting
    Public Enum ChartDashStyle
        NotSet
        Solid
    End Enum

    Public Enum SeriesChartType
        Column
        StackedColumn
    End Enum

    Public Class Chart
        Inherits Control
        Implements ISupportInitialize

        ''' <summary>
        ''' These are plain collections with no lookup by name, unlike the library's named
        ''' collections, which can be indexed as Series("name").
        ''' </summary>
        Public ReadOnly Property ChartAreas As New Collection(Of ChartArea)
        Public ReadOnly Property Legends As New Collection(Of Legend)
        Public ReadOnly Property Series As New Collection(Of Series)
        Public ReadOnly Property Titles As New Collection(Of Title)
        ''' <summary>
        ''' The border properties are stored but never painted, whereas the library's chart draws
        ''' its border line.
        ''' </summary>
        Public Property BorderlineColor As Color
        Public Property BorderlineDashStyle As ChartDashStyle
        Public Property BorderlineWidth As Integer = 1
        Public ReadOnly Property Serializer As ChartSerializer

        ''' <summary>
        ''' The palette is fixed at six colours here. The library's chart picks its colours through
        ''' a selectable Palette property.
        ''' </summary>
        Private Shared ReadOnly aPalette As Color() = {Color.SteelBlue, Color.Orange, Color.SeaGreen, Color.IndianRed, Color.MediumPurple, Color.Goldenrod}

        Public Sub New()
            Serializer = New ChartSerializer(Me)
            SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.White
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>Gives each series without a colour the palette colour it would be painted in.</summary>
        Public Sub ApplyPaletteColors()
            For Each oSeries In Series
                oSeries.Color = PaintedColour(oSeries)
            Next
        End Sub

        Private Function PaintedColour(oSeries As Series) As Color
            Return If(oSeries.Color.IsEmpty, aPalette(Series.IndexOf(oSeries) Mod aPalette.Length), oSeries.Color)
        End Function

        ''' <summary>
        ''' Only titles and columns are drawn here: no axes, labels, legends or borders. Every
        ''' series is a column whatever its ChartType, and IsStartedFromZero is ignored.
        ''' </summary>
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim iTop = 0
            For Each oTitle In Titles
                e.Graphics.DrawString(oTitle.Text, If(oTitle.Font, Font), Brushes.Black, 4, iTop)
                iTop += 20
            Next
            Dim aPoints = Series.SelectMany(Function(s) s.Points.Select(Function(p) New With {.Series = s, .Point = p})).ToList
            If aPoints.Count = 0 Then Return
            ' Series that share a StackedGroupName are stacked here even when their ChartType is
            ' Column. The library applies StackedGroupName only to stacked chart types.
            Dim aGroups = Series.Select(Function(s) If(s.GetCustomProperty("StackedGroupName"), s.Name)).Distinct.ToList
            Dim fGroup = Function(s As Series) aGroups.IndexOf(If(s.GetCustomProperty("StackedGroupName"), s.Name))
            Dim oAxis = If(ChartAreas.FirstOrDefault, New ChartArea).AxisX
            Dim dMin = If(Double.IsNaN(oAxis.Minimum), aPoints.Min(Function(o) o.Point.XValue) - 1, oAxis.Minimum)
            Dim dMax = If(Double.IsNaN(oAxis.Maximum), aPoints.Max(Function(o) o.Point.XValue) + 1, oAxis.Maximum)
            Dim dStacked As New Dictionary(Of String, Double)
            Dim aBars = aPoints.Select(Function(o)
                                           Dim sKey = o.Point.XValue & "|" & fGroup(o.Series)
                                           Dim dBase = If(dStacked.ContainsKey(sKey), dStacked(sKey), 0)
                                           ' Negative Y values are drawn as zero height here,
                                           ' while the library draws them below the axis.
                                           dStacked(sKey) = dBase + Math.Max(o.Point.YValues(0), 0)
                                           Return New With {o.Series, o.Point, .Base = dBase, .Top = dStacked(sKey)}
                                       End Function).ToList
            Dim dTop = dStacked.Values.Max
            If dTop <= 0 OrElse dMax <= dMin Then Return
            Dim oArea As New RectangleF(10, iTop + 10, Width - 20, Height - iTop - 20)
            Dim dSlot = oArea.Width / (dMax - dMin), dBar = dSlot * 0.8 / aGroups.Count
            For Each o In aBars
                Dim sngX = CSng(oArea.Left + (o.Point.XValue - dMin) * dSlot - dSlot * 0.4 + fGroup(o.Series) * dBar)
                Using oBrush As New SolidBrush(PaintedColour(o.Series))
                    e.Graphics.FillRectangle(oBrush, sngX, CSng(oArea.Bottom - o.Top / dTop * oArea.Height), CSng(dBar), CSng((o.Top - o.Base) / dTop * oArea.Height))
                End Using
            Next
        End Sub
    End Class

    Public Class ChartArea
        Public Property Name As String = ""
        Public ReadOnly Property AxisX As New Axis
    End Class

    Public Class Axis
        Public Property Minimum As Double = Double.NaN
        Public Property Maximum As Double = Double.NaN
        Public Property IsStartedFromZero As Boolean = True
    End Class

    Public Class Legend
        Public Property Name As String = ""
    End Class

    Public Class Title
        Public Property Name As String = ""
        Public Property Text As String = ""
        Public Property Font As Font
    End Class

    Public Class Series
        Public Property Name As String = ""
        Public Property ChartArea As String = ""
        Public Property Legend As String = ""
        Public Property ChartType As SeriesChartType
        Public Property Color As Color
        Public Property LegendText As String = ""
        Public Property IsVisibleInLegend As Boolean = True
        Public Property AxisLabel As String = ""
        Public ReadOnly Property Points As New Collection(Of DataPoint)
        Friend ReadOnly CustomProperties As New Dictionary(Of String, String)

        Public Sub SetCustomProperty(sName As String, sValue As String)
            CustomProperties(sName) = sValue
        End Sub

        Public Function GetCustomProperty(sName As String) As String
            Return If(CustomProperties.ContainsKey(sName), CustomProperties(sName), Nothing)
        End Function
    End Class

    Public Class DataPoint
        Public Property XValue As Double
        Public Property YValues As Double() = {0}
        Public Property AxisLabel As String = ""

        Public Sub New()
        End Sub

        Public Sub New(dX As Double, dY As Double)
            XValue = dX
            YValues = {dY}
        End Sub
    End Class

    ''' <summary>Saves the chart's areas, legends, titles and series as XML, and loads them back.</summary>
    Public Class ChartSerializer
        Private ReadOnly oChart As Chart

        Friend Sub New(oOwner As Chart)
            oChart = oOwner
        End Sub

        Public Sub Save(oStream As Stream)
            Dim xeChart As New XElement("Chart",
                oChart.ChartAreas.Select(Function(a) ToXml("ChartArea", a, ToXml("AxisX", a.AxisX))),
                oChart.Legends.Select(Function(l) ToXml("Legend", l)),
                oChart.Titles.Select(Function(t) ToXml("Title", t)),
                oChart.Series.Select(Function(s) ToXml("Series", s,
                    s.CustomProperties.Select(Function(c) New XElement("CustomProperty", New XAttribute("Name", c.Key), New XAttribute("Value", c.Value))),
                    s.Points.Select(Function(p) ToXml("DataPoint", p, New XAttribute("YValues", String.Join(" ", p.YValues.Select(Function(y) XmlConvert.ToString(y)))))))))
            Using oWriter = XmlWriter.Create(oStream, New XmlWriterSettings With {.Encoding = New Text.UTF8Encoding(False)})
                xeChart.Save(oWriter)
            End Using
        End Sub

        Public Sub Load(oReader As XmlReader)
            Dim xeChart = XElement.Load(oReader)
            oChart.ChartAreas.Clear()
            oChart.Legends.Clear()
            oChart.Titles.Clear()
            oChart.Series.Clear()
            For Each xe In xeChart.Elements("ChartArea")
                Dim oArea = FromXml(New ChartArea, xe)
                FromXml(oArea.AxisX, xe.Element("AxisX"))
                oChart.ChartAreas.Add(oArea)
            Next
            For Each xe In xeChart.Elements("Legend")
                oChart.Legends.Add(FromXml(New Legend, xe))
            Next
            For Each xe In xeChart.Elements("Title")
                oChart.Titles.Add(FromXml(New Title, xe))
            Next
            For Each xe In xeChart.Elements("Series")
                Dim oSeries = FromXml(New Series, xe)
                For Each xeProperty In xe.Elements("CustomProperty")
                    oSeries.SetCustomProperty(xeProperty.@Name, xeProperty.@Value)
                Next
                For Each xePoint In xe.Elements("DataPoint")
                    Dim oPoint = FromXml(New DataPoint, xePoint)
                    oPoint.YValues = xePoint.@YValues.Split(" "c).Select(Function(y) XmlConvert.ToDouble(y)).ToArray
                    oSeries.Points.Add(oPoint)
                Next
                oChart.Series.Add(oSeries)
            Next
            oChart.Invalidate()
        End Sub

        ''' <summary>An element holding each of the object's properties that convert to and from text.</summary>
        Private Shared Function ToXml(sName As String, o As Object, ParamArray aContent As Object()) As XElement
            Dim xe As New XElement(sName, aContent)
            For Each oProperty In o.GetType.GetProperties
                Dim oConverter = TypeDescriptor.GetConverter(oProperty.PropertyType)
                Dim oValue = oProperty.GetValue(o)
                If oProperty.CanWrite AndAlso oValue IsNot Nothing AndAlso oConverter.CanConvertFrom(GetType(String)) Then
                    xe.SetAttributeValue(oProperty.Name, oConverter.ConvertToInvariantString(oValue))
                End If
            Next
            Return xe
        End Function

        Private Shared Function FromXml(Of T)(o As T, xe As XElement) As T
            For Each xa In xe.Attributes
                Dim oProperty = GetType(T).GetProperty(xa.Name.LocalName)
                Dim oConverter = If(oProperty Is Nothing, Nothing, TypeDescriptor.GetConverter(oProperty.PropertyType))
                If oConverter IsNot Nothing AndAlso oProperty.CanWrite AndAlso oConverter.CanConvertFrom(GetType(String)) Then
                    oProperty.SetValue(o, oConverter.ConvertFromInvariantString(xa.Value))
                End If
            Next
            Return o
        End Function
    End Class
End Namespace
