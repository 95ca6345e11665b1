' Stand-in for Aspose.Cells (a paid library that can't be had): only the types and members the parts call.
Namespace Global.Aspose.Cells
    Public Class License
        Public Sub SetLicense(licenseName As String)
            Throw New InvalidOperationException("No licence for Aspose.Cells: the stand-in runs only as a trial.")
        End Sub
    End Class

    Public Enum SaveFormat
        TabDelimited
        Pdf
        Excel97To2003
        Xlsx
    End Enum

    Partial Public Class LoadOptions
        Public Property Password As String
    End Class

    Partial Public Class Workbook
        Implements IDisposable
        Public Sub New(fileName As String)
            Me.New(fileName, New LoadOptions())
        End Sub
        Public Sub New(fileName As String, options As LoadOptions)
            Throw New NotImplementedException()
        End Sub
        Public ReadOnly Property Worksheets As WorksheetCollection
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Sub Save(fileName As String, format As SaveFormat)
            Throw New NotImplementedException()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Partial Public Class WorksheetCollection
        Implements IEnumerable(Of Worksheet)
        Protected ReadOnly Sheets As New List(Of Worksheet)
        Default Public ReadOnly Property Item(index As Integer) As Worksheet
            Get
                Return Sheets(index)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of Worksheet) Implements IEnumerable(Of Worksheet).GetEnumerator
            Return Sheets.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return Sheets.GetEnumerator()
        End Function
    End Class

    Partial Public Class Worksheet
        Public ReadOnly Property PageSetup As New PageSetup()
    End Class

    Partial Public Class PageSetup
        Public Property Zoom As Integer = 100
    End Class
End Namespace

Namespace Global.Aspose.Cells.Rendering
    Partial Public Class ImageOrPrintOptions
    End Class

    Partial Public Class SheetRender
        Public Sub New(sheet As Worksheet, options As ImageOrPrintOptions)
            Throw New NotImplementedException()
        End Sub
        Public ReadOnly Property PageCount As Integer
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Function GetPageSize(pageIndex As Integer) As System.Drawing.Size
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
