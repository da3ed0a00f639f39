<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmEditProperty
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim FocusIndicatorRenderer1 As FarPoint.Win.Spread.DefaultFocusIndicatorRenderer = New FarPoint.Win.Spread.DefaultFocusIndicatorRenderer()
        Dim ScrollBarRenderer1 As FarPoint.Win.Spread.DefaultScrollBarRenderer = New FarPoint.Win.Spread.DefaultScrollBarRenderer()
        Dim ScrollBarRenderer2 As FarPoint.Win.Spread.DefaultScrollBarRenderer = New FarPoint.Win.Spread.DefaultScrollBarRenderer()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEditProperty))
        Me.SprPropaty = New FarPoint.Win.Spread.FpSpread()
        Me.SprPropaty_Sheet1 = New FarPoint.Win.Spread.SheetView()
        Me.MnuStrip = New System.Windows.Forms.MenuStrip()
        Me.MnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuFileFemap = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuFileNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuFileOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuFileSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuFileSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.MnuFileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuEditAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuEditMaterial = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuEditShell = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuEditBar = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuEditMass = New System.Windows.Forms.ToolStripMenuItem()
        Me.SavDialog = New System.Windows.Forms.SaveFileDialog()
        Me.OpnDialog = New System.Windows.Forms.OpenFileDialog()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.StaLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Content = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MnuEditSolid = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.SprPropaty, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SprPropaty_Sheet1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MnuStrip.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'SprPropaty
        '
        Me.SprPropaty.AccessibleDescription = "sprEval"
        Me.SprPropaty.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SprPropaty.FocusRenderer = FocusIndicatorRenderer1
        '
        'SprPropaty.HorizontalScrollBar
        '
        Me.SprPropaty.HorizontalScrollBar.Buttons = New FarPoint.Win.Spread.FpScrollBarButtonCollection("BackwardLineButton,ThumbTrack,ForwardLineButton")
        Me.SprPropaty.HorizontalScrollBar.Name = ""
        Me.SprPropaty.HorizontalScrollBar.Renderer = ScrollBarRenderer1
        Me.SprPropaty.HorizontalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.AsNeeded
        Me.SprPropaty.Location = New System.Drawing.Point(12, 29)
        Me.SprPropaty.Name = "SprPropaty"
        Me.SprPropaty.Sheets.AddRange(New FarPoint.Win.Spread.SheetView() {Me.SprPropaty_Sheet1})
        Me.SprPropaty.Size = New System.Drawing.Size(776, 391)
        Me.SprPropaty.Skin = FarPoint.Win.Spread.DefaultSpreadSkins.Classic
        Me.SprPropaty.TabIndex = 35
        Me.SprPropaty.TabStripPolicy = FarPoint.Win.Spread.TabStripPolicy.AsNeeded
        '
        'SprPropaty.VerticalScrollBar
        '
        Me.SprPropaty.VerticalScrollBar.Buttons = New FarPoint.Win.Spread.FpScrollBarButtonCollection("BackwardLineButton,ThumbTrack,ForwardLineButton")
        Me.SprPropaty.VerticalScrollBar.Name = ""
        Me.SprPropaty.VerticalScrollBar.Renderer = ScrollBarRenderer2
        Me.SprPropaty.VerticalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.AsNeeded
        Me.SprPropaty.VisualStyles = FarPoint.Win.VisualStyles.Off
        '
        'SprPropaty_Sheet1
        '
        Me.SprPropaty_Sheet1.Reset()
        Me.SprPropaty_Sheet1.SheetName = "Sheet1"
        Me.SprPropaty_Sheet1.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1
        '
        'SprPropaty_Sheet1.ColumnFooter.DefaultStyle
        '
        Me.SprPropaty_Sheet1.ColumnFooter.DefaultStyle.BackColor = System.Drawing.Color.Empty
        Me.SprPropaty_Sheet1.ColumnFooter.DefaultStyle.ForeColor = System.Drawing.Color.Empty
        Me.SprPropaty_Sheet1.ColumnFooter.DefaultStyle.Locked = False
        Me.SprPropaty_Sheet1.ColumnFooter.DefaultStyle.Parent = "HeaderDefault"
        '
        'SprPropaty_Sheet1.ColumnFooterSheetCornerStyle
        '
        Me.SprPropaty_Sheet1.ColumnFooterSheetCornerStyle.BackColor = System.Drawing.Color.Empty
        Me.SprPropaty_Sheet1.ColumnFooterSheetCornerStyle.ForeColor = System.Drawing.Color.Empty
        Me.SprPropaty_Sheet1.ColumnFooterSheetCornerStyle.Locked = False
        Me.SprPropaty_Sheet1.ColumnFooterSheetCornerStyle.Parent = "RowHeaderDefault"
        '
        'SprPropaty_Sheet1.ColumnHeader.DefaultStyle
        '
        Me.SprPropaty_Sheet1.ColumnHeader.DefaultStyle.BackColor = System.Drawing.Color.Empty
        Me.SprPropaty_Sheet1.ColumnHeader.DefaultStyle.ForeColor = System.Drawing.Color.Empty
        Me.SprPropaty_Sheet1.ColumnHeader.DefaultStyle.Locked = False
        Me.SprPropaty_Sheet1.ColumnHeader.DefaultStyle.Parent = "HeaderDefault"
        '
        'SprPropaty_Sheet1.DefaultStyle
        '
        Me.SprPropaty_Sheet1.DefaultStyle.BackColor = System.Drawing.Color.Empty
        Me.SprPropaty_Sheet1.DefaultStyle.ForeColor = System.Drawing.Color.Empty
        Me.SprPropaty_Sheet1.DefaultStyle.Locked = False
        Me.SprPropaty_Sheet1.DefaultStyle.Parent = "DataAreaDefault"
        '
        'SprPropaty_Sheet1.FilterBar.DefaultStyle
        '
        Me.SprPropaty_Sheet1.FilterBar.DefaultStyle.BackColor = System.Drawing.Color.Empty
        Me.SprPropaty_Sheet1.FilterBar.DefaultStyle.ForeColor = System.Drawing.Color.Empty
        Me.SprPropaty_Sheet1.FilterBar.DefaultStyle.Locked = False
        Me.SprPropaty_Sheet1.FilterBar.DefaultStyle.Parent = "FilterBarDefault"
        '
        'SprPropaty_Sheet1.FilterBarHeaderStyle
        '
        Me.SprPropaty_Sheet1.FilterBarHeaderStyle.BackColor = System.Drawing.Color.Empty
        Me.SprPropaty_Sheet1.FilterBarHeaderStyle.ForeColor = System.Drawing.Color.Empty
        Me.SprPropaty_Sheet1.FilterBarHeaderStyle.Locked = False
        Me.SprPropaty_Sheet1.FilterBarHeaderStyle.Parent = "RowHeaderDefault"
        Me.SprPropaty_Sheet1.Protect = True
        '
        'SprPropaty_Sheet1.RowHeader.Columns.Default
        '
        Me.SprPropaty_Sheet1.RowHeader.Columns.Default.Resizable = False
        '
        'SprPropaty_Sheet1.RowHeader.Columns.Get(0)
        '
        Me.SprPropaty_Sheet1.RowHeader.Columns.Get(0).Width = 37.0!
        '
        'SprPropaty_Sheet1.RowHeader.DefaultStyle
        '
        Me.SprPropaty_Sheet1.RowHeader.DefaultStyle.BackColor = System.Drawing.Color.Empty
        Me.SprPropaty_Sheet1.RowHeader.DefaultStyle.ForeColor = System.Drawing.Color.Empty
        Me.SprPropaty_Sheet1.RowHeader.DefaultStyle.Locked = False
        Me.SprPropaty_Sheet1.RowHeader.DefaultStyle.Parent = "RowHeaderDefault"
        '
        'SprPropaty_Sheet1.SheetCornerStyle
        '
        Me.SprPropaty_Sheet1.SheetCornerStyle.BackColor = System.Drawing.Color.Empty
        Me.SprPropaty_Sheet1.SheetCornerStyle.ForeColor = System.Drawing.Color.Empty
        Me.SprPropaty_Sheet1.SheetCornerStyle.Locked = False
        Me.SprPropaty_Sheet1.SheetCornerStyle.Parent = "RowHeaderDefault"
        Me.SprPropaty_Sheet1.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.A1
        '
        'MnuStrip
        '
        Me.MnuStrip.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.MnuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuFile, Me.MnuEdit})
        Me.MnuStrip.Location = New System.Drawing.Point(0, 0)
        Me.MnuStrip.Name = "MnuStrip"
        Me.MnuStrip.Size = New System.Drawing.Size(800, 24)
        Me.MnuStrip.TabIndex = 36
        Me.MnuStrip.Text = "MenuStrip1"
        '
        'MnuFile
        '
        Me.MnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuFileFemap, Me.MnuFileNew, Me.MnuFileOpen, Me.MnuFileSave, Me.MnuFileSeparator1, Me.MnuFileExit})
        Me.MnuFile.Name = "MnuFile"
        Me.MnuFile.Size = New System.Drawing.Size(67, 20)
        Me.MnuFile.Text = "ファイル(&F)"
        '
        'MnuFileFemap
        '
        Me.MnuFileFemap.Name = "MnuFileFemap"
        Me.MnuFileFemap.Size = New System.Drawing.Size(194, 22)
        Me.MnuFileFemap.Text = "Femapテータの読込み(&F)"
        '
        'MnuFileNew
        '
        Me.MnuFileNew.Name = "MnuFileNew"
        Me.MnuFileNew.Size = New System.Drawing.Size(194, 22)
        Me.MnuFileNew.Text = "新しいファイルを開く(&N)"
        '
        'MnuFileOpen
        '
        Me.MnuFileOpen.Name = "MnuFileOpen"
        Me.MnuFileOpen.Size = New System.Drawing.Size(194, 22)
        Me.MnuFileOpen.Text = "ファイルを開く(&O)"
        '
        'MnuFileSave
        '
        Me.MnuFileSave.Name = "MnuFileSave"
        Me.MnuFileSave.Size = New System.Drawing.Size(194, 22)
        Me.MnuFileSave.Text = "ファイルを保存(&S)"
        '
        'MnuFileSeparator1
        '
        Me.MnuFileSeparator1.Name = "MnuFileSeparator1"
        Me.MnuFileSeparator1.Size = New System.Drawing.Size(191, 6)
        '
        'MnuFileExit
        '
        Me.MnuFileExit.Name = "MnuFileExit"
        Me.MnuFileExit.Size = New System.Drawing.Size(194, 22)
        Me.MnuFileExit.Text = "終了(&X)"
        '
        'MnuEdit
        '
        Me.MnuEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuEditAll, Me.MnuEditMaterial, Me.MnuEditShell, Me.MnuEditBar, Me.MnuEditSolid, Me.MnuEditMass})
        Me.MnuEdit.Name = "MnuEdit"
        Me.MnuEdit.Size = New System.Drawing.Size(57, 20)
        Me.MnuEdit.Text = "編集(&E)"
        '
        'MnuEditAll
        '
        Me.MnuEditAll.Name = "MnuEditAll"
        Me.MnuEditAll.Size = New System.Drawing.Size(219, 22)
        Me.MnuEditAll.Text = "マテリアルとプロパティの全て(&A)"
        '
        'MnuEditMaterial
        '
        Me.MnuEditMaterial.Name = "MnuEditMaterial"
        Me.MnuEditMaterial.Size = New System.Drawing.Size(219, 22)
        Me.MnuEditMaterial.Text = "マテリアル(M)"
        '
        'MnuEditShell
        '
        Me.MnuEditShell.Name = "MnuEditShell"
        Me.MnuEditShell.Size = New System.Drawing.Size(219, 22)
        Me.MnuEditShell.Text = "板プロパティ(&P)"
        '
        'MnuEditBar
        '
        Me.MnuEditBar.Name = "MnuEditBar"
        Me.MnuEditBar.Size = New System.Drawing.Size(219, 22)
        Me.MnuEditBar.Text = "梁プロパティ(&B)"
        '
        'MnuEditMass
        '
        Me.MnuEditMass.Name = "MnuEditMass"
        Me.MnuEditMass.Size = New System.Drawing.Size(219, 22)
        Me.MnuEditMass.Text = "質量プロパティ(&M)"
        '
        'OpnDialog
        '
        Me.OpnDialog.FileName = "OpenFileDialog1"
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StaLabel, Me.Content, Me.ToolStripStatusLabel1})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 423)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(800, 27)
        Me.StatusStrip.TabIndex = 37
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
        Me.Content.Size = New System.Drawing.Size(715, 22)
        Me.Content.Spring = True
        Me.Content.Text = "content"
        Me.Content.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 22)
        '
        'MnuEditSolid
        '
        Me.MnuEditSolid.Name = "MnuEditSolid"
        Me.MnuEditSolid.Size = New System.Drawing.Size(219, 22)
        Me.MnuEditSolid.Text = "ソリッドプロパティ(&S)"
        '
        'FrmEditProperty
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.MnuStrip)
        Me.Controls.Add(Me.SprPropaty)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmEditProperty"
        Me.Text = "Femapマテリアル及びプロパティの編集"
        CType(Me.SprPropaty, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SprPropaty_Sheet1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MnuStrip.ResumeLayout(False)
        Me.MnuStrip.PerformLayout()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SprPropaty As FarPoint.Win.Spread.FpSpread
    Friend WithEvents SprPropaty_Sheet1 As FarPoint.Win.Spread.SheetView
    Friend WithEvents MnuStrip As MenuStrip
    Friend WithEvents MnuFile As ToolStripMenuItem
    Friend WithEvents MnuFileOpen As ToolStripMenuItem
    Friend WithEvents MnuFileSave As ToolStripMenuItem
    Friend WithEvents MnuFileExit As ToolStripMenuItem
    Friend WithEvents MnuFileSeparator1 As ToolStripSeparator
    Friend WithEvents SavDialog As SaveFileDialog
    Friend WithEvents OpnDialog As OpenFileDialog
    Friend WithEvents StatusStrip As StatusStrip
    Friend WithEvents StaLabel As ToolStripStatusLabel
    Friend WithEvents Content As ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel1 As ToolStripStatusLabel
    Friend WithEvents MnuFileNew As ToolStripMenuItem
    Friend WithEvents MnuEdit As ToolStripMenuItem
    Friend WithEvents MnuEditAll As ToolStripMenuItem
    Friend WithEvents MnuEditMaterial As ToolStripMenuItem
    Friend WithEvents MnuEditShell As ToolStripMenuItem
    Friend WithEvents MnuEditBar As ToolStripMenuItem
    Friend WithEvents MnuEditMass As ToolStripMenuItem
    Friend WithEvents MnuFileFemap As ToolStripMenuItem
    Friend WithEvents MnuEditSolid As ToolStripMenuItem
End Class
