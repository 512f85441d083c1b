' Draws a stacked column chart of sales totals per month for the current year and the year before,
' and lets a host dashboard save and restore the chart's layout as XML. A refresh makes sure the
' chart has four series and pairs each year's two series into one stack. It then queries monthly
' totals through the data context held in DB and fills twelve points per series. DB must be set
' before refreshing. Settings come from the host through the SettingsAction event, so a handler
' must be attached before SortOrder, Enabled or EditSettings are used.
Imports System.Data.Linq
Imports System.IO
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Xml
Imports System.Xml.Linq
Imports IBS_DAL
Imports NORVORA
Imports NORVORA.J2Dialogue.modDialogues
Imports NORVORA.J2Errors
Imports NORVORA.J2Logs.modLog
Imports J2BasePI
Imports J2BasePI.App_Library

Public Class ucPIMonthlySales

    Implements iJ2BasePI
    Implements IBSPI.IIBSPI
    Implements iJ2BaseSettingsPI
    Implements iDashboardItem
    Implements iUserControl

    ''' <summary>
    ''' Set by the host; GetSeriesData casts it to IBSDataContext, so a context of another type
    ''' fails as soon as a refresh queries it.
    ''' </summary>
    Public Property DB As Data.Linq.DataContext = Nothing Implements iDashboardItem.DB, IBSPI.IIBSPI.DB

    Public Function GetSerializationType() As String Implements iDashboardItem.GetSerializationType
        Return Me.GetType.FullName
    End Function

    ''' <summary>
    ''' Hands the host the chart control rather than the whole user control.
    ''' </summary>
    Public Function GetDashboardItemObject() As Control Implements iDashboardItem.GetDashboardItemObject
        Return Me.Chart1
    End Function

    ''' <summary>
    ''' Writes the chart serializer's output into memory, decodes those bytes as UTF-8 and parses
    ''' them. The parsed chart element replaces the empty Root created first, so the returned
    ''' element is the chart's own root.
    ''' </summary>
    Public Function SerializeDashboardItem() As XElement Implements iDashboardItem.SerializeDashboardItem
        Dim xeRoot As New XElement(XName.Get("Root"))

        Dim oDBC As DataVisualization.Charting.ChartSerializer = Me.Chart1.Serializer
        Using oMs As New MemoryStream
            oDBC.Save(oMs)
            Dim oByteDBD() As Byte = oMs.ReadAllBytes()
            Dim sDBDData As String = oByteDBD.ToStringUTF8()
            xeRoot = XElement.Parse(sDBDData)
        End Using

        Return xeRoot
    End Function

    ''' <summary>
    ''' Reverses SerializeDashboardItem by feeding the stored XML straight back into the chart
    ''' serializer.
    ''' </summary>
    Public Sub DeserializeDashboardItem(xeChart As XElement) Implements iDashboardItem.DeserializeDashboardItem
        Using xmlReader As XmlReader = xeChart.CreateReader()
            Me.Chart1.Serializer.Load(xmlReader)
        End Using

    End Sub

    Public Sub RefreshDashboardItemObject() Implements iDashboardItem.Refresh
        Try
            ' Two series per year: even index holds the full-year months, odd index the current
            ' month-to-date. With 2 years that is series 0-1 for this year and 2-3 for last year.
            Dim iNow As Integer = myGetDate.Year
            ' Changing this alters both the series count and both loops; with 3, series 4 and 5
            ' would chart two years back.
            Dim iYears As Integer = 2
            Dim iSeriesCount As Integer = iYears * 2
            Dim oColour As Drawing.Color

            'Delete Series
            If Chart1.Series.Count < iSeriesCount Then 'Add
                For I = Chart1.Series.Count To iSeriesCount - 1
                    Chart1.Series.Add(New Series)
                Next
            ElseIf Chart1.Series.Count > iYears Then 'Delete
                ' Trims series from the end down to index iSeriesCount, so a chart restored with
                ' six series keeps the first four.
                For I = Chart1.Series.Count - 1 To iSeriesCount Step -1
                    Chart1.Series.RemoveAt(I)
                Next
            End If

            Dim sGroupName As String
            For iYear = 0 To iYears - 1
                ' With iNow as N, the loop gives the groups "N Stack" and "N-1 Stack".
                sGroupName = String.Format("{0} Stack", (iNow - iYear).ToString)

                ' Both series of a year share a group name, so they stack in one column while the
                ' other year's pair stands beside it.
                SetChartTypeAndGroup(Chart1.Series(iYear * 2 + 0), sGroupName)
                SetChartTypeAndGroup(Chart1.Series(iYear * 2 + 1), sGroupName)
            Next

            ' Gives every series a concrete colour before the loop below reads the full-year
            ' series' colour to derive a paler shade; an unset colour would otherwise be read as
            ' empty.
            Chart1.ApplyPaletteColors()

            For I = 0 To iYears - 1
                'Get Sales Data for all the Months in that Year
                Dim dicMonthSales As Dictionary(Of Integer, Decimal) = GetSeriesData(New Date(iNow - I, 1, 1), New Date(iNow - I, 12, 31))
                ' The full-year series shows the year in the legend and keeps its palette colour,
                ' because Color.Empty means no override.
                SetSeriesPoints(Chart1.Series(I * 2 + 0), dicMonthSales, (iNow - I).ToString, Drawing.Color.Empty)

                'Get Current Month Sales Data for that Year
                oColour = J2Graphics.modGraphics.Dilute(Chart1.Series(I * 2 + 0).Color, 50)
                ' Runs from the 1st of today's month to today's day, but in the year being
                ' charted, so each year's month-to-date covers the same span (to the 28th for 29 February).
                Dim dSeriesMonthData = GetSeriesData(New Date(iNow - I, myGetDate.Month, 1), New Date(iNow - I, myGetDate.Month, Math.Min(myGetDate.Day, Date.DaysInMonth(iNow - I, myGetDate.Month))))
                ' The month-to-date series has no legend entry and uses the diluted shade, so it
                ' stacks in a paler colour on the same month column as the full-year value.
                SetSeriesPoints(Chart1.Series(I * 2 + 1), dSeriesMonthData, Nothing, oColour)
            Next

            ' A chart area must exist before its axis is set. The 0 to 13 range leaves a gap on
            ' each side of months 1 to 12.
            If Not Chart1.ChartAreas.Any() Then Chart1.ChartAreas.Add(New ChartArea)
            With Chart1.ChartAreas(0).AxisX
                .IsStartedFromZero = False
                .Minimum = 0
                .Maximum = 13
            End With
        Catch oAppEx As myAppException
            ErrorMsg(oAppEx.Message, "", Nothing, DialogueIcon.Error)
        Catch ex As Exception
            LogError(ex, Nothing, 0)
            ErrorMsg(String.Format("Application {0} captured an exception while", oApp.AppName) & Environment.NewLine &
                     "Refreshing the Dashboard Item Data!", "", Nothing, DialogueIcon.Error)
            If Utility.DebugMode OrElse oApp.UserInfo.IsDealer Then
                ErrorMsg(ex.Message, "", Nothing, DialogueIcon.Error)
                If Utility.DebugMode Then Stop
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sums THTotValueF over sales-ledger headers ("S") whose transaction code has TCUsesLines "Y"
    ''' and whose date falls inclusively in the range, keyed by month number. Months with no rows
    ''' are absent from the result; for example, two March headers of 100 and 50 give key 3 the
    ''' value 150.
    ''' </summary>
    Private Function GetSeriesData(DateFrom As Date, DateTo As Date) As Dictionary(Of Integer, Decimal)
        'How to: Generate Dictionary Output From a LINQ Query
        'https://docs.microsoft.com/en-us/dotnet/visual-basic/programming-guide/language-features/linq/how-to-generate-dictionary-output-from-a-linq-query
        'LINQ-to-Dictionary
        'https://stackoverflow.com/questions/21867676/linq-to-dictionary
        Return (From oTH In CType(DB, IBSDataContext).TranHeads
                    Join oTC In CType(DB, IBSDataContext).TranCodes On oTH.THTranCode Equals oTC.TCCode
                   Where oTH.THDate >= DateFrom AndAlso
                         oTH.THDate <= DateTo AndAlso
                         oTH.THLedger = "S" AndAlso
                         oTC.TCUsesLines = "Y"
                    Group oTH By Month = oTH.THDate.Month
                    Into g = Group
                    Select Month, Sales = g.Sum(Function(o) o.THTotValueF)).
                       ToDictionary(Function(f) f.Month, Function(f) f.Sales)
    End Function

    ''' <summary>
    ''' Rebuilds exactly twelve points at x 1 to 12, with months missing from the dictionary set to
    ''' 0, so both series in a stack line up. An empty colour keeps the series' current colour, and
    ''' Nothing as legend text hides the series from the legend.
    ''' </summary>
    Private Sub SetSeriesPoints(oSeries As Series, dicPoints As Dictionary(Of Integer, Decimal), LegendText As String, ColumnColour As Drawing.Color)
        If Not ColumnColour.IsEmpty Then oSeries.Color = ColumnColour

        oSeries.Points.Clear()
        For iX = 1 To 12
            Dim dPoint As New DataPoint(iX, 0)
            If dicPoints.ContainsKey(iX) Then dPoint = New DataPoint(iX, dicPoints(iX))
            dPoint.AxisLabel = iX.ToString
            oSeries.Points.Add(dPoint)
        Next
        If Not LegendText Is Nothing Then oSeries.LegendText = LegendText
        oSeries.IsVisibleInLegend = (Not LegendText Is Nothing)

        oSeries.AxisLabel = "Month"
    End Sub

    ''' <summary>
    ''' The StackedGroupName custom property decides which stacked-column series share one stack.
    ''' </summary>
    Private Sub SetChartTypeAndGroup(oSeries As Series, GroupName As String)
        oSeries.ChartType = DataVisualization.Charting.SeriesChartType.StackedColumn
        oSeries.SetCustomProperty("StackedGroupName", GroupName)
    End Sub

#Region "iJ2BasePI"
    Private Sub PluginInitialized() Implements iJ2BasePI.PluginInitialized

    End Sub

    ''' <summary>
    ''' Reading this property or Enabled triggers GetSettings, so the first access raises
    ''' SettingsAction and throws if no handler or no value is returned.
    ''' </summary>
    Public ReadOnly Property SortOrder As Byte Implements iJ2BasePI.SortOrder
        Get
            GetSettings()
            Return _Settings.SortOrder
        End Get
    End Property

    Public ReadOnly Property Enabled As Boolean Implements iJ2BasePI.Enabled
        Get
            GetSettings()
            Return _Settings.Enabled
        End Get
    End Property

    Public ReadOnly Property AboutAuthor As String Implements iJ2BasePI.AboutAuthor
        Get
            Return "NORVORA Software Development Team"
        End Get
    End Property

    Public ReadOnly Property AboutCopyright As String Implements iJ2BasePI.AboutCopyright
        Get
            Return "© NORVORA Software"
        End Get
    End Property

    Public ReadOnly Property AboutDescription As String Implements iJ2BasePI.AboutDescription
        Get
            Return "GUI for NORVORA Monthly Sales Dashboard Item"
        End Get
    End Property

    Public ReadOnly Property AboutFullName As String Implements iJ2BasePI.AboutFullName
        Get
            Return "NORVORA Monthly Sales Dashboard Item"
        End Get
    End Property

    Public ReadOnly Property AboutDate As DateTime Implements iJ2BasePI.AboutDate
        Get
            Return Reflection.Assembly.GetExecutingAssembly.LastWriteTime
        End Get
    End Property

    Public ReadOnly Property AboutVersion As Version Implements iJ2BasePI.AboutVersion
        Get
            Return Reflection.Assembly.GetExecutingAssembly.AssemblyVersion
        End Get
    End Property

    Public ReadOnly Property DLLFile As String Implements iJ2BasePI.DLLFile
        Get
            Dim sDLL As String = Reflection.Assembly.GetExecutingAssembly.Location
            Dim oFI As New IO.FileInfo(sDLL)
            Return oFI.FullName
        End Get
    End Property

    Public ReadOnly Property ContextMenuStrip As System.Windows.Forms.ContextMenuStrip Implements iJ2BasePI.ContextMenuStrip
        Get
            Return _ContextMenuStrip
        End Get
    End Property
    Private _ContextMenuStrip As System.Windows.Forms.ContextMenuStrip = Nothing

    Public ReadOnly Property ToolTipText As String Implements iJ2BasePI.ToolTipText
        Get
            Return AboutDescription
        End Get
    End Property

    Public ReadOnly Property UID As Guid Implements iJ2BasePI.UID
        Get
            ' A fixed identifier, so the host sees the same plugin on every run.
            Return Guid.Parse("d2f8c6f2-32e5-4123-9bc4-f0c5f57565c8")
        End Get
    End Property

    Public ReadOnly Property Logo As System.Drawing.Image Implements iJ2BasePI.Logo
        Get
            Return My.Resources.Dashboard_J2_Software
        End Get
    End Property
#End Region

#Region "iJ2BaseSettings"
    Public ReadOnly Property Name As String Implements iJ2BasePI.Name
        Get
            Return Me.AboutFullName
        End Get
    End Property

    Public Event PropertyGridSettings As ComponentModel.CancelEventHandler Implements iJ2BaseSettingsPI.PropertyGridSettings
    Public Event SettingsAction As PluginSettingsEventHandler Implements iJ2BaseSettingsPI.SettingsAction

    Public Property enuSettingsType As enumPluginSettingsType = Nothing Implements iJ2BaseSettingsPI.enuSettingsType

    Public Property GetSuffixName As String = "" Implements iJ2BaseSettingsPI.GetSuffixName

    Friend _Settings As clsPluginSettings = Nothing

    ''' <summary>
    ''' Throws when nothing is subscribed, because settings can only come from the host's handler.
    ''' </summary>
    Friend Sub RaiseSettingAction(ByRef e As PluginSettingsEventArgs)
        If Not SettingsActionEvent Is Nothing Then
            RaiseEvent SettingsAction(Me, e)
        Else
            Throw New Exception("Event 'SettingsAction' is not handled!")
        End If
    End Sub

    ''' <summary>
    ''' Fetches the "General" settings and offers them through PropertyGridSettings with Cancel
    ''' preset to True. Only when a handler clears Cancel are the edited settings serialized and
    ''' sent back on the same event args with the Save action.
    ''' </summary>
    Public Sub EditSettings()
        Dim oSettings As clsPluginSettings = Nothing

        Dim e As New PluginSettingsEventArgs With {.SettingAction = PluginSettingsEventArgs.enumSettingAction.Get, .Plugin = Me, .SettingName = "General"}
        RaiseSettingAction(e)

        If Not e.SettingValue Is Nothing Then
            oSettings = clsPluginSettings.DeserializeFromXML(e.SettingValue)
            Dim oArgs As New ComponentModel.CancelEventArgs With {.Cancel = True}
            RaiseEvent PropertyGridSettings(oSettings, oArgs)
            If Not oArgs.Cancel Then
                e.SettingValue = oSettings.SerializeToXML
                e.SettingAction = PluginSettingsEventArgs.enumSettingAction.Save
                RaiseSettingAction(e)
            End If
        End If
    End Sub
#End Region

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub btnMenu_Click(sender As Object, e As EventArgs)
        Me.ContextMenuStrip.Show(Control.MousePosition)
    End Sub

    Private Sub ucPI_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim thisApp = oApp
    End Sub

    ''' <summary>
    ''' Loads the settings once and caches them in _Settings, so later calls return at once. A host
    ''' that answers with no value causes an exception instead of leaving the cache empty.
    ''' </summary>
    Private Sub GetSettings()
        If _Settings Is Nothing Then
            Dim e As New PluginSettingsEventArgs With {.SettingAction = PluginSettingsEventArgs.enumSettingAction.Get, .Plugin = Me, .SettingName = "General"}
            RaiseSettingAction(e)

            If Not e.SettingValue Is Nothing Then
                _Settings = clsPluginSettings.DeserializeFromXML(e.SettingValue)
            Else
                Throw New Exception("Could not get Settigns for this Plugin!")
            End If
        End If
    End Sub

End Class
