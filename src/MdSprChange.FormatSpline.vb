' Sets up one row of the spline sheet from the code text in column 0. It clears columns 3 onward.
' The code's second character then sets the focus flags for columns 3 to 5. The full two-character
' code then picks an integer or decimal cell type and a focus flag for each column from 6 to
' EndColm. SprSetFocus handles single columns and SprSetFocus2 handles column spans, each taking a
' True/False flag. The function returns an empty string when it finishes or when column 0 is
' blank, and an error message otherwise.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType

Partial Module MdSprChange

    '-------------------------------------------------------------------------------
    '　機能：スプラッドフォーマット確認　（ｽﾌﾟﾗｲﾝ）
    '　引数：O SprObj        スプラッドシートオブジェクト
    '　　　：I→O IdxRow     対象行位置
    '　戻値：           ｵｰﾙOKの時=""、ｴﾗｰ時="ｴﾗｰ文字列"
    '-------------------------------------------------------------------------------
    Public Function SprFormatSpline(ByVal SprObj As Object, ByVal IdxRow As Integer) As String

        ' Any exception below is caught and returned as a message instead of being raised. This
        ' includes Substring(1, 1) on a one-character code.
        Try
            Dim Wkstr As String
            Dim EndColm As Integer

            'セルタイプオブジェクト生成
            Dim cellType1 = New NumberCellType    ' 数値型(整数)
            ' cellType1 is used for integer columns and cellType2 for decimal columns. Several
            ' cells share these two instances.
            Dim cellType2 = New GeneralCellType   ' 数値型(小数)

            ' With zero decimal places, integer cells show whole numbers only.
            cellType1.DecimalPlaces = 0         '小数点以下桁数set
            ' This format shows at least one and at most six decimal places. For example, 2 shows
            ' as 2.0 and 1.5 stays 1.5.
            cellType2.FormatString = "0.0#####" '表示書式 "0.000" "#,##0.00"
            'ActiveSheet取得
            Dim sheet = SprObj.ActiveSheet

            '必要項目の選択
            Wkstr = CStr(sheet.Cells(IdxRow, 0).Text)
            ' A blank code leaves the row as it is. It is not even cleared.
            If Wkstr.Length = 0 Then
                Return ""
            End If

            ' EndColm closes the open-ended spans below. With 30 columns it is 25, so columns 26
            ' to 29 are cleared but get no focus or cell type here.
            EndColm = CInt(sheet.ColumnCount - 5)

            'クリア
            Dim LoopC As Integer
            ' Text is cleared from column 3 to the last column, so values left from a previous
            ' code do not stay. Columns 0 to 2 keep their text.
            For LoopC = 3 To sheet.ColumnCount - 1
                sheet.Cells(IdxRow, LoopC).text = ""
            Next

            'スプラインタイプ
            Dim W3flg As Boolean 'TRUEでフォーカス設定
            Dim W4flg As Boolean
            Dim W5flg As Boolean
            ' All three flags start False, so any second character other than E, B or H turns
            ' columns 3 to 5 off.
            W3flg = False
            W4flg = False
            W5flg = False
            ' E and B differ only in column 5's type: integer for E, decimal for B. H turns on
            ' columns 3 and 4 but leaves column 5 off. Some codes in the second Select overwrite
            ' these cell types, for example "NB" sets columns 3 and 4 to integer.
            Select Case Wkstr.Substring(1, 1)
                Case "E"
                    W3flg = True
                    W4flg = True
                    W5flg = True
                    '項目
                    sheet.cells(IdxRow, 5).CellType = cellType1
                Case "B"
                    W3flg = True
                    W4flg = True
                    W5flg = True

                    '項目
                    sheet.cells(IdxRow, 5).CellType = cellType2
                Case "H"
                    W3flg = True
                    W4flg = True
            End Select

            'フォーカス
            SprSetFocus(SprObj, IdxRow, 3, W3flg)
            SprSetFocus(SprObj, IdxRow, 4, W4flg)
            SprSetFocus(SprObj, IdxRow, 5, W5flg)

            ' A code not listed here leaves columns 6 onward cleared but with the cell types and
            ' focus they already had.
            Select Case Wkstr.Substring(0, 2)
                Case "PF", "NF", "PC", "NC"
                    'フォーカス
                    SprSetFocus2(SprObj, IdxRow, 6, EndColm, True)

                    '''ADD start 2018/12/20 障害対応(#309) --------------------------------------------------------------------
                    Select Case sheet.Cells(IdxRow, 0).Text.Substring(0, 1)
                        ' Wkstr is this same text, so the first character here is P or N. P makes
                        ' columns 6 to EndColm integers and N makes them decimals.
                        Case "P"
                            For i As Integer = 6 To EndColm
                                'ｾﾙタイプ
                                sheet.cells(IdxRow, i).CellType = cellType1
                            Next i

                        Case "N"
                            For i As Integer = 6 To EndColm
                                'ｾﾙタイプ
                                sheet.cells(IdxRow, i).CellType = cellType2
                            Next i
                    End Select
                    '''ADD end -----------------------------------------------------------------------------------------------

                Case "PE"
                    '項目
                    For i As Integer = 3 To 4
                        ' For "PE", columns 3 and 4 are decimal and column 5 is integer. Column 6
                        ' is an integer and on. Columns 7 and 8 are off. Columns 9 to 11 are
                        ' decimal and on. Columns 12 to EndColm are off.
                        sheet.cells(IdxRow, i).CellType = cellType2
                    Next i
                    sheet.cells(IdxRow, 5).CellType = cellType1
                    'フォーカス
                    SprSetFocus(SprObj, IdxRow, 6, True)
                    SprSetFocus(SprObj, IdxRow, 7, False)
                    SprSetFocus(SprObj, IdxRow, 8, False)
                    '項目
                    sheet.cells(IdxRow, 6).CellType = cellType1
                    For i As Integer = 9 To 11
                        SprSetFocus(SprObj, IdxRow, i, True)
                        sheet.cells(IdxRow, i).CellType = cellType2
                    Next i
                    'フォーカス
                    SprSetFocus2(SprObj, IdxRow, 12, EndColm, False)
                ' For "PP", only columns 6 to 8 are on, all as integers. Everything from 9 to
                ' EndColm is off.
                Case "PP"
                    For i As Integer = 6 To 8
                        SprSetFocus(SprObj, IdxRow, i, True)
                        sheet.cells(IdxRow, i).CellType = cellType1
                    Next i
                    'フォーカス
                    SprSetFocus2(SprObj, IdxRow, 9, EndColm, False)
                Case "PH"
                    '項目
                    For i As Integer = 3 To 4
                        sheet.cells(IdxRow, i).CellType = cellType2
                    Next i
                    'フォーカス
                    SprSetFocus(SprObj, IdxRow, 6, True)
                    ' "PH" matches "PE" except that column 7 is on and typed as an integer, and
                    ' column 5 keeps the type it had before.
                    SprSetFocus(SprObj, IdxRow, 7, True)
                    SprSetFocus(SprObj, IdxRow, 8, False)
                    '項目
                    sheet.cells(IdxRow, 6).CellType = cellType1
                    sheet.cells(IdxRow, 7).CellType = cellType1
                    For i As Integer = 9 To 11
                        SprSetFocus(SprObj, IdxRow, i, True)
                        sheet.cells(IdxRow, i).CellType = cellType2
                    Next i
                    'フォーカス
                    SprSetFocus2(SprObj, IdxRow, 12, EndColm, False)
                Case "PT"
                    'フォーカス
                    SprSetFocus(SprObj, IdxRow, 6, True)
                    SprSetFocus(SprObj, IdxRow, 7, True)
                    SprSetFocus(SprObj, IdxRow, 8, False)
                    '項目
                    sheet.cells(IdxRow, 6).CellType = cellType1
                    sheet.cells(IdxRow, 7).CellType = cellType1
                    For i As Integer = 9 To 11
                        SprSetFocus(SprObj, IdxRow, i, True)
                        sheet.cells(IdxRow, i).CellType = cellType2
                    Next i
                    'フォーカス
                    SprSetFocus2(SprObj, IdxRow, 12, 14, False)
                    ' "PT" is the only code with a second on group. Columns 12 to 14 are off,
                    ' columns 15 to 17 are decimal and on, and columns 18 to EndColm are off.
                    For i As Integer = 15 To 17
                        SprSetFocus(SprObj, IdxRow, i, True)
                        sheet.cells(IdxRow, i).CellType = cellType2
                    Next i
                    'フォーカス
                    SprSetFocus2(SprObj, IdxRow, 18, EndColm, False)
                Case "PB"
                    For i As Integer = 3 To 4
                        ' Columns 3 to 5 were already switched on by the B branch above. These
                        ' calls repeat that and make columns 3 and 4 integers, where the first
                        ' Select left column 3 untyped.
                        SprSetFocus(SprObj, IdxRow, i, True)
                        sheet.cells(IdxRow, i).CellType = cellType1
                    Next i
                    SprSetFocus(SprObj, IdxRow, 5, True)
                    sheet.cells(IdxRow, 5).CellType = cellType2
                    For i As Integer = 6 To 7
                        SprSetFocus(SprObj, IdxRow, i, True)
                        sheet.cells(IdxRow, i).CellType = cellType1
                    Next i
                    'フォーカス
                    SprSetFocus2(SprObj, IdxRow, 8, EndColm, False)
                ' "NE" has the same columns 3 to 5 layout as "PE", but columns 6 to 11 are all
                ' decimal and on.
                Case "NE"
                    '項目
                    For i As Integer = 3 To 4
                        sheet.cells(IdxRow, i).CellType = cellType2
                    Next i
                    sheet.cells(IdxRow, 5).CellType = cellType1
                    For i As Integer = 6 To 11
                        SprSetFocus(SprObj, IdxRow, i, True)
                        sheet.cells(IdxRow, i).CellType = cellType2
                    Next i
                    'フォーカス
                    SprSetFocus2(SprObj, IdxRow, 12, EndColm, False)
                Case "NP"
                    ' For "NP", columns 6 to 14 are decimal and on. The span that is off starts at
                    ' 15.
                    For i As Integer = 6 To 14
                        SprSetFocus(SprObj, IdxRow, i, True)
                        sheet.cells(IdxRow, i).CellType = cellType2
                    Next i
                    'フォーカス
                    SprSetFocus2(SprObj, IdxRow, 15, EndColm, False)
                Case "NH"
                    '項目
                    For i As Integer = 3 To 4
                        sheet.cells(IdxRow, i).CellType = cellType2
                    Next i
                    ' "NH" is "NP" plus decimal columns 3 and 4.
                    For i As Integer = 6 To 14
                        SprSetFocus(SprObj, IdxRow, i, True)
                        sheet.cells(IdxRow, i).CellType = cellType2
                    Next i
                    'フォーカス
                    SprSetFocus2(SprObj, IdxRow, 15, EndColm, False)
                Case "NT"
                    ' "NT" has a wider on block, columns 6 to 17, with nothing off between them.
                    For i As Integer = 6 To 17
                        SprSetFocus(SprObj, IdxRow, i, True)
                        sheet.cells(IdxRow, i).CellType = cellType2
                    Next i
                    'フォーカス
                    SprSetFocus2(SprObj, IdxRow, 18, EndColm, False)
                Case "NB"
                    '項目
                    For i As Integer = 3 To 4
                        ' In "NB", columns 3 and 4 are integer and column 5 is decimal, which
                        ' matches the B branch above.
                        sheet.cells(IdxRow, i).CellType = cellType1
                    Next i
                    sheet.cells(IdxRow, 5).CellType = cellType2
                    For i As Integer = 6 To 11
                        SprSetFocus(SprObj, IdxRow, i, True)
                        sheet.cells(IdxRow, i).CellType = cellType2
                    Next i
                    'フォーカス
                    SprSetFocus2(SprObj, IdxRow, 12, EndColm, False)
            End Select

            ' This local reference to the sheet is released before the function returns.
            sheet = Nothing
            Return ""

            'エラー時
        Catch ex As Exception
            ' The message joins fixed text, the exception message and the stack trace with line
            ' feeds. A caller treats any non-empty return as a failure.
            Return "｢スプライン｣シートのフォーカス設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


End Module
