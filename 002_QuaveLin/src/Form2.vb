' Takes a source PDF, an output folder and a list of key/replacement pairs (from a text file or
' the text box), and stamps a label on odd pages while deleting the even pages it has read. On
' each even page it takes a quantity from the "Qty Total:" fragment and an item text placed right
' of x=200, maps the item through the pairs and stamps "item*quantity" on the page before it.
' Items with no pair are added as self-mapped pairs, and the grown list is written back so the
' user can fill them in. Users who are not validated are first offered a login through a registry
' handshake, and only the first two even pages are processed for them.
Imports System.ComponentModel

Public Class Form2
    ''' <summary>
    ''' Set to True while CmdDo_Click is processing and back to False when it finishes.
    ''' </summary>
    Dim InRun As Boolean
    ''' <summary>
    ''' Folder of the running executable, filled on load; the Aspose license file is read from here.
    ''' </summary>
    Dim AppPath As String
    Private Sub CmdPdfFile_Click(sender As Object, e As EventArgs) Handles CmdPdfFile.Click
        Dim VS As Integer
        OpenFileD.FileName = ""
        OpenFileD.Filter = "Pdf|*.pdf"
        OpenFileD.Title = "指定待处理的Pdf源文件"
        VS = OpenFileD.ShowDialog()
        If VS = DialogResult.Cancel Then
            Beep()
            Exit Sub
        End If
        ' Dir returns an empty string for a path that does not exist, so only an existing file is
        ' copied into the label that CmdDo_Click checks later.
        If Dir(OpenFileD.FileName) <> "" And OpenFileD.FileName <> "" Then
            LSrcPdf.Text = OpenFileD.FileName
        End If
    End Sub

    Private Sub CmdSaveAs_Click(sender As Object, e As EventArgs) Handles CmdSaveAs.Click
        Dim VS As Integer
        VS = FolderOp.ShowDialog()
        If VS = DialogResult.Cancel Then
            Beep()
            Exit Sub
        End If
        ' Passing FileAttribute.Directory lets Dir match a folder; only an existing folder is
        ' accepted as the output location.
        If Dir(FolderOp.SelectedPath, FileAttribute.Directory) <> "" And FolderOp.SelectedPath <> "" Then
            LSaveAsDir.Text = FolderOp.SelectedPath
        End If
    End Sub
    ''' <summary>
    ''' Switching to text-box mode enables the pair list and selects its content so the user can
    ''' paste over it.
    ''' </summary>
    Private Sub RFromTextBox_CheckedChanged(sender As Object, e As EventArgs) Handles RFromTextBox.CheckedChanged
        TPairList.Enabled = RFromTextBox.Checked
        If TPairList.Enabled Then
            TPairList.SelectAll()
            TPairList.Focus()
        End If
    End Sub

    Private Sub CmbSeparator_Validating(sender As Object, e As CancelEventArgs) Handles CmbSeparator.Validating
        On Error Resume Next
        Dim CmbS As String
        ' Keeps only the first character, since splitting uses a single separator: "|| " becomes
        ' "|". On an empty box Substring throws, the error is skipped and CmbS stays Nothing,
        ' which VB treats as equal to "".
        CmbS = CmbSeparator.Text.Trim.Substring(0, 1)
        If CmbS = "" Then
            ' An empty entry falls back to a backslash separator.
            CmbS = "\"
        End If
        CmbSeparator.Text = CmbS
    End Sub

    Private Sub TPairList_TextChanged(sender As Object, e As EventArgs) Handles TPairList.TextChanged

    End Sub
    Private Sub TPairList_Validating(sender As Object, e As CancelEventArgs) Handles TPairList.Validating
        Dim SOld As String
        Dim Soo() As String
        SOld = TPairList.Text.Trim
        ' Each failed check below switches the form to text-file mode instead of keeping the text
        ' box.
        If SOld = "" Or SOld.Length < 3 Then
            MsgBox("翻译的英文、中文配对替换对列表不能为空!", MsgBoxStyle.Critical, "消息")
            OptFromTxt.Checked = True
            Exit Sub
        End If
        If SOld.Contains(CmbSeparator.Text) = False Then
            MsgBox("英文、中文翻译匹配对语法格式错误，未含分隔符！", MsgBoxStyle.Critical, "消息")
            OptFromTxt.Checked = True
            Exit Sub
        End If
        Soo = SOld.Split(CmbSeparator.Text)
        ' At least two separators (three pieces) are needed: "a\b" gives an upper bound of 1 and
        ' is rejected.
        If Soo.GetUpperBound(0) < 2 Then
            MsgBox("英文、中文翻译匹配对数量太少，可选择另外的模式！", MsgBoxStyle.Critical, "消息")
            OptFromTxt.Checked = True
            Exit Sub
        End If
    End Sub

    Private Sub CmdTxt_Click(sender As Object, e As EventArgs) Handles CmdTxt.Click
        Dim VS As Integer
        OpenFileD.FileName = ""
        OpenFileD.Filter = "文本文件|*.txt"
        OpenFileD.Title = "指定英文、中文配对数据来源文本文件"
        VS = OpenFileD.ShowDialog()
        If VS = DialogResult.Cancel Then
            Beep()
            Exit Sub
        End If
        If Dir(OpenFileD.FileName) <> "" And OpenFileD.FileName <> "" Then
            LFromTxt.Text = OpenFileD.FileName
        End If
    End Sub

    ''' <summary>
    ''' In text-file mode the file button and the tab option are enabled. Checking ChTab also
    ''' disables the separator box through ChTab_CheckedChanged, so text files default to
    ''' tab-separated pairs.
    ''' </summary>
    Private Sub OptFromTxt_CheckedChanged(sender As Object, e As EventArgs) Handles OptFromTxt.CheckedChanged
        CmdTxt.Enabled = OptFromTxt.Checked
        ChTab.Enabled = OptFromTxt.Checked
        If ChTab.Enabled Then
            ChTab.Checked = True
        Else
            ChTab.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' The outcome is passed back through the ByRef VLD, not the return value. It asks first, then
    ''' sets NeedLogin=1 in the registry settings and polls every 200 ms until the value becomes
    ''' LoginOK or LoginFail or the form is closing. While it waits, the form moves to the right
    ''' edge of the screen, and DoEvents keeps the UI responsive.
    ''' </summary>
    Private Function VIPLogin(Optional ByRef VLD As Boolean = False, Optional TipText As String = "") As Boolean
        If VLD = True Then Exit Function
        If MsgBox(TipText & vbCrLf & "立即登录？", vbCritical Or vbYesNo Or vbQuestion, "消息") = vbYes Then
            Location = New Point(Screen.PrimaryScreen.Bounds.Width * 0.8, Location.Y)
            SaveSetting("TordeLinTools", "Default", "NeedLogin", 1)
            Threading.Thread.Sleep(2000)
            Dim S As String
            Do
                Threading.Thread.Sleep(200)
                S = GetSetting("TordeLinTools", "Default", "NeedLogin", "")
                Application.DoEvents()
            Loop Until S = "LoginOK" Or S = "LoginFail" Or FormUnloaded = True
            Location = New Point((Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2, Location.Y)
            VLD = (S = "LoginOK")
        End If
        ' Reset on every exit path that gets here, including a declined prompt, so a stale request
        ' is not left in the registry.
        SaveSetting("TordeLinTools", "Default", "NeedLogin", 0)
    End Function
    Private Sub CmdDo_Click(sender As Object, e As EventArgs) Handles CmdDo.Click
        ' A login that fails or is declined does not stop processing. IsValidated stays False,
        ' which limits the page loop further down.
        If Not IsValidated Then
            VIPLogin(IsValidated, "您尚未会员登录，将只处理部分即提前终止处理。")
        End If
        Dim SrcF As String
        Dim DestF As String
        Dim Soo() As String = Nothing
        Dim SOld() As String
        Dim Opair As Integer
        Dim subc As Integer
        Dim SoTab() As String = Nothing
        Dim STab() As String = Nothing
        Dim OK As Boolean
        Dim SPListOld As String

        Dim Lmax As Integer
        Dim Smax As Integer
        Dim Insert As Integer
        If Dir(LSrcPdf.Text) = "" Then
            MsgBox("待处理的Pddf文件未指定！", MsgBoxStyle.Critical, "消息")
            CmdPdfFile_Click(sender, e)
            Exit Sub
        End If
        If Dir(LFromTxt.Text) = "" And OptFromTxt.Checked Then
            MsgBox("翻译的英文、中文配对列表数据文本文件未指定！", MsgBoxStyle.Critical, "消息")
            CmdTxt_Click(sender, e)
            Exit Sub
        End If
        If LSaveAsDir.Text = "" OrElse Dir(LSaveAsDir.Text, FileAttribute.Directory) = "" Then
            MsgBox("处理后的输出文件夹未指定！", MsgBoxStyle.Critical, "消息")
            CmdSaveAs_Click(sender, e)
            Exit Sub
        End If
        SrcF = IO.Path.GetFileName(LSrcPdf.Text)
        ' The output keeps the source file name inside the chosen folder.
        DestF = LSaveAsDir.Text & "/" & SrcF
        OK = True
        CmdPdfFile.Enabled = False
        CmdSaveAs.Enabled = False
        CmdDo.Enabled = False
        InRun = True
        Grp.Enabled = False
        If OptFromTxt.Checked Then
            Dim SR As New IO.StreamReader(LFromTxt.Text, System.Text.Encoding.Default, True)
            Dim ss As String
            ss = SR.ReadToEnd.Trim
            SPListOld = ss
            If ss.Length < 3 Then
                MsgBox("翻译的英文、中文配对列表数据文本文件非法，请重新指定！", MsgBoxStyle.Critical, "消息")
                OK = False
            Else
                ' Each line is one pair: key before the tab (or separator), replacement after it.
                ' Soo holds the keys and STab holds the replacements at the same index.
                SOld = ss.Split(vbCrLf)
                Lmax = SOld.GetUpperBound(0)
                ReDim Soo(0 To Lmax)
                ReDim STab(0 To Lmax)
                Opair = 0
                ' Smax tracks the last used index so items not found on the pages can be appended
                ' after the loaded pairs.
                Smax = Lmax
                For Each s As String In SOld
                    If ChTab.Checked Then
                        SoTab = s.Trim.Split(vbTab)
                    Else
                        SoTab = s.Trim.Split(CmbSeparator.Text)
                    End If
                    Soo(Opair) = SoTab(0)
                    On Error Resume Next
                    STab(Opair) = SoTab(1)
                    ' With case ignored, both sides are lowercased here and each page item is
                    ' lowercased before lookup, so the comparison is case-insensitive.
                    If ChIgnoreCase.Checked Then
                        Soo(Opair) = Soo(Opair).ToLower
                        STab(Opair) = STab(Opair).ToLower
                    End If
                    Opair += 1
                Next
            End If
            SR.Close()
            SR.Dispose()
            SR = Nothing
        Else
            SPListOld = TPairList.Text.Trim
            SoTab = TPairList.Text.Split(vbCrLf)
            Lmax = SoTab.GetUpperBound(0)
            ReDim Soo(0 To Lmax)
            ReDim STab(0 To Lmax)
            ' More than three line breaks (four or more lines) are needed in text-box mode.
            If Lmax > 2 Then
                Opair = 0
                For Each s As String In SoTab
                    Dim MTab() As String
                    MTab = s.Trim.Split(CmbSeparator.Text)
                    ' Keys from the text box are trimmed; they are lowercased only when ChIgnoreCase is on.
                    Soo(Opair) = MTab(0).Trim
                    On Error Resume Next
                    STab(Opair) = MTab(1)
                    If ChIgnoreCase.Checked Then
                        Soo(Opair) = Soo(Opair).ToLower
                        STab(Opair) = STab(Opair).ToLower
                    End If
                    Opair += 1
                Next
            Else
                MsgBox("翻译的英文、中文配对列表数据过少！", MsgBoxStyle.Critical, "消息")
                OK = False
            End If
        End If
        If OK = False Then GoTo SL3
        ' The license file is expected next to the executable, at AppPath.
        Dim pdfLicense As Aspose.Pdf.License = New Aspose.Pdf.License()
        pdfLicense.SetLicense(AppPath & "\Aspose.Pdf.lic")


        Dim doc As Aspose.Pdf.Document = New Aspose.Pdf.Document(LSrcPdf.Text)
        Dim Pf As Integer
        Dim soc As String = ""
        Dim W As Integer
        Dim H As Integer
        Dim sj As Integer
        Dim Oadd As Boolean
        ' Font size and font come from the combo boxes. The size is converted implicitly from the
        ' combo text, and the font name must match an installed family, which the load handler
        ' lists.
        Dim Ts As Aspose.Pdf.Text.TextState = New Aspose.Pdf.Text.TextState()
        Ts.FontSize = CmbFontSize.Text
        Ts.Font = Aspose.Pdf.Text.FontRepository.FindFont(CmbFontname.Text, True)
        If Not doc Is Nothing Then
            doc.Decrypt()
            Dim PageCount = doc.Pages.Count
            If PageCount >= 2 Then
                Dim tm As Integer = PageCount
                subc = 2
                ' Only even pages are read (2, 4, 6...). The labels go onto the odd page before
                ' each one.
                Do While subc <= tm
                    Lst.Text = "状态：处理中..." & subc & "/" & PageCount
                    Application.DoEvents()
                    ' The ".+" regular expression absorbs every non-empty text fragment on the
                    ' page.
                    Dim ta As Aspose.Pdf.Text.TextFragmentAbsorber = New Aspose.Pdf.Text.TextFragmentAbsorber(".+", New Aspose.Pdf.Text.TextSearchOptions(True))
                    doc.Pages(subc).Accept(ta)
                    Dim Tfc = ta.TextFragments
                    If Tfc.Count > 0 Then
                        Pf = 0
                        soc = ""
                        Dim Tfci As Integer = Tfc.Count
                        Dim Ic As Integer
                        Dim staf As Aspose.Pdf.Text.TextFragment
                        For Ic = 1 To Tfci
                            staf = Tfc(Ic)
                            If staf.Text.Contains("Qty Total:") Then
                                ' Mid is 1-based, and "Qty Total:" is 10 characters, so for "Qty
                                ' Total: 3" Mid(…, 11) gives " 3" and Val returns 3.
                                Pf = Val(Mid(staf.Text, 11))
                            Else
                                ' Fragments right of x=200 are item candidates. The last one seen
                                ' before the quantity is found is the one used.
                                If staf.Position.XIndent > 200 Then
                                    soc = staf.Text.Trim
                                End If
                            End If
                            ' Lookup starts once a positive quantity and an item of more than
                            ' three characters are known. Because of the Exit For below, only one
                            ' label is stamped per page.
                            If Pf > 0 And soc.Length > 3 Then
                                If ChIgnoreCase.Checked Then
                                    soc = soc.ToLower
                                End If
                                Dim Tsd As Integer = 0
                                Oadd = False
                                ' A match is an exact key match, or, with ChOmitSpace, a match
                                ' after all spaces are removed from both sides. The first match
                                ' wins, so duplicate keys are resolved by list order.
                                For Each sd As String In Soo
                                    If sd = soc Then
                                        soc = STab(Tsd)
                                        Oadd = True
                                        Exit For
                                    End If
                                    If ChOmitSpace.Checked And sd.Replace(" ", "") = soc.Replace(" ", "") Then
                                        soc = STab(Tsd)
                                        Oadd = True
                                        Exit For
                                    End If
                                    Tsd += 1
                                Next
                                ' An unknown item is added as a pair mapping to itself and
                                ' prepended to the saved list text. This way, later pages reuse
                                ' it, and the user sees it at the top of the written file.
                                If Oadd = False Then
                                    Smax += 1
                                    ReDim Preserve Soo(0 To Smax)
                                    ReDim Preserve STab(0 To Smax)
                                    soc = Replace(soc, "order id: ", "")
                                    Soo(Smax) = soc
                                    STab(Smax) = soc
                                    If ChTab.Checked Then
                                        SPListOld = soc & vbTab & soc & vbCrLf & SPListOld
                                    Else
                                        SPListOld = soc & CmbSeparator.Text & soc & vbCrLf & SPListOld
                                    End If
                                    Insert += 1
                                End If
                                W = doc.Pages(subc - 1).PageInfo.Width
                                H = doc.Pages(subc - 1).PageInfo.Height
                                Dim ts2 As Aspose.Pdf.TextStamp = New Aspose.Pdf.TextStamp(soc & "*" & Pf, Ts)
                                ts2.TextState.Font = Aspose.Pdf.Text.FontRepository.FindFont(CmbFontname.Text, True)
                                ts2.Background = False
                                If Oadd = False Then
                                    ' Positions are given per thousand of the page size: with
                                    ' NXPos 500 on a 595-wide page a known item lands at 297.5,
                                    ' while an unknown one is shifted left by the 0.75 factor to
                                    ' 223.1.
                                    ts2.XIndent = NXPos.Value * W * 0.75 / 1000
                                    ts2.TextState.FontSize = CmbFontSize.Text '新标题的字体大小更改
                                Else
                                    ts2.XIndent = NXPos.Value * W / 1000
                                    ts2.TextState.FontSize = CmbFontSize.Text '新标题的字体大小更改
                                End If
                                ts2.YIndent = H * NYPos.Value / 1000
                                doc.Pages(subc - 1).AddStamp(ts2)
                                Exit For '找到一个就不在找了
                            End If
                        Next
                    End If
                    ' Without validation, processing stops after page 4, so only pages 2 and 4 get
                    ' labels on pages 1 and 3.
                    If IsValidated = False And subc >= 4 Then
                        Exit Do
                    End If
                    subc += 2
                Loop
                ' Deleting from the highest page number down keeps the lower even page numbers
                ' valid while pages are removed.
                For sj = subc To 2 Step -2
                    doc.Pages.Delete(sj)
                Next
                ' From here on a failure in saving or in writing the list jumps to SL2, which
                ' disposes the document and reports the error.
                On Error GoTo SL2
                doc.Save(DestF)
                doc.Dispose()
                doc = Nothing
                If Insert Then
                    If OptFromTxt.Checked Then
                        ' The grown list overwrites the chosen text file, and the file is then
                        ' opened in Notepad for the user to fill in the missing translations.
                        IO.File.WriteAllText(LFromTxt.Text, SPListOld, System.Text.Encoding.Default)
                        MsgBox("处理完毕！所给定的源Txt文档中缺失" & Insert & "个商品，请查看最新版的Txt源文件！", vbInformation Or vbOKOnly, "消息")
                        On Error Resume Next
                        Shell("notepad.exe """ & LFromTxt.Text & """", AppWinStyle.NormalFocus)
                    Else
                        Dim F1 As String
                        ' In text-box mode the grown list is written to a fixed file name next to
                        ' the output PDF and also copied back into the text box.
                        F1 = IO.Path.GetDirectoryName(DestF) & "/我的查找替换对.txt"
                        IO.File.WriteAllText(F1, SPListOld, System.Text.Encoding.Default)
                        TPairList.Text = SPListOld
                        MsgBox("处理完毕！所给定的源Txt文档中缺失" & Insert & "个商品，请查看最新版的Txt源文件！", vbInformation Or vbOKOnly, "消息")
                        On Error Resume Next
                        Shell("explorer.exe /select,""" & F1 & """", AppWinStyle.NormalFocus)
                        Shell("notepad.exe """ & F1 & """", AppWinStyle.NormalFocus)

                    End If
                Else
                    MsgBox("处理完毕！", vbInformation Or vbOKOnly, "消息")
                End If
                ' Only a failed save or list write goes to SL2; opening the files afterwards may fail.
                On Error Resume Next
                Shell("explorer.exe /select,""" & DestF & """", AppWinStyle.NormalFocus)
            Else
                MsgBox("源Pdf文件无法打开，处理失败！", vbCritical Or vbOKOnly, "消息")
            End If
        Else
            MsgBox("源Pdf文件无法打开，处理失败！", vbCritical Or vbOKOnly, "消息")
        End If
        GoTo SL3
SL2:
        ' Error path for the save or list write; it falls through to SL3 so the controls are
        ' always re-enabled.
        If Not doc Is Nothing Then doc.Dispose()
        doc = Nothing
        MsgBox("输出文件保存失败！" & vbCrLf & Err.Description, vbCritical Or vbOKOnly, "消息")
SL3:
        ' Shared exit for every path, including invalid pair input, restoring the controls
        ' disabled at the start.
        Grp.Enabled = True
        InRun = False
        CmdPdfFile.Enabled = True
        CmdSaveAs.Enabled = True
        CmdDo.Enabled = True
    End Sub

    Private Sub ChTab_CheckedChanged(sender As Object, e As EventArgs) Handles ChTab.CheckedChanged
        CmbSeparator.Enabled = Not ChTab.Checked
    End Sub

    ''' <summary>
    ''' Loads every installed font family name into the font combo and records the executable folder
    ''' used to find the license file.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FormUnloaded = False
        Dim F As FontFamily
        For Each F In FontFamily.Families
            CmbFontname.Items.Add(F.Name)
        Next
        AppPath = IO.Path.GetDirectoryName(Application.ExecutablePath)
    End Sub

    Private Sub Lst_Click(sender As Object, e As EventArgs) Handles Lst.Click

    End Sub

    ''' <summary>
    ''' Closing needs confirmation. Once confirmed, FormUnloaded is set, which also ends the polling
    ''' loop in VIPLogin.
    ''' </summary>
    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Dim Rx As Integer
        Rx = MsgBox("返回主界面？", vbDefaultButton2 Or vbInformation Or vbOKCancel, "消息")
        If Rx = vbCancel Then
            e.Cancel = True
            Exit Sub
        End If
        通用.FormUnloaded = True
    End Sub
End Class
