' Adjusts one row of the solid slice sheets from the type code in the row's first cell. For each
' column it works out a Boolean and passes it to SprSetFocus. SprFormatSliceSolid clears the row
' from column 4 on, builds those flags from the code, puts a radio-style combo box on column 2 and
' picks number formats. SprFormatSliceSolidDirmode chooses the flags for columns 6 to 13 from the
' mode in column 4. Both use late binding, which Option Strict Off allows, and return an empty
' string on success or error text with the stack trace.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType

Partial Module MdSprChange
#Region "スプレッド操作関連"
    '==========================================================================================
    '   機能：｢ソリッド分割｣シートのフォーカス設定を行う関数
    ' 引数：SprObj       :(I)  スプレッドシートオブジェクト
    '       IdxRow       :(I)  行
    ' 戻値：エラーメッセージ返す
    Public Function SprFormatSliceSolid(ByVal SprObj As Object, ByVal IdxRow As Integer) As String
        Try
            ' One flag per column of the active sheet, all False to start; only the cases below
            ' set entries, and every index must stay below ColumnCount.
            Dim Lock(SprObj.ActiveSheet.ColumnCount - 1) As Boolean
            Dim cellTN As New NumberCellType '空白セル用
            Dim cellTG As New GeneralCellType '数値用
            cellTN.DecimalPlaces = 0
            cellTG.FormatString = "0.0#####"
            Dim cellTCB As New FarPoint.Win.Spread.CellType.ComboBoxCellType

            ' メニュー用コンボボックス項目設定
            Dim items() As String
            With SprObj.ActiveSheet
                Dim sChk As String = .Cells(IdxRow, 0).Text
                ' A row with no code is left exactly as it is and counts as success.
                If sChk.Length = 0 Then Return ""
                ' Columns 4 onward are blanked before any flags are set, so switching a row to
                ' another code drops its old entries.
                For Col As Integer = 4 To .ColumnCount - 1
                    .Cells(IdxRow, Col).text = ""
                Next Col
                Select Case sChk
                    Case "PPL", "NPL", "PMA", "NMA"
                        Select Case sChk
                            Case "PPL", "PMA"
                                ' Step 3 marks columns 8, 11 and 14 for PPL and PMA, while NPL and
                                ' NMA below mark column 7 and every column from 8 to 16.
                                For i As Integer = 8 To 16 Step 3
                                    Lock(i) = True
                                Next
                            Case "NPL", "NMA"
                                Lock(7) = True
                                For i As Integer = 8 To 16
                                    Lock(i) = True
                                Next
                        End Select
                    Case "PPLX", "PPLY", "PPLZ"
                        Lock(8) = True
                    Case "NPLX", "NPLY", "NPLZ"
                        Lock(6) = True
                    Case "AL"
                        Lock(3) = True
                    Case "PEM", "NEM"
                        Lock(3) = True
                        Lock(4) = True
                        Lock(5) = True
                        Lock(6) = True
                        If sChk = "PEM" Then
                            ' PEM marks columns 8 and 11; NEM marks column 7 and 8 through 13;
                            ' both also mark columns 3 to 6.
                            For i As Integer = 8 To 13 Step 3
                                Lock(i) = True
                            Next
                        ElseIf sChk = "NEM" Then
                            Lock(7) = True
                            For i As Integer = 8 To 13
                                Lock(i) = True
                            Next
                        End If
                        Lock(3) = True
                End Select
                Select Case sChk
                    Case "PPLX", "PPLY", "PPLZ", "NPLX", "NPLY", "NPLZ", "PPL", "NPL", "PMA", "NMA"
                        ' Because Lock is sized from ColumnCount, these codes need at least 116
                        ' columns; with fewer the index fails and the Catch returns the error
                        ' text.
                        For Col As Integer = 17 To 115
                            Lock(Col) = True
                        Next
                End Select

                'セルタイプはコンボボックス（ラジオ処理用）
                items = New String() {"あり体積小", "あり体積大", _
                                      "あり重心X大", "あり重心X小", "あり重心Y大", "あり重心Y小", "あり重心Z大", "あり重心Z小", _
                                      "なし体積大小", "なし体積小大", "なし重心X大小", "なし重心X小大", _
                                      "なし重心Y大小", "なし重心Y小大", "なし重心Z大小", "なし重心Z小大"}
                cellTCB.Items = items '表示される文字列
                ' Values pair with the items by position: positive for the あり entries, negative
                ' for the なし entries, tens 0, 1, 2, 3 for 体積, X, Y, Z, so あり重心Y小 is 22 and なし重心Y小大
                ' is -22; the Integers become strings under Option Strict Off.
                cellTCB.ItemData = New String() {1, 2, 11, 12, 21, 22, 31, 32, -1, -2, -11, -12, -21, -22, -31, -32} '文字列の値
                ' With ItemData as the editor value, the cell holds the number above rather than
                ' the shown text.
                cellTCB.EditorValue = EditorValue.ItemData
                .Columns(2).CellType = cellTCB

                ' Columns 0 to 2 are never passed to SprSetFocus; every other column gets its
                ' flag, False where no case set it.
                For Col As Integer = 3 To .ColumnCount - 1
                    SprSetFocus(SprObj, IdxRow, Col, Lock(Col))
                Next Col

                ' 要素面寸法は数字だけ
                Select Case sChk
                    ' The XYZ plate codes only retype column 8, to a NumberCellType with 0
                    ' decimals.
                    Case "PPLX", "PPLY", "PPLZ"
                        .Cells(IdxRow, 8).CellType = cellTN
                        'すべて数字セル戻す
                    Case Else
                        ' Columns 8, 11 and 14 get 0 decimals for PPL, PMA and PEM and the
                        ' 0.0##### general format for NPL, NMA and NEM; AL and unlisted codes keep
                        ' their current types.
                        For Col As Integer = 8 To 16 Step 3
                            Select Case sChk
                                Case "PPL", "PMA", "PEM"
                                    .Cells(IdxRow, Col).CellType = cellTN
                                Case "NPL", "NMA", "NEM"
                                    .Cells(IdxRow, Col).CellType = cellTG
                            End Select
                        Next
                End Select
            End With

            Return ""

        Catch ex As Exception
            Return "｢ソリッド分割｣シートのフォーカス設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ' MOD_2022/06/15
    '==========================================================================================
    '   機能：｢ソリッド分割(指向性あり)｣シートのフォーカス設定を行う関数
    ' 引数：SprObj       :(I)  スプレッドシートオブジェクト
    '       IdxRow       :(I)  行
    ' 戻値：エラーメッセージ返す
    Public Function SprFormatSliceSolidDirmode(ByVal SprObj As Object, ByVal IdxRow As Integer) As String
        Try
            With SprObj.ActiveSheet
                ' Same early exit as above: no code in column 0 means nothing changes.
                If .Cells(IdxRow, 0).Text.Length = 0 Then Return ""
                For Col As Integer = 6 To 13
                    ' Mode 0 passes False for columns 6 to 13, mode 2 passes True only for column
                    ' 6, and any other value leaves these columns untouched.
                    Select Case .Cells(IdxRow, 4).Value
                        Case 0
                            SprSetFocus(SprObj, IdxRow, Col, False)
                        Case 1
                            If Col = 6 Then
                                SprSetFocus(SprObj, IdxRow, Col, False)
                            Else
                                ' For code 203 in mode 1, only columns 8 and 11 get True; VB's Mod
                                ' keeps the sign, so column 7 gives -1 and stays False.
                                If .Cells(IdxRow, 0).Value = 203 Then
                                    ' 203:｢FSI 77｣に選択しされた場合、モード変更ができるように
                                    If (Col - 8) Mod 3 = 0 Then
                                        SprSetFocus(SprObj, IdxRow, Col, True)
                                    Else
                                        SprSetFocus(SprObj, IdxRow, Col, False)
                                    End If
                                Else
                                    ' すべて入力可能にする
                                    SprSetFocus(SprObj, IdxRow, Col, True)
                                End If
                            End If
                        Case 2
                            If Col = 6 Then
                                SprSetFocus(SprObj, IdxRow, Col, True)
                            Else
                                SprSetFocus(SprObj, IdxRow, Col, False)
                            End If
                    End Select
                Next
            End With

            Return ""
        Catch ex As Exception
            Return "｢ソリッド分割｣シートのフォーカス設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
#End Region
End Module
