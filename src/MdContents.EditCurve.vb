Partial Module MdContents
  '''<summary>
  ''' スプレッドシートのカラムヘッダーのタグを参照し、入力方法を返す関数
  '''</summary>
  '''<returns>(string)これから入力する内容に関するメモ</returns>
  Function ContEditCurve(SprObj As Object, iRow As Integer, iCol As Integer) As String
    ' No initial value is needed here: every branch of the outer Select, including each nested
    ' Case Else, assigns sst, so the function always returns a string and returns "" when no
    ' prompt fits.
    Dim sst As String
    ' Column 0 holds the command code. 140–145 are trim, extend, join, fillet, chamfer and break
    ' entered by point ID; 150–155 are the same commands entered by node coordinates.
    Dim JplText As String = SprObj.ActiveSheet.cells(iRow, 0).value
    ' The caption in header row 0 of the edited column picks which prompt family applies. The
    ' command code from column 0 then refines it.
    Dim JText As String = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text
    Select Case JText
      Case "TYPE"
        sst = "カーブ編集の入力形式を選択して下さい。1文字目がPはポイントID、Nは節点座標で入力します。2文字目以降はTR:トリミング、EX:延長、JO:ジョイン、FI:フィレット、CH:面取り、BR:ブレイクの入力です。"
      Case "ID"
        ' The shared MsgId text is appended after the fixed prompt.
        sst = "カーブのIDを入力して下さい。" + MsgId
      Case "PID"
        sst = "梁プロパティのIDを入力して下さい。0以外を入力すると梁要素が作成されます。0を入力すると梁要素は作成されません。" + MsgYb
      Case "カーブ1"
        Select Case JplText
          ' For example, a row whose command is 150 and whose header is "カーブ1" gets the same trim
          ' prompt as a 140 row, because each point-ID code is paired with the matching
          ' node-coordinate code.
          Case 140, 150
            sst = "トリムされるカーブIDを入力して下さい。"
          Case 141, 151
            sst = "延長するカーブIDを入力して下さい。"
          ' Join, fillet and chamfer all take two curves, so they share one first-curve prompt.
          ' Extend has no second curve and gets "" under "カーブ2".
          Case 142, 143, 144, 152, 153, 154
            sst = "第1カーブIDを入力して下さい。"
          Case 145, 155
            sst = "ブレイクするカーブIDを入力して下さい。"
          Case Else
            sst = ""
        End Select
      Case "カーブ2"
        Select Case JplText
          Case 140, 150
            sst = "トリム境界に使うカーブIDを入力して下さい。"
          Case 142, 143, 144, 152, 153, 154
            sst = "第2カーブIDを入力して下さい。"
          Case Else
            sst = ""
        End Select
      Case "ポイント"
        ' Only point-ID rows (140–145) use this column, so coordinate rows get "".
        Select Case JplText
          Case 140
            sst = "トリムされるカーブ近くに置く削除近接点のポイントIDを入力して下さい。"
          Case 141
            sst = "カーブの延長先の近くに置く近接点のポイントIDを入力して下さい。"
          Case 142
            sst = "つなぐカーブ近くに置くトリムされるカーブ近くに置く近接点のポイントIDを入力して下さい。"
          Case 143
            sst = "フィレットをつけるカーブ近くに置くトリムされるカーブ近くに置く削除近接点のポイントIDを入力して下さい。"
          Case 144
            sst = "面取りするカーブ近くに置くトリムされるカーブ近くに置く削除近接点のポイントIDを入力して下さい。"
          Case 145
            sst = "ブレイク位置のポイントIDを入力して下さい。"
          Case Else
            sst = ""
        End Select
      Case "長さ1/半径"
        ' The same column means radius for fillet and length along curve 1 for chamfer.
        Select Case JplText
          Case 143, 153
            sst = "フィレットの半径を入力して下さい。"
          Case 144, 154
            sst = "カーブ1に沿った面取り長さを入力して下さい。"
          Case Else
            sst = ""
        End Select
      Case "長さ2"
        Select Case JplText
          Case 144, 154
            sst = "カーブ2に沿った面取り長さを入力して下さい。"
          Case Else
            sst = ""
        End Select
      Case "トリム"
        Select Case JplText
          Case 142, 143, 144, 152, 153, 154
            sst = "カーブの両方をトリムする場合は｢両方｣を、カーブ1をトリムする場合｢カーブ1｣を、カーブ2をトリムする場合｢カーブ2｣を選択して下さい。" + MsgYb
          ' For break rows, this column instead chooses which split piece receives the entered ID.
          Case 145, 155
            sst = "分割したカーブのどちらを追加カーブとするか、または削除カーブとするか選択してください。選択はカーブ長さの大小またはX,Y,Zの座標値の大小で選択してください。追加カーブに入力IDが設定されます。" + MsgYb
          Case Else
            sst = ""
        End Select
      Case "分割数"
        ' These headers give fixed prompts whatever the command.
        sst = "カーブの分割数を入力して下さい。0にした場合は節点と梁要素は作成されません。"
      Case "Y軸X"
        sst = "梁要素のY軸ベクトルのXを全体座標系で入力して下さい。"
      Case "Y軸Y"
        sst = "梁要素のY軸ベクトルのYを全体座標系で入力して下さい。"
      Case "Y軸Z"
        sst = "梁要素のY軸ベクトルのZを全体座標系で入力して下さい。"
      ' Any other header is a coordinate column of a 150–155 row. Its first three characters go
      ' into the message, or the whole header if it is shorter.
      Case Else
        Select Case JplText
          Case 150
            ' For example, a header "ABCD" on a 150 row puts "ABC" into the prompt.
            sst = "トリムされるカーブ近くに置く削除近接点の" & Left(JText, 3) & "値を入力して下さい。"
          Case 151
            sst = "カーブの延長先の近くに置く近接点の" & Left(JText, 3) & "値を入力して下さい。"
          Case 152
            sst = "つなぐカーブ近くに置くトリムされるカーブ近くに置く近接点の" & Left(JText, 3) & "値を入力して下さい。"
          Case 153
            sst = "フィレットをつけるカーブ近くに置くトリムされるカーブ近くに置く削除近接点の" & Left(JText, 3) & "値を入力して下さい。"
          Case 154
            sst = "面取りするカーブ近くに置くトリムされるカーブ近くに置く削除近接点の" & Left(JText, 3) & "値を入力して下さい。"
          Case 155
            sst = "ブレイク位置の" & Left(JText, 3) & "値を入力して下さい。"
          ' Point-ID rows (140–145) and unknown codes fall here and get "".
          Case Else
            sst = ""
        End Select
    End Select
    Return sst
  End Function

End Module
