<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AbtBox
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AbtBox))
        Me.butOk = New System.Windows.Forms.Button()
        Me.labProductName = New System.Windows.Forms.Label()
        Me.labVersion = New System.Windows.Forms.Label()
        Me.labCopyright = New System.Windows.Forms.Label()
        Me.labCompanyName = New System.Windows.Forms.Label()
        Me.labBoxDescription = New System.Windows.Forms.Label()
        Me.groInfo = New System.Windows.Forms.GroupBox()
        Me.labMemo = New System.Windows.Forms.Label()
        Me.groInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'butOk
        '
        Me.butOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butOk.Location = New System.Drawing.Point(440, 170)
        Me.butOk.Name = "butOk"
        Me.butOk.Size = New System.Drawing.Size(50, 26)
        Me.butOk.TabIndex = 3
        Me.butOk.Text = "OK"
        Me.butOk.UseVisualStyleBackColor = True
        '
        'labProductName
        '
        Me.labProductName.AutoSize = True
        Me.labProductName.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.labProductName.Location = New System.Drawing.Point(20, 18)
        Me.labProductName.Name = "labProductName"
        Me.labProductName.Size = New System.Drawing.Size(41, 12)
        Me.labProductName.TabIndex = 5
        Me.labProductName.Text = "Label1"
        '
        'labVersion
        '
        Me.labVersion.AutoSize = True
        Me.labVersion.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.labVersion.Location = New System.Drawing.Point(20, 39)
        Me.labVersion.Name = "labVersion"
        Me.labVersion.Size = New System.Drawing.Size(41, 12)
        Me.labVersion.TabIndex = 6
        Me.labVersion.Text = "Label2"
        '
        'labCopyright
        '
        Me.labCopyright.AutoSize = True
        Me.labCopyright.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.labCopyright.Location = New System.Drawing.Point(20, 60)
        Me.labCopyright.Name = "labCopyright"
        Me.labCopyright.Size = New System.Drawing.Size(41, 12)
        Me.labCopyright.TabIndex = 7
        Me.labCopyright.Text = "Label3"
        '
        'labCompanyName
        '
        Me.labCompanyName.AutoSize = True
        Me.labCompanyName.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.labCompanyName.Location = New System.Drawing.Point(20, 84)
        Me.labCompanyName.Name = "labCompanyName"
        Me.labCompanyName.Size = New System.Drawing.Size(41, 12)
        Me.labCompanyName.TabIndex = 8
        Me.labCompanyName.Text = "Label4"
        '
        'labBoxDescription
        '
        Me.labBoxDescription.AutoSize = True
        Me.labBoxDescription.Location = New System.Drawing.Point(10, 114)
        Me.labBoxDescription.Name = "labBoxDescription"
        Me.labBoxDescription.Size = New System.Drawing.Size(38, 12)
        Me.labBoxDescription.TabIndex = 9
        Me.labBoxDescription.Text = "Label5"
        '
        'groInfo
        '
        Me.groInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.groInfo.Controls.Add(Me.labProductName)
        Me.groInfo.Controls.Add(Me.labVersion)
        Me.groInfo.Controls.Add(Me.labCompanyName)
        Me.groInfo.Controls.Add(Me.labCopyright)
        Me.groInfo.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.groInfo.Location = New System.Drawing.Point(12, 7)
        Me.groInfo.Name = "groInfo"
        Me.groInfo.Size = New System.Drawing.Size(475, 104)
        Me.groInfo.TabIndex = 10
        Me.groInfo.TabStop = False
        Me.groInfo.Text = "バージョン情報"
        '
        'labMemo
        '
        Me.labMemo.AutoSize = True
        Me.labMemo.Location = New System.Drawing.Point(32, 138)
        Me.labMemo.Name = "labMemo"
        Me.labMemo.Size = New System.Drawing.Size(38, 12)
        Me.labMemo.TabIndex = 11
        Me.labMemo.Text = "Label5"
        '
        'AbtBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(498, 205)
        Me.Controls.Add(Me.labMemo)
        Me.Controls.Add(Me.groInfo)
        Me.Controls.Add(Me.labBoxDescription)
        Me.Controls.Add(Me.butOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AbtBox"
        Me.Padding = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "AboutBox1"
        Me.groInfo.ResumeLayout(False)
        Me.groInfo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents butOk As Button
    Friend WithEvents labProductName As Label
    Friend WithEvents labVersion As Label
    Friend WithEvents labCopyright As Label
    Friend WithEvents labCompanyName As Label
    Friend WithEvents labBoxDescription As Label
    Friend WithEvents groInfo As GroupBox
    Friend WithEvents labMemo As Label
End Class
