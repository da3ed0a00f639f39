' Sets up one row of the curve or circle sheet of a FarPoint Spread control from the key code in
' column 0 of that row. Each function clears columns 3 onward. It then derives Boolean flags from
' the key, passes them to SprSetFocus for single columns and SprSetFocus2 for column ranges, and
' gives column 5 either a whole-number cell type or a general cell type with a decimal format.
' Both functions return an empty string on success or when the key is empty, and otherwise an
' error text with the exception message and stack trace, so callers must check the returned
' string.
Imports FarPoint.Win
Imports FarPoint.Win.Spread.CellType

Partial Module MdSprChange

    ''' <summary>
    ''' The sheet is reached by late binding through the passed object's ActiveSheet. Example: key
    ''' "P3P" passes True for columns 3-4, False for 6-11 and False for 12-14, while "N3P" passes
    ''' False, True and True.
    ''' </summary>
    Public Function SprFormatCurve(ByVal SprObj As Object, ByVal IdxRow As Integer) As String
        Dim wFlgInput As Boolean

        Try
            ' Column 5 gets the zero-decimal number type only for some keys; the general type
            ' shows one required decimal and up to five optional ones.
            Dim FmtNumeric As New NumberCellType
            Dim FmtString As New GeneralCellType
            FmtNumeric.DecimalPlaces = 0
            FmtString.FormatString = "0.0#####"

            '「SprData」のフォーカス位置設定をする。
            Dim MySheet As Object = SprObj.ActiveSheet

            Dim wKeyWord As String = MySheet.Cells(IdxRow, 0).Text '手動／自動フィルダーズ

            ' An empty key returns before anything is cleared, so the row keeps its contents.
            If MySheet.Cells(IdxRow, 0).Text.length = 0 Then
                Return ""
            End If

            ' Clearing every cell from column 3 to the last column keeps values entered under a
            ' previous key from staying in the row.
            For z001 As Integer = 3 To MySheet.ColumnCount - 1
                MySheet.Cells(IdxRow, z001).text = ""
            Next

            '４列目　幾何補正
            wFlgInput = (MySheet.Cells(IdxRow, 0).Text.Substring(0, 1) = "P")    'Pはピッチ数入力可
            ' Only the first character is tested, and the later negation passes the opposite flag
            ' to columns 6-11.
            SprSetFocus2(SprObj, IdxRow, 3, 4, wFlgInput)

            '５列目　個数
            If wKeyWord = "N3P" OrElse wKeyWord = "NCSE" Then
                SprSetFocus(SprObj, IdxRow, 5, False)           'N3P,NCSEは不可
            Else
                SprSetFocus(SprObj, IdxRow, 5, True)            '自動
                ' Only this Select trims the key; the N3P and NCSE comparisons use the untrimmed
                ' text.
                Select Case MySheet.Cells(IdxRow, 0).Text.Trim
                    Case "P3P", "PCSE"
                        MySheet.cells(idxRow, 5).CellType = FmtNumeric
                    Case Else
                        MySheet.cells(idxRow, 5).CellType = FmtString
                End Select
            End If

            '６－１１列目
            wFlgInput = Not wFlgInput                                       '4列目が手動なら自動
            SprSetFocus2(SprObj, IdxRow, 6, 11, wFlgInput)

            '１２－１４列目
            If wKeyWord = "N3P" OrElse wKeyWord = "NCSE" Then
                wFlgInput = True                                            'N3P,NCSEは中間ステップ入力可
            Else
                wFlgInput = False
            End If
            SprSetFocus2(SprObj, IdxRow, 12, 14, wFlgInput)

            MySheet = Nothing

            Return ""

        Catch ex As Exception
            Return "｢カーブ｣シートのフォーカス設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    ''' <summary>
    ''' Unlike the curve version, columns 3 and 4 get separate flags, taken from the first character
    ''' and from the next three characters of the key.
    ''' </summary>
    Public Function SprFormatCircle(ByVal SprObj As Object, ByVal IdxRow As Integer) As String
        Dim wFlgInput1 As Boolean
        Dim wFlgInput2 As Boolean

        Try
            Dim FmtNumeric As New NumberCellType
            Dim FmtString As New GeneralCellType
            FmtNumeric.DecimalPlaces = 0
            FmtString.FormatString = "0.0#####"

            '「SprData」のフォーカス位置設定をする。
            Dim MySheet As Object = SprObj.ActiveSheet

            Dim wKeyWord As String = MySheet.Cells(IdxRow, 0).Text '手動／自動フィルダーズ
            If wKeyWord.Length = 0 Then
                Return ""
            End If

            For z001 As Integer = 3 To MySheet.ColumnCount - 1
                MySheet.Cells(IdxRow, z001).text = ""
            Next

            ' An unknown first character or tail only shows a message box, and the code then
            ' continues with the flags at their default of False.
            Select Case MySheet.Cells(IdxRow, 0).Text.Substring(0, 1)
                Case "P", "C"
                    wFlgInput1 = True                                        'ピッチ数,直径は入力可

                    ' Appending two spaces lets short keys yield three characters: "PC" gives "C
                    ' ", "P3P" gives "3P " and "N2PD" gives "2PD".
                    Select Case (MySheet.Cells(IdxRow, 0).Text & "  ").Substring(1, 3)
                        Case "3P ", "2P ", "2PD", "2PR", "C  ", "CR "
                            wFlgInput2 = True                               '１３列目はピッチ数入力可
                        Case "CPD", "CPR", "R  "
                            wFlgInput2 = False                              '１３列目はピッチ数入力不可
                        Case Else
                            MessageBox.Show("プログラムエラー。｢サークル｣シートのフォーカス設定でキーが間違っています。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End Select
                Case "N"
                    wFlgInput1 = False                                    'ピッチ数,直径は入力不可
                    ' Among N keys, only the "C  " tail (key "NC") sets column 4's flag; every
                    ' other N key leaves it False.
                    If (MySheet.Cells(IdxRow, 0).Text & "  ").Substring(1, 3) = "C  " Then
                        wFlgInput2 = True                                 '１３列目はピッチ数入力可
                    End If
                Case Else
                    MessageBox.Show("プログラムエラー。｢サークル｣シートのフォーカス設定でキーが間違っています。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Select
            SprSetFocus(SprObj, IdxRow, 3, wFlgInput1)                  'ピッチ数入力可
            SprSetFocus(SprObj, IdxRow, 4, wFlgInput2)                  'ピッチ数入力可


            '５列目　個数
            Select Case wKeyWord
                Case "P2P", "P2PD", "PC", "N3P", "N2P", "N2PD", "NCSE"
                    SprSetFocus(SprObj, IdxRow, 5, False)            'P2P,P2PD,PC,N3P,N2P,N2PD,NCSEは入力不可
                Case Else
                    SprSetFocus(SprObj, IdxRow, 5, True)             '自動
                    If wKeyWord = "P3P" Then
                        MySheet.cells(idxRow, 5).CellType = FmtNumeric
                    Else
                        MySheet.cells(idxRow, 5).CellType = FmtString
                    End If
            End Select

            '６－８列目
            Dim wIdx As String = wKeyWord.Substring(0, 1)
            If wIdx = "N" Then wFlgInput1 = True Else wFlgInput1 = False    'Nの時のみキー入力可
            SprSetFocus2(SprObj, IdxRow, 6, 8, wFlgInput1)                  '6-8列目のフォーカスを設定する。

            '９－１１列目
            wIdx = (wKeyWord & "  ").Substring(0, 3)                        '先頭3文字を取り出す。
            If wIdx = "N3P" OrElse wIdx = "N2P" Then                        'N3P,N2Pは入力可
                wFlgInput1 = True
            Else                                                            'その他は入力不可
                wFlgInput1 = False
            End If
            SprSetFocus2(SprObj, IdxRow, 9, 11, wFlgInput1)

            '１２－１４列目
            If wKeyWord = "N3P" Then
                wFlgInput1 = True                                           'N3Pは中間ステップ入力可
            Else
                wFlgInput1 = False
            End If
            SprSetFocus2(SprObj, IdxRow, 12, 14, wFlgInput1)

            MySheet = Nothing

            Return ""

        Catch ex As Exception
            ' Exceptions are turned into the returned message instead of being rethrown.
            Return "｢サークル｣シートのフォーカス設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
