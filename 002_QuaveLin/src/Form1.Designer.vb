Partial Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.MainMenu = New System.Windows.Forms.MenuStrip()
        Me.MenuFiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuSubAddFiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuSubReadFiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuSubInputDir = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuSubOutputDir = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuSubFilesClear = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuSubCloseReturn = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuOperations = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuOpRun = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuOpMergerMedia = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuOpSavePages = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuOpAddPagesInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuOpsDelFiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStop = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuNextFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuDel = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuPause = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuResume = New System.Windows.Forms.ToolStripMenuItem()
        Me.TOutputDir = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TInputDir = New System.Windows.Forms.TextBox()
        Me.CmbAPdfList = New System.Windows.Forms.ComboBox()
        Me.CmdAPdf = New System.Windows.Forms.Button()
        Me.CmbBPdfList = New System.Windows.Forms.ComboBox()
        Me.CmdBPdf = New System.Windows.Forms.Button()
        Me.CmbCPdfList = New System.Windows.Forms.ComboBox()
        Me.CmdCPdf = New System.Windows.Forms.Button()
        Me.ChMamalDrawByAdobe = New System.Windows.Forms.CheckBox()
        Me.CmbPageData = New System.Windows.Forms.ComboBox()
        Me.TDrawDataPattern = New System.Windows.Forms.TextBox()
        Me.TPdfToImagesRange = New System.Windows.Forms.TextBox()
        Me.NPdfToImageDPI = New System.Windows.Forms.NumericUpDown()
        Me.ChSaveAsXls = New System.Windows.Forms.CheckBox()
        Me.NQuality = New System.Windows.Forms.NumericUpDown()
        Me.LScrPdfFrom = New System.Windows.Forms.Label()
        Me.NPdfInsertEnd = New System.Windows.Forms.NumericUpDown()
        Me.TPrintPageRange = New System.Windows.Forms.TextBox()
        Me.LBackPage = New System.Windows.Forms.Label()
        Me.CmdSetCopies = New System.Windows.Forms.Button()
        Me.ChIncrementPrint = New System.Windows.Forms.CheckBox()
        Me.TPrintToken = New System.Windows.Forms.TextBox()
        Me.ChReversePrint = New System.Windows.Forms.CheckBox()
        Me.ChReplacePrint = New System.Windows.Forms.CheckBox()
        Me.ChWhiteBlackPrint = New System.Windows.Forms.CheckBox()
        Me.ChKeepDir = New System.Windows.Forms.CheckBox()
        Me.OptPdfWord = New System.Windows.Forms.RadioButton()
        Me.NPrintNoBits = New System.Windows.Forms.NumericUpDown()
        Me.NPrintCopies = New System.Windows.Forms.NumericUpDown()
        Me.TDualRange = New System.Windows.Forms.TextBox()
        Me.NPrintPageNo = New System.Windows.Forms.NumericUpDown()
        Me.NPrintInsert = New System.Windows.Forms.NumericUpDown()
        Me.ChWordToPdf = New System.Windows.Forms.CheckBox()
        Me.LLogoFile = New System.Windows.Forms.Label()
        Me.TTextLogo = New System.Windows.Forms.TextBox()
        Me.ChTextLogo = New System.Windows.Forms.CheckBox()
        Me.PColor = New System.Windows.Forms.PictureBox()
        Me.TVideoSize = New System.Windows.Forms.TextBox()
        Me.NTextSize = New System.Windows.Forms.NumericUpDown()
        Me.ChPdfSearchAllPage = New System.Windows.Forms.CheckBox()
        Me.NPdfLookPage = New System.Windows.Forms.NumericUpDown()
        Me.NPdfLookPage2 = New System.Windows.Forms.NumericUpDown()
        Me.ChRotateAnyAngle = New System.Windows.Forms.CheckBox()
        Me.NPdfPageRotate = New System.Windows.Forms.NumericUpDown()
        Me.NWaterPosX = New System.Windows.Forms.NumericUpDown()
        Me.NWaterPosY = New System.Windows.Forms.NumericUpDown()
        Me.NImgCoupleRow = New System.Windows.Forms.NumericUpDown()
        Me.NImgCoupleCol = New System.Windows.Forms.NumericUpDown()
        Me.NPdfWaterPage = New System.Windows.Forms.NumericUpDown()
        Me.CmdWaterAdd = New System.Windows.Forms.Button()
        Me.LHidePre = New System.Windows.Forms.Label()
        Me.NWaterFontSize = New System.Windows.Forms.NumericUpDown()
        Me.ChB = New System.Windows.Forms.CheckBox()
        Me.PicWaterColor = New System.Windows.Forms.PictureBox()
        Me.CmbDPdfList = New System.Windows.Forms.ComboBox()
        Me.CmbPdfWaterPos2 = New System.Windows.Forms.ComboBox()
        Me.NWaterPosX2 = New System.Windows.Forms.NumericUpDown()
        Me.NWaterPosY2 = New System.Windows.Forms.NumericUpDown()
        Me.CmbWaterText = New System.Windows.Forms.ComboBox()
        Me.LPicSY = New System.Windows.Forms.Label()
        Me.NPrePage = New System.Windows.Forms.NumericUpDown()
        Me.CmbPdfWaterPages = New System.Windows.Forms.ComboBox()
        Me.NRotateAngle = New System.Windows.Forms.NumericUpDown()
        Me.NSYOpacity = New System.Windows.Forms.NumericUpDown()
        Me.PicPre = New System.Windows.Forms.PictureBox()
        Me.CmbPdfPairedWater = New System.Windows.Forms.ComboBox()
        Me.ChSizeNotSame = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CmbFunction = New System.Windows.Forms.ComboBox()
        Me.LFilesList = New System.Windows.Forms.Label()
        Me.PageGrid = New System.Windows.Forms.DataGridView()
        Me.DGCheck = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGFilename = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGFileExtension = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGPath = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGPages = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGVideos = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGAudios = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGPics = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FO = New System.Windows.Forms.FolderBrowserDialog()
        Me.FileOpen = New System.Windows.Forms.OpenFileDialog()
        Me.PrintProgressBar = New System.Windows.Forms.ProgressBar()
        Me.ChSubFolder = New System.Windows.Forms.CheckBox()
        Me.SaveFileDG = New System.Windows.Forms.SaveFileDialog()
        Me.Grp1 = New System.Windows.Forms.GroupBox()
        Me.NMerge = New System.Windows.Forms.NumericUpDown()
        Me.ChMergeNAsOne = New System.Windows.Forms.CheckBox()
        Me.ChPdfImage = New System.Windows.Forms.CheckBox()
        Me.CmdPdfMerge = New System.Windows.Forms.Button()
        Me.CmbPdfRenameRule = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TMergePdfName = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ChSaveInsitu = New System.Windows.Forms.CheckBox()
        Me.ChDelAfterMergeOrConvert = New System.Windows.Forms.CheckBox()
        Me.ChToPdfAndMerge = New System.Windows.Forms.CheckBox()
        Me.ChEachPicToPdf = New System.Windows.Forms.CheckBox()
        Me.ChPdfMergeFromPics = New System.Windows.Forms.CheckBox()
        Me.ChDPdfList = New System.Windows.Forms.CheckBox()
        Me.ChCPdfList = New System.Windows.Forms.CheckBox()
        Me.CmdDPdf = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CmbPdfMergeMode = New System.Windows.Forms.ComboBox()
        Me.ChSaveAs = New System.Windows.Forms.CheckBox()
        Me.Grp2 = New System.Windows.Forms.GroupBox()
        Me.NBrackets = New System.Windows.Forms.NumericUpDown()
        Me.NTableColNo = New System.Windows.Forms.NumericUpDown()
        Me.NTableRowNo = New System.Windows.Forms.NumericUpDown()
        Me.NTableNo = New System.Windows.Forms.NumericUpDown()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.ChDrawDataFirstValue = New System.Windows.Forms.CheckBox()
        Me.CmbDataPattern = New System.Windows.Forms.ComboBox()
        Me.ChEachPage = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ChDrawData = New System.Windows.Forms.CheckBox()
        Me.CmdDrawMedia = New System.Windows.Forms.Button()
        Me.ChDrawAndMergeAll = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.CmbDrawRenameMode = New System.Windows.Forms.ComboBox()
        Me.ChFilterQRCode = New System.Windows.Forms.CheckBox()
        Me.ChFilterSmallmg = New System.Windows.Forms.CheckBox()
        Me.CmbDrawAsImgType = New System.Windows.Forms.ComboBox()
        Me.CmbMuteTime = New System.Windows.Forms.ComboBox()
        Me.ChDrawPics = New System.Windows.Forms.CheckBox()
        Me.ChDrawVideos = New System.Windows.Forms.CheckBox()
        Me.ChDrawAudios = New System.Windows.Forms.CheckBox()
        Me.ChInsertMute = New System.Windows.Forms.CheckBox()
        Me.ChMergeAfter = New System.Windows.Forms.CheckBox()
        Me.ChMergeAndDel = New System.Windows.Forms.CheckBox()
        Me.ChSaveInSameFold = New System.Windows.Forms.CheckBox()
        Me.Grp3 = New System.Windows.Forms.GroupBox()
        Me.CmdRotatePre = New System.Windows.Forms.Button()
        Me.CmbPdfPageRotate = New System.Windows.Forms.ComboBox()
        Me.ChDelPdfPage = New System.Windows.Forms.CheckBox()
        Me.ChTrimAndMerger = New System.Windows.Forms.CheckBox()
        Me.ChAutoTrim = New System.Windows.Forms.CheckBox()
        Me.ChNonSplit = New System.Windows.Forms.CheckBox()
        Me.ChKeepSplit = New System.Windows.Forms.CheckBox()
        Me.ChToLongImage = New System.Windows.Forms.CheckBox()
        Me.CmbPageCopy = New System.Windows.Forms.ComboBox()
        Me.NPdfInsertStart = New System.Windows.Forms.NumericUpDown()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.CmbPdfInsert = New System.Windows.Forms.ComboBox()
        Me.NPdfSplitCol = New System.Windows.Forms.NumericUpDown()
        Me.NPdfSplitN = New System.Windows.Forms.NumericUpDown()
        Me.CmbSplitPdf = New System.Windows.Forms.ComboBox()
        Me.CmbDrawSpecial = New System.Windows.Forms.ComboBox()
        Me.ChDrawAllToOne = New System.Windows.Forms.CheckBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TPdfMemo = New System.Windows.Forms.TextBox()
        Me.CmdPagesHandle = New System.Windows.Forms.Button()
        Me.CmbPdfToImageType = New System.Windows.Forms.ComboBox()
        Me.ChPdfToImagesAll = New System.Windows.Forms.CheckBox()
        Me.CmbPageHandle = New System.Windows.Forms.ComboBox()
        Me.Grp4 = New System.Windows.Forms.GroupBox()
        Me.CmdBatPrints = New System.Windows.Forms.Button()
        Me.CmbPrintInsertPage = New System.Windows.Forms.ComboBox()
        Me.ChCollate = New System.Windows.Forms.CheckBox()
        Me.OptWord = New System.Windows.Forms.RadioButton()
        Me.OptPrintPdf = New System.Windows.Forms.RadioButton()
        Me.LPrintPay = New System.Windows.Forms.Label()
        Me.LSendPages = New System.Windows.Forms.Label()
        Me.LPrintStatus = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.NPrintPriceColor = New System.Windows.Forms.NumericUpDown()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.NPrintPrice = New System.Windows.Forms.NumericUpDown()
        Me.ChRecordSum = New System.Windows.Forms.CheckBox()
        Me.ChColorPrint = New System.Windows.Forms.CheckBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TReplacePrintList = New System.Windows.Forms.TextBox()
        Me.ChPrintInvert = New System.Windows.Forms.CheckBox()
        Me.NPrintEndNo = New System.Windows.Forms.NumericUpDown()
        Me.NPrintStartNo = New System.Windows.Forms.NumericUpDown()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.ChCustomCopies = New System.Windows.Forms.CheckBox()
        Me.ChBindBackPage = New System.Windows.Forms.CheckBox()
        Me.ChDualPage = New System.Windows.Forms.CheckBox()
        Me.CmbPrintRange = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.CmdSetPrinterProperties = New System.Windows.Forms.Button()
        Me.CmdSetAsDefaultPriner = New System.Windows.Forms.Button()
        Me.CmbColorPrinter = New System.Windows.Forms.ComboBox()
        Me.CmbPrinters = New System.Windows.Forms.ComboBox()
        Me.LRefreshPrinters = New System.Windows.Forms.Label()
        Me.Grp5 = New System.Windows.Forms.GroupBox()
        Me.GrpImgPdf = New System.Windows.Forms.GroupBox()
        Me.ChAddSpace = New System.Windows.Forms.CheckBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.LSize = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.CmbTextPosition = New System.Windows.Forms.ComboBox()
        Me.CmbLogoPosition = New System.Windows.Forms.ComboBox()
        Me.ChLogo = New System.Windows.Forms.CheckBox()
        Me.CmdPdfConverter = New System.Windows.Forms.Button()
        Me.NPdfPlayTime = New System.Windows.Forms.NumericUpDown()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.CmbPdfConvertTo = New System.Windows.Forms.ComboBox()
        Me.CD = New System.Windows.Forms.ColorDialog()
        Me.Grp6 = New System.Windows.Forms.GroupBox()
        Me.ChPdfRanameByTitle = New System.Windows.Forms.CheckBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.CmbPdfPageRange = New System.Windows.Forms.ComboBox()
        Me.GrpDel = New System.Windows.Forms.GroupBox()
        Me.ChPdfKeepPageNo = New System.Windows.Forms.CheckBox()
        Me.ChPdfDelStampTextWater = New System.Windows.Forms.CheckBox()
        Me.ChPdfDelStampAnno = New System.Windows.Forms.CheckBox()
        Me.ChPdfDelHyper = New System.Windows.Forms.CheckBox()
        Me.ChPdfDelBookmark = New System.Windows.Forms.CheckBox()
        Me.ChPdfDelUrl = New System.Windows.Forms.CheckBox()
        Me.ChPdfDelFooter = New System.Windows.Forms.CheckBox()
        Me.ChPdfDelHeader = New System.Windows.Forms.CheckBox()
        Me.CmbPdfDataMode = New System.Windows.Forms.ComboBox()
        Me.CmbPdfSearchAndReplaceText = New System.Windows.Forms.ComboBox()
        Me.TPdfSearchReport = New System.Windows.Forms.TextBox()
        Me.CmdPdfLook = New System.Windows.Forms.Button()
        Me.ChPdfSearchAndReplace = New System.Windows.Forms.CheckBox()
        Me.ChPdfSearchAndHighLight = New System.Windows.Forms.CheckBox()
        Me.ChPdfSearchAndDel = New System.Windows.Forms.CheckBox()
        Me.ChPdfSearchRex = New System.Windows.Forms.CheckBox()
        Me.TPdfSearchKey = New System.Windows.Forms.TextBox()
        Me.Grp7 = New System.Windows.Forms.GroupBox()
        Me.ChSYTextOnly = New System.Windows.Forms.CheckBox()
        Me.PCavas = New System.Windows.Forms.PictureBox()
        Me.CmbDelPicIndex = New System.Windows.Forms.ComboBox()
        Me.TDelWaterText = New System.Windows.Forms.TextBox()
        Me.CmdPickImg = New System.Windows.Forms.Button()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.CmdWaterPre = New System.Windows.Forms.Button()
        Me.LWater = New System.Windows.Forms.Label()
        Me.CmbWaterFontname = New System.Windows.Forms.ComboBox()
        Me.CmdAddWater = New System.Windows.Forms.Button()
        Me.CmbDelWater = New System.Windows.Forms.ComboBox()
        Me.ChWaterOpacity = New System.Windows.Forms.CheckBox()
        Me.ChWaterRotate = New System.Windows.Forms.CheckBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.CmbPdfWaterPos = New System.Windows.Forms.ComboBox()
        Me.CmbPdfWaters = New System.Windows.Forms.ComboBox()
        Me.RPdfWaterRemoval = New System.Windows.Forms.RadioButton()
        Me.RPdfWaterAdd = New System.Windows.Forms.RadioButton()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.PicFor = New System.Windows.Forms.PictureBox()
        Me.LWaterPre = New System.Windows.Forms.Label()
        Me.ChInsertUpdateDatetime = New System.Windows.Forms.CheckBox()
        Me.LInSert = New System.Windows.Forms.Label()
        Me.NInsertX = New System.Windows.Forms.NumericUpDown()
        Me.NInsertY = New System.Windows.Forms.NumericUpDown()
        Me.NInsertSize = New System.Windows.Forms.NumericUpDown()
        Me.LInsertScale = New System.Windows.Forms.Label()
        Me.MainMenu.SuspendLayout()
        CType(Me.NPdfToImageDPI, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NQuality, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NPdfInsertEnd, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NPrintNoBits, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NPrintCopies, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NPrintPageNo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NPrintInsert, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NTextSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NPdfLookPage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NPdfLookPage2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NPdfPageRotate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NWaterPosX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NWaterPosY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NImgCoupleRow, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NImgCoupleCol, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NPdfWaterPage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NWaterFontSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PicWaterColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NWaterPosX2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NWaterPosY2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NPrePage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NRotateAngle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NSYOpacity, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PicPre, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PageGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Grp1.SuspendLayout()
        CType(Me.NMerge, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Grp2.SuspendLayout()
        CType(Me.NBrackets, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NTableColNo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NTableRowNo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NTableNo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Grp3.SuspendLayout()
        CType(Me.NPdfInsertStart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NPdfSplitCol, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NPdfSplitN, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Grp4.SuspendLayout()
        CType(Me.NPrintPriceColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NPrintPrice, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NPrintEndNo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NPrintStartNo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Grp5.SuspendLayout()
        Me.GrpImgPdf.SuspendLayout()
        CType(Me.NPdfPlayTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Grp6.SuspendLayout()
        Me.GrpDel.SuspendLayout()
        Me.Grp7.SuspendLayout()
        CType(Me.PCavas, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PicFor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NInsertX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NInsertY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NInsertSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainMenu
        '
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuFiles, Me.MenuOperations, Me.MenuStop, Me.MenuNextFile, Me.MenuDel, Me.MenuPause, Me.MenuResume})
        Me.MainMenu.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu.Name = "MainMenu"
        Me.MainMenu.Size = New System.Drawing.Size(972, 25)
        Me.MainMenu.TabIndex = 0
        Me.MainMenu.Text = "MainMenu"
        '
        'MenuFiles
        '
        Me.MenuFiles.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuSubAddFiles, Me.MenuSubReadFiles, Me.MenuSubInputDir, Me.MenuSubOutputDir, Me.MenuSubFilesClear, Me.MenuSubCloseReturn})
        Me.MenuFiles.Name = "MenuFiles"
        Me.MenuFiles.Size = New System.Drawing.Size(58, 21)
        Me.MenuFiles.Text = "文件(&F)"
        '
        'MenuSubAddFiles
        '
        Me.MenuSubAddFiles.Name = "MenuSubAddFiles"
        Me.MenuSubAddFiles.Size = New System.Drawing.Size(212, 22)
        Me.MenuSubAddFiles.Tag = "添加Pdf文件入列表(&A)..."
        Me.MenuSubAddFiles.Text = "添加Pdf文件入列表(&A)..."
        '
        'MenuSubReadFiles
        '
        Me.MenuSubReadFiles.Name = "MenuSubReadFiles"
        Me.MenuSubReadFiles.Size = New System.Drawing.Size(212, 22)
        Me.MenuSubReadFiles.Tag = "读取Pdf文件入列表(&R)"
        Me.MenuSubReadFiles.Text = "读取Pdf文件入列表(&R)"
        '
        'MenuSubInputDir
        '
        Me.MenuSubInputDir.Name = "MenuSubInputDir"
        Me.MenuSubInputDir.Size = New System.Drawing.Size(212, 22)
        Me.MenuSubInputDir.Text = "指定输入目录(&I)..."
        '
        'MenuSubOutputDir
        '
        Me.MenuSubOutputDir.Name = "MenuSubOutputDir"
        Me.MenuSubOutputDir.Size = New System.Drawing.Size(212, 22)
        Me.MenuSubOutputDir.Text = "指定输出目录(&O)..."
        '
        'MenuSubFilesClear
        '
        Me.MenuSubFilesClear.Name = "MenuSubFilesClear"
        Me.MenuSubFilesClear.Size = New System.Drawing.Size(212, 22)
        Me.MenuSubFilesClear.Text = "清空文件列表(&C)"
        '
        'MenuSubCloseReturn
        '
        Me.MenuSubCloseReturn.Name = "MenuSubCloseReturn"
        Me.MenuSubCloseReturn.Size = New System.Drawing.Size(212, 22)
        Me.MenuSubCloseReturn.Text = "关闭程序并返回主程序(&R)"
        '
        'MenuOperations
        '
        Me.MenuOperations.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuOpRun, Me.MenuOpMergerMedia, Me.MenuOpSavePages, Me.MenuOpAddPagesInfo, Me.MenuOpsDelFiles})
        Me.MenuOperations.Name = "MenuOperations"
        Me.MenuOperations.Size = New System.Drawing.Size(61, 21)
        Me.MenuOperations.Text = "操作(&D)"
        '
        'MenuOpRun
        '
        Me.MenuOpRun.Name = "MenuOpRun"
        Me.MenuOpRun.Size = New System.Drawing.Size(266, 22)
        Me.MenuOpRun.Text = "执行(&R)"
        '
        'MenuOpMergerMedia
        '
        Me.MenuOpMergerMedia.Name = "MenuOpMergerMedia"
        Me.MenuOpMergerMedia.Size = New System.Drawing.Size(266, 22)
        Me.MenuOpMergerMedia.Text = "合并提取的音频(&M)"
        Me.MenuOpMergerMedia.Visible = False
        '
        'MenuOpSavePages
        '
        Me.MenuOpSavePages.Name = "MenuOpSavePages"
        Me.MenuOpSavePages.Size = New System.Drawing.Size(266, 22)
        Me.MenuOpSavePages.Text = "保存列表Pdf文档页数入文本文件(&P)"
        '
        'MenuOpAddPagesInfo
        '
        Me.MenuOpAddPagesInfo.Name = "MenuOpAddPagesInfo"
        Me.MenuOpAddPagesInfo.Size = New System.Drawing.Size(266, 22)
        Me.MenuOpAddPagesInfo.Text = "在Pdf文件名末尾附加总页数(&G)"
        '
        'MenuOpsDelFiles
        '
        Me.MenuOpsDelFiles.Name = "MenuOpsDelFiles"
        Me.MenuOpsDelFiles.Size = New System.Drawing.Size(266, 22)
        Me.MenuOpsDelFiles.Text = "删除列表中选中的文件记录(&D)"
        '
        'MenuStop
        '
        Me.MenuStop.Name = "MenuStop"
        Me.MenuStop.Size = New System.Drawing.Size(60, 21)
        Me.MenuStop.Text = "终止(&A)"
        Me.MenuStop.Visible = False
        '
        'MenuNextFile
        '
        Me.MenuNextFile.Name = "MenuNextFile"
        Me.MenuNextFile.Size = New System.Drawing.Size(74, 21)
        Me.MenuNextFile.Text = "下一个(&N)"
        Me.MenuNextFile.Visible = False
        '
        'MenuDel
        '
        Me.MenuDel.Name = "MenuDel"
        Me.MenuDel.Size = New System.Drawing.Size(61, 21)
        Me.MenuDel.Text = "删除(&D)"
        Me.MenuDel.Visible = False
        '
        'MenuPause
        '
        Me.MenuPause.Name = "MenuPause"
        Me.MenuPause.Size = New System.Drawing.Size(59, 21)
        Me.MenuPause.Text = "暂停(&P)"
        Me.MenuPause.Visible = False
        '
        'MenuResume
        '
        Me.MenuResume.Name = "MenuResume"
        Me.MenuResume.Size = New System.Drawing.Size(60, 21)
        Me.MenuResume.Text = "恢复(&R)"
        Me.MenuResume.Visible = False
        '
        'TOutputDir
        '
        Me.TOutputDir.Location = New System.Drawing.Point(13, 53)
        Me.TOutputDir.MaxLength = 256
        Me.TOutputDir.Name = "TOutputDir"
        Me.TOutputDir.Size = New System.Drawing.Size(473, 21)
        Me.TOutputDir.TabIndex = 1
        Me.TOutputDir.Tag = "在此指定输出目录"
        Me.TOutputDir.Text = "在此指定输出目录"
        Me.ToolTip1.SetToolTip(Me.TOutputDir, "输出目录；双击指定输出目录")
        '
        'TInputDir
        '
        Me.TInputDir.Location = New System.Drawing.Point(492, 53)
        Me.TInputDir.MaxLength = 256
        Me.TInputDir.Name = "TInputDir"
        Me.TInputDir.Size = New System.Drawing.Size(473, 21)
        Me.TInputDir.TabIndex = 1
        Me.TInputDir.Tag = "在此指定输入目录"
        Me.TInputDir.Text = "在此指定输入目录"
        Me.ToolTip1.SetToolTip(Me.TInputDir, "输入目录；双击指定输入目录")
        '
        'CmbAPdfList
        '
        Me.CmbAPdfList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbAPdfList.Enabled = False
        Me.CmbAPdfList.FormattingEnabled = True
        Me.CmbAPdfList.Location = New System.Drawing.Point(163, 41)
        Me.CmbAPdfList.Name = "CmbAPdfList"
        Me.CmbAPdfList.Size = New System.Drawing.Size(683, 20)
        Me.CmbAPdfList.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.CmbAPdfList, "右键清空列表")
        '
        'CmdAPdf
        '
        Me.CmdAPdf.Enabled = False
        Me.CmdAPdf.Location = New System.Drawing.Point(852, 42)
        Me.CmdAPdf.Name = "CmdAPdf"
        Me.CmdAPdf.Size = New System.Drawing.Size(93, 18)
        Me.CmdAPdf.TabIndex = 3
        Me.CmdAPdf.Tag = "0"
        Me.CmdAPdf.Text = "+...0"
        Me.ToolTip1.SetToolTip(Me.CmdAPdf, "右键清空列表")
        Me.CmdAPdf.UseVisualStyleBackColor = True
        '
        'CmbBPdfList
        '
        Me.CmbBPdfList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbBPdfList.Enabled = False
        Me.CmbBPdfList.FormattingEnabled = True
        Me.CmbBPdfList.Location = New System.Drawing.Point(163, 67)
        Me.CmbBPdfList.Name = "CmbBPdfList"
        Me.CmbBPdfList.Size = New System.Drawing.Size(683, 20)
        Me.CmbBPdfList.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.CmbBPdfList, "右键清空列表")
        '
        'CmdBPdf
        '
        Me.CmdBPdf.Enabled = False
        Me.CmdBPdf.Location = New System.Drawing.Point(852, 68)
        Me.CmdBPdf.Name = "CmdBPdf"
        Me.CmdBPdf.Size = New System.Drawing.Size(93, 18)
        Me.CmdBPdf.TabIndex = 3
        Me.CmdBPdf.Tag = "0"
        Me.CmdBPdf.Text = "+...0"
        Me.ToolTip1.SetToolTip(Me.CmdBPdf, "右键清空列表")
        Me.CmdBPdf.UseVisualStyleBackColor = True
        '
        'CmbCPdfList
        '
        Me.CmbCPdfList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbCPdfList.Enabled = False
        Me.CmbCPdfList.FormattingEnabled = True
        Me.CmbCPdfList.Location = New System.Drawing.Point(163, 93)
        Me.CmbCPdfList.Name = "CmbCPdfList"
        Me.CmbCPdfList.Size = New System.Drawing.Size(683, 20)
        Me.CmbCPdfList.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.CmbCPdfList, "右键清空列表")
        '
        'CmdCPdf
        '
        Me.CmdCPdf.Enabled = False
        Me.CmdCPdf.Location = New System.Drawing.Point(852, 94)
        Me.CmdCPdf.Name = "CmdCPdf"
        Me.CmdCPdf.Size = New System.Drawing.Size(93, 18)
        Me.CmdCPdf.TabIndex = 3
        Me.CmdCPdf.Tag = "0"
        Me.CmdCPdf.Text = "+...0"
        Me.ToolTip1.SetToolTip(Me.CmdCPdf, "右键清空列表")
        Me.CmdCPdf.UseVisualStyleBackColor = True
        '
        'ChMamalDrawByAdobe
        '
        Me.ChMamalDrawByAdobe.AutoSize = True
        Me.ChMamalDrawByAdobe.Enabled = False
        Me.ChMamalDrawByAdobe.Location = New System.Drawing.Point(18, 43)
        Me.ChMamalDrawByAdobe.Name = "ChMamalDrawByAdobe"
        Me.ChMamalDrawByAdobe.Size = New System.Drawing.Size(258, 16)
        Me.ChMamalDrawByAdobe.TabIndex = 6
        Me.ChMamalDrawByAdobe.Text = "借助Adobe Acrobat Professional 手动提取"
        Me.ToolTip1.SetToolTip(Me.ChMamalDrawByAdobe, "自动提取失效时，或者自动提取的顺序错乱，或自动提取不完全时，可启用")
        Me.ChMamalDrawByAdobe.UseVisualStyleBackColor = True
        '
        'CmbPageData
        '
        Me.CmbPageData.AutoCompleteCustomSource.AddRange(New String() {"1(首页)", "0(末页)", "-1(倒数第2页)", "自定义页码", "+5(顺数第5页)", "-3(倒数第4页)"})
        Me.CmbPageData.Enabled = False
        Me.CmbPageData.FormattingEnabled = True
        Me.CmbPageData.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.CmbPageData.Items.AddRange(New Object() {"1", "0", "-1", "2"})
        Me.CmbPageData.Location = New System.Drawing.Point(254, 86)
        Me.CmbPageData.Name = "CmbPageData"
        Me.CmbPageData.Size = New System.Drawing.Size(67, 20)
        Me.CmbPageData.TabIndex = 13
        Me.CmbPageData.Text = "1"
        Me.ToolTip1.SetToolTip(Me.CmbPageData, "正数表示顺数第几页，负数表示倒数第几页，0表示末页")
        '
        'TDrawDataPattern
        '
        Me.TDrawDataPattern.Enabled = False
        Me.TDrawDataPattern.Location = New System.Drawing.Point(31, 136)
        Me.TDrawDataPattern.MaxLength = 300
        Me.TDrawDataPattern.Name = "TDrawDataPattern"
        Me.TDrawDataPattern.Size = New System.Drawing.Size(440, 21)
        Me.TDrawDataPattern.TabIndex = 15
        Me.TDrawDataPattern.Tag = "在此指定待提取的文本数据的关键词正在表达式"
        Me.TDrawDataPattern.Text = "在此指定待提取的文本数据的关键词正在表达式"
        Me.ToolTip1.SetToolTip(Me.TDrawDataPattern, "在此指定待提取的文本数据的关键词正在表达式")
        '
        'TPdfToImagesRange
        '
        Me.TPdfToImagesRange.Enabled = False
        Me.TPdfToImagesRange.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.TPdfToImagesRange.Location = New System.Drawing.Point(164, 20)
        Me.TPdfToImagesRange.MaxLength = 100
        Me.TPdfToImagesRange.Name = "TPdfToImagesRange"
        Me.TPdfToImagesRange.Size = New System.Drawing.Size(152, 21)
        Me.TPdfToImagesRange.TabIndex = 1
        Me.TPdfToImagesRange.Tag = "1,3-8,-3,0"
        Me.TPdfToImagesRange.Text = "1,3-8,-3,0"
        Me.ToolTip1.SetToolTip(Me.TPdfToImagesRange, "转换的页面范围；0代表末尾页;负数代表倒数，-1代表倒数第二页")
        '
        'NPdfToImageDPI
        '
        Me.NPdfToImageDPI.Location = New System.Drawing.Point(444, 22)
        Me.NPdfToImageDPI.Maximum = New Decimal(New Integer() {1200, 0, 0, 0})
        Me.NPdfToImageDPI.Minimum = New Decimal(New Integer() {84, 0, 0, 0})
        Me.NPdfToImageDPI.Name = "NPdfToImageDPI"
        Me.NPdfToImageDPI.Size = New System.Drawing.Size(51, 21)
        Me.NPdfToImageDPI.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.NPdfToImageDPI, "导出图片的分辨率")
        Me.NPdfToImageDPI.Value = New Decimal(New Integer() {300, 0, 0, 0})
        '
        'ChSaveAsXls
        '
        Me.ChSaveAsXls.AutoSize = True
        Me.ChSaveAsXls.Location = New System.Drawing.Point(477, 138)
        Me.ChSaveAsXls.Name = "ChSaveAsXls"
        Me.ChSaveAsXls.Size = New System.Drawing.Size(126, 16)
        Me.ChSaveAsXls.TabIndex = 21
        Me.ChSaveAsXls.Text = "提取的数据存为xls"
        Me.ToolTip1.SetToolTip(Me.ChSaveAsXls, "默认存为文本文件")
        Me.ChSaveAsXls.UseVisualStyleBackColor = True
        '
        'NQuality
        '
        Me.NQuality.Location = New System.Drawing.Point(575, 24)
        Me.NQuality.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NQuality.Name = "NQuality"
        Me.NQuality.Size = New System.Drawing.Size(36, 21)
        Me.NQuality.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.NQuality, "图像压缩品质，值越高品质越好的文件大小越大")
        Me.NQuality.Value = New Decimal(New Integer() {80, 0, 0, 0})
        '
        'LScrPdfFrom
        '
        Me.LScrPdfFrom.AutoSize = True
        Me.LScrPdfFrom.Enabled = False
        Me.LScrPdfFrom.Location = New System.Drawing.Point(6, 120)
        Me.LScrPdfFrom.Name = "LScrPdfFrom"
        Me.LScrPdfFrom.Size = New System.Drawing.Size(203, 12)
        Me.LScrPdfFrom.TabIndex = 14
        Me.LScrPdfFrom.Tag = "双击指定待插入的源Pdf文件"
        Me.LScrPdfFrom.Text = "待插入的源Pdf文件未指定(双击指定)"
        Me.ToolTip1.SetToolTip(Me.LScrPdfFrom, "双击指定源Pdf文件")
        '
        'NPdfInsertEnd
        '
        Me.NPdfInsertEnd.Enabled = False
        Me.NPdfInsertEnd.Location = New System.Drawing.Point(213, 140)
        Me.NPdfInsertEnd.Maximum = New Decimal(New Integer() {3000, 0, 0, 0})
        Me.NPdfInsertEnd.Name = "NPdfInsertEnd"
        Me.NPdfInsertEnd.Size = New System.Drawing.Size(49, 21)
        Me.NPdfInsertEnd.TabIndex = 17
        Me.ToolTip1.SetToolTip(Me.NPdfInsertEnd, "0代表末页")
        '
        'TPrintPageRange
        '
        Me.TPrintPageRange.Enabled = False
        Me.TPrintPageRange.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.TPrintPageRange.Location = New System.Drawing.Point(204, 50)
        Me.TPrintPageRange.MaxLength = 100
        Me.TPrintPageRange.Name = "TPrintPageRange"
        Me.TPrintPageRange.Size = New System.Drawing.Size(137, 21)
        Me.TPrintPageRange.TabIndex = 6
        Me.TPrintPageRange.Text = "1-0"
        Me.ToolTip1.SetToolTip(Me.TPrintPageRange, "0代表末页")
        '
        'LBackPage
        '
        Me.LBackPage.AutoSize = True
        Me.LBackPage.Enabled = False
        Me.LBackPage.Location = New System.Drawing.Point(99, 83)
        Me.LBackPage.Name = "LBackPage"
        Me.LBackPage.Size = New System.Drawing.Size(179, 12)
        Me.LBackPage.TabIndex = 9
        Me.LBackPage.Text = "背面页Pdf文件未指定(双击指定)"
        Me.ToolTip1.SetToolTip(Me.LBackPage, "双击指定背面页Pdf文件")
        Me.LBackPage.Visible = False
        '
        'CmdSetCopies
        '
        Me.CmdSetCopies.Enabled = False
        Me.CmdSetCopies.Location = New System.Drawing.Point(496, 78)
        Me.CmdSetCopies.Name = "CmdSetCopies"
        Me.CmdSetCopies.Size = New System.Drawing.Size(77, 23)
        Me.CmdSetCopies.TabIndex = 11
        Me.CmdSetCopies.Text = "设置打印份数"
        Me.ToolTip1.SetToolTip(Me.CmdSetCopies, "选中列表中的某文件记录，再指定打印份数后设定自定义打印份数")
        Me.CmdSetCopies.UseVisualStyleBackColor = True
        '
        'ChIncrementPrint
        '
        Me.ChIncrementPrint.AutoSize = True
        Me.ChIncrementPrint.Enabled = False
        Me.ChIncrementPrint.Location = New System.Drawing.Point(9, 105)
        Me.ChIncrementPrint.Name = "ChIncrementPrint"
        Me.ChIncrementPrint.Size = New System.Drawing.Size(72, 16)
        Me.ChIncrementPrint.TabIndex = 12
        Me.ChIncrementPrint.Text = "递增打印"
        Me.ToolTip1.SetToolTip(Me.ChIncrementPrint, "每打印1份，递增编号自动加1")
        Me.ChIncrementPrint.UseVisualStyleBackColor = True
        '
        'TPrintToken
        '
        Me.TPrintToken.Enabled = False
        Me.TPrintToken.Location = New System.Drawing.Point(360, 103)
        Me.TPrintToken.MaxLength = 100
        Me.TPrintToken.Name = "TPrintToken"
        Me.TPrintToken.Size = New System.Drawing.Size(207, 21)
        Me.TPrintToken.TabIndex = 15
        Me.TPrintToken.Tag = "{待递增的标记符，比如：学生编号}"
        Me.TPrintToken.Text = "{待递增的标记符，比如：学生编号}"
        Me.ToolTip1.SetToolTip(Me.TPrintToken, "比如编号、工号...")
        '
        'ChReversePrint
        '
        Me.ChReversePrint.AutoSize = True
        Me.ChReversePrint.Location = New System.Drawing.Point(579, 83)
        Me.ChReversePrint.Name = "ChReversePrint"
        Me.ChReversePrint.Size = New System.Drawing.Size(120, 16)
        Me.ChReversePrint.TabIndex = 17
        Me.ChReversePrint.Text = "列表文件逆序打印"
        Me.ToolTip1.SetToolTip(Me.ChReversePrint, "从文件列表的最后一个文件开始逆序打印")
        Me.ChReversePrint.UseVisualStyleBackColor = True
        '
        'ChReplacePrint
        '
        Me.ChReplacePrint.AutoSize = True
        Me.ChReplacePrint.Enabled = False
        Me.ChReplacePrint.Location = New System.Drawing.Point(837, 19)
        Me.ChReplacePrint.Name = "ChReplacePrint"
        Me.ChReplacePrint.Size = New System.Drawing.Size(72, 16)
        Me.ChReplacePrint.TabIndex = 18
        Me.ChReplacePrint.Text = "替换打印"
        Me.ToolTip1.SetToolTip(Me.ChReplacePrint, "将文档中某页的某处特定的关键词依次每替换为列表中某新关键词后再打印")
        Me.ChReplacePrint.UseVisualStyleBackColor = True
        '
        'ChWhiteBlackPrint
        '
        Me.ChWhiteBlackPrint.AutoSize = True
        Me.ChWhiteBlackPrint.Location = New System.Drawing.Point(7, 130)
        Me.ChWhiteBlackPrint.Name = "ChWhiteBlackPrint"
        Me.ChWhiteBlackPrint.Size = New System.Drawing.Size(144, 16)
        Me.ChWhiteBlackPrint.TabIndex = 25
        Me.ChWhiteBlackPrint.Text = "黑白彩色页面分别打印"
        Me.ToolTip1.SetToolTip(Me.ChWhiteBlackPrint, "使用彩色打印机打印时，仅彩色页面自动彩色打印，黑背页面使用黑白模式打印")
        Me.ChWhiteBlackPrint.UseVisualStyleBackColor = True
        '
        'ChKeepDir
        '
        Me.ChKeepDir.AutoSize = True
        Me.ChKeepDir.Enabled = False
        Me.ChKeepDir.Location = New System.Drawing.Point(860, 31)
        Me.ChKeepDir.Name = "ChKeepDir"
        Me.ChKeepDir.Size = New System.Drawing.Size(108, 16)
        Me.ChKeepDir.TabIndex = 11
        Me.ChKeepDir.Text = "保持源目录结构"
        Me.ToolTip1.SetToolTip(Me.ChKeepDir, "某些功能下此功能并未生效")
        Me.ChKeepDir.UseVisualStyleBackColor = True
        '
        'OptPdfWord
        '
        Me.OptPdfWord.AutoSize = True
        Me.OptPdfWord.Location = New System.Drawing.Point(201, 19)
        Me.OptPdfWord.Name = "OptPdfWord"
        Me.OptPdfWord.Size = New System.Drawing.Size(71, 16)
        Me.OptPdfWord.TabIndex = 28
        Me.OptPdfWord.Text = "Pdf/Word"
        Me.ToolTip1.SetToolTip(Me.OptPdfWord, "支持Pdf和Word混合打印")
        Me.OptPdfWord.UseVisualStyleBackColor = True
        '
        'NPrintNoBits
        '
        Me.NPrintNoBits.Enabled = False
        Me.NPrintNoBits.Location = New System.Drawing.Point(279, 101)
        Me.NPrintNoBits.Maximum = New Decimal(New Integer() {32, 0, 0, 0})
        Me.NPrintNoBits.Name = "NPrintNoBits"
        Me.NPrintNoBits.Size = New System.Drawing.Size(29, 21)
        Me.NPrintNoBits.TabIndex = 14
        Me.ToolTip1.SetToolTip(Me.NPrintNoBits, "0代表自然位数，8代表编号位数为8为，不足8位的在前面用0补足")
        '
        'NPrintCopies
        '
        Me.NPrintCopies.Location = New System.Drawing.Point(76, 48)
        Me.NPrintCopies.Maximum = New Decimal(New Integer() {32767, 0, 0, 0})
        Me.NPrintCopies.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NPrintCopies.Name = "NPrintCopies"
        Me.NPrintCopies.Size = New System.Drawing.Size(44, 21)
        Me.NPrintCopies.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.NPrintCopies, "至少10份才启用递增打印功能")
        Me.NPrintCopies.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'TDualRange
        '
        Me.TDualRange.Enabled = False
        Me.TDualRange.Location = New System.Drawing.Point(643, 51)
        Me.TDualRange.Name = "TDualRange"
        Me.TDualRange.Size = New System.Drawing.Size(37, 21)
        Me.TDualRange.TabIndex = 30
        Me.ToolTip1.SetToolTip(Me.TDualRange, "设置双面打印的页面范围")
        '
        'NPrintPageNo
        '
        Me.NPrintPageNo.Enabled = False
        Me.NPrintPageNo.Location = New System.Drawing.Point(608, 103)
        Me.NPrintPageNo.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.NPrintPageNo.Minimum = New Decimal(New Integer() {10000, 0, 0, -2147483648})
        Me.NPrintPageNo.Name = "NPrintPageNo"
        Me.NPrintPageNo.Size = New System.Drawing.Size(53, 21)
        Me.NPrintPageNo.TabIndex = 16
        Me.ToolTip1.SetToolTip(Me.NPrintPageNo, "0代表末页,负数代表倒数")
        Me.NPrintPageNo.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'NPrintInsert
        '
        Me.NPrintInsert.Location = New System.Drawing.Point(340, 80)
        Me.NPrintInsert.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.NPrintInsert.Name = "NPrintInsert"
        Me.NPrintInsert.Size = New System.Drawing.Size(36, 21)
        Me.NPrintInsert.TabIndex = 32
        Me.ToolTip1.SetToolTip(Me.NPrintInsert, "0代表末页")
        Me.NPrintInsert.Visible = False
        '
        'ChWordToPdf
        '
        Me.ChWordToPdf.AutoSize = True
        Me.ChWordToPdf.Location = New System.Drawing.Point(114, 18)
        Me.ChWordToPdf.Name = "ChWordToPdf"
        Me.ChWordToPdf.Size = New System.Drawing.Size(78, 16)
        Me.ChWordToPdf.TabIndex = 34
        Me.ChWordToPdf.Text = "仅Doc2Pdf"
        Me.ToolTip1.SetToolTip(Me.ChWordToPdf, "仅将Word转Pdf")
        Me.ChWordToPdf.UseVisualStyleBackColor = True
        '
        'LLogoFile
        '
        Me.LLogoFile.AutoSize = True
        Me.LLogoFile.Enabled = False
        Me.LLogoFile.Location = New System.Drawing.Point(493, 38)
        Me.LLogoFile.Name = "LLogoFile"
        Me.LLogoFile.Size = New System.Drawing.Size(197, 12)
        Me.LLogoFile.TabIndex = 6
        Me.LLogoFile.Text = "Logo图像水印文件未指定(双击指定)"
        Me.ToolTip1.SetToolTip(Me.LLogoFile, "双击指定水印Logo图像文件")
        '
        'TTextLogo
        '
        Me.TTextLogo.Enabled = False
        Me.TTextLogo.Location = New System.Drawing.Point(604, 63)
        Me.TTextLogo.MaxLength = 20
        Me.TTextLogo.Name = "TTextLogo"
        Me.TTextLogo.Size = New System.Drawing.Size(155, 21)
        Me.TTextLogo.TabIndex = 9
        Me.TTextLogo.Tag = "我的文字水印(20字以内)"
        Me.TTextLogo.Text = "我的文字水印(20字以内)"
        Me.ToolTip1.SetToolTip(Me.TTextLogo, "20字以内；默认字体：微软雅黑、48号字、粗体")
        '
        'ChTextLogo
        '
        Me.ChTextLogo.AutoSize = True
        Me.ChTextLogo.Enabled = False
        Me.ChTextLogo.Location = New System.Drawing.Point(495, 65)
        Me.ChTextLogo.Name = "ChTextLogo"
        Me.ChTextLogo.Size = New System.Drawing.Size(96, 16)
        Me.ChTextLogo.TabIndex = 7
        Me.ChTextLogo.Text = "添加文字水印"
        Me.ToolTip1.SetToolTip(Me.ChTextLogo, "20字以内；默认字体：微软雅黑、48号字、粗体")
        Me.ChTextLogo.UseVisualStyleBackColor = True
        '
        'PColor
        '
        Me.PColor.BackColor = System.Drawing.Color.Black
        Me.PColor.Location = New System.Drawing.Point(843, 60)
        Me.PColor.Name = "PColor"
        Me.PColor.Size = New System.Drawing.Size(30, 24)
        Me.PColor.TabIndex = 10
        Me.PColor.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PColor, "文字水印的颜色；双击重新指定文字颜色；不能指定为白色")
        '
        'TVideoSize
        '
        Me.TVideoSize.Enabled = False
        Me.TVideoSize.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.TVideoSize.Location = New System.Drawing.Point(378, 38)
        Me.TVideoSize.MaxLength = 9
        Me.TVideoSize.Name = "TVideoSize"
        Me.TVideoSize.Size = New System.Drawing.Size(64, 21)
        Me.TVideoSize.TabIndex = 11
        Me.TVideoSize.Text = "880x1288"
        Me.ToolTip1.SetToolTip(Me.TVideoSize, "视频尺寸不能为奇数")
        '
        'NTextSize
        '
        Me.NTextSize.Enabled = False
        Me.NTextSize.Location = New System.Drawing.Point(883, 62)
        Me.NTextSize.Maximum = New Decimal(New Integer() {120, 0, 0, 0})
        Me.NTextSize.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NTextSize.Name = "NTextSize"
        Me.NTextSize.Size = New System.Drawing.Size(42, 21)
        Me.NTextSize.TabIndex = 13
        Me.ToolTip1.SetToolTip(Me.NTextSize, "文字大小")
        Me.NTextSize.Value = New Decimal(New Integer() {20, 0, 0, 0})
        '
        'ChPdfSearchAllPage
        '
        Me.ChPdfSearchAllPage.AutoSize = True
        Me.ChPdfSearchAllPage.Location = New System.Drawing.Point(87, 48)
        Me.ChPdfSearchAllPage.Name = "ChPdfSearchAllPage"
        Me.ChPdfSearchAllPage.Size = New System.Drawing.Size(96, 16)
        Me.ChPdfSearchAllPage.TabIndex = 2
        Me.ChPdfSearchAllPage.Text = "处理所有页面"
        Me.ToolTip1.SetToolTip(Me.ChPdfSearchAllPage, "默认为第一个命中即终止继续查找下一个")
        Me.ChPdfSearchAllPage.UseVisualStyleBackColor = True
        '
        'NPdfLookPage
        '
        Me.NPdfLookPage.Enabled = False
        Me.NPdfLookPage.Location = New System.Drawing.Point(189, 114)
        Me.NPdfLookPage.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.NPdfLookPage.Name = "NPdfLookPage"
        Me.NPdfLookPage.Size = New System.Drawing.Size(37, 21)
        Me.NPdfLookPage.TabIndex = 12
        Me.ToolTip1.SetToolTip(Me.NPdfLookPage, "0代表末页")
        Me.NPdfLookPage.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'NPdfLookPage2
        '
        Me.NPdfLookPage2.Location = New System.Drawing.Point(238, 114)
        Me.NPdfLookPage2.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.NPdfLookPage2.Name = "NPdfLookPage2"
        Me.NPdfLookPage2.Size = New System.Drawing.Size(37, 21)
        Me.NPdfLookPage2.TabIndex = 12
        Me.ToolTip1.SetToolTip(Me.NPdfLookPage2, "0代表末页")
        '
        'ChRotateAnyAngle
        '
        Me.ChRotateAnyAngle.AutoSize = True
        Me.ChRotateAnyAngle.Enabled = False
        Me.ChRotateAnyAngle.Location = New System.Drawing.Point(509, 142)
        Me.ChRotateAnyAngle.Name = "ChRotateAnyAngle"
        Me.ChRotateAnyAngle.Size = New System.Drawing.Size(114, 16)
        Me.ChRotateAnyAngle.TabIndex = 26
        Me.ChRotateAnyAngle.Text = "旋转       角度"
        Me.ToolTip1.SetToolTip(Me.ChRotateAnyAngle, "仅针对图片型Pdf有效，非图片型Pdf将自动强制转换为图片型Pdf")
        Me.ChRotateAnyAngle.UseVisualStyleBackColor = True
        '
        'NPdfPageRotate
        '
        Me.NPdfPageRotate.Enabled = False
        Me.NPdfPageRotate.Location = New System.Drawing.Point(555, 140)
        Me.NPdfPageRotate.Maximum = New Decimal(New Integer() {30, 0, 0, 0})
        Me.NPdfPageRotate.Minimum = New Decimal(New Integer() {30, 0, 0, -2147483648})
        Me.NPdfPageRotate.Name = "NPdfPageRotate"
        Me.NPdfPageRotate.Size = New System.Drawing.Size(38, 21)
        Me.NPdfPageRotate.TabIndex = 27
        Me.ToolTip1.SetToolTip(Me.NPdfPageRotate, "负值逆时针，正值顺时针")
        '
        'NWaterPosX
        '
        Me.NWaterPosX.Enabled = False
        Me.NWaterPosX.Location = New System.Drawing.Point(563, 20)
        Me.NWaterPosX.Name = "NWaterPosX"
        Me.NWaterPosX.Size = New System.Drawing.Size(32, 21)
        Me.NWaterPosX.TabIndex = 8
        Me.ToolTip1.SetToolTip(Me.NWaterPosX, "相对本页面尺寸的百分比")
        '
        'NWaterPosY
        '
        Me.NWaterPosY.Enabled = False
        Me.NWaterPosY.Location = New System.Drawing.Point(618, 20)
        Me.NWaterPosY.Name = "NWaterPosY"
        Me.NWaterPosY.Size = New System.Drawing.Size(32, 21)
        Me.NWaterPosY.TabIndex = 8
        Me.ToolTip1.SetToolTip(Me.NWaterPosY, "相对本页面尺寸的百分比")
        '
        'NImgCoupleRow
        '
        Me.NImgCoupleRow.Location = New System.Drawing.Point(65, 20)
        Me.NImgCoupleRow.Maximum = New Decimal(New Integer() {6, 0, 0, 0})
        Me.NImgCoupleRow.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NImgCoupleRow.Name = "NImgCoupleRow"
        Me.NImgCoupleRow.Size = New System.Drawing.Size(36, 21)
        Me.NImgCoupleRow.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.NImgCoupleRow, "每页排版几行")
        Me.NImgCoupleRow.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'NImgCoupleCol
        '
        Me.NImgCoupleCol.Location = New System.Drawing.Point(119, 19)
        Me.NImgCoupleCol.Maximum = New Decimal(New Integer() {6, 0, 0, 0})
        Me.NImgCoupleCol.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NImgCoupleCol.Name = "NImgCoupleCol"
        Me.NImgCoupleCol.Size = New System.Drawing.Size(36, 21)
        Me.NImgCoupleCol.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.NImgCoupleCol, "每页排版几列")
        Me.NImgCoupleCol.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'NPdfWaterPage
        '
        Me.NPdfWaterPage.Enabled = False
        Me.NPdfWaterPage.Location = New System.Drawing.Point(111, 160)
        Me.NPdfWaterPage.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.NPdfWaterPage.Name = "NPdfWaterPage"
        Me.NPdfWaterPage.Size = New System.Drawing.Size(41, 21)
        Me.NPdfWaterPage.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.NPdfWaterPage, "0代表末页")
        Me.NPdfWaterPage.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'CmdWaterAdd
        '
        Me.CmdWaterAdd.Enabled = False
        Me.CmdWaterAdd.Location = New System.Drawing.Point(568, 108)
        Me.CmdWaterAdd.Name = "CmdWaterAdd"
        Me.CmdWaterAdd.Size = New System.Drawing.Size(71, 21)
        Me.CmdWaterAdd.TabIndex = 10
        Me.CmdWaterAdd.Text = "+..."
        Me.ToolTip1.SetToolTip(Me.CmdWaterAdd, "导入配对图片文件列表或者导入配对文本来源Txt或Excel；右键清空列表")
        Me.CmdWaterAdd.UseVisualStyleBackColor = True
        '
        'LHidePre
        '
        Me.LHidePre.AutoSize = True
        Me.LHidePre.BackColor = System.Drawing.Color.Red
        Me.LHidePre.Location = New System.Drawing.Point(154, 318)
        Me.LHidePre.Name = "LHidePre"
        Me.LHidePre.Size = New System.Drawing.Size(11, 12)
        Me.LHidePre.TabIndex = 19
        Me.LHidePre.Text = "x"
        Me.ToolTip1.SetToolTip(Me.LHidePre, "隐藏预览图")
        '
        'NWaterFontSize
        '
        Me.NWaterFontSize.Location = New System.Drawing.Point(241, 68)
        Me.NWaterFontSize.Maximum = New Decimal(New Integer() {300, 0, 0, 0})
        Me.NWaterFontSize.Minimum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.NWaterFontSize.Name = "NWaterFontSize"
        Me.NWaterFontSize.Size = New System.Drawing.Size(39, 21)
        Me.NWaterFontSize.TabIndex = 15
        Me.ToolTip1.SetToolTip(Me.NWaterFontSize, "文字字号大小")
        Me.NWaterFontSize.Value = New Decimal(New Integer() {80, 0, 0, 0})
        '
        'ChB
        '
        Me.ChB.Appearance = System.Windows.Forms.Appearance.Button
        Me.ChB.AutoSize = True
        Me.ChB.Location = New System.Drawing.Point(286, 67)
        Me.ChB.Name = "ChB"
        Me.ChB.Size = New System.Drawing.Size(21, 22)
        Me.ChB.TabIndex = 18
        Me.ChB.Text = "B"
        Me.ToolTip1.SetToolTip(Me.ChB, "粗体字")
        Me.ChB.UseVisualStyleBackColor = True
        '
        'PicWaterColor
        '
        Me.PicWaterColor.BackColor = System.Drawing.Color.Black
        Me.PicWaterColor.Location = New System.Drawing.Point(317, 68)
        Me.PicWaterColor.Name = "PicWaterColor"
        Me.PicWaterColor.Size = New System.Drawing.Size(23, 20)
        Me.PicWaterColor.TabIndex = 19
        Me.PicWaterColor.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PicWaterColor, "双击指定水印文字的颜色")
        '
        'CmbDPdfList
        '
        Me.CmbDPdfList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbDPdfList.Enabled = False
        Me.CmbDPdfList.FormattingEnabled = True
        Me.CmbDPdfList.Location = New System.Drawing.Point(163, 117)
        Me.CmbDPdfList.Name = "CmbDPdfList"
        Me.CmbDPdfList.Size = New System.Drawing.Size(683, 20)
        Me.CmbDPdfList.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.CmbDPdfList, "右键清空列表")
        '
        'CmbPdfWaterPos2
        '
        Me.CmbPdfWaterPos2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbPdfWaterPos2.FormattingEnabled = True
        Me.CmbPdfWaterPos2.Items.AddRange(New Object() {"0-左上角", "1-顶部居中", "2-右上角", "3-左侧居中", "4-居中", "5-右侧居中", "6-左下角", "7-底部居中", "8-右下角", "9-整页平铺", "10-作为页眉", "11-作为页脚", "12-作为页眉页脚", "13-自定义位置"})
        Me.CmbPdfWaterPos2.Location = New System.Drawing.Point(729, 21)
        Me.CmbPdfWaterPos2.Name = "CmbPdfWaterPos2"
        Me.CmbPdfWaterPos2.Size = New System.Drawing.Size(101, 20)
        Me.CmbPdfWaterPos2.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.CmbPdfWaterPos2, "第二图片水印的位置")
        '
        'NWaterPosX2
        '
        Me.NWaterPosX2.Enabled = False
        Me.NWaterPosX2.Location = New System.Drawing.Point(852, 22)
        Me.NWaterPosX2.Name = "NWaterPosX2"
        Me.NWaterPosX2.Size = New System.Drawing.Size(32, 21)
        Me.NWaterPosX2.TabIndex = 8
        Me.ToolTip1.SetToolTip(Me.NWaterPosX2, "第二图片水印的位置x")
        Me.NWaterPosX2.Value = New Decimal(New Integer() {90, 0, 0, 0})
        '
        'NWaterPosY2
        '
        Me.NWaterPosY2.Enabled = False
        Me.NWaterPosY2.Location = New System.Drawing.Point(907, 22)
        Me.NWaterPosY2.Name = "NWaterPosY2"
        Me.NWaterPosY2.Size = New System.Drawing.Size(32, 21)
        Me.NWaterPosY2.TabIndex = 8
        Me.ToolTip1.SetToolTip(Me.NWaterPosY2, "第二图片水印的位置y")
        '
        'CmbWaterText
        '
        Me.CmbWaterText.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbWaterText.FormattingEnabled = True
        Me.CmbWaterText.Items.AddRange(New Object() {"0-自定义固定相同的文字水印", "1-使用文件名作为水印", "2-使用当前日期作水印", "3-使用当前时间作水印", "4-使用当前日期时间作水印", "5-使用当前文件的修改日期时间", "6-其他特殊的水印内容(未开通，有需要须报告定制)"})
        Me.CmbWaterText.Location = New System.Drawing.Point(20, 45)
        Me.CmbWaterText.Name = "CmbWaterText"
        Me.CmbWaterText.Size = New System.Drawing.Size(319, 20)
        Me.CmbWaterText.TabIndex = 7
        Me.CmbWaterText.Tag = "文字水印(如：机密，禁止对外传播分发)"
        Me.ToolTip1.SetToolTip(Me.CmbWaterText, "文字水印不能超过30字")
        '
        'LPicSY
        '
        Me.LPicSY.AutoSize = True
        Me.LPicSY.Enabled = False
        Me.LPicSY.Location = New System.Drawing.Point(23, 94)
        Me.LPicSY.Name = "LPicSY"
        Me.LPicSY.Size = New System.Drawing.Size(209, 12)
        Me.LPicSY.TabIndex = 21
        Me.LPicSY.Text = "固定的图片水印文件未指定(双击指定)"
        Me.ToolTip1.SetToolTip(Me.LPicSY, "双击指定固定的图片水印文件")
        '
        'NPrePage
        '
        Me.NPrePage.Enabled = False
        Me.NPrePage.Location = New System.Drawing.Point(701, 21)
        Me.NPrePage.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.NPrePage.Name = "NPrePage"
        Me.NPrePage.Size = New System.Drawing.Size(33, 21)
        Me.NPrePage.TabIndex = 22
        Me.ToolTip1.SetToolTip(Me.NPrePage, "0代表末页；代表使用哪页作为预览基准或待删除图片的拾取基准")
        '
        'CmbPdfWaterPages
        '
        Me.CmbPdfWaterPages.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbPdfWaterPages.FormattingEnabled = True
        Me.CmbPdfWaterPages.Items.AddRange(New Object() {"0-每一页", "1-首页", "2-尾页", "3-首尾页", "4-偶数页", "5-奇数页", "6-指定页"})
        Me.CmbPdfWaterPages.Location = New System.Drawing.Point(22, 161)
        Me.CmbPdfWaterPages.Name = "CmbPdfWaterPages"
        Me.CmbPdfWaterPages.Size = New System.Drawing.Size(83, 20)
        Me.CmbPdfWaterPages.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.CmbPdfWaterPages, "将水印添加到哪些页面，或删除哪些页面的水印")
        '
        'NRotateAngle
        '
        Me.NRotateAngle.Location = New System.Drawing.Point(389, 46)
        Me.NRotateAngle.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.NRotateAngle.Minimum = New Decimal(New Integer() {360, 0, 0, -2147483648})
        Me.NRotateAngle.Name = "NRotateAngle"
        Me.NRotateAngle.Size = New System.Drawing.Size(39, 21)
        Me.NRotateAngle.TabIndex = 15
        Me.ToolTip1.SetToolTip(Me.NRotateAngle, "水印旋转角度；正值逆时针，负值顺时针")
        Me.NRotateAngle.Value = New Decimal(New Integer() {45, 0, 0, 0})
        '
        'NSYOpacity
        '
        Me.NSYOpacity.Location = New System.Drawing.Point(475, 47)
        Me.NSYOpacity.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NSYOpacity.Name = "NSYOpacity"
        Me.NSYOpacity.Size = New System.Drawing.Size(39, 21)
        Me.NSYOpacity.TabIndex = 15
        Me.ToolTip1.SetToolTip(Me.NSYOpacity, "水印透明度；非水印请设置为100；0表示全透明")
        Me.NSYOpacity.Value = New Decimal(New Integer() {50, 0, 0, 0})
        '
        'PicPre
        '
        Me.PicPre.Location = New System.Drawing.Point(155, 317)
        Me.PicPre.Name = "PicPre"
        Me.PicPre.Size = New System.Drawing.Size(380, 538)
        Me.PicPre.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PicPre.TabIndex = 18
        Me.PicPre.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PicPre, "双击隐藏")
        Me.PicPre.Visible = False
        '
        'CmbPdfPairedWater
        '
        Me.CmbPdfPairedWater.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbPdfPairedWater.Enabled = False
        Me.CmbPdfPairedWater.FormattingEnabled = True
        Me.CmbPdfPairedWater.Location = New System.Drawing.Point(95, 109)
        Me.CmbPdfPairedWater.Name = "CmbPdfPairedWater"
        Me.CmbPdfPairedWater.Size = New System.Drawing.Size(467, 20)
        Me.CmbPdfPairedWater.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.CmbPdfPairedWater, "右键清空列表；中键删除当前条目")
        '
        'ChSizeNotSame
        '
        Me.ChSizeNotSame.AutoSize = True
        Me.ChSizeNotSame.Enabled = False
        Me.ChSizeNotSame.Location = New System.Drawing.Point(309, 17)
        Me.ChSizeNotSame.Name = "ChSizeNotSame"
        Me.ChSizeNotSame.Size = New System.Drawing.Size(174, 16)
        Me.ChSizeNotSame.TabIndex = 4
        Me.ChSizeNotSame.Text = "Pdf的每一页尺寸并非都相同"
        Me.ChSizeNotSame.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(17, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(89, 12)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "操作模式选择："
        '
        'CmbFunction
        '
        Me.CmbFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbFunction.FormattingEnabled = True
        Me.CmbFunction.Items.AddRange(New Object() {"请选择功能操作模式", "1-Pdf文件合并", "2-Pdf文档中元素(音频/视频/图片/文本)提取", "3-Pdf页面处理(转图片/抽取/删除/拆分或分割/插入/替换/复制/旋转))", "4-Pdf批量打印(支持Word批量打印；含仅Word转Pdf)", "5-Pdf批量转Word/txt/图片型Pdf/MP4(含Word/Txt/图片转Pdf)", "6-Pdf文档数据搜索查找(含用首页标题更名文件名)", "7-Pdf文字/图片水印(所有文档同一水印或每个文档单独水印)", "8-Pdf页面数据处理(读取Pdf偶数页指定数据文本并打印到奇数页的底部指定位置后删除偶数页)定制版", "-Pdf属性清除/设置(未开通)"})
        Me.CmbFunction.Location = New System.Drawing.Point(102, 27)
        Me.CmbFunction.Name = "CmbFunction"
        Me.CmbFunction.Size = New System.Drawing.Size(590, 20)
        Me.CmbFunction.TabIndex = 3
        '
        'LFilesList
        '
        Me.LFilesList.AutoSize = True
        Me.LFilesList.Location = New System.Drawing.Point(6, 277)
        Me.LFilesList.Name = "LFilesList"
        Me.LFilesList.Size = New System.Drawing.Size(119, 12)
        Me.LFilesList.TabIndex = 5
        Me.LFilesList.Tag = "待处理的文件列表："
        Me.LFilesList.Text = "待处理的文件列表：0"
        '
        'PageGrid
        '
        Me.PageGrid.AllowUserToAddRows = False
        Me.PageGrid.AllowUserToResizeRows = False
        Me.PageGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.PageGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DGCheck, Me.DGFilename, Me.DGFileExtension, Me.DGPath, Me.DGPages, Me.DGVideos, Me.DGAudios, Me.DGPics, Me.DGStatus})
        Me.PageGrid.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.PageGrid.Location = New System.Drawing.Point(4, 292)
        Me.PageGrid.Name = "PageGrid"
        Me.PageGrid.ReadOnly = True
        Me.PageGrid.RowTemplate.Height = 23
        Me.PageGrid.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.PageGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.PageGrid.Size = New System.Drawing.Size(964, 566)
        Me.PageGrid.TabIndex = 6
        '
        'DGCheck
        '
        Me.DGCheck.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DGCheck.Frozen = True
        Me.DGCheck.HeaderText = "□"
        Me.DGCheck.Name = "DGCheck"
        Me.DGCheck.ReadOnly = True
        Me.DGCheck.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGCheck.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGCheck.ToolTipText = "单击勾选/取消勾选；双击全选/取消全选"
        Me.DGCheck.Width = 30
        '
        'DGFilename
        '
        Me.DGFilename.Frozen = True
        Me.DGFilename.HeaderText = "文件名"
        Me.DGFilename.Name = "DGFilename"
        Me.DGFilename.ReadOnly = True
        Me.DGFilename.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGFilename.ToolTipText = "右键清空文件列表"
        Me.DGFilename.Width = 400
        '
        'DGFileExtension
        '
        Me.DGFileExtension.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DGFileExtension.Frozen = True
        Me.DGFileExtension.HeaderText = "类型"
        Me.DGFileExtension.Name = "DGFileExtension"
        Me.DGFileExtension.ReadOnly = True
        Me.DGFileExtension.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGFileExtension.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGFileExtension.Width = 40
        '
        'DGPath
        '
        Me.DGPath.Frozen = True
        Me.DGPath.HeaderText = "路径"
        Me.DGPath.Name = "DGPath"
        Me.DGPath.ReadOnly = True
        Me.DGPath.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGPath.Width = 200
        '
        'DGPages
        '
        Me.DGPages.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DGPages.Frozen = True
        Me.DGPages.HeaderText = "页数"
        Me.DGPages.Name = "DGPages"
        Me.DGPages.ReadOnly = True
        Me.DGPages.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGPages.Width = 40
        '
        'DGVideos
        '
        Me.DGVideos.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DGVideos.Frozen = True
        Me.DGVideos.HeaderText = "视频数"
        Me.DGVideos.Name = "DGVideos"
        Me.DGVideos.ReadOnly = True
        Me.DGVideos.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGVideos.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGVideos.Visible = False
        Me.DGVideos.Width = 60
        '
        'DGAudios
        '
        Me.DGAudios.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DGAudios.Frozen = True
        Me.DGAudios.HeaderText = "音频数"
        Me.DGAudios.Name = "DGAudios"
        Me.DGAudios.ReadOnly = True
        Me.DGAudios.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGAudios.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGAudios.Visible = False
        Me.DGAudios.Width = 60
        '
        'DGPics
        '
        Me.DGPics.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DGPics.Frozen = True
        Me.DGPics.HeaderText = "图片数"
        Me.DGPics.Name = "DGPics"
        Me.DGPics.ReadOnly = True
        Me.DGPics.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGPics.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGPics.Visible = False
        Me.DGPics.Width = 60
        '
        'DGStatus
        '
        Me.DGStatus.HeaderText = "状态"
        Me.DGStatus.Name = "DGStatus"
        Me.DGStatus.ReadOnly = True
        Me.DGStatus.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGStatus.Width = 200
        '
        'FO
        '
        Me.FO.ShowNewFolderButton = False
        '
        'PrintProgressBar
        '
        Me.PrintProgressBar.Location = New System.Drawing.Point(281, 276)
        Me.PrintProgressBar.Name = "PrintProgressBar"
        Me.PrintProgressBar.Size = New System.Drawing.Size(677, 12)
        Me.PrintProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.PrintProgressBar.TabIndex = 7
        '
        'ChSubFolder
        '
        Me.ChSubFolder.AutoSize = True
        Me.ChSubFolder.Location = New System.Drawing.Point(698, 31)
        Me.ChSubFolder.Name = "ChSubFolder"
        Me.ChSubFolder.Size = New System.Drawing.Size(84, 16)
        Me.ChSubFolder.TabIndex = 8
        Me.ChSubFolder.Text = "含子文件夹"
        Me.ChSubFolder.UseVisualStyleBackColor = True
        '
        'Grp1
        '
        Me.Grp1.Controls.Add(Me.NMerge)
        Me.Grp1.Controls.Add(Me.ChMergeNAsOne)
        Me.Grp1.Controls.Add(Me.ChPdfImage)
        Me.Grp1.Controls.Add(Me.CmdPdfMerge)
        Me.Grp1.Controls.Add(Me.CmbPdfRenameRule)
        Me.Grp1.Controls.Add(Me.Label5)
        Me.Grp1.Controls.Add(Me.TMergePdfName)
        Me.Grp1.Controls.Add(Me.Label4)
        Me.Grp1.Controls.Add(Me.ChSaveInsitu)
        Me.Grp1.Controls.Add(Me.ChDelAfterMergeOrConvert)
        Me.Grp1.Controls.Add(Me.ChToPdfAndMerge)
        Me.Grp1.Controls.Add(Me.ChEachPicToPdf)
        Me.Grp1.Controls.Add(Me.CmbDPdfList)
        Me.Grp1.Controls.Add(Me.CmbCPdfList)
        Me.Grp1.Controls.Add(Me.ChPdfMergeFromPics)
        Me.Grp1.Controls.Add(Me.ChDPdfList)
        Me.Grp1.Controls.Add(Me.ChCPdfList)
        Me.Grp1.Controls.Add(Me.CmdDPdf)
        Me.Grp1.Controls.Add(Me.CmdCPdf)
        Me.Grp1.Controls.Add(Me.CmdBPdf)
        Me.Grp1.Controls.Add(Me.CmdAPdf)
        Me.Grp1.Controls.Add(Me.CmbBPdfList)
        Me.Grp1.Controls.Add(Me.Label3)
        Me.Grp1.Controls.Add(Me.CmbAPdfList)
        Me.Grp1.Controls.Add(Me.Label2)
        Me.Grp1.Controls.Add(Me.CmbPdfMergeMode)
        Me.Grp1.Location = New System.Drawing.Point(853, 715)
        Me.Grp1.Name = "Grp1"
        Me.Grp1.Size = New System.Drawing.Size(951, 190)
        Me.Grp1.TabIndex = 9
        Me.Grp1.TabStop = False
        Me.Grp1.Text = "Pdf合并设置："
        '
        'NMerge
        '
        Me.NMerge.Enabled = False
        Me.NMerge.Location = New System.Drawing.Point(825, 19)
        Me.NMerge.Maximum = New Decimal(New Integer() {30, 0, 0, 0})
        Me.NMerge.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.NMerge.Name = "NMerge"
        Me.NMerge.Size = New System.Drawing.Size(37, 21)
        Me.NMerge.TabIndex = 14
        Me.NMerge.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'ChMergeNAsOne
        '
        Me.ChMergeNAsOne.AutoSize = True
        Me.ChMergeNAsOne.Location = New System.Drawing.Point(791, 19)
        Me.ChMergeNAsOne.Name = "ChMergeNAsOne"
        Me.ChMergeNAsOne.Size = New System.Drawing.Size(150, 16)
        Me.ChMergeNAsOne.TabIndex = 13
        Me.ChMergeNAsOne.Text = "每       合并成1个Pdf"
        Me.ChMergeNAsOne.UseVisualStyleBackColor = True
        '
        'ChPdfImage
        '
        Me.ChPdfImage.AutoSize = True
        Me.ChPdfImage.Location = New System.Drawing.Point(657, 162)
        Me.ChPdfImage.Name = "ChPdfImage"
        Me.ChPdfImage.Size = New System.Drawing.Size(150, 16)
        Me.ChPdfImage.TabIndex = 12
        Me.ChPdfImage.Text = "支持图片与Pdf混合编排"
        Me.ChPdfImage.UseVisualStyleBackColor = True
        '
        'CmdPdfMerge
        '
        Me.CmdPdfMerge.Location = New System.Drawing.Point(816, 149)
        Me.CmdPdfMerge.Name = "CmdPdfMerge"
        Me.CmdPdfMerge.Size = New System.Drawing.Size(94, 33)
        Me.CmdPdfMerge.TabIndex = 11
        Me.CmdPdfMerge.Text = "Pdf合并处理"
        Me.CmdPdfMerge.UseVisualStyleBackColor = True
        Me.CmdPdfMerge.Visible = False
        '
        'CmbPdfRenameRule
        '
        Me.CmbPdfRenameRule.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbPdfRenameRule.FormattingEnabled = True
        Me.CmbPdfRenameRule.Items.AddRange(New Object() {"自定义合并后的Pdf文档的文件名", "以其子文件夹名为合并后的Pdf文档的文件名", "以其子文件夹中的第一个Pdf文档的名称为合并后的Pdf文档的文件名", "以自定义的基准名+自动数值递增系列号为合并后的Pdf文档文件名"})
        Me.CmbPdfRenameRule.Location = New System.Drawing.Point(586, 140)
        Me.CmbPdfRenameRule.Name = "CmbPdfRenameRule"
        Me.CmbPdfRenameRule.Size = New System.Drawing.Size(359, 20)
        Me.CmbPdfRenameRule.TabIndex = 10
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(421, 143)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(167, 12)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "合并后的Pdf新文档命名规则："
        '
        'TMergePdfName
        '
        Me.TMergePdfName.Location = New System.Drawing.Point(160, 137)
        Me.TMergePdfName.MaxLength = 248
        Me.TMergePdfName.Name = "TMergePdfName"
        Me.TMergePdfName.Size = New System.Drawing.Size(251, 21)
        Me.TMergePdfName.TabIndex = 8
        Me.TMergePdfName.Tag = "我的合并"
        Me.TMergePdfName.Text = "我的合并"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(11, 140)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(155, 12)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "合并后的Pdf文档新文件名："
        '
        'ChSaveInsitu
        '
        Me.ChSaveInsitu.AutoSize = True
        Me.ChSaveInsitu.Enabled = False
        Me.ChSaveInsitu.Location = New System.Drawing.Point(291, 162)
        Me.ChSaveInsitu.Name = "ChSaveInsitu"
        Me.ChSaveInsitu.Size = New System.Drawing.Size(120, 16)
        Me.ChSaveInsitu.TabIndex = 6
        Me.ChSaveInsitu.Text = "保存于原子文件中"
        Me.ChSaveInsitu.UseVisualStyleBackColor = True
        '
        'ChDelAfterMergeOrConvert
        '
        Me.ChDelAfterMergeOrConvert.AutoSize = True
        Me.ChDelAfterMergeOrConvert.Location = New System.Drawing.Point(526, 162)
        Me.ChDelAfterMergeOrConvert.Name = "ChDelAfterMergeOrConvert"
        Me.ChDelAfterMergeOrConvert.Size = New System.Drawing.Size(120, 16)
        Me.ChDelAfterMergeOrConvert.TabIndex = 6
        Me.ChDelAfterMergeOrConvert.Text = "处理后删除源文件"
        Me.ChDelAfterMergeOrConvert.UseVisualStyleBackColor = True
        '
        'ChToPdfAndMerge
        '
        Me.ChToPdfAndMerge.AutoSize = True
        Me.ChToPdfAndMerge.Enabled = False
        Me.ChToPdfAndMerge.Location = New System.Drawing.Point(423, 162)
        Me.ChToPdfAndMerge.Name = "ChToPdfAndMerge"
        Me.ChToPdfAndMerge.Size = New System.Drawing.Size(96, 16)
        Me.ChToPdfAndMerge.TabIndex = 6
        Me.ChToPdfAndMerge.Text = "先转换再合并"
        Me.ChToPdfAndMerge.UseVisualStyleBackColor = True
        '
        'ChEachPicToPdf
        '
        Me.ChEachPicToPdf.AutoSize = True
        Me.ChEachPicToPdf.Location = New System.Drawing.Point(159, 162)
        Me.ChEachPicToPdf.Name = "ChEachPicToPdf"
        Me.ChEachPicToPdf.Size = New System.Drawing.Size(126, 16)
        Me.ChEachPicToPdf.TabIndex = 6
        Me.ChEachPicToPdf.Text = "每一图片转独立Pdf"
        Me.ChEachPicToPdf.UseVisualStyleBackColor = True
        '
        'ChPdfMergeFromPics
        '
        Me.ChPdfMergeFromPics.AutoSize = True
        Me.ChPdfMergeFromPics.Location = New System.Drawing.Point(14, 162)
        Me.ChPdfMergeFromPics.Name = "ChPdfMergeFromPics"
        Me.ChPdfMergeFromPics.Size = New System.Drawing.Size(72, 16)
        Me.ChPdfMergeFromPics.TabIndex = 5
        Me.ChPdfMergeFromPics.Text = "来自图片"
        Me.ChPdfMergeFromPics.UseVisualStyleBackColor = True
        '
        'ChDPdfList
        '
        Me.ChDPdfList.AutoSize = True
        Me.ChDPdfList.Enabled = False
        Me.ChDPdfList.Location = New System.Drawing.Point(13, 120)
        Me.ChDPdfList.Name = "ChDPdfList"
        Me.ChDPdfList.Size = New System.Drawing.Size(156, 16)
        Me.ChDPdfList.TabIndex = 4
        Me.ChDPdfList.Text = "D列表中的Pdf文件列表："
        Me.ChDPdfList.UseVisualStyleBackColor = True
        '
        'ChCPdfList
        '
        Me.ChCPdfList.AutoSize = True
        Me.ChCPdfList.Enabled = False
        Me.ChCPdfList.Location = New System.Drawing.Point(13, 96)
        Me.ChCPdfList.Name = "ChCPdfList"
        Me.ChCPdfList.Size = New System.Drawing.Size(156, 16)
        Me.ChCPdfList.TabIndex = 4
        Me.ChCPdfList.Text = "C列表中的Pdf文件列表："
        Me.ChCPdfList.UseVisualStyleBackColor = True
        '
        'CmdDPdf
        '
        Me.CmdDPdf.Enabled = False
        Me.CmdDPdf.Location = New System.Drawing.Point(852, 118)
        Me.CmdDPdf.Name = "CmdDPdf"
        Me.CmdDPdf.Size = New System.Drawing.Size(93, 18)
        Me.CmdDPdf.TabIndex = 3
        Me.CmdDPdf.Tag = "0"
        Me.CmdDPdf.Text = "+...0"
        Me.CmdDPdf.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(14, 68)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(137, 12)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "B列表中的Pdf文件列表："
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(137, 12)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "A列表中的Pdf文件列表："
        '
        'CmbPdfMergeMode
        '
        Me.CmbPdfMergeMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbPdfMergeMode.FormattingEnabled = True
        Me.CmbPdfMergeMode.Items.AddRange(New Object() {"请选择Pdf文档合并模式", "1-将列表文件依次按顺序合并成一个大的Pdf(当合并后的Pdf文档过大时自动忽略后续并终止继续合并，故待合并文件数不宜过多)", "2-每个子文件夹中的pdf分别合并成一个大Pdf，并以子文件夹名为名保存在主目录中，请在A中添加主目录列表", "3-A列表中的Pdf与B列表中Pdf(或再C、D列表中的Pdf)按顺序对应配对合并成A1B1、A2B2、A1B1C1、A1B1C1D1.pdf，并保存到输出目录中", "4-其他特殊的Pdf合并模式(未开通，有需求请报告定制)"})
        Me.CmbPdfMergeMode.Location = New System.Drawing.Point(13, 17)
        Me.CmbPdfMergeMode.Name = "CmbPdfMergeMode"
        Me.CmbPdfMergeMode.Size = New System.Drawing.Size(772, 20)
        Me.CmbPdfMergeMode.TabIndex = 0
        '
        'ChSaveAs
        '
        Me.ChSaveAs.AutoSize = True
        Me.ChSaveAs.Checked = True
        Me.ChSaveAs.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChSaveAs.Location = New System.Drawing.Point(793, 32)
        Me.ChSaveAs.Name = "ChSaveAs"
        Me.ChSaveAs.Size = New System.Drawing.Size(60, 16)
        Me.ChSaveAs.TabIndex = 10
        Me.ChSaveAs.Text = "另存为"
        Me.ChSaveAs.UseVisualStyleBackColor = True
        '
        'Grp2
        '
        Me.Grp2.Controls.Add(Me.ChSaveAsXls)
        Me.Grp2.Controls.Add(Me.NBrackets)
        Me.Grp2.Controls.Add(Me.NTableColNo)
        Me.Grp2.Controls.Add(Me.NTableRowNo)
        Me.Grp2.Controls.Add(Me.NTableNo)
        Me.Grp2.Controls.Add(Me.Label8)
        Me.Grp2.Controls.Add(Me.ChDrawDataFirstValue)
        Me.Grp2.Controls.Add(Me.CmbDataPattern)
        Me.Grp2.Controls.Add(Me.TDrawDataPattern)
        Me.Grp2.Controls.Add(Me.ChEachPage)
        Me.Grp2.Controls.Add(Me.CmbPageData)
        Me.Grp2.Controls.Add(Me.Label7)
        Me.Grp2.Controls.Add(Me.ChDrawData)
        Me.Grp2.Controls.Add(Me.CmdDrawMedia)
        Me.Grp2.Controls.Add(Me.ChDrawAndMergeAll)
        Me.Grp2.Controls.Add(Me.Label6)
        Me.Grp2.Controls.Add(Me.ListBox1)
        Me.Grp2.Controls.Add(Me.ChMamalDrawByAdobe)
        Me.Grp2.Controls.Add(Me.CmbDrawRenameMode)
        Me.Grp2.Controls.Add(Me.ChFilterQRCode)
        Me.Grp2.Controls.Add(Me.ChFilterSmallmg)
        Me.Grp2.Controls.Add(Me.CmbDrawAsImgType)
        Me.Grp2.Controls.Add(Me.CmbMuteTime)
        Me.Grp2.Controls.Add(Me.ChDrawPics)
        Me.Grp2.Controls.Add(Me.ChDrawVideos)
        Me.Grp2.Controls.Add(Me.ChDrawAudios)
        Me.Grp2.Controls.Add(Me.ChInsertMute)
        Me.Grp2.Controls.Add(Me.ChMergeAfter)
        Me.Grp2.Controls.Add(Me.ChMergeAndDel)
        Me.Grp2.Controls.Add(Me.ChSaveInSameFold)
        Me.Grp2.Location = New System.Drawing.Point(834, 592)
        Me.Grp2.Name = "Grp2"
        Me.Grp2.Size = New System.Drawing.Size(945, 188)
        Me.Grp2.TabIndex = 12
        Me.Grp2.TabStop = False
        Me.Grp2.Text = "Pdf音频/视频/图片/文本提取设置："
        Me.Grp2.Visible = False
        '
        'NBrackets
        '
        Me.NBrackets.Enabled = False
        Me.NBrackets.Location = New System.Drawing.Point(489, 86)
        Me.NBrackets.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NBrackets.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NBrackets.Name = "NBrackets"
        Me.NBrackets.Size = New System.Drawing.Size(27, 21)
        Me.NBrackets.TabIndex = 20
        Me.NBrackets.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'NTableColNo
        '
        Me.NTableColNo.Enabled = False
        Me.NTableColNo.Location = New System.Drawing.Point(477, 109)
        Me.NTableColNo.Maximum = New Decimal(New Integer() {35, 0, 0, 0})
        Me.NTableColNo.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NTableColNo.Name = "NTableColNo"
        Me.NTableColNo.Size = New System.Drawing.Size(33, 21)
        Me.NTableColNo.TabIndex = 19
        Me.NTableColNo.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'NTableRowNo
        '
        Me.NTableRowNo.Enabled = False
        Me.NTableRowNo.Location = New System.Drawing.Point(416, 109)
        Me.NTableRowNo.Maximum = New Decimal(New Integer() {35, 0, 0, 0})
        Me.NTableRowNo.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NTableRowNo.Name = "NTableRowNo"
        Me.NTableRowNo.Size = New System.Drawing.Size(33, 21)
        Me.NTableRowNo.TabIndex = 19
        Me.NTableRowNo.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'NTableNo
        '
        Me.NTableNo.Enabled = False
        Me.NTableNo.Location = New System.Drawing.Point(344, 109)
        Me.NTableNo.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.NTableNo.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NTableNo.Name = "NTableNo"
        Me.NTableNo.Size = New System.Drawing.Size(33, 21)
        Me.NTableNo.TabIndex = 19
        Me.NTableNo.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(328, 111)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(281, 12)
        Me.Label8.TabIndex = 18
        Me.Label8.Text = "第      个表第      行第      列单元格中的数据"
        '
        'ChDrawDataFirstValue
        '
        Me.ChDrawDataFirstValue.AutoSize = True
        Me.ChDrawDataFirstValue.Location = New System.Drawing.Point(429, 87)
        Me.ChDrawDataFirstValue.Name = "ChDrawDataFirstValue"
        Me.ChDrawDataFirstValue.Size = New System.Drawing.Size(174, 16)
        Me.ChDrawDataFirstValue.TabIndex = 17
        Me.ChDrawDataFirstValue.Text = "提取第       组()中的数据"
        Me.ChDrawDataFirstValue.UseVisualStyleBackColor = True
        '
        'CmbDataPattern
        '
        Me.CmbDataPattern.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbDataPattern.Enabled = False
        Me.CmbDataPattern.FormattingEnabled = True
        Me.CmbDataPattern.Items.AddRange(New Object() {"1.提取纯文本", "2.提取邮箱", "3.提取超链接的Url", "4.提取手机号或电话号码", "5.提取QQ号", "6.提取身份证号", "7.提取网址", "8.提取第2到第7种的任意2种及以上的组合数据", "9.提取第n页第m个表中的第r行第c列单元格的数据", "10.待扩展的其他特殊数据(需要报告定制)"})
        Me.CmbDataPattern.Location = New System.Drawing.Point(32, 110)
        Me.CmbDataPattern.Name = "CmbDataPattern"
        Me.CmbDataPattern.Size = New System.Drawing.Size(289, 20)
        Me.CmbDataPattern.TabIndex = 16
        '
        'ChEachPage
        '
        Me.ChEachPage.AutoSize = True
        Me.ChEachPage.Enabled = False
        Me.ChEachPage.Location = New System.Drawing.Point(357, 88)
        Me.ChEachPage.Name = "ChEachPage"
        Me.ChEachPage.Size = New System.Drawing.Size(60, 16)
        Me.ChEachPage.TabIndex = 14
        Me.ChEachPage.Text = "每一页"
        Me.ChEachPage.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(173, 89)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(173, 12)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "数据来自：第              页"
        '
        'ChDrawData
        '
        Me.ChDrawData.AutoSize = True
        Me.ChDrawData.Location = New System.Drawing.Point(19, 88)
        Me.ChDrawData.Name = "ChDrawData"
        Me.ChDrawData.Size = New System.Drawing.Size(132, 16)
        Me.ChDrawData.TabIndex = 11
        Me.ChDrawData.Text = "仅提取特定文本数据"
        Me.ChDrawData.UseVisualStyleBackColor = True
        '
        'CmdDrawMedia
        '
        Me.CmdDrawMedia.Location = New System.Drawing.Point(635, 5)
        Me.CmdDrawMedia.Name = "CmdDrawMedia"
        Me.CmdDrawMedia.Size = New System.Drawing.Size(87, 30)
        Me.CmdDrawMedia.TabIndex = 10
        Me.CmdDrawMedia.Text = "Pdf媒体提取"
        Me.CmdDrawMedia.UseVisualStyleBackColor = True
        Me.CmdDrawMedia.Visible = False
        '
        'ChDrawAndMergeAll
        '
        Me.ChDrawAndMergeAll.AutoSize = True
        Me.ChDrawAndMergeAll.Enabled = False
        Me.ChDrawAndMergeAll.Location = New System.Drawing.Point(282, 66)
        Me.ChDrawAndMergeAll.Name = "ChDrawAndMergeAll"
        Me.ChDrawAndMergeAll.Size = New System.Drawing.Size(72, 16)
        Me.ChDrawAndMergeAll.TabIndex = 9
        Me.ChDrawAndMergeAll.Text = "合并所有"
        Me.ChDrawAndMergeAll.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(612, 21)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(305, 12)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "提取出来的待合并的音频列表(双击列表记录播放媒体)："
        '
        'ListBox1
        '
        Me.ListBox1.Enabled = False
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.ItemHeight = 12
        Me.ListBox1.Location = New System.Drawing.Point(614, 37)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(321, 148)
        Me.ListBox1.TabIndex = 7
        '
        'CmbDrawRenameMode
        '
        Me.CmbDrawRenameMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbDrawRenameMode.FormattingEnabled = True
        Me.CmbDrawRenameMode.Items.AddRange(New Object() {"默认源的文件名", "0001,0002,0003,...,nnnn系列递增", "第n页_0000_(坐标y%,坐标x%)"})
        Me.CmbDrawRenameMode.Location = New System.Drawing.Point(282, 39)
        Me.CmbDrawRenameMode.Name = "CmbDrawRenameMode"
        Me.CmbDrawRenameMode.Size = New System.Drawing.Size(324, 20)
        Me.CmbDrawRenameMode.TabIndex = 5
        '
        'ChFilterQRCode
        '
        Me.ChFilterQRCode.AutoSize = True
        Me.ChFilterQRCode.Enabled = False
        Me.ChFilterQRCode.Location = New System.Drawing.Point(522, 15)
        Me.ChFilterQRCode.Name = "ChFilterQRCode"
        Me.ChFilterQRCode.Size = New System.Drawing.Size(84, 16)
        Me.ChFilterQRCode.TabIndex = 4
        Me.ChFilterQRCode.Text = "过滤二维码"
        Me.ChFilterQRCode.UseVisualStyleBackColor = True
        '
        'ChFilterSmallmg
        '
        Me.ChFilterSmallmg.AutoSize = True
        Me.ChFilterSmallmg.Enabled = False
        Me.ChFilterSmallmg.Location = New System.Drawing.Point(306, 15)
        Me.ChFilterSmallmg.Name = "ChFilterSmallmg"
        Me.ChFilterSmallmg.Size = New System.Drawing.Size(210, 16)
        Me.ChFilterSmallmg.TabIndex = 4
        Me.ChFilterSmallmg.Text = "过滤小图片(<=40x40)和长条形图片"
        Me.ChFilterSmallmg.UseVisualStyleBackColor = True
        '
        'CmbDrawAsImgType
        '
        Me.CmbDrawAsImgType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbDrawAsImgType.Enabled = False
        Me.CmbDrawAsImgType.FormattingEnabled = True
        Me.CmbDrawAsImgType.Items.AddRange(New Object() {"jpg", "png", "gif", "bmp"})
        Me.CmbDrawAsImgType.Location = New System.Drawing.Point(254, 15)
        Me.CmbDrawAsImgType.Name = "CmbDrawAsImgType"
        Me.CmbDrawAsImgType.Size = New System.Drawing.Size(46, 20)
        Me.CmbDrawAsImgType.TabIndex = 3
        '
        'CmbMuteTime
        '
        Me.CmbMuteTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbMuteTime.Enabled = False
        Me.CmbMuteTime.FormattingEnabled = True
        Me.CmbMuteTime.Location = New System.Drawing.Point(221, 64)
        Me.CmbMuteTime.Name = "CmbMuteTime"
        Me.CmbMuteTime.Size = New System.Drawing.Size(41, 20)
        Me.CmbMuteTime.TabIndex = 2
        '
        'ChDrawPics
        '
        Me.ChDrawPics.AutoSize = True
        Me.ChDrawPics.Location = New System.Drawing.Point(174, 17)
        Me.ChDrawPics.Name = "ChDrawPics"
        Me.ChDrawPics.Size = New System.Drawing.Size(72, 16)
        Me.ChDrawPics.TabIndex = 1
        Me.ChDrawPics.Text = "提取图片"
        Me.ChDrawPics.UseVisualStyleBackColor = True
        '
        'ChDrawVideos
        '
        Me.ChDrawVideos.AutoSize = True
        Me.ChDrawVideos.Location = New System.Drawing.Point(96, 19)
        Me.ChDrawVideos.Name = "ChDrawVideos"
        Me.ChDrawVideos.Size = New System.Drawing.Size(72, 16)
        Me.ChDrawVideos.TabIndex = 1
        Me.ChDrawVideos.Text = "提取视频"
        Me.ChDrawVideos.UseVisualStyleBackColor = True
        '
        'ChDrawAudios
        '
        Me.ChDrawAudios.AutoSize = True
        Me.ChDrawAudios.Checked = True
        Me.ChDrawAudios.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChDrawAudios.Location = New System.Drawing.Point(18, 20)
        Me.ChDrawAudios.Name = "ChDrawAudios"
        Me.ChDrawAudios.Size = New System.Drawing.Size(72, 16)
        Me.ChDrawAudios.TabIndex = 1
        Me.ChDrawAudios.Text = "提取音频"
        Me.ChDrawAudios.UseVisualStyleBackColor = True
        '
        'ChInsertMute
        '
        Me.ChInsertMute.AutoSize = True
        Me.ChInsertMute.Enabled = False
        Me.ChInsertMute.Location = New System.Drawing.Point(143, 65)
        Me.ChInsertMute.Name = "ChInsertMute"
        Me.ChInsertMute.Size = New System.Drawing.Size(72, 16)
        Me.ChInsertMute.TabIndex = 0
        Me.ChInsertMute.Text = "插入静音"
        Me.ChInsertMute.UseVisualStyleBackColor = True
        '
        'ChMergeAfter
        '
        Me.ChMergeAfter.AutoSize = True
        Me.ChMergeAfter.Location = New System.Drawing.Point(27, 66)
        Me.ChMergeAfter.Name = "ChMergeAfter"
        Me.ChMergeAfter.Size = New System.Drawing.Size(120, 16)
        Me.ChMergeAfter.TabIndex = 0
        Me.ChMergeAfter.Text = "合并提取出的音频"
        Me.ChMergeAfter.UseVisualStyleBackColor = True
        '
        'ChMergeAndDel
        '
        Me.ChMergeAndDel.AutoSize = True
        Me.ChMergeAndDel.Enabled = False
        Me.ChMergeAndDel.Location = New System.Drawing.Point(432, 65)
        Me.ChMergeAndDel.Name = "ChMergeAndDel"
        Me.ChMergeAndDel.Size = New System.Drawing.Size(120, 16)
        Me.ChMergeAndDel.TabIndex = 0
        Me.ChMergeAndDel.Text = "合并后删除源音频"
        Me.ChMergeAndDel.UseVisualStyleBackColor = True
        '
        'ChSaveInSameFold
        '
        Me.ChSaveInSameFold.AutoSize = True
        Me.ChSaveInSameFold.Location = New System.Drawing.Point(355, 65)
        Me.ChSaveInSameFold.Name = "ChSaveInSameFold"
        Me.ChSaveInSameFold.Size = New System.Drawing.Size(72, 16)
        Me.ChSaveInSameFold.TabIndex = 0
        Me.ChSaveInSameFold.Text = "原位保存"
        Me.ChSaveInSameFold.UseVisualStyleBackColor = True
        '
        'Grp3
        '
        Me.Grp3.Controls.Add(Me.LInsertScale)
        Me.Grp3.Controls.Add(Me.NInsertSize)
        Me.Grp3.Controls.Add(Me.NInsertY)
        Me.Grp3.Controls.Add(Me.NInsertX)
        Me.Grp3.Controls.Add(Me.LInSert)
        Me.Grp3.Controls.Add(Me.ChInsertUpdateDatetime)
        Me.Grp3.Controls.Add(Me.CmdRotatePre)
        Me.Grp3.Controls.Add(Me.NPdfPageRotate)
        Me.Grp3.Controls.Add(Me.ChRotateAnyAngle)
        Me.Grp3.Controls.Add(Me.CmbPdfPageRotate)
        Me.Grp3.Controls.Add(Me.ChDelPdfPage)
        Me.Grp3.Controls.Add(Me.ChTrimAndMerger)
        Me.Grp3.Controls.Add(Me.ChAutoTrim)
        Me.Grp3.Controls.Add(Me.ChNonSplit)
        Me.Grp3.Controls.Add(Me.ChKeepSplit)
        Me.Grp3.Controls.Add(Me.ChToLongImage)
        Me.Grp3.Controls.Add(Me.CmbPageCopy)
        Me.Grp3.Controls.Add(Me.NPdfInsertEnd)
        Me.Grp3.Controls.Add(Me.NPdfInsertStart)
        Me.Grp3.Controls.Add(Me.Label10)
        Me.Grp3.Controls.Add(Me.LScrPdfFrom)
        Me.Grp3.Controls.Add(Me.CmbPdfInsert)
        Me.Grp3.Controls.Add(Me.NPdfSplitCol)
        Me.Grp3.Controls.Add(Me.NPdfSplitN)
        Me.Grp3.Controls.Add(Me.CmbSplitPdf)
        Me.Grp3.Controls.Add(Me.CmbDrawSpecial)
        Me.Grp3.Controls.Add(Me.ChDrawAllToOne)
        Me.Grp3.Controls.Add(Me.Label9)
        Me.Grp3.Controls.Add(Me.TPdfMemo)
        Me.Grp3.Controls.Add(Me.NQuality)
        Me.Grp3.Controls.Add(Me.CmdPagesHandle)
        Me.Grp3.Controls.Add(Me.CmbPdfToImageType)
        Me.Grp3.Controls.Add(Me.NPdfToImageDPI)
        Me.Grp3.Controls.Add(Me.ChPdfToImagesAll)
        Me.Grp3.Controls.Add(Me.TPdfToImagesRange)
        Me.Grp3.Controls.Add(Me.CmbPageHandle)
        Me.Grp3.Location = New System.Drawing.Point(580, 331)
        Me.Grp3.Name = "Grp3"
        Me.Grp3.Size = New System.Drawing.Size(938, 193)
        Me.Grp3.TabIndex = 13
        Me.Grp3.TabStop = False
        Me.Grp3.Text = "Pdf页面处理(转图片/抽取/删除/拆分[得到多份子文件]或分割[仍只是1个文件]/插入/替换/复制/旋转)设置："
        Me.Grp3.Visible = False
        '
        'CmdRotatePre
        '
        Me.CmdRotatePre.Enabled = False
        Me.CmdRotatePre.Location = New System.Drawing.Point(631, 137)
        Me.CmdRotatePre.Name = "CmdRotatePre"
        Me.CmdRotatePre.Size = New System.Drawing.Size(49, 27)
        Me.CmdRotatePre.TabIndex = 28
        Me.CmdRotatePre.Text = "预览"
        Me.CmdRotatePre.UseVisualStyleBackColor = True
        '
        'CmbPdfPageRotate
        '
        Me.CmbPdfPageRotate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbPdfPageRotate.FormattingEnabled = True
        Me.CmbPdfPageRotate.Items.AddRange(New Object() {"0-所有页面顺时针旋转90度", "1-所有页面逆时针旋转90度", "2-所有横向页面顺时针旋转90度", "3-所有横向页面逆时针旋转90度", "4-所有纵向页面顺时针旋转90度", "5-所有纵向页面逆时针旋转90度", "6-仅偶数页顺时针旋转90度", "7-仅偶数页逆时针旋转90度", "8-仅奇数页顺时针旋转90度", "9-仅奇数页逆时针旋转90度"})
        Me.CmbPdfPageRotate.Location = New System.Drawing.Point(287, 139)
        Me.CmbPdfPageRotate.Name = "CmbPdfPageRotate"
        Me.CmbPdfPageRotate.Size = New System.Drawing.Size(216, 20)
        Me.CmbPdfPageRotate.TabIndex = 25
        '
        'ChDelPdfPage
        '
        Me.ChDelPdfPage.AutoSize = True
        Me.ChDelPdfPage.Enabled = False
        Me.ChDelPdfPage.Location = New System.Drawing.Point(350, 50)
        Me.ChDelPdfPage.Name = "ChDelPdfPage"
        Me.ChDelPdfPage.Size = New System.Drawing.Size(120, 16)
        Me.ChDelPdfPage.TabIndex = 24
        Me.ChDelPdfPage.Text = "合并后删除源图片"
        Me.ChDelPdfPage.UseVisualStyleBackColor = True
        '
        'ChTrimAndMerger
        '
        Me.ChTrimAndMerger.AutoSize = True
        Me.ChTrimAndMerger.Enabled = False
        Me.ChTrimAndMerger.Location = New System.Drawing.Point(192, 51)
        Me.ChTrimAndMerger.Name = "ChTrimAndMerger"
        Me.ChTrimAndMerger.Size = New System.Drawing.Size(150, 16)
        Me.ChTrimAndMerger.TabIndex = 23
        Me.ChTrimAndMerger.Text = "切边后再拼合成一份Pdf"
        Me.ChTrimAndMerger.UseVisualStyleBackColor = True
        '
        'ChAutoTrim
        '
        Me.ChAutoTrim.AutoSize = True
        Me.ChAutoTrim.Location = New System.Drawing.Point(15, 52)
        Me.ChAutoTrim.Name = "ChAutoTrim"
        Me.ChAutoTrim.Size = New System.Drawing.Size(162, 16)
        Me.ChAutoTrim.TabIndex = 22
        Me.ChAutoTrim.Text = "自动切除四周的白边/黑边"
        Me.ChAutoTrim.UseVisualStyleBackColor = True
        '
        'ChNonSplit
        '
        Me.ChNonSplit.AutoSize = True
        Me.ChNonSplit.Enabled = False
        Me.ChNonSplit.Location = New System.Drawing.Point(551, 76)
        Me.ChNonSplit.Name = "ChNonSplit"
        Me.ChNonSplit.Size = New System.Drawing.Size(84, 16)
        Me.ChNonSplit.TabIndex = 21
        Me.ChNonSplit.Tag = "能够预览页面并手动设定分割线的坐标(默认为等分)"
        Me.ChNonSplit.Text = "非等分分割"
        Me.ChNonSplit.UseVisualStyleBackColor = True
        '
        'ChKeepSplit
        '
        Me.ChKeepSplit.AutoSize = True
        Me.ChKeepSplit.Enabled = False
        Me.ChKeepSplit.Location = New System.Drawing.Point(383, 77)
        Me.ChKeepSplit.Name = "ChKeepSplit"
        Me.ChKeepSplit.Size = New System.Drawing.Size(156, 16)
        Me.ChKeepSplit.TabIndex = 20
        Me.ChKeepSplit.Text = "保存分割后的拆分子文档"
        Me.ChKeepSplit.UseVisualStyleBackColor = True
        '
        'ChToLongImage
        '
        Me.ChToLongImage.AutoSize = True
        Me.ChToLongImage.Location = New System.Drawing.Point(614, 26)
        Me.ChToLongImage.Name = "ChToLongImage"
        Me.ChToLongImage.Size = New System.Drawing.Size(108, 16)
        Me.ChToLongImage.TabIndex = 19
        Me.ChToLongImage.Text = "拼合成纵向长图"
        Me.ChToLongImage.UseVisualStyleBackColor = True
        '
        'CmbPageCopy
        '
        Me.CmbPageCopy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbPageCopy.Enabled = False
        Me.CmbPageCopy.FormattingEnabled = True
        Me.CmbPageCopy.Items.AddRange(New Object() {"文档内每页重复复制一次，以能实现双面打印出一样的内容", "复制文档内页面(a+b+e+d，表示将第a页到第b页复制e份插入到第d页之后，其中0表示末页)", "待扩展的页面复制功能(比如：在文档首插入以文件名为内容的新建首页；未开通，有需要请报告定制)"})
        Me.CmbPageCopy.Location = New System.Drawing.Point(6, 167)
        Me.CmbPageCopy.Name = "CmbPageCopy"
        Me.CmbPageCopy.Size = New System.Drawing.Size(712, 20)
        Me.CmbPageCopy.TabIndex = 18
        '
        'NPdfInsertStart
        '
        Me.NPdfInsertStart.Enabled = False
        Me.NPdfInsertStart.Location = New System.Drawing.Point(132, 141)
        Me.NPdfInsertStart.Maximum = New Decimal(New Integer() {3000, 0, 0, 0})
        Me.NPdfInsertStart.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NPdfInsertStart.Name = "NPdfInsertStart"
        Me.NPdfInsertStart.Size = New System.Drawing.Size(37, 21)
        Me.NPdfInsertStart.TabIndex = 16
        Me.NPdfInsertStart.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 143)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(275, 12)
        Me.Label10.TabIndex = 15
        Me.Label10.Text = "提取插入源文件中的第       页到第          页"
        '
        'CmbPdfInsert
        '
        Me.CmbPdfInsert.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbPdfInsert.FormattingEnabled = True
        Me.CmbPdfInsert.Items.AddRange(New Object() {"插入在自定义位置之前", "插入在文档首", "附加在文档尾", "附加在首尾", "插入在所有页面之后", "插入在所有页面之前", "插入在奇数页之后", "插入在奇数页之前", "插入在偶数页之后", "插入在偶数页之前", "插入在指定页之后", "插入在指定页之前", "在文档首插入特定内容(未开通，须定制)"})
        Me.CmbPdfInsert.Location = New System.Drawing.Point(13, 75)
        Me.CmbPdfInsert.Name = "CmbPdfInsert"
        Me.CmbPdfInsert.Size = New System.Drawing.Size(276, 20)
        Me.CmbPdfInsert.TabIndex = 13
        Me.CmbPdfInsert.Visible = False
        '
        'NPdfSplitCol
        '
        Me.NPdfSplitCol.Location = New System.Drawing.Point(341, 75)
        Me.NPdfSplitCol.Maximum = New Decimal(New Integer() {32, 0, 0, 0})
        Me.NPdfSplitCol.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NPdfSplitCol.Name = "NPdfSplitCol"
        Me.NPdfSplitCol.Size = New System.Drawing.Size(36, 21)
        Me.NPdfSplitCol.TabIndex = 12
        Me.NPdfSplitCol.Value = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NPdfSplitCol.Visible = False
        '
        'NPdfSplitN
        '
        Me.NPdfSplitN.Enabled = False
        Me.NPdfSplitN.Location = New System.Drawing.Point(299, 76)
        Me.NPdfSplitN.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.NPdfSplitN.Name = "NPdfSplitN"
        Me.NPdfSplitN.Size = New System.Drawing.Size(36, 21)
        Me.NPdfSplitN.TabIndex = 12
        Me.NPdfSplitN.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'CmbSplitPdf
        '
        Me.CmbSplitPdf.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbSplitPdf.Enabled = False
        Me.CmbSplitPdf.FormattingEnabled = True
        Me.CmbSplitPdf.Items.AddRange(New Object() {"自定义分拆页面", "分拆每一页", "分拆奇数页", "分拆偶数页", "+n(按每n页进行分拆)", "平均分拆成n份"})
        Me.CmbSplitPdf.Location = New System.Drawing.Point(13, 76)
        Me.CmbSplitPdf.Name = "CmbSplitPdf"
        Me.CmbSplitPdf.Size = New System.Drawing.Size(276, 20)
        Me.CmbSplitPdf.TabIndex = 11
        '
        'CmbDrawSpecial
        '
        Me.CmbDrawSpecial.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbDrawSpecial.Enabled = False
        Me.CmbDrawSpecial.FormattingEnabled = True
        Me.CmbDrawSpecial.Items.AddRange(New Object() {"自定义", "首页", "尾页", "奇数页", "偶数页"})
        Me.CmbDrawSpecial.Location = New System.Drawing.Point(105, 78)
        Me.CmbDrawSpecial.Name = "CmbDrawSpecial"
        Me.CmbDrawSpecial.Size = New System.Drawing.Size(63, 20)
        Me.CmbDrawSpecial.TabIndex = 10
        Me.CmbDrawSpecial.Visible = False
        '
        'ChDrawAllToOne
        '
        Me.ChDrawAllToOne.AutoSize = True
        Me.ChDrawAllToOne.Enabled = False
        Me.ChDrawAllToOne.Location = New System.Drawing.Point(13, 101)
        Me.ChDrawAllToOne.Name = "ChDrawAllToOne"
        Me.ChDrawAllToOne.Size = New System.Drawing.Size(276, 16)
        Me.ChDrawAllToOne.TabIndex = 9
        Me.ChDrawAllToOne.Text = "从列表中每份Pdf抽取的子页面再合成一个大Pdf"
        Me.ChDrawAllToOne.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(728, 17)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(161, 12)
        Me.Label9.TabIndex = 8
        Me.Label9.Text = "作用页面范围参数设置说明："
        '
        'TPdfMemo
        '
        Me.TPdfMemo.Location = New System.Drawing.Point(728, 32)
        Me.TPdfMemo.Multiline = True
        Me.TPdfMemo.Name = "TPdfMemo"
        Me.TPdfMemo.ReadOnly = True
        Me.TPdfMemo.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TPdfMemo.Size = New System.Drawing.Size(204, 155)
        Me.TPdfMemo.TabIndex = 7
        Me.TPdfMemo.Text = "0代表末尾页" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "负数代表倒数" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "-1代表倒数第二页" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "3-8 代表从第三到第八页" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "3-0表示从第三" &
    "页之后的所有页面" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "-n-m表示倒数第" & _
    "n到第m页" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "0-n表示倒数共n页" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "d1-仅奇数页；d2-仅偶数页"
        '
        'CmdPagesHandle
        '
        Me.CmdPagesHandle.Location = New System.Drawing.Point(383, 113)
        Me.CmdPagesHandle.Name = "CmdPagesHandle"
        Me.CmdPagesHandle.Size = New System.Drawing.Size(76, 24)
        Me.CmdPagesHandle.TabIndex = 5
        Me.CmdPagesHandle.Text = "Pdf页面处理"
        Me.CmdPagesHandle.UseVisualStyleBackColor = True
        Me.CmdPagesHandle.Visible = False
        '
        'CmbPdfToImageType
        '
        Me.CmbPdfToImageType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbPdfToImageType.FormattingEnabled = True
        Me.CmbPdfToImageType.Items.AddRange(New Object() {"jpg", "png", "gif", "bmp", "tif"})
        Me.CmbPdfToImageType.Location = New System.Drawing.Point(506, 23)
        Me.CmbPdfToImageType.Name = "CmbPdfToImageType"
        Me.CmbPdfToImageType.Size = New System.Drawing.Size(60, 20)
        Me.CmbPdfToImageType.TabIndex = 4
        '
        'ChPdfToImagesAll
        '
        Me.ChPdfToImagesAll.AutoSize = True
        Me.ChPdfToImagesAll.Checked = True
        Me.ChPdfToImagesAll.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChPdfToImagesAll.Location = New System.Drawing.Point(335, 22)
        Me.ChPdfToImagesAll.Name = "ChPdfToImagesAll"
        Me.ChPdfToImagesAll.Size = New System.Drawing.Size(96, 16)
        Me.ChPdfToImagesAll.TabIndex = 2
        Me.ChPdfToImagesAll.Text = "导出所有页面"
        Me.ChPdfToImagesAll.UseVisualStyleBackColor = True
        '
        'CmbPageHandle
        '
        Me.CmbPageHandle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbPageHandle.FormattingEnabled = True
        Me.CmbPageHandle.Items.AddRange(New Object() {"0-转图片", "1-抽取", "2-删除", "3-拆分/分割", "4-插入", "5-替换", "6-复制", "7-页面旋转"})
        Me.CmbPageHandle.Location = New System.Drawing.Point(11, 19)
        Me.CmbPageHandle.Name = "CmbPageHandle"
        Me.CmbPageHandle.Size = New System.Drawing.Size(147, 20)
        Me.CmbPageHandle.TabIndex = 0
        '
        'Grp4
        '
        Me.Grp4.Controls.Add(Me.ChWordToPdf)
        Me.Grp4.Controls.Add(Me.CmdBatPrints)
        Me.Grp4.Controls.Add(Me.NPrintInsert)
        Me.Grp4.Controls.Add(Me.CmbPrintInsertPage)
        Me.Grp4.Controls.Add(Me.TDualRange)
        Me.Grp4.Controls.Add(Me.ChCollate)
        Me.Grp4.Controls.Add(Me.OptPdfWord)
        Me.Grp4.Controls.Add(Me.OptWord)
        Me.Grp4.Controls.Add(Me.OptPrintPdf)
        Me.Grp4.Controls.Add(Me.LPrintPay)
        Me.Grp4.Controls.Add(Me.LSendPages)
        Me.Grp4.Controls.Add(Me.LPrintStatus)
        Me.Grp4.Controls.Add(Me.ChWhiteBlackPrint)
        Me.Grp4.Controls.Add(Me.Label16)
        Me.Grp4.Controls.Add(Me.NPrintPriceColor)
        Me.Grp4.Controls.Add(Me.Label15)
        Me.Grp4.Controls.Add(Me.NPrintPrice)
        Me.Grp4.Controls.Add(Me.ChRecordSum)
        Me.Grp4.Controls.Add(Me.ChColorPrint)
        Me.Grp4.Controls.Add(Me.Label14)
        Me.Grp4.Controls.Add(Me.TReplacePrintList)
        Me.Grp4.Controls.Add(Me.ChReplacePrint)
        Me.Grp4.Controls.Add(Me.ChPrintInvert)
        Me.Grp4.Controls.Add(Me.ChReversePrint)
        Me.Grp4.Controls.Add(Me.NPrintPageNo)
        Me.Grp4.Controls.Add(Me.TPrintToken)
        Me.Grp4.Controls.Add(Me.NPrintNoBits)
        Me.Grp4.Controls.Add(Me.NPrintEndNo)
        Me.Grp4.Controls.Add(Me.NPrintStartNo)
        Me.Grp4.Controls.Add(Me.Label13)
        Me.Grp4.Controls.Add(Me.ChIncrementPrint)
        Me.Grp4.Controls.Add(Me.CmdSetCopies)
        Me.Grp4.Controls.Add(Me.ChCustomCopies)
        Me.Grp4.Controls.Add(Me.LBackPage)
        Me.Grp4.Controls.Add(Me.ChBindBackPage)
        Me.Grp4.Controls.Add(Me.ChDualPage)
        Me.Grp4.Controls.Add(Me.CmbPrintRange)
        Me.Grp4.Controls.Add(Me.TPrintPageRange)
        Me.Grp4.Controls.Add(Me.Label12)
        Me.Grp4.Controls.Add(Me.NPrintCopies)
        Me.Grp4.Controls.Add(Me.Label11)
        Me.Grp4.Controls.Add(Me.CmdSetPrinterProperties)
        Me.Grp4.Controls.Add(Me.CmdSetAsDefaultPriner)
        Me.Grp4.Controls.Add(Me.CmbColorPrinter)
        Me.Grp4.Controls.Add(Me.CmbPrinters)
        Me.Grp4.Controls.Add(Me.LRefreshPrinters)
        Me.Grp4.Location = New System.Drawing.Point(689, 413)
        Me.Grp4.Name = "Grp4"
        Me.Grp4.Size = New System.Drawing.Size(949, 185)
        Me.Grp4.TabIndex = 14
        Me.Grp4.TabStop = False
        Me.Grp4.Text = "Pdf打印设置："
        Me.Grp4.Visible = False
        '
        'CmdBatPrints
        '
        Me.CmdBatPrints.Location = New System.Drawing.Point(634, 132)
        Me.CmdBatPrints.Name = "CmdBatPrints"
        Me.CmdBatPrints.Size = New System.Drawing.Size(64, 23)
        Me.CmdBatPrints.TabIndex = 33
        Me.CmdBatPrints.Text = "批量打印"
        Me.CmdBatPrints.UseVisualStyleBackColor = True
        Me.CmdBatPrints.Visible = False
        '
        'CmbPrintInsertPage
        '
        Me.CmbPrintInsertPage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbPrintInsertPage.Enabled = False
        Me.CmbPrintInsertPage.FormattingEnabled = True
        Me.CmbPrintInsertPage.Items.AddRange(New Object() {"0-来自本文档的末页", "1-来自本文档的首页", "2-来自本文档的某页", "3-来自本文档的倒数第某页", "4-来自外源Pdf/Word文档的首页", "5-来自外源Pdf/Word文档的末页", "6-来自外源Pdf/Word文档的某页", "7-来自外源Pdf/Word文档的倒数第某页"})
        Me.CmbPrintInsertPage.Location = New System.Drawing.Point(90, 79)
        Me.CmbPrintInsertPage.Name = "CmbPrintInsertPage"
        Me.CmbPrintInsertPage.Size = New System.Drawing.Size(251, 20)
        Me.CmbPrintInsertPage.TabIndex = 31
        '
        'ChCollate
        '
        Me.ChCollate.AutoSize = True
        Me.ChCollate.Checked = True
        Me.ChCollate.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChCollate.Location = New System.Drawing.Point(705, 53)
        Me.ChCollate.Name = "ChCollate"
        Me.ChCollate.Size = New System.Drawing.Size(72, 16)
        Me.ChCollate.TabIndex = 29
        Me.ChCollate.Text = "逐份打印"
        Me.ChCollate.UseVisualStyleBackColor = True
        '
        'OptWord
        '
        Me.OptWord.AutoSize = True
        Me.OptWord.Location = New System.Drawing.Point(59, 19)
        Me.OptWord.Name = "OptWord"
        Me.OptWord.Size = New System.Drawing.Size(47, 16)
        Me.OptWord.TabIndex = 28
        Me.OptWord.Text = "Word"
        Me.OptWord.UseVisualStyleBackColor = True
        '
        'OptPrintPdf
        '
        Me.OptPrintPdf.AutoSize = True
        Me.OptPrintPdf.Checked = True
        Me.OptPrintPdf.Location = New System.Drawing.Point(12, 20)
        Me.OptPrintPdf.Name = "OptPrintPdf"
        Me.OptPrintPdf.Size = New System.Drawing.Size(41, 16)
        Me.OptPrintPdf.TabIndex = 28
        Me.OptPrintPdf.TabStop = True
        Me.OptPrintPdf.Text = "Pdf"
        Me.OptPrintPdf.UseVisualStyleBackColor = True
        '
        'LPrintPay
        '
        Me.LPrintPay.AutoSize = True
        Me.LPrintPay.Location = New System.Drawing.Point(754, 162)
        Me.LPrintPay.Name = "LPrintPay"
        Me.LPrintPay.Size = New System.Drawing.Size(35, 12)
        Me.LPrintPay.TabIndex = 27
        Me.LPrintPay.Text = "￥0元"
        '
        'LSendPages
        '
        Me.LSendPages.AutoSize = True
        Me.LSendPages.Location = New System.Drawing.Point(478, 134)
        Me.LSendPages.Name = "LSendPages"
        Me.LSendPages.Size = New System.Drawing.Size(71, 12)
        Me.LSendPages.TabIndex = 26
        Me.LSendPages.Tag = "已发送："
        Me.LSendPages.Text = "已发送：0页"
        '
        'LPrintStatus
        '
        Me.LPrintStatus.AutoSize = True
        Me.LPrintStatus.Location = New System.Drawing.Point(606, 162)
        Me.LPrintStatus.Name = "LPrintStatus"
        Me.LPrintStatus.Size = New System.Drawing.Size(119, 12)
        Me.LPrintStatus.TabIndex = 26
        Me.LPrintStatus.Tag = "打印状态：已打印"
        Me.LPrintStatus.Text = "打印状态：已打印0页"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(772, 138)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(59, 12)
        Me.Label16.TabIndex = 24
        Me.Label16.Text = "分/彩色页"
        '
        'NPrintPriceColor
        '
        Me.NPrintPriceColor.Enabled = False
        Me.NPrintPriceColor.Location = New System.Drawing.Point(720, 134)
        Me.NPrintPriceColor.Maximum = New Decimal(New Integer() {900000, 0, 0, 0})
        Me.NPrintPriceColor.Minimum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.NPrintPriceColor.Name = "NPrintPriceColor"
        Me.NPrintPriceColor.Size = New System.Drawing.Size(46, 21)
        Me.NPrintPriceColor.TabIndex = 23
        Me.NPrintPriceColor.Value = New Decimal(New Integer() {200, 0, 0, 0})
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(771, 121)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(59, 12)
        Me.Label15.TabIndex = 24
        Me.Label15.Text = "分/黑白页"
        '
        'NPrintPrice
        '
        Me.NPrintPrice.Enabled = False
        Me.NPrintPrice.Location = New System.Drawing.Point(719, 117)
        Me.NPrintPrice.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.NPrintPrice.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NPrintPrice.Name = "NPrintPrice"
        Me.NPrintPrice.Size = New System.Drawing.Size(46, 21)
        Me.NPrintPrice.TabIndex = 23
        Me.NPrintPrice.Value = New Decimal(New Integer() {50, 0, 0, 0})
        '
        'ChRecordSum
        '
        Me.ChRecordSum.AutoSize = True
        Me.ChRecordSum.Location = New System.Drawing.Point(705, 102)
        Me.ChRecordSum.Name = "ChRecordSum"
        Me.ChRecordSum.Size = New System.Drawing.Size(72, 16)
        Me.ChRecordSum.TabIndex = 22
        Me.ChRecordSum.Text = "打印计费"
        Me.ChRecordSum.UseVisualStyleBackColor = True
        '
        'ChColorPrint
        '
        Me.ChColorPrint.AutoSize = True
        Me.ChColorPrint.Location = New System.Drawing.Point(7, 132)
        Me.ChColorPrint.Name = "ChColorPrint"
        Me.ChColorPrint.Size = New System.Drawing.Size(156, 16)
        Me.ChColorPrint.TabIndex = 21
        Me.ChColorPrint.Text = "彩色打印(须彩色打印机)"
        Me.ChColorPrint.UseVisualStyleBackColor = True
        Me.ChColorPrint.Visible = False
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(126, 162)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(467, 12)
        Me.Label14.TabIndex = 20
        Me.Label14.Tag = "当前累积待打印总页数超过500页时，则自动暂停发送打印指令，请注意是否缺纸、缺墨"
        Me.Label14.Text = "当前累积待打印总页数超过500页时，则自动暂停发送打印指令，请注意是否缺纸、缺墨"
        '
        'TReplacePrintList
        '
        Me.TReplacePrintList.Enabled = False
        Me.TReplacePrintList.Location = New System.Drawing.Point(837, 34)
        Me.TReplacePrintList.Multiline = True
        Me.TReplacePrintList.Name = "TReplacePrintList"
        Me.TReplacePrintList.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TReplacePrintList.Size = New System.Drawing.Size(105, 145)
        Me.TReplacePrintList.TabIndex = 19
        Me.TReplacePrintList.Tag = "姓名=张三"
        Me.TReplacePrintList.Text = "姓名=张三" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "姓名=李四" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "姓名=王麻子" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "姓名=....." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "至少10条记录才启用替换打印"
        '
        'ChPrintInvert
        '
        Me.ChPrintInvert.AutoSize = True
        Me.ChPrintInvert.Location = New System.Drawing.Point(705, 82)
        Me.ChPrintInvert.Name = "ChPrintInvert"
        Me.ChPrintInvert.Size = New System.Drawing.Size(132, 16)
        Me.ChPrintInvert.TabIndex = 17
        Me.ChPrintInvert.Text = "文档内页面逆序打印"
        Me.ChPrintInvert.UseVisualStyleBackColor = True
        '
        'NPrintEndNo
        '
        Me.NPrintEndNo.Enabled = False
        Me.NPrintEndNo.Location = New System.Drawing.Point(201, 102)
        Me.NPrintEndNo.Maximum = New Decimal(New Integer() {1410065408, 2, 0, 0})
        Me.NPrintEndNo.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NPrintEndNo.Name = "NPrintEndNo"
        Me.NPrintEndNo.Size = New System.Drawing.Size(43, 21)
        Me.NPrintEndNo.TabIndex = 14
        Me.NPrintEndNo.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'NPrintStartNo
        '
        Me.NPrintStartNo.Enabled = False
        Me.NPrintStartNo.Location = New System.Drawing.Point(120, 102)
        Me.NPrintStartNo.Maximum = New Decimal(New Integer() {1410065408, 2, 0, 0})
        Me.NPrintStartNo.Name = "NPrintStartNo"
        Me.NPrintStartNo.Size = New System.Drawing.Size(43, 21)
        Me.NPrintStartNo.TabIndex = 14
        Me.NPrintStartNo.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(87, 106)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(593, 12)
        Me.Label13.TabIndex = 13
        Me.Label13.Text = "起始：       结束：       位数：     标记符：                                   位于第          页"
        '
        'ChCustomCopies
        '
        Me.ChCustomCopies.AutoSize = True
        Me.ChCustomCopies.Location = New System.Drawing.Point(382, 83)
        Me.ChCustomCopies.Name = "ChCustomCopies"
        Me.ChCustomCopies.Size = New System.Drawing.Size(108, 16)
        Me.ChCustomCopies.TabIndex = 10
        Me.ChCustomCopies.Text = "自定义打印份数"
        Me.ChCustomCopies.UseVisualStyleBackColor = True
        '
        'ChBindBackPage
        '
        Me.ChBindBackPage.AutoSize = True
        Me.ChBindBackPage.Enabled = False
        Me.ChBindBackPage.Location = New System.Drawing.Point(9, 83)
        Me.ChBindBackPage.Name = "ChBindBackPage"
        Me.ChBindBackPage.Size = New System.Drawing.Size(84, 16)
        Me.ChBindBackPage.TabIndex = 8
        Me.ChBindBackPage.Text = "嵌入背面页"
        Me.ChBindBackPage.UseVisualStyleBackColor = True
        '
        'ChDualPage
        '
        Me.ChDualPage.AutoSize = True
        Me.ChDualPage.Location = New System.Drawing.Point(6, 158)
        Me.ChDualPage.Name = "ChDualPage"
        Me.ChDualPage.Size = New System.Drawing.Size(96, 16)
        Me.ChDualPage.TabIndex = 8
        Me.ChDualPage.Text = "自动双面打印"
        Me.ChDualPage.UseVisualStyleBackColor = True
        '
        'CmbPrintRange
        '
        Me.CmbPrintRange.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbPrintRange.FormattingEnabled = True
        Me.CmbPrintRange.Items.AddRange(New Object() {"0-打印全部", "1-打印偶数页", "2-打印奇数页", "3-打印含图片的页面(扫描型Pdf请选择全部打印范围)", "4-打印含表格的页面(扫描型Pdf将自动失效)", "5-自定义打印页面范围(负数表示倒数，如-3表示倒数第4页)", "6-打印指定的某页(负数表示倒数，如-3表示倒数第4页)", "7-打印首页", "8-打印末页", "9-倒数连续n页(小于2或者大于等于文档总页数的自动调整为2)", "10-倒数第n到第m页", "11-指定页面范围内的双面打印，其他单面打印", "其他特殊打印模式(未开通，有需求请报告定制)"})
        Me.CmbPrintRange.Location = New System.Drawing.Point(352, 51)
        Me.CmbPrintRange.Name = "CmbPrintRange"
        Me.CmbPrintRange.Size = New System.Drawing.Size(286, 20)
        Me.CmbPrintRange.TabIndex = 7
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(126, 50)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(65, 12)
        Me.Label12.TabIndex = 5
        Me.Label12.Text = "打印范围："
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(16, 50)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(65, 12)
        Me.Label11.TabIndex = 3
        Me.Label11.Text = "打印份数："
        '
        'CmdSetPrinterProperties
        '
        Me.CmdSetPrinterProperties.Enabled = False
        Me.CmdSetPrinterProperties.Location = New System.Drawing.Point(696, 16)
        Me.CmdSetPrinterProperties.Name = "CmdSetPrinterProperties"
        Me.CmdSetPrinterProperties.Size = New System.Drawing.Size(134, 21)
        Me.CmdSetPrinterProperties.TabIndex = 2
        Me.CmdSetPrinterProperties.Text = "打印机属性设置..."
        Me.CmdSetPrinterProperties.UseVisualStyleBackColor = True
        '
        'CmdSetAsDefaultPriner
        '
        Me.CmdSetAsDefaultPriner.Enabled = False
        Me.CmdSetAsDefaultPriner.Location = New System.Drawing.Point(621, 16)
        Me.CmdSetAsDefaultPriner.Name = "CmdSetAsDefaultPriner"
        Me.CmdSetAsDefaultPriner.Size = New System.Drawing.Size(69, 21)
        Me.CmdSetAsDefaultPriner.TabIndex = 2
        Me.CmdSetAsDefaultPriner.Text = "设为默认打印机"
        Me.CmdSetAsDefaultPriner.UseVisualStyleBackColor = True
        '
        'CmbColorPrinter
        '
        Me.CmbColorPrinter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbColorPrinter.Enabled = False
        Me.CmbColorPrinter.FormattingEnabled = True
        Me.CmbColorPrinter.Items.AddRange(New Object() {"请选择实体彩色打印机"})
        Me.CmbColorPrinter.Location = New System.Drawing.Point(169, 130)
        Me.CmbColorPrinter.Name = "CmbColorPrinter"
        Me.CmbColorPrinter.Size = New System.Drawing.Size(283, 20)
        Me.CmbColorPrinter.TabIndex = 0
        Me.CmbColorPrinter.Tag = "请选择实体彩色打印机"
        '
        'CmbPrinters
        '
        Me.CmbPrinters.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbPrinters.FormattingEnabled = True
        Me.CmbPrinters.Items.AddRange(New Object() {"请选择实体打印机(Pdf、XPS等虚拟打印机除外)"})
        Me.CmbPrinters.Location = New System.Drawing.Point(279, 18)
        Me.CmbPrinters.Name = "CmbPrinters"
        Me.CmbPrinters.Size = New System.Drawing.Size(288, 20)
        Me.CmbPrinters.TabIndex = 0
        Me.CmbPrinters.Tag = "请选择实体打印机(Pdf、XPS等虚拟打印机除外)"
        '
        'LRefreshPrinters
        '
        Me.LRefreshPrinters.AutoSize = True
        Me.LRefreshPrinters.ForeColor = System.Drawing.Color.Blue
        Me.LRefreshPrinters.Location = New System.Drawing.Point(577, 21)
        Me.LRefreshPrinters.Name = "LRefreshPrinters"
        Me.LRefreshPrinters.Size = New System.Drawing.Size(29, 12)
        Me.LRefreshPrinters.TabIndex = 1
        Me.LRefreshPrinters.Text = "刷新"
        '
        'Grp5
        '
        Me.Grp5.Controls.Add(Me.GrpImgPdf)
        Me.Grp5.Controls.Add(Me.LSize)
        Me.Grp5.Controls.Add(Me.NTextSize)
        Me.Grp5.Controls.Add(Me.Label18)
        Me.Grp5.Controls.Add(Me.TVideoSize)
        Me.Grp5.Controls.Add(Me.PColor)
        Me.Grp5.Controls.Add(Me.TTextLogo)
        Me.Grp5.Controls.Add(Me.CmbTextPosition)
        Me.Grp5.Controls.Add(Me.CmbLogoPosition)
        Me.Grp5.Controls.Add(Me.ChTextLogo)
        Me.Grp5.Controls.Add(Me.LLogoFile)
        Me.Grp5.Controls.Add(Me.ChLogo)
        Me.Grp5.Controls.Add(Me.ChSizeNotSame)
        Me.Grp5.Controls.Add(Me.CmdPdfConverter)
        Me.Grp5.Controls.Add(Me.NPdfPlayTime)
        Me.Grp5.Controls.Add(Me.Label17)
        Me.Grp5.Controls.Add(Me.CmbPdfConvertTo)
        Me.Grp5.Location = New System.Drawing.Point(743, 380)
        Me.Grp5.Name = "Grp5"
        Me.Grp5.Size = New System.Drawing.Size(943, 186)
        Me.Grp5.TabIndex = 15
        Me.Grp5.TabStop = False
        Me.Grp5.Text = "Pdf转Word/Txt/图片型Pdf/mp4((含Word/Txt/图片转Pdf))设置："
        Me.Grp5.Visible = False
        '
        'GrpImgPdf
        '
        Me.GrpImgPdf.Controls.Add(Me.ChAddSpace)
        Me.GrpImgPdf.Controls.Add(Me.NImgCoupleCol)
        Me.GrpImgPdf.Controls.Add(Me.NImgCoupleRow)
        Me.GrpImgPdf.Controls.Add(Me.Label22)
        Me.GrpImgPdf.Location = New System.Drawing.Point(15, 44)
        Me.GrpImgPdf.Name = "GrpImgPdf"
        Me.GrpImgPdf.Size = New System.Drawing.Size(221, 77)
        Me.GrpImgPdf.TabIndex = 15
        Me.GrpImgPdf.TabStop = False
        Me.GrpImgPdf.Text = "图片先排版再转Pdf设置："
        Me.GrpImgPdf.Visible = False
        '
        'ChAddSpace
        '
        Me.ChAddSpace.AutoSize = True
        Me.ChAddSpace.Checked = True
        Me.ChAddSpace.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChAddSpace.Location = New System.Drawing.Point(11, 48)
        Me.ChAddSpace.Name = "ChAddSpace"
        Me.ChAddSpace.Size = New System.Drawing.Size(204, 16)
        Me.ChAddSpace.TabIndex = 2
        Me.ChAddSpace.Text = "图片之间添加30像素的分隔白色块"
        Me.ChAddSpace.UseVisualStyleBackColor = True
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(8, 22)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(113, 12)
        Me.Label22.TabIndex = 0
        Me.Label22.Text = "排版阵列：      ×"
        '
        'LSize
        '
        Me.LSize.AutoSize = True
        Me.LSize.Font = New System.Drawing.Font("微软雅黑", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LSize.Location = New System.Drawing.Point(9, 41)
        Me.LSize.Name = "LSize"
        Me.LSize.Size = New System.Drawing.Size(42, 36)
        Me.LSize.TabIndex = 14
        Me.LSize.Text = "字"
        Me.LSize.Visible = False
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(307, 42)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(65, 12)
        Me.Label18.TabIndex = 12
        Me.Label18.Text = "视频尺寸："
        '
        'CmbTextPosition
        '
        Me.CmbTextPosition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbTextPosition.Enabled = False
        Me.CmbTextPosition.FormattingEnabled = True
        Me.CmbTextPosition.Items.AddRange(New Object() {"左上角", "顶部居中", "右上角", "左侧居中", "居中", "右侧居中", "左下角", "底部居中", "右下角"})
        Me.CmbTextPosition.Location = New System.Drawing.Point(765, 64)
        Me.CmbTextPosition.Name = "CmbTextPosition"
        Me.CmbTextPosition.Size = New System.Drawing.Size(72, 20)
        Me.CmbTextPosition.TabIndex = 8
        '
        'CmbLogoPosition
        '
        Me.CmbLogoPosition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbLogoPosition.Enabled = False
        Me.CmbLogoPosition.FormattingEnabled = True
        Me.CmbLogoPosition.Items.AddRange(New Object() {"左上角", "顶部居中", "右上角", "左侧居中", "居中", "右侧居中", "左下角", "底部居中", "右下角"})
        Me.CmbLogoPosition.Location = New System.Drawing.Point(611, 15)
        Me.CmbLogoPosition.Name = "CmbLogoPosition"
        Me.CmbLogoPosition.Size = New System.Drawing.Size(95, 20)
        Me.CmbLogoPosition.TabIndex = 8
        '
        'ChLogo
        '
        Me.ChLogo.AutoSize = True
        Me.ChLogo.Enabled = False
        Me.ChLogo.Location = New System.Drawing.Point(495, 17)
        Me.ChLogo.Name = "ChLogo"
        Me.ChLogo.Size = New System.Drawing.Size(96, 16)
        Me.ChLogo.TabIndex = 5
        Me.ChLogo.Text = "添加Logo水印"
        Me.ChLogo.UseVisualStyleBackColor = True
        '
        'CmdPdfConverter
        '
        Me.CmdPdfConverter.Location = New System.Drawing.Point(284, 112)
        Me.CmdPdfConverter.Name = "CmdPdfConverter"
        Me.CmdPdfConverter.Size = New System.Drawing.Size(112, 30)
        Me.CmdPdfConverter.TabIndex = 3
        Me.CmdPdfConverter.Text = "Pdf批量转换"
        Me.CmdPdfConverter.UseVisualStyleBackColor = True
        Me.CmdPdfConverter.Visible = False
        '
        'NPdfPlayTime
        '
        Me.NPdfPlayTime.Location = New System.Drawing.Point(240, 16)
        Me.NPdfPlayTime.Maximum = New Decimal(New Integer() {500, 0, 0, 0})
        Me.NPdfPlayTime.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NPdfPlayTime.Name = "NPdfPlayTime"
        Me.NPdfPlayTime.Size = New System.Drawing.Size(41, 21)
        Me.NPdfPlayTime.TabIndex = 2
        Me.NPdfPlayTime.Value = New Decimal(New Integer() {12, 0, 0, 0})
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(187, 18)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(113, 12)
        Me.Label17.TabIndex = 1
        Me.Label17.Text = "每页播放        秒"
        '
        'CmbPdfConvertTo
        '
        Me.CmbPdfConvertTo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbPdfConvertTo.FormattingEnabled = True
        Me.CmbPdfConvertTo.Items.AddRange(New Object() {"0-请选择转换成何格式", "1-转换成docx", "2-转换成doc", "3-转换成txt", "4-转换成图片型Pdf", "5-转换成mp4", "6-Word转Pdf", "7-Txt转Pdf", "8-图片转Pdf", "9-多页Tiff转Pdf"})
        Me.CmbPdfConvertTo.Location = New System.Drawing.Point(15, 18)
        Me.CmbPdfConvertTo.Name = "CmbPdfConvertTo"
        Me.CmbPdfConvertTo.Size = New System.Drawing.Size(159, 20)
        Me.CmbPdfConvertTo.TabIndex = 0
        '
        'Grp6
        '
        Me.Grp6.Controls.Add(Me.ChPdfRanameByTitle)
        Me.Grp6.Controls.Add(Me.Label19)
        Me.Grp6.Controls.Add(Me.NPdfLookPage2)
        Me.Grp6.Controls.Add(Me.NPdfLookPage)
        Me.Grp6.Controls.Add(Me.CmbPdfPageRange)
        Me.Grp6.Controls.Add(Me.GrpDel)
        Me.Grp6.Controls.Add(Me.CmbPdfDataMode)
        Me.Grp6.Controls.Add(Me.CmbPdfSearchAndReplaceText)
        Me.Grp6.Controls.Add(Me.TPdfSearchReport)
        Me.Grp6.Controls.Add(Me.CmdPdfLook)
        Me.Grp6.Controls.Add(Me.ChPdfSearchAndReplace)
        Me.Grp6.Controls.Add(Me.ChPdfSearchAndHighLight)
        Me.Grp6.Controls.Add(Me.ChPdfSearchAndDel)
        Me.Grp6.Controls.Add(Me.ChPdfSearchAllPage)
        Me.Grp6.Controls.Add(Me.ChPdfSearchRex)
        Me.Grp6.Controls.Add(Me.TPdfSearchKey)
        Me.Grp6.Location = New System.Drawing.Point(42, 547)
        Me.Grp6.Name = "Grp6"
        Me.Grp6.Size = New System.Drawing.Size(955, 190)
        Me.Grp6.TabIndex = 16
        Me.Grp6.TabStop = False
        Me.Grp6.Text = "Pdf文档数据搜索查找设置："
        Me.Grp6.Visible = False
        '
        'ChPdfRanameByTitle
        '
        Me.ChPdfRanameByTitle.AutoSize = True
        Me.ChPdfRanameByTitle.Location = New System.Drawing.Point(15, 141)
        Me.ChPdfRanameByTitle.Name = "ChPdfRanameByTitle"
        Me.ChPdfRanameByTitle.Size = New System.Drawing.Size(216, 16)
        Me.ChPdfRanameByTitle.TabIndex = 14
        Me.ChPdfRanameByTitle.Text = "仅使用首页首行居中文字作新文件名"
        Me.ChPdfRanameByTitle.UseVisualStyleBackColor = True
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(223, 120)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(11, 12)
        Me.Label19.TabIndex = 13
        Me.Label19.Text = "-"
        '
        'CmbPdfPageRange
        '
        Me.CmbPdfPageRange.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbPdfPageRange.FormattingEnabled = True
        Me.CmbPdfPageRange.Items.AddRange(New Object() {"首页", "末页", "首尾页", "奇数页", "偶数页", "前n页", "后n页", "第n页及之后所有", "第n-m页", "倒数第n-m页"})
        Me.CmbPdfPageRange.Location = New System.Drawing.Point(14, 114)
        Me.CmbPdfPageRange.Name = "CmbPdfPageRange"
        Me.CmbPdfPageRange.Size = New System.Drawing.Size(165, 20)
        Me.CmbPdfPageRange.TabIndex = 11
        '
        'GrpDel
        '
        Me.GrpDel.Controls.Add(Me.ChPdfKeepPageNo)
        Me.GrpDel.Controls.Add(Me.ChPdfDelStampTextWater)
        Me.GrpDel.Controls.Add(Me.ChPdfDelStampAnno)
        Me.GrpDel.Controls.Add(Me.ChPdfDelHyper)
        Me.GrpDel.Controls.Add(Me.ChPdfDelBookmark)
        Me.GrpDel.Controls.Add(Me.ChPdfDelUrl)
        Me.GrpDel.Controls.Add(Me.ChPdfDelFooter)
        Me.GrpDel.Controls.Add(Me.ChPdfDelHeader)
        Me.GrpDel.Enabled = False
        Me.GrpDel.Location = New System.Drawing.Point(303, 43)
        Me.GrpDel.Name = "GrpDel"
        Me.GrpDel.Size = New System.Drawing.Size(146, 141)
        Me.GrpDel.TabIndex = 10
        Me.GrpDel.TabStop = False
        Me.GrpDel.Text = "数据删除设置："
        '
        'ChPdfKeepPageNo
        '
        Me.ChPdfKeepPageNo.AutoSize = True
        Me.ChPdfKeepPageNo.Checked = True
        Me.ChPdfKeepPageNo.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChPdfKeepPageNo.Enabled = False
        Me.ChPdfKeepPageNo.Location = New System.Drawing.Point(11, 124)
        Me.ChPdfKeepPageNo.Name = "ChPdfKeepPageNo"
        Me.ChPdfKeepPageNo.Size = New System.Drawing.Size(84, 16)
        Me.ChPdfKeepPageNo.TabIndex = 1
        Me.ChPdfKeepPageNo.Text = "不删除页码"
        Me.ChPdfKeepPageNo.UseVisualStyleBackColor = True
        '
        'ChPdfDelStampTextWater
        '
        Me.ChPdfDelStampTextWater.AutoSize = True
        Me.ChPdfDelStampTextWater.Location = New System.Drawing.Point(11, 61)
        Me.ChPdfDelStampTextWater.Name = "ChPdfDelStampTextWater"
        Me.ChPdfDelStampTextWater.Size = New System.Drawing.Size(102, 16)
        Me.ChPdfDelStampTextWater.TabIndex = 0
        Me.ChPdfDelStampTextWater.Text = "图章/文字水印"
        Me.ChPdfDelStampTextWater.UseVisualStyleBackColor = True
        '
        'ChPdfDelStampAnno
        '
        Me.ChPdfDelStampAnno.AutoSize = True
        Me.ChPdfDelStampAnno.Location = New System.Drawing.Point(11, 39)
        Me.ChPdfDelStampAnno.Name = "ChPdfDelStampAnno"
        Me.ChPdfDelStampAnno.Size = New System.Drawing.Size(102, 16)
        Me.ChPdfDelStampAnno.TabIndex = 0
        Me.ChPdfDelStampAnno.Text = "图章/注释水印"
        Me.ChPdfDelStampAnno.UseVisualStyleBackColor = True
        '
        'ChPdfDelHyper
        '
        Me.ChPdfDelHyper.AutoSize = True
        Me.ChPdfDelHyper.Location = New System.Drawing.Point(65, 83)
        Me.ChPdfDelHyper.Name = "ChPdfDelHyper"
        Me.ChPdfDelHyper.Size = New System.Drawing.Size(60, 16)
        Me.ChPdfDelHyper.TabIndex = 0
        Me.ChPdfDelHyper.Text = "超链接"
        Me.ChPdfDelHyper.UseVisualStyleBackColor = True
        '
        'ChPdfDelBookmark
        '
        Me.ChPdfDelBookmark.AutoSize = True
        Me.ChPdfDelBookmark.Location = New System.Drawing.Point(11, 105)
        Me.ChPdfDelBookmark.Name = "ChPdfDelBookmark"
        Me.ChPdfDelBookmark.Size = New System.Drawing.Size(48, 16)
        Me.ChPdfDelBookmark.TabIndex = 0
        Me.ChPdfDelBookmark.Text = "书签"
        Me.ChPdfDelBookmark.UseVisualStyleBackColor = True
        '
        'ChPdfDelUrl
        '
        Me.ChPdfDelUrl.AutoSize = True
        Me.ChPdfDelUrl.Location = New System.Drawing.Point(11, 83)
        Me.ChPdfDelUrl.Name = "ChPdfDelUrl"
        Me.ChPdfDelUrl.Size = New System.Drawing.Size(48, 16)
        Me.ChPdfDelUrl.TabIndex = 0
        Me.ChPdfDelUrl.Text = "网址"
        Me.ChPdfDelUrl.UseVisualStyleBackColor = True
        '
        'ChPdfDelFooter
        '
        Me.ChPdfDelFooter.AutoSize = True
        Me.ChPdfDelFooter.Location = New System.Drawing.Point(68, 17)
        Me.ChPdfDelFooter.Name = "ChPdfDelFooter"
        Me.ChPdfDelFooter.Size = New System.Drawing.Size(48, 16)
        Me.ChPdfDelFooter.TabIndex = 0
        Me.ChPdfDelFooter.Text = "页脚"
        Me.ChPdfDelFooter.UseVisualStyleBackColor = True
        '
        'ChPdfDelHeader
        '
        Me.ChPdfDelHeader.AutoSize = True
        Me.ChPdfDelHeader.Checked = True
        Me.ChPdfDelHeader.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChPdfDelHeader.Location = New System.Drawing.Point(11, 17)
        Me.ChPdfDelHeader.Name = "ChPdfDelHeader"
        Me.ChPdfDelHeader.Size = New System.Drawing.Size(48, 16)
        Me.ChPdfDelHeader.TabIndex = 0
        Me.ChPdfDelHeader.Text = "页眉"
        Me.ChPdfDelHeader.UseVisualStyleBackColor = True
        '
        'CmbPdfDataMode
        '
        Me.CmbPdfDataMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbPdfDataMode.FormattingEnabled = True
        Me.CmbPdfDataMode.Items.AddRange(New Object() {"查找", "删除", "替换", "抽取(未开通，须定制)"})
        Me.CmbPdfDataMode.Location = New System.Drawing.Point(15, 17)
        Me.CmbPdfDataMode.Name = "CmbPdfDataMode"
        Me.CmbPdfDataMode.Size = New System.Drawing.Size(145, 20)
        Me.CmbPdfDataMode.TabIndex = 9
        '
        'CmbPdfSearchAndReplaceText
        '
        Me.CmbPdfSearchAndReplaceText.Enabled = False
        Me.CmbPdfSearchAndReplaceText.FormattingEnabled = True
        Me.CmbPdfSearchAndReplaceText.Items.AddRange(New Object() {"替换为文件名", "替换为当前日期", "替换为当前时间", "替换为当前日期时间", "替换为文件修改日期时间", "其他特殊内容(须报告定制)"})
        Me.CmbPdfSearchAndReplaceText.Location = New System.Drawing.Point(116, 70)
        Me.CmbPdfSearchAndReplaceText.Name = "CmbPdfSearchAndReplaceText"
        Me.CmbPdfSearchAndReplaceText.Size = New System.Drawing.Size(158, 20)
        Me.CmbPdfSearchAndReplaceText.TabIndex = 8
        Me.CmbPdfSearchAndReplaceText.Text = "替换为的新文本内容"
        '
        'TPdfSearchReport
        '
        Me.TPdfSearchReport.Location = New System.Drawing.Point(479, 17)
        Me.TPdfSearchReport.Multiline = True
        Me.TPdfSearchReport.Name = "TPdfSearchReport"
        Me.TPdfSearchReport.ReadOnly = True
        Me.TPdfSearchReport.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TPdfSearchReport.Size = New System.Drawing.Size(468, 166)
        Me.TPdfSearchReport.TabIndex = 7
        Me.TPdfSearchReport.Text = "这里将显示搜索处理结果报告："
        '
        'CmdPdfLook
        '
        Me.CmdPdfLook.Location = New System.Drawing.Point(189, 162)
        Me.CmdPdfLook.Name = "CmdPdfLook"
        Me.CmdPdfLook.Size = New System.Drawing.Size(98, 21)
        Me.CmdPdfLook.TabIndex = 6
        Me.CmdPdfLook.Text = "Pdf查找"
        Me.CmdPdfLook.UseVisualStyleBackColor = True
        Me.CmdPdfLook.Visible = False
        '
        'ChPdfSearchAndReplace
        '
        Me.ChPdfSearchAndReplace.AutoSize = True
        Me.ChPdfSearchAndReplace.Location = New System.Drawing.Point(14, 70)
        Me.ChPdfSearchAndReplace.Name = "ChPdfSearchAndReplace"
        Me.ChPdfSearchAndReplace.Size = New System.Drawing.Size(96, 16)
        Me.ChPdfSearchAndReplace.TabIndex = 5
        Me.ChPdfSearchAndReplace.Text = "替换命中文本"
        Me.ChPdfSearchAndReplace.UseVisualStyleBackColor = True
        '
        'ChPdfSearchAndHighLight
        '
        Me.ChPdfSearchAndHighLight.AutoSize = True
        Me.ChPdfSearchAndHighLight.Location = New System.Drawing.Point(14, 92)
        Me.ChPdfSearchAndHighLight.Name = "ChPdfSearchAndHighLight"
        Me.ChPdfSearchAndHighLight.Size = New System.Drawing.Size(96, 16)
        Me.ChPdfSearchAndHighLight.TabIndex = 4
        Me.ChPdfSearchAndHighLight.Text = "高亮命中文本"
        Me.ChPdfSearchAndHighLight.UseVisualStyleBackColor = True
        '
        'ChPdfSearchAndDel
        '
        Me.ChPdfSearchAndDel.AutoSize = True
        Me.ChPdfSearchAndDel.Location = New System.Drawing.Point(189, 48)
        Me.ChPdfSearchAndDel.Name = "ChPdfSearchAndDel"
        Me.ChPdfSearchAndDel.Size = New System.Drawing.Size(108, 16)
        Me.ChPdfSearchAndDel.TabIndex = 3
        Me.ChPdfSearchAndDel.Text = "删除命中的文本"
        Me.ChPdfSearchAndDel.UseVisualStyleBackColor = True
        '
        'ChPdfSearchRex
        '
        Me.ChPdfSearchRex.AutoSize = True
        Me.ChPdfSearchRex.Location = New System.Drawing.Point(14, 48)
        Me.ChPdfSearchRex.Name = "ChPdfSearchRex"
        Me.ChPdfSearchRex.Size = New System.Drawing.Size(72, 16)
        Me.ChPdfSearchRex.TabIndex = 1
        Me.ChPdfSearchRex.Text = "使用正则"
        Me.ChPdfSearchRex.UseVisualStyleBackColor = True
        '
        'TPdfSearchKey
        '
        Me.TPdfSearchKey.Location = New System.Drawing.Point(170, 16)
        Me.TPdfSearchKey.MaxLength = 100
        Me.TPdfSearchKey.Name = "TPdfSearchKey"
        Me.TPdfSearchKey.Size = New System.Drawing.Size(282, 21)
        Me.TPdfSearchKey.TabIndex = 0
        Me.TPdfSearchKey.Tag = "在此指定搜索关键词"
        Me.TPdfSearchKey.Text = "在此指定搜索关键词"
        '
        'Grp7
        '
        Me.Grp7.Controls.Add(Me.ChSYTextOnly)
        Me.Grp7.Controls.Add(Me.PCavas)
        Me.Grp7.Controls.Add(Me.CmbDelPicIndex)
        Me.Grp7.Controls.Add(Me.TDelWaterText)
        Me.Grp7.Controls.Add(Me.CmdPickImg)
        Me.Grp7.Controls.Add(Me.CmbPdfWaterPos2)
        Me.Grp7.Controls.Add(Me.NPrePage)
        Me.Grp7.Controls.Add(Me.LPicSY)
        Me.Grp7.Controls.Add(Me.NWaterPosY2)
        Me.Grp7.Controls.Add(Me.NWaterPosX2)
        Me.Grp7.Controls.Add(Me.Label23)
        Me.Grp7.Controls.Add(Me.CmdWaterPre)
        Me.Grp7.Controls.Add(Me.PicWaterColor)
        Me.Grp7.Controls.Add(Me.ChB)
        Me.Grp7.Controls.Add(Me.LWater)
        Me.Grp7.Controls.Add(Me.CmbWaterFontname)
        Me.Grp7.Controls.Add(Me.NSYOpacity)
        Me.Grp7.Controls.Add(Me.NRotateAngle)
        Me.Grp7.Controls.Add(Me.NWaterFontSize)
        Me.Grp7.Controls.Add(Me.CmdAddWater)
        Me.Grp7.Controls.Add(Me.CmbDelWater)
        Me.Grp7.Controls.Add(Me.ChWaterOpacity)
        Me.Grp7.Controls.Add(Me.ChWaterRotate)
        Me.Grp7.Controls.Add(Me.CmdWaterAdd)
        Me.Grp7.Controls.Add(Me.NWaterPosY)
        Me.Grp7.Controls.Add(Me.NWaterPosX)
        Me.Grp7.Controls.Add(Me.CmbWaterText)
        Me.Grp7.Controls.Add(Me.NPdfWaterPage)
        Me.Grp7.Controls.Add(Me.CmbPdfPairedWater)
        Me.Grp7.Controls.Add(Me.Label20)
        Me.Grp7.Controls.Add(Me.CmbPdfWaterPages)
        Me.Grp7.Controls.Add(Me.CmbPdfWaterPos)
        Me.Grp7.Controls.Add(Me.CmbPdfWaters)
        Me.Grp7.Controls.Add(Me.RPdfWaterRemoval)
        Me.Grp7.Controls.Add(Me.RPdfWaterAdd)
        Me.Grp7.Controls.Add(Me.Label21)
        Me.Grp7.Controls.Add(Me.Label24)
        Me.Grp7.Location = New System.Drawing.Point(12, 80)
        Me.Grp7.Name = "Grp7"
        Me.Grp7.Size = New System.Drawing.Size(952, 190)
        Me.Grp7.TabIndex = 17
        Me.Grp7.TabStop = False
        Me.Grp7.Text = "Pdf页面水印添加/删除设置："
        Me.Grp7.Visible = False
        '
        'ChSYTextOnly
        '
        Me.ChSYTextOnly.AutoSize = True
        Me.ChSYTextOnly.Location = New System.Drawing.Point(351, 70)
        Me.ChSYTextOnly.Name = "ChSYTextOnly"
        Me.ChSYTextOnly.Size = New System.Drawing.Size(144, 16)
        Me.ChSYTextOnly.TabIndex = 27
        Me.ChSYTextOnly.Text = "将水印文字当正常文本"
        Me.ChSYTextOnly.UseVisualStyleBackColor = True
        '
        'PCavas
        '
        Me.PCavas.Location = New System.Drawing.Point(530, 47)
        Me.PCavas.Name = "PCavas"
        Me.PCavas.Size = New System.Drawing.Size(65, 36)
        Me.PCavas.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PCavas.TabIndex = 26
        Me.PCavas.TabStop = False
        '
        'CmbDelPicIndex
        '
        Me.CmbDelPicIndex.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbDelPicIndex.Enabled = False
        Me.CmbDelPicIndex.FormattingEnabled = True
        Me.CmbDelPicIndex.Items.AddRange(New Object() {"待删除图片的序号", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10"})
        Me.CmbDelPicIndex.Location = New System.Drawing.Point(411, 163)
        Me.CmbDelPicIndex.Name = "CmbDelPicIndex"
        Me.CmbDelPicIndex.Size = New System.Drawing.Size(135, 20)
        Me.CmbDelPicIndex.TabIndex = 25
        '
        'TDelWaterText
        '
        Me.TDelWaterText.Enabled = False
        Me.TDelWaterText.Location = New System.Drawing.Point(164, 162)
        Me.TDelWaterText.MaxLength = 30
        Me.TDelWaterText.Name = "TDelWaterText"
        Me.TDelWaterText.Size = New System.Drawing.Size(231, 21)
        Me.TDelWaterText.TabIndex = 24
        Me.TDelWaterText.Tag = "在此指定待添加/删除的文字"
        Me.TDelWaterText.Text = "在此指定待添加/删除的文字"
        '
        'CmdPickImg
        '
        Me.CmdPickImg.Enabled = False
        Me.CmdPickImg.Location = New System.Drawing.Point(408, 135)
        Me.CmdPickImg.Name = "CmdPickImg"
        Me.CmdPickImg.Size = New System.Drawing.Size(138, 20)
        Me.CmdPickImg.TabIndex = 23
        Me.CmdPickImg.Text = "拾取待删除的图片"
        Me.CmdPickImg.UseVisualStyleBackColor = True
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(830, 26)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(119, 12)
        Me.Label23.TabIndex = 9
        Me.Label23.Text = "(x=      ,y=      )"
        '
        'CmdWaterPre
        '
        Me.CmdWaterPre.Enabled = False
        Me.CmdWaterPre.Location = New System.Drawing.Point(656, 20)
        Me.CmdWaterPre.Name = "CmdWaterPre"
        Me.CmdWaterPre.Size = New System.Drawing.Size(43, 22)
        Me.CmdWaterPre.TabIndex = 20
        Me.CmdWaterPre.Text = "预览"
        Me.CmdWaterPre.UseVisualStyleBackColor = True
        '
        'LWater
        '
        Me.LWater.AutoSize = True
        Me.LWater.Font = New System.Drawing.Font("微软雅黑", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LWater.Location = New System.Drawing.Point(645, 49)
        Me.LWater.Name = "LWater"
        Me.LWater.Size = New System.Drawing.Size(26, 21)
        Me.LWater.TabIndex = 17
        Me.LWater.Text = "字"
        '
        'CmbWaterFontname
        '
        Me.CmbWaterFontname.FormattingEnabled = True
        Me.CmbWaterFontname.Location = New System.Drawing.Point(20, 71)
        Me.CmbWaterFontname.Name = "CmbWaterFontname"
        Me.CmbWaterFontname.Size = New System.Drawing.Size(215, 20)
        Me.CmbWaterFontname.Sorted = True
        Me.CmbWaterFontname.TabIndex = 16
        Me.CmbWaterFontname.Text = "微软雅黑"
        '
        'CmdAddWater
        '
        Me.CmdAddWater.Location = New System.Drawing.Point(552, 154)
        Me.CmdAddWater.Name = "CmdAddWater"
        Me.CmdAddWater.Size = New System.Drawing.Size(87, 28)
        Me.CmdAddWater.TabIndex = 14
        Me.CmdAddWater.Text = "水印处理"
        Me.CmdAddWater.UseVisualStyleBackColor = True
        Me.CmdAddWater.Visible = False
        '
        'CmbDelWater
        '
        Me.CmbDelWater.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbDelWater.Enabled = False
        Me.CmbDelWater.FormattingEnabled = True
        Me.CmbDelWater.Items.AddRange(New Object() {"0-删除所有水印", "1-删除图片水印", "2-删除文字水印", "3-删除页眉水印", "4-删除页脚水印", "5-删除指定图片", "6-删除指定文字", "7-删除页眉页脚水印", "8-删除自定义的特殊水印(未开通，有需要请报告定制)"})
        Me.CmbDelWater.Location = New System.Drawing.Point(95, 135)
        Me.CmbDelWater.Name = "CmbDelWater"
        Me.CmbDelWater.Size = New System.Drawing.Size(301, 20)
        Me.CmbDelWater.TabIndex = 13
        '
        'ChWaterOpacity
        '
        Me.ChWaterOpacity.AutoSize = True
        Me.ChWaterOpacity.Checked = True
        Me.ChWaterOpacity.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChWaterOpacity.Location = New System.Drawing.Point(665, 139)
        Me.ChWaterOpacity.Name = "ChWaterOpacity"
        Me.ChWaterOpacity.Size = New System.Drawing.Size(84, 16)
        Me.ChWaterOpacity.TabIndex = 12
        Me.ChWaterOpacity.Text = "水印半透明"
        Me.ChWaterOpacity.UseVisualStyleBackColor = True
        Me.ChWaterOpacity.Visible = False
        '
        'ChWaterRotate
        '
        Me.ChWaterRotate.AutoSize = True
        Me.ChWaterRotate.Checked = True
        Me.ChWaterRotate.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChWaterRotate.Location = New System.Drawing.Point(665, 160)
        Me.ChWaterRotate.Name = "ChWaterRotate"
        Me.ChWaterRotate.Size = New System.Drawing.Size(132, 16)
        Me.ChWaterRotate.TabIndex = 11
        Me.ChWaterRotate.Text = "水印逆时针旋转45度"
        Me.ChWaterRotate.UseVisualStyleBackColor = True
        Me.ChWaterRotate.Visible = False
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(16, 114)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(89, 12)
        Me.Label20.TabIndex = 4
        Me.Label20.Text = "配对水印列表："
        '
        'CmbPdfWaterPos
        '
        Me.CmbPdfWaterPos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbPdfWaterPos.FormattingEnabled = True
        Me.CmbPdfWaterPos.Items.AddRange(New Object() {"0-左上角", "1-顶部居中", "2-右上角", "3-左侧居中", "4-居中", "5-右侧居中", "6-左下角", "7-底部居中", "8-右下角", "9-整页平铺", "10-作为页眉", "11-作为页脚", "12-作为页眉页脚", "13-自定义位置"})
        Me.CmbPdfWaterPos.Location = New System.Drawing.Point(426, 20)
        Me.CmbPdfWaterPos.Name = "CmbPdfWaterPos"
        Me.CmbPdfWaterPos.Size = New System.Drawing.Size(109, 20)
        Me.CmbPdfWaterPos.TabIndex = 2
        '
        'CmbPdfWaters
        '
        Me.CmbPdfWaters.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbPdfWaters.FormattingEnabled = True
        Me.CmbPdfWaters.Items.AddRange(New Object() {"0-同一固定文字水印匹配文件列表中的每一份Pdf", "1-同一固定图片水印匹配文件列表中的每一份Pdf", "2-列表中的Pdf依次按顺序一一对应匹配配对水印列表中的文字水印", "3-列表中的Pdf依次按顺序一一对应匹配配对水印文件列表中的图片水印", "4-1个固定文字水印和1个固定图片水印匹配文件列表中的每一份Pdf", "5-列表中同一个Pdf依次对应匹配配对水印列表的文字水印", "6-列表中同一个Pdf依次对应匹配配对水印列表的图片水印", "7-跟Pdf文件处同一文件夹的同名图片文件作水印", "8-其他特殊水印(未开通，有需要须报告定制)"})
        Me.CmbPdfWaters.Location = New System.Drawing.Point(60, 19)
        Me.CmbPdfWaters.Name = "CmbPdfWaters"
        Me.CmbPdfWaters.Size = New System.Drawing.Size(360, 20)
        Me.CmbPdfWaters.TabIndex = 1
        '
        'RPdfWaterRemoval
        '
        Me.RPdfWaterRemoval.AutoSize = True
        Me.RPdfWaterRemoval.Location = New System.Drawing.Point(13, 135)
        Me.RPdfWaterRemoval.Name = "RPdfWaterRemoval"
        Me.RPdfWaterRemoval.Size = New System.Drawing.Size(47, 16)
        Me.RPdfWaterRemoval.TabIndex = 0
        Me.RPdfWaterRemoval.Text = "删除"
        Me.RPdfWaterRemoval.UseVisualStyleBackColor = True
        '
        'RPdfWaterAdd
        '
        Me.RPdfWaterAdd.AutoSize = True
        Me.RPdfWaterAdd.Checked = True
        Me.RPdfWaterAdd.Location = New System.Drawing.Point(13, 21)
        Me.RPdfWaterAdd.Name = "RPdfWaterAdd"
        Me.RPdfWaterAdd.Size = New System.Drawing.Size(47, 16)
        Me.RPdfWaterAdd.TabIndex = 0
        Me.RPdfWaterAdd.TabStop = True
        Me.RPdfWaterAdd.Text = "添加"
        Me.RPdfWaterAdd.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(541, 24)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(119, 12)
        Me.Label21.TabIndex = 9
        Me.Label21.Text = "(x=      ,y=      )"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(342, 50)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(143, 12)
        Me.Label24.TabIndex = 28
        Me.Label24.Text = "旋转角：       透明度："
        '
        'PicFor
        '
        Me.PicFor.BackColor = System.Drawing.Color.Transparent
        Me.PicFor.Location = New System.Drawing.Point(433, 325)
        Me.PicFor.Name = "PicFor"
        Me.PicFor.Size = New System.Drawing.Size(93, 56)
        Me.PicFor.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PicFor.TabIndex = 20
        Me.PicFor.TabStop = False
        Me.PicFor.Visible = False
        '
        'LWaterPre
        '
        Me.LWaterPre.AutoSize = True
        Me.LWaterPre.BackColor = System.Drawing.Color.Transparent
        Me.LWaterPre.Font = New System.Drawing.Font("微软雅黑", 3.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LWaterPre.Location = New System.Drawing.Point(171, 323)
        Me.LWaterPre.Name = "LWaterPre"
        Me.LWaterPre.Size = New System.Drawing.Size(92, 6)
        Me.LWaterPre.TabIndex = 21
        Me.LWaterPre.Text = "文字水印(如：机密，禁止对外传播分发)"
        Me.LWaterPre.Visible = False
        '
        'ChInsertUpdateDatetime
        '
        Me.ChInsertUpdateDatetime.AutoSize = True
        Me.ChInsertUpdateDatetime.Location = New System.Drawing.Point(295, 101)
        Me.ChInsertUpdateDatetime.Name = "ChInsertUpdateDatetime"
        Me.ChInsertUpdateDatetime.Size = New System.Drawing.Size(144, 16)
        Me.ChInsertUpdateDatetime.TabIndex = 29
        Me.ChInsertUpdateDatetime.Text = "仅插入自动更新的日期"
        Me.ChInsertUpdateDatetime.UseVisualStyleBackColor = True
        '
        'LInSert
        '
        Me.LInSert.AutoSize = True
        Me.LInSert.Location = New System.Drawing.Point(445, 104)
        Me.LInSert.Name = "LInSert"
        Me.LInSert.Size = New System.Drawing.Size(239, 12)
        Me.LInSert.TabIndex = 30
        Me.LInSert.Text = "插入位置 x=        ,y=          ,字号  "
        '
        'NInsertX
        '
        Me.NInsertX.Location = New System.Drawing.Point(515, 101)
        Me.NInsertX.Maximum = New Decimal(New Integer() {3000, 0, 0, 0})
        Me.NInsertX.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NInsertX.Name = "NInsertX"
        Me.NInsertX.Size = New System.Drawing.Size(43, 21)
        Me.NInsertX.TabIndex = 31
        Me.NInsertX.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'NInsertY
        '
        Me.NInsertY.Location = New System.Drawing.Point(585, 100)
        Me.NInsertY.Maximum = New Decimal(New Integer() {3000, 0, 0, 0})
        Me.NInsertY.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NInsertY.Name = "NInsertY"
        Me.NInsertY.Size = New System.Drawing.Size(47, 21)
        Me.NInsertY.TabIndex = 31
        Me.NInsertY.Value = New Decimal(New Integer() {150, 0, 0, 0})
        '
        'NInsertSize
        '
        Me.NInsertSize.Location = New System.Drawing.Point(671, 100)
        Me.NInsertSize.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.NInsertSize.Minimum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.NInsertSize.Name = "NInsertSize"
        Me.NInsertSize.Size = New System.Drawing.Size(47, 21)
        Me.NInsertSize.TabIndex = 31
        Me.NInsertSize.Value = New Decimal(New Integer() {12, 0, 0, 0})
        '
        'LInsertScale
        '
        Me.LInsertScale.AutoSize = True
        Me.LInsertScale.Location = New System.Drawing.Point(632, 51)
        Me.LInsertScale.Name = "LInsertScale"
        Me.LInsertScale.Size = New System.Drawing.Size(47, 12)
        Me.LInsertScale.TabIndex = 32
        Me.LInsertScale.Text = "Label25"
        Me.LInsertScale.Visible = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(972, 861)
        Me.Controls.Add(Me.Grp3)
        Me.Controls.Add(Me.Grp2)
        Me.Controls.Add(Me.Grp4)
        Me.Controls.Add(Me.LWaterPre)
        Me.Controls.Add(Me.PicFor)
        Me.Controls.Add(Me.Grp5)
        Me.Controls.Add(Me.Grp1)
        Me.Controls.Add(Me.Grp6)
        Me.Controls.Add(Me.Grp7)
        Me.Controls.Add(Me.LHidePre)
        Me.Controls.Add(Me.PicPre)
        Me.Controls.Add(Me.ChKeepDir)
        Me.Controls.Add(Me.ChSaveAs)
        Me.Controls.Add(Me.ChSubFolder)
        Me.Controls.Add(Me.PrintProgressBar)
        Me.Controls.Add(Me.PageGrid)
        Me.Controls.Add(Me.LFilesList)
        Me.Controls.Add(Me.CmbFunction)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TInputDir)
        Me.Controls.Add(Me.TOutputDir)
        Me.Controls.Add(Me.MainMenu)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MainMenu
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(988, 900)
        Me.MinimumSize = New System.Drawing.Size(988, 900)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "蓝桥⊙万能工具箱：Pdf处理"
        Me.Text = "蓝桥⊙万能工具箱：Pdf处理"
        Me.MainMenu.ResumeLayout(False)
        Me.MainMenu.PerformLayout()
        CType(Me.NPdfToImageDPI, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NQuality, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NPdfInsertEnd, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NPrintNoBits, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NPrintCopies, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NPrintPageNo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NPrintInsert, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NTextSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NPdfLookPage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NPdfLookPage2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NPdfPageRotate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NWaterPosX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NWaterPosY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NImgCoupleRow, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NImgCoupleCol, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NPdfWaterPage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NWaterFontSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PicWaterColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NWaterPosX2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NWaterPosY2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NPrePage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NRotateAngle, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NSYOpacity, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PicPre, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PageGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Grp1.ResumeLayout(False)
        Me.Grp1.PerformLayout()
        CType(Me.NMerge, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Grp2.ResumeLayout(False)
        Me.Grp2.PerformLayout()
        CType(Me.NBrackets, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NTableColNo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NTableRowNo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NTableNo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Grp3.ResumeLayout(False)
        Me.Grp3.PerformLayout()
        CType(Me.NPdfInsertStart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NPdfSplitCol, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NPdfSplitN, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Grp4.ResumeLayout(False)
        Me.Grp4.PerformLayout()
        CType(Me.NPrintPriceColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NPrintPrice, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NPrintEndNo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NPrintStartNo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Grp5.ResumeLayout(False)
        Me.Grp5.PerformLayout()
        Me.GrpImgPdf.ResumeLayout(False)
        Me.GrpImgPdf.PerformLayout()
        CType(Me.NPdfPlayTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Grp6.ResumeLayout(False)
        Me.Grp6.PerformLayout()
        Me.GrpDel.ResumeLayout(False)
        Me.GrpDel.PerformLayout()
        Me.Grp7.ResumeLayout(False)
        Me.Grp7.PerformLayout()
        CType(Me.PCavas, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PicFor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NInsertX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NInsertY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NInsertSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
