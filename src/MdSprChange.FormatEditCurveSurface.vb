' Two row-level routines set which cells of the active Spread sheet can be edited, one for the
' curve-editing sheet and one for the surface sheet, based on the code text in column 0 of the
' given row. Each one clears the row's input cells beyond the first columns and then turns edit
' flags into SprSetFocus or SprSetFocus2 calls, column by column. Spread objects are reached by
' late binding through Object, which Option Strict Off allows. Both return an empty string on
' success or when the code cell is empty, and return an error text instead of throwing.
Option Strict Off
Option Explicit On


Partial Module MdSprChange

#Region "エクセル編集用関数(MENU IN)"
    '''<summary>
    '''機能:｢カーブ編集｣シートのフォーカス設定を行う関数
    '''</summary>
    '''<param name="SprObj">   (I ) spread型 (FpSpread           OLEオートメーション)</param>
    '''<param name="IdxRow">   (I ) 選択列no   (0    オリジン)</param>
    '''<returns>エラー文字列</returns>
    Public Function SprFormatEditCurve(ByVal SprObj As Object, ByVal IdxRow As Integer) As String

        ' A code shorter than three characters makes Substring throw; the Catch below turns that
        ' into the returned error text.
        Try
            'アクティブシート取得
            Dim CurSheet As Object = SprObj.ActiveSheet
            Dim CurCells = CurSheet.Cells(IdxRow, 0)

            ' リスト内容確認
            Dim CurText As String = CurCells.Text

            ' An empty code cell means the row is unused, so nothing is cleared or changed.
            If CurText.Length = 0 Then
                Return ""
            End If

            ' Every column from 2 onward is cleared, so values left from a previous code in this
            ' row do not carry over.
            For i As Integer = 2 To CurSheet.ColumnCount - 1
                CurSheet.Cells(IdxRow, i).text = ""
            Next

            Dim IsEnabled As Boolean = Nothing
            'パターン
            Select Case CurText.Substring(1, 2)
                Case "FI", "CH", "BR"
                    IsEnabled = True
                Case Else
                    IsEnabled = False
            End Select
            SprSetFocus(SprObj, IdxRow, 2, IsEnabled)
            '番号
            Select Case CurText.Substring(1, 2)
                Case "EX", "BR"
                    IsEnabled = False
                Case Else
                    IsEnabled = True
            End Select
            SprSetFocus(SprObj, IdxRow, 4, IsEnabled)
            '縮小率
            Select Case CurText.Substring(0, 1)
                Case "P"
                    IsEnabled = True
                Case "N"
                    IsEnabled = False
            End Select
            SprSetFocus(SprObj, IdxRow, 5, IsEnabled)
            'フィレット
            Select Case CurText.Substring(1, 2)
                Case "FI", "CH"
                    SprSetFocus(SprObj, IdxRow, 6, True)
                Case Else
                    SprSetFocus(SprObj, IdxRow, 6, False)
            End Select
            'チャンファ
            Select Case CurText.Substring(1, 2)
                Case "CH"
                    SprSetFocus(SprObj, IdxRow, 7, True)
                Case Else
                    SprSetFocus(SprObj, IdxRow, 7, False)
            End Select
            ' The numeric value of the code cell decides columns 8 to 10: for example 152 enables
            ' them and 156 disables them; the comparison is late-bound on the cell value.
            Dim Value = CurSheet.Cells(IdxRow, 0).value
            If Value >= 150 AndAlso Value <= 155 Then
                IsEnabled = True
            Else
                IsEnabled = False
            End If
            SprSetFocus2(SprObj, IdxRow, 8, 10, IsEnabled)
            'カラー
            Select Case CurSheet.Cells(IdxRow, 0).Text.Substring(1, 2)
                Case "JO", "FI", "CH", "BR"
                    SprSetFocus(SprObj, IdxRow, 11, True)
                Case Else
                    SprSetFocus(SprObj, IdxRow, 11, False)
            End Select
            'カラー
            Dim ct As New FarPoint.Win.Spread.CellType.ComboBoxCellType()
            Select Case CurSheet.Cells(IdxRow, 0).Text.Substring(1, 2)
                Case "JO", "FI", "CH"
                    Dim strCellItem = {"両方", "カーブ1", "カーブ2"}
                    With ct
                        .Items = strCellItem
                        ' With EditorValue set to ItemData, the cell stores the code string in
                        ' place of the shown text; choosing "カーブ1" stores "1".
                        .ItemData = {CStr(0), CStr(1), CStr(2)}
                        .EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                        .MaxDrop = strCellItem.Length
                    End With
                Case "BR"
                    Dim strCellItem = {"長さ小追加", "長さ大追加", "X小追加", "X大追加", "Y小追加", "Y大追加", "Z小追加", "Z大追加",
                                       "長さ小削除", "長さ大削除", "X小削除", "X大削除", "Y小削除", "Y大削除", "Z小削除", "Z大削除"}
                    With ct
                        .Items = strCellItem
                        ' Each add entry pairs with a delete entry of opposite sign, so "X大追加"
                        ' stores "12" and "X大削除" stores "-12".
                        .ItemData = {CStr(1), CStr(2), CStr(11), CStr(12), CStr(21), CStr(22), CStr(31), CStr(32),
                                     CStr(-1), CStr(-2), CStr(-11), CStr(-12), CStr(-21), CStr(-22), CStr(-31), CStr(-32)}
                        .EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                        .MaxDrop = strCellItem.Length
                    End With
            End Select
            CurSheet.Cells(IdxRow, 11).CellType = ct
            '曲率
            Select Case CurSheet.Cells(IdxRow, 0).Text.Substring(1, 2)
                Case "FI", "CH", "BR"
                    IsEnabled = True
                Case Else
                    IsEnabled = False
            End Select
            ' Columns 12 to 15 follow the same FI, CH, BR rule as the pattern column.
            SprSetFocus2(SprObj, IdxRow, 12, 15, IsEnabled)

            CurSheet = Nothing

        Catch ex As Exception
            ' The message and stack trace are joined with line feeds so that the caller can show
            ' the whole failure as one string.
            Return "｢カーブ編集｣シートのフォーカス設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

        Return ""

    End Function

    '''<summary>
    '''機能:｢サーフェイス｣シートのフォーカス設定を行う関数
    '''</summary>
    '''<param name="SprObj">   (I ) spread型 (FpSpread           OLEオートメーション)</param>
    '''<param name="IdxRow">   (I ) 選択列no   (0    オリジン)</param>
    '''<returns>エラー文字列</returns>
    Public Function SprFormatSurface(ByVal SprObj As Object, ByVal IdxRow As Integer) As String

        ' These Boolean flags begin as False, so any code not named in a case leaves its column
        ' disabled.
        Try
            Dim PatternFlag As Boolean = Nothing
            Dim RateFlag As Boolean = Nothing
            Dim ModelNumFlg As Boolean = Nothing
            Dim IsEnabled As Boolean = Nothing

            ' ELL gives how many left element groups are enabled, and DEL and DER give how many
            ' point columns are enabled on the left and right; 99 enables every point column on
            ' that side.
            Dim ColIdx = 0
            Dim ELL = 0
            Dim DEL = 0
            Dim DER = 0

            'アクティブシート取得
            Dim CurSheet As Object = SprObj.ActiveSheet
            Dim CurCells = CurSheet.Cells(IdxRow, 0)

            Dim CurText As String = CurCells.Text

            If CurText.Length = 0 Then
                Return ""
            End If

            ' Clearing starts at column 3, so columns 0 to 2 keep their values.
            For i As Integer = 3 To CurSheet.ColumnCount - 1
                CurSheet.Cells(IdxRow, i).text = ""
            Next

            'パターン
            Select Case CurText.Substring(0, 2)
                Case "ER"
                    PatternFlag = True
                Case "PP", "NP"
                    PatternFlag = True
                    RateFlag = True
                Case "CY"
                    PatternFlag = True
                    RateFlag = True
                Case "SP"
                    PatternFlag = True
            End Select
            '番号
            Select Case CurText.Substring(0, 2)
                Case "EX", "ER", "CY", "SP"
                    ModelNumFlg = True
            End Select
            Dim Str7 = CurSheet.Cells(IdxRow, 0).Text.Substring(0, 2)
            Select Case Str7
                Case "EX", "ER"
                    ELL = 2
                Case "NP"
                    ELL = 3
                Case "CY", "SP", "BN"
                    ELL = 4
                Case Else
                    ELL = 0
            End Select
            'パターン
            SprSetFocus(SprObj, IdxRow, 3, PatternFlag) '③
            '縮小率 
            SprSetFocus(SprObj, IdxRow, 4, RateFlag)    '④
            '番号 
            SprSetFocus(SprObj, IdxRow, 5, ModelNumFlg) '⑤

            '要素適用開始（左）-------------------------
            ColIdx = 6
            ' The left element area is four groups of three columns starting at column 6. NP gives
            ' ELL = 3, so groups 6 to 8, 9 to 11 and 12 to 14 are enabled, and 15 to 17 is
            ' disabled.
            For i As Integer = 1 To 4
                If ELL = 0 Or i > ELL Then
                    IsEnabled = False
                ElseIf i <= ELL Then
                    IsEnabled = True
                End If
                SprSetFocus2(SprObj, IdxRow, ColIdx, ColIdx + 2, IsEnabled)
                ColIdx += 3
            Next
            ' A code not listed here keeps DEL and DER at 0, which disables all point columns on
            ' both sides.
            Select Case CurText.Substring(0, 2)
                Case "BC", "CS", "EX", "ER", "SW"
                    DEL = 99
                    DER = 99
                Case "BS", "BA"
                    DEL = 99
                    DER = 0
                Case "BP", "C4"
                    DEL = 4
                    DER = 4
                Case "AC"
                    DEL = 99
                    DER = 4
                Case "RU"
                    DEL = 2
                    DER = 4
                Case "PP"
                    DEL = 3
                    DER = 4
                Case "CY"
                    DEL = 0
                    DER = 3
                Case "SP"
                    DEL = 0
                    DER = 12
                Case "BN"
                    DEL = 0
                    DER = 4
                Case "NP"
                    DEL = 0
                    DER = 4
            End Select

            '点の数（左）
            ColIdx = 18
            ' Left point columns run from 18 to 116. PP gives DEL = 3, so columns 18 to 20 are
            ' enabled and 21 to 116 are disabled.
            For i As Integer = 1 To 99
                If DEL = 0 Or i > DEL Then
                    SprSetFocus(SprObj, IdxRow, ColIdx, False)
                Else
                    SprSetFocus(SprObj, IdxRow, ColIdx, True)
                End If
                ColIdx += 1
            Next
            '点の数（右）
            ColIdx = 117
            ' Right point columns run from 117 to 215, straight after the left block. SP gives DER
            ' = 12, so columns 117 to 128 are enabled.
            For i As Integer = 1 To 99
                If DER = 0 Or i > DER Then
                    SprSetFocus(SprObj, IdxRow, ColIdx, False)
                Else
                    SprSetFocus(SprObj, IdxRow, ColIdx, True)
                End If
                ColIdx += 1
            Next

            CurSheet = Nothing

        Catch ex As Exception
            ' Any failure of the late-bound Spread calls is reported here in the same format as
            ' for the curve sheet.
            Return "｢サーフェイス｣シートのフォーカス設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

        Return ""

    End Function

#End Region

End Module
