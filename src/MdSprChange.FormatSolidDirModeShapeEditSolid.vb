' Sets, for one row of a spread control's active sheet, which columns are writable and what number
' format some cells use, based on codes already entered in that row. Each function reads the
' control late-bound through Object, picks a case from a key cell's text or value, and passes a
' True/False flag per column to SprSetFocus. The functions share no state; the sheet itself
' carries every input and result. Each returns an empty string on success and an error text built
' from the caught exception otherwise, so callers must check the result rather than expect an
' exception.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread.CellType

Partial Module MdSprChange

    ''' <summary>ソリッドシート、書式設定（基本要素-ソリッドを定義するための指定を行う方向）</summary>
    Public Function SprFormatSolidDirMode(ByVal SprObj As Object, ByVal IdxRow As Integer) As String

        Try
            Dim BlnLock(SprObj.ActiveSheet.ColumnCount - 1) As Boolean
            ' The zero-decimal type is shared by every cell it is assigned to below.
            Dim CreSprCellNumberZero As New NumberCellType
            Dim CreSprCellNumberDouble As New GeneralCellType
            Dim CurSprCellText As String
            Dim SprCurSheet As Object
            Dim PtrColn As Integer

            '=== 数値型を作成する ===
            CreSprCellNumberZero.DecimalPlaces = 0
            ' The format shows one to six decimals, e.g. 2 displays as 2.0 and 1.2345678 as
            ' 1.234568.
            CreSprCellNumberDouble.FormatString = "0.0#####"

            '=== 前処理 ===
            SprCurSheet = SprObj.ActiveSheet

            '=== 属性 ===
            CurSprCellText = SprCurSheet.Cells(IdxRow, 0).Text
            ' An empty column 0 returns before any column changes, and gives the same result as
            ' success.
            If (CurSprCellText.Length = 0) Then
                Return ""
            End If

            '=== ソリッド-方向-モード ===
            Select Case CurSprCellText
                Case "PEX", "PRE"
                    '-- 書き込み不可 --
                    SprSetFocus(SprObj, IdxRow, 7, False)
                    ' Only column 4 values 0, 1 and 2 are handled; any other value leaves columns
                    ' 8 to 16 as they were.
                    Select Case SprCurSheet.cells(IdxRow, 4).value
                        Case 0
                            ' Step 3 visits only 8, 11 and 14, so columns 9, 10, 12, 13, 15 and 16
                            ' keep their previous state. The loop gives all three the zero-decimal
                            ' type, and the line after the loop then overrides column 8 with the
                            ' decimal format. That order matters: swapping the two steps would
                            ' leave column 8 as an integer.
                            For PtrColn = 8 To 16 Step 3
                                If (((PtrColn - 8) Mod 3 = 0)) Then
                                    '-- 書き込み可能 --
                                    SprSetFocus(SprObj, IdxRow, PtrColn, True)
                                    '=== 数値型を作成する ===
                                    SprCurSheet.cells(IdxRow, PtrColn).CellType = CreSprCellNumberZero
                                Else
                                    '-- 書き込み不可 --
                                    SprSetFocus(SprObj, IdxRow, PtrColn, False)
                                End If
                            Next
                            '=== 数値型を作成する ===
                            SprCurSheet.cells(IdxRow, 8).CellType = CreSprCellNumberDouble
                        ' This case enables 8, 11 and 14 without changing the types of 11 and 14,
                        ' then makes column 8 an integer.
                        Case 1
                            For PtrColn = 8 To 16 Step 3
                                If (((PtrColn - 8) Mod 3 = 0)) Then
                                    '-- 書き込み可能 --
                                    SprSetFocus(SprObj, IdxRow, PtrColn, True)
                                Else
                                    '-- 書き込み不可 --
                                    SprSetFocus(SprObj, IdxRow, PtrColn, False)
                                End If
                            Next
                            '=== 数値型を作成する ===
                            SprCurSheet.cells(IdxRow, 8).CellType = CreSprCellNumberZero
                        ' This case disables 8 to 10 and enables only 11 and 14 of the later
                        ' columns.
                        Case 2
                            For PtrColn = 8 To 10
                                '-- 書き込み不可 --
                                SprSetFocus(SprObj, IdxRow, PtrColn, False)
                            Next
                            For PtrColn = 11 To 16 Step 3
                                If (((PtrColn - 11) Mod 3 = 0)) Then
                                    '-- 書き込み可能 --
                                    SprSetFocus(SprObj, IdxRow, PtrColn, True)
                                Else
                                    '-- 書き込み不可 --
                                    SprSetFocus(SprObj, IdxRow, PtrColn, False)
                                End If
                            Next
                            '=== 数値型を作成する ===
                            SprCurSheet.cells(IdxRow, 8).CellType = CreSprCellNumberZero
                    End Select
                Case "NEX"
                    '-- 書き込み可能 --
                    SprSetFocus(SprObj, IdxRow, 7, True)
                    ' For NEX, column 4 value 0 leaves column 8 untouched and lets column 5 decide
                    ' columns 9 to 16. Values 1 and 2 enable all of 8 to 16.
                    Select Case SprCurSheet.cells(IdxRow, 4).value
                        Case 0
                            Select Case SprCurSheet.cells(IdxRow, 5).value
                                ' Column 5 values outside 0 to 5 change nothing here.
                                Case 0 To 2
                                    For PtrColn = 9 To 16
                                        '-- 書き込み不可 --
                                        SprSetFocus(SprObj, IdxRow, PtrColn, False)
                                    Next
                                Case 3 To 5
                                    For PtrColn = 9 To 16
                                        '-- 書き込み可能 --
                                        SprSetFocus(SprObj, IdxRow, PtrColn, True)
                                    Next
                            End Select
                        Case 1, 2
                            For PtrColn = 8 To 16
                                '-- 書き込み可能 --
                                SprSetFocus(SprObj, IdxRow, PtrColn, True)
                            Next
                    End Select
                Case "NRE"
                    '-- 書き込み可能 --
                    SprSetFocus(SprObj, IdxRow, 7, True)
                    Select Case SprCurSheet.cells(IdxRow, 4).value
                        ' Only columns 8 to 10 are set in this case; 11 to 16 keep whatever an
                        ' earlier call left.
                        Case 0
                            SprSetFocus(SprObj, IdxRow, 8, True)
                            SprSetFocus(SprObj, IdxRow, 9, False)
                            SprSetFocus(SprObj, IdxRow, 10, False)
                        Case 1
                            For PtrColn = 8 To 16
                                '-- 書き込み可能 --
                                SprSetFocus(SprObj, IdxRow, PtrColn, True)
                            Next
                        ' Unlike the PEX/PRE case 2, this enables every column from 11 to 16.
                        Case 2
                            For PtrColn = 8 To 10
                                '-- 書き込み不可 --
                                SprSetFocus(SprObj, IdxRow, PtrColn, False)
                            Next
                            For PtrColn = 11 To 16
                                '-- 書き込み可能 --
                                SprSetFocus(SprObj, IdxRow, PtrColn, True)
                            Next
                    End Select
            End Select

            SprCurSheet = Nothing
            ' An empty string is the success signal that callers test.
            SprFormatSolidDirMode = ""

        Catch ExceptCatch As Exception

            ' Message and stack trace are joined with line feeds into one returned string.
            SprFormatSolidDirMode = "｢ソリッド｣シートのフォーカス設定で予期しないエラーが発生しました。" & vbLf & ExceptCatch.Message & vbLf & ExceptCatch.StackTrace

        End Try

    End Function

    ''' <summary>ソリッドシート、書式設定（基本要素-ソリッドを定義するための左記で選択した立体の形状のリスト）</summary>
    Public Function SprFormatSolidShape(ByVal SprObj As Object, ByVal IdxRow As Integer) As String

        Try
            Dim CurSprCellText As String
            Dim SprCurSheet As Object
            Dim PtrColn As Integer
            Dim OffColn As Integer

            '=== 前処理 ===
            SprCurSheet = SprObj.ActiveSheet

            '=== ソリッド-形状 ===
            CurSprCellText = SprCurSheet.Cells(IdxRow, 6).Text
            ' Column 6 decides columns 8 to 10. The box variants and 円錐 enable all three, 円筒
            ' enables 8 and 10, the two 球 variants enable only 8, and any other text disables all
            ' three.
            Select Case CurSprCellText
                Case "直方体-中心"
                    SprSetFocus(SprObj, IdxRow, 8, True)
                    SprSetFocus(SprObj, IdxRow, 9, True)
                    SprSetFocus(SprObj, IdxRow, 10, True)
                Case "直方体-ｺｰﾅｰ"
                    SprSetFocus(SprObj, IdxRow, 8, True)
                    SprSetFocus(SprObj, IdxRow, 9, True)
                    SprSetFocus(SprObj, IdxRow, 10, True)
                Case "円錐"
                    SprSetFocus(SprObj, IdxRow, 8, True)
                    SprSetFocus(SprObj, IdxRow, 9, True)
                    SprSetFocus(SprObj, IdxRow, 10, True)
                Case "円筒"
                    SprSetFocus(SprObj, IdxRow, 8, True)
                    SprSetFocus(SprObj, IdxRow, 9, False)
                    SprSetFocus(SprObj, IdxRow, 10, True)
                Case "球-8面体"
                    SprSetFocus(SprObj, IdxRow, 8, True)
                    SprSetFocus(SprObj, IdxRow, 9, False)
                    SprSetFocus(SprObj, IdxRow, 10, False)
                Case "球-6面体"
                    SprSetFocus(SprObj, IdxRow, 8, True)
                    SprSetFocus(SprObj, IdxRow, 9, False)
                    SprSetFocus(SprObj, IdxRow, 10, False)
                Case Else
                    SprSetFocus(SprObj, IdxRow, 8, False)
                    SprSetFocus(SprObj, IdxRow, 9, False)
                    SprSetFocus(SprObj, IdxRow, 10, False)
            End Select

            '=== ソリッド-パラメータ ===
            Select Case CurSprCellText
                ' OffColn counts how many parameter columns, starting from the first of the last
                ' 99, become writable. For text not listed it stays 0, so all 99 are disabled.
                Case "直方体-中心", "直方体-ｺｰﾅｰ", "球-8面体", "球-6面体"
                    OffColn = 12
                Case "円筒", "円錐"
                    OffColn = 6
            End Select
            ' Example: with 120 columns the range is 21 to 119. OffColn 12 enables 21 to 32, and
            ' OffColn 6 enables 21 to 26. The sheet is assumed to have at least 99 columns; with
            ' fewer, the start index is negative.
            For PtrColn = (SprCurSheet.ColumnCount - 99) To (SprCurSheet.ColumnCount - 1)
                If (PtrColn <= (SprCurSheet.ColumnCount - 99 + OffColn - 1)) Then
                    '-- 書き込み可能 --
                    SprSetFocus(SprObj, IdxRow, PtrColn, True)
                Else
                    '-- 書き込み不可 --
                    SprSetFocus(SprObj, IdxRow, PtrColn, False)
                End If
            Next

            SprCurSheet = Nothing
            SprFormatSolidShape = ""

        Catch ExceptCatch As Exception

            SprFormatSolidShape = "｢ソリッド｣シートのフォーカス設定で予期しないエラーが発生しました。" & vbLf & ExceptCatch.Message & vbLf & ExceptCatch.StackTrace

        End Try

    End Function

    ''' <summary>ソリッド編集シート、書式設定</summary>
    Public Function SprFormatEditSolid(ByVal SprObj As Object, ByVal IdxRow As Integer) As String

        Try

            ' Every flag starts False, so any column not set below is passed False.
            Dim BlnLock(SprObj.ActiveSheet.ColumnCount - 1) As Boolean
            Dim CurSprCellText As String
            Dim SprCurSheet As Object
            Dim PtrColn As Integer

            '=== 前処理 ===
            SprCurSheet = SprObj.ActiveSheet

            '=== 属性 ===
            CurSprCellText = SprCurSheet.Cells(IdxRow, 0).Text
            If (CurSprCellText.Length = 0) Then
                Return ""
            End If

            ' Each call erases columns 3 onward in the row, even when the code is unchanged.
            For PtrColn = 3 To (SprCurSheet.ColumnCount - 1)
                SprCurSheet.Cells(IdxRow, PtrColn).text = ""
            Next
            ' True here goes in the same argument that the calls commented as writable use
            ' elsewhere.
            Select Case CurSprCellText
                Case "ST", "FI", "CH"
                    BlnLock(2) = True
                Case "SH"
                    BlnLock(2) = True
                    BlnLock(3) = True
                Case "REMO", "CO", "EM"
                    BlnLock(3) = True
            End Select
            ' The code is cut to two characters, so "REMO" is tested as "RE". A one-character code
            ' makes Substring throw, and the Catch turns that into the error text.
            CurSprCellText = CurSprCellText.Substring(0, 2)
            ' Codes starting CO or EM open only column 4. All others open 4 to 98, which needs at
            ' least 99 columns.
            If (CurSprCellText = "CO" OrElse CurSprCellText = "EM") Then
                BlnLock(4) = True
            Else
                For PtrColn = 4 To 98
                    BlnLock(PtrColn) = True
                Next
            End If
            ' Columns 0 and 1 are never changed, and columns past 98 always get False. Example:
            ' "SH" enables 2 to 98. "CO" enables 3 and 4. "REMO" enables 3 to 98 but not 2.
            For PtrColn = 2 To (SprCurSheet.ColumnCount - 1)
                SprSetFocus(SprObj, IdxRow, PtrColn, BlnLock(PtrColn))
            Next

            SprCurSheet = Nothing
            SprFormatEditSolid = ""

        Catch ExceptCatch As Exception

            ' Same error form as the other two functions, naming the edit sheet instead.
            SprFormatEditSolid = "｢ソリッド編集｣シートのフォーカス設定で予期しないエラーが発生しました。" & vbLf & ExceptCatch.Message & vbLf & ExceptCatch.StackTrace

        End Try

    End Function

End Module
