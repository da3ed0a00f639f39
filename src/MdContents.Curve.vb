' Builds the Japanese guidance message for one cell of the curve input sheet. ContCurve reads the
' row's input-form code from column 0 and the header text of column iCol, then picks the message
' by header and, for point and coordinate columns, also by code. Point-ID columns match codes
' 20–25, and coordinate columns match codes 30–35. Any combination without a message ends at label
' Z and returns an empty string.
Partial Module MdContents
    Public Function ContCurve(ByVal SprObj As Object, ByVal iRow As Integer, ByVal iCol As Integer) As String
        ' The value in column 0 is the form code that the point and coordinate branches test, for
        ' example 22 in the radius column gives the radius prompt.
        Dim strInKbn As String = SprObj.ActiveSheet.cells(iRow, 0).value
        Dim type As String = SprObj.ActiveSheet.Cells(iRow, 0).Text
        Dim strHead As String = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text
        Select Case strHead
            Case "TYPE" : Return "カーブの入力形式を選択して下さい。1文字目がPはポイントID、Nは節点座標で入力します。2文字目以降は3P:3点、CSE:中心、始点と終点、SER:始点、終点と半径、SEA:始点、終点と角度、CSA:中心、始点と角度、CSL:中心、始点と長さの入力です。"
            Case "ID" : Return "カーブのIDを入力して下さい。" & MsgId
            Case "PID" : Return "梁プロパティのIDを入力して下さい。0以外を入力すると梁要素が作成されます。0を入力すると梁要素は作成されません。" & MsgYb
            Case "ポイント1"
                Select Case strInKbn
                    Case 20 : Return "1点目のポイントIDを入力して下さい。"
                    Case 21, 24, 25 : Return "中心のポイントIDを入力して下さい。"
                    Case 22, 23 : Return "始点のポイントIDを入力して下さい。"
                    Case Else : GoTo Z
                End Select
            Case "ポイント2"
                Select Case strInKbn
                    Case 20 : Return "2点目のポイントIDを入力して下さい。"
                    Case 21, 24, 25 : Return "始点のポイントIDを入力して下さい。"
                    Case 22, 23 : Return "終点のポイントIDを入力して下さい。"
                    Case Else : GoTo Z
                End Select
            ' This one column holds the third point, radius, angle or chord length, depending on
            ' the form; coordinate forms 32–35 also read it.
            Case "P3/R/A/L"
                Select Case strInKbn
                    Case 20 : Return "3点目のポイントIDを入力して下さい。"
                    Case 21 : Return "終点のポイントIDを入力して下さい。"
                    Case 22, 32 : Return "半径を入力して下さい。"
                    Case 23, 24, 33, 34 : Return "角度を入力して下さい。"
                    Case 25, 35 : Return "弦の長さを入力して下さい。"
                    Case Else : GoTo Z
                End Select
            Case "分割数" : Return "カーブの分割数を入力して下さい。0にした場合は節点と梁要素は作成されません。"
            Case "Y軸X" : Return "梁要素のY軸ベクトルのXを全体座標系で入力して下さい。"
            Case "Y軸Y" : Return "梁要素のY軸ベクトルのYを全体座標系で入力して下さい。"
            Case "Y軸Z" : Return "梁要素のY軸ベクトルのZを全体座標系で入力して下さい。"
            Case Else
                ' Coordinate headers are told apart by their last character, and the first three
                ' characters of the header are quoted in the message.
                Select Case Right(strHead, 1).ToString
                    Case "1"
                        Select Case strInKbn
                            Case 30 : Return Right(strHead, 1) & "点目の" & Left(strHead, 3) & "値を入力して下さい。"
                            Case 31, 34, 35 : Return "中心ポイントの" & Left(strHead, 3) & "値を入力して下さい。"
                            Case 32, 33 : Return "始点ポイントの" & Left(strHead, 3) & "値を入力して下さい。"
                            Case Else : GoTo Z
                        End Select
                    Case "2"
                        Select Case strInKbn
                            Case 30 : Return Right(strHead, 1) & "点目の" & Left(strHead, 3) & "値を入力して下さい。"
                            Case 31, 34, 35 : Return "始点ポイントの" & Left(strHead, 3) & "値を入力して下さい。"
                            Case 32, 33 : Return "終点ポイントの" & Left(strHead, 3) & "値を入力して下さい。"
                            Case Else : GoTo Z
                        End Select
                    ' Only forms 30 and 31 take a third coordinate point, since 32–35 put their
                    ' third value in the P3/R/A/L column.
                    Case "3"
                        Select Case strInKbn
                            Case 30 : Return Right(strHead, 1) & "点目の" & Left(strHead, 3) & "値を入力して下さい。"
                            Case 31 : Return "終点ポイントの" & Left(strHead, 3) & "値を入力して下さい。"
                            Case Else : GoTo Z
                        End Select
                    Case Else : GoTo Z
                End Select
        End Select
' Unmatched header or code combinations jump here and give no guidance.
Z:      'TYPEが全てCase Elseの場合
        Return ""
    End Function
End Module
