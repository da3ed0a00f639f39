' Reads the "ビュー" sheet of a Spread control into the Vi array, with each row becoming one view
' numbered by num.View. The column header text decides which field a cell fills. InIdx maps each
' ID back to its view number. The function returns an empty string on success. On the first bad
' cell it returns an error message and calls SprTopLeftActive with that cell's row and column.
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType

Partial Module MdSprGet
    '-------------------------------------------------------------------------------
    '　機能：｢ビュー｣シートの読込む
    '-------------------------------------------------------------------------------
    '　引数：SprObj    : (INPUT)     'SpreadのObject
    '　戻値：エラーメッセージ
    '-------------------------------------------------------------------------------
    Public Function SprGetView(ByVal SprObj As Object) As String
        ' Shared by the end-of-data scan and the field loop; each resets it before use.
        Dim sRow As Integer
        Dim sCol As Integer
        Dim data As Object
        Dim id As Integer
        Dim RotaVal As Double

        Try
            'ｶﾚﾝﾄｼｰﾄに設定
            SprObj.ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "ビュー")
            With SprObj.ActiveSheet()
                'データの最終行までループ
                For sRow = 0 To .RowCount - 1
                    'データがこの行で終了しているか調べる =========
                    Dim flg_end As Boolean = False                  '
                    ' Column 0 is left out of both the blank-row test and the field loop, so it
                    ' never affects reading.
                    For sCol = 1 To .ColumnCount - 1                '
                        With .Cells(sRow, sCol)                     '
                            ' Trimming makes a row holding only spaces count as blank.
                            If .Text.Trim.Length <> 0 Then          '
                                flg_end = True                      '
                                Exit For                            '
                            End If                                  '
                        End With                                    '
                    Next                                            '
                    ' This leaves the row loop, so any rows after the first blank row are ignored
                    ' even if they hold data.
                    If flg_end = False Then Exit For               '
                    '================================================

                    'ビューの個数をｶｳﾝﾄｱｯﾌﾟ
                    num.View += 1
                    For sCol = 1 To .ColumnCount - 1
                        'セルにフォーカスが移動できる？
                        If .Cells(sRow, sCol).CanFocus Then
                            '値が入力されている場合のみ
                            If .Cells(sRow, sCol).Text.Length <> 0 Then
                                '見出しを取得して処理を分ける
                                data = .ColumnHeader.Cells(0, sCol).Text
                                ' Matching is by the exact header text, so a renamed header makes
                                ' its column silently ignored.
                                If data = "ID" Then           'ID
                                    '入力データのﾁｪｯｸ
                                    If Integer.TryParse(.Cells(sRow, sCol).Text, id) = False Then
                                        'エラーメッセージ編集
                                        MdSprChange.SprTopLeftActive(SprObj, sRow, sCol)
                                        SprGetView = .ColumnHeader.Cells(0, sCol).Text & "には整数を入力して下さい。"
                                        Exit Function
                                    ElseIf id <= 0 Then
                                        'エラーメッセージ編集
                                        MdSprChange.SprTopLeftActive(SprObj, sRow, sCol)
                                        SprGetView = .ColumnHeader.Cells(0, sCol).Text & "には1以上を入力して下さい。"
                                        Exit Function
                                    End If
                                    'IDの重複チェック
                                    If InIdx(id).Vi <> 0 Then
                                        'エラーメッセージ編集
                                        MdSprChange.SprTopLeftActive(SprObj, sRow, sCol)
                                        SprGetView = "ビューIDが重複しています。同じIDは使用しないで下さい。"
                                        Exit Function
                                    End If
                                    ' Links both ways: for example, ID 5 on the third view row
                                    ' gives Vi(3).id = 5 and InIdx(5).Vi = 3, assuming num.View
                                    ' started at 0.
                                    Vi(num.View).id = id
                                    InIdx(id).Vi = num.View
                                ElseIf data = "タイトル" Then
                                    Vi(num.View).Title = .Cells(sRow, sCol).Text.trim
                                ElseIf data = "TYPE" Then
                                    ' Stores both the cell's underlying Value and its displayed
                                    ' Text, which can differ depending on the cell type.
                                    Vi(num.View).iType = .Cells(sRow, sCol).Value
                                    Vi(num.View).Type = .Cells(sRow, sCol).Text
                                ElseIf data = "X軸回転角度" OrElse
                                   data = "Y軸回転角度" OrElse
                                   data = "Z軸回転角度" Then
                                    '入力データのﾁｪｯｸ
                                    If Double.TryParse(.Cells(sRow, sCol).Text, RotaVal) = False Then
                                        'エラーメッセージ編集
                                        MdSprChange.SprTopLeftActive(SprObj, sRow, sCol)
                                        SprGetView = .ColumnHeader.Cells(0, sCol).Text & "には実数を入力して下さい。"
                                        Exit Function
                                    End If
                                    ' The header is read again so the parsed angle goes only to
                                    ' the axis named in this column.
                                    data = .ColumnHeader.Cells(0, sCol).Text
                                    If data = "X軸回転角度" Then
                                        Vi(num.View).RotaX = RotaVal
                                    ElseIf data = "Y軸回転角度" Then
                                        Vi(num.View).RotaY = RotaVal
                                    ElseIf data = "Z軸回転角度" Then
                                        Vi(num.View).RotaZ = RotaVal
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            End With
            ' An empty string is the success signal callers test for.
            SprGetView = ""

        Catch ex As Exception
            ' Views read before the failure stay in Vi and num.View. The message carries the
            ' exception text and stack trace on separate lines.
            SprGetView = "｢ビュー｣シートの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
End Module
