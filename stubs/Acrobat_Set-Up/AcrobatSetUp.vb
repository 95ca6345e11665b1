' Stand-in for Acrobat_Set-Up.exe (the Adobe Acrobat Professional installer, a host program that is not rebuilt): installs nothing and says so.
Friend Module AcrobatSetUp
    Function Main() As Integer
        Console.Error.WriteLine("Adobe Acrobat Professional is not installed by this stand-in; the manual extraction stays off.")
        Return 1
    End Function
End Module
