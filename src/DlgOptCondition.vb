''' <summary>
''' Edits the settings held in Opt and FmtL: node-matching tolerances, whether beam section
''' properties come from a database or are computed, output column widths, and a rounding mode and
''' digit count for four beam quantities. Load copies the current values into the controls. While
''' the user edits, the rounding and width handlers keep the dependent controls consistent. OK
''' validates the four tolerances, writes every value back into Opt and FmtL, persists each one with
''' SaveSetting under the product name, and closes with DialogResult.OK; Cancel closes without
''' writing anything. GetRoundText and GetRoundType convert between stored rounding codes and combo
''' item text.
''' </summary>
Public Class DlgOptCondition

    ''' <summary>
    ''' Fills the controls from Opt and FmtL and sets tooltips. Any exception is shown and stops the
    ''' rest of the setup.
    ''' </summary>
    Private Sub DlgOption_Load(ByVal sender As Object,
               ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            '入力制限
            TxtEp.Text = Opt.ErDou.ToString()
            TxtEpA.Text = Opt.ErDoa.ToString()
            TxtEpRbe.Text = Opt.ErRbe.ToString()
            TxtEpMpc.Text = Opt.ErMpc.ToString()

            '梁特性値取得
            RadDb.Checked = Not Opt.flagBarCalc
            RadCalc.Checked = Opt.flagBarCalc

            '書式
            NumColInt.Value = CDec(FmtL.IntW)
            ' Assigning a width that differs from the box's current value raises ValueChanged,
            ' which resets the decimals box's maximum before the decimals value is assigned on the
            ' next line. A value outside a box's Minimum..Maximum throws and lands in the Catch,
            ' leaving later controls and all tooltips unset.
            NumColReal.Value = CDec(FmtL.DouW)
            NumColRealDec.Value = CDec(FmtL.DouD)
            NumColExp.Value = CDec(FmtL.ExpW)
            NumColExpDec.Value = CDec(FmtL.ExpD)

            '丸め処理
            CbxRoundA.Text = GetRoundText(Opt.iRoundA)
            CbxRoundI.Text = GetRoundText(Opt.iRoundI)
            CbxRoundO.Text = GetRoundText(Opt.iRoundO)
            CbxRoundK.Text = GetRoundText(Opt.iRoundK)

            '出力桁数
            CbxDecA.SelectedIndex = Opt.iDecA - 2
            CbxDecI.SelectedIndex = Opt.iDecI - 2
            CbxDecO.SelectedIndex = Opt.iDecO - 2
            CbxDecK.SelectedIndex = Opt.iDecK - 2

            '入力
            '二重複節点と判断する距離
            TolTip.SetToolTip(TxtEp,
                "二重複節点と判断する許容範囲の距離を入力して下さい。")
            '二重複節点と判断する角度
            TolTip.SetToolTip(TxtEpA,
                "二重複節点と判断する角度の許容範囲を入力して下さい。" &
                "座標系が角度の場合に使用する。")
            '剛体要素およびばね要素節点の座標が節点データと同じと判断する距離
            TolTip.SetToolTip(TxtEpRbe,
                "剛体要素およびばね要素節点で入力する座標値と" &
                "節点データと同じと判断する座標値の距離を入力して下さい。")
            '多点拘束節点の座標が節点データと同じと判断する距離
            TolTip.SetToolTip(TxtEpMpc,
                "多点拘束で入力する座標値と" &
                "節点データと同じと判断する座標値の距離を入力して下さい。")

            'JIS梁特性
            'データベース値
            TolTip.SetToolTip(RadDb,
                "データベースの断面積、断面二次モーメント及び" &
                "ねじり定数を使用する場合にして下さい。")
            '計算値
            TolTip.SetToolTip(RadCalc,
                "梁タイプの寸法よりの断面積、断面二次モーメント及び" &
                "ねじり定数を計算して使用する場合にして下さい。")

            '書式
            '整数値の出力桁
            TolTip.SetToolTip(NumColInt, "整数値の出力桁数を入力して下さい。")
            '実数値の出力桁
            TolTip.SetToolTip(NumColReal, "実数値の出力桁数を入力して下さい。")
            '実数値の出力補助情報桁数
            TolTip.SetToolTip(NumColRealDec,
                "実数値小数部の出力桁数を入力して下さい。")
            '指数付実数値の出力桁
            TolTip.SetToolTip(NumColExp,
                "指数付実数値の出力桁数を入力して下さい。")
            '指数付実数値の出力補助情報桁数
            TolTip.SetToolTip(NumColExpDec,
                "指数付実数値小数部の出力桁数を入力して下さい。")

            '丸め処理
            '断面積
            TolTip.SetToolTip(CbxRoundA, LabA.Text & "の数値の丸め方を選択して下さい。")
            '断面二次
            TolTip.SetToolTip(CbxRoundI, LabI.Text & "の数値の丸め方を選択して下さい。")
            '出力位置
            TolTip.SetToolTip(CbxRoundO, LabO.Text & "の数値の丸め方を選択して下さい。")
            'せん断面積係数
            TolTip.SetToolTip(CbxRoundK, LabK.Text & "の数値の丸め方を選択して下さい。")

            '桁数
            '断面積
            TolTip.SetToolTip(CbxDecA, LabA.Text & "の有効桁数を選択して下さい。")
            '断面二次
            TolTip.SetToolTip(CbxDecI, LabI.Text & "の有効桁数を選択して下さい。")
            '出力位置
            TolTip.SetToolTip(CbxDecO, LabO.Text & "の有効桁数を選択して下さい。")
            'せん断面積係数
            TolTip.SetToolTip(CbxDecK, LabK.Text & "の有効桁数を選択して下さい。")

            'ボタン
            TolTip.SetToolTip(OK_Button, "ダイアログの内容で処理する場合にクリックして下さい。")
            TolTip.SetToolTip(Cancel_Button, "キャンセルする場合にクリックして下さい。")

        Catch ex As Exception
            ' The dialog still opens after this message, showing whatever controls were filled
            ' before the failure, and a later OK saves what those controls then hold.
            MessageBox.Show("予期しないエラーが発生しました。" & vbLf &
                            ex.Message & vbLf &
                            ex.StackTrace,
                            "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    '断面積の丸め状態変更
    Private Sub CbxRoundA_SelectedIndexChanged(sender As Object,
                                            e As EventArgs) Handles CbxRoundA.SelectedIndexChanged
        ' "丸め無し" disables the digit choice, but its index is still read and saved on OK.
        CbxDecA.Enabled = If(Me.CbxRoundA.Text = "丸め無し", False, True)
    End Sub

    '断面二次の丸め状態変更
    Private Sub CbxRoundI_SelectedIndexChanged(sender As Object,
                                            e As EventArgs) Handles CbxRoundI.SelectedIndexChanged
        ' As in the 断面積 handler, only the exact text 丸め無し disables the digit box and any other
        ' text enables it.
        CbxDecI.Enabled = If(Me.CbxRoundI.Text = "丸め無し", False, True)
    End Sub

    '出力位置の丸め状態変更
    Private Sub CbxRoundO_SelectedIndexChanged(sender As Object,
                                            e As EventArgs) Handles CbxRoundO.SelectedIndexChanged
        CbxDecO.Enabled = If(Me.CbxRoundO.Text = "丸め無し", False, True)
    End Sub

    'せん断面積係数の丸め状態変更
    Private Sub CbxRoundK_SelectedIndexChanged(sender As Object,
                                            e As EventArgs) Handles CbxRoundK.SelectedIndexChanged
        CbxDecK.Enabled = If(Me.CbxRoundK.Text = "丸め無し", False, True)
    End Sub

    '実数値小数部の出力補助情報桁数
    Private Sub NumColReal_ValueChanged(
            sender As Object,
            e As EventArgs) Handles NumColReal.ValueChanged
        ' Decimals may never exceed the real width minus 3. For example, width 10 allows up to 7
        ' decimals, and the minimum width of 6 allows 3. The value is lowered before the maximum
        ' so it always stays within range.
        If Me.NumColRealDec.Value > (Me.NumColReal.Value - 3) Then
            Me.NumColRealDec.Value = Me.NumColReal.Value - 3
        End If
        ' Raising the width also raises the maximum, but the chosen decimals stay as they are;
        ' going from 10 to 12 lifts the limit from 7 to 9 without changing a chosen 5.
        Me.NumColRealDec.Maximum = Me.NumColReal.Value - 3
    End Sub

    '指数付実数値小数部の出力補助情報桁数
    Private Sub NumColExp_ValueChanged(
            sender As Object,
            e As EventArgs) Handles NumColExp.ValueChanged
        ' Exponent decimals may never exceed the width minus 7. For example, width 8 allows 1
        ' decimal and width 20 allows 13.
        If Me.NumColExpDec.Value > (Me.NumColExp.Value - 7) Then
            ' Lowering the width from 12 to 9 cuts a chosen 4 exponent decimals to 2 before the
            ' maximum drops to 2.
            Me.NumColExpDec.Value = Me.NumColExp.Value - 7
        End If
        Me.NumColExpDec.Maximum = Me.NumColExp.Value - 7
    End Sub

    'ＯＫ
    Private Sub OK_Button_Click(sender As Object,
                                e As EventArgs) Handles OK_Button.Click

        ' Validation runs in the order shown. The first bad field shows a message, gets focus and
        ' ends the handler, so the dialog stays open, nothing is saved and DialogResult is
        ' unchanged.
        Try

            ' Each tolerance must parse as a real number and be greater than 0. Opt is updated as
            ' each value passes, so a later failure leaves earlier values changed in memory but
            ' not saved.
            Dim dd As Double
            ' Parsing uses the current culture's number format.
            If Double.TryParse(Me.TxtEp.Text, dd) Then
                ' A parsed NaN fails this test and is rejected like zero or a negative value.
                If dd > 0 Then
                    Opt.ErDou = dd
                Else
                    MessageBox.Show("最大距離には0より大きい値を入力して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Me.TxtEp.Focus()
                    Exit Sub
                End If
            Else
                MessageBox.Show("最大距離には実数を入力して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.TxtEp.Focus()
                Exit Sub
            End If

            ' The angle tolerance gets the same two checks, but its messages name 最大角度 rather than
            ' 最大距離.
            If Double.TryParse(Me.TxtEpA.Text, dd) Then
                If dd > 0 Then
                    Opt.ErDoa = dd
                Else
                    MessageBox.Show("最大角度には0より大きい値を入力して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Me.TxtEpA.Focus()
                    Exit Sub
                End If
            Else
                MessageBox.Show("最大角度には実数を入力して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.TxtEpA.Focus()
                Exit Sub
            End If

            ' The rigid/spring and MPC tolerances reuse the distance messages, so the message
            ' alone does not say which box failed; the focused box does.
            If Double.TryParse(Me.TxtEpRbe.Text, dd) Then
                If dd > 0 Then
                    Opt.ErRbe = dd
                Else
                    MessageBox.Show("最大距離には0より大きい値を入力して下さい。",
                                    "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Me.TxtEpRbe.Focus()
                    Exit Sub
                End If
            Else
                MessageBox.Show("最大距離には実数を入力して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.TxtEpRbe.Focus()
                Exit Sub
            End If

            If Double.TryParse(Me.TxtEpMpc.Text, dd) Then
                If dd > 0 Then
                    Opt.ErMpc = dd
                Else
                    MessageBox.Show("最大距離には0より大きい値を入力して下さい。",
                                    "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Me.TxtEpMpc.Focus()
                    Exit Sub
                End If
            Else
                MessageBox.Show("最大距離には実数を入力して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.TxtEpMpc.Focus()
                Exit Sub
            End If

            '入力条件
            SaveSetting(My.Application.Info.ProductName,
                              "Option", "ErDou", Opt.ErDou)
            ' Settings are written only after all four tolerances pass. SaveSetting stores each
            ' value as text under the product name, section and key, while Opt keeps the parsed
            ' Double.
            SaveSetting(My.Application.Info.ProductName,
                              "Option", "ErDoa", Opt.ErDoa)
            SaveSetting(My.Application.Info.ProductName,
                              "Option", "ErRbe", Opt.ErRbe)
            SaveSetting(My.Application.Info.ProductName,
                              "Option", "ErMpc", Opt.ErMpc)

            'JIS梁特性取得
            Opt.flagBarCalc = RadCalc.Checked
            ' The Boolean is passed where SaveSetting takes a string, so it is written as True or
            ' False text.
            SaveSetting(My.Application.Info.ProductName,
                              "Option", "flagBarCalc", Opt.flagBarCalc)

            '書式
            With FmtL
                ' The boxes have no decimal places, so conversion to Int32 keeps the whole value.
                .IntW = Convert.ToInt32(NumColInt.Value)
                .DouW = Convert.ToInt32(NumColReal.Value)
                .DouD = Convert.ToInt32(NumColRealDec.Value)
                .ExpW = Convert.ToInt32(NumColExp.Value)
                .ExpD = Convert.ToInt32(NumColExpDec.Value)
                ' All five format values are assigned before any is saved, so FmtL already holds
                ' the new widths if a SaveSetting call below throws.
                SaveSetting(My.Application.Info.ProductName,
                              "Format", "IntW", .IntW)
                SaveSetting(My.Application.Info.ProductName,
                              "Format", "DouW", .DouW)
                SaveSetting(My.Application.Info.ProductName,
                              "Format", "DouD", .DouD)
                SaveSetting(My.Application.Info.ProductName,
                              "Format", "ExpW", .ExpW)
                SaveSetting(My.Application.Info.ProductName,
                              "Format", "ExpD", .ExpD)
            End With

            '丸め処理
            Opt.iRoundA = GetRoundType(Me.CbxRoundA.Text)
            ' A combo whose text matches no item gets -99 from GetRoundType after an error box,
            ' and that -99 is stored and saved like any other code.
            Opt.iRoundI = GetRoundType(Me.CbxRoundI.Text)
            Opt.iRoundO = GetRoundType(Me.CbxRoundO.Text)
            Opt.iRoundK = GetRoundType(Me.CbxRoundK.Text)
            SaveSetting(My.Application.Info.ProductName,
                              "Option", "iRoundA", Opt.iRoundA)
            SaveSetting(My.Application.Info.ProductName,
                              "Option", "iRoundI", Opt.iRoundI)
            SaveSetting(My.Application.Info.ProductName,
                              "Option", "iRoundO", Opt.iRoundO)
            SaveSetting(My.Application.Info.ProductName,
                              "Option", "iRoundK", Opt.iRoundK)

            '有効桁数
            Opt.iDecA = Me.CbxDecA.SelectedIndex + 2
            ' A combo with no selection has index -1 and stores 1, while index 0 stores 2.
            Opt.iDecI = Me.CbxDecI.SelectedIndex + 2
            Opt.iDecO = Me.CbxDecO.SelectedIndex + 2
            Opt.iDecK = Me.CbxDecK.SelectedIndex + 2
            SaveSetting(My.Application.Info.ProductName,
                              "Option", "iDecA", Opt.iDecA)
            SaveSetting(My.Application.Info.ProductName,
                              "Option", "iDecI", Opt.iDecI)
            SaveSetting(My.Application.Info.ProductName,
                              "Option", "iDecO", Opt.iDecO)
            SaveSetting(My.Application.Info.ProductName,
                              "Option", "iDecK", Opt.iDecK)

            '終了
            Me.DialogResult = DialogResult.OK
            ' The caller tells OK from Cancel by DialogResult, which is set here only after every
            ' value has been stored and saved.
            Me.Close()

        Catch ex As Exception
            ' An exception here leaves the dialog open, and Opt, FmtL and any settings already
            ' written keep their new values.
            MessageBox.Show("予期しないエラーが発生しました。" & vbLf &
                            ex.Message & vbLf &
                            ex.StackTrace,
                            "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try
    End Sub

    'キャンセル
    Private Sub Cancel_Button_Click(sender As Object,
                                    e As EventArgs) Handles Cancel_Button.Click
        ' Cancel writes nothing, so Opt differs from what Load showed only by values placed there
        ' during an earlier OK attempt.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Maps stored rounding codes to item text: -1 is 切捨て, 0 is 四捨五入, 1 is 切上げ and 9 is 丸め無し. Any
    ''' other code shows an error and returns "-99", which matches no item.
    ''' </summary>
    Public Function GetRoundText(ByVal iType As Integer) As String
        Dim str As String
        Select Case iType
            Case -1
                str = "切捨て"
            Case 0
                str = "四捨五入"
            Case 1
                str = "切上げ"
            Case 9
                str = "丸め無し"
            Case Else
                MessageBox.Show("数値から数値丸めタイプへの変換でプログラムエラーが発生しました。",
                            "プログラムエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' During Load an unknown stored code shows this message, and Load then goes on
                ' with the remaining combos.
                str = CStr(-99)
        End Select
        Return str
    End Function

    ''' <summary>
    ''' Inverse of GetRoundText. Any text not in the list shows an error and returns -99.
    ''' </summary>
    Public Function GetRoundType(ByVal str As String) As Integer
        Dim iType As Integer
        ' Matching compares the whole text, so an item's text with extra spaces falls through to
        ' Case Else.
        Select Case str
            Case "切捨て"
                iType = -1
            Case "四捨五入"
                iType = 0
            Case "切上げ"
                iType = 1
            Case "丸め無し"
                iType = 9
            Case Else
                MessageBox.Show("数値丸めタイプから数値への変換でプログラムエラーが発生しました。",
                            "プログラムエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' Unlike GetRoundText, the failure value here is an Integer, and OK stores and
                ' saves it directly.
                iType = -99
        End Select
        Return iType
    End Function

End Class
