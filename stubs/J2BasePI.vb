' Stand-in for the host's J2BasePI library: the plug-in interfaces, the settings object and its
' event, and App_Library (the host application's state).
Imports System.Windows.Forms
Imports System.Xml.Serialization

Namespace J2BasePI
    Public Interface iJ2BasePI
        Sub PluginInitialized()
        ReadOnly Property Name As String
        ReadOnly Property SortOrder As Byte
        ReadOnly Property Enabled As Boolean
        ReadOnly Property AboutAuthor As String
        ReadOnly Property AboutCopyright As String
        ReadOnly Property AboutDescription As String
        ReadOnly Property AboutFullName As String
        ReadOnly Property AboutDate As DateTime
        ReadOnly Property AboutVersion As Version
        ReadOnly Property DLLFile As String
        ReadOnly Property ContextMenuStrip As ContextMenuStrip
        ReadOnly Property ToolTipText As String
        ReadOnly Property UID As Guid
        ReadOnly Property Logo As Image
    End Interface

    Public Interface iJ2BaseSettingsPI
        Event PropertyGridSettings As System.ComponentModel.CancelEventHandler
        Event SettingsAction As PluginSettingsEventHandler
        Property enuSettingsType As enumPluginSettingsType
        Property GetSuffixName As String
    End Interface

    Public Interface iDashboardItem
        Property DB As Data.Linq.DataContext
        Function GetSerializationType() As String
        Function GetDashboardItemObject() As Control
        Function SerializeDashboardItem() As XElement
        Sub DeserializeDashboardItem(xeChart As XElement)
        Sub Refresh()
    End Interface

    Public Interface iUserControl
    End Interface

    Public Enum enumPluginSettingsType
        General
    End Enum

    Public Delegate Sub PluginSettingsEventHandler(sender As Object, e As PluginSettingsEventArgs)

    ''' <summary>A settings request to the host, which answers a Get through SettingValue.</summary>
    Public Class PluginSettingsEventArgs
        Inherits EventArgs
        Public Enum enumSettingAction
            [Get]
            Save
        End Enum
        Public Property SettingAction As enumSettingAction
        Public Property Plugin As iJ2BasePI
        Public Property SettingName As String
        Public Property SettingValue As String
    End Class

    Public Class clsPluginSettings
        Public Property SortOrder As Byte
        Public Property Enabled As Boolean = True

        Private Shared ReadOnly oSerializer As New XmlSerializer(GetType(clsPluginSettings))

        Public Shared Function DeserializeFromXML(sXML As String) As clsPluginSettings
            Using oReader As New IO.StringReader(sXML)
                Return CType(oSerializer.Deserialize(oReader), clsPluginSettings)
            End Using
        End Function

        Public Function SerializeToXML() As String
            Using oWriter As New IO.StringWriter
                oSerializer.Serialize(oWriter, Me)
                Return oWriter.ToString
            End Using
        End Function
    End Class

    Public Module App_Library
        Public oApp As New clsApp

        Public Function myGetDate() As Date
            Return Date.Today
        End Function

        Public Class clsApp
            Public Property AppName As String = "Dashboard host"
            Public Property UserInfo As New clsUserInfo
        End Class

        Public Class clsUserInfo
            Public Property IsDealer As Boolean
        End Class

        Public Class Utility
            Public Shared Property DebugMode As Boolean
        End Class
    End Module
End Namespace
