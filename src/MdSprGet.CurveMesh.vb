' Reads the curve mesh sheet of a FarPoint Spread control into the shared Cum array, one entry per
' data row, stopping at the first row that is blank after its first column. Each focusable cell is
' keyed by its column header text, parsed into the shared buffers idBuf or bias, range-checked,
' and then stored in Cum(num.CurveMesh). Blank cells either raise a "must be entered" error or,
' from the second row on, inherit the previous row's last ID and increment. The first failure
' scrolls the grid to the offending cell and returns its message. Success returns "". Option
' Strict Off is needed because SprObj and the sheet are late-bound Objects and cell Values are
' converted implicitly into Cum's typed fields.
Option Strict Off
Option Explicit On
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Partial Module MdSprGet

    '''===============================================================================
    '''<summary>カーブメッシュシート抽出</summary>
    '''<param name="SprObj">スプレッドオブジェクト</param>
    '''<returns>エラーメッセージ(ｴﾗｰ無しの場合""を返す)</returns>
    '''===============================================================================
    Function SprGetCurveMesh(ByVal SprObj As Object) As String

        ' Any unexpected exception, such as a late-bound member that does not exist, is caught
        ' below and turned into a message instead of propagating.
        Try

            Dim row As Integer
            Dim col As Integer
            Dim sBuf As String
            Dim EndData As Boolean
            ' Holds the integer parsed by the first Select Case; the second Select Case reads it
            ' for the same cell, so both must stay keyed on the same header text.
            Dim idBuf As Integer
            ' Cum index of the previous data row, or 0 while the first row is being read; this
            ' decides whether blank cells are errors or inherit values.
            Dim idl As Integer
            ' Despite its name, this holds any parsed real value, including the element size.
            Dim bias As Double
            Dim ActiveSheet As Object

            idl = 0

            With SprObj

                ' Switching ActiveSheetIndex changes the sheet the user sees as a side effect.
                ' Every later cell access goes through ActiveSheet.
                .ActiveSheetIndex = GetSheetIndex(SprObj, "カーブメッシュ")
                ActiveSheet = .ActiveSheet

                '全行数分ループ
                For row = 0 To ActiveSheet.RowCount - 1

                    'データ存在チェック
                    EndData = False
                    ' Column 0 is skipped, so a row that has text only in its first column still
                    ' counts as the end of the data.
                    For col = 1 To ActiveSheet.ColumnCount - 1
                        If ActiveSheet.Cells(row, col).Text.Trim.Length <> 0 Then
                            EndData = True
                            Exit For
                        End If
                    Next col

                    'データが全く入力されていない場合終了
                    If EndData = False Then
                        ' Reading stops at the first empty row, so any rows after a gap are
                        ' ignored.
                        Exit For

                    End If

                    ' The counter is advanced before the row is read, so this row fills Cum at the
                    ' new count. For example, if the count was 2, the row fills Cum(3).
                    num.CurveMesh += 1

                    'タイトル列でない列をループ
                    For col = 0 To ActiveSheet.ColumnCount - 1

                        ' Only focusable cells are read, which excludes title columns and any
                        ' other non-focusable cells.
                        If ActiveSheet.cells(row, col).CanFocus Then


                            'フィールド名称取得
                            sBuf = Replace(ActiveSheet.ColumnHeader.Cells(0, col).Text, vbLf, "")

                            '必須データ存在チェック
                            If sBuf = "ID" Or sBuf = "分割方法" Then
                                If ActiveSheet.Cells(row, col).Text.Length = 0 Then
                                    SprTopLeftActive(SprObj, row, col)
                                    ' This message uses the raw header text, which may still
                                    ' contain line feeds, while the parse messages below use sBuf.
                                    SprGetCurveMesh = ActiveSheet.ColumnHeader.Cells(0, col).Text & "は必ず入力して下さい。"
                                    Exit Function
                                End If
                            End If

                            'データ入力チェック
                            If ActiveSheet.Cells(row, col).Text.Length <> 0 Then

                                ' The first pass only checks that the text parses as a number.
                                ' Range checks and storage happen in the second Select Case, which
                                ' relies on idBuf or bias having just been set here.
                                Select Case sBuf

                                    Case "ID", "最初のID", "最後のID", "IDの増分", _
       "カーブ上の最小分割数", "閉曲線上の最小分割数", "その他の最小分割数"

                                        '整数チェック
                                        If Integer.TryParse(ActiveSheet.Cells(row, col).Text, idBuf) = False Then
                                            SprTopLeftActive(SprObj, row, col)
                                            SprGetCurveMesh = sBuf & "には整数を入力して下さい。"
                                            Exit Function
                                        End If

                                    ' Double.TryParse uses the current culture's number format, so
                                    ' "1.5" only parses under cultures that use a period as the
                                    ' decimal separator.
                                    Case "エレメントサイズ", "バイアス値"

                                        '実数チェック
                                        If Double.TryParse(ActiveSheet.Cells(row, col).Text, bias) = False Then
                                            SprTopLeftActive(SprObj, row, col)
                                            SprGetCurveMesh = sBuf & "には実数を入力して下さい。"
                                            Exit Function
                                        End If

                                End Select

                                ' Headers that the first pass does not parse (TYPE, エレメント数, 分割方法,
                                ' 間隔, バイアス位置) are stored below from the cell's Value with implicit
                                ' conversion and no range check.
                                Select Case sBuf

                                    Case "TYPE"
                                        'メッシュタイプ
                                        Cum(num.CurveMesh).Type = ActiveSheet.Cells(row, col).Text
                                        ' Type keeps the displayed text, while iType keeps the
                                        ' cell's underlying Value.
                                        Cum(num.CurveMesh).iType = ActiveSheet.Cells(row, col).Value

                                    Case "ID"
                                        'ID
                                        If idBuf < 1 Then
                                            SprTopLeftActive(SprObj, row, col)
                                            SprGetCurveMesh = sBuf & "には1以上を入力して下さい。"
                                            Exit Function
                                        End If
                                        If idBuf > MAX_INDEX Then
                                            SprTopLeftActive(SprObj, row, col)
                                            SprGetCurveMesh = "IDが最大値を超えています。" & _
                                                "IDの最大値は" & MAX_INDEX & "です。"
                                            Exit Function
                                        End If
                                        ' InIdx maps an ID back to the Cum index that owns it. A
                                        ' nonzero entry means an earlier row already used this ID.
                                        If InIdx(idBuf).Cum <> 0 Then
                                            SprTopLeftActive(SprObj, row, col)
                                            SprGetCurveMesh = "IDが他のカーブメッシュIDと重複しています。" & _
                                                "同じIDは使用しないで下さい。"
                                            Exit Function
                                        End If
                                        Cum(num.CurveMesh).id = idBuf
                                        ' The mapping is registered only after all checks pass, so
                                        ' a rejected ID never reserves a slot.
                                        InIdx(idBuf).Cum = num.CurveMesh

                                    Case "最初のID"
                                        '最初のID
                                        If idBuf < 1 Then
                                            SprTopLeftActive(SprObj, row, col)
                                            SprGetCurveMesh = sBuf & "には1以上を入力して下さい。"
                                            Exit Function
                                        End If
                                        Cum(num.CurveMesh).idf = idBuf

                                    Case "最後のID"
                                        '最後のID
                                        If idBuf < Cum(num.CurveMesh).idf Then
                                            SprTopLeftActive(SprObj, row, col)
                                            SprGetCurveMesh = sBuf & "には" & Cum(num.CurveMesh).idf & _
                                                "以上を入力して下さい。"
                                            Exit Function
                                        End If
                                        Cum(num.CurveMesh).idl = idBuf

                                    Case "IDの増分"
                                        'IDの増分
                                        If idBuf < 1 Then
                                            SprTopLeftActive(SprObj, row, col)
                                            SprGetCurveMesh = sBuf & "には1以上を入力して下さい。"
                                            Exit Function
                                        End If
                                        Cum(num.CurveMesh).inc = idBuf

                                    Case "エレメント数"
                                        'エレメント数
                                        Cum(num.CurveMesh).numElem = ActiveSheet.Cells(row, col).Value

                                    Case "エレメントサイズ"
                                        'エレメントサイズ
                                        If bias <= 0.000000000000001 Or 9.99 * 10 ^ 30 <= bias Then
                                            SprTopLeftActive(SprObj, row, col)
                                            SprGetCurveMesh = sBuf & "には1E-15～9.99E+30の実数を入力して下さい。"
                                            Exit Function
                                        End If
                                        Cum(num.CurveMesh).meshSize = bias

                                    Case "カーブ上の最小分割数"
                                        'カーブ上の最小分割数
                                        If idBuf < 1 Or 65535 < idBuf Then
                                            SprTopLeftActive(SprObj, row, col)
                                            SprGetCurveMesh = sBuf & "には1～65535を入力して下さい。"
                                            Exit Function
                                        End If
                                        Cum(num.CurveMesh).minLine = idBuf

                                    Case "閉曲線上の最小分割数"
                                        '閉曲線上の最小分割数
                                        If idBuf < 1 Or 65535 < idBuf Then
                                            SprTopLeftActive(SprObj, row, col)
                                            SprGetCurveMesh = sBuf & "には1～65535を入力して下さい。"
                                            Exit Function
                                        End If
                                        Cum(num.CurveMesh).minClosed = idBuf

                                    Case "その他の最小分割数"
                                        'その他の最小分割数
                                        If idBuf < 1 Or 65535 < idBuf Then
                                            SprTopLeftActive(SprObj, row, col)
                                            SprGetCurveMesh = sBuf & "には1～65535を入力して下さい。"
                                            Exit Function
                                        End If
                                        Cum(num.CurveMesh).minOther = idBuf

                                    Case "分割方法"
                                        '分割方法
                                        Cum(num.CurveMesh).biasMethod = ActiveSheet.Cells(row, col).Value

                                    Case "間隔"
                                        '間隔
                                        Cum(num.CurveMesh).spacing = ActiveSheet.Cells(row, col).Value

                                    Case "バイアス値"
                                        'バイアス値
                                        If bias < 1 Or 9.99 * 10 ^ 30 < bias Then
                                            SprTopLeftActive(SprObj, row, col)
                                            SprGetCurveMesh = sBuf & "には1より大きく9.99E30小さい実数を入力して下さい。"
                                            Exit Function
                                        End If
                                        Cum(num.CurveMesh).bias = bias

                                    Case "バイアス位置"
                                        'バイアス位置
                                        Cum(num.CurveMesh).biasLoc = ActiveSheet.Cells(row, col).Value

                                End Select

                            Else

                                'データの入力がない場合

                                '初回の場合
                                If idl = 0 Then

                                    '下記項目は初回必須
                                    If sBuf = "最後のID" OrElse sBuf = "IDの増分" OrElse _
                                        sBuf = "エレメント数" OrElse sBuf = "分割方法" OrElse sBuf = "間隔" Then

                                        ' On the first data row there is no previous row to
                                        ' inherit from, so these five columns must be filled.
                                        SprTopLeftActive(SprObj, row, col)
                                        SprGetCurveMesh = "最初の" & _
                                            ActiveSheet.ColumnHeader.Cells(0, col).Text & _
                                            "は必ず入力して下さい。"
                                        Exit Function

                                    End If

                                End If

                                '寸法値必須チェック
                                If sBuf = "エレメントサイズ" OrElse sBuf = "カーブ上の最小分割数" OrElse _
                                    sBuf = "閉曲線上の最小分割数" OrElse sBuf = "その他の最小分割数" Then

                                    ' The element size and all three minimum division counts must
                                    ' be filled on every row.
                                    SprTopLeftActive(SprObj, row, col)
                                    SprGetCurveMesh = ActiveSheet.ColumnHeader.Cells(0, col).Text & _
                                        "は必ず入力して下さい。"
                                    Exit Function

                                End If

                                'バイアス値チェック
                                If sBuf = "バイアス値" OrElse sBuf = "バイアス位置" Then

                                    ' Both bias columns must be filled on every row whenever the
                                    ' cell is focusable.
                                    SprTopLeftActive(SprObj, row, col)
                                    SprGetCurveMesh = ActiveSheet.ColumnHeader.Cells(0, col).Text & _
                                        "は必ず入力して下さい。"
                                    Exit Function

                                End If

                                Select Case sBuf

                                    ' The first ID is never inherited, so a blank one is an error
                                    ' on every row.
                                    Case "最初のID"
                                        SprTopLeftActive(SprObj, row, col)
                                        SprGetCurveMesh = sBuf & "は必ず入力して下さい。"
                                        Exit Function

                                    Case "最後のID"
                                        If idl <> 0 Then
                                            ' A blank last ID on a later row copies the previous
                                            ' row's value. For example, if row 1 has 最後のID 100, a
                                            ' row 2 with this cell blank also gets 100.
                                            Cum(num.CurveMesh).idl = Cum(idl).idl
                                        End If

                                    Case "IDの増分"
                                        If idl <> 0 Then
                                            Cum(num.CurveMesh).inc = Cum(idl).inc
                                        End If

                                End Select

                            End If

                        End If

                    Next col

                    ' This row becomes the source for values inherited by the next row.
                    idl = num.CurveMesh

                Next row

                ' Only the local reference is cleared; the spread's active sheet stays switched to
                ' the curve mesh sheet.
                ActiveSheet = Nothing

            End With

            ' An empty string signals success to the caller, matching the documented return value.
            Return ""

        Catch ex As Exception
            ' The message joins the sheet name, the exception text and the stack trace with line
            ' feeds for display.
            Return "｢カーブメッシュ｣シートの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace

        End Try
    End Function

End Module
