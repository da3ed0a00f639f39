' Rebuilds the editors of one row on the solid sheet, keyed by the operation code in column 0.
' SprFormatSolidOpration sets the column 4 combo list from that code and column 3, or calls
' SprSetFocus on column 19 for PR, then hands the row to SprFormatSolidDepthMode. That method sets
' the column 5 combo list from the code and the stored column 4 value, then hands the row to
' SprFormatSolidDirMode. Each stage returns the next stage's string, so that text reaches the
' caller unchanged. A blank code stops the chain with an empty result.
Partial Module MdSprChange

    '===================================================================================
    '   機能：「ソリッド」シートのフォーカス設定
    ' 引数: sprObj        : スプレッドオブジェクト
    ' 　　：idxRow        : 行Index　(IN)
    ' 戻値: エラーメッセージ（正常時は空文字）
    '===================================================================================
    Public Function SprFormatSolidOpration(ByVal SprObj As Object, ByVal IdxRow As Integer) As String
        Dim RetByte() As Boolean    '戻り値
        Dim w_StrTmp As String

        SprFormatSolidOpration = ""
        Try
            ReDim RetByte(SprObj.ActiveSheet.ColumnCount - 1)
            With SprObj.ActiveSheet
                '操作
                w_StrTmp = .Cells(IdxRow, 0).Text
                ' A blank code returns before the chained call at the end, so no later stage runs
                ' for this row.
                If w_StrTmp.Length = 0 Then
                    SprFormatSolidOpration = ""
                    Exit Function
                Else
                    Dim wCmbType As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    Dim wItems() As String
                    Select Case w_StrTmp
                        Case "PEX", "NEX"
                            ' Only a column 3 value of 2 adds the third choice, with item data 2.
                            ' Any other value gives two choices.
                            If .cells(IdxRow, 3).value <> 2 Then
                                wItems = New String() {"深さ", "位置"}
                                wCmbType.ItemData = New String() {CStr(0), CStr(1)}
                            Else
                                wItems = New String() {"深さ", "位置", "貫通"}
                                wCmbType.ItemData = New String() {CStr(0), CStr(1), CStr(2)}
                            End If
                            wCmbType.Items = wItems
                            ' With Index as the editor value, the cell stores the list position
                            ' (0, 1 or 2), which equals the item data here.
                            ' SprFormatSolidDepthMode later reads this stored value from column 4.
                            wCmbType.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.Index
                            wCmbType.MaxDrop = wItems.Length
                            .cells(IdxRow, 4).CellType = wCmbType
                        Case "PRE", "NRE"
                            wCmbType.ItemData = New String() {CStr(0), CStr(1), CStr(2)}
                            wItems = New String() {"角度", "位置", "全周"}
                            wCmbType.Items = wItems
                            wCmbType.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.Index
                            wCmbType.MaxDrop = wItems.Length
                            .cells(IdxRow, 4).CellType = wCmbType
                        ' PR gets no combo. SprSetFocus is called for column 19 with True only
                        ' when column 3 holds 0, and with False for any other value.
                        Case "PR"
                            If .cells(IdxRow, 3).value = 0 Then
                                SprSetFocus(SprObj, IdxRow, 19, True)
                            Else
                                SprSetFocus(SprObj, IdxRow, 19, False)
                            End If
                    End Select
                End If
            End With
            ' This runs for every non-blank code, including codes that match no case, so column 5
            ' is always handled after column 4 has been set.
            SprFormatSolidOpration = SprFormatSolidDepthMode(SprObj, IdxRow)
        Catch ex As Exception
            ' The text joins a fixed message, the exception message and the stack trace, separated
            ' by line feeds.
            SprFormatSolidOpration = "｢ソリッド｣シートのフォーカス設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    '===================================================================================
    '   機能：「ソリッド」シートの方向に応じたフォーカス設定
    ' 引数: sprObj        : スプレッドオブジェクト
    ' 　　：idxRow        : 行Index　(IN)
    ' 戻値: エラーメッセージ（正常時は空文字）
    '===================================================================================
    Public Function SprFormatSolidDepthMode(ByVal SprObj As Object, ByVal IdxRow As Integer) As String
        Dim RetByte() As Boolean    '戻り値
        Dim w_StrTmp As String

        SprFormatSolidDepthMode = ""
        Try
            ReDim RetByte(SprObj.ActiveSheet.ColumnCount - 1)
            With SprObj.ActiveSheet
                '操作
                w_StrTmp = .Cells(IdxRow, 0).Text
                If w_StrTmp.Length = 0 Then
                    SprFormatSolidDepthMode = ""
                    Exit Function
                Else
                    Dim wCmbType As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    Dim wItems() As String
                    Select Case w_StrTmp
                        Case "PEX", "NEX"
                            ' A column 4 value of 1, the second choice set by
                            ' SprFormatSolidOpration, removes the first three entries and leaves
                            ' only item data 3 to 5.
                            If .cells(IdxRow, 4).value <> 1 Then
                                wItems = New String() {"ポジティブ(法線)", "ネガティブ(法線)", "両方向(法線)", "ポジティブ(ﾍﾞｸﾄﾙ)", "ネガティブ(ﾍﾞｸﾄﾙ)", "両方向(ﾍﾞｸﾄﾙ)"}
                                wCmbType.ItemData = New String() {CStr(0), CStr(1), CStr(2), CStr(3), CStr(4), CStr(5)}
                            Else
                                wItems = New String() {"ポジティブ(ﾍﾞｸﾄﾙ)", "ネガティブ(ﾍﾞｸﾄﾙ)", "両方向(ﾍﾞｸﾄﾙ)"}
                                wCmbType.ItemData = New String() {CStr(3), CStr(4), CStr(5)}
                            End If
                            wCmbType.Items = wItems
                            ' ItemData as the editor value keeps stored numbers consistent across
                            ' both lists. Picking the first entry stores 3 in the short list and 0
                            ' in the full one, so a stored 3 means the same entry either way.
                            wCmbType.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData
                            wCmbType.MaxDrop = wItems.Length
                            .cells(IdxRow, 5).CellType = wCmbType
                        Case "PRE", "NRE"
                            wCmbType.ItemData = New String() {CStr(0), CStr(1), CStr(2)}
                            wItems = New String() {"ポジティブ", "ネガティブ", "両方向"}
                            wCmbType.Items = wItems
                            ' This list never changes length, so Index stores 0 to 2, equal to the
                            ' item data.
                            wCmbType.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.Index
                            wCmbType.MaxDrop = wItems.Length
                            .cells(IdxRow, 5).CellType = wCmbType
                    End Select
                End If
            End With
            ' The string returned by SprFormatSolidDirMode becomes this method's result and passes
            ' on up through SprFormatSolidOpration.
            SprFormatSolidDepthMode = SprFormatSolidDirMode(SprObj, IdxRow)
        Catch ex As Exception
            ' The fixed text is the same as in SprFormatSolidOpration, so only the stack trace
            ' shows which stage failed.
            SprFormatSolidDepthMode = "｢ソリッド｣シートのフォーカス設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
