' Declares the form's per-instance state and the native entry points it calls. The state covers
' printer-access constants, images, a PDF image stamp, a child process, print totals, file paths
' and printer settings. The entry points bind to a printer-job library, user32 window calls,
' kernel32 heap calls, an image-processing DLL and shell32. All imports are Shared and need no
' form instance. Their calling convention, character set and parameter marshaling must match the
' native exports exactly, or arguments arrive corrupted.
Imports System.Runtime.InteropServices

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' 32 matches the fixed character count of the device-name and form-name fields in the Win32
    ''' DEVMODE structure, so any buffer marshaled for those names needs this length.
    ''' </summary>
    Private Const CCHDEVICENAME As Integer = 32
    Private Const CCHFORMNAME As Integer = 32
    ''' <summary>
    ''' These are the Win32 printer access-right values used in a PRINTER_DEFAULTS DesiredAccess
    ''' mask; administer (4) and use (8) are distinct bits and can be combined with Or.
    ''' </summary>
    Private Const PRINTER_ACCESS_ADMINISTER As Integer = 4
    ''定义使用打印API用到的dll库
    Private Const PRINTER_ACCESS_USE As Integer = 8




    ''' <summary>
    ''' A Bitmap holds unmanaged GDI+ memory, so replacing this field without disposing the old
    ''' bitmap keeps that memory until finalization.
    ''' </summary>
    Private RotOpacityBitmap As System.Drawing.Bitmap
    Private StampRotOp As Aspose.Pdf.ImageStamp

    Private MyLogo As System.Drawing.Bitmap
    Private PlayProcess As System.Diagnostics.Process

    ''' <summary>
    ''' Decimal keeps fractional sums exact, while TotalPrinted is a whole-number Long count.
    ''' </summary>
    Private PrintSum As Decimal
    Private TotalPrinted As Long

    Private DownUrl As String
    Private LocalFile As String
    Private TmpPath As String
    ''AdobeAcrobat的Path
    Private AdobeAppPath As String
    Private LicFile As String

    Private DGColumnWidth As Integer
    Private VLDAdobe As Boolean

    Private PreFolder As String
    Private Pos As Integer
    Private ResultCode As Integer
    ''' <summary>
    ''' Both flags start as False until set.
    ''' </summary>
    Private HasUnload As Boolean
    Private CheckState As Boolean
    ''' <summary>
    ''' The page settings and printer settings are kept as separate objects; a PageSettings also
    ''' carries its own PrinterSettings.
    ''' </summary>
    Private ThrPgs As System.Drawing.Printing.PageSettings
    Private ThrPrs As System.Drawing.Printing.PrinterSettings

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to these controls, and assigning a new control to the
    ''' field moves those handlers to it.
    ''' </summary>
    Friend WithEvents NInsertY As System.Windows.Forms.NumericUpDown
    Friend WithEvents NInsertX As System.Windows.Forms.NumericUpDown
    Friend WithEvents NInsertSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents LInsertScale As System.Windows.Forms.Label

#Region "DeclareApi, DLL Api "

    ''打印机信息获取
    ''获取制定打印机后的打印任务序列数
    <DllImport("PrinterMonitorLib.dll", EntryPoint:="GetJobs", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function GetJobs(PrinterName As String) As Integer
    End Function
    ''' <summary>
    ''' Cdecl must match the export; with Cdecl the caller clears the stack. An Object return is
    ''' marshaled as a VARIANT by default.
    ''' </summary>
    <DllImport("PrinterMonitorLib.dll", EntryPoint:="GetJobInfo", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function GetJobInfo(ByRef JOBINFO As VariantType, JobCount As Integer) As Object
    End Function

    ''' <summary>
    ''' CharSet.Auto binds to the Unicode FindWindowW on current Windows; a zero IntPtr means no
    ''' window matched.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function FindWindow(lpClassName As String, lpWindowName As String) As IntPtr
    End Function
    ''' <summary>
    ''' nCmdShow takes an SW_ show-state value. The handle is declared as Integer here, so an IntPtr
    ''' from FindWindow must be converted before it is passed.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function ShowWindow(hwnd As Integer, nCmdShow As Integer) As IntPtr
    End Function
    ''' <summary>
    ''' The Win32 CloseWindow minimizes the window and does not destroy it.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function CloseWindow(hwnd As Integer) As Integer
    End Function
    ''' <summary>
    ''' The owning process id is written into procId; the return value is the thread id, and zero
    ''' means the handle was invalid.
    ''' </summary>
    <DllImport("User32.dll", CallingConvention:=CallingConvention.StdCall)>
    Private Shared Function GetWindowThreadProcessId(hwnd As IntPtr, ByRef procId As UInt32) As UInt32
    End Function


    '‘From Windows’ standard library, kernel32.dll, delegate the allocation and free to manage memory
    <System.Runtime.InteropServices.DllImport("kernel32.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function HeapAlloc(ByVal hHeap As Integer, ByVal dwFlags As Integer, ByVal dwBytes As Integer) As Integer
    End Function
    ''' <summary>
    ''' The handle returned here is the hHeap argument that HeapAlloc and HeapFree expect. Memory
    ''' must be freed on the same heap it was allocated from.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("kernel32.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function GetProcessHeap() As Integer
    End Function
    <System.Runtime.InteropServices.DllImport("kernel32.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function HeapFree(ByVal hHeap As Integer, ByVal dwFlags As Integer, ByVal lpMem As VariantType) As Integer
    End Function


    ''' <summary>
    ''' VBByRefStr hands the native side a writable ANSI copy of each string and copies any change
    ''' back into the variable after the call. This applies to every ImageHandle import below, so
    ''' file names are limited to the system code page.
    ''' </summary>
    ''' <summary>
    ''' Optional parameters on imports are filled in at each call site. Callers that omit them pass
    ''' 88 and False, and the native function always receives all four arguments.
    ''' </summary>
    <DllImport("ImageHandle.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function BmpToJpg(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef sourcename As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef destname As String, Optional ByVal Quality As Integer = 88, Optional ByVal ToGray As Boolean = False) As Integer
    End Function
    ''' <summary>
    ''' Width and Hight are filled in through ByRef. The Boolean return uses the default 4-byte
    ''' Win32 BOOL marshaling.
    ''' </summary>
    <DllImport("ImageHandle.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function GetWidHeight(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef PicFileName As String, ByRef Width As Integer, ByRef Hight As Integer) As Boolean
    End Function
    ''' <summary>
    ''' Callers that omit Quality pass 80, which differs from BmpToJpg's 88.
    ''' </summary>
    <DllImport("ImageHandle.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function RotatePicture(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef PicFileName As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef OutFileName As String, ByVal Angle As Integer, ByVal R As Integer, ByVal g As Integer, ByVal b As Integer, Optional ByVal Quality As Integer = 80) As Boolean
    End Function
    ''' <summary>
    ''' When omitted, Alpha and beta both default to 50 at the call site.
    ''' </summary>
    <DllImport("ImageHandle.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function MaskCopy(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef mask As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef dst As String, ByVal X As Integer, ByVal Y As Integer, Optional ByVal R As Integer = 0, Optional ByVal g As Integer = 0, Optional ByVal b As Integer = 0,
                                Optional ByVal Alpha As Integer = 50, Optional ByVal beta As Integer = 50) As Boolean
    End Function
    ''' <summary>
    ''' The Integer returned here has the same type as the img, mask and dst parameters of the
    ''' following x-functions.
    ''' </summary>
    <DllImport("ImageHandle.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function xLoadImage(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef file As String) As Integer
    End Function
    <DllImport("ImageHandle.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function xSaveImage(ByVal img As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef file As String) As Boolean
    End Function
    <DllImport("ImageHandle.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Private Shared Sub xReleaseImage(ByVal img As Integer)
    End Sub
    ''' <summary>
    ''' Its Alpha and beta defaults are 20 and 80, not MaskCopy's 50 and 50, so omitting them gives
    ''' different results.
    ''' </summary>
    <DllImport("ImageHandle.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Private Shared Sub xMaskCopy(ByVal mask As Integer, ByVal dst As Integer, ByVal X As Integer, ByVal Y As Integer, Optional ByVal R As Integer = 0, Optional ByVal g As Integer = 0, Optional ByVal b As Integer = 0,
                                Optional ByVal Alpha As Integer = 20, Optional ByVal beta As Integer = 80)
    End Sub

    ''' <summary>
    ''' This is a managed wrapper, not the kernel32 import. It blocks the calling thread, so calling
    ''' it on the UI thread freezes the form for the whole delay.
    ''' </summary>
    Public Shared Sub Sleep(ByVal dwMilliseconds As Integer)
        System.Threading.Thread.Sleep(dwMilliseconds)
    End Sub

    ''' <summary>
    ''' The A entry point makes every string ANSI. Per the Win32 contract, a return value above 32
    ''' means success and smaller values are error codes.
    ''' </summary>
    <DllImport("shell32.dll", EntryPoint:="ShellExecuteA", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function ShellExecute(ByVal hWnd As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpOperation As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFile As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpParameters As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    End Function

#End Region

End Class
