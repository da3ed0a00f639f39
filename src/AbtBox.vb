''' <summary>
''' Shows an about box whose caption and labels are filled, on load, from the application's assembly
''' information, plus a fixed two-line description.
''' </summary>
Public NotInheritable Class AbtBox
    '-------------------
    '   フォームロード時
    '-------------------
    Private Sub AboutBox_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' If reading any value throws, the error text and stack trace are shown, and the box still
        ' opens with the labels set so far.
        Try
            'アプリケーション・タイトルの表示
            ' If Title is empty, the caption is only the suffix.
            Me.Text = My.Application.Info.Title & "のバージョン情報"
            labProductName.Text = "　　製品名:" & My.Application.Info.ProductName
            ' Version.ToString gives all four parts, for example 1.2.0.0.
            labVersion.Text = "バージョン:" & My.Application.Info.Version.ToString
            labCopyright.Text = "　　著作権:" & My.Application.Info.Copyright
            labCompanyName.Text = "　　作成者:" & My.Application.Info.CompanyName
            labBoxDescription.Text = "説明:" & My.Application.Info.Description
            labMemo.Text = "Femapは、シーメンスPLMソフトウェアより販売されているWindows上で動作する" & vbLf &
                "有限要素法(FEM)解析のプリ・ポスト機能を提供するソフトフェアです。"

        Catch ex As Exception
            MessageBox.Show("予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace, "エラー",
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    '-----------
    '   ＯＫボタン
    '-----------
    Private Sub ButOk_Click(sender As Object, e As EventArgs) Handles butOk.Click
        ' When the box was opened with ShowDialog, closing it returns control to the caller.
        Me.Close()
    End Sub

End Class
