' Builds the Japanese guidance text shown while a user edits a spreadsheet cell on the point and
' line input sheets. The caller passes the sheet object and the cell position. Each function reads
' the active sheet's column header text to choose a message. ContLine also reads the row's
' line-type code from column 0, so that the same column can ask for different inputs depending on
' the type. A column that no branch recognises yields an empty string, except for ContLine's final
' fallback.
Partial Module MdContents

    '--- Cellsポイントの入力時コメント出力 ---
    Public Function ContPoint(ByVal SprObj As Object, iCol As Integer) As String
        ' Matching is done on the header caption rather than the column index, so the point-sheet
        ' columns can be reordered without changing this code.
        Dim Label As Object = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text

        If Label = "ID" Then
            ContPoint = "ポイントのIDを入力して下さい。" + MsgId
        ElseIf Label = "X" OrElse Label = "Y" OrElse Label = "Z" Then
            ' The axis letter is taken from the header itself, so column "Y" produces
            ' "Y軸の座標値を入力して下さい。".
            ContPoint = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text & "軸の座標値を入力して下さい。"
        ElseIf Label = "入力座標系" Then
            ContPoint = "入力の座標系IDを入力して下さい。"
        ElseIf Label = "拘束座標系" Then
            ContPoint = "拘束、変位、加速度の座標系IDを入力して下さい。"
        ElseIf Label = "自由度" Then
            ContPoint = "拘束する1～6の自由度を入力して下さい。"
        Else
            ContPoint = ""
        End If
    End Function

    '--- Cellsラインの入力時コメント出力 ---
    Public Function ContLine(ByVal SprObj As Object, iRow As Integer, iCol As Integer) As String
        Dim Name1() As String
        Dim TextData As String
        Dim ItemName As Object

        ' The type code in column A, such as "PH" or "N", decides which wording applies under the
        ' point, curve, length, angle and coordinate headers.
        TextData = SprObj.ActiveSheet.Cells(iRow, 0).Text  'A列目のデータを取得

        ' The three coordinate names are indexed by offset from the coordinate columns further
        ' down.
        Name1 = {"X座標値", "Y座標値", "Z座標値"}

        ItemName = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text

        ' The TYPE message lists the code letters that later Select Case blocks match against
        ' TextData.
        If ItemName = "TYPE" Then
            ContLine = "ラインの入力形式を選択して下さい。1文字目がPはポイントID、CはカーブID、Nは節点座標で入力します。2文字目以降はH:水平線、V:鉛直線、P:変更線、A:角度線、C(PC,PN):角度線(ラインからの角度)、T:点と接線、O:オフセット、M:中線、C(CC):線と接線の入力です。"
        ElseIf ItemName = "ID" Then
            ContLine = "カーブのIDを入力して下さい。" + MsgId
        ElseIf ItemName = "PID" Then
            ContLine = "梁プロパティのIDを入力して下さい。0以外を入力すると梁要素が作成されます。0を入力すると梁要素は作成されません。" + MsgYb

        ElseIf ItemName = "カーブ1" Then
            ' Matching is exact and case-sensitive, so a code typed in another form falls through
            ' to Case Else.
            Select Case TextData
                Case "PP", "PO", "CM", "NP", "NC", "NO"
                    ContLine = "元のカーブIDを入力して下さい。"
                Case "PC"
                    ContLine = "基準のカーブIDを入力して下さい。"
                Case "PT", "CC", "NT"
                    ContLine = "接線のカーブIDを入力して下さい。"
                Case "CN"
                    ContLine = "接線のカーブIDを入力して下さい。"
                Case Else
                    ContLine = ""
            End Select
        ElseIf ItemName = "カーブ2" Then
            ' Unlike the other Select blocks, Case Else here still returns a message, asking for
            ' the second point's curve ID.
            Select Case TextData
                Case "CC", "CN"
                    ContLine = "接線のカーブIDを入力して下さい。"
                Case "CM"
                    ContLine = "元のカーブIDを入力して下さい。"
                Case Else
                    ContLine = "2点目のカーブIDを入力して下さい。"
            End Select
        ElseIf ItemName = "ポイント1" Then
            ' A bare "P" means a line between two points, so ポイント1 and ポイント2 ask for the first and
            ' second point.
            Select Case TextData
                Case "P"
                    ContLine = "1点目のポイントIDを入力して下さい。"
                Case "PH", "PV"
                    ContLine = "中心のポイントIDを入力して下さい。"
                Case "PP"
                    ContLine = "オフセット側のポイントIDを入力して下さい。"
                Case "PA", "PC"
                    ContLine = "原点のポイントIDを入力して下さい。"
                Case "PT"
                    ContLine = "終点のポイントIDを入力して下さい。"
                Case "PO"
                    ContLine = "移動元のポイントIDを入力して下さい。"
                Case "CC"
                    ContLine = "作成したいライン近くのポイントIDを入力して下さい。"
                Case Else
                    ContLine = ""
            End Select
        ElseIf ItemName = "ポイント2" Then
            Select Case TextData
                Case "P"
                    ContLine = "2点目のポイントIDを入力して下さい。"
                Case "PC"
                    ContLine = "2点目のポイントIDを入力して下さい。"
                Case "PT"
                    ContLine = "始点位置側のポイントIDを入力して下さい。"
                Case "PO"
                    ContLine = "移動先のポイントIDを入力して下さい。"
                Case Else
                    ContLine = ""
            End Select
        ElseIf ItemName = "長さ/距離" Then
            Select Case TextData
                Case "NH", "NV", "NC", "PH", "PV", "PC", "PA", "NA"
                    ContLine = "ラインの長さを入力して下さい。"
                Case "NP", "PP"
                    ContLine = "オフセットの距離を入力して下さい。"
                Case Else
                    ContLine = ""
            End Select
        ElseIf ItemName = "角度" Then
            Select Case TextData
                Case "PA", "NA"
                    ContLine = "角度を入力して下さい。"
                Case "PC", "NC"
                    ContLine = "基準ラインからの角度を入力して下さい。"
                Case Else
                    ContLine = ""
            End Select
        ElseIf ItemName = "X座標1" OrElse ItemName = "Y座標1" OrElse ItemName = "Z座標1" Then
            ' The first-point X/Y/Z columns must sit at indexes 9, 10 and 11 so that iCol - 9
            ' lands on 0..2 in Name1.
            Select Case TextData
                Case "N"
                    ' For example, iCol = 10 under "Y座標1" with type "N" gives "1点目のY座標値を入力して下さい。".
                    ContLine = "1点目の" + Name1(iCol - 9) + "を入力して下さい。"
                Case "NH", "NV"
                    ContLine = "中心の" + Name1(iCol - 9) + "を入力して下さい。"
                Case "NP"
                    ContLine = "オフセット側の" + Name1(iCol - 9) + "を入力して下さい。"
                Case "NA", "NC"
                    ContLine = "原点の" + Name1(iCol - 9) + "を入力して下さい。"
                Case "NT"
                    ContLine = "終点の" + Name1(iCol - 9) + "を入力して下さい。"
                Case "NO"
                    ContLine = "移動元の" + Name1(iCol - 9) + "を入力して下さい。"
                Case Else
                    ContLine = ""
            End Select
        ElseIf ItemName = "X座標2" OrElse ItemName = "Y座標2" OrElse ItemName = "Z座標2" Then
            Select Case TextData
                Case "N"
                    ' The second-point coordinate columns are expected at indexes 12..14, so iCol
                    ' - 12 maps them to the same three names.
                    ContLine = "2点目の" + Name1(iCol - 12) + "を入力して下さい。"
                Case "NC"
                    ContLine = "2点目の" + Name1(iCol - 12) + "を入力して下さい。"
                Case "NT"
                    ContLine = "始点位置側の" + Name1(iCol - 12) + "を入力して下さい。"
                Case "NO"
                    ContLine = "移動先の" + Name1(iCol - 12) + "を入力して下さい。"
                Case Else
                    ContLine = ""
            End Select
        ElseIf ItemName = "分割数" Then
            ContLine = "ラインの分割数を入力して下さい。0にした場合は節点と梁要素は作成されません。"
        ElseIf ItemName = "Y軸X" Then
            ContLine = "梁要素のY軸ベクトルのXを全体座標系で入力して下さい。"
        ElseIf ItemName = "Y軸Y" Then
            ContLine = "梁要素のY軸ベクトルのYを全体座標系で入力して下さい。"
        ElseIf ItemName = "Y軸Z" Then
            ContLine = "梁要素のY軸ベクトルのZを全体座標系で入力して下さい。"
        Else
            ' The fallback treats the header's last character as the point number. It therefore
            ' expects headers of the form "X座標3".
            Dim number As String = Right(SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text, 1)
            Dim ten As String = "点目の"
            ' The first three characters of "X座標3" are "X座標". The message becomes
            ' "3点目のX座標値を入力して下さい。".
            ContLine = number + ten + Left(SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text, 3) + "値を入力して下さい。"
        End If

    End Function

End Module
