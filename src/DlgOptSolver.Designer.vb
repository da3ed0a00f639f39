<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgOptSolver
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DlgOptSolver))
        Me.GroNastran = New System.Windows.Forms.GroupBox()
        Me.CbxSolver = New System.Windows.Forms.ComboBox()
        Me.LabSolver = New System.Windows.Forms.Label()
        Me.TxtPara = New System.Windows.Forms.TextBox()
        Me.LabPara = New System.Windows.Forms.Label()
        Me.TxtCommand = New System.Windows.Forms.TextBox()
        Me.LabCommand = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.TolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroNastran.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroNastran
        '
        Me.GroNastran.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroNastran.Controls.Add(Me.CbxSolver)
        Me.GroNastran.Controls.Add(Me.LabSolver)
        Me.GroNastran.Controls.Add(Me.TxtPara)
        Me.GroNastran.Controls.Add(Me.LabPara)
        Me.GroNastran.Controls.Add(Me.TxtCommand)
        Me.GroNastran.Controls.Add(Me.LabCommand)
        Me.GroNastran.Location = New System.Drawing.Point(12, 12)
        Me.GroNastran.Name = "GroNastran"
        Me.GroNastran.Size = New System.Drawing.Size(785, 104)
        Me.GroNastran.TabIndex = 3
        Me.GroNastran.TabStop = False
        Me.GroNastran.Text = "実行オプション(&E)"
        '
        'CbxSolver
        '
        Me.CbxSolver.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbxSolver.FormattingEnabled = True
        Me.CbxSolver.Location = New System.Drawing.Point(80, 24)
        Me.CbxSolver.Name = "CbxSolver"
        Me.CbxSolver.Size = New System.Drawing.Size(113, 20)
        Me.CbxSolver.TabIndex = 5
        '
        'LabSolver
        '
        Me.LabSolver.AutoSize = True
        Me.LabSolver.Location = New System.Drawing.Point(30, 27)
        Me.LabSolver.Name = "LabSolver"
        Me.LabSolver.Size = New System.Drawing.Size(44, 12)
        Me.LabSolver.TabIndex = 4
        Me.LabSolver.Text = "ソルバー"
        '
        'TxtPara
        '
        Me.TxtPara.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtPara.Location = New System.Drawing.Point(80, 75)
        Me.TxtPara.Name = "TxtPara"
        Me.TxtPara.Size = New System.Drawing.Size(699, 19)
        Me.TxtPara.TabIndex = 3
        Me.TxtPara.Text = "&INPUT bat=no"
        '
        'LabPara
        '
        Me.LabPara.AutoSize = True
        Me.LabPara.Location = New System.Drawing.Point(25, 78)
        Me.LabPara.Name = "LabPara"
        Me.LabPara.Size = New System.Drawing.Size(49, 12)
        Me.LabPara.TabIndex = 2
        Me.LabPara.Text = "バラメータ"
        '
        'TxtCommand
        '
        Me.TxtCommand.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtCommand.Location = New System.Drawing.Point(80, 50)
        Me.TxtCommand.Name = "TxtCommand"
        Me.TxtCommand.Size = New System.Drawing.Size(699, 19)
        Me.TxtCommand.TabIndex = 1
        Me.TxtCommand.Text = "C:\Users\user01\AppData\Roaming\MSC.Software\MSC_Nastran\bin\nastranw.exe"
        '
        'LabCommand
        '
        Me.LabCommand.AutoSize = True
        Me.LabCommand.Location = New System.Drawing.Point(11, 53)
        Me.LabCommand.Name = "LabCommand"
        Me.LabCommand.Size = New System.Drawing.Size(63, 12)
        Me.LabCommand.TabIndex = 0
        Me.LabCommand.Text = "DOSコマンド"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(651, 127)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 27)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 21)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 21)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "キャンセル"
        '
        'TolTip
        '
        Me.TolTip.IsBalloon = True
        '
        'DlgOptSolver
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(809, 166)
        Me.Controls.Add(Me.GroNastran)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgOptSolver"
        Me.Text = "ソルバー"
        Me.GroNastran.ResumeLayout(False)
        Me.GroNastran.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroNastran As GroupBox
    Friend WithEvents CbxSolver As ComboBox
    Friend WithEvents LabSolver As Label
    Friend WithEvents TxtPara As TextBox
    Friend WithEvents LabPara As Label
    Friend WithEvents TxtCommand As TextBox
    Friend WithEvents LabCommand As Label
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents TolTip As ToolTip
End Class
