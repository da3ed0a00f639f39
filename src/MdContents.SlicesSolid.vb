' Builds the help message shown for a cell in the solid-slicing input sheet, chosen by the column
' being edited and the input type typed in column 0 of that row. It first matches the column's top
' header text and then, if nothing matched, its second header row, returning at the first hit.
' Each message is Japanese guidance text with one of the shared module message strings appended.
' An empty string means no help applies to that cell.
Option Strict Off
Option Explicit On
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports System.Runtime.InteropServices
Imports Femap
Imports System.Math
Partial Module MdContents
    '''<summary>ソリッド分割 PPL.NPL/サーフェイス分割 PMA,NMA/スライスフェイス選択</summary>
    Public Function ContSlicesSolid(SprObj As Object, iRow As Integer, iCol As Integer) As String
        Dim Mycell As Object, StrCell As String, StrSel As String, StrCol As String
        ' Starting empty means every path that matches nothing returns "" rather than Nothing.
        ContSlicesSolid = ""
        'メッセージの設定
        Mycell = SprObj.ActiveSheet.Cells(iRow, 0)
        ' StrSel is the row's input type from column 0, e.g. "PPL", "NPLX" or "PEM". Every
        ' type-dependent branch below compares against it.
        StrSel = Mycell.Text
        StrCol = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text
        ' Mycell is reused from here on to hold the active sheet, so the second header lookups can
        ' go through it.
        Mycell = SprObj.ActiveSheet
        Select Case StrCol
            Case "TYPE"
                ContSlicesSolid = "ソリッド分割の入力形式を選択して下さい。" & _
                                  "PPL.NPL:スライス、PMA,NMA:スライスマッチ、AL:フェイスに沿ったスライス、PEM,NEM:フェイスの埋め込みの入力です。"
                Exit Function
            Case "ID"
                ContSlicesSolid = "ソリッド分割のIDを入力して下さい。" & MsgId
                Exit Function
            Case "削除"
                ContSlicesSolid = "ソリッド分割後にソリッドの削除方法を選択してください。なしを選択した場合のソリッドのIDは大小の場合は選択した値の大のIDがスライス元のID(IDn)となり、小がスライスID(ID)となります。小大の場合はスライス元とスライスIDが逆になります。" & MsgYb
                Exit Function
            ' When StrSel is not AL, PEM or NEM, this case ends without a message. Control then
            ' falls through to the second-row header check, which usually returns "".
            Case "サーフェイスID"
                If StrSel = "AL" Then
                    ContSlicesSolid = "ソリッドの分割に使用するサーフェイスIDを入力して下さい。" & MsgNb
                    Exit Function
                End If
                If StrSel = "PEM" OrElse StrSel = "NEM" Then
                    ContSlicesSolid = "ソリッドの埋め込みに使用するサーフェイスIDを入力して下さい。" & MsgNb
                    Exit Function
                End If
            Case "座標系"
                If StrSel = "NPL" OrElse StrSel = "NMA" OrElse StrSel = "NEM" Then
                    ContSlicesSolid = "座標系を選択してください。" & MsgYb
                    Exit Function
                End If
            ' The header text has an embedded line feed, so a match needs exactly "オフセット/", vbLf
            ' and "面座標".
            Case "オフセット/" & vbLf & "面座標"
                If StrSel = "PEM" OrElse StrSel = "NEM" Then
                    ContSlicesSolid = "サーフェイスをソリッドに埋め込む深さを入力して下さい。" & MsgYb
                    Exit Function
                Else
                    Select Case StrSel
                        Case "NPLX", "NPLY", "NPLZ"
                            ' For "NPLY", Substring(3, 1) gives "Y", so the message asks for the Y
                            ' coordinate of the slicing plane.
                            ContSlicesSolid = "スライスする面の" & StrSel.Substring(3, 1) & "座標値を入力して下さい。" & MsgYb
                            Exit Function
                    End Select
                End If
            Case Else
                ' Padding with two spaces keeps Substring(0, 2) from throwing on a header shorter
                ' than two characters. Exact "ID" was already caught above, so this branch sees
                ' longer headers that start with "ID".
                Select Case (StrCol & Space(2)).Substring(0, 2)
                    Case "ID"
                        Select Case StrSel
                            Case "PPL", "PPLX", "PPLY", "PPLZ", "NPL", "NPLX", "NPLY", "NPLZ", "PMA", "NMA"
                                ContSlicesSolid = "スライスするソリッドIDを入力して下さい。" & MsgSq
                                Exit Function
                            ' Any other type ends the function here with "". The second-row
                            ' headers are never checked for these columns.
                            Case Else
                                ContSlicesSolid = ""
                                Exit Function
                        End Select
                    Case Else
                End Select

        End Select
        ' This second lookup runs only when the first Select returned nothing. It keys on header
        ' row 1, which holds per-column labels such as "P1/X", "Y" and "Z".
        Select Case Mycell.ColumnHeader.Cells(1, iCol).Text
            Case "埋込方向"
                ContSlicesSolid = "サーフェイスをソリッドに埋め込むとき、その埋め込み方向を決めるオプションを選択して下さい。" & MsgNb
                Exit Function
            Case "カーブ選択"
                ContSlicesSolid = "サーフェイスのどのカーブを埋め込みに使用するかを決めるオプションを選択して下さい。" & MsgYb
                Exit Function
            ' For "P1/X", PPLX/PPLY/PPLZ ask for a plane point ID. Types not listed here fall
            ' through and return "".
            Case "P1/X"
                Select Case StrSel
                    Case "PPL", "PMA"
                        ContSlicesSolid = "基点のポイントIDを入力して下さい。" & MsgNb
                        Exit Function
                    Case "PPLX", "PPLY", "PPLZ"
                        ContSlicesSolid = "スライスする面のポイントIDを入力して下さい。" & MsgYb
                        Exit Function
                    Case "NPL", "NMA"
                        ContSlicesSolid = "基点のX座標値を入力して下さい。" & MsgNb
                        Exit Function
                    Case "PEM"
                        ContSlicesSolid = "先端のポイントIDを入力して下さい。" & MsgNb
                        Exit Function
                    Case "NEM"
                        ContSlicesSolid = "先端のX座標値を入力して下さい。" & MsgNb
                        Exit Function
                End Select
            Case "P2/X"
                Select Case StrSel
                    Case "PPL", "PMA"
                        ContSlicesSolid = "スライス断面の法線ベクトルを作成するポイント1のポイントIDを入力して下さい。" & MsgNb
                        Exit Function
                    Case "NPL", "NMA"
                        ContSlicesSolid = "スライス断面の法線ベクトルを作成するポイント1のX座標値を入力して下さい。" & MsgNb
                        Exit Function
                    Case "PEM"
                        ContSlicesSolid = "先端のポイントIDを入力して下さい。" & MsgNb
                        Exit Function
                    Case "NEM"
                        ContSlicesSolid = "先端のX座標値を入力して下さい。" & MsgNb
                        Exit Function
                End Select
            Case "P3/X"
                Select Case StrSel
                    Case "PPL", "PMA"
                        ContSlicesSolid = "スライス断面の法線ベクトルを作成するポイント2のポイントIDを入力して下さい。" & MsgNb
                        Exit Function
                    Case "NPL", "NMA"
                        ContSlicesSolid = "スライス断面の法線ベクトルを作成するポイント2のX座標値を入力して下さい。" & MsgNb
                        Exit Function
                End Select
            Case "Y"
                ' A Y column finds its group by reading header row 0 one column to the left. If
                ' that text is "基点", the base-point message is returned whatever the input type.
                If Mycell.ColumnHeader.Cells(0, iCol - 1).Text = "基点" Then
                    ContSlicesSolid = "基点のY座標値を入力して下さい。" & MsgNb
                    Exit Function
                End If
                Select Case StrSel
                    Case "NPL", "NMA"
                        ' For NPL and NMA, the group label to the left picks between point 1 and
                        ' point 2 of the plane normal. Any other label gives no message.
                        If Mycell.ColumnHeader.Cells(0, iCol - 1).Text = "ポイント1/先端" Then
                            ContSlicesSolid = "スライス断面の法線ベクトルを作成するポイント1のY座標値を入力して下さい。" & MsgNb
                            Exit Function
                        ElseIf Mycell.ColumnHeader.Cells(0, iCol - 1).Text = "ポイント2" Then
                            ContSlicesSolid = "スライス断面の法線ベクトルを作成するポイント2のY座標値を入力して下さい。" & MsgNb
                            Exit Function
                        End If
                    Case "NEM"
                        If Mycell.ColumnHeader.Cells(0, iCol - 1).Text = "ポイント1/先端" Then
                            ContSlicesSolid = "先端のY座標値を入力して下さい。" & MsgNb
                            Exit Function
                        End If
                End Select
            Case "Z"
                ' A Z column reads header row 0 two columns to the left, mirroring the Y lookup
                ' one column further over.
                If Mycell.ColumnHeader.Cells(0, iCol - 2).Text = "基点" Then
                    ContSlicesSolid = "基点のZ座標値を入力して下さい。" & MsgNb
                    Exit Function
                End If
                Select Case StrSel
                    Case "NPL", "NMA"
                        If Mycell.ColumnHeader.Cells(0, iCol - 2).Text = "ポイント1/先端" Then
                            ContSlicesSolid = "スライス断面の法線ベクトルを作成するポイント1のZ座標値を入力して下さい。" & MsgNb
                            Exit Function
                        ElseIf Mycell.ColumnHeader.Cells(0, iCol - 2).Text = "ポイント2" Then
                            ContSlicesSolid = "スライス断面の法線ベクトルを作成するポイント2のZ座標値を入力して下さい。" & MsgNb
                            Exit Function
                        End If
                    Case "NEM"
                        If Mycell.ColumnHeader.Cells(0, iCol - 2).Text = "ポイント1/先端" Then
                            ContSlicesSolid = "先端のZ座標値を入力して下さい。" & MsgNb
                            Exit Function
                        End If
                End Select
        End Select
        ' This is reached only when no case returned a message, so the result below is always
        ' empty.
        Mycell = Nothing
        ContSlicesSolid = ""
    End Function
End Module
