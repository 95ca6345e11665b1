' Stand-in for Aspose.Pdf (a paid library that can't be had): the form fields the parts add, written as PDF dictionaries through PDFsharp.
Imports PdfSharp.Pdf

Namespace Global.Aspose.Pdf.Forms
    Partial Public Class DateField
        Public Sub New(page As Page, rect As Rectangle)
            Me.Page = page : Me.Rect = rect
        End Sub
        Public Property Page As Page
        Public Property Rect As Rectangle
        Public Property PartialName As String
        Public Property Value As String
        Public Property Border As Annotations.Border
        Public Property Color As Color
    End Class

    Partial Public Class Form
        Private ReadOnly _doc As Document
        Friend Sub New(doc As Document)
            _doc = doc
        End Sub
        ' Adds the field as a text-field widget on page pageNumber, with a date format, its border and colour.
        Public Sub Add(field As DateField, pageNumber As Integer)
            Dim pdf As PdfDocument = _doc.Live()
            Dim widget As New PdfDictionary(pdf)
            widget.Elements.SetName("/Type", "/Annot")
            widget.Elements.SetName("/Subtype", "/Widget")
            widget.Elements.SetName("/FT", "/Tx")
            widget.Elements.SetString("/T", field.PartialName)
            widget.Elements.SetString("/V", If(field.Value, ""))
            widget.Elements.SetInteger("/F", 4)
            widget.Elements("/Rect") = Page.ToPdfRect(field.Rect)
            widget.Elements.SetString("/DA", "/Helv 0 Tf 0 g")
            Dim format As New PdfDictionary(pdf)
            format.Elements.SetName("/S", "/JavaScript")
            ' The stub gives every date field the same yyyy-mm-dd format script, whereas
            ' Aspose.Pdf's DateField has a DateFormat setting of its own for this.
            format.Elements.SetString("/JS", "AFDate_FormatEx(""yyyy-mm-dd"");")
            Dim actions As New PdfDictionary(pdf)
            actions.Elements("/F") = format
            widget.Elements("/AA") = actions
            If field.Color IsNot Nothing Then
                Dim mk As New PdfDictionary(pdf)
                mk.Elements("/BC") = New PdfArray(pdf, New PdfReal(field.Color.R / 255.0), New PdfReal(field.Color.G / 255.0), New PdfReal(field.Color.B / 255.0))
                widget.Elements("/MK") = mk
            End If
            If field.Border IsNot Nothing Then
                Dim bs As New PdfDictionary(pdf)
                bs.Elements.SetInteger("/W", field.Border.Width)
                If field.Border.Dash IsNot Nothing Then
                    bs.Elements.SetName("/S", "/D")
                    bs.Elements("/D") = New PdfArray(pdf, New PdfInteger(field.Border.Dash.On), New PdfInteger(field.Border.Dash.Off))
                End If
                widget.Elements("/BS") = bs
            End If
            pdf.Internals.AddObject(widget)
            Dim pp As PdfPage = pdf.Pages(pageNumber - 1)
            widget.Elements.SetReference("/P", pp)
            Dim annots As PdfArray = TryCast(pp.Elements.GetObject("/Annots"), PdfArray)
            If annots Is Nothing Then
                annots = New PdfArray(pdf)
                pp.Elements("/Annots") = annots
            End If
            annots.Elements.Add(widget.Reference)
            Dim catalog As PdfDictionary = pdf.Internals.Catalog
            Dim acroForm As PdfDictionary = TryCast(catalog.Elements.GetObject("/AcroForm"), PdfDictionary)
            If acroForm Is Nothing Then
                acroForm = New PdfDictionary(pdf)
                catalog.Elements("/AcroForm") = acroForm
            End If
            Dim fields As PdfArray = TryCast(acroForm.Elements.GetObject("/Fields"), PdfArray)
            If fields Is Nothing Then
                fields = New PdfArray(pdf)
                acroForm.Elements("/Fields") = fields
            End If
            fields.Elements.Add(widget.Reference)
            acroForm.Elements("/NeedAppearances") = New PdfBoolean(True)
            acroForm.Elements.SetString("/DA", "/Helv 0 Tf 0 g")
        End Sub
    End Class
End Namespace
