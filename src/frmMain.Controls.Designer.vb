Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents OpnDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SprInput As FarPoint.Win.Spread.FpSpread
    Friend WithEvents SprInput_Sheet1 As FarPoint.Win.Spread.SheetView
    Friend WithEvents MnuFileBarProp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuFileBarPropJis As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuFileBarPropUser As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuFileSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuOption As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuFemap As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuFemapEditPropaty As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuFilePBar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuFileSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MnuFemapInput As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents StaLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Content As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents MnuFemapExec As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuFileOpenExec As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuFileSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MnuFileNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MnuFileSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuFileSprOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAuto As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAutoInputOutput As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAutoExce As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPdfExample As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileAutoFileChack As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewOption As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuInport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOptionSolver As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOptionCondition As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuAutoPathChange As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuFemapExeOutput As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuFemapExecEexec As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHtmlMaual As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHtmlExample As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHtmlTest As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
End Class
