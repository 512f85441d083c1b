Imports System.IO
Imports System.Windows.Forms.DataVisualization.Charting
Imports J2_DashboardItems_PI
Imports J2BasePI
Imports Mono.Data.Sqlite
Imports Xunit

''' <summary>The plug-in's jobs, called as the host calls them.</summary>
Public Class PluginTests
    ''' <summary>
    ''' iOther is the month after this one, wrapping at year end: May (5) gives 6, and December (12)
    ''' gives 12 Mod 12 + 1 = 1. It therefore never equals iMonth.
    ''' </summary>
    Private Shared ReadOnly iMonth As Integer = Date.Today.Month, iOther As Integer = iMonth Mod 12 + 1, iYear As Integer = Date.Today.Year

    ''' <summary>A plug-in whose host answers Get "General" with sXML and keeps each saved value.</summary>
    Private Shared Function HostedPlugin(sXML As String, Optional aSaved As List(Of String) = Nothing) As ucPIMonthlySales
        Dim oPlugin As New ucPIMonthlySales
        AddHandler oPlugin.SettingsAction,
            Sub(sender, e)
                If e.SettingAction = PluginSettingsEventArgs.enumSettingAction.Get AndAlso e.SettingName = "General" Then e.SettingValue = sXML
                If e.SettingAction = PluginSettingsEventArgs.enumSettingAction.Save AndAlso e.SettingName = "General" Then aSaved.Add(e.SettingValue)
            End Sub
        Return oPlugin
    End Function

    ''' <summary>A plug-in on a database made from stubs/schema.sql, refreshed once.</summary>
    Private Shared Function RefreshedPlugin() As ucPIMonthlySales
        ' A new temporary file serves as an empty SQLite database. schema.sql is read from the
        ' working directory.
        Dim sFile = Path.GetTempFileName
        Using oConnection As New SqliteConnection("Data Source=" & sFile)
            oConnection.Open()
            Dim oCommand = oConnection.CreateCommand
            oCommand.CommandText = File.ReadAllText("schema.sql") & "INSERT INTO TranCode VALUES ('INV', 'Y'), ('MEM', 'N');"
            oCommand.ExecuteNonQuery()
            oCommand.CommandText = "INSERT INTO TranHead VALUES (@code, @date, @ledger, @value)"
            ' The Refresh test expects the MEM row, the ledger "P" row and the row from two years
            ' back to add nothing. The remaining rows give 150.5 in iOther and 7 in iMonth this
            ' year, and 30 and 9 last year.
            For Each oRow In {Tuple.Create("INV", New Date(iYear, iOther, 10), "S", 100.5D), Tuple.Create("INV", New Date(iYear, iOther, 20), "S", 50D),
                              Tuple.Create("INV", New Date(iYear - 1, iOther, 5), "S", 30D), Tuple.Create("INV", New Date(iYear, iMonth, 1), "S", 7D),
                              Tuple.Create("INV", New Date(iYear - 1, iMonth, 1), "S", 9D), Tuple.Create("MEM", New Date(iYear, iOther, 11), "S", 1000D),
                              Tuple.Create("INV", New Date(iYear, iOther, 12), "P", 2000D), Tuple.Create("INV", New Date(iYear - 2, iOther, 12), "S", 4000D)}
                ' The same command is reused for each row, so its parameters are cleared before
                ' the four are added again.
                oCommand.Parameters.Clear()
                oCommand.Parameters.AddWithValue("@code", oRow.Item1)
                oCommand.Parameters.AddWithValue("@date", oRow.Item2)
                oCommand.Parameters.AddWithValue("@ledger", oRow.Item3)
                oCommand.Parameters.AddWithValue("@value", oRow.Item4)
                oCommand.ExecuteNonQuery()
            Next
        End Using
        Dim oPlugin As New ucPIMonthlySales With {.DB = New IBS_DAL.IBSDataContext(sFile)}
        CType(oPlugin, iDashboardItem).Refresh()
        Return oPlugin
    End Function

    <Fact>
    Public Sub Identity_NamesThePluginAssemblyAndLogo()
        Dim oPlugin As New ucPIMonthlySales
        Dim oAssembly = GetType(ucPIMonthlySales).Assembly
        Assert.Equal(oPlugin.AboutFullName, oPlugin.Name)
        Assert.IsAssignableFrom(Of Drawing.Image)(oPlugin.Logo)
        Assert.Equal(oAssembly.GetName.Version, oPlugin.AboutVersion)
        Assert.Equal(Path.GetFullPath(oAssembly.Location), oPlugin.DLLFile)
    End Sub

    <Fact>
    Public Sub Settings_AreReadFromTheHostsAnswer()
        Dim oPlugin = HostedPlugin("<clsPluginSettings><SortOrder>7</SortOrder><Enabled>false</Enabled></clsPluginSettings>")
        Assert.False(oPlugin.Enabled)
        Assert.Equal(7, oPlugin.SortOrder)
    End Sub

    <Fact>
    Public Sub Settings_ThrowWithoutAHandlerOrAnAnswer_AndAskAgain()
        ' Without a handler, reading Enabled throws a plain Exception with this message. After
        ' that, a handler that leaves SettingValue as Nothing also makes the read throw.
        Assert.Equal("Event 'SettingsAction' is not handled!", Assert.Throws(Of Exception)(Function() New ucPIMonthlySales().Enabled).Message)
        Dim sXML As String = Nothing, iAsked = 0
        Dim oPlugin As New ucPIMonthlySales
        AddHandler oPlugin.SettingsAction, Sub(sender, e)
                                               iAsked += 1
                                               e.SettingValue = sXML
                                           End Sub
        Assert.Throws(Of Exception)(Function() oPlugin.SortOrder)
        sXML = "<clsPluginSettings><SortOrder>3</SortOrder></clsPluginSettings>"
        Assert.Equal(3, oPlugin.SortOrder)
        Assert.Equal(3, oPlugin.SortOrder)
        ' The count is 2: one ask for the read that failed, one for the first successful read, and
        ' none for the second. A value is kept once the host has answered it.
        Assert.Equal(2, iAsked)
    End Sub

    <Fact>
    Public Sub EditSettings_SavesOnlyWhenTheHostClearsCancel()
        Dim aSaved As New List(Of String), bOK = False
        Dim oPlugin = HostedPlugin("<clsPluginSettings><SortOrder>1</SortOrder></clsPluginSettings>", aSaved)
        AddHandler oPlugin.PropertyGridSettings, Sub(oSettings, e)
                                                     CType(oSettings, clsPluginSettings).SortOrder = 9
                                                     If bOK Then e.Cancel = False
                                                 End Sub
        ' The handler sets SortOrder to 9 but leaves Cancel as the plug-in set it, so this first
        ' call must save nothing.
        oPlugin.EditSettings()
        Assert.Empty(aSaved)
        bOK = True
        oPlugin.EditSettings()
        ' Single checks that exactly one save happened, the one made after Cancel was cleared.
        Assert.Equal(9, clsPluginSettings.DeserializeFromXML(aSaved.Single).SortOrder)
    End Sub

    <Fact>
    Public Sub Refresh_ChartsCountedSalesByMonth_WithMonthToDateStacked()
        Dim oChart = Assert.IsType(Of Chart)(RefreshedPlugin().GetDashboardItemObject)
        ' There are four series of twelve points, one point per month at index month minus 1.
        ' Series 0 and 1 are this year and series 2 and 3 last year, since i \ 2 maps 0 and 1 to
        ' iYear and 2 and 3 to iYear - 1. Series 1 and 3 hold only the current month's value,
        ' which series 0 and 2 also include.
        Dim aExpected = {New Double(11) {}, New Double(11) {}, New Double(11) {}, New Double(11) {}}
        aExpected(0)(iOther - 1) += 150.5 : aExpected(0)(iMonth - 1) += 7 : aExpected(1)(iMonth - 1) = 7
        aExpected(2)(iOther - 1) += 30 : aExpected(2)(iMonth - 1) += 9 : aExpected(3)(iMonth - 1) = 9
        Assert.Equal(4, oChart.Series.Count)
        For i = 0 To 3
            Assert.Equal(aExpected(i), oChart.Series(i).Points.Select(Function(p) p.YValues(0)).ToArray)
            Assert.Equal((iYear - i \ 2) & " Stack", oChart.Series(i).GetCustomProperty("StackedGroupName"))
        Next
        ' Only the first series of each year is checked for its LegendText, which is the year
        ' alone.
        Assert.Equal({iYear.ToString, (iYear - 1).ToString}, {oChart.Series(0).LegendText, oChart.Series(2).LegendText})
    End Sub

    <Fact>
    Public Sub Refresh_WithoutADatabase_ReportsTheError()
        Dim oError As New StringWriter, oStandardError = Console.Error
        ' The stubbed dialogue and log write to Console.Error, so it is swapped for a
        ' StringWriter. The Finally block restores it even if Refresh throws.
        Console.SetError(oError)
        Try
            CType(New ucPIMonthlySales, iDashboardItem).Refresh()
        Finally
            Console.SetError(oStandardError)
        End Try
        Assert.Contains("Refreshing the Dashboard Item Data!", oError.ToString)
    End Sub

    <Fact>
    Public Sub Layout_SavedAfterARefresh_LoadsBackIntoANewChart()
        Dim oRefreshed = RefreshedPlugin()
        Dim oSaved = CType(oRefreshed.GetDashboardItemObject, Chart)
        Dim xeLayout = oRefreshed.SerializeDashboardItem
        Dim oPlugin As New ucPIMonthlySales
        ' The layout goes through its text with ToString and Parse, so the new plug-in loads from
        ' XML rather than from the saved object itself.
        oPlugin.DeserializeDashboardItem(XElement.Parse(xeLayout.ToString))
        Dim oLoaded = CType(oPlugin.GetDashboardItemObject, Chart)
        Assert.Equal(oSaved.Series.Select(Function(s) s.LegendText & s.GetCustomProperty("StackedGroupName")), oLoaded.Series.Select(Function(s) s.LegendText & s.GetCustomProperty("StackedGroupName")))
        ' Points are compared in order as "X:Y" text across all series, so both their order and
        ' their values must survive the round trip.
        Assert.Equal(oSaved.Series.SelectMany(Function(s) s.Points.Select(Function(p) p.XValue & ":" & p.YValues(0))), oLoaded.Series.SelectMany(Function(s) s.Points.Select(Function(p) p.XValue & ":" & p.YValues(0))))
    End Sub
End Class
