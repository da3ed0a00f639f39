' Maps a column, and for some tables a row, of the active sheet in a late-bound spreadsheet
' control to a Japanese help message for the solid auto-mesh, coordinate system, local coordinate
' assignment and work plane input tables. Each function first matches the text of header row 0 in
' column iCol against fixed labels. When that text is not listed, it falls back to header row 1 or
' to the TYPE code typed in column 0 of row iRow. Some messages append module-level suffixes such
' as MsgNb or MsgYb. Any column that matches no case yields an empty string.
Partial Module MdContents

    ''' <summary>
    ''' Returns help for column iCol of the solid auto-mesh sheet; columns whose top header is not
    ''' listed are told apart by their second header row.
    ''' </summary>
    Public Function ContSolidAutoMesh(ByVal SprObj As Object, ByVal iCol As Integer) As String
        Dim Word As Object

        ' SprObj is typed Object, so ColumnHeader and Cells are resolved at run time, and an
        ' object without these members fails only when this line executes.
        Word = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text
        Select Case Word
            Case "TYPE"
                ContSolidAutoMesh = "ソリッドオートメッシュの入力形式を選択して下さい。"
            Case "ID"
                ContSolidAutoMesh = "ソリッドオートメッシュのIDを入力して下さい。" & MsgId
            Case "最初のID"
                ContSolidAutoMesh = "ソリッドオートメッシュを行うソリッドの最初のソリッドIDを入力して下さい。0を入力すると全ソリッドが選択されます。" & MsgNb
            Case "最後のID"
                ContSolidAutoMesh = "ソリッドオートメッシュを行うソリッドの最後のソリッドIDを入力して下さい。" & MsgYb
            Case "IDの増分"
                ContSolidAutoMesh = "ソリッドオートメッシュを行う最初と最後のIDまでのIDの増分を入力して下さい。" & MsgYb
            Case "要素タイプ"
                ContSolidAutoMesh = "要素タイプを4面体または6面体から選択して下さい。" & MsgYb
            Case "表面メッシュ"
                ContSolidAutoMesh = "4面体生成または表面メッシュのみを選択して下さい。" & MsgNb
            ' Two-line headers match only if the cell text holds exactly a line feed between the
            ' two words; a space or CRLF there sends the column to Case Else.
            Case "4面体" & vbLf & "生成比"
                ContSolidAutoMesh = "4面体の成長ファクタを入力して下さい。ファクタを1.0より大きい数にすると、ソリッドの内部要素が外部より大きくなる。0.0にすると、デフォルト値の1.5が使用される。" & MsgNb
            Case "平面要素" & vbLf & "チェック"
                ContSolidAutoMesh = "4面体メッシュの生成に先だって平面要素が有効かチェックする場合ははありを選択してください。チェックは、サーフェイスや要素からメッシュを生成する際には必要である。" & MsgNb
            Case "平面要素" & vbLf & "削除"
                ContSolidAutoMesh = "要素メッシュ生成後に平面要素を削除する場合は削除を選択して下さい。" & MsgNb
            Case Else
                ' Header row 1 is read only here, for grouped columns whose top header is none of
                ' the labels above.
                Select Case SprObj.ActiveSheet.ColumnHeader.Cells(1, iCol).Text
                    Case "ジオメトリ" & vbLf & "上に移動"
                        ContSolidAutoMesh = "要素タイプが二次の場合に中間節点をジオメトリ上へ移動する場合はオンを選択して下さい。" & MsgNb
                    Case "ねじれ角"
                        ContSolidAutoMesh = "中間ノードがジオメトリに投影されるとき、要素のエッジで形成される最大ねじれ角を入力して下さい。" & MsgNb
                    Case Else
                        ContSolidAutoMesh = ""
                End Select
        End Select

    End Function

    ''' <summary>
    ''' Help for the coordinate-system sheet depends only on the top header text, and only the CID
    ''' prompt carries a suffix.
    ''' </summary>
    Public Function ContCoordSys(ByVal SprObj As Object, ByVal iCol As Integer) As String
        Dim Word As Object

        Word = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text
        Select Case Word
            Case "CID"
                ContCoordSys = "座標系のIDを入力して下さい。" & MsgId
            Case "タイトル"
                ContCoordSys = "座標系のタイトルを入力して下さい。"
            Case "座標系"
                ContCoordSys = "座標系のタイプを選択して下さい。"
            Case "原点X"
                ContCoordSys = "原点のX座標値を入力して下さい。"
            Case "原点Y"
                ContCoordSys = "原点のY座標値を入力して下さい。"
            Case "原点Z"
                ContCoordSys = "原点のZ座標値を入力して下さい。"
            Case "X軸回転角度"
                ContCoordSys = "X軸の回転角度を入力して下さい。"
            Case "Y軸回転角度"
                ContCoordSys = "Y軸の回転角度を入力して下さい。"
            Case "Z軸回転角度"
                ContCoordSys = "Z軸の回転角度を入力して下さい。"
            Case Else
                ContCoordSys = ""
        End Select

    End Function

    ''' <summary>
    ''' Fixed columns are found by their header; every other column is explained from the TYPE code
    ''' stored in column 0 of row iRow.
    ''' </summary>
    Public Function ContLocalId(ByVal SprObj As Object, ByVal iRow As Integer, ByVal iCol As Integer) As String
        Dim Word As Object

        Word = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text
        Select Case Word
            Case "TYPE"
                ContLocalId = "局所座標系を面で設定する場合はPX,PY,PZ、節点座標値はNO、ポイントはPO、" &
                    "ライン、カーブ、サークル及びスプラインはCU、サーフェイスはSU、" &
                    "ソリッドはSO、ID設定はSU、節点質量はMA、剛体要素はRI、多点拘束はMP、" &
                    "拘束条件はBU、静解析はSTを選択して下さい。"
            Case "ID"
                ContLocalId = "座標系設定のIDを入力して下さい。"
            Case "入力CID"
                ContLocalId = "入力座標系のIDを入力して下さい。" & "FEMモデルのインプットデータの入力座標系として出力する場合はマイナス符号にして下さい。"
            Case "出力CID"
                ContLocalId = "出力座標系のIDを入力して下さい。"
            Case "面座標値"
                ContLocalId = "TYPEでPX、PYまたはPZを選択した場合は拘束する面の座標値を入力して下さい。"
            Case Else
                ' CStr makes the row's column-0 text a String for comparison; a blank TYPE, or PX,
                ' PY or PZ, reaches Case Else and returns an empty string.
                Select Case CStr(SprObj.ActiveSheet.Cells(iRow, 0).Text)
                    Case "NO"
                        ContLocalId = "局所座標系を設定する節点の座標値を入力して下さい。" & MsgYb
                    Case "PO"
                        ContLocalId = "局所座標系を設定するポイントのIDを入力して下さい。" & MsgSq & MsgNb
                    Case "CU"
                        ContLocalId = "局所座標系を設定するライン、カーブ、サークル及びスプラインのIDを入力して下さい。" & MsgSq & MsgNb
                    Case "SU"
                        ContLocalId = "局所座標系を設定するサーフェイスのIDを入力して下さい。" & MsgSq & MsgNb
                    Case "SO"
                        ContLocalId = "局所座標系を設定するソリッドのIDを入力して下さい。" & MsgSq & MsgNb
                    Case "ID"
                        ContLocalId = "局所座標系を設定するID設定ののIDを入力して下さい。" & MsgSq & MsgNb
                    Case "MA"
                        ContLocalId = "局所座標系を設定する節点質量のIDを入力して下さい。" & MsgSq & MsgNb
                    Case "RI"
                        ContLocalId = "局所座標系を設定する剛体要素のIDを入力して下さい。" & MsgSq & MsgNb
                    Case "MP"
                        ContLocalId = "局所座標系を設定する多点拘束のIDを入力して下さい。" & MsgSq & MsgNb
                    Case "BU"
                        ContLocalId = "局所座標系を設定する拘束条件のIDを入力して下さい。" & MsgSq & MsgNb
                    Case "FO"
                        ContLocalId = "局所座標系を設定する静解析のIDを入力して下さい。" & MsgSq & MsgNb
                    Case Else
                        ContLocalId = ""
                End Select
        End Select

    End Function

    ''' <summary>
    ''' Like ContLocalId, unlisted columns are explained by the TYPE code in column 0 of iRow, but
    ''' here the message is built from the column's own header text.
    ''' </summary>
    Public Function ContWorkSys(ByVal SprObj As Object, ByVal iRow As Integer, ByVal iCol As Integer) As String
        Dim Word As Object

        Word = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text
        Select Case Word
            Case "TYPE"
                ContWorkSys = "ワークプレーンを面で設定する場合はX,Y,Z、節点座標値で設定する場合はN、ポイント " &
                    " IDで設定する場合はPを選択して下さい。"
            Case "WID"
                ContWorkSys = "ワークプレーンのIDを入力して下さい。"
            Case "座標系"
                ContWorkSys = "入力座標系のタイプを選択して下さい。"
            Case Else
                Select Case CStr(SprObj.ActiveSheet.Cells(iRow, 0).Text)
                    Case "X", "Y", "Z"
                        ' Example: a row-1 header of 原点X becomes 原点のX, followed by the coordinate
                        ' prompt, MsgYb and a note naming the TYPE X,Y,Z row as the previous row.
                        ContWorkSys = SprObj.ActiveSheet.ColumnHeader.Cells(1, iCol).Text.Replace("原点", "原点の") & "座標値を入力して下さい。" & MsgYb _
                            & "(前の行とはTYPE X,Y,Zの行)"
                    Case "N"
                        ' IndexOf returns -1 when ポイント is absent, so N rows split into point
                        ' columns, worded from header row 1, and direction columns, worded from
                        ' header row 0.
                        If SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text.IndexOf("ポイント") <> -1 Then
                            ContWorkSys = SprObj.ActiveSheet.ColumnHeader.Cells(1, iCol).Text.Replace("原点", "原点の") & "座標値を入力して下さい。" & MsgYb _
                            & "(前の行とはTYPE Nの行)"
                        Else
                            ' A top header containing 方向 gets 方向となる in its place; a header without
                            ' 方向 is used unchanged before the coordinate prompt.
                            ContWorkSys = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text.Replace("方向", "方向となる") & "座標値を入力して下さい。" & MsgYb
                        End If
                    Case "P"
                        ' Every ポイント in the top header becomes のポイント, then the ID prompt is
                        ' appended; no suffix is added for P rows.
                        ContWorkSys = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text.Replace("ポイント", "のポイント") & "IDを入力して下さい。"
                    Case Else
                        ' Unknown or empty TYPE codes give no help text.
                        ContWorkSys = ""
                End Select
        End Select

    End Function

End Module
