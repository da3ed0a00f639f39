' Each of these functions reformats one row of a spreadsheet sheet according to the code typed in
' that row's column 0. Each function first blanks the row's later cells, then calls SprSetFocus or
' SprSetFocus2 with a True or False flag for each column range. Finally it assigns either a
' general cell type or a whole-number cell type to the value columns. All three return an empty
' string on success, or a message built from the caught exception, so callers must test for ""
' rather than catch errors. Option Strict Off lets the Object-typed sheet arguments be used
' through late binding.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread

Partial Module MdSprChange

    'ADD START 2013/02/07 「固有点名」の初期表示可能化対応（20130207_06）
    '********************************************************************************
    '*								【座標系設定】固有点 書式 設定						*
    '* [名称]																		*
    '*	SprFormatLocalId	:															*
    '* [機能]																		*
    '*	フォーカス設定																*
    '* [引数]																		*
    '*	SprObj				- IN	:シートobject										*
    '*	IdxRow				- IN	:シート指定位置（インデックス）						*
    '*	戻り値				- OUT	:エラーメッセージ									*
    '* [備考]																		*
    '*																				*
    '********************************************************************************
    Function SprFormatLocalId(ByVal SprObj As Object, ByVal IdxRow As Integer) As String
        ' Returns "" on success; any exception, including a failed late-bound call, becomes the
        ' returned message.
        Try
            '***** クラス定義 *****
            Dim MySprCellNum As NumberCellType
            ' One instance of each cell type is created per call and assigned to every affected
            ' cell in the row.
            MySprCellNum = New NumberCellType
            Dim MySprCellGeneral As GeneralCellType
            MySprCellGeneral = New GeneralCellType
            '***** 表示用書式文字列設定 *****
            MySprCellNum.DecimalPlaces = 0
            ' With this .NET custom format, at least one and up to six decimal digits are shown,
            ' so 12 displays as 12.0.
            MySprCellGeneral.FormatString = "0.0#####"
            '***** アクティブシートの切り替え *****
            Dim y As Object
            y = SprObj.ActiveSheet

            Dim SprCombo As String
            ' The code is read before clearing; clearing starts at column 2, so columns 0 and 1
            ' keep their text anyway.
            SprCombo = y.Cells(IdxRow, 0).Text

            Dim i As Integer
            ' This clears text only, so the previous cell types stay until the Select below
            ' replaces them. With fewer than three columns the loop does not run.
            For i = 2 To y.ColumnCount - 1
                y.Cells(IdxRow, i).text = ""
            Next i

            ' Codes not listed below leave the row cleared, with no flag calls and no cell type
            ' changes.
            Select Case SprCombo
                Case "PX", "PY", "ZZ"
                    ' X,Y,Z軸入力欄クリア、Type : General
                    SprSetFocus(SprObj, IdxRow, 4, True)     ' 位置
                    ' Here column 4 gets True and columns 5 onward get False, which is the reverse
                    ' of the second branch.
                    For i = 5 To y.ColumnCount - 1
                        SprSetFocus(SprObj, IdxRow, i, False)

                        y.Cells(IdxRow, i).CellType = MySprCellGeneral
                    Next i

                Case "NO", "PO", "CU", "SU", "SO", "MA", "RI", "MP", "BU", "ST"
                    ' X,Y,Z軸入力欄クリア、Type : NO(座標)はGeneral、他はNum(0桁)
                    SprSetFocus(SprObj, IdxRow, 4, False)    ' 位置
                    For i = 5 To y.ColumnCount - 1
                        SprSetFocus(SprObj, IdxRow, i, True)

                        ' Only NO among the second group keeps the general type. For example, code
                        ' MA with ColumnCount 8 gives columns 5 to 7 a whole-number type with
                        ' DecimalPlaces 0.
                        If SprCombo = "NO" Then
                            y.Cells(IdxRow, i).CellType = MySprCellGeneral
                        Else
                            y.Cells(IdxRow, i).CellType = MySprCellNum
                        End If
                    Next i
            End Select

            y = Nothing

            SprFormatLocalId = ""

            '********************************************************************************
            '*	エラー処理																	*
            '********************************************************************************
        Catch ex As Exception
            SprFormatLocalId = "｢座標系設定｣シートのフォーカス設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function
    'ADD END 2013/02/07


    '********************************************************************************
    '*								【ワークプレーン】固有点 書式 設定					*
    '* [名称]																		*
    '*	SprFormatWorkSys:																*
    '* [機能]																		*
    '*	フォーカス設定																*
    '* [引数]																		*
    '*	SprObj				- IN	:シートobject										*
    '*	IdxRow				- IN	:シート指定位置（インデックス）						*
    '*	戻り値				- OUT	:エラーメッセージ									*
    '* [備考]																		*
    '*																				*
    '********************************************************************************
    Function SprFormatWorkSys(ByVal SprObj As Object, ByVal IdxRow As Integer) As String
        Try
            '***** クラス定義 *****
            Dim MySprCellNum As NumberCellType
            MySprCellNum = New NumberCellType
            Dim MySprCellGeneral As GeneralCellType
            MySprCellGeneral = New GeneralCellType
            '***** 表示用書式文字列設定 *****
            MySprCellNum.DecimalPlaces = 0
            MySprCellGeneral.FormatString = "0.0#####"
            '***** アクティブシートの切り替え *****
            Dim z As Object
            z = SprObj.ActiveSheet

            Dim SprCombo As String
            'ADD START 2013/02/12 区面削除後も固有点（区間、区面）が選択可能な問題対応
            Dim typ As String
            'ADD END 2013/02/12

            SprCombo = z.Cells(IdxRow, 0).Text

            '座標系番号クリア
            Dim i As Integer
            ' Clearing starts at column 3 here, one column later than in the other two functions,
            ' so column 2 keeps its text.
            For i = 3 To z.ColumnCount - 1
                z.Cells(IdxRow, i).text = ""
            Next i

            ' X,Y,Z軸入力欄クリア、Type : Num(0桁)
            For i = 3 To 5
                ' This reads column 0 again, so it compares the same text as SprCombo. The
                ' SprSetFocus call for column 2 repeats on each of the three passes with the same
                ' arguments.
                If z.Cells(IdxRow, 0).Text = "P" Then
                    z.Cells(IdxRow, i).CellType = MySprCellNum
                    SprSetFocus(SprObj, IdxRow, 2, False)     '座標系番号
                Else
                    ' Every code other than "P", including codes unknown to the Select below,
                    ' gives columns 3 to 5 the general type and a True flag for column 2.
                    z.Cells(IdxRow, i).CellType = MySprCellGeneral

                    SprSetFocus(SprObj, IdxRow, 2, True)     '座標系番号
                End If
            Next i

            Select Case SprCombo
                ' X, Y, Z and P all pass False for columns 6 to the last index. "N" instead passes
                ' True starting at column 3, overlapping the columns just formatted.
                Case "X", "Y", "Z"
                    SprSetFocus2(SprObj, IdxRow, 6, z.ColumnCount - 1, False)
                Case "N"
                    SprSetFocus2(SprObj, IdxRow, 3, z.ColumnCount - 1, True)
                Case "P"
                    SprSetFocus2(SprObj, IdxRow, 6, z.ColumnCount - 1, False)
            End Select

            z = Nothing
            SprFormatWorkSys = ""

            '********************************************************************************
            '*	エラー処理																	*
            '********************************************************************************
        Catch ex As Exception
            SprFormatWorkSys = "｢ワークプレーン｣シートのフォーカス設定で予期しないエラーが発生しました。" &
                            vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    '********************************************************************************
    '*								【多点拘束】固有点 書式 設定						*
    '* [名称]																		*
    '*	SprFormatCupling:															*
    '* [機能]																		*
    '*	フォーカス設定																*
    '* [引数]																		*
    '*	SprObj				- IN	:シートobject										*
    '*	IdxRow				- IN	:シート指定位置（インデックス）						*
    '*	戻り値				- OUT	:エラーメッセージ									*
    '* [備考]																		*
    '*																				*
    '********************************************************************************
    Function SprFormatCupling(ByVal SprObj As Object, ByVal IdxRow As Integer) As String
        '*** mod start 20120627 多点拘束複数回再表示クラッシュ対応（17667） ***
        Try
            '***** クラス定義 *****
            Dim MySprCellNum As NumberCellType
            MySprCellNum = New NumberCellType
            Dim MySprCellGeneral As GeneralCellType
            MySprCellGeneral = New GeneralCellType
            '***** 表示用書式文字列設定 *****
            MySprCellNum.DecimalPlaces = 0
            MySprCellGeneral.FormatString = "0.0#####"
            '***** アクティブシートの切り替え *****
            Dim z As Object
            z = SprObj.ActiveSheet

            Dim SprCombo As String
            'ADD START 2013/02/12 区面削除後も固有点（区間、区面）が選択可能な問題対応
            Dim typ As String
            'ADD END 2013/02/12

            SprCombo = z.Cells(IdxRow, 0).Text

            Dim i As Integer
            ' Text in columns 2 onward is cleared before any flags or types change. Column 0,
            ' which holds the code, is never touched.
            For i = 2 To z.ColumnCount - 1
                z.Cells(IdxRow, i).text = ""
            Next i

            Select Case SprCombo
                Case "N"
                    ' Column 5 to 6 and column 7 onward always receive opposite flags, except in
                    ' the two mixed codes below.
                    SprSetFocus2(SprObj, IdxRow, 5, 6, False)
                    SprSetFocus2(SprObj, IdxRow, 7, z.ColumnCount - 1, True)
                Case "P", "C", "S"
                    SprSetFocus2(SprObj, IdxRow, 5, 6, True)
                    ' Column 6 is set True twice here: once through the range call and once
                    ' directly.
                    SprSetFocus(SprObj, IdxRow, 6, True)
                    SprSetFocus2(SprObj, IdxRow, 7, z.ColumnCount - 1, False)
                ' For example, with ColumnCount 12, "NP" gives column 5 False, columns 6 to 9 True
                ' and columns 10 to 11 False. "PN" is the exact inverse.
                Case "NP"
                    SprSetFocus(SprObj, IdxRow, 5, False)
                    SprSetFocus(SprObj, IdxRow, 6, True)
                    SprSetFocus2(SprObj, IdxRow, 7, 9, True)
                    SprSetFocus2(SprObj, IdxRow, 10, z.ColumnCount - 1, False)
                Case "PN"
                    SprSetFocus(SprObj, IdxRow, 5, True)
                    SprSetFocus(SprObj, IdxRow, 6, False)
                    SprSetFocus2(SprObj, IdxRow, 7, 9, False)
                    SprSetFocus2(SprObj, IdxRow, 10, z.ColumnCount - 1, True)
            End Select

            'X,Y,Z軸に割り付けセルを書式設定
            Select Case SprCombo
                ' NP and PN get flags but no cell type change here, so their columns keep whatever
                ' type they had before this call.
                Case "N"
                    ' Type : General
                    For i = 5 To z.ColumnCount - 1
                        z.Cells(IdxRow, i).CellType = MySprCellGeneral
                    Next i
                Case "P", "C", "S"
                    ' Type : Num(0桁)
                    For i = 5 To z.ColumnCount - 1
                        z.Cells(IdxRow, i).CellType = MySprCellNum
                    Next i
            End Select

            z = Nothing
            SprFormatCupling = ""

            '********************************************************************************
            '*	エラー処理																	*
            '********************************************************************************
        Catch ex As Exception
            SprFormatCupling = "｢多点拘束｣シートのフォーカス設定で予期しないエラーが発生しました。" & _
                            vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
End Module
