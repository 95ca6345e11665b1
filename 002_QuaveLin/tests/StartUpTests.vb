Imports System.Drawing.Printing

Public Class StartUpTests
    Private Shared Function Find(Of T As Control)(f As Form, name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' The main window as the non-member start makes it: its load lists the printers, sets the defaults,
    ''' and the mode combo brings the chosen mode's group box to the top panel's place.
    ''' </summary>
    <Fact>
    Public Sub MainWindowLoadsWithPrintersAndTheModeComboSwitchesGroupBoxes()
        Dim installed As List(Of String) = PrinterSettings.InstalledPrinters.Cast(Of String)().ToList()
        Assert.True(installed.Count > 0, "no printer: run 002_QuaveLin/start-printer.sh first")
        Using f As New QuaveLin.Form1()
            f.Show()
            Application.DoEvents()
            Dim printers As ComboBox = Find(Of ComboBox)(f, "CmbPrinters"), mode As ComboBox = Find(Of ComboBox)(f, "CmbFunction")
            Assert.Equal(installed, printers.Items.Cast(Of Object)().Skip(1).Select(Function(p) CStr(p)).ToList())
            Assert.Equal(0, printers.SelectedIndex)
            Assert.Equal(0, mode.SelectedIndex)
            Assert.Equal(4, Find(Of ComboBox)(f, "CmbPdfWaterPages").SelectedIndex)
            Dim grp1 As GroupBox = Find(Of GroupBox)(f, "Grp1"), grp3 As GroupBox = Find(Of GroupBox)(f, "Grp3")
            Assert.True(grp1.Visible)
            mode.SelectedIndex = 3
            Assert.True(grp3.Visible)
            Assert.False(grp1.Visible)
            Assert.Equal(grp1.Location, grp3.Location)
        End Using
    End Sub
End Class
