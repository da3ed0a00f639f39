' Reads the "マテリアル" sheet of a spreadsheet object row by row into the Ma array, counting stored
' rows in num.Material and recording in InIdx which slot holds each MID. Reading stops at the
' first row whose non-title cells from column 1 onward are all blank. The first row must fill
' every non-title column, while later rows may leave a value blank to take it from the previous
' stored row. On bad input the offending cell is passed to SprTopLeftActive and a message is
' returned; success returns an empty string.
Partial Module MdSprGet

    '-----------------------------------------------------------------------
    '　機能:スプレッド シートからマテリアルデータを取得する
    '　引数:SprObj    （）  :スプレッド
    '　戻値:エラーメッセージ（正常時は空文字）
    '-----------------------------------------------------------------------
    Function SprGetMaterial(ByVal SprObj As Object) As String

        ' Any exception below ends up in the Catch, which turns it into a message instead of
        ' letting it propagate.
        Try
            Dim num1 As Integer
            Dim val1 As Double
            Dim ActId As Boolean

            'マテリアル シートをアクティブにする
            With SprObj
                ' Column headers are matched by their text below, so the lookup by sheet name must
                ' come first.
                .ActiveSheetIndex = GetSheetIndex(SprObj, "マテリアル")
                'マテリアル シートをアクティブシートとする
                With .ActiveSheet

                    For row As Integer = 0 To .RowCount - 1
                        ActId = False

                        'IDのチェック
                        For col As Integer = 1 To .ColumnCount - 1
                            ' Title cells and column 0 are ignored when deciding whether a row has
                            ' data, so a row holding only a title counts as blank.
                            If .ColumnHeader.Cells(0, col).Text <> "タイトル" Then
                                If .Cells(row, col).Text.Trim.Length <> 0 Then
                                    ActId = True
                                    Exit For
                                End If
                            End If
                        Next col

                        '未入力の場合は終了
                        If ActId = False Then
                            ' A blank row ends the read, so any rows after the first gap are never
                            ' loaded.
                            Exit For
                        End If

                        ' No row is stored yet, so this is the first data row. Since it has
                        ' nothing to inherit from, every non-title column must be filled.
                        If num.Material = 0 Then
                            For col As Integer = 1 To .ColumnCount - 1
                                If .ColumnHeader.Cells(0, col).Text <> "タイトル" Then
                                    ' This test uses the raw length without trimming, so a cell
                                    ' holding only spaces passes here.
                                    If .Cells(row, col).Text.Length = 0 Then
                                        Call SprTopLeftActive(SprObj, row, col)
                                        Return ("最初の行の" & .ColumnHeader.Cells(0, col).Text & "は必ず入力して下さい。")
                                    End If
                                End If
                            Next col
                        End If

                        'データをメモリに格納
                        num.Material += 1
                        ' num.Material is already incremented, so every value below goes to the
                        ' new slot. If an error returns mid-row, the count still includes that
                        ' partly filled slot.
                        For col As Integer = 0 To .ColumnCount - 1
                            '固定項目のチェック
                            If .ColumnHeader.Cells(0, col).Text = "MID" Then
                                If .Cells(row, col).Text.Length = 0 Then
                                    Call SprTopLeftActive(SprObj, row, col)
                                    Return (.ColumnHeader.Cells(0, col).Text & "は必ず入力して下さい。")
                                End If
                            End If

                            ' Filled cells are parsed and checked. Empty cells fall to the Else
                            ' branch and may be copied from the row above.
                            If .Cells(row, col).Text.Length <> 0 Then
                                'タイトルデータ取得
                                Select Case .ColumnHeader.Cells(0, col).Text
                                    Case "MID"
                                        'MID
                                        If Integer.TryParse(.Cells(row, col).Text, num1) = False Then
                                            Call SprTopLeftActive(SprObj, row, col)
                                            Return (.ColumnHeader.Cells(0, col).Text & "には整数を入力して下さい。")
                                        Else
                                            If num1 <= 0 Then
                                                Call SprTopLeftActive(SprObj, row, col)
                                                Return (.ColumnHeader.Cells(0, col).Text & "には1以上を入力して下さい。")
                                            Else
                                                ' A nonzero InIdx entry means the MID already points
                                                ' to a stored row. For example, two rows with MID 3
                                                ' fail on the second.
                                                If InIdx(num1).Ma <> 0 Then
                                                    Call SprTopLeftActive(SprObj, row, col)
                                                    Return ("マテリアルのMIDが重複しています。同じMIDは使用しないで下さい。")
                                                End If
                                                Ma(num.Material).id = num1
                                                ' Forward and reverse links: Ma(slot).id gives the
                                                ' MID, and InIdx(MID).Ma gives the slot.
                                                InIdx(num1).Ma = num.Material
                                            End If
                                        End If

                                    Case "タイトル"
                                        Ma(num.Material).Title = .Cells(row, col).Text.trim

                                    ' The four properties share one parse-and-range check and are
                                    ' then stored in separate fields.
                                    Case "縦弾性係数", "横弾性係数", "ポアソン比", "質量密度"
                                        If Double.TryParse(.Cells(row, col).Text, val1) = False Then
                                            Call SprTopLeftActive(SprObj, row, col)
                                            Return (.ColumnHeader.Cells(0, col).Text & "には実数を入力して下さい。")
                                        Else
                                            ' Zero passes and only negatives are rejected, so a
                                            ' ポアソン比 of 0 is accepted.
                                            If val1 < 0 Then
                                                Call SprTopLeftActive(SprObj, row, col)
                                                Return (.ColumnHeader.Cells(0, col).Text & "には0以上を入力して下さい。")
                                            Else
                                                Select Case .ColumnHeader.Cells(0, col).Text
                                                    Case "縦弾性係数"
                                                        Ma(num.Material).Ex = val1
                                                    Case "横弾性係数"
                                                        Ma(num.Material).Gx = val1
                                                    Case "ポアソン比"
                                                        Ma(num.Material).Nuxy = val1
                                                    Case "質量密度"
                                                        Ma(num.Material).den = val1
                                                End Select
                                            End If
                                        End If
                                End Select
                            Else
                                ' Blank cells copy the previous slot's value. For example, if row
                                ' 1 has ポアソン比 0.3 and row 2 leaves it empty, slot 2 also gets 0.3.
                                ' The first slot is skipped because the check at the top has
                                ' already forced it to be filled.
                                If num.Material <> 1 Then
                                    Select Case .ColumnHeader.Cells(0, col).Text
                                        Case "タイトル"
                                            Ma(num.Material).Title = Ma(num.Material - 1).Title
                                        Case "縦弾性係数"
                                            Ma(num.Material).Ex = Ma(num.Material - 1).Ex
                                        Case "横弾性係数"
                                            Ma(num.Material).Gx = Ma(num.Material - 1).Gx
                                        Case "ポアソン比"
                                            Ma(num.Material).Nuxy = Ma(num.Material - 1).Nuxy
                                        Case "質量密度"
                                            Ma(num.Material).den = Ma(num.Material - 1).den
                                    End Select
                                End If
                            End If
                        Next col
                    Next row
                End With
            End With
            ' An empty string is the success signal to the caller.
            Return ("")
        Catch ex As Exception
            ' The message includes the exception text and stack trace, separated by line feeds.
            Return ("｢マテリアル｣シートの読込み中に予期しないエラーが発生しました。" + vbLf + ex.Message + vbLf + ex.StackTrace)
        End Try
    End Function

End Module
