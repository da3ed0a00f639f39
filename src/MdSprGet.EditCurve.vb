' Reads the rows of the "カーブ編集" sheet into the shared Gm geometry array, one new entry per row,
' and returns an empty string on success or the first error message found. Each row is read column
' by column, choosing the field by header text; filled cells are parsed and range-checked, and
' many blank cells copy their value from the last earlier row of a suitable curve type. IDs are
' registered in InIdx(...).Gm for the duplicate check, and PIDs must already appear in
' InIdx(...).Ba, so the beam property sheet has to be read before this function. On any error,
' SprTopLeftActive usually moves the view to the offending cell before the message is returned.
Option Strict Off
Option Explicit On
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports FarPoint.Win.Spread.CellType
Imports GrapeCity.Spreadsheet
Imports GrapeCity.Spreadsheet.Data


Partial Module MdSprGet

    '-------------------------------------------------------------------------------
    ' 機能      :｢カーブ編集｣シートを読み込む
    '
    ' 返り値    :エラーメッセージ
    '-------------------------------------------------------------------------------
    Public Function SprGetEditCurve(ByVal SprObj As Object) As String

        ' Used first as the row counter and then, through line, reused as the column counter of
        ' the blank-row test.
        Dim row As Integer
        Dim line As Integer
        Dim col As Integer
        Dim Sht As Object
        Dim txt As String
        Dim ln As Integer = 0
        ' e_id holds each integer parsed from a cell and e_pid each real, whatever the column;
        ' both are overwritten column by column.
        Dim e_id As Integer
        Dim e_pid As Double
        Dim ret As String

        Try
            ' txt keeps the last result of CellCheckPoint for the whole function, across all rows.
            SprGetEditCurve = "" : line = 0 : txt = "" : ret = ""
            '通し番号 (１オフセットにしておく)
            Dim I As Integer = 0
            Dim GmNo As Integer
            'カーブ1/2のとき通し番号を退避する(ポイントのエラー時等、ポイントの方が先行して処理をするため)
            Dim GmLength1 As Integer = 0
            ' Each Gm... variable holds the Gm index of the last row able to supply a blank cell's
            ' value; the blank-cell checks treat 0 as no such row yet.
            Dim GmRad As Integer = 0
            Dim GmLength2 As Integer = 0
            Dim GmTrim As Integer = 0
            Dim GmDv As Integer = 0

            ' シートのSET
            SprObj.ActiveSheetIndex = GetSheetIndex(SprObj, "カーブ編集")
            ' The sheet is found by its tab name, so renaming the tab breaks the lookup.
            Sht = SprObj.ActiveSheet

            ' 必須入力エラーチェック
            For row = line To Sht.RowCount - 1

                ' 空行判定
                Dim BlFlg As Boolean = False
                ' A row counts as filled if any of its cells has non-space text, hidden or not.
                For line = 0 To Sht.ColumnCount - 1
                    If Sht.Cells(row, line).Text.Trim.Length <> 0 Then
                        BlFlg = True
                        Exit For
                    End If
                Next line
                ' The first fully blank row ends the read, and any rows below it are never read.
                If BlFlg = False Then
                    Exit For
                End If

                ' 先頭列が空欄はエラー
                If Sht.Cells(row, 0).Text.Trim.Length = 0 Then
                    ' 基準位置
                    Call SprTopLeftActive(SprObj, row, 0)

                    ' Only column 0 is tested here, so a row with text in other columns but an
                    ' empty first column is an error, not the end of the data.
                    SprGetEditCurve = "最初の行の" & Sht.ColumnHeader.Cells(0, 0).Text & "は必ず入力して下さい。"

                    Exit Function

                End If

                ' Declared inside the row loop, so each row gets a new three-element array and its
                ' coordinates are never shared with another row's Gm entry.
                Dim c3(2) As Double

                ' ｶｰﾌﾞid+1
                num.Geometry += 1
                ' num.Geometry was just increased, so every field set below goes into a new Gm
                ' entry placed after those already loaded.
                I += 1

                ' Columns are found by their header text, so column order does not matter for
                ' parsing.
                For col = 0 To Sht.ColumnCount - 1

                    ' Filled editable cells (and the ID cell) are parsed from the sheet. Blank
                    ' editable cells are either an error or take their value from an earlier curve.
                    ' Cells that cannot take focus are skipped.
                    If Sht.cells(row, col).CanFocus AndAlso (Sht.Cells(row, col).Text.Length <> 0 OrElse Sht.ColumnHeader.Cells(0, col).Text = "ID") Then

                        ' ID is the only column let through when blank, so an empty ID is caught
                        ' here and never reaches the inheritance branch.
                        If Sht.ColumnHeader.Cells(0, col).Text = "ID" Then
                            ' 必須項目のチェック
                            If Sht.Cells(row, col).Text.Length = 0 Then
                                ' 基準位置
                                Call SprTopLeftActive(SprObj, row, col)
                                SprGetEditCurve = Sht.ColumnHeader.Cells(0, col).Text & "は必ず入力して下さい。"
                                Exit Function
                            End If
                        End If

                        ' A header matching no case leaves that cell unread.
                        Select Case Sht.ColumnHeader.Cells(0, col).Text

                            Case "TYPE"

                                ' Both the text and the cell's Value are kept; iType is the value
                                ' that the type-code cases below test (142–145, 152–155).
                                Gm(num.Geometry).Type = Sht.Cells(row, col).Text

                                Gm(num.Geometry).iType = Sht.Cells(row, col).Value

                            Case "ID"

                                ' For example "12.5" or "abc" fails here, while "12" passes on to
                                ' the range checks.
                                If Integer.TryParse(Sht.Cells(row, col).Text, e_id) = False Then
                                    ' 基準位置
                                    Call SprTopLeftActive(SprObj, row, col)

                                    SprGetEditCurve = Sht.ColumnHeader.Cells(0, col).Text & "には整数を入力して下さい。"

                                    Exit Function

                                End If

                                ' 範囲ﾁｪｯｸ
                                If e_id <= 0 Then
                                    ' 基準位置
                                    Call SprTopLeftActive(SprObj, row, col)

                                    SprGetEditCurve = Sht.ColumnHeader.Cells(0, col).Text & "には1以上を入力して下さい。"

                                    Exit Function

                                End If

                                ' 最大値ﾁｪｯｸ
                                If e_id > MAX_INDEX Then
                                    ' 基準位置
                                    Call SprTopLeftActive(SprObj, row, col)

                                    ' MAX_INDEX is the top of the shared InIdx table, which is
                                    ' indexed by ID.
                                    SprGetEditCurve = "カーブ編集IDが最大値を超えています。" _
                                       & "IDの最大値は" & MAX_INDEX & "です。"

                                    Exit Function

                                End If

                                ' 重複ﾁｪｯｸ
                                If InIdx(e_id).Gm <> 0 Then
                                    ' 基準位置
                                    Call SprTopLeftActive(SprObj, row, col)
                                    ' A non-zero InIdx(e_id).Gm means some earlier row, or earlier
                                    ' geometry data, already took this ID; for example, a second
                                    ' row with ID 5 stops here.
                                    SprGetEditCurve = "カーブ編集IDが他のジオメトリIDと重複しています。同じIDは使用しないで下さい。1"
                                    ' EXCELのエラーメッセージと合わせる
                                    Exit Function
                                End If

                                ' The ID is saved and then registered in InIdx, so any later row
                                ' using the same ID fails the duplicate check above.
                                Gm(num.Geometry).id = e_id

                                ' I/Fの内部配列
                                InIdx(e_id).Gm = num.Geometry

                            ' A PID of 0 is accepted and means no beam property; only non-zero
                            ' values are checked against InIdx(...).Ba.
                            Case "PID"

                                If Integer.TryParse(Sht.Cells(row, col).Text, e_id) = False Then
                                    ' 基準位置
                                    Call SprTopLeftActive(SprObj, row, col)

                                    SprGetEditCurve = Sht.ColumnHeader.Cells(0, col).Text & "には整数を入力して下さい。"

                                    Exit Function

                                End If

                                ' 範囲ﾁｪｯｸ
                                If e_id < 0 Then
                                    ' 基準位置
                                    Call SprTopLeftActive(SprObj, row, col)

                                    SprGetEditCurve = Sht.ColumnHeader.Cells(0, col).Text & "には0以上を入力して下さい。"

                                    Exit Function

                                End If

                                ' 存在ﾁｪｯｸ
                                If e_id <> 0 Then
                                    If InIdx(e_id).Ba = 0 Then
                                        ' 基準位置
                                        Call SprTopLeftActive(SprObj, row, col)

                                        SprGetEditCurve = "カーブのPIDが｢梁プロパティ｣シートに入力されていません。"

                                        Exit Function

                                    End If
                                End If

                                Gm(num.Geometry).pid = e_id

                            ' The GoTo sets ReqFlg only for カーブ1, カーブ2, ポイント and 分割数, which must
                            ' be integers ≥ 0; 長さ1/半径 and 長さ2 skip to P1 and must be reals > 0.
                            ' For example, "2.5" is accepted under 長さ2 but rejected under 分割数.
                            Case "カーブ1", "カーブ2", "ポイント", "長さ1/半径", "長さ2", "分割数"
                                ' 必須項目のチェック
                                Dim ReqFlg As Boolean = False
                                ' 2-->1で入力されていない場合チェック
                                If Sht.ColumnHeader.Cells(0, col).Text <> "カーブ1" Then
                                    If Sht.ColumnHeader.Cells(0, col).Text <> "カーブ2" Then
                                        If Sht.ColumnHeader.Cells(0, col).Text <> "ポイント" Then
                                            If Sht.ColumnHeader.Cells(0, col).Text <> "分割数" Then
                                                GoTo P1
                                            End If
                                        End If
                                    End If
                                End If
                                ReqFlg = True
P1:
                                If ReqFlg = True Then
                                    If Integer.TryParse(Sht.Cells(row, col).Text, e_id) = False Then
                                        ' 基準位置
                                        Call SprTopLeftActive(SprObj, row, col)

                                        SprGetEditCurve = Sht.ColumnHeader.Cells(0, col).Text & "には整数を入力して下さい。"

                                        Exit Function

                                    End If
                                    ' 範囲ﾁｪｯｸ
                                    If e_id < 0 Then
                                        ' 基準位置
                                        Call SprTopLeftActive(SprObj, row, col)

                                        SprGetEditCurve = Sht.ColumnHeader.Cells(0, col).Text & "には0以上を入力して下さい。"

                                        Exit Function

                                    End If
                                    ' For the curve columns, any message still held in txt from a
                                    ' ポイント check is returned.
                                    If Sht.ColumnHeader.Cells(0, col).Text = "カーブ1" Or Sht.ColumnHeader.Cells(0, col).Text = "カーブ2" Then
                                        If txt.Length <> 0 Then
                                            ' ｶｰﾌﾞ2でCheck
                                            SprGetEditCurve = txt
                                            Exit Function
                                        End If
                                    End If
                                    ' CellCheckPoint receives the cell and the parsed point ID,
                                    ' and any non-empty text it returns becomes this function's
                                    ' error.
                                    If Sht.ColumnHeader.Cells(0, col).Text = "ポイント" Then
                                        ' ｶｰﾌﾞ1でCheck
                                        txt = CellCheckPoint(SprObj, row, col, e_id)
                                        If txt.Length <> 0 Then
                                            SprGetEditCurve = txt
                                            Exit Function
                                        End If
                                    End If
                                Else
                                    ' Length and radius values are parsed into e_pid, which the
                                    ' store step below reads.
                                    If Double.TryParse(Sht.Cells(row, col).Text, e_pid) = False Then
                                        ' 基準位置
                                        Call SprTopLeftActive(SprObj, row, col)

                                        SprGetEditCurve = Sht.ColumnHeader.Cells(0, col).Text & "には実数を入力して下さい。"

                                        Exit Function

                                    End If
                                    ' 範囲ﾁｪｯｸ
                                    If e_pid <= 0 Then

                                        SprGetEditCurve = Sht.ColumnHeader.Cells(0, col).Text & "には0より大きい値を入力して下さい。"

                                        Exit Function

                                    End If
                                End If

                                ' Integer columns store e_id and real columns store e_pid, the
                                ' value just parsed for this column.
                                Select Case Sht.ColumnHeader.Cells(0, col).Text
                                    Case "カーブ1"
                                        Gm(num.Geometry).t1 = e_id
                                    Case "カーブ2"
                                        Gm(num.Geometry).t2 = e_id
                                    Case "ポイント"
                                        Gm(num.Geometry).p1 = e_id
                                    Case "長さ1/半径"
                                        ' The meaning of 長さ1/半径 depends on the type already read
                                        ' from the TYPE column: radius for 143/153 and length for
                                        ' 144/154. For any other type the value is dropped.
                                        Select Case Gm(num.Geometry).iType
                                            Case 143, 153
                                                Gm(num.Geometry).Rad = e_pid
                                            Case 144, 154
                                                Gm(num.Geometry).Leng = e_pid
                                        End Select
                                    Case "長さ2"
                                        Gm(num.Geometry).Leng2 = e_pid
                                    Case "分割数"
                                        Gm(num.Geometry).dv = e_id
                                End Select

                            ' Each of these six columns must be a real if filled; no range limit
                            ' is applied.
                            Case "X座標", "Y座標", "Z座標", "Y軸X", "Y軸Y", "Y軸Z"
                                ' 必須項目のチェック
                                If Double.TryParse(Sht.Cells(row, col).Text, e_pid) = False Then
                                    ' 基準位置
                                    Call SprTopLeftActive(SprObj, row, col)

                                    SprGetEditCurve = Sht.ColumnHeader.Cells(0, col).Text & "には実数を入力して下さい。"

                                    Exit Function
                                End If

                                ' "Y軸X" also starts with "Y", but its own case is matched first,
                                ' so the Left() test below only sees the three 座標 headers.
                                Select Case Sht.ColumnHeader.Cells(0, col).Text

                                    Case "Y軸X"
                                        Gm(num.Geometry).x = e_pid
                                    Case "Y軸Y"
                                        Gm(num.Geometry).y = e_pid
                                    Case "Y軸Z"
                                        Gm(num.Geometry).z = e_pid

                                    Case Else
                                        Select Left(Sht.ColumnHeader.Cells(0, col).Text, 1)
                                            Case "X"
                                                c3(0) = e_pid
                                            Case "Y"
                                                c3(1) = e_pid
                                            Case "Z"
                                                c3(2) = e_pid
                                        End Select

                                End Select

                            Case "トリム"

                                ' The trim is taken from the cell's Value, not its Text, unlike
                                ' the integer and real columns.
                                Gm(num.Geometry).iTrim = Sht.Cells(row, col).value

                        End Select

                    ElseIf Sht.cells(row, col).CanFocus Then

                        ' Only blank cells that can take focus reach here; each column either
                        ' fails as required or copies the field from a recorded source row.
                        Select Case Sht.ColumnHeader.Cells(0, col).Text

                            Case "PID"

                                ' PID is copied from the last 143–145/153–155 curve. Before any
                                ' such row, a blank PID is an error.
                                If GmLength1 = 0 Then
                                    ' GmLength1 is set only by types 143–145 and 153–155, so a
                                    ' blank PID on any row before the first such row stops here.
                                    Call SprTopLeftActive(SprObj, row, col)
                                    SprGetEditCurve = Sht.ColumnHeader.Cells(0, col).Text & "は必ず入力して下さい。"
                                    Exit Function
                                Else
                                    Gm(num.Geometry).pid = Gm(GmLength1).pid
                                End If

                            Case "カーブ1"
                                ' Curve and point references are never inherited, so a blank one
                                ' is always an error.
                                Call SprTopLeftActive(SprObj, row, col)
                                SprGetEditCurve = Sht.ColumnHeader.Cells(0, col).Text & "は必ず入力して下さい。"
                                Exit Function

                            Case "カーブ2"
                                Call SprTopLeftActive(SprObj, row, col)
                                SprGetEditCurve = Sht.ColumnHeader.Cells(0, col).Text & "は必ず入力して下さい。"
                                Exit Function

                            Case "ポイント"
                                Call SprTopLeftActive(SprObj, row, col)
                                SprGetEditCurve = Sht.ColumnHeader.Cells(0, col).Text & "は必ず入力して下さい。"
                                Exit Function

                            Case "長さ1/半径"
                                ' For types other than 143/144/153/154 a blank 長さ1/半径 is accepted
                                ' and nothing is set.
                                Select Case Gm(num.Geometry).iType

                                    Case 143, 153
                                        If GmRad = 0 Then
                                            Call SprTopLeftActive(SprObj, row, col)
                                            SprGetEditCurve = Sht.ColumnHeader.Cells(0, col).Text & "は必ず入力して下さい。"
                                            Exit Function
                                        Else
                                            Gm(num.Geometry).Rad = Gm(GmRad).Rad
                                        End If

                                    Case 144, 154
                                        ' A blank length for 144/154 is copied from GmLength2, the
                                        ' same source row that supplies 長さ2.
                                        If GmLength2 = 0 Then
                                            Call SprTopLeftActive(SprObj, row, col)
                                            SprGetEditCurve = Sht.ColumnHeader.Cells(0, col).Text & "は必ず入力して下さい。"
                                            Exit Function
                                        Else
                                            Gm(num.Geometry).Leng = Gm(GmLength2).Leng
                                        End If
                                End Select

                            Case "長さ2"
                                ' 長さ2 is copied from the last 144/154 row whatever this row's type
                                ' is, and is an error before any such row.
                                If GmLength2 = 0 Then
                                    Call SprTopLeftActive(SprObj, row, col)
                                    SprGetEditCurve = Sht.ColumnHeader.Cells(0, col).Text & "は必ず入力して下さい。"
                                    Exit Function
                                Else
                                    Gm(num.Geometry).Leng2 = Gm(GmLength2).Leng2
                                End If

                            Case "X座標", "Y座標", "Z座標"
                                ' Coordinates are never inherited; a blank X, Y or Z coordinate is
                                ' always an error.
                                Call SprTopLeftActive(SprObj, row, col)
                                SprGetEditCurve = Sht.ColumnHeader.Cells(0, col).Text & "は必ず入力して下さい。"
                                Exit Function

                            Case "トリム"
                                ' GmTrim is set by every 142–145 and 152–155 row, so any of those
                                ' rows can supply a blank trim.
                                If GmTrim = 0 Then
                                    Call SprTopLeftActive(SprObj, row, col)
                                    SprGetEditCurve = Sht.ColumnHeader.Cells(0, col).Text & "を選択してください。"
                                    Exit Function
                                Else
                                    Gm(num.Geometry).iTrim = Gm(GmTrim).iTrim
                                End If

                            Case "分割数"
                                ' The division count and the Y-axis components come from the row
                                ' held in GmDv, which types 143–145 and 153–155 set.
                                Gm(num.Geometry).dv = Gm(GmDv).dv

                            Case "Y軸X"
                                Gm(num.Geometry).x = Gm(GmDv).x

                            Case "Y軸Y"
                                Gm(num.Geometry).y = Gm(GmDv).y

                            Case "Y軸Z"
                                Gm(num.Geometry).z = Gm(GmDv).z

                        End Select

                    End If

                Next col

                ' This is checked again after the column loop so that a PID copied from an earlier
                ' row meets the same beam-property test as a typed one; the cursor goes to the
                ' third column.
                If Gm(num.Geometry).pid <> 0 Then
                    If InIdx(Gm(num.Geometry).pid).Ba = 0 Then
                        Call SprTopLeftActive(SprObj, row, 2)
                        SprGetEditCurve = "PIDを確認して下さい。梁プロパティのPIDに" & Gm(num.Geometry).pid.ToString & "は入力されていません。"
                        Exit Function
                    End If
                End If

                ' 安全対策
                GmNo = num.Geometry
                ' Remembers this row as the source for later rows' blank cells. 143–145/153–155
                ' supply the PID, trim, division count and Y axis. 143/153 also supply the radius,
                ' and 144/154 both lengths. 142/152 supply only the trim. Other types change no
                ' source. This runs after the column loop, so a row never inherits from itself.
                Select Case Gm(num.Geometry).iType
                    ' For example, a 144 row followed by a 153 row: GmLength2 still points to the
                    ' 144 row, while GmRad, GmTrim, GmDv and GmLength1 move to the 153 row.
                    Case 145, 155
                        GmLength1 = GmNo
                        GmTrim = GmNo
                        GmDv = GmNo
                    Case 144, 154
                        GmLength1 = GmNo
                        GmLength2 = GmNo
                        GmTrim = GmNo
                        GmDv = GmNo
                    Case 143, 153
                        GmLength1 = GmNo
                        GmRad = GmNo
                        GmTrim = GmNo
                        GmDv = GmNo
                    Case 142, 152
                        GmTrim = GmNo
                End Select

                ' Only types 150–155 keep the point coordinates; for 14x rows the parsed X, Y and
                ' Z values are dropped.
                If Gm(num.Geometry).iType >= 150 AndAlso Gm(num.Geometry).iType <= 155 Then
                    Gm(num.Geometry).c1 = c3
                End If

            Next row

            ' 解放
            Sht = Nothing
            ' SprObj is passed ByVal, so this clears only the local reference, not the caller's.
            SprObj = Nothing

            ' Reached only when every row up to the first blank row passed; the empty string
            ' signals success.
            SprGetEditCurve = "" : Exit Function

        Catch ex As Exception

            ' 予期しないエラー
            SprGetEditCurve = "｢カーブ編集｣シートの読込み中に予期しないエラーが発生しました。" _
                            & vbLf & ex.Message & vbLf & ex.StackTrace

            ' Any unexpected exception becomes a returned message with the exception text and
            ' stack trace, so the caller gets a string here as well.
            Exit Function

        Finally

        End Try

    End Function

End Module
