<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DlgOptCondition
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DlgOptCondition))
        Me.GroEp = New System.Windows.Forms.GroupBox()
        Me.TxtEpA = New System.Windows.Forms.TextBox()
        Me.LabEpA = New System.Windows.Forms.Label()
        Me.TxtEpMpc = New System.Windows.Forms.TextBox()
        Me.LabEpMpc = New System.Windows.Forms.Label()
        Me.TxtEpRbe = New System.Windows.Forms.TextBox()
        Me.LabEPRbe = New System.Windows.Forms.Label()
        Me.TxtEp = New System.Windows.Forms.TextBox()
        Me.LabEp = New System.Windows.Forms.Label()
        Me.GroCalc = New System.Windows.Forms.GroupBox()
        Me.RadCalc = New System.Windows.Forms.RadioButton()
        Me.RadDb = New System.Windows.Forms.RadioButton()
        Me.GroRound = New System.Windows.Forms.GroupBox()
        Me.CbxRoundK = New System.Windows.Forms.ComboBox()
        Me.CbxDecK = New System.Windows.Forms.ComboBox()
        Me.LabK = New System.Windows.Forms.Label()
        Me.CbxRoundO = New System.Windows.Forms.ComboBox()
        Me.CbxDecO = New System.Windows.Forms.ComboBox()
        Me.LabO = New System.Windows.Forms.Label()
        Me.CbxRoundI = New System.Windows.Forms.ComboBox()
        Me.CbxDecI = New System.Windows.Forms.ComboBox()
        Me.LabI = New System.Windows.Forms.Label()
        Me.CbxRoundA = New System.Windows.Forms.ComboBox()
        Me.CbxDecA = New System.Windows.Forms.ComboBox()
        Me.LabA = New System.Windows.Forms.Label()
        Me.TolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroFormat = New System.Windows.Forms.GroupBox()
        Me.LabColExpDec = New System.Windows.Forms.Label()
        Me.NumColExpDec = New System.Windows.Forms.NumericUpDown()
        Me.LabFormExpDec = New System.Windows.Forms.Label()
        Me.LabColExp = New System.Windows.Forms.Label()
        Me.NumColExp = New System.Windows.Forms.NumericUpDown()
        Me.LabFormExp = New System.Windows.Forms.Label()
        Me.LabColRealDec = New System.Windows.Forms.Label()
        Me.NumColRealDec = New System.Windows.Forms.NumericUpDown()
        Me.LabFormRealDec = New System.Windows.Forms.Label()
        Me.LabColReal = New System.Windows.Forms.Label()
        Me.NumColReal = New System.Windows.Forms.NumericUpDown()
        Me.LabFormReal = New System.Windows.Forms.Label()
        Me.LabColInt = New System.Windows.Forms.Label()
        Me.NumColInt = New System.Windows.Forms.NumericUpDown()
        Me.LabFormInt = New System.Windows.Forms.Label()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroEp.SuspendLayout()
        Me.GroCalc.SuspendLayout()
        Me.GroRound.SuspendLayout()
        Me.GroFormat.SuspendLayout()
        CType(Me.NumColExpDec, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumColExp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumColRealDec, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumColReal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumColInt, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroEp
        '
        Me.GroEp.Controls.Add(Me.TxtEpA)
        Me.GroEp.Controls.Add(Me.LabEpA)
        Me.GroEp.Controls.Add(Me.TxtEpMpc)
        Me.GroEp.Controls.Add(Me.LabEpMpc)
        Me.GroEp.Controls.Add(Me.TxtEpRbe)
        Me.GroEp.Controls.Add(Me.LabEPRbe)
        Me.GroEp.Controls.Add(Me.TxtEp)
        Me.GroEp.Controls.Add(Me.LabEp)
        Me.GroEp.Location = New System.Drawing.Point(7, 12)
        Me.GroEp.Name = "GroEp"
        Me.GroEp.Size = New System.Drawing.Size(609, 54)
        Me.GroEp.TabIndex = 1
        Me.GroEp.TabStop = False
        Me.GroEp.Text = "節点の同一最大距離(&L)"
        '
        'TxtEpA
        '
        Me.TxtEpA.Location = New System.Drawing.Point(229, 26)
        Me.TxtEpA.Name = "TxtEpA"
        Me.TxtEpA.Size = New System.Drawing.Size(62, 19)
        Me.TxtEpA.TabIndex = 3
        Me.TxtEpA.Text = "0.0005"
        Me.TxtEpA.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LabEpA
        '
        Me.LabEpA.AutoSize = True
        Me.LabEpA.Location = New System.Drawing.Point(138, 29)
        Me.LabEpA.Name = "LabEpA"
        Me.LabEpA.Size = New System.Drawing.Size(85, 12)
        Me.LabEpA.TabIndex = 2
        Me.LabEpA.Text = "二重節点(角度)"
        '
        'TxtEpMpc
        '
        Me.TxtEpMpc.Location = New System.Drawing.Point(539, 26)
        Me.TxtEpMpc.Name = "TxtEpMpc"
        Me.TxtEpMpc.Size = New System.Drawing.Size(62, 19)
        Me.TxtEpMpc.TabIndex = 7
        Me.TxtEpMpc.Text = "2.0"
        Me.TxtEpMpc.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LabEpMpc
        '
        Me.LabEpMpc.AutoSize = True
        Me.LabEpMpc.Location = New System.Drawing.Point(459, 29)
        Me.LabEpMpc.Name = "LabEpMpc"
        Me.LabEpMpc.Size = New System.Drawing.Size(77, 12)
        Me.LabEpMpc.TabIndex = 6
        Me.LabEpMpc.Text = "多点拘束節点"
        '
        'TxtEpRbe
        '
        Me.TxtEpRbe.Location = New System.Drawing.Point(383, 26)
        Me.TxtEpRbe.Name = "TxtEpRbe"
        Me.TxtEpRbe.Size = New System.Drawing.Size(62, 19)
        Me.TxtEpRbe.TabIndex = 5
        Me.TxtEpRbe.Text = "2.0"
        Me.TxtEpRbe.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LabEPRbe
        '
        Me.LabEPRbe.AutoSize = True
        Me.LabEPRbe.Location = New System.Drawing.Point(306, 29)
        Me.LabEPRbe.Name = "LabEPRbe"
        Me.LabEPRbe.Size = New System.Drawing.Size(77, 12)
        Me.LabEPRbe.TabIndex = 4
        Me.LabEPRbe.Text = "剛体要素節点"
        '
        'TxtEp
        '
        Me.TxtEp.Location = New System.Drawing.Point(65, 26)
        Me.TxtEp.Name = "TxtEp"
        Me.TxtEp.Size = New System.Drawing.Size(62, 19)
        Me.TxtEp.TabIndex = 1
        Me.TxtEp.Text = "0.05"
        Me.TxtEp.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LabEp
        '
        Me.LabEp.AutoSize = True
        Me.LabEp.Location = New System.Drawing.Point(11, 29)
        Me.LabEp.Name = "LabEp"
        Me.LabEp.Size = New System.Drawing.Size(53, 12)
        Me.LabEp.TabIndex = 0
        Me.LabEp.Text = "二重節点"
        '
        'GroCalc
        '
        Me.GroCalc.Controls.Add(Me.RadCalc)
        Me.GroCalc.Controls.Add(Me.RadDb)
        Me.GroCalc.Location = New System.Drawing.Point(290, 204)
        Me.GroCalc.Name = "GroCalc"
        Me.GroCalc.Size = New System.Drawing.Size(178, 54)
        Me.GroCalc.TabIndex = 4
        Me.GroCalc.TabStop = False
        Me.GroCalc.Text = "JIS梁断面特性(&C)"
        '
        'RadCalc
        '
        Me.RadCalc.AutoSize = True
        Me.RadCalc.Location = New System.Drawing.Point(113, 27)
        Me.RadCalc.Name = "RadCalc"
        Me.RadCalc.Size = New System.Drawing.Size(59, 16)
        Me.RadCalc.TabIndex = 1
        Me.RadCalc.TabStop = True
        Me.RadCalc.Text = "計算値"
        Me.RadCalc.UseVisualStyleBackColor = True
        '
        'RadDb
        '
        Me.RadDb.AutoSize = True
        Me.RadDb.Location = New System.Drawing.Point(15, 27)
        Me.RadDb.Name = "RadDb"
        Me.RadDb.Size = New System.Drawing.Size(92, 16)
        Me.RadDb.TabIndex = 0
        Me.RadDb.TabStop = True
        Me.RadDb.Text = "データベース値"
        Me.RadDb.UseVisualStyleBackColor = True
        '
        'GroRound
        '
        Me.GroRound.Controls.Add(Me.CbxRoundK)
        Me.GroRound.Controls.Add(Me.CbxDecK)
        Me.GroRound.Controls.Add(Me.LabK)
        Me.GroRound.Controls.Add(Me.CbxRoundO)
        Me.GroRound.Controls.Add(Me.CbxDecO)
        Me.GroRound.Controls.Add(Me.LabO)
        Me.GroRound.Controls.Add(Me.CbxRoundI)
        Me.GroRound.Controls.Add(Me.CbxDecI)
        Me.GroRound.Controls.Add(Me.LabI)
        Me.GroRound.Controls.Add(Me.CbxRoundA)
        Me.GroRound.Controls.Add(Me.CbxDecA)
        Me.GroRound.Controls.Add(Me.LabA)
        Me.GroRound.Location = New System.Drawing.Point(290, 72)
        Me.GroRound.Name = "GroRound"
        Me.GroRound.Size = New System.Drawing.Size(277, 126)
        Me.GroRound.TabIndex = 3
        Me.GroRound.TabStop = False
        Me.GroRound.Text = "JIS梁断面特性数値丸め(&R)"
        '
        'CbxRoundK
        '
        Me.CbxRoundK.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbxRoundK.FormattingEnabled = True
        Me.CbxRoundK.Items.AddRange(New Object() {"四捨五入", "切捨て", "切上げ", "丸め無し"})
        Me.CbxRoundK.Location = New System.Drawing.Point(102, 102)
        Me.CbxRoundK.Name = "CbxRoundK"
        Me.CbxRoundK.Size = New System.Drawing.Size(70, 20)
        Me.CbxRoundK.TabIndex = 10
        '
        'CbxDecK
        '
        Me.CbxDecK.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbxDecK.FormattingEnabled = True
        Me.CbxDecK.Items.AddRange(New Object() {"有効桁数2桁", "有効桁数3桁", "有効桁数4桁", "有効桁数5桁", "有効桁数6桁", "有効桁数7桁"})
        Me.CbxDecK.Location = New System.Drawing.Point(178, 102)
        Me.CbxDecK.Name = "CbxDecK"
        Me.CbxDecK.Size = New System.Drawing.Size(90, 20)
        Me.CbxDecK.TabIndex = 11
        '
        'LabK
        '
        Me.LabK.Location = New System.Drawing.Point(11, 105)
        Me.LabK.Name = "LabK"
        Me.LabK.Size = New System.Drawing.Size(85, 12)
        Me.LabK.TabIndex = 9
        Me.LabK.Text = "せん断面積係数"
        '
        'CbxRoundO
        '
        Me.CbxRoundO.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbxRoundO.FormattingEnabled = True
        Me.CbxRoundO.Items.AddRange(New Object() {"四捨五入", "切捨て", "切上げ", "丸め無し"})
        Me.CbxRoundO.Location = New System.Drawing.Point(102, 76)
        Me.CbxRoundO.Name = "CbxRoundO"
        Me.CbxRoundO.Size = New System.Drawing.Size(70, 20)
        Me.CbxRoundO.TabIndex = 7
        '
        'CbxDecO
        '
        Me.CbxDecO.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbxDecO.FormattingEnabled = True
        Me.CbxDecO.Items.AddRange(New Object() {"有効桁数2桁", "有効桁数3桁", "有効桁数4桁", "有効桁数5桁", "有効桁数6桁"})
        Me.CbxDecO.Location = New System.Drawing.Point(178, 76)
        Me.CbxDecO.Name = "CbxDecO"
        Me.CbxDecO.Size = New System.Drawing.Size(90, 20)
        Me.CbxDecO.TabIndex = 8
        '
        'LabO
        '
        Me.LabO.Location = New System.Drawing.Point(11, 79)
        Me.LabO.Name = "LabO"
        Me.LabO.Size = New System.Drawing.Size(85, 12)
        Me.LabO.TabIndex = 6
        Me.LabO.Text = "出力位置"
        '
        'CbxRoundI
        '
        Me.CbxRoundI.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbxRoundI.FormattingEnabled = True
        Me.CbxRoundI.Items.AddRange(New Object() {"四捨五入", "切捨て", "切上げ", "丸め無し"})
        Me.CbxRoundI.Location = New System.Drawing.Point(102, 50)
        Me.CbxRoundI.Name = "CbxRoundI"
        Me.CbxRoundI.Size = New System.Drawing.Size(70, 20)
        Me.CbxRoundI.TabIndex = 4
        '
        'CbxDecI
        '
        Me.CbxDecI.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbxDecI.FormattingEnabled = True
        Me.CbxDecI.Items.AddRange(New Object() {"有効桁数2桁", "有効桁数3桁", "有効桁数4桁", "有効桁数5桁"})
        Me.CbxDecI.Location = New System.Drawing.Point(178, 50)
        Me.CbxDecI.Name = "CbxDecI"
        Me.CbxDecI.Size = New System.Drawing.Size(90, 20)
        Me.CbxDecI.TabIndex = 5
        '
        'LabI
        '
        Me.LabI.Location = New System.Drawing.Point(11, 53)
        Me.LabI.Name = "LabI"
        Me.LabI.Size = New System.Drawing.Size(85, 12)
        Me.LabI.TabIndex = 3
        Me.LabI.Text = "断面二次"
        '
        'CbxRoundA
        '
        Me.CbxRoundA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbxRoundA.FormattingEnabled = True
        Me.CbxRoundA.Items.AddRange(New Object() {"四捨五入", "切捨て", "切上げ", "丸め無し"})
        Me.CbxRoundA.Location = New System.Drawing.Point(102, 24)
        Me.CbxRoundA.Name = "CbxRoundA"
        Me.CbxRoundA.Size = New System.Drawing.Size(70, 20)
        Me.CbxRoundA.TabIndex = 1
        '
        'CbxDecA
        '
        Me.CbxDecA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbxDecA.FormattingEnabled = True
        Me.CbxDecA.Items.AddRange(New Object() {"有効桁数2桁", "有効桁数3桁", "有効桁数4桁", "有効桁数5桁"})
        Me.CbxDecA.Location = New System.Drawing.Point(178, 24)
        Me.CbxDecA.Name = "CbxDecA"
        Me.CbxDecA.Size = New System.Drawing.Size(90, 20)
        Me.CbxDecA.TabIndex = 2
        '
        'LabA
        '
        Me.LabA.Location = New System.Drawing.Point(11, 27)
        Me.LabA.Name = "LabA"
        Me.LabA.Size = New System.Drawing.Size(85, 12)
        Me.LabA.TabIndex = 0
        Me.LabA.Text = "断面積"
        '
        'TolTip
        '
        Me.TolTip.IsBalloon = True
        '
        'GroFormat
        '
        Me.GroFormat.Controls.Add(Me.LabColExpDec)
        Me.GroFormat.Controls.Add(Me.NumColExpDec)
        Me.GroFormat.Controls.Add(Me.LabFormExpDec)
        Me.GroFormat.Controls.Add(Me.LabColExp)
        Me.GroFormat.Controls.Add(Me.NumColExp)
        Me.GroFormat.Controls.Add(Me.LabFormExp)
        Me.GroFormat.Controls.Add(Me.LabColRealDec)
        Me.GroFormat.Controls.Add(Me.NumColRealDec)
        Me.GroFormat.Controls.Add(Me.LabFormRealDec)
        Me.GroFormat.Controls.Add(Me.LabColReal)
        Me.GroFormat.Controls.Add(Me.NumColReal)
        Me.GroFormat.Controls.Add(Me.LabFormReal)
        Me.GroFormat.Controls.Add(Me.LabColInt)
        Me.GroFormat.Controls.Add(Me.NumColInt)
        Me.GroFormat.Controls.Add(Me.LabFormInt)
        Me.GroFormat.Location = New System.Drawing.Point(7, 72)
        Me.GroFormat.Name = "GroFormat"
        Me.GroFormat.Size = New System.Drawing.Size(277, 146)
        Me.GroFormat.TabIndex = 2
        Me.GroFormat.TabStop = False
        Me.GroFormat.Text = "テキスト出力の書式(&F)"
        '
        'LabColExpDec
        '
        Me.LabColExpDec.Location = New System.Drawing.Point(225, 123)
        Me.LabColExpDec.Name = "LabColExpDec"
        Me.LabColExpDec.Size = New System.Drawing.Size(20, 17)
        Me.LabColExpDec.TabIndex = 15
        Me.LabColExpDec.Text = "桁"
        '
        'NumColExpDec
        '
        Me.NumColExpDec.Location = New System.Drawing.Point(187, 121)
        Me.NumColExpDec.Maximum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.NumColExpDec.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumColExpDec.Name = "NumColExpDec"
        Me.NumColExpDec.Size = New System.Drawing.Size(32, 19)
        Me.NumColExpDec.TabIndex = 14
        Me.NumColExpDec.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.NumColExpDec.Value = New Decimal(New Integer() {8, 0, 0, 0})
        '
        'LabFormExpDec
        '
        Me.LabFormExpDec.Location = New System.Drawing.Point(11, 123)
        Me.LabFormExpDec.Name = "LabFormExpDec"
        Me.LabFormExpDec.Size = New System.Drawing.Size(172, 19)
        Me.LabFormExpDec.TabIndex = 13
        Me.LabFormExpDec.Text = "指数付実数値小数部の出力桁数"
        '
        'LabColExp
        '
        Me.LabColExp.Location = New System.Drawing.Point(225, 99)
        Me.LabColExp.Name = "LabColExp"
        Me.LabColExp.Size = New System.Drawing.Size(20, 17)
        Me.LabColExp.TabIndex = 12
        Me.LabColExp.Text = "桁"
        '
        'NumColExp
        '
        Me.NumColExp.Location = New System.Drawing.Point(187, 97)
        Me.NumColExp.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.NumColExp.Minimum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.NumColExp.Name = "NumColExp"
        Me.NumColExp.Size = New System.Drawing.Size(32, 19)
        Me.NumColExp.TabIndex = 11
        Me.NumColExp.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.NumColExp.Value = New Decimal(New Integer() {8, 0, 0, 0})
        '
        'LabFormExp
        '
        Me.LabFormExp.Location = New System.Drawing.Point(11, 99)
        Me.LabFormExp.Name = "LabFormExp"
        Me.LabFormExp.Size = New System.Drawing.Size(172, 19)
        Me.LabFormExp.TabIndex = 10
        Me.LabFormExp.Text = "指数付実数値の出力桁数"
        '
        'LabColRealDec
        '
        Me.LabColRealDec.Location = New System.Drawing.Point(225, 75)
        Me.LabColRealDec.Name = "LabColRealDec"
        Me.LabColRealDec.Size = New System.Drawing.Size(20, 17)
        Me.LabColRealDec.TabIndex = 9
        Me.LabColRealDec.Text = "桁"
        '
        'NumColRealDec
        '
        Me.NumColRealDec.Location = New System.Drawing.Point(187, 73)
        Me.NumColRealDec.Maximum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.NumColRealDec.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumColRealDec.Name = "NumColRealDec"
        Me.NumColRealDec.Size = New System.Drawing.Size(32, 19)
        Me.NumColRealDec.TabIndex = 8
        Me.NumColRealDec.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.NumColRealDec.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'LabFormRealDec
        '
        Me.LabFormRealDec.Location = New System.Drawing.Point(11, 75)
        Me.LabFormRealDec.Name = "LabFormRealDec"
        Me.LabFormRealDec.Size = New System.Drawing.Size(172, 19)
        Me.LabFormRealDec.TabIndex = 7
        Me.LabFormRealDec.Text = "実数値小数部の出力桁数"
        '
        'LabColReal
        '
        Me.LabColReal.Location = New System.Drawing.Point(225, 51)
        Me.LabColReal.Name = "LabColReal"
        Me.LabColReal.Size = New System.Drawing.Size(20, 17)
        Me.LabColReal.TabIndex = 6
        Me.LabColReal.Text = "桁"
        '
        'NumColReal
        '
        Me.NumColReal.Location = New System.Drawing.Point(187, 49)
        Me.NumColReal.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.NumColReal.Minimum = New Decimal(New Integer() {6, 0, 0, 0})
        Me.NumColReal.Name = "NumColReal"
        Me.NumColReal.Size = New System.Drawing.Size(32, 19)
        Me.NumColReal.TabIndex = 5
        Me.NumColReal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.NumColReal.Value = New Decimal(New Integer() {6, 0, 0, 0})
        '
        'LabFormReal
        '
        Me.LabFormReal.Location = New System.Drawing.Point(11, 51)
        Me.LabFormReal.Name = "LabFormReal"
        Me.LabFormReal.Size = New System.Drawing.Size(172, 19)
        Me.LabFormReal.TabIndex = 4
        Me.LabFormReal.Text = "実数値の出力桁数"
        '
        'LabColInt
        '
        Me.LabColInt.Location = New System.Drawing.Point(225, 27)
        Me.LabColInt.Name = "LabColInt"
        Me.LabColInt.Size = New System.Drawing.Size(20, 17)
        Me.LabColInt.TabIndex = 3
        Me.LabColInt.Text = "桁"
        '
        'NumColInt
        '
        Me.NumColInt.Location = New System.Drawing.Point(187, 25)
        Me.NumColInt.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumColInt.Minimum = New Decimal(New Integer() {3, 0, 0, 0})
        Me.NumColInt.Name = "NumColInt"
        Me.NumColInt.Size = New System.Drawing.Size(32, 19)
        Me.NumColInt.TabIndex = 2
        Me.NumColInt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.NumColInt.Value = New Decimal(New Integer() {3, 0, 0, 0})
        '
        'LabFormInt
        '
        Me.LabFormInt.Location = New System.Drawing.Point(11, 27)
        Me.LabFormInt.Name = "LabFormInt"
        Me.LabFormInt.Size = New System.Drawing.Size(172, 19)
        Me.LabFormInt.TabIndex = 1
        Me.LabFormInt.Text = "整数値の出力桁数"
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
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 21)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(471, 231)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 27)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'DlgOptCondition
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(629, 269)
        Me.Controls.Add(Me.GroFormat)
        Me.Controls.Add(Me.GroRound)
        Me.Controls.Add(Me.GroCalc)
        Me.Controls.Add(Me.GroEp)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgOptCondition"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "処理条件"
        Me.GroEp.ResumeLayout(False)
        Me.GroEp.PerformLayout()
        Me.GroCalc.ResumeLayout(False)
        Me.GroCalc.PerformLayout()
        Me.GroRound.ResumeLayout(False)
        Me.GroFormat.ResumeLayout(False)
        CType(Me.NumColExpDec, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumColExp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumColRealDec, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumColReal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumColInt, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroEp As GroupBox
    Friend WithEvents TxtEp As TextBox
    Friend WithEvents LabEp As Label
    Friend WithEvents GroCalc As GroupBox
    Friend WithEvents RadDb As RadioButton
    Friend WithEvents GroRound As GroupBox
    Friend WithEvents CbxRoundK As ComboBox
    Friend WithEvents CbxDecK As ComboBox
    Friend WithEvents LabK As Label
    Friend WithEvents CbxRoundO As ComboBox
    Friend WithEvents CbxDecO As ComboBox
    Friend WithEvents LabO As Label
    Friend WithEvents CbxRoundI As ComboBox
    Friend WithEvents CbxDecI As ComboBox
    Friend WithEvents LabI As Label
    Friend WithEvents CbxRoundA As ComboBox
    Friend WithEvents CbxDecA As ComboBox
    Friend WithEvents LabA As Label
    Friend WithEvents RadCalc As RadioButton
    Friend WithEvents TolTip As ToolTip
    Friend WithEvents TxtEpMpc As TextBox
    Friend WithEvents LabEpMpc As Label
    Friend WithEvents TxtEpRbe As TextBox
    Friend WithEvents LabEPRbe As Label
    Friend WithEvents GroFormat As GroupBox
    Friend WithEvents LabColExpDec As Label
    Friend WithEvents NumColExpDec As NumericUpDown
    Friend WithEvents LabFormExpDec As Label
    Friend WithEvents LabColExp As Label
    Friend WithEvents NumColExp As NumericUpDown
    Friend WithEvents LabFormExp As Label
    Friend WithEvents LabColRealDec As Label
    Friend WithEvents NumColRealDec As NumericUpDown
    Friend WithEvents LabFormRealDec As Label
    Friend WithEvents LabColReal As Label
    Friend WithEvents NumColReal As NumericUpDown
    Friend WithEvents LabFormReal As Label
    Friend WithEvents LabColInt As Label
    Friend WithEvents NumColInt As NumericUpDown
    Friend WithEvents LabFormInt As Label
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents OK_Button As Button
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents TxtEpA As TextBox
    Friend WithEvents LabEpA As Label
End Class
