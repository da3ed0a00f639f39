''' <summary>
''' Lets the user pick a solver and edit the command and parameter string used to run it, keeping
''' both per solver through GetSetting and SaveSetting under the product name, section "Option",
''' with keys made of the solver text plus "_Com" or "_Para". On load, InitOption must return an
''' empty string before the solver list is filled. Changing the selection reloads both text boxes
''' for that solver. OK checks both fields, copies them into Opt, saves them and closes with OK.
''' Cancel, or a load failure, closes with Cancel.
''' </summary>
Public Class DlgOptSolver

    ''' <summary>
    ''' ロード時処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub DlgOption_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Dim Msg As String = ""
            ' Any non-empty return from InitOption is taken as an error message, so the dialog
            ' closes with Cancel before the combo box is filled.
            Msg = InitOption()
            If Msg.Length <> 0 Then
                MessageBox.Show(Msg, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.DialogResult = DialogResult.Cancel
                Me.Close()
                Exit Sub
            End If
            With CbxSolver
                .Items.AddRange(SolVerName)
                ' Moving SelectedIndex from -1 to 0 raises SelectedIndexChanged, which already
                ' loads the fields. The reads below then repeat that for whichever solver is
                ' first, using the MSC/NASTRAN defaults when nothing is saved.
                .SelectedIndex = 0
            End With
            ' For example, with "MSC/NASTRAN" selected, the key read here is "MSC/NASTRAN_Com".
            TxtCommand.Text = GetSetting(My.Application.Info.ProductName, "Option", CbxSolver.Text & "_Com", "C:\Users\user01\AppData\Roaming\MSC.Software\MSC_Nastran\bin\nastranw.exe")
            TxtPara.Text = GetSetting(My.Application.Info.ProductName, "Option", CbxSolver.Text & "_Para", "&INPUT bat=no")
            TolTip.SetToolTip(CbxSolver, "ソルバーを選択して下さい。")
            TolTip.SetToolTip(TxtCommand, "実行するソルバーのコマンドを入力して下さい。")
            TolTip.SetToolTip(TxtPara, "実行するパラメータを入力して下さい。&INPIUTがインプットファイル名に置き換えられて実行します。")
            TolTip.SetToolTip(OK_Button, "ダイアログの内容で処理する場合にクリックして下さい。")
            TolTip.SetToolTip(Cancel_Button, "キャンセルする場合にクリックして下さい。")
        Catch ex As Exception
            MessageBox.Show("予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub CbxSolver_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CbxSolver.SelectedIndexChanged
        ' Only these seven names are matched. For any other text, both boxes keep the previous
        ' solver's values. Only MSC/NASTRAN has non-empty defaults, so the other solvers show
        ' empty fields until something is saved for them.
        Select Case CbxSolver.Text
            Case "MSC/NASTRAN"
                TxtCommand.Text = GetSetting(My.Application.Info.ProductName, "Option", CbxSolver.Text & "_Com", "C:\Users\user01\AppData\Roaming\MSC.Software\MSC_Nastran\bin\nastranw.exe")
                TxtPara.Text = GetSetting(My.Application.Info.ProductName, "Option", CbxSolver.Text & "_Para", "&INPUT bat=no")
            Case "NX/NASTRAN"
                TxtCommand.Text = GetSetting(My.Application.Info.ProductName, "Option", CbxSolver.Text & "_Com", "")
                TxtPara.Text = GetSetting(My.Application.Info.ProductName, "Option", CbxSolver.Text & "_Para", "")
            Case "NE/NASTRAN"
                TxtCommand.Text = GetSetting(My.Application.Info.ProductName, "Option", CbxSolver.Text & "_Com", "")
                TxtPara.Text = GetSetting(My.Application.Info.ProductName, "Option", CbxSolver.Text & "_Para", "")
            Case "ANSYS"
                TxtCommand.Text = GetSetting(My.Application.Info.ProductName, "Option", CbxSolver.Text & "_Com", "")
                TxtPara.Text = GetSetting(My.Application.Info.ProductName, "Option", CbxSolver.Text & "_Para", "")
            Case "ABAQUS"
                TxtCommand.Text = GetSetting(My.Application.Info.ProductName, "Option", CbxSolver.Text & "_Com", "")
                TxtPara.Text = GetSetting(My.Application.Info.ProductName, "Option", CbxSolver.Text & "_Para", "")
            Case "LS-Dyna"
                TxtCommand.Text = GetSetting(My.Application.Info.ProductName, "Option", CbxSolver.Text & "_Com", "")
                TxtPara.Text = GetSetting(My.Application.Info.ProductName, "Option", CbxSolver.Text & "_Para", "")
            Case "MSC/MARC"
                TxtCommand.Text = GetSetting(My.Application.Info.ProductName, "Option", CbxSolver.Text & "_Com", "")
                TxtPara.Text = GetSetting(My.Application.Info.ProductName, "Option", CbxSolver.Text & "_Para", "")
        End Select
    End Sub

    ''' <summary>
    ''' OK_Button_Click()
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Try
            ' Whitespace-only input counts as empty, so the command is required.
            If TxtCommand.Text.Trim().Length <> 0 Then
                Opt.CommandName = TxtCommand.Text.Trim()
            Else
                MessageBox.Show("DOSコマンドは必ず入力して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                TxtCommand.Focus()
                Exit Sub
            End If
            If TxtPara.Text.Trim().Length <> 0 Then
                ' ToUpper makes the check case-insensitive, so "&input bat=no" passes, and the
                ' trimmed text is stored with its original case.
                If TxtPara.Text.ToUpper().IndexOf("&INPUT") <> -1 Then
                    ' Opt.CommandName has already been set at this point, even when this parameter
                    ' check fails and the dialog stays open.
                    Opt.CommandPara = TxtPara.Text.Trim()
                Else
                    MessageBox.Show("パラメータは必ず&INPUTを入力して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    TxtPara.Focus()
                    Exit Sub
                End If
            Else
                MessageBox.Show("パラメータは必ず入力して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                TxtPara.Focus()
                Exit Sub
            End If
            ' Settings are written only after both checks pass, under the keys of the solver
            ' selected now, so choosing that solver later brings these values back.
            SaveSetting(My.Application.Info.ProductName, "Option", CbxSolver.Text & "_Com", TxtCommand.Text.Trim())
            SaveSetting(My.Application.Info.ProductName, "Option", CbxSolver.Text & "_Para", TxtPara.Text.Trim())
            Me.DialogResult = DialogResult.OK
            Me.Close()

        Catch ex As Exception
            ' After an unexpected error the dialog stays open and DialogResult is left unchanged.
            MessageBox.Show("予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Cancel_Button_Click()
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        ' Nothing is saved here and Opt is not changed.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
