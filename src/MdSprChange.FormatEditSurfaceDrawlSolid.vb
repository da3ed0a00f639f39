' Sets up one row of the solid-editing Spread sheets from the division code in its column 0. It
' decides which cells are cleared, which cells get which combo-box or number cell type, and what
' flag each column passes to SprSetFocus. SprFormatEditSurfaceDrawl reacts only to the 0/1 value
' in column 3 for a fixed set of codes. SprFormatSolid rebuilds a whole row and ends by calling
' SprFormatSolidOpration. Option Strict Off is needed because SprObj is typed As Object and every
' sheet access is late-bound. Both functions report failure through their return string, and an
' empty string means success.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win

Partial Module MdSprChange
    '【機能】Spread面形状の行フォーカス設定を背景色＆Lock。「面編集」以外
    '【引数】SprObj：入力シートオブジェクト
    '        IdxRow：カレント行
    '【戻値】"":正常終了","文字列":エラーメッセージ
    Public Function SprFormatEditSurfaceDrawl(ByVal SprObj As Object, ByVal IdxRow As Integer) As String
        Try
            With SprObj.ActiveSheet
                ' Only rows whose column 0 code is listed below are touched; any other code falls
                ' through and the function still returns an empty string.
                Select Case .Cells(IdxRow, 0).Text
                    Case "CI"
                        Select Case .Cells(IdxRow, 3).Value
                            ' When column 3 is 0, the dependent cells are emptied before
                            ' SprSetFocus gets False, so no earlier entry stays in a cell given
                            ' that flag.
                            Case 0
                                .cells(IdxRow, 4).text = ""
                                .cells(IdxRow, 5).text = ""
                                Call SprSetFocus(SprObj, IdxRow, 4, False)
                                Call SprSetFocus(SprObj, IdxRow, 5, False)
                            Case 1
                                Call SprSetFocus(SprObj, IdxRow, 4, True)
                                Call SprSetFocus(SprObj, IdxRow, 5, True)
                        End Select
                    ' For these codes only column 5 depends on column 3; column 4 is left as it
                    ' is.
                    Case "SU", "PA", "PS", "EP", "PN", "EN"
                        Select Case .Cells(IdxRow, 3).Value
                            Case 0
                                .cells(IdxRow, 5).text = ""
                                Call SprSetFocus(SprObj, IdxRow, 5, False)
                            Case 1
                                Call SprSetFocus(SprObj, IdxRow, 5, True)
                        End Select
                End Select
            End With

            Return ""

        Catch ex As Exception
            ' Any exception, including a late-bound member failing on SprObj, becomes a message
            ' with the exception text and stack trace joined by line feeds.
            Return "｢ソリッド分割｣シートのフォーカス設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    '【機能】Spread断面形状の行フォーカス設定を背景色＆Lock。「ソリッド」
    '【引数】SprObj：入力シートオブジェクト
    '        IdxRow：カレント行
    '【戻値】"":正常終了","文字列":エラーメッセージ
    Public Function SprFormatSolid(ByVal SprObj As Object, ByVal IdxRow As Integer) As String
        ' One flag per column, indexed by column number; entries start False and only the ones
        ' assigned below become True before being handed to SprSetFocus.
        Dim RowLock As Boolean()
        Dim solidDiv As String

        Dim ReadOnlyCellType As GeneralCellType '読取専用
        Dim ComboCellType As FarPoint.Win.Spread.CellType.ComboBoxCellType 'コンボボックス
        Dim NumCellType As FarPoint.Win.Spread.CellType.NumberCellType '数値型
        Dim CboDiv() As String '「ソリッド使途」コンボボックス内容
        Dim CboPos() As String '「位置」コンボボックス内容
        Dim CboNormal() As String '「法線ベクトル」コンボボックス内容

        Try
            '「ソリッド編集」シート全列ﾛｯｸの配列を作成
            ReDim RowLock(SprObj.ActiveSheet.ColumnCount - 1)

            'ｾﾙﾀｲﾌﾟの生成
            NumCellType = New FarPoint.Win.Spread.CellType.NumberCellType
            ReadOnlyCellType = New FarPoint.Win.Spread.CellType.GeneralCellType

            ' Zero decimal places makes the numeric columns accept whole numbers only.
            NumCellType.DecimalPlaces = 0
            ' The format shows at least one decimal and up to six: 3 shows as "3.0" and 1.23456789
            ' as "1.234568".
            ReadOnlyCellType.FormatString = "0.0#####"

            With SprObj.ActiveSheet
                '行ﾛｯｸの設定---------------------------------------
                '区分取得
                solidDiv = .Cells(IdxRow, 0).Text
                ' A row with no division code is left untouched and counts as success.
                If solidDiv.Length = 0 Then Return ""

                '入力値をクリア
                Dim i As Integer = 0
                Dim x As Integer = 0

                ' Clears every column from 3 to the end, including the type combo in column 3, so
                ' a new division always starts from an empty row.
                For x = 3 To .ColumnCount - 1
                    .Cells(IdxRow, x).text = ""
                Next x

                '全項目ﾛｯｸ
                Select Case solidDiv
                    ' PEX and PRE set the same pattern, as do NEX and NRE, while PR sets only
                    ' columns 6 to 12. Indices up to 18 need at least 19 columns; otherwise the
                    ' IndexOutOfRangeException ends in the Catch.
                    Case "PEX"
                        RowLock(4) = True
                        RowLock(7) = False
                        RowLock(8) = True
                        RowLock(9) = False
                        RowLock(10) = False
                        RowLock(11) = True
                        RowLock(12) = False
                        RowLock(13) = False
                        RowLock(14) = True
                        RowLock(15) = False
                        RowLock(16) = False
                        RowLock(17) = True

                    Case "PRE"
                        RowLock(4) = True
                        RowLock(7) = False
                        RowLock(8) = True
                        RowLock(9) = False
                        RowLock(10) = False
                        RowLock(11) = True
                        RowLock(12) = False
                        RowLock(13) = False
                        RowLock(14) = True
                        RowLock(15) = False
                        RowLock(16) = False
                        RowLock(17) = True
                    Case "PR"
                        RowLock(6) = True
                        RowLock(7) = False
                        RowLock(8) = True
                        RowLock(9) = True
                        RowLock(10) = True
                        RowLock(11) = True
                        RowLock(12) = True
                    Case "NEX"
                        RowLock(4) = True
                        RowLock(7) = True
                        RowLock(8) = True
                        RowLock(9) = True
                        RowLock(10) = True
                        RowLock(11) = True
                        RowLock(12) = True
                        RowLock(13) = True
                        RowLock(14) = True
                        RowLock(15) = True
                        RowLock(16) = True
                        RowLock(17) = True
                    Case "NRE"
                        RowLock(4) = True
                        RowLock(7) = True
                        RowLock(8) = True
                        RowLock(9) = True
                        RowLock(10) = True
                        RowLock(11) = True
                        RowLock(12) = True
                        RowLock(13) = True
                        RowLock(14) = True
                        RowLock(15) = True
                        RowLock(16) = True
                        RowLock(17) = True
                End Select
                'ノートはすべてノﾛｯｸ解除
                For k As Long = 20 To RowLock.Length - 1
                    RowLock(k) = True
                Next

                '直方体で有効化
                RowLock(5) = True

                'デフォルト設定該当列でない場合
                RowLock(18) = True

                'ロック設定
                For j As Integer = 4 To .ColumnCount - 1
                    ' Columns 0 to 3 are never passed here, so RowLock(0) to RowLock(3) are
                    ' unused.
                    Call SprSetFocus(SprObj, IdxRow, j, RowLock(j))
                Next

                'セルの属性を設定
                'ｺﾝﾎﾞﾎﾞｯｸｽ------------------------------------------------------------
                '[ﾀｲﾌﾟ]--------------------------------------
                ComboCellType = New FarPoint.Win.Spread.CellType.ComboBoxCellType
                ' Item text and ItemData are built in parallel, so position n in the list stores
                ' value n.
                Select Case solidDiv
                    Case "PEX", "PRE", "NEX", "NRE"
                        CboDiv = {"新規", "追加-突出", "削除-穴"}
                        ComboCellType.ItemData = {0, 1, 2}
                    Case "PR"
                        CboDiv = {"新規", "追加", "削除", "共通"}
                        ComboCellType.ItemData = {0, 1, 2, 3}
                End Select
                ComboCellType.Items = CboDiv
                ' With EditorValue.ItemData the cell value becomes the matching ItemData entry;
                ' for example, choosing "削除-穴" stores 2.
                ComboCellType.EditorValue = EditorValue.ItemData
                ' MaxDrop equal to the item count lets the whole list drop down without scrolling.
                ComboCellType.MaxDrop = CboDiv.Length

                .cells(IdxRow, 3).CellType = ComboCellType

                '[位置]--------------------------------------
                ComboCellType = New FarPoint.Win.Spread.CellType.ComboBoxCellType
                Select Case solidDiv
                    Case "PEX", "NEX"
                        CboPos = {"深さ", "位置", "貫通"}
                        ComboCellType.ItemData = {0, 1, 2}
                    Case "PRE", "NRE"
                        CboPos = {"角度", "位置", "全周"}
                        ComboCellType.ItemData = {0, 1, 2}
                End Select
                ' The two-character prefix is "PR" for both "PR" and "PRE", so only "PEX", "NEX"
                ' and "NRE" get the position combo in column 4.
                If solidDiv.Substring(0, 2) <> "PR" Then
                    ComboCellType.Items = CboPos
                    ComboCellType.EditorValue = EditorValue.ItemData
                    ComboCellType.MaxDrop = CboPos.Length

                    .cells(IdxRow, 4).CellType = ComboCellType
                End If

                '[法線ベクトル]--------------------------------------
                ComboCellType = New FarPoint.Win.Spread.CellType.ComboBoxCellType
                Select Case solidDiv
                    Case "PEX", "NEX"
                        CboNormal = {"ポジティブ(法線)", "ネガティブ(法線)", "両方向(法線)", "ポジティブ(ﾍﾞｸﾄﾙ)", _
                                    "ネガティブ(ﾍﾞｸﾄﾙ)", "両方向(ﾍﾞｸﾄﾙ)"}
                        ComboCellType.ItemData = {0, 1, 2, 3, 4, 5}
                    Case "PRE", "NRE"
                        CboNormal = {"ポジティブ", "ネガティブ", "両方向"}
                        ComboCellType.ItemData = {0, 1, 2}
                    Case "PR"
                        CboNormal = {"ポジティブ", "ネガティブ"}
                        ComboCellType.ItemData = {0, 1}
                End Select
                ComboCellType.Items = CboNormal
                ComboCellType.EditorValue = EditorValue.ItemData
                ComboCellType.MaxDrop = CboNormal.Length

                .cells(IdxRow, 5).CellType = ComboCellType

                '[形状]--------------------------------------
                ComboCellType = New FarPoint.Win.Spread.CellType.ComboBoxCellType
                Dim CboShape() As String
                ' This prefix test is true for both "PR" and "PRE", so both get the shape list in
                ' column 6.
                If solidDiv.Substring(0, 2) = "PR" Then
                    CboShape = {"直方体-中心", "直方体-ｺｰﾅｰ", "円筒", "円錐", "球-8面体", "球-6面体"}
                    ComboCellType.ItemData = {0, 1, 2, 3, 4, 5}

                    ComboCellType.Items = CboShape
                    ComboCellType.EditorValue = EditorValue.ItemData
                    ComboCellType.MaxDrop = CboShape.Length

                    .cells(IdxRow, 6).CellType = ComboCellType
                End If


                'ﾀｲﾌﾟ変更時にレイヤセットONの場合必ず「追加」＆「共通」の場合レイヤ新規禁止
                '--20200323
                If solidDiv = "PEX" OrElse
                   solidDiv = "PRE" OrElse
                   solidDiv = "NEX" OrElse
                   solidDiv = "NRE" Then
                    ' This runs after the lock loop above, so for these four codes the last 99
                    ' columns are passed True regardless of RowLock. With 120 columns it covers
                    ' columns 21 to 119.
                    For i = .ColumnCount - 99 To .ColumnCount - 1
                        Call SprSetFocus(SprObj, IdxRow, i, True)
                    Next
                End If


                '領域に対して計算書記述なし------------------------------------------------------------------
                For i = 8 To 14 Step 3
                    Select Case solidDiv
                        Case "PEX", "PRE"
                            .Columns(i).CellType = NumCellType
                        Case "PR", "NEX", "NRE"
                            .Columns(i).CellType = ReadOnlyCellType
                    End Select
                Next 'i

                ' Runs last, after all cell types are in place; a non-empty message from it
                ' becomes this function's result.
                Dim OpMsg As String = SprFormatSolidOpration(SprObj, IdxRow)
                If Not String.IsNullOrEmpty(OpMsg) Then Return OpMsg
            End With

            Return ""

        Catch ex As Exception
            ' The wording names the solid sheet, so callers can tell this failure from the one
            ' reported by SprFormatEditSurfaceDrawl.
            Return "｢ソリッド｣シートのフォーカス設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
