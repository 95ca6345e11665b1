' Stand-in for the Windows shell's Shell.Application (a COM class of the Explorer host that can't be had): the Printers folder, its printers (the CUPS queues) and the printer's "properties" verb, which shows the queue's CUPS options.
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Namespace Global.Shell32
    ''' <summary>Found by VB's CreateObject("Shell.Application") through its ProgId.</summary>
    <ProgId("Shell.Application")>
    Public Class Shell
        ''' <summary>Folder 4 is the Printers folder; no other folder is stood in for.</summary>
        Public Function [NameSpace](vDir As Object) As Folder
            If CInt(vDir) <> 4 Then Return Nothing
            Return New Folder(CupsText("lpstat", "-p").Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).
                Where(Function(l) l.StartsWith("printer ")).Select(Function(l) New FolderItem(l.Split(" "c)(1))).ToList())
        End Function

        Friend Shared Function CupsText(command As String, arguments As String) As String
            Dim start As New ProcessStartInfo(command, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
            start.EnvironmentVariables("LC_ALL") = "C"
            Using p As Process = Process.Start(start)
                Dim text As String = p.StandardOutput.ReadToEnd()
                p.WaitForExit()
                Return text
            End Using
        End Function
    End Class

    Public Class Folder
        Private ReadOnly _items As List(Of FolderItem)
        Friend Sub New(items As List(Of FolderItem))
            _items = items
        End Sub
        Public Function Items() As List(Of FolderItem)
            Return _items
        End Function
    End Class

    Public Class FolderItem
        Public ReadOnly Property Name As String
        Friend Sub New(name As String)
            Me.Name = name
        End Sub
        Public Function Verbs() As List(Of FolderItemVerb)
            Return New List(Of FolderItemVerb) From {New FolderItemVerb("属性(&R)", Name)}
        End Function
    End Class

    Public Class FolderItemVerb
        Public Property Name As String
        Private ReadOnly _printer As String
        Friend Sub New(name As String, printer As String)
            Me.Name = name
            _printer = printer
        End Sub
        ''' <summary>The printer's properties: its CUPS state and options, shown in a box.</summary>
        Public Sub DoIt()
            MessageBox.Show(Shell.CupsText("lpstat", "-l -p " & _printer) & vbLf & String.Join(vbLf, Regex.Split(Shell.CupsText("lpoptions", "-p " & _printer).Trim(), " (?=(?:[^']*'[^']*')*[^']*$)")),
                            _printer, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub
    End Class
End Namespace
