' Picks the help text for one row of an option grid: the text in column 1 of the row header on the
' passed object's active sheet selects a fixed message, and a blank column 1 falls back to
' checking column 0. A label with no match yields an empty string, so the caller never receives
' Nothing.
Partial Module MdContents

    '-----------------------------------------------------------------
    '　機能：オプションセルの説明内容を取得する
    ' 引数　：SprObj     （I)　オブジェクト
    '        ：iRow      （I)　行番号
    '-----------------------------------------------------------------
    Public Function ContOption(ByVal SprObj As Object, ByVal iRow As Integer) As String

        Dim s As String = ""
        With SprObj
            Dim w As Object
            ' SprObj and w are untyped, so the member access and the string comparisons below are
            ' late-bound, and a label must match exactly to get its message.
            w = .ActiveSheet.rowHeader.Cells(iRow, 1).Text
            If w = "DOSコマンド" Then
                s = "実行時のDOSコマンドを入力して下さい。ブランクの場合は｢オプション｣→｢ソルバー｣メニューで設定した実行オプションのDOSコマンドとなります。"
            ElseIf w = "パラメータ" Then
                s = "実行時のパラメータを入力して下さい。ブランクの場合は｢オプション｣→｢ソルバー｣メニューで設定した実行オプションのパラメータとなります。"
            ElseIf w = "二重節点" Then
                s = "同一節点と判断する距離を入力して下さい。この距離は重複節点をマージする場合のマージ距離にも使用する。"
            ElseIf w = "剛体要素節点" Then
                s = "剛体要素を作成する場合の同一節点と判断する距離を入力して下さい。"
            ElseIf w = "多点拘束節点" Then
                s = "多点拘束を作成する場合の同一節点と判断する距離を入力して下さい。"
            ElseIf w = "" Then
                If .ActiveSheet.rowHeader.Cells(iRow, 0).Text = "JIS断面特性" Then
                    s = "断面特性の値をデータベース値または計算値のどちらを使用するか選択して下さい。"
                Else
                    s = ""
                End If
            ElseIf w = "断面積" Then
                s = "断面積の丸め方と指数表示の指数部桁数を選択して下さい。"
            ElseIf w = "断面二次" Then
                s = "断面二次及びねじり定数の丸め方と指数表示の指数部桁数を選択して下さい。"
            ElseIf w = "出力位置" Then
                s = "出力位置の丸め方と指数表示の指数部桁数を選択して下さい。"
            ElseIf w = "せん断面積係数" Then
                s = "せん断面積係数の丸め方と指数表示の指数部桁数を選択して下さい。"
            ElseIf w = "整数値の出力桁数" Then
                s = "テキストデータで整数値を出力する場合の出力桁数を選択して下さい。"
            ElseIf w = "実数値の出力桁数" Then
                s = "テキストデータで実数値を出力する場合の出力桁数を選択して下さい。"
            ElseIf w = "実数値小数部の出力桁数" Then
                s = "テキストデータで実数値を出力する場合の小数部の出力桁数を選択して下さい。"
            ElseIf w = "指数付実数値の出力桁数" Then
                s = "テキストデータで指数付実数値を出力する場合の出力桁数を選択して下さい。"
            ElseIf w = "指数付実数値小数部の出力桁数" Then
                s = "テキストデータで指数付実数値を出力する場合の小数部の出力桁数を選択して下さい。"
            Else
                s = ""
            End If
        End With
        Return s

    End Function

End Module
