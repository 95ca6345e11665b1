' Stand-in for the Windows Script Runtime's Scripting.FileSystemObject (a COM class that can't be had): the folder size that CreateObject's callers read.
Imports System.Runtime.InteropServices

Namespace Global.Scripting
    ''' <summary>Found by VB's CreateObject("Scripting.FileSystemObject") through its ProgId (and its full name).</summary>
    <ProgId("Scripting.FileSystemObject")>
    Public Class FileSystemObject
        Public Function GetFolder(FolderSpec As String) As Folder
            If Not Directory.Exists(FolderSpec) Then Throw New DirectoryNotFoundException("Path not found: " & FolderSpec)
            Return New Folder(FolderSpec)
        End Function
    End Class

    Public Class Folder
        Private ReadOnly _path As String
        Friend Sub New(path As String)
            _path = path
        End Sub
        Public ReadOnly Property Path As String
            Get
                Return _path
            End Get
        End Property
        ''' <summary>The bytes of all files in the folder and its sub-folders.</summary>
        Public ReadOnly Property Size As Long
            Get
                Return Directory.GetFiles(_path, "*", SearchOption.AllDirectories).Sum(Function(f) New FileInfo(f).Length)
            End Get
        End Property
    End Class
End Namespace
