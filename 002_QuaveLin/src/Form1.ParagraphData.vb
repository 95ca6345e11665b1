' Helpers for a Windows Forms PDF tool that pull data out of an Aspose.Pdf document and turn
' page-range text into numeric ranges. The extractor picks its mode from
' CmbDataPattern.SelectedIndex and reads further settings from the pattern box, the first-value
' check box and the numeric boxes. It adds tab-separated records to the caller's ExtractedText
' string and writes progress into column 8 of PageGrid's current row. The range parser is
' independent and turns comma-separated entries into "begin-end" strings.
Imports System.Text
Imports System.Text.RegularExpressions
Imports Aspose.Pdf
Imports Aspose.Pdf.Text
Imports Aspose.Pdf.Annotations

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Gets its result in one of three ways: link URIs (mode 2, and mode 7 whose pattern text
    ''' contains "3"), a single table cell (mode 8), or per-line regex matches or plain lines from
    ''' paragraphs. Link-only and table modes return Nothing and give their output only through
    ''' ExtractedText. The paragraph path returns one string per paragraph. PageNo only labels
    ''' records; it does not choose the page.
    ''' </summary>
    Private Function FindOrExtractFromParagraph(ByRef Pdf As Document, PageNo As Integer, Optional FindText As String = "*", Optional ByRef ExtractedText As String = "") As String()
        Dim intLink As Integer
        If CmbDataPattern.SelectedIndex = 2 Or
            (CmbDataPattern.SelectedIndex = 7 And TDrawDataPattern.Text.Contains("3")) Then
            ' Reads annotations of Pages(1) only, whatever PageNo holds.
            For Each pageAnnotation As Annotation In Pdf.Pages(1).Annotations 'Extract link from PDF page
                If pageAnnotation.AnnotationType = AnnotationType.Link Then
                    Dim pageLink As LinkAnnotation = pageAnnotation
                    Dim linkURI As String = String.Empty
                    Dim destinationPage As IAppointment = pageLink.Destination
                    If pageLink.Action IsNot Nothing OrElse destinationPage IsNot Nothing Then
                        If pageLink.Action IsNot Nothing Then
                            ' Only links whose action is a GoToURIAction are counted and written;
                            ' links with only a destination are passed over.
                            If TypeOf pageLink.Action Is GoToURIAction Then
                                intLink += 1
                                ' Record format is page label, link ordinal, annotation contents
                                ' and URI, separated by tabs.
                                ExtractedText &= "第" & PageNo & "页" & vbTab & "第" & intLink & "个链接" & vbTab & pageAnnotation.Contents & vbTab & DirectCast(pageLink.Action, GoToURIAction).URI & vbCrLf
                            End If
                        End If
                    End If
                End If
            Next
            ' Index 7 with "3" among its chosen numbers falls through to the text search, and its
            ' match count starts after the links found here.
            If CmbDataPattern.SelectedIndex = 2 Then Return Nothing
        ElseIf CmbDataPattern.SelectedIndex = 8 Then
            Dim TableText As String = ""
            Dim TextRow, TextCol, TextTable As Integer
            Dim tablesAbsorber As New TableAbsorber
            ' Table mode also looks only at Pages(1), taking table, row and column numbers from
            ' NTableNo, NTableRowNo and NTableColNo, all counted from 1.
            tablesAbsorber.Visit(Pdf.Pages(1))
            'Extract text from individual tables
            ' Iterate through individual tables
            For Each absTable In tablesAbsorber.TableList
                ' The row and column counters are never reset, but only the chosen table's rows
                ' and the chosen row's cells are walked, so each still counts from 1 within that
                ' table or row.
                TextTable += 1
                If TextTable = NTableNo.Value Then
                    For Each absRow As AbsorbedRow In absTable.RowList
                        TextRow += 1
                        If TextRow = NTableRowNo.Value Then
                            For Each absCell As AbsorbedCell In absRow.CellList
                                TextCol += 1
                                If TextCol = NTableColNo.Value Then
                                    Dim cellFragment As New TextFragment
                                    Dim fragments As TextFragmentCollection = absCell.TextFragments
                                    For Each fragment As TextFragment In fragments
                                        For Each segment In fragment.Segments
                                            TableText &= segment.Text
                                        Next
                                        ' Each fragment's segments are joined and followed by a
                                        ' line break, so a cell made of several fragments gives
                                        ' several lines.
                                        TableText &= vbCrLf
                                    Next
                                    ' Drops the line break left after the last fragment; an empty
                                    ' cell stays an empty string.
                                    If TableText.Length >= 2 Then TableText = TableText.Substring(0, TableText.Length - 2)
                                    PageGrid.CurrentRow.Cells(8).Value = "Ok"
                                    ExtractedText &= "第" & PageNo & "页" & vbTab & "第" & TextTable & "个表" & vbTab & "第" & TextRow & "x" & TextCol & "单元格" & vbTab & TableText & vbCrLf
                                    ' Stops at the first matching cell. If the requested table,
                                    ' row or column does not exist, control reaches the final
                                    ' Return with ExtractedText and the grid unchanged.
                                    Return Nothing
                                End If
                            Next
                        End If
                    Next
                End If
            Next
            Return Nothing
        End If
        ' Escaped parentheses are removed first, so ChAll is true only when the pattern still
        ' holds a real "(" and ")" pair, that is, a capture group.
        Dim PdfBrackets As String = Replace(TDrawDataPattern.Text, "\(", "")
        PdfBrackets = Replace(PdfBrackets, "\)", "")
        Dim ChAll As Boolean = ChDrawDataFirstValue.Checked And PdfBrackets.Contains("(") And PdfBrackets.Contains(")")
        Dim BracketsText As String = ""
        Dim IQrCode As Boolean = (CmbDataPattern.SelectedIndex = 7 And (TDrawDataPattern.Text.Contains("4|") Or TDrawDataPattern.Text.Contains("|4")))
        ' In mode 7 the match count continues from the number of links already found above, so the
        ' progress figure covers both.
        Dim intMatchedText As Long = intLink
        'Find any text in the paragraph
        Dim matchRegex As Regex = If(FindText = "*", Nothing, New Regex(FindText, RegexOptions.IgnoreCase))
        If CmbDataPattern.SelectedIndex = 6 AndAlso FindText <> "*" Then
            ' Email-like alternatives come before FindText, so an address is taken whole by those
            ' alternatives and then dropped by the "@" check below instead of producing FindText
            ' matches inside it.
            matchRegex = New Regex("\b[A-Za-z0-9._%+-]+@[A-Za-z0-9.-]+\.[A-Z|a-z]{2,}\b|\w+([-+.]\w+)*@\w+([-.]\w+)* .w+([-.]\w+)*|" & FindText, RegexOptions.IgnoreCase)
        End If
        Dim absorber As New ParagraphAbsorber()
        Dim ParagraphText As Object
        Dim LineText As String = ""
        Dim intSection As Integer = 1
        Dim intParagraph As Integer = 1
        Dim intLine As Integer = 0
        Dim intContentsI As Integer = CType(NBrackets.Value, Integer)
        ' Visits the whole document, unlike the link and table branches, which look only at the
        ' first page.
        absorber.Visit(Pdf)
        For Each markupPageGroup In absorber.PageMarkups
            intSection = 1
            For Each markupSection In markupPageGroup.Sections
                intParagraph = 1
                For Each paragraph In markupSection.Paragraphs
                    ' intLine counts paragraphs across every page and section and is never reset,
                    ' so the "段" number in each record is document-wide.
                    intLine += 1
                    Dim builder As New StringBuilder()
                    For Each Lines In paragraph.Lines
                        LineText = ""
                        For Each fragment In Lines
                            LineText &= fragment.Text
                            builder.Append(fragment.Text)
                        Next
                        builder.Append(vbCrLf)
                        If FindText <> "*" Then
                            ' Match the regular expression pattern against a text string.
                            Dim results As MatchCollection = matchRegex.Matches(LineText)
                            For Each m As Match In results
                                ' Mode 6 drops matches that contain "@" or follow an "@". Mode 3
                                ' drops numeric matches of 12 or more characters, so
                                ' "123456789012" is skipped while "12345" is kept.
                                If CmbDataPattern.SelectedIndex = 6 Then
                                    ' In mode 6, matches containing "@" or directly following
                                    ' an "@" in the line are skipped.
                                    If m.Value.Contains("@") OrElse LineText.Contains("@" & m.Value) Then
                                        Continue For
                                    End If
                                ElseIf CmbDataPattern.SelectedIndex = 3 AndAlso
                                    (m.Length >= 12 And IsNumeric(m.Value)) Then
                                    Continue For
                                ElseIf CmbDataPattern.SelectedIndex = 6 AndAlso LineText.Contains("@" & m.Value) Then
                                    Continue For
                                End If
                                If ChAll Then
                                    ' Writes the capture group whose index comes from NBrackets
                                    ' instead of the whole match. A group number the pattern does
                                    ' not define yields an empty Value, so the record's text is
                                    ' empty.
                                    BracketsText = m.Groups(intContentsI).Value
                                    ExtractedText &= "第" & PageNo & "页" & vbTab & "第" & intLine & "段" & vbTab & BracketsText & vbCrLf
                                    BracketsText = ""
                                Else
                                    ExtractedText &= "第" & PageNo & "页" & vbTab & "第" & intLine & "段" & vbTab & m.Value & vbCrLf
                                End If
                                intMatchedText += 1
                                ' Column 8 shows a running total, updated after each match.
                                PageGrid.CurrentRow.Cells(8).Value = "已提取：" & intMatchedText
                            Next
                        Else
                            intMatchedText += 1
                            ExtractedText &= LineText & vbCrLf
                            PageGrid.CurrentRow.Cells(8).Value = "已提取：" & intMatchedText
                        End If
                        ' Lets the form repaint and handle input between lines during long
                        ' extractions.
                        Application.DoEvents()
                    Next
                    builder.Append(vbCrLf)
                    ' At this point LineText holds the paragraph's final line, so that line is
                    ' what goes into the returned array for this paragraph.
                    ParagraphText = ParagraphText & LineText & vbCrLf
                    intParagraph += 1
                Next
                intSection += 1
            Next
        Next
        ' Removes the last line break. ParagraphText is an Object, so substring and length are
        ' resolved at run time; it stays Nothing when no paragraph was found.
        If ParagraphText IsNot Nothing Then ParagraphText = ParagraphText.substring(0, ParagraphText.length - 2)
        ' Gives one element per paragraph.
        ParagraphText = Split(ParagraphText, vbCrLf)
        Return ParagraphText
    End Function

    ''' <summary>
    ''' Turns a comma-separated spec into "begin-end" strings, one per non-blank entry, in input
    ''' order, with no merging or removal of duplicates. Entries are converted to Integer
    ''' implicitly, so every part must be numeric.
    ''' </summary>
    Private Function GetPageRanges(PageRange As String, Pages As Integer) As String()
        Dim strPageRanges As String() = PageRange.Split(",")
        Dim strPageRangeNew As String = ""
        Dim intPageBegin, intPageEnd As Integer
        For i As Integer = 0 To strPageRanges.GetUpperBound(0)
            If strPageRanges(i).Trim <> "" Then
                ' "0-N" means the last N pages, e.g. Pages=10, "0-3" gives 8-10; an N larger than
                ' Pages starts at 1.
                If strPageRanges(i).StartsWith("0-") Then
                    Dim SubRange As String() = strPageRanges(i).Split("-")
                    intPageBegin = Pages - SubRange(1) + 1
                    If intPageBegin < 1 Then intPageBegin = 1
                    intPageEnd = Pages
                    strPageRangeNew &= intPageBegin & "-" & intPageEnd & vbTab
                ElseIf InStrRev(strPageRanges(i), "-") > 1 And strPageRanges(i).StartsWith("-") Then
                    strPageRanges(i) = Mid(strPageRanges(i), 2)
                    Dim SubRange As String() = strPageRanges(i).Split("-")
                    intPageBegin = Pages - SubRange(1) + 1
                    intPageEnd = Pages - SubRange(0) + 1
                    If intPageBegin < 1 Then intPageBegin = 1
                    If intPageEnd < 1 Then intPageEnd = 1
                    If intPageBegin = 0 Then intPageBegin = Pages
                    If intPageEnd = 0 Then intPageEnd = Pages
                    If intPageBegin > intPageEnd Then
                        Dim intEnd As Integer = intPageBegin
                        intPageBegin = intPageEnd
                        intPageEnd = intEnd
                    End If
                    strPageRangeNew &= intPageBegin & "-" & intPageEnd & vbTab
                ElseIf strPageRanges(i).Contains("-") And Not strPageRanges(i).StartsWith("-") Then
                    Dim SubRange As String() = strPageRanges(i).Split("-")
                    intPageBegin = SubRange(0)
                    intPageEnd = SubRange(1)
                    If intPageBegin = 0 Then intPageBegin = Pages
                    If intPageEnd = 0 Then intPageEnd = Pages
                    If intPageBegin > intPageEnd Then
                        intPageEnd = SubRange(0)
                        intPageBegin = SubRange(1)
                    End If
                    If intPageBegin > Pages Then
                        intPageBegin = Pages
                    ElseIf intPageBegin = 0 Then
                        intPageBegin = Pages
                    End If
                    If intPageBegin < 0 Then
                        intPageBegin = Pages + intPageBegin
                        If intPageBegin < 1 Then intPageBegin = 1
                    End If
                    If intPageEnd > Pages Then
                        intPageEnd = Pages
                    ElseIf intPageEnd = 0 Then
                        intPageEnd = Pages
                    End If
                    If intPageEnd < 0 Then
                        intPageEnd = Pages + intPageEnd
                        If intPageEnd < 1 Then intPageEnd = 1
                    End If
                    If intPageBegin > intPageEnd Then
                        intPageEnd = SubRange(0)
                        intPageBegin = SubRange(1)
                    End If

                    strPageRangeNew &= intPageBegin & "-" & intPageEnd & vbTab
                Else
                    ' A single number: 0 or anything above Pages gives the last page, and a
                    ' negative n gives Pages+n, e.g. Pages=10, "-2" gives 8-8 while "0" gives
                    ' 10-10.
                    intPageBegin = strPageRanges(i)
                    If intPageBegin > Pages Then
                        intPageBegin = Pages
                    ElseIf intPageBegin = 0 Then
                        intPageBegin = Pages
                    End If
                    If intPageBegin < 0 Then
                        intPageBegin = Pages + intPageBegin
                        If intPageBegin < 1 Then intPageBegin = 1
                    End If
                    intPageEnd = intPageBegin
                    strPageRangeNew &= intPageBegin & "-" & intPageEnd & vbTab
                End If
            End If
        Next
        ' Removes the trailing tab; at least one non-blank entry is needed, because an empty
        ' result cannot be shortened.
        strPageRangeNew = strPageRangeNew.Substring(0, strPageRangeNew.Length - 1)
        strPageRanges = strPageRangeNew.Split(vbTab)
        Return strPageRanges
    End Function

End Class
