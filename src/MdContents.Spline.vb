' Builds the Japanese guidance text shown for one cell of the spline input grid. ContSpline reads
' the row's input-type code from column 0 and the column's three header rows. It picks a message
' by the header-row-0 text first, and for the generic ID columns by the type code. It returns an
' empty string when no case matches. Option Strict Off lets SprObj be late-bound to any Spread
' control that exposes ActiveSheet, and lets the cell value be compared against numeric Case
' codes.
Option Strict Off
Option Explicit On
Imports FarPoint.Win.Spread
Imports FarPoint.CalcEngine
Imports GrapeCity.Spreadsheet
Imports GrapeCity.Spreadsheet.Win
Imports GrapeCity.Spreadsheet.Data

Partial Module MdContents


    '------------------------------------------------------------------------------------------
    '　機能：入力スプレッドのコンテンツ表示のサブルーチン
    '　引数：SprObj      ：  Spread
    '      ：iRow        ：  行番号
    '      ：iCol        ：  列番号
    '　戻値：コンテンツ文字列
    '------------------------------------------------------------------------------------------
    Public Function ContSpline(ByVal SprObj As Object, ByVal iRow As Integer, ByVal iCol As Integer) As String
        ' StrTp starts empty, so any combination no branch handles returns an empty string rather
        ' than Nothing. That includes an inner Select that finds no matching case.
        Dim StrTp As String = ""
        Dim StrRowWk As String
        Dim StrRowTx As String
        Dim StrColWk As String
        Dim StrColWkU As String
        Dim StrColWkL As String

        ' Column 0 holds the row's input-type code. The messages suggest codes 60 to 66 are
        ' point-ID forms and 70 to 76 the matching coordinate forms. The last digit picks the
        ' shape: 0 and 1 plain points, 2 ellipse, 3 parabola, 4 hyperbola, 5 tangent, 6 blend.
        StrRowWk = SprObj.ActiveSheet.Cells(iRow, 0).value
        StrRowTx = SprObj.ActiveSheet.Cells(iRow, 0).Text
        ' The column variables hold the text of header rows 0, 1 and 2 in turn. Left and Right
        ' below slice this text.
        StrColWk = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text
        StrColWkU = SprObj.ActiveSheet.ColumnHeader.Cells(1, iCol).Text
        StrColWkL = SprObj.ActiveSheet.ColumnHeader.Cells(2, iCol).Text
        ' Columns whose header-row-0 text names a specific field get a fixed message here. Generic
        ' ID columns fall through to Case Else, where the row's type code decides the text.
        Select Case StrColWk
            Case "TYPE"
                StrTp = "スプラインの入力形式を選択して下さい。1文字目がPはポイントIDで入力、Nは節点座標で入力します。2文字目はF:投影ポイント、C:投影コントロールポイント、E:楕円、P:放物線、H:双曲線、T:接線、B:ブレンドの入力です。"
            Case "ID"
                ' The shared message text held in MsgId, MsgYb or MsgSq is appended after the
                ' prompt.
                StrTp = "カーブのIDを入力して下さい。" & MsgId
            Case "PID"
                StrTp = "梁プロパティのIDを入力して下さい。0以外を入力すると梁要素が作成されます。0を入力すると梁要素は作成されません。" & MsgYb
            Case "楕円半径1"
                ' Several shapes share this column, so the type code picks its meaning. It is an
                ' ellipse radius for 62 and 72, an asymptote angle for 64 and 74, and the first
                ' curve ID for blend rows 66 and 76. Any other code leaves the text empty.
                Select Case StrRowWk
                    Case 62, 72
                        StrTp = "ベクトルに沿った楕円半径をを入力して下さい。"
                    Case 64, 74
                        StrTp = "漸近線の角度を入力して下さい。"
                    Case 66, 76
                        StrTp = "第1カーブのIDを入力して下さい。"
                End Select
            Case "楕円半径2"
                Select Case StrRowWk
                    Case 62, 72
                        StrTp = "ベクトルの垂直に沿った楕円半径をを入力して下さい。"
                    Case 64, 74
                        StrTp = "頂点の高さを入力して下さい。"
                    Case 66, 76
                        StrTp = "第2カーブのIDを入力して下さい。"
                End Select
            Case "作図位置"
                ' Only ellipse and blend rows use this column. Parabola, hyperbola and tangent
                ' codes fall out of this Select with an empty result.
                Select Case StrRowWk
                    Case 62, 72
                        StrTp = "楕円は4つのスプラインが作図されます。作図位置を入力して下さい。0の場合は全て、1,2,3又は4の場合はスプライン1つ、12の場合のように組み合わせた場合は複数のスプラインが作成されます。"
                    Case 66, 76
                        StrTp = "ブレンドファクタを入力して下さい。"
                End Select
            Case "分割数"
                ' This message does not depend on the type code, so every row shows the same text
                ' for this column.
                StrTp = "サークルの分割数を入力して下さい。0にした場合は節点と梁要素は作成されません。"
            Case "Y軸X"
                StrTp = "梁要素のY軸ベクトルのXを全体座標系で入力して下さい。"
            Case "Y軸Y"
                StrTp = "梁要素のY軸ベクトルのYを全体座標系で入力して下さい。"
            Case "Y軸Z"
                StrTp = "梁要素のY軸ベクトルのZを全体座標系で入力して下さい。"
            Case Else
                ' Generic columns are headed ID1, ID2 and so on. Their meaning depends wholly on
                ' the shape, so the type code is tested first and the header text second.
                Select Case StrRowWk
                    Case 60, 61
                        StrTp = "ポイントIDを入力して下さい。" & MsgSq
                    Case 70, 71
                        ' Header row 1 gives the point number after its first three characters
                        ' and the value label in those three.
                        StrTp = Mid(StrColWkU, 4) & "点目の" & Left(StrColWkU, 3) & "値を入力して下さい。"
                    Case 62
                        If StrColWk = "ID1" Then
                            StrTp = "中心のポイントIDを入力して下さい。"
                        Else
                            ' Header row 2 is read again here and holds the same text as
                            ' StrColWkL. Its first five characters become the label of the
                            ' requested field.
                            StrTp = Left(SprObj.ActiveSheet.ColumnHeader.Cells(2, iCol).Text, 5) & "を入力して下さい。"
                        End If
                    Case 72
                        ' Ellipse coordinate columns whose header-row-1 text ends in "1" ask for
                        ' the centre point. Every other column uses the five-character label from
                        ' header row 2.
                        Select Case Right(StrColWkU, 1).ToString
                            Case "1"
                                StrTp = "中心の" & Left(StrColWkU, 3) & "値を入力して下さい。"
                            Case Else
                                StrTp = Left(SprObj.ActiveSheet.ColumnHeader.Cells(2, iCol).Text, 5) & "を入力して下さい。"
                        End Select
                    Case 63
                        Select Case StrColWk
                            Case "ID1"
                                StrTp = "放物線の頂点のポイントIDを入力して下さい。"
                            Case "ID2"
                                StrTp = "焦点のポイントIDを入力して下さい。"
                            Case "ID3"
                                StrTp = "放物線の終点の近接ポイントIDを入力して下さい。"
                        End Select
                    Case 73
                        ' The final digit of header row 1 picks the parabola point: 1 vertex, 2
                        ' focus, 3 the point near the end. Any other digit leaves the text empty.
                        Select Case Right(StrColWkU, 1).ToString
                            Case "1"
                                StrTp = "放物線の頂点の" & Left(StrColWkU, 3) & "値を入力して下さい。"
                            Case "2"
                                StrTp = "焦点の" & Left(StrColWkU, 3) & "値を入力して下さい。"
                            Case "3"
                                StrTp = "放物線の終点の近接点の" & Left(StrColWkU, 3) & "値を入力して下さい。"
                        End Select
                    Case 64
                        Select Case StrColWk
                            Case "ID1"
                                StrTp = "双曲線の頂点のポイントIDを入力して下さい。"
                            Case "ID2"
                                StrTp = "双曲線の終点の近接ポイントIDを入力して下さい。"
                            ' ID3 has no case here, so that column shows no guidance for point-ID
                            ' hyperbola rows. ID4 to ID6 take a direction label from header row 2.
                            Case "ID4", "ID5", "ID6"
                                StrTp = "頂点から焦点を向く" & Left(StrColWkL, 5) & "を入力して下さい。"
                        End Select
                    Case 74
                        ' Coordinate hyperbola columns come in groups of three: vertex, direction
                        ' toward the focus, and the point near the end. Each group's label is cut
                        ' from header row 2.
                        Select Case StrColWk
                            Case "ID1", "ID2", "ID3"
                                StrTp = "双曲線の頂点の" & Left(StrColWkL, 3) & "値を入力して下さい。"
                            Case "ID4", "ID5", "ID6"
                                StrTp = "頂点から焦点を向く" & Left(StrColWkL, 5) & "を入力して下さい。"
                            Case "ID7", "ID8", "ID9"
                                StrTp = "双曲線の終点の近接点の" & Left(StrColWkL, 3) & "値を入力して下さい。"
                        End Select
                    Case 65
                        Select Case StrColWk
                            Case "ID1"
                                StrTp = "始点のポイントIDを入力して下さい。"
                            Case "ID2"
                                StrTp = "終点のポイントIDを入力して下さい。"
                            Case "ID4", "ID5", "ID6", "ID10", "ID11", "ID12"
                                ' Only the last character of header row 2 is tested: "1" means
                                ' start point and "2" means end point.
                                Select Case Right(StrColWkL, 1).ToString
                                    Case "1"
                                        StrTp = "始点での接線成分の" & Left(StrColWkL, 5) & "を入力して下さい。"
                                    Case "2"
                                        StrTp = "終点での接線成分の" & Left(StrColWkL, 5) & "を入力して下さい。"
                                End Select
                        End Select
                    Case 75
                        Select Case StrColWk
                            Case "ID1", "ID2", "ID3"
                                ' The first three characters of header row 2 name the start-point
                                ' coordinate being requested.
                                StrTp = "始点の" & Left(SprObj.ActiveSheet.ColumnHeader.Cells(2, iCol).Text, 3) & "値を入力して下さい。"
                            Case "ID4", "ID5", "ID6", "ID10", "ID11", "ID12"
                                Select Case Right(StrColWkL, 1).ToString
                                    Case "1"
                                        StrTp = "始点での接線成分の" & Left(StrColWkL, 5) & "を入力して下さい。"
                                    Case "2"
                                        StrTp = "終点での接線成分の" & Left(StrColWkL, 5) & "を入力して下さい。"
                                End Select
                            Case "ID7", "ID8", "ID9"
                                ' ID7 to ID9 mirror ID1 to ID3 for the end point, so the same
                                ' three-character label rule applies.
                                StrTp = "終点の" & Left(StrColWkL, 3) & "値を入力して下さい。"
                        End Select
                    Case 66
                        ' Blend rows entered by point ID only have the two near-point ID columns.
                        ' Any other column stays empty.
                        Select Case StrColWk
                            Case "ID1"
                                StrTp = "カーブ1端の近接点のポイントIDを入力して下さい。"
                            Case "ID2"
                                StrTp = "カーブ2端の近接点のポイントIDを入力して下さい。"
                        End Select
                    Case 76
                        Select Case StrColWk
                            Case "ID1", "ID2", "ID3"
                                StrTp = "カーブ1端の近接点の" & Left(StrColWkL, 3) & "値を入力して下さい。"
                            Case "ID4", "ID5", "ID6"
                                StrTp = "カーブ2端の近接点の" & Left(StrColWkU, 3) & "値を入力して下さい。"
                        End Select
                    ' Codes outside 60 to 66 and 70 to 76 give no text for generic columns.
                    Case Else
                        StrTp = ""
                End Select
        End Select
        ' The caller receives either a full message or an empty string, never Nothing.
        Return StrTp
    End Function


End Module
