' Stand-in for the host's NORVORA library: dialogues and the log (written to standard error, since a
' dialogue window would block an unattended run), the application exception, colour dilution and
' the extension methods the plug-in calls.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms

Namespace NORVORA.J2Dialogue
    Public Module modDialogues
        Public Enum DialogueIcon
            [Error]
        End Enum

        Public Sub ErrorMsg(sMessage As String, sTitle As String, oOwner As IWin32Window, eIcon As DialogueIcon)
            Console.Error.WriteLine("{0} {1}: {2}", eIcon, sTitle, sMessage)
        End Sub
    End Module
End Namespace

Namespace NORVORA.J2Errors
    Public Class myAppException
        Inherits Exception
    End Class
End Namespace

Namespace NORVORA.J2Logs
    Public Module modLog
        Public Sub LogError(ex As Exception, oSender As Object, iLevel As Integer)
            Console.Error.WriteLine("LOG: {0}", ex)
        End Sub
    End Module
End Namespace

Namespace NORVORA.J2Graphics
    Public Module modGraphics
        ''' <summary>Moves each channel the given percent of the way towards white.</summary>
        Public Function Dilute(oColour As Color, iPercent As Integer) As Color
            Dim fLighten = Function(c As Byte) CInt(c + (255 - c) * iPercent / 100)
            Return Color.FromArgb(fLighten(oColour.R), fLighten(oColour.G), fLighten(oColour.B))
        End Function
    End Module
End Namespace

Namespace NORVORA
    Public Module modExtensions
        <Extension>
        Public Function ReadAllBytes(oStream As MemoryStream) As Byte()
            Return oStream.ToArray
        End Function

        <Extension>
        Public Function ToStringUTF8(aBytes As Byte()) As String
            Return Text.Encoding.UTF8.GetString(aBytes)
        End Function

        <Extension>
        Public Function LastWriteTime(oAssembly As Assembly) As DateTime
            Return File.GetLastWriteTime(oAssembly.Location)
        End Function

        <Extension>
        Public Function AssemblyVersion(oAssembly As Assembly) As Version
            Return oAssembly.GetName.Version
        End Function
    End Module
End Namespace
