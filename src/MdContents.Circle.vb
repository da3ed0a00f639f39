' Builds the guidance text for one cell of the circle input sheet from two inputs: the header text
' of the given column and the type code in column 0 of the given row. Fixed headers get a fixed
' message. A header ending in 1, 2 or 3 gets a message built from that digit and the header's
' first three characters. Any header and type pair not matched returns an empty string. Option
' Strict Off is what lets SprObj be used late bound and lets a string code be compared with
' numeric Case values.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType

Partial Module MdContents

    ''' <summary>
    ''' SprObj is late bound, so it must expose ActiveSheet with Cells and ColumnHeader. iRow
    ''' selects the type code and iCol selects the header, so one row can give a different message
    ''' in each column.
    ''' </summary>
    Public Function ContCircle(SprObj As Object, iRow As Integer, iCol As Integer) As String

        With SprObj.ActiveSheet
            ' The cell's Value, not its displayed Text, is what the Case values below are matched
            ' against. Because it is a String compared with numbers, it is converted numerically:
            ' "40" matches Case 40, while text that is not numeric fails the conversion.
            Dim ContTypeID As String = .cells(iRow, 0).value
            Dim ContType As String = .Cells(iRow, 0).Text
            ' Only header row 0 is read, and its text must match the Case labels exactly,
            ' including the Japanese ones.
            Dim InpDataName As String = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text

            Select Case InpDataName
                Case "TYPE"
                    ContCircle = "サークルの入力形式を選択して下さい。1文字目がPはポイントID、Nは節点座標、Cはカーブで入力します。2文字目以降は3P:3点、2PE:中心と半径の通る点、2PD:直径の2点、CPD:中心と直径、CPR:中心と半径、2PR:2点と半径、C:中心と接線、CR:2接線と半径、R:円と半径の入力です。"
                Case "ID"
                    ' Module text MsgId is appended to the ID prompt, and MsgYb to the property
                    ' prompt below.
                    ContCircle = "カーブのIDを入力して下さい。" & MsgId
                Case "PID"
                    ContCircle = "梁プロパティのIDを入力して下さい。0以外を入力すると梁要素が作成されます。0を入力すると梁要素は作成されません。" & MsgYb

                Case "P1/C1"
                    ' In the P1/C1 and P2/C2 columns only codes from 40 to 48 produce text. The
                    ' P3/R/D column also answers 53 to 55, and any other code gets an empty
                    ' prompt.
                    Select Case ContTypeID
                        Case 40, 45
                            ContCircle = "1点目のポイントIDを入力して下さい。"
                        Case 41, 43, 44, 46
                            ContCircle = "中心のポイントIDを入力して下さい。"
                        Case 42
                            ContCircle = "直径の1点目のポイントIDを入力して下さい。"
                        Case 47
                            ContCircle = "1つ目のカーブ又はサークルのIDを入力して下さい。"
                        Case 48
                            ContCircle = "同心円のカーブ又はサークルのIDを入力して下さい。"
                        Case Else
                            ContCircle = ""
                    End Select

                Case "P2/C2"
                    Select Case ContTypeID
                        Case 40, 45
                            ContCircle = "2点目のポイントIDを入力して下さい。"
                        Case 41
                            ContCircle = "半径の通るポイントIDを入力して下さい。"
                        Case 42
                            ContCircle = "直径の2点目のポイントIDを入力して下さい。"
                        Case 46
                            ContCircle = "1点目のポイントを中心とするカーブ又はサークルのIDを入力して下さい。"
                        Case 47
                            ContCircle = "2つ目のカーブ又はサークルのIDを入力して下さい。"
                        Case 46
                            ContCircle = "接線のカーブ又はサークルのIDを入力して下さい。"
                        Case Else
                            ContCircle = ""
                    End Select

                Case "P3/R/D"
                    Select Case ContTypeID
                        Case 40
                            ContCircle = "3点目のポイントIDを入力して下さい。"
                        Case 42
                            ContCircle = ""
                        Case 43, 53
                            ContCircle = "直径を入力して下さい。"
                        Case 44, 45, 47, 48, 54, 55
                            ContCircle = "半径を入力して下さい。"
                        Case Else
                            ContCircle = ""
                    End Select

                Case "分割数"
                    ContCircle = "サークルの分割数を入力して下さい。0にした場合は節点と梁要素は作成されません。"

                Case "Y軸X"
                    ContCircle = "梁要素のY軸ベクトルのXを全体座標系で入力して下さい。"

                Case "Y軸Y"
                    ContCircle = "梁要素のY軸ベクトルのYを全体座標系で入力して下さい。"

                Case "Y軸Z"
                    ContCircle = "梁要素のY軸ベクトルのZを全体座標系で入力して下さい。"

                Case Else
                    ' For example, a header ending in "2" on a row with code 52 gives the second
                    ' diameter point prompt, naming the header's first three characters. Codes 50
                    ' and 55 instead put the digit itself in front of the point text. A header
                    ' ending in any other character returns an empty string.
                    Select Case Right(InpDataName, 1).ToString
                        Case "1"
                            Select Case ContTypeID
                                Case 50, 55
                                    ContCircle = Right(InpDataName, 1) & "点目の" & Left(InpDataName, 3) & "値を入力して下さい。"
                                Case 51, 53, 54, 56
                                    ContCircle = "中心ポイントの" & Left(InpDataName, 3) & "値を入力して下さい。"
                                Case 52
                                    ContCircle = "直径の1点目のポイントの" & Left(InpDataName, 3) & "値を入力して下さい。"
                                Case Else
                                    ContCircle = ""
                            End Select
                        Case "2"
                            Select Case ContTypeID
                                Case 50, 55
                                    ContCircle = Right(InpDataName, 1) & "点目の" & Left(InpDataName, 3) & "値を入力して下さい。"
                                Case 51
                                    ContCircle = "半径の通るポイントの" & Left(InpDataName, 3) & "値を入力して下さい。"
                                Case 52
                                    ContCircle = "直径の2点目のポイントの" & Left(InpDataName, 3) & "値を入力して下さい。"
                                Case Else
                                    ContCircle = ""
                            End Select
                        ' Only code 50 has a third point here, so every other code returns an
                        ' empty string.
                        Case "3"
                            Select Case ContTypeID
                                Case 50
                                    ContCircle = Right(InpDataName, 1) & "点目の" & Left(InpDataName, 3) & "値を入力して下さい。"
                                Case Else
                                    ContCircle = ""
                            End Select
                        Case Else
                            ContCircle = ""
                    End Select
            End Select
        End With

    End Function

End Module
