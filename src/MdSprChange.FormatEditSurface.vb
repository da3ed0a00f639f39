' Reconfigures one row of the surface-edit spreadsheet according to the code typed in its first
' column. The row's cells from column 2 onward are blanked. Column 2 and then fixed column groups
' are passed True or False through SprSetFocus and SprSetFocus2, and columns 4 and 5 get drop-down
' lists where the code calls for them. The trailing ranges are measured from ColumnCount, so the
' layout follows the sheet's width. Failures are caught and returned as message text, and an empty
' string means success.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports System.Runtime.InteropServices.Marshal
Imports System.Security.AccessControl

Partial Module MdSprChange

    '---------------------------------------------------------------------------------------
    ' Module      : Namespace Module MdSprChange
    ' DateTime    : 2023/10/19
    ' Content     : サブ処理群
    '---------------------------------------------------------------------------------------

#Region "define"

    '---------------------------------------------------------------------------------------
    ' Method Name : SprFormatEditSurface(object, byval integer) as string
    ' Content     : ｢サーフェイス編集｣シートのフォーカス設定
    ' Argument    : SprObj 対象のスプレッドオブジェクト(FpSpread)
    '               IdxRow 更新対象のレコード位置(0 start)
    ' Return      : 返却値 エラーメッセージ(正常時は空文字)
    '---------------------------------------------------------------------------------------
    Public Function SprFormatEditSurface(SprObj As Object,
                                         ByVal IdxRow As Integer) As String

        ' Any exception below, including one from a row index outside the sheet, ends here and is
        ' reported through the return value rather than thrown to the caller.
        Try

            '数値のセルタイプ設定
            Dim CellType_Number As New FarPoint.Win.Spread.CellType.NumberCellType
            Dim CellType_Number4 As New FarPoint.Win.Spread.CellType.GeneralCellType

            CellType_Number.DecimalPlaces = 0
            CellType_Number4.FormatString = "0.0#####"

            ' コンボボックスのセルタイプ設定
            Dim CellType_Combo1 As New FarPoint.Win.Spread.CellType.ComboBoxCellType
            ' Each label pairs with the ItemData at the same position, e.g. "面積小" is 1 and "重心Y大"
            ' is 22, so both arrays must keep the same length and order.
            Dim ComboList1() As String = {"なし", "面積小", "面積大", "重心X小", "重心X大", "重心Y小", "重心Y大", "重心Z小", "重心Z大"}
            CellType_Combo1.Items = ComboList1
            ' The integers in this array become strings here because Option Strict is off.
            CellType_Combo1.ItemData = New String() {0, 1, 2, 11, 12, 21, 22, 31, 32}
            ' With ItemData as the editor value, the cell holds the code (such as 22) rather than
            ' the label text.
            CellType_Combo1.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
            ' Setting MaxDrop to the item count shows the whole list at once.
            CellType_Combo1.MaxDrop = ComboList1.Length

            ' 対象のカレントシートを取得
            Dim OspSheet = SprObj.ActiveSheet

            ' Column 0 holds the row's code. SprObj is declared As Object, so ActiveSheet and
            ' Cells are bound late, which Option Strict Off permits.
            Dim SelectStr As String = OspSheet.Cells(IdxRow, 0).Text
            Dim FocusFlag As Boolean

            ' An empty code returns success before anything is cleared, so a blank row keeps its
            ' cell contents.
            If SelectStr.Length = 0 Then
                SprFormatEditSurface = ""
                Exit Function
            End If

            ' Columns 0 and 1 are kept. Every column from 2 to the last is emptied before the new
            ' layout is applied, so no values from a previous code remain.
            For ColNo As Integer = 2 To OspSheet.ColumnCount - 1
                OspSheet.Cells(IdxRow, ColNo).text = ""
            Next

            ' Only the eight listed codes pass True for column 2. Any other non-empty code passes
            ' False there, and because no case below matches it, the row ends cleared with only
            ' that call applied.
            Select Case SelectStr

                Case "CI", "SU", "PA", "SL", "PS", "EP", "PN", "EN"
                    FocusFlag = True
                Case Else
                    FocusFlag = False

            End Select

            SprSetFocus(SprObj, IdxRow, 2, FocusFlag)

            Select Case SelectStr

                Case "CI"
                    SprSetFocus2(SprObj, IdxRow, 3, 5, True)
                    SprSetFocus2(SprObj, IdxRow, 6, 11, False)
                    SprSetFocus(SprObj, IdxRow, 12, True)
                    SprSetFocus(SprObj, IdxRow, 13, True)
                    ' These ranges are inclusive and depend on the sheet's width: with 20 columns
                    ' this call covers 14–15, and the next call covers 16–19, the last four
                    ' columns.
                    SprSetFocus2(SprObj, IdxRow, 14, OspSheet.ColumnCount - 5, False)
                    SprSetFocus2(SprObj, IdxRow, OspSheet.ColumnCount - 4, OspSheet.ColumnCount - 1, True)
                    ' Columns 4 and 5 receive True again just before they take the shared combo
                    ' list.
                    SprSetFocus2(SprObj, IdxRow, 4, 5, True)

                    OspSheet.cells(IdxRow, 4).CellType = CellType_Combo1
                    OspSheet.cells(IdxRow, 5).CellType = CellType_Combo1

                Case "SU"
                    SprSetFocus2(SprObj, IdxRow, 3, 4, True)
                    SprSetFocus2(SprObj, IdxRow, 6, 8, True)
                    SprSetFocus2(SprObj, IdxRow, 9, 11, False)
                    SprSetFocus2(SprObj, IdxRow, 15, OspSheet.ColumnCount - 1, True)

                    ' The SU case builds its own two-item list for column 4 (values 0 and 1),
                    ' while column 5 uses the shared nine-item list.
                    Dim CellType_Combo2 As New CellType.ComboBoxCellType
                    Dim ComboList2() As String = {"近位置", "ベクトル"}
                    CellType_Combo2.Items = ComboList2
                    CellType_Combo2.ItemData = New String() {0, 1}
                    CellType_Combo2.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                    CellType_Combo2.MaxDrop = ComboList2.Length

                    OspSheet.Cells(IdxRow, 4).CellType = CellType_Combo2

                    OspSheet.Cells(IdxRow, 5).CellType = CellType_Combo1

                    SprSetFocus(SprObj, IdxRow, 5, True)

                ' PA passes True for column 3 and False for column 4, and column 4 gets no combo
                ' list in this case.
                Case "PA"
                    SprSetFocus(SprObj, IdxRow, 3, True)
                    SprSetFocus(SprObj, IdxRow, 4, False)


                    OspSheet.Cells(IdxRow, 5).CellType = CellType_Combo1
                    SprSetFocus(SprObj, IdxRow, 5, True)
                    SprSetFocus2(SprObj, IdxRow, 6, 8, True)
                    SprSetFocus2(SprObj, IdxRow, 9, 11, False)
                    SprSetFocus2(SprObj, IdxRow, 12, 13, True)
                    SprSetFocus2(SprObj, IdxRow, 14, OspSheet.ColumnCount - 5, False)
                    SprSetFocus2(SprObj, IdxRow, OspSheet.ColumnCount - 4, OspSheet.ColumnCount - 1, True)

                ' PS and EP share one layout. Compared with PA, it passes False for columns 3 and
                ' 6–8 and True for column 14.
                Case "PS", "EP"
                    SprSetFocus2(SprObj, IdxRow, 3, 4, False)
                    OspSheet.Cells(IdxRow, 5).CellType = CellType_Combo1
                    SprSetFocus(SprObj, IdxRow, 5, True)
                    SprSetFocus2(SprObj, IdxRow, 6, 11, False)
                    SprSetFocus2(SprObj, IdxRow, 12, 14, True)
                    SprSetFocus2(SprObj, IdxRow, 15, OspSheet.ColumnCount - 5, False)
                    SprSetFocus2(SprObj, IdxRow, OspSheet.ColumnCount - 4, OspSheet.ColumnCount - 1, True)

                Case "PN"
                    SprSetFocus2(SprObj, IdxRow, 3, 4, False)
                    OspSheet.Cells(IdxRow, 5).CellType = CellType_Combo1
                    SprSetFocus(SprObj, IdxRow, 5, True)
                    SprSetFocus2(SprObj, IdxRow, 6, 11, True)
                    SprSetFocus(SprObj, IdxRow, 12, True)
                    SprSetFocus2(SprObj, IdxRow, 13, OspSheet.ColumnCount - 5, False)
                    SprSetFocus2(SprObj, IdxRow, OspSheet.ColumnCount - 4, OspSheet.ColumnCount - 1, True)

                ' EN sets single columns 12 to 14 to True, False and True in turn before applying
                ' the width-relative ranges.
                Case "EN"
                    SprSetFocus2(SprObj, IdxRow, 3, 4, False)
                    OspSheet.Cells(IdxRow, 5).CellType = CellType_Combo1
                    SprSetFocus(SprObj, IdxRow, 5, True)
                    SprSetFocus2(SprObj, IdxRow, 6, 8, True)
                    SprSetFocus2(SprObj, IdxRow, 9, 11, False)
                    SprSetFocus(SprObj, IdxRow, 12, True)
                    SprSetFocus(SprObj, IdxRow, 13, False)
                    SprSetFocus(SprObj, IdxRow, 14, True)
                    SprSetFocus2(SprObj, IdxRow, 15, OspSheet.ColumnCount - 5, False)
                    SprSetFocus2(SprObj, IdxRow, OspSheet.ColumnCount - 4, OspSheet.ColumnCount - 1, True)
            End Select

            ' ｢サーフェイス編集｣シートの後処理
            OspSheet = Nothing

            ' Reached after any code, matched or not, and returns empty to signal success.
            SprFormatEditSurface = ""

        Catch ex As Exception
            ' The message joins a fixed text, the exception message and its stack trace with line
            ' feeds, so callers detect failure by a non-empty result.
            SprFormatEditSurface = "｢サーフェイス編集｣シートのフォーカス設定で予期しないエラーが発生しました。" & vbLf & _
                ex.Message & vbLf & ex.StackTrace

        End Try

    End Function

#End Region

End Module
