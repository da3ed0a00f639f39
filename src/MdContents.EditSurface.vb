''' <summary>
''' Returns the Japanese guidance message for one cell of a surface-editing grid passed in as an
''' untyped object. The function reads two keys: the row's input type from column 0 and the column's
''' property name from the column header. It then picks the prompt that fits that pair. Some prompts
''' have the text values MsgId, MsgYb or MsgSq appended, and any pair with no prompt yields an empty
''' string.
''' </summary>
Module MdContents

    ''' <summary>
    ''' サーフェイス編集のテーブルのメッセージを返す
    ''' </summary>
    Public Function ContEditSurface(ByVal SprObj As Object, ByVal iRow As Integer, ByVal iCol As Integer) As String
        Dim sCmd As String
        Dim sContent As String
        Dim sPropaty As String
        Dim InfActSh As Object
        Dim InfCells As Object


        ' Column 0 of the row holds the input type code (CI, SU, PA, PS, EP, PN or EN) that the
        ' inner Select Case blocks compare against, so the same column can show different prompts
        ' on different rows.
        InfActSh = SprObj.ActiveSheet
        InfCells = InfActSh.Cells(iRow, 0)
        sContent = InfCells.Text

        ' Row 0 of the column header gives the property key. Both keys come from Text, so a blank
        ' header cell gives an empty key that drops to Case Else.
        InfActSh = SprObj.ActiveSheet.ColumnHeader
        InfCells = InfActSh.Cells(0, iCol)
        sPropaty = InfCells.Text

        ' Matching uses the exact header text. Headers not listed here, such as ID1 to ID3, are
        ' handled per input type in Case Else.
        Select Case sPropaty
            Case "TYPE"
                sCmd = "サーフェイス編集の入力形式を選択して下さい。" &
                "CI:サーフェイスの交差、" &
                "SU:カーブをベクトル投影、" &
                "PA:パラメトリックカーブ、" &
                "PS:２点間スプリット(ポイントID)、" &
                "EP:ポイントとエッジ間スプリット(ポイントID)、" &
                "PN:２点間スプリット(座標値)、" &
                "EN:ポイントとエッジ間スプリット(座標値)"
            Case "ID"
                sCmd = "カーブのIDを入力して下さい。" & MsgId
            Case "PID"
                sCmd = "梁プロパティのIDを入力して下さい。0以外を入力すると梁要素が作成されます。0を入力すると梁要素は作成されません。" & MsgYb

            ' Only CI, SU and PA have a split prompt; any other type returns an empty string.
            Case "分割"
                Select Case sContent
                    Case "CI"
                        sCmd = "交差後に分割されサーフェイスを分割するか選択して下さい。"
                    Case "SU"
                        sCmd = "投影後に分割されサーフェイスを分割するか選択して下さい。"
                    Case "PA"
                        sCmd = "投影後に分割されサーフェイスを分割するか選択して下さい。"
                    Case Else
                        sCmd = ""
                End Select
            ' On SU rows this column carries the projection method instead of the deletion method,
            ' so its prompt differs.
            Case "削除1"
                If sContent = "SU" Then
                    sCmd = "投影方法を選択して下さい。"
                Else
                    sCmd = "サーフェイス分割後にサーフェイスの削除方法を選択してください。" & MsgYb
                End If
            Case "削除2"
                sCmd = "サーフェイス分割後にサーフェイスの削除方法を選択してください。" & MsgYb
            Case "ベクトルX1", "ベクトルY1", "ベクトルZ1"
                Select Case sContent
                    Case "SU"
                        With SprObj.ActiveSheet.ColumnHeader
                            ' SU reads header row 1, not row 0, and uses only its last character
                            ' as the vector component named in the prompt.
                            sCmd = "投影方向のベクトル" & Right(.Cells(1, iCol).Text, 1) & "を入力して下さい。"
                        End With
                    Case "PN"
                        ' Mid takes the fifth character of the key. For example, ベクトルX1 has ベ, ク,
                        ' ト and ル before X, so the prompt asks for the X coordinate.
                        sCmd = "分割点1の" & Mid(sPropaty, 5, 1) & "座標値を入力して下さい。"
                    Case "EN"
                        sCmd = "分割点の" & Mid(sPropaty, 5, 1) & "座標値を入力して下さい。"
                    Case Else
                        sCmd = ""
                End Select
            ' Only PN has a second split point, so these columns give an empty message for every
            ' other type.
            Case "ベクトルX2", "ベクトルY2", "ベクトルZ2"
                Select Case sContent
                    Case "PN"
                        sCmd = "分割点2の" & Mid(sPropaty, 5, 1) & "座標値を入力して下さい。"
                    Case Else
                        sCmd = ""
                End Select
            Case "分割数"
                sCmd = "カーブの分割数を入力して下さい。0にした場合は節点と梁要素は作成されません。"
            Case "Y軸X"
                sCmd = "梁要素のY軸ベクトルのXを全体座標系で入力して下さい。"
            Case "Y軸Y"
                sCmd = "梁要素のY軸ベクトルのYを全体座標系で入力して下さい。"
            Case "Y軸Z"
                sCmd = "梁要素のY軸ベクトルのZを全体座標系で入力して下さい。"
            ' These are the ID columns, whose meaning depends on the row's input type.
            Case Else
                '分割指定時
                Select Case sContent
                    Case "CI"
                        Select Case sPropaty
                            Case "ID1"
                                sCmd = "分割するサーフェイス1のIDを入力して下さい。"
                            Case "ID2"
                                sCmd = "分割するサーフェイス2のIDを入力して下さい。"
                            Case Else
                                sCmd = ""
                        End Select
                    ' SU ignores the header key, so every unlisted column on an SU row, including
                    ' a blank-headed one, gets this projection prompt.
                    Case "SU"
                        sCmd = "投影先のサーフェイスIDと投影するカーブID入力して下さい。なお投影するカーブIDは投影先のサーフェイスIDを入力後に１つセルをブランクにして連続して入力して下さい。" &
                                MsgSq
                    Case "PA"
                        Select Case sPropaty
                            Case "ID1"
                                sCmd = "分割するサーフェイスIDを入力して下さい。"
                            Case "ID2"
                                ' For PA the ID2 column takes a direction flag, 0 for U or 1 for
                                ' V, not an ID.
                                sCmd = "カーブを育成する方向を0又は1で入力して下さい。" &
                                        "パラメトリック方向Uに沿って分割する場合は0をVに沿って分割する場合は1を入力して下さい。"
                            Case Else
                                sCmd = ""
                        End Select
                    Case "PS"
                        Select Case sPropaty
                            Case "ID1"
                                sCmd = "分割するサーフェイスIDを入力して下さい。"
                            Case "ID2"
                                sCmd = "分割1のポイントIDを入力して下さい。"
                            Case "ID3"
                                sCmd = "分割2のポイントIDを入力して下さい。"
                            Case Else
                                sCmd = ""
                        End Select
                    Case "EP"
                        Select Case sPropaty
                            Case "ID1"
                                sCmd = "分割するサーフェイスIDを入力して下さい。"
                            Case "ID2"
                                sCmd = "分割のポイントIDを入力して下さい。"
                            Case "ID3"
                                sCmd = "分割のカーブIDを入力して下さい。"
                            Case Else
                                sCmd = ""
                        End Select
                    ' PN and EN take their coordinates from the vector columns, so only ID1, plus
                    ' ID3 for EN, gets a prompt here.
                    Case "PN"
                        Select Case sPropaty
                            Case "ID1"
                                sCmd = "分割するサーフェイスIDを入力して下さい。"
                            Case Else
                                sCmd = ""
                        End Select
                    Case "EN"
                        Select Case sPropaty
                            Case "ID1"
                                sCmd = "分割するサーフェイスIDを入力して下さい。"
                            Case "ID3"
                                sCmd = "分割のカーブIDを入力して下さい。"
                            Case Else
                                sCmd = ""
                        End Select
                    Case Else
                        sCmd = ""
                End Select
        End Select

        ' Every branch assigns sCmd, so the result is a message or an empty string, never Nothing.
        Return sCmd
    End Function
End Module
