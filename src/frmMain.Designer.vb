Partial Class frmMain
    Inherits System.Windows.Forms.Form

    '注意: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim DefaultFocusIndicatorRenderer1 As FarPoint.Win.Spread.DefaultFocusIndicatorRenderer = New FarPoint.Win.Spread.DefaultFocusIndicatorRenderer()
        Dim DefaultScrollBarRenderer3 As FarPoint.Win.Spread.DefaultScrollBarRenderer = New FarPoint.Win.Spread.DefaultScrollBarRenderer()
        Dim DefaultScrollBarRenderer4 As FarPoint.Win.Spread.DefaultScrollBarRenderer = New FarPoint.Win.Spread.DefaultScrollBarRenderer()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.MnuStrip = New System.Windows.Forms.MenuStrip()
        Me.MnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuFileNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuFileOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuFileSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuInport = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.MnuFileSprOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuFileSprSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuFileSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.MnuFileOpenExec = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAuto = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAutoExce = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAutoPathChange = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAutoInputOutput = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileAutoFileChack = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuFileSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.MnuFileBarProp = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuFileBarPropJis = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuFileBarPropUser = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuFileSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.MnuFilePBar = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuFileSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.MnuFileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuFemapExec = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuFemapExecEexec = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuFemapExeOutput = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuFemap = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuFemapEditPropaty = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuFemapInput = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOption = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptionSolver = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptionCondition = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewOption = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHtmlMaual = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHtmlExample = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHtmlTest = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPdfMaual = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPdfExample = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.MnuHelpVersion = New System.Windows.Forms.ToolStripMenuItem()
        Me.SavDialog = New System.Windows.Forms.SaveFileDialog()
        Me.OpnDialog = New System.Windows.Forms.OpenFileDialog()
        Me.SprInput = New FarPoint.Win.Spread.FpSpread()
        Me.SprInput_Sheet1 = New FarPoint.Win.Spread.SheetView()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.StaLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Content = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MnuStrip.SuspendLayout()
        CType(Me.SprInput, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SprInput_Sheet1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'MnuStrip
        '
        Me.MnuStrip.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.MnuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuFile, Me.MnuFemapExec, Me.MnuFemap, Me.mnuOption, Me.mnuViewOption, Me.MnuHelp})
        Me.MnuStrip.Location = New System.Drawing.Point(0, 0)
        Me.MnuStrip.Name = "MnuStrip"
        Me.MnuStrip.Size = New System.Drawing.Size(907, 24)
        Me.MnuStrip.TabIndex = 30
        Me.MnuStrip.Text = "MenuStrip1"
        '
        'MnuFile
        '
        Me.MnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuFileNew, Me.MnuFileOpen, Me.MnuFileSave, Me.MnuInport, Me.ToolStripSeparator1, Me.MnuFileSprOpen, Me.MnuFileSprSave, Me.MnuFileSeparator2, Me.MnuFileOpenExec, Me.mnuAuto, Me.MnuFileSeparator3, Me.MnuFileBarProp, Me.MnuFileSeparator4, Me.MnuFilePBar, Me.MnuFileSeparator5, Me.MnuFileExit})
        Me.MnuFile.Name = "MnuFile"
        Me.MnuFile.Size = New System.Drawing.Size(67, 20)
        Me.MnuFile.Text = "ファイル(&F)"
        '
        'MnuFileNew
        '
        Me.MnuFileNew.Name = "MnuFileNew"
        Me.MnuFileNew.Size = New System.Drawing.Size(219, 22)
        Me.MnuFileNew.Text = "新しいファイルを開く(&N)"
        '
        'MnuFileOpen
        '
        Me.MnuFileOpen.Name = "MnuFileOpen"
        Me.MnuFileOpen.Size = New System.Drawing.Size(219, 22)
        Me.MnuFileOpen.Text = "ファイルを開く(&O)"
        '
        'MnuFileSave
        '
        Me.MnuFileSave.Name = "MnuFileSave"
        Me.MnuFileSave.Size = New System.Drawing.Size(219, 22)
        Me.MnuFileSave.Text = "ファイルを保存(&S)"
        '
        'MnuInport
        '
        Me.MnuInport.Name = "MnuInport"
        Me.MnuInport.Size = New System.Drawing.Size(219, 22)
        Me.MnuInport.Text = "ジオメトリのインポート(&I)"
        Me.MnuInport.Visible = False
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(216, 6)
        '
        'MnuFileSprOpen
        '
        Me.MnuFileSprOpen.Name = "MnuFileSprOpen"
        Me.MnuFileSprOpen.Size = New System.Drawing.Size(219, 22)
        Me.MnuFileSprOpen.Text = "Excel形式ファイルを開く(&G)"
        Me.MnuFileSprOpen.Visible = False
        '
        'MnuFileSprSave
        '
        Me.MnuFileSprSave.Name = "MnuFileSprSave"
        Me.MnuFileSprSave.Size = New System.Drawing.Size(219, 22)
        Me.MnuFileSprSave.Text = "Excel形式ファイルを保存(&P)"
        '
        'MnuFileSeparator2
        '
        Me.MnuFileSeparator2.Name = "MnuFileSeparator2"
        Me.MnuFileSeparator2.Size = New System.Drawing.Size(216, 6)
        '
        'MnuFileOpenExec
        '
        Me.MnuFileOpenExec.Name = "MnuFileOpenExec"
        Me.MnuFileOpenExec.Size = New System.Drawing.Size(219, 22)
        Me.MnuFileOpenExec.Text = "ファイルを開いて実行(&E)"
        '
        'mnuAuto
        '
        Me.mnuAuto.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAutoExce, Me.mnuAutoPathChange, Me.mnuAutoInputOutput, Me.mnuFileAutoFileChack})
        Me.mnuAuto.Name = "mnuAuto"
        Me.mnuAuto.Size = New System.Drawing.Size(219, 22)
        Me.mnuAuto.Text = "一括処理(&T)"
        '
        'mnuAutoExce
        '
        Me.mnuAutoExce.Name = "mnuAutoExce"
        Me.mnuAutoExce.Size = New System.Drawing.Size(293, 22)
        Me.mnuAutoExce.Text = "フォルダ内のインプットデータの全実行(&C)"
        '
        'mnuAutoPathChange
        '
        Me.mnuAutoPathChange.Name = "mnuAutoPathChange"
        Me.mnuAutoPathChange.Size = New System.Drawing.Size(293, 22)
        Me.mnuAutoPathChange.Text = "フォルダ内のインプットデータのパス名変更(&E)"
        '
        'mnuAutoInputOutput
        '
        Me.mnuAutoInputOutput.Name = "mnuAutoInputOutput"
        Me.mnuAutoInputOutput.Size = New System.Drawing.Size(293, 22)
        Me.mnuAutoInputOutput.Text = "フォルダ内のインプットデータを読み込み保存(&S)"
        '
        'mnuFileAutoFileChack
        '
        Me.mnuFileAutoFileChack.Name = "mnuFileAutoFileChack"
        Me.mnuFileAutoFileChack.Size = New System.Drawing.Size(293, 22)
        Me.mnuFileAutoFileChack.Text = "ファイル比較(&F)"
        '
        'MnuFileSeparator3
        '
        Me.MnuFileSeparator3.Name = "MnuFileSeparator3"
        Me.MnuFileSeparator3.Size = New System.Drawing.Size(216, 6)
        '
        'MnuFileBarProp
        '
        Me.MnuFileBarProp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuFileBarPropJis, Me.MnuFileBarPropUser})
        Me.MnuFileBarProp.Name = "MnuFileBarProp"
        Me.MnuFileBarProp.Size = New System.Drawing.Size(219, 22)
        Me.MnuFileBarProp.Text = "梁部材ファイル名の設定(&B)"
        '
        'MnuFileBarPropJis
        '
        Me.MnuFileBarPropJis.Name = "MnuFileBarPropJis"
        Me.MnuFileBarPropJis.Size = New System.Drawing.Size(126, 22)
        Me.MnuFileBarPropJis.Text = "JIS(&J)"
        '
        'MnuFileBarPropUser
        '
        Me.MnuFileBarPropUser.Name = "MnuFileBarPropUser"
        Me.MnuFileBarPropUser.Size = New System.Drawing.Size(126, 22)
        Me.MnuFileBarPropUser.Text = "ユーザー(&U)"
        '
        'MnuFileSeparator4
        '
        Me.MnuFileSeparator4.Name = "MnuFileSeparator4"
        Me.MnuFileSeparator4.Size = New System.Drawing.Size(216, 6)
        '
        'MnuFilePBar
        '
        Me.MnuFilePBar.Name = "MnuFilePBar"
        Me.MnuFilePBar.Size = New System.Drawing.Size(219, 22)
        Me.MnuFilePBar.Text = "PBARに寸法コメントの追加(&A)"
        '
        'MnuFileSeparator5
        '
        Me.MnuFileSeparator5.Name = "MnuFileSeparator5"
        Me.MnuFileSeparator5.Size = New System.Drawing.Size(216, 6)
        '
        'MnuFileExit
        '
        Me.MnuFileExit.Name = "MnuFileExit"
        Me.MnuFileExit.Size = New System.Drawing.Size(219, 22)
        Me.MnuFileExit.Text = "終了(&X)"
        '
        'MnuFemapExec
        '
        Me.MnuFemapExec.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuFemapExecEexec, Me.MnuFemapExeOutput})
        Me.MnuFemapExec.Name = "MnuFemapExec"
        Me.MnuFemapExec.Size = New System.Drawing.Size(92, 20)
        Me.MnuFemapExec.Text = "Femap実行(&E)"
        '
        'MnuFemapExecEexec
        '
        Me.MnuFemapExecEexec.Name = "MnuFemapExecEexec"
        Me.MnuFemapExecEexec.Size = New System.Drawing.Size(139, 22)
        Me.MnuFemapExecEexec.Text = "実行(&A)"
        '
        'MnuFemapExeOutput
        '
        Me.MnuFemapExeOutput.Name = "MnuFemapExeOutput"
        Me.MnuFemapExeOutput.Size = New System.Drawing.Size(139, 22)
        Me.MnuFemapExeOutput.Text = "解析結果(&O)"
        Me.MnuFemapExeOutput.Visible = False
        '
        'MnuFemap
        '
        Me.MnuFemap.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuFemapEditPropaty, Me.MnuFemapInput})
        Me.MnuFemap.Name = "MnuFemap"
        Me.MnuFemap.Size = New System.Drawing.Size(122, 20)
        Me.MnuFemap.Text = "Femapモデルデータ(&E)"
        '
        'MnuFemapEditPropaty
        '
        Me.MnuFemapEditPropaty.Name = "MnuFemapEditPropaty"
        Me.MnuFemapEditPropaty.Size = New System.Drawing.Size(196, 22)
        Me.MnuFemapEditPropaty.Text = "部材データ(&P)"
        Me.MnuFemapEditPropaty.Visible = False
        '
        'MnuFemapInput
        '
        Me.MnuFemapInput.Name = "MnuFemapInput"
        Me.MnuFemapInput.Size = New System.Drawing.Size(196, 22)
        Me.MnuFemapInput.Text = "インプットデータの表示(&M)"
        '
        'mnuOption
        '
        Me.mnuOption.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOptionSolver, Me.mnuOptionCondition})
        Me.mnuOption.Name = "mnuOption"
        Me.mnuOption.Size = New System.Drawing.Size(80, 20)
        Me.mnuOption.Text = "オプション(&O)"
        '
        'mnuOptionSolver
        '
        Me.mnuOptionSolver.Name = "mnuOptionSolver"
        Me.mnuOptionSolver.Size = New System.Drawing.Size(137, 22)
        Me.mnuOptionSolver.Text = "ソルバー(&S)"
        '
        'mnuOptionCondition
        '
        Me.mnuOptionCondition.Name = "mnuOptionCondition"
        Me.mnuOptionCondition.Size = New System.Drawing.Size(137, 22)
        Me.mnuOptionCondition.Text = "処理条件(&C)"
        '
        'mnuViewOption
        '
        Me.mnuViewOption.Name = "mnuViewOption"
        Me.mnuViewOption.Size = New System.Drawing.Size(102, 20)
        Me.mnuViewOption.Text = "表示オプション(&V)"
        '
        'MnuHelp
        '
        Me.MnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHtmlMaual, Me.mnuHtmlExample, Me.mnuHtmlTest, Me.ToolStripMenuItem1, Me.mnuPdfMaual, Me.mnuPdfExample, Me.ToolStripSeparator2, Me.MnuHelpVersion})
        Me.MnuHelp.Name = "MnuHelp"
        Me.MnuHelp.Size = New System.Drawing.Size(65, 20)
        Me.MnuHelp.Text = "ヘルプ(&H)"
        '
        'mnuHtmlMaual
        '
        Me.mnuHtmlMaual.Name = "mnuHtmlMaual"
        Me.mnuHtmlMaual.Size = New System.Drawing.Size(185, 22)
        Me.mnuHtmlMaual.Text = "HTML使用説明書(&M)"
        '
        'mnuHtmlExample
        '
        Me.mnuHtmlExample.Name = "mnuHtmlExample"
        Me.mnuHtmlExample.Size = New System.Drawing.Size(185, 22)
        Me.mnuHtmlExample.Text = "HTMLモデル作成例(&E)"
        '
        'mnuHtmlTest
        '
        Me.mnuHtmlTest.Name = "mnuHtmlTest"
        Me.mnuHtmlTest.Size = New System.Drawing.Size(185, 22)
        Me.mnuHtmlTest.Text = "HTMLテスト計算例(&T)"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(182, 6)
        '
        'mnuPdfMaual
        '
        Me.mnuPdfMaual.Name = "mnuPdfMaual"
        Me.mnuPdfMaual.Size = New System.Drawing.Size(185, 22)
        Me.mnuPdfMaual.Text = "PDF使用説明書(&S)"
        '
        'mnuPdfExample
        '
        Me.mnuPdfExample.Name = "mnuPdfExample"
        Me.mnuPdfExample.Size = New System.Drawing.Size(185, 22)
        Me.mnuPdfExample.Text = "PDFモデル作成例(&R)"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(182, 6)
        '
        'MnuHelpVersion
        '
        Me.MnuHelpVersion.Name = "MnuHelpVersion"
        Me.MnuHelpVersion.Size = New System.Drawing.Size(185, 22)
        Me.MnuHelpVersion.Text = "バージョン情報(&A)"
        '
        'OpnDialog
        '
        Me.OpnDialog.FileName = "OpenFileDialog1"
        '
        'SprInput
        '
        Me.SprInput.AccessibleDescription = "sprEval"
        Me.SprInput.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SprInput.FocusRenderer = DefaultFocusIndicatorRenderer1
        Me.SprInput.HorizontalScrollBar.Buttons = New FarPoint.Win.Spread.FpScrollBarButtonCollection("BackwardLineButton,ThumbTrack,ForwardLineButton")
        Me.SprInput.HorizontalScrollBar.Name = ""
        Me.SprInput.HorizontalScrollBar.Renderer = DefaultScrollBarRenderer3
        Me.SprInput.HorizontalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.AsNeeded
        Me.SprInput.Location = New System.Drawing.Point(12, 29)
        Me.SprInput.Name = "SprInput"
        Me.SprInput.Sheets.AddRange(New FarPoint.Win.Spread.SheetView() {Me.SprInput_Sheet1})
        Me.SprInput.Size = New System.Drawing.Size(883, 401)
        Me.SprInput.Skin = FarPoint.Win.Spread.DefaultSpreadSkins.Classic
        Me.SprInput.TabIndex = 34
        Me.SprInput.TabStripPolicy = FarPoint.Win.Spread.TabStripPolicy.AsNeeded
        Me.SprInput.VerticalScrollBar.Buttons = New FarPoint.Win.Spread.FpScrollBarButtonCollection("BackwardLineButton,ThumbTrack,ForwardLineButton")
        Me.SprInput.VerticalScrollBar.Name = ""
        Me.SprInput.VerticalScrollBar.Renderer = DefaultScrollBarRenderer4
        Me.SprInput.VerticalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.AsNeeded
        Me.SprInput.Visible = False
        Me.SprInput.VisualStyles = FarPoint.Win.VisualStyles.Off
        '
        'SprInput_Sheet1
        '
        Me.SprInput_Sheet1.Reset()
        Me.SprInput_Sheet1.SheetName = "Sheet1"
        '  Formulas and custom names must be loaded with R1C1 reference style
        Me.SprInput_Sheet1.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1
        Me.SprInput_Sheet1.ColumnFooter.DefaultStyle.BackColor = System.Drawing.Color.Empty
        Me.SprInput_Sheet1.ColumnFooter.DefaultStyle.ForeColor = System.Drawing.Color.Empty
        Me.SprInput_Sheet1.ColumnFooter.DefaultStyle.Locked = False
        Me.SprInput_Sheet1.ColumnFooter.DefaultStyle.Parent = "HeaderDefault"
        Me.SprInput_Sheet1.ColumnFooterSheetCornerStyle.BackColor = System.Drawing.Color.Empty
        Me.SprInput_Sheet1.ColumnFooterSheetCornerStyle.ForeColor = System.Drawing.Color.Empty
        Me.SprInput_Sheet1.ColumnFooterSheetCornerStyle.Locked = False
        Me.SprInput_Sheet1.ColumnFooterSheetCornerStyle.Parent = "RowHeaderDefault"
        Me.SprInput_Sheet1.ColumnHeader.DefaultStyle.BackColor = System.Drawing.Color.Empty
        Me.SprInput_Sheet1.ColumnHeader.DefaultStyle.ForeColor = System.Drawing.Color.Empty
        Me.SprInput_Sheet1.ColumnHeader.DefaultStyle.Locked = False
        Me.SprInput_Sheet1.ColumnHeader.DefaultStyle.Parent = "HeaderDefault"
        Me.SprInput_Sheet1.DefaultStyle.BackColor = System.Drawing.Color.Empty
        Me.SprInput_Sheet1.DefaultStyle.ForeColor = System.Drawing.Color.Empty
        Me.SprInput_Sheet1.DefaultStyle.Locked = False
        Me.SprInput_Sheet1.DefaultStyle.Parent = "DataAreaDefault"
        Me.SprInput_Sheet1.FilterBar.DefaultStyle.BackColor = System.Drawing.Color.Empty
        Me.SprInput_Sheet1.FilterBar.DefaultStyle.ForeColor = System.Drawing.Color.Empty
        Me.SprInput_Sheet1.FilterBar.DefaultStyle.Locked = False
        Me.SprInput_Sheet1.FilterBar.DefaultStyle.Parent = "FilterBarDefault"
        Me.SprInput_Sheet1.FilterBarHeaderStyle.BackColor = System.Drawing.Color.Empty
        Me.SprInput_Sheet1.FilterBarHeaderStyle.ForeColor = System.Drawing.Color.Empty
        Me.SprInput_Sheet1.FilterBarHeaderStyle.Locked = False
        Me.SprInput_Sheet1.FilterBarHeaderStyle.Parent = "RowHeaderDefault"
        Me.SprInput_Sheet1.Protect = True
        Me.SprInput_Sheet1.RowHeader.Columns.Default.Resizable = False
        Me.SprInput_Sheet1.RowHeader.Columns.Get(0).Width = 37.0!
        Me.SprInput_Sheet1.RowHeader.DefaultStyle.BackColor = System.Drawing.Color.Empty
        Me.SprInput_Sheet1.RowHeader.DefaultStyle.ForeColor = System.Drawing.Color.Empty
        Me.SprInput_Sheet1.RowHeader.DefaultStyle.Locked = False
        Me.SprInput_Sheet1.RowHeader.DefaultStyle.Parent = "RowHeaderDefault"
        Me.SprInput_Sheet1.SheetCornerStyle.BackColor = System.Drawing.Color.Empty
        Me.SprInput_Sheet1.SheetCornerStyle.ForeColor = System.Drawing.Color.Empty
        Me.SprInput_Sheet1.SheetCornerStyle.Locked = False
        Me.SprInput_Sheet1.SheetCornerStyle.Parent = "RowHeaderDefault"
        '  Reset back to A1 default reference style
        Me.SprInput_Sheet1.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.A1
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StaLabel, Me.Content, Me.ToolStripStatusLabel1})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 433)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(907, 27)
        Me.StatusStrip.TabIndex = 38
        Me.StatusStrip.Text = "StatusStrip1"
        '
        'StaLabel
        '
        Me.StaLabel.AutoSize = False
        Me.StaLabel.Name = "StaLabel"
        Me.StaLabel.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StaLabel.Size = New System.Drawing.Size(70, 22)
        Me.StaLabel.Text = "行番号"
        Me.StaLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Content
        '
        Me.Content.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.Content.Name = "Content"
        Me.Content.Size = New System.Drawing.Size(822, 22)
        Me.Content.Spring = True
        Me.Content.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 22)
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(907, 460)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.SprInput)
        Me.Controls.Add(Me.MnuStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.Text = "Z-CUI"
        Me.MnuStrip.ResumeLayout(False)
        Me.MnuStrip.PerformLayout()
        CType(Me.SprInput, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SprInput_Sheet1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents MnuStrip As MenuStrip
    Friend WithEvents MnuFile As ToolStripMenuItem
    Friend WithEvents MnuFileOpen As ToolStripMenuItem
    Friend WithEvents MnuFileSprSave As ToolStripMenuItem
    Friend WithEvents MnuFileSeparator2 As ToolStripSeparator
    Friend WithEvents MnuFileExit As ToolStripMenuItem
    Friend WithEvents MnuHelp As ToolStripMenuItem
    Friend WithEvents mnuPdfMaual As ToolStripMenuItem
    Friend WithEvents MnuHelpVersion As ToolStripMenuItem
    Friend WithEvents SavDialog As SaveFileDialog
End Class
