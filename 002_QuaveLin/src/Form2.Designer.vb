<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form2
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form2))
        Me.OpenFileD = New System.Windows.Forms.OpenFileDialog()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.NYPos = New System.Windows.Forms.NumericUpDown()
        Me.NXPos = New System.Windows.Forms.NumericUpDown()
        Me.CmbFontSize = New System.Windows.Forms.ComboBox()
        Me.CmbFontname = New System.Windows.Forms.ComboBox()
        Me.FolderOp = New System.Windows.Forms.FolderBrowserDialog()
        Me.ChUpAdd = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ChTab = New System.Windows.Forms.CheckBox()
        Me.Grp = New System.Windows.Forms.GroupBox()
        Me.Lst = New System.Windows.Forms.Label()
        Me.CmbSeparator = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TPairList = New System.Windows.Forms.TextBox()
        Me.LFromTxt = New System.Windows.Forms.Label()
        Me.CmdTxt = New System.Windows.Forms.Button()
        Me.RFromTextBox = New System.Windows.Forms.RadioButton()
        Me.OptFromTxt = New System.Windows.Forms.RadioButton()
        Me.LSaveAsDir = New System.Windows.Forms.Label()
        Me.CmdPdfFile = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CmdDo = New System.Windows.Forms.Button()
        Me.LSaveAs = New System.Windows.Forms.Label()
        Me.LSrcPdf = New System.Windows.Forms.Label()
        Me.CmdSaveAs = New System.Windows.Forms.Button()
        Me.ChOmitSpace = New System.Windows.Forms.CheckBox()
        Me.ChIgnoreCase = New System.Windows.Forms.CheckBox()
        CType(Me.NYPos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NXPos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Grp.SuspendLayout()
        Me.SuspendLayout()
        '
        'OpenFileD
        '
        Me.OpenFileD.FileName = "需要处理的Pdf文件"
        Me.OpenFileD.Filter = "Pdf|*.pdf"
        Me.OpenFileD.Title = "请指定待处理的Pdf文件"
        '
        'NYPos
        '
        Me.NYPos.Location = New System.Drawing.Point(545, 238)
        Me.NYPos.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NYPos.Name = "NYPos"
        Me.NYPos.Size = New System.Drawing.Size(43, 21)
        Me.NYPos.TabIndex = 12
        Me.ToolTip1.SetToolTip(Me.NYPos, "y起点坐标相对于页面高度的千分之几的比例")
        Me.NYPos.Value = New Decimal(New Integer() {65, 0, 0, 0})
        '
        'NXPos
        '
        Me.NXPos.Location = New System.Drawing.Point(449, 239)
        Me.NXPos.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NXPos.Name = "NXPos"
        Me.NXPos.Size = New System.Drawing.Size(47, 21)
        Me.NXPos.TabIndex = 12
        Me.ToolTip1.SetToolTip(Me.NXPos, "x起点坐标相对于页面宽度的千分之几的比例")
        Me.NXPos.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'CmbFontSize
        '
        Me.CmbFontSize.FormatString = "N2"
        Me.CmbFontSize.FormattingEnabled = True
        Me.CmbFontSize.Location = New System.Drawing.Point(225, 238)
        Me.CmbFontSize.Name = "CmbFontSize"
        Me.CmbFontSize.Size = New System.Drawing.Size(49, 20)
        Me.CmbFontSize.TabIndex = 9
        Me.CmbFontSize.Text = "14"
        Me.ToolTip1.SetToolTip(Me.CmbFontSize, "字号")
        '
        'CmbFontname
        '
        Me.CmbFontname.FormattingEnabled = True
        Me.CmbFontname.Location = New System.Drawing.Point(24, 239)
        Me.CmbFontname.Name = "CmbFontname"
        Me.CmbFontname.Size = New System.Drawing.Size(195, 20)
        Me.CmbFontname.TabIndex = 9
        Me.CmbFontname.Text = "微软雅黑"
        Me.ToolTip1.SetToolTip(Me.CmbFontname, "字体")
        '
        'ChUpAdd
        '
        Me.ChUpAdd.AutoSize = True
        Me.ChUpAdd.Checked = True
        Me.ChUpAdd.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChUpAdd.Location = New System.Drawing.Point(346, 69)
        Me.ChUpAdd.Name = "ChUpAdd"
        Me.ChUpAdd.Size = New System.Drawing.Size(234, 16)
        Me.ChUpAdd.TabIndex = 13
        Me.ChUpAdd.Text = "自动添加不存在的英文-中文翻译配对对"
        Me.ChUpAdd.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(280, 241)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(329, 12)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "文本添加在页面中的起点坐标x=         ‰，y=         ‰"
        '
        'ChTab
        '
        Me.ChTab.AutoSize = True
        Me.ChTab.Location = New System.Drawing.Point(243, 274)
        Me.ChTab.Name = "ChTab"
        Me.ChTab.Size = New System.Drawing.Size(84, 16)
        Me.ChTab.TabIndex = 10
        Me.ChTab.Text = "制表符分隔"
        Me.ChTab.UseVisualStyleBackColor = True
        '
        'Grp
        '
        Me.Grp.Controls.Add(Me.ChIgnoreCase)
        Me.Grp.Controls.Add(Me.ChOmitSpace)
        Me.Grp.Controls.Add(Me.ChUpAdd)
        Me.Grp.Controls.Add(Me.NYPos)
        Me.Grp.Controls.Add(Me.NXPos)
        Me.Grp.Controls.Add(Me.Label3)
        Me.Grp.Controls.Add(Me.ChTab)
        Me.Grp.Controls.Add(Me.CmbFontSize)
        Me.Grp.Controls.Add(Me.CmbFontname)
        Me.Grp.Controls.Add(Me.Lst)
        Me.Grp.Controls.Add(Me.CmbSeparator)
        Me.Grp.Controls.Add(Me.Label2)
        Me.Grp.Controls.Add(Me.TPairList)
        Me.Grp.Controls.Add(Me.LFromTxt)
        Me.Grp.Controls.Add(Me.CmdTxt)
        Me.Grp.Controls.Add(Me.RFromTextBox)
        Me.Grp.Controls.Add(Me.OptFromTxt)
        Me.Grp.Location = New System.Drawing.Point(14, 75)
        Me.Grp.Name = "Grp"
        Me.Grp.Size = New System.Drawing.Size(618, 304)
        Me.Grp.TabIndex = 15
        Me.Grp.TabStop = False
        Me.Grp.Text = "翻译配对设置："
        '
        'Lst
        '
        Me.Lst.AutoSize = True
        Me.Lst.Location = New System.Drawing.Point(523, 274)
        Me.Lst.Name = "Lst"
        Me.Lst.Size = New System.Drawing.Size(77, 12)
        Me.Lst.TabIndex = 8
        Me.Lst.Text = "状态：未就绪"
        '
        'CmbSeparator
        '
        Me.CmbSeparator.FormattingEnabled = True
        Me.CmbSeparator.Items.AddRange(New Object() {"、", "#", "|", "\", "/", "@", "*", "+", "="})
        Me.CmbSeparator.Location = New System.Drawing.Point(191, 272)
        Me.CmbSeparator.Name = "CmbSeparator"
        Me.CmbSeparator.Size = New System.Drawing.Size(46, 20)
        Me.CmbSeparator.TabIndex = 4
        Me.CmbSeparator.Text = "、"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 275)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(185, 12)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "英文、中文配对内容的分隔字符："
        '
        'TPairList
        '
        Me.TPairList.Enabled = False
        Me.TPairList.Location = New System.Drawing.Point(18, 93)
        Me.TPairList.Multiline = True
        Me.TPairList.Name = "TPairList"
        Me.TPairList.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TPairList.Size = New System.Drawing.Size(594, 136)
        Me.TPairList.TabIndex = 3
        Me.TPairList.Text = resources.GetString("TPairList.Text")
        '
        'LFromTxt
        '
        Me.LFromTxt.AutoSize = True
        Me.LFromTxt.Location = New System.Drawing.Point(79, 44)
        Me.LFromTxt.Name = "LFromTxt"
        Me.LFromTxt.Size = New System.Drawing.Size(239, 12)
        Me.LFromTxt.TabIndex = 2
        Me.LFromTxt.Text = "翻译英文、中文配对列表数据txt文件未指定"
        '
        'CmdTxt
        '
        Me.CmdTxt.Location = New System.Drawing.Point(29, 41)
        Me.CmdTxt.Name = "CmdTxt"
        Me.CmdTxt.Size = New System.Drawing.Size(41, 19)
        Me.CmdTxt.TabIndex = 1
        Me.CmdTxt.Text = "+..."
        Me.CmdTxt.UseVisualStyleBackColor = True
        '
        'RFromTextBox
        '
        Me.RFromTextBox.AutoSize = True
        Me.RFromTextBox.Location = New System.Drawing.Point(18, 66)
        Me.RFromTextBox.Name = "RFromTextBox"
        Me.RFromTextBox.Size = New System.Drawing.Size(287, 16)
        Me.RFromTextBox.TabIndex = 0
        Me.RFromTextBox.Text = "翻译的英文、中文配对来源于人工自定义配对列表"
        Me.RFromTextBox.UseVisualStyleBackColor = True
        '
        'OptFromTxt
        '
        Me.OptFromTxt.AutoSize = True
        Me.OptFromTxt.Checked = True
        Me.OptFromTxt.Location = New System.Drawing.Point(18, 19)
        Me.OptFromTxt.Name = "OptFromTxt"
        Me.OptFromTxt.Size = New System.Drawing.Size(245, 16)
        Me.OptFromTxt.TabIndex = 0
        Me.OptFromTxt.TabStop = True
        Me.OptFromTxt.Text = "翻译的英文、中文配对来源于本地txt文件"
        Me.OptFromTxt.UseVisualStyleBackColor = True
        '
        'LSaveAsDir
        '
        Me.LSaveAsDir.AutoSize = True
        Me.LSaveAsDir.Location = New System.Drawing.Point(72, 54)
        Me.LSaveAsDir.Name = "LSaveAsDir"
        Me.LSaveAsDir.Size = New System.Drawing.Size(161, 12)
        Me.LSaveAsDir.TabIndex = 14
        Me.LSaveAsDir.Text = "处理后另存到的文件夹未指定"
        '
        'CmdPdfFile
        '
        Me.CmdPdfFile.Location = New System.Drawing.Point(2, 3)
        Me.CmdPdfFile.Name = "CmdPdfFile"
        Me.CmdPdfFile.Size = New System.Drawing.Size(171, 27)
        Me.CmdPdfFile.TabIndex = 8
        Me.CmdPdfFile.Text = "指定待处理的Pdf文件(&F)..."
        Me.CmdPdfFile.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 36)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(119, 12)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "待处理的Pdf源文件："
        '
        'CmdDo
        '
        Me.CmdDo.Location = New System.Drawing.Point(277, 7)
        Me.CmdDo.Name = "CmdDo"
        Me.CmdDo.Size = New System.Drawing.Size(77, 21)
        Me.CmdDo.TabIndex = 10
        Me.CmdDo.Text = "批处理(&R)"
        Me.CmdDo.UseVisualStyleBackColor = True
        '
        'LSaveAs
        '
        Me.LSaveAs.AutoSize = True
        Me.LSaveAs.Location = New System.Drawing.Point(10, 55)
        Me.LSaveAs.Name = "LSaveAs"
        Me.LSaveAs.Size = New System.Drawing.Size(53, 12)
        Me.LSaveAs.TabIndex = 13
        Me.LSaveAs.Text = "另存到："
        '
        'LSrcPdf
        '
        Me.LSrcPdf.AutoSize = True
        Me.LSrcPdf.Location = New System.Drawing.Point(123, 37)
        Me.LSrcPdf.Name = "LSrcPdf"
        Me.LSrcPdf.Size = New System.Drawing.Size(143, 12)
        Me.LSrcPdf.TabIndex = 12
        Me.LSrcPdf.Text = "待处理的源Pdf文件未指定"
        '
        'CmdSaveAs
        '
        Me.CmdSaveAs.Location = New System.Drawing.Point(177, 5)
        Me.CmdSaveAs.Name = "CmdSaveAs"
        Me.CmdSaveAs.Size = New System.Drawing.Size(95, 24)
        Me.CmdSaveAs.TabIndex = 9
        Me.CmdSaveAs.Text = "另存到(&S)..."
        Me.CmdSaveAs.UseVisualStyleBackColor = True
        '
        'ChOmitSpace
        '
        Me.ChOmitSpace.AutoSize = True
        Me.ChOmitSpace.Checked = True
        Me.ChOmitSpace.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChOmitSpace.Location = New System.Drawing.Point(346, 272)
        Me.ChOmitSpace.Name = "ChOmitSpace"
        Me.ChOmitSpace.Size = New System.Drawing.Size(72, 16)
        Me.ChOmitSpace.TabIndex = 15
        Me.ChOmitSpace.Text = "忽略空格"
        Me.ToolTip1.SetToolTip(Me.ChOmitSpace, "中文、英文中的空格忽略，比如 A  BC跟ABC是等效的，属于命中")
        Me.ChOmitSpace.UseVisualStyleBackColor = True
        '
        'ChIgnoreCase
        '
        Me.ChIgnoreCase.AutoSize = True
        Me.ChIgnoreCase.Checked = True
        Me.ChIgnoreCase.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChIgnoreCase.Location = New System.Drawing.Point(424, 271)
        Me.ChIgnoreCase.Name = "ChIgnoreCase"
        Me.ChIgnoreCase.Size = New System.Drawing.Size(84, 16)
        Me.ChIgnoreCase.TabIndex = 16
        Me.ChIgnoreCase.Text = "忽略大小写"
        Me.ChIgnoreCase.UseVisualStyleBackColor = True
        '
        'Form2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(643, 387)
        Me.Controls.Add(Me.Grp)
        Me.Controls.Add(Me.LSaveAsDir)
        Me.Controls.Add(Me.CmdPdfFile)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CmdDo)
        Me.Controls.Add(Me.LSaveAs)
        Me.Controls.Add(Me.LSrcPdf)
        Me.Controls.Add(Me.CmdSaveAs)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(659, 426)
        Me.MinimumSize = New System.Drawing.Size(659, 426)
        Me.Name = "Form2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "蓝鲸⊙星海万能工具箱：Pdf处理"
        Me.Text = "蓝鲸⊙星海万能工具箱：Pdf处理"
        CType(Me.NYPos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NXPos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Grp.ResumeLayout(False)
        Me.Grp.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents OpenFileD As OpenFileDialog
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents NYPos As NumericUpDown
    Friend WithEvents NXPos As NumericUpDown
    Friend WithEvents CmbFontSize As ComboBox
    Friend WithEvents CmbFontname As ComboBox
    Friend WithEvents FolderOp As FolderBrowserDialog
    Friend WithEvents ChUpAdd As CheckBox
    Friend WithEvents Label3 As Label
    Friend WithEvents ChTab As CheckBox
    Friend WithEvents Grp As GroupBox
    Friend WithEvents Lst As Label
    Friend WithEvents CmbSeparator As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents TPairList As TextBox
    Friend WithEvents LFromTxt As Label
    Friend WithEvents CmdTxt As Button
    Friend WithEvents RFromTextBox As RadioButton
    Friend WithEvents OptFromTxt As RadioButton
    Friend WithEvents LSaveAsDir As Label
    Friend WithEvents CmdPdfFile As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents CmdDo As Button
    Friend WithEvents LSaveAs As Label
    Friend WithEvents LSrcPdf As Label
    Friend WithEvents CmdSaveAs As Button
    Friend WithEvents ChOmitSpace As CheckBox
    Friend WithEvents ChIgnoreCase As CheckBox
End Class
