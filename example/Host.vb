' The example host: it loads the plug-in and does the host's part for each of its jobs, no more.
' Started as: mono ExampleHost.exe SALES.db (a SQLite file made from stubs/schema.sql).
Imports System.IO
Imports System.Windows.Forms
Imports J2BasePI

Module Host
    Private ReadOnly oPlugin As New J2_DashboardItems_PI.ucPIMonthlySales
    Private ReadOnly oItem As iDashboardItem = oPlugin
    Private sDatabaseFile As String

    Sub Main(aArgs As String())
        ' aArgs(0) is required, so starting with no argument throws here. The full path makes
        ' every file derived from it sit beside the database, whatever the current directory is.
        sDatabaseFile = Path.GetFullPath(aArgs(0))
        ' The database is set first because Refresh, whether called below or from the menu, reads
        ' from it.
        oPlugin.DB = New IBS_DAL.IBSDataContext(sDatabaseFile)
        ' Both handlers are attached before Enabled is read on the next line. Reading a setting
        ' with no SettingsAction handler throws "Event 'SettingsAction' is not handled!", as the
        ' tests show.
        AddHandler oPlugin.SettingsAction, AddressOf OnSettingsAction
        AddHandler oPlugin.PropertyGridSettings, AddressOf OnPropertyGridSettings
        If Not oPlugin.Enabled Then
            Console.WriteLine("{0} is disabled in its settings: no chart is shown.", oPlugin.Name)
            Return
        End If

        Dim oChart = oItem.GetDashboardItemObject
        ' Path.ChangeExtension replaces only the last extension, so /data/SALES.db gives
        ' /data/SALES.layout.xml.
        Dim sLayoutFile = Path.ChangeExtension(sDatabaseFile, "layout.xml")
        Dim oMenu As New MenuStrip
        oMenu.Items.Add("Refresh", Nothing, Sub()
                                                oItem.Refresh()
                                                ' The chart is invalidated after the data is
                                                ' reloaded, so that it repaints with the new points.
                                                oChart.Invalidate()
                                            End Sub)
        oMenu.Items.Add("Settings", Nothing, Sub() oPlugin.EditSettings())
        ' The saved root element is DashboardItem. Its Type attribute holds the item's
        ' serialization type, and its single child is the element the item serialized.
        oMenu.Items.Add("Save layout", Nothing, Sub() Call New XElement("DashboardItem", New XAttribute("Type", oItem.GetSerializationType), oItem.SerializeDashboardItem).Save(sLayoutFile))
        oMenu.Items.Add("Load layout", Nothing, Sub()
                                                    Dim xeSaved = If(File.Exists(sLayoutFile), XElement.Load(sLayoutFile), Nothing)
                                                    ' A missing file or a different Type leaves the
                                                    ' chart as it is. Elements.First takes the child
                                                    ' element that Save wrote.
                                                    If xeSaved?.@Type = oItem.GetSerializationType Then oItem.DeserializeDashboardItem(xeSaved.Elements.First)
                                                End Sub)
        oMenu.Items.Add("About", Nothing, AddressOf ShowAbout)

        Dim oForm As New Form With {.Text = oPlugin.Name & " " & oPlugin.AboutVersion.ToString, .Size = New Drawing.Size(800, 500)}
        oChart.Dock = DockStyle.Fill
        oForm.Controls.Add(oChart)
        oForm.Controls.Add(oMenu)
        ' Loading data before Application.Run means the first paint already has points to draw.
        oItem.Refresh()
        Application.Run(oForm)
    End Sub

    ''' <summary>Keeps each setting's XML in a file beside the database.</summary>
    Private Sub OnSettingsAction(sender As Object, e As PluginSettingsEventArgs)
        ' Each setting gets its own file: SettingName "General" turns SALES.db into
        ' SALES.General.xml.
        Dim sFile = Path.ChangeExtension(sDatabaseFile, e.SettingName & ".xml")
        If e.SettingAction = PluginSettingsEventArgs.enumSettingAction.Get Then
            ' Before anything has been saved, the answer is a fresh clsPluginSettings serialized,
            ' so the plug-in reads default values.
            e.SettingValue = If(File.Exists(sFile), File.ReadAllText(sFile), New clsPluginSettings().SerializeToXML)
        Else
            ' Any action other than Get is treated as a save and overwrites the file.
            File.WriteAllText(sFile, e.SettingValue)
        End If
    End Sub

    Private Sub OnPropertyGridSettings(oSettings As Object, e As System.ComponentModel.CancelEventArgs)
        Dim oOK As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
        Dim oDialogue As New Form With {.Text = "Settings", .AcceptButton = oOK}
        oDialogue.Controls.Add(New PropertyGrid With {.SelectedObject = oSettings, .Dock = DockStyle.Fill})
        oDialogue.Controls.Add(oOK)
        ' Cancel is changed only when OK is pressed. The test
        ' EditSettings_SavesOnlyWhenTheHostClearsCancel shows that nothing is saved unless the
        ' host clears it. The PropertyGrid has already changed oSettings in place either way.
        If oDialogue.ShowDialog() = DialogResult.OK Then e.Cancel = False
    End Sub

    Private Sub ShowAbout()
        Dim oAbout As New Form With {.Text = "About " & oPlugin.Name, .AutoSize = True}
        oAbout.Controls.Add(New PictureBox With {.Image = oPlugin.Logo, .SizeMode = PictureBoxSizeMode.AutoSize, .BorderStyle = BorderStyle.FixedSingle})
        oAbout.Controls.Add(New Label With {.Left = 50, .AutoSize = True, .Text = String.Join(Environment.NewLine,
            oPlugin.AboutFullName, oPlugin.AboutDescription, "Version " & oPlugin.AboutVersion.ToString, "Date " & oPlugin.AboutDate.ToString,
            oPlugin.AboutAuthor, oPlugin.AboutCopyright, "UID " & oPlugin.UID.ToString, oPlugin.DLLFile)})
        oAbout.ShowDialog()
    End Sub
End Module
