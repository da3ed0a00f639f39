' Builds the Japanese hint text shown for a cell of the surface-input spreadsheet. ContSurface
' reads the selected column's header and, for most columns, the surface type code in column 0 of
' the same row, then walks nested Select Case blocks to choose a message. Headers are matched
' exactly first, then by prefix ("ID", "分割数"), and finally by their trailing character, so one
' column can give different hints for each surface type. Combinations that are not covered return
' an empty string, and several messages get a module-level suffix appended.
Partial Module MdContents
    ''' <summary>
    ''' SprObj is typed As Object, so ActiveSheet, Cells and ColumnHeader are resolved late, at run
    ''' time. iRow selects the data row and iCol the column whose header selects the message.
    ''' Nothing is written back to the sheet; the caller receives only the returned text.
    ''' </summary>
    Function ContSurface(SprObj As Object, iRow As Integer, iCol As Integer) As String
        ' Because the result starts empty, a branch that assigns nothing returns "". For example,
        ' a PP row under header ID4 matches no inner case and falls through with this initial
        ' value.
        Dim w1 As String = ""
        Dim w2 As String

        w2 = SprObj.ActiveSheet.Cells(iRow, 0).Text
        ' The outer Select Case tests the header text, not the cell contents. Each inner Select
        ' Case reads the row's type code again from column 0.
        w2 = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text

        Select Case w2

            ' The TYPE column gets one fixed list of the input-format codes and their meanings,
            ' whatever the row holds.
            Case "TYPE"
                w1 = "サーフェイスの入力形式を選択して下さい。" &
                     "BC:バウンダリサーフェイス、BP:バウンダリサーフェイスコーナー3,4点、BN:バウンダリサーフェイスコーナー3,4点(座標値)、BS:ソリッド上のサーフェイス、BA:サーフェイスの追加、" &
                     "C4:エッジ3,4本、AC:ロフト断面カーブ、RU:ルールド、EX:押し出し、ER:回転押し出し、SW:スウィープ、PP:平面、CY:円筒、NP:平面(座標値)の入力です。"
            Case "ID"
                w1 = "サーフェイスのIDを入力して下さい。" & MsgId
            Case "PID"
                w1 = "板プロパティのIDを入力して下さい。0以外を入力すると板要素が作成されます。0を入力すると板要素は作成されません。" & MsgYb
            ' Multi-purpose headers hold three captions separated by line feeds, so the match must
            ' include vbLf exactly. The row's type code then decides whether the column means
            ' angle, width or radius, and any other type gets no hint.
            Case "角度" & vbLf & "幅" & vbLf & "半径"
                Select Case SprObj.ActiveSheet.Cells(iRow, 0).Text
                    Case "ER"
                        w1 = "回転する角度を入力して下さい。"
                    Case "PP", "NP"
                        w1 = "サーフェイスの幅を入力して下さい。"
                    Case "CY"
                        w1 = "下面の半径を入力して下さい。"
                    Case "SP"
                        w1 = "球の半径を入力して下さい。"
                    Case Else
                        w1 = ""
                End Select
            ' This uses the same three-caption scheme. PP and NP read the column as height, and CY
            ' reads it as the top radius, where the hint says a blank gives a cone.
            Case "－" & vbLf & "高さ" & vbLf & "上面半径"
                Select Case SprObj.ActiveSheet.Cells(iRow, 0).Text
                    Case "PP", "NP"
                        w1 = "サーフェイスの高さを入力して下さい。"
                    Case "CY"
                        w1 = "上面の半径を入力して下さい。ブランクにした場合は円錐になります。"
                    Case Else
                        w1 = ""
                End Select
            Case "座標系"
                w1 = "座標系を選択して下さい。"
            Case Else
                ' Headers that reach this point are not exactly "ID", so this prefix test catches
                ' numbered columns such as ID1 or ID3. It runs before the 分割数 test, and headers
                ' matching neither prefix fall to the final Else.
                If "ID" = Left(w2, 2) Then
                    Select Case SprObj.ActiveSheet.Cells(iRow, 0).Text
                        Case "BP"
                            w1 = "ポイントIDを入力して下さい。"
                        Case "PP"
                            ' Right(w2, 1) is the header's last character, so ID1, ID2 and ID3
                            ' select the base point, the width-direction point and the
                            ' height-direction point.
                            Select Case Right(w2, 1)
                                Case "1"
                                    w1 = "基点の(面中心)のポイントIDを入力して下さい。"
                                Case "2"
                                    w1 = "平面1(幅方向)のポイントIDを入力して下さい。"
                                Case "3"
                                    w1 = "平面2(高さ方向)のポイントIDを入力して下さい。"
                            End Select
                        Case "BC"
                            ' For BC rows the hint also tells the user that Ctrl+Tab moves to the
                            ' division cell.
                            w1 = "カーブIDを入力して下さい。｢Ctrl｣+｢Tab｣キーで｢分割｣のセルに移動します。" & MsgSq
                        Case "BS"
                            w1 = "ソリッドのサーフェイスIDを入力して下さい。" & MsgSq
                        Case "BA"
                            w1 = "バウンダリサーフェイスIDを入力して下さい。"
                        Case "SW"
                            ' The SW hint asks for section curve IDs first, then one blank cell,
                            ' then the path curve IDs.
                            w1 = "断面を構成するカーブIDとパスカーブIDを入力して下さい。なおパスカーブIDは断面を構成するカーブIDを入力後に１つセルをブランクにして連続して入力して下さい。"
                        Case Else
                            w1 = "カーブIDを入力して下さい。｢Ctrl｣+｢Tab｣キーで｢分割｣のセルに移動します。"
                    End Select

                ElseIf "分割数" = Left(w2, 3) Then
                    ' Division-count columns pair with the ID column of the same number. Removing
                    ' 分割数 from the header leaves that number, so header 分割数2 gives "ID2" in the
                    ' text.
                    Select Case SprObj.ActiveSheet.Cells(iRow, 0).Text
                        Case "BC", "C4"
                            w1 = "ID" & w2.Replace("分割数", "") & "のカーブ分割数を入力して下さい。" & MsgDv
                        Case "BP"
                            If Right(w2, 1) <> "4" Then
                                ' BP counts divisions between consecutive corner points, so the
                                ' neighbouring column's header supplies the second number. For
                                ' 分割数2 with 分割数3 to its right, the text names ID2 and ID3; this
                                ' depends on a header existing at iCol + 1.
                                w1 = "ID" & w2.Replace("分割数", "") & "とID" & SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol + 1).Text.Replace("分割数", "") & "のポイント間のカーブ分割数を入力して下さい。" & MsgDv
                            Else
                                ' The fourth edge closes the loop back to point 1, so its text is
                                ' fixed rather than read from the next column.
                                w1 = "ID4とID1のポイント間のカーブ分割数を入力して下さい。" & MsgDv
                            End If
                        Case "BN"
                            If Right(w2, 1) <> "4" Then
                                ' This uses the same next-column pairing as BP, but the hint
                                ' refers to coordinate values instead of IDs.
                                w1 = "座標値" & w2.Replace("分割数", "") & "と座標値" & SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol + 1).Text.Replace("分割数", "") & "の間のカーブ分割数を入力して下さい。" & MsgDv
                            Else
                                w1 = "座標値4と座標値1の間のカーブ分割数を入力して下さい。" & MsgDv
                            End If
                        Case "AC"
                            Select Case Right(w2, 1)
                                Case "1"
                                    w1 = "ID1のカーブ分割数を入力して下さい。" & MsgDv
                                Case "2"
                                    ' For loft sections, slots 1 and 3 are the first and last
                                    ' curves themselves, while slots 2 and 4 are the spans between
                                    ' those two curves in each direction.
                                    w1 = "ID1のカーブと最後に入力したカーブの間の分割数を入力して下さい。" & MsgDv
                                Case "3"
                                    w1 = "最後に入力したカーブ分割数を入力して下さい。" & MsgDv
                                Case "4"
                                    w1 = "最後に入力したカーブとID1のカーブの間の分割数を入力して下さい。" & MsgDv
                            End Select
                        Case "RU"
                            Select Case Right(w2, 1)
                                Case "1"
                                    w1 = "ID1のカーブ分割数を入力して下さい。" & MsgDv
                                Case "2"
                                    w1 = "ID1のカーブとID2のカーブの間の分割数を入力して下さい。" & MsgDv
                                Case "3"
                                    w1 = "ID2のカーブ分割数を入力して下さい。" & MsgDv
                                Case "4"
                                    w1 = "ID2のカーブとID1のカーブの間の分割数を入力して下さい。" & MsgDv
                            End Select
                        Case "EX"
                            ' Extrusion, revolve and sweep rows take one count per curve ID. Each
                            ' hint adds that the final count is for the extrusion, rotation or
                            ' sweep direction.
                            w1 = "ID" & w2.Replace("分割数", "") & "のカーブ分割数を入力して下さい。最後に押し出し方向の分割数を入力して下さい。" & MsgDv
                        Case "ER"
                            w1 = "ID" & w2.Replace("分割数", "") & "のカーブ分割数を入力して下さい。最後に回転方向の分割数を入力して下さい。" & MsgDv
                        Case "SW"
                            w1 = "ID" & w2.Replace("分割数", "") & "のカーブ分割数を入力して下さい。最後にスウィープ方向の分割数を入力して下さい。" & MsgDv
                        Case "PP"
                            Select Case Right(w2, 1)
                                Case "1"
                                    w1 = "ID1で指定した幅方向のカーブ分割数を入力して下さい。" & MsgDv
                                Case "2"
                                    w1 = "ID2で指定した高さ方向のカーブ分割数を入力して下さい。" & MsgDv
                                Case "3"
                                    ' Counts 3 and 4 describe the opposite edges, and the hint
                                    ' states that leaving them blank reuses counts 1 and 2.
                                    w1 = "分割数1と反対側の高さ方向のカーブ分割数を入力して下さい。ブランクの場合は分割数1と同じになります。" & MsgDv
                                Case "4"
                                    w1 = "分割数2と反対側の高さ方向のカーブ分割数を入力して下さい。ブランクの場合は分割数2と同じになります。" & MsgDv
                            End Select

                        Case "CY"
                            Select Case Right(w2, 1)
                                Case "1"
                                    w1 = "高さ方向のカーブ分割数を入力して下さい。" & MsgDv
                                Case "2"
                                    w1 = "下面の周方向のカーブ分割数を入力して下さい。" & MsgDv
                                Case "3"
                                    w1 = "上面の高さ方向のカーブ分割数を入力して下さい。ブランクの場合は分割数2と同じになります。" & MsgDv
                            End Select

                        Case "SP"
                            ' SP gets one fixed text for every division column, covering either
                            ' DV1 alone or DV1 to DV12. Unlike the other cases, it does not append
                            ' MsgDv.
                            w1 = "DV1に全カーブの分割数を入力して下さい。またはDV1～DV12に全カーブの分割数を入力して下さい。DV2以降はブランクにすると前の分割数が使用されます。"
                        Case "NP"
                            Select Case Right(w2, 1)
                                Case "1"
                                    w1 = "座標値1で指定した幅方向のカーブ分割数を入力して下さい。" & MsgDv
                                Case "2"
                                    w1 = "座標値2で指定した高さ方向のカーブ分割数を入力して下さい。" & MsgDv
                                Case "3"
                                    w1 = "分割数1と反対側の高さ方向のカーブ分割数を入力して下さい。ブランクの場合は分割数1と同じになります。" & MsgDv
                                Case "4"
                                    w1 = "分割数2と反対側の高さ方向のカーブ分割数を入力して下さい。ブランクの場合は分割数2と同じになります。" & MsgDv
                            End Select
                    End Select

                Else
                    ' Remaining headers are treated as coordinate-style columns. The first three
                    ' characters of the header name the quantity and the last character picks the
                    ' point. For example, an EX row under a header ending in 2 asks for that
                    ' quantity at the tip.
                    Select Case SprObj.ActiveSheet.Cells(iRow, 0).Text
                        Case "EX", "ER"
                            Select Case Right(w2, 1)
                                Case "1"
                                    w1 = "基点の" & Left(w2, 3) & "を入力して下さい。"
                                Case "2"
                                    w1 = "先端の" & Left(w2, 3) & "を入力して下さい。"
                            End Select

                        Case "CY"
                            Select Case Right(w2, 1)
                                Case "1"
                                    w1 = "円筒中心の" & Left(w2, 3) & "を入力して下さい。"
                                Case "2"
                                    w1 = "先端(高さ)の" & Left(w2, 3) & "を入力して下さい。"
                                Case "3"
                                    w1 = "サーフェイス開始(角度)の" & Left(w2, 3) & "を入力して下さい。"
                                Case "4"
                                    w1 = "サーフェイス先端(角度)の" & Left(w2, 3) & "を入力して下さい。"
                            End Select
                        Case "SP"
                            Select Case Right(w2, 1)
                                Case "1"
                                    w1 = "球中心の" & Left(w2, 3) & "を入力して下さい。"
                                Case "2"
                                    w1 = "球の極" & Left(w2, 3) & "を入力して下さい。"
                                Case "3"
                                    w1 = "サーフェイス開始(角度)の" & Left(w2, 3) & "を入力して下さい。"
                                Case "4"
                                    w1 = "サーフェイス先端(角度)の" & Left(w2, 3) & "を入力して下さい。"
                            End Select
                        Case "BN"
                            ' BN numbers its corners directly from the header's last character, so
                            ' a header ending in 3 asks for the third point's value.
                            w1 = Right(w2, 1) & "点目の" & Left(w2, 3) & "を入力して下さい。"
                        Case "NP"
                            Select Case Right(w2, 1)
                                Case "1"
                                    w1 = "基点の(面中心)の" & Left(w2, 3) & "を入力して下さい。"
                                Case "2"
                                    w1 = "平面1(幅方向)の" & Left(w2, 3) & "を入力して下さい。"
                                Case "3"
                                    w1 = "平面2(高さ方向)の" & Left(w2, 3) & "を入力して下さい。"
                            End Select

                    End Select

                End If


        End Select
        ' Callers receive "" for any row type or header suffix that no case matches.
        Return w1
    End Function


End Module
