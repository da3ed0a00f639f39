' Reads the solid sheet of a spreadsheet control into the shared geometry table gm, row by row. It
' returns an empty string on success; on an error it moves the selection to the offending cell and
' returns a user-facing message. Each non-blank row appends one entry by incrementing
' num.Geometry, and each column is identified by its two header rows: a group name on top and a
' component name below. Each cell is first validated by profile type, then stored, and parsed
' numbers pass from the check step to the store step through shared locals. Solid IDs are
' registered in inidx to catch duplicates, and PIDs are checked against solid property entries in
' InIdx, which must already be filled.
Partial Module MdSprGet
    ' スプレッドの値をメモリに展開(ソリッドシート用)
    Public Function SprGetSolid(ByVal SprObj As Object) As String
        Dim at_Key As String
        ' ai_Point holds the latest integer parse; the validation block fills it for a cell and
        ' the storage block further down reuses it for that same cell, so the two blocks must stay
        ' in this order.
        Dim ai_Point As Integer
        ' ad_Key plays the same role for real numbers: it is parsed during validation and copied
        ' into D1, V1 or V2 when the cell is stored.
        Dim ad_Key As Double
        Dim SheetCount As Integer
        Dim IsErr As Boolean
        Dim Key1, Key2 As String

        Try
            Key1 = ""
            Key2 = ""

            ' SprObj is typed as Object, so every member used below is resolved at run time, and a
            ' bad member access only fails when executed, landing in the Catch.
            With SprObj
                ' Makes the solid sheet the active one, since every read below goes through
                ' .ActiveSheet.
                .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "ソリッド")
                With .ActiveSheet

                    '----- 必要な項目の入力確認 -----
                    For i As Integer = 0 To .RowCount - 1

                        ' 1桁目が入力されているかの確認
                        IsErr = False
                        ' Key1 and Key2 restart empty on every row so headers remembered from the
                        ' previous row's last column cannot carry into this row.
                        Key1 = ""
                        Key2 = ""
                        ' These arrays are allocated anew on each pass of the row loop, so the
                        ' references stored into the entry at the end of the row are never shared
                        ' with another row; components never filled stay 0.
                        Dim D1(2) As Double
                        Dim V1(2) As Double
                        Dim V2(2) As Double
                        Dim i_cnt As Integer = 0
                        ' D2 starts with one element, so a row with no DV values is stored as that
                        ' single 0 while nDv is 0.
                        Dim D2(0) As Integer
                        ' Scans the whole row for any non-blank text; IsErr ends True as soon as
                        ' the row has content.
                        For j As Integer = 0 To .ColumnCount - 1
                            If .Cells(i, j).Text.Trim.Length <> 0 Then
                                IsErr = True
                                Exit For
                            End If
                        Next
                        ' The first completely blank row ends reading, so rows after a gap are
                        ' ignored.
                        If IsErr = False Then Exit For

                        ' 1桁目の項目名称の取得
                        If .Cells(i, 0).Text.Trim.Length = 0 Then
                            MdSprChange.SprTopLeftActive(SprObj, i, 0)
                            Return "最初の行の" & .ColumnHeader.Cells(0, 0).Text & "は必ず入力して下さい。"
                        End If

                        ' Only the first row must fill every focusable cell in columns 1 to 11;
                        ' later rows may leave them blank, and a blank PID is then inherited
                        ' further down.
                        If i = 0 Then
                            For j As Integer = 1 To 11
                                If .cells(i, j).CanFocus Then
                                    If .Cells(i, j).Text.Length = 0 Then
                                        MdSprChange.SprTopLeftActive(SprObj, i, j)
                                        Return "最初の行の" & .ColumnHeader.Cells(0, j).Text & "は必ず入力して下さい。"
                                    End If
                                End If
                            Next
                        End If

                        ' Each accepted row appends one entry. num.Geometry is shared, so the
                        ' index continues from the entries that already exist. An early return
                        ' keeps the entries and inidx registrations made so far.
                        num.Geometry += 1
                        gm(num.Geometry).Title = ""

                        For j As Integer = 0 To .ColumnCount - 1
                            ' Cells that cannot take focus are skipped entirely: no check, no
                            ' storage and no PID inheritance.
                            If .cells(i, j).CanFocus Then
                                If .ColumnHeader.Cells(0, j).Text.length <> 0 Then
                                    ' Key1 is overwritten only by a non-empty top header, so
                                    ' columns under a blank top header keep the previous group
                                    ' name. For example, the columns after 基点 keep Key1 = 基点 while
                                    ' Key2 reads P2/X, Y and Z. Line feeds are removed so the
                                    ' headers compare equal to the literals below.
                                    Key1 = Replace(.ColumnHeader.Cells(0, j).Text, vbLf, "")
                                End If
                                If .ColumnHeader.Cells(1, j).Text.length <> 0 Then
                                    Key2 = Replace(.ColumnHeader.Cells(1, j).Text, vbLf, "")
                                Else
                                    ' Key2 is cleared for single-level columns so a component name
                                    ' from the previous column cannot match.
                                    Key2 = ""
                                End If

                                '----- 必要項目チェック -----
                                ' 種類名称
                                If Key1 = "ID" Then
                                    With .Cells(i, j)
                                        If .Text.Length = 0 Then
                                            MdSprChange.SprTopLeftActive(SprObj, i, j)
                                            Return Key1 & "は必ず入力して下さい。"
                                        End If
                                    End With
                                End If

                                ' The check uses the current iDepthMode, which is set only once
                                ' the 長さ/角度 column has been visited in this row, so that column
                                ' has to lie to the left of P1 for the mode to apply.
                                If Key2 = "深さ/角度P1/X" OrElse Key2 = "P2/X" OrElse Key2 = "P3/X" _
                                    OrElse Key2 = "Y" OrElse Key2 = "Z" Then
                                    'プロファイルタイプが実体化ビード（130）の場合は文字入力
                                    Select Case .Cells(i, 0).Value
                                        ' For types 130 and 131 the P columns hold point IDs, so
                                        ' integers are required, except P1 in depth mode 0, which
                                        ' holds a real depth.
                                        Case 130, 131
                                            If Key2 = "深さ/角度P1/X" And
                                                gm(num.Geometry).iDepthMode = 0 Then
                                                If Double.TryParse(.Cells(i, j).Text, ad_Key) = False Then
                                                    MdSprChange.SprTopLeftActive(SprObj, i, j)
                                                    Return Key1 & "の" & Key2 & "には実数を入力して下さい。"
                                                End If
                                            Else
                                                ' 整数チェック
                                                If Integer.TryParse(.Cells(i, j).Text, ai_Point) = False Then
                                                    MdSprChange.SprTopLeftActive(SprObj, i, j)
                                                    Return Key1 & "の" & Key2 & "には整数を入力して下さい。"
                                                End If
                                            End If

                                            ' Point IDs must be 1 or more; the depth value in mode
                                            ' 0 is exempt, since it was parsed into ad_Key, not
                                            ' ai_Point.
                                            If Not (Key2 = "深さ/角度P1/X" AndAlso gm(num.Geometry).iDepthMode = 0) AndAlso ai_Point <= 0 Then
                                                MdSprChange.SprTopLeftActive(SprObj, i, j)
                                                Return "ポイントIDには1以上を入力して下さい。"
                                            End If

                                        ' For types 132, 135 and 136 all these columns are real
                                        ' numbers.
                                        Case 132, 135, 136
                                            If Double.TryParse(.Cells(i, j).Text, ad_Key) = False Then
                                                MdSprChange.SprTopLeftActive(SprObj, i, j)
                                                Return Key1 & "の" & Key2 & "には実数を入力して下さい。"
                                            End If
                                    End Select
                                End If

                                '----- 入力チェック -----
                                ' Empty cells store nothing, so an entry keeps its defaults for
                                ' blank columns apart from the PID inheritance.
                                If .Cells(i, j).Text.Length <> 0 Then
                                    ' Store step: Key1 selects the field, and for grouped columns
                                    ' Key2 picks the component.
                                    Select Case Key1
                                        Case "TYPE"
                                            'ベースプロファイルタイプ
                                            gm(num.Geometry).Type = .Cells(i, j).Text
                                            ' Type keeps the displayed text, which the checks
                                            ' after the column loop compare with PEX, PRE, PR and
                                            ' so on; iType keeps the cell value used when storing
                                            ' points.
                                            gm(num.Geometry).iType = .Cells(i, j).Value
                                        Case "ID"
                                            'ソリッドID
                                            If Integer.TryParse(.Cells(i, j).Text, ai_Point) = False Then
                                                MdSprChange.SprTopLeftActive(SprObj, i, j)
                                                Return Key1 & "には整数を入力して下さい。"
                                            ElseIf ai_Point <= 0 Then
                                                MdSprChange.SprTopLeftActive(SprObj, i, j)
                                                Return Key1 & "には1以上を入力して下さい。"
                                            ElseIf ai_Point > MAX_INDEX Then
                                                MdSprChange.SprTopLeftActive(SprObj, i, j)
                                                Return "ソリッドIDが最大値を超えています。IDの最大値は" & MAX_INDEX & "です。"
                                            ElseIf inidx(ai_Point).Gm Then
                                                MdSprChange.SprTopLeftActive(SprObj, i, j)
                                                Return "ソリッドIDが他のジオメトリIDと重複しています。同じIDは使用しないで下さい。"
                                            Else
                                                gm(num.Geometry).id = ai_Point
                                                inidx(ai_Point).Gm = num.Geometry
                                            End If

                                        Case "PID"
                                            'PID
                                            If Integer.TryParse(.Cells(i, j).Text, ai_Point) = False Then
                                                MdSprChange.SprTopLeftActive(SprObj, i, j)
                                                Return Key1 & "には整数を入力して下さい。"
                                            ElseIf ai_Point < 0 Then
                                                MdSprChange.SprTopLeftActive(SprObj, i, j)
                                                Return Key1 & "には0以上を入力して下さい。"
                                            ElseIf ai_Point <> 0 AndAlso InIdx(ai_Point).So = 0 Then
                                                MdSprChange.SprTopLeftActive(SprObj, i, j)
                                                Return "ソリッドプロパティIDに" & ai_Point.ToString & "が入力されていません。"
                                            Else
                                                gm(num.Geometry).pid = ai_Point
                                            End If

                                        ' The operation, depth mode, direction, shape and
                                        ' coordinate-system selections are stored from the cell
                                        ' Value, not its text.
                                        Case "操作"
                                            '操作
                                            gm(num.Geometry).iOperation = .Cells(i, j).value

                                        Case "長さ/角度"
                                            '深さ/角度モード
                                            gm(num.Geometry).iDepthMode = .Cells(i, j).value

                                        Case "方向"
                                            '方向
                                            gm(num.Geometry).iDirMode = .Cells(i, j).value

                                        Case "プリミティブ"
                                            '基本図形名称
                                            gm(num.Geometry).iShape = .Cells(i, j).Value

                                        Case "座標系"
                                            '座標系
                                            gm(num.Geometry).iRota = .Cells(i, j).Value

                                        Case "深さ/角度/位置"
                                            Select Case key2
                                                Case "深さ/角度P1/X"
                                                    '深さ/角度モード
                                                    Select Case gm(num.Geometry).iType
                                                        Case 130, 131
                                                            ' Depth mode 0 stores the real depth parsed above
                                                            ' into D1(0); mode 1 stores the integer point ID in
                                                            ' p1; any other mode stores nothing.
                                                            If gm(num.Geometry).iDepthMode = 0 Then
                                                                D1(0) = ad_Key
                                                            ElseIf gm(num.Geometry).iDepthMode = 1 Then
                                                                gm(num.Geometry).p1 = ai_Point
                                                            End If
                                                        Case 132, 135, 136
                                                            D1(0) = ad_Key
                                                    End Select
                                                ' Y and Z under this group fill D1(1) and D1(2) from
                                                ' the value parsed in the check step.
                                                Case "Y"
                                                    'ポイント情報
                                                    D1(1) = ad_Key
                                                Case "Z"
                                                    'ポイント情報
                                                    D1(2) = ad_Key
                                            End Select

                                        Case "基点"
                                            Select Case key2
                                                ' For types 130 and 131 the base and tip columns
                                                ' become point IDs p2 and p3; for 132, 135 and 136
                                                ' they fill the V1 and V2 vectors one component at a
                                                ' time.
                                                Case "P2/X"
                                                    'ポイント情報
                                                    Select Case gm(num.Geometry).iType
                                                        Case 130, 131
                                                            gm(num.Geometry).p2 = ai_Point
                                                        Case 132, 135, 136
                                                            V1(0) = ad_Key
                                                    End Select
                                                Case "Y"
                                                    'ポイント情報
                                                    V1(1) = ad_Key
                                                Case "Z"
                                                    'ポイント情報
                                                    V1(2) = ad_Key
                                            End Select

                                        Case "先端"
                                            Select Case key2
                                                Case "P3/X"
                                                    'ポイント情報
                                                    Select Case gm(num.Geometry).iType
                                                        Case 130, 131
                                                            gm(num.Geometry).p3 = ai_Point
                                                        Case 132, 135, 136
                                                            V2(0) = ad_Key
                                                    End Select
                                                Case "Y"
                                                    'ポイント情報
                                                    V2(1) = ad_Key
                                                Case "Z"
                                                    'ポイント情報
                                                    V2(2) = ad_Key
                                            End Select

                                        ' Any integer, including 0 or a negative one, is accepted
                                        ' for the surface ID.
                                        Case "サーフェイスID"
                                            'サーフェイスID
                                            If Integer.TryParse(.Cells(i, j).Text, ai_Point) = False Then
                                                MdSprChange.SprTopLeftActive(SprObj, i, j)
                                                Return Key1 & "には整数を入力して下さい。"
                                            Else
                                                gm(num.Geometry).t1 = ai_Point
                                            End If

                                        Case "アクティブソリッドID"
                                            'アクティブソリッドID
                                            If Integer.TryParse(.Cells(i, j).Text, ai_Point) = False Then
                                                MdSprChange.SprTopLeftActive(SprObj, i, j)
                                                Return Key1 & "には整数を入力して下さい。"
                                            End If
                                            ' Reached only after a successful parse, because a
                                            ' failed parse has already returned.
                                            If ai_Point < 0 Then
                                                MdSprChange.SprTopLeftActive(SprObj, i, j)
                                                Return Key1 & "には0以上を入力して下さい。"
                                            Else
                                                gm(num.Geometry).t2 = ai_Point
                                            End If

                                        Case "タイトル"
                                            'タイトル
                                            gm(num.Geometry).Title = .Cells(i, j).text

                                        Case Else
                                            'dv入力チェック
                                            If Key1.Substring(0, 2) = "DV" Then
                                                If Integer.TryParse(.Cells(i, j).Text, ai_Point) = False Then
                                                    MdSprChange.SprTopLeftActive(SprObj, i, j)
                                                    Return Key1 & "には整数を入力して下さい。"
                                                End If
                                                If ai_Point < 0 Then
                                                    MdSprChange.SprTopLeftActive(SprObj, i, j)
                                                    Return Key1 & "には0以上を入力して下さい。"
                                                Else
                                                    ' Grows D2 by one while keeping earlier values; for
                                                    ' DV entries 4 and 9 the row ends with D2 = {4, 9}
                                                    ' and i_cnt = 2.
                                                    ReDim Preserve D2(i_cnt)
                                                    D2(i_cnt) = ai_Point
                                                    i_cnt = i_cnt + 1
                                                End If
                                            End If
                                    End Select
                                Else
                                    ' There is a previous entry to copy from only when this is not
                                    ' entry 1.
                                    If num.Geometry <> 1 Then
                                        '2行目以降でPID項目が空白の場合、一つ前の行の値をセット
                                        If .ColumnHeader.Cells(0, j).Text = "PID" Then
                                            ' A blank PID takes the previous entry's value, which
                                            ' is why the PID is checked again after the column
                                            ' loop.
                                            gm(num.Geometry).pid = gm(num.Geometry - 1).pid
                                        End If
                                    End If
                                End If
                            End If
                        Next j

                        ' Range checks that need the whole row run after all columns are stored;
                        ' the columns passed for highlighting (8, 9, 10) are the cells for D1
                        ' components 0, 1 and 2.
                        Select Case gm(num.Geometry).Type
                            Case "PEX", "NEX"
                                '実体化押し出しの時の必須項目
                                If gm(num.Geometry).iDepthMode = 0 Then
                                    If D1(0) <= 0 Then
                                        MdSprChange.SprTopLeftActive(SprObj, i, 8)
                                        Return "深さは0.0より大きい値を入力してください。"
                                    End If
                                End If
                            ' Same rule as for extrusion, with the value read as an angle.
                            Case "PRE", "NRE"
                                '実体化回転の時の必須項目 
                                If gm(num.Geometry).iDepthMode = 0 Then
                                    If D1(0) <= 0 Then
                                        MdSprChange.SprTopLeftActive(SprObj, i, 8)
                                        Return "角度は0.0より大きい値を入力してください。"
                                    End If
                                End If
                            ' For primitives the checks depend on iShape. Shapes 0, 1, 2, 4 and 5
                            ' need a positive D1(0), while shape 3 needs only a non-negative one.
                            ' Shapes 0 and 1 also need a positive D1(1), and shapes 0 to 3 need a
                            ' positive D1(2). Example: shape 3 with D1 = {0, 0, 2} passes.
                            Case "PR"
                                Select Case gm(num.Geometry).iShape
                                    Case 0, 1, 2, 4, 5
                                        If D1(0) <= 0 Then
                                            MdSprChange.SprTopLeftActive(SprObj, i, 8)
                                            Return "0.0より大きい値を入力してください。"
                                        End If
                                    ' For shape 3 the message is returned without moving the
                                    ' selection to a cell.
                                    Case 3
                                        If D1(0) < 0 Then
                                            Return "0.0より以上の値を入力してください。"
                                        End If
                                End Select
                                Select Case gm(num.Geometry).iShape
                                    Case 0, 1
                                        If D1(1) <= 0 Then
                                            MdSprChange.SprTopLeftActive(SprObj, i, 9)
                                            Return "0.0より大きい値を入力してください。"
                                        End If
                                    Case 3
                                        If D1(1) < 0 Then
                                            Return "0.0より以上の値を入力してください。"
                                        End If
                                End Select
                                Select Case gm(num.Geometry).iShape
                                    Case 0, 1, 2, 3
                                        If D1(2) <= 0 Then
                                            MdSprChange.SprTopLeftActive(SprObj, i, 10)
                                            Return "0.0より大きい値を入力してください。"
                                        End If
                                End Select
                        End Select

                        'サーフェイス情報の格納
                        gm(num.Geometry).c1 = D1
                        gm(num.Geometry).sVe1 = V1
                        gm(num.Geometry).sVe2 = V2

                        ' nDv gives the count of accepted DV values; D2 keeps at least one element
                        ' even when the count is 0.
                        gm(num.Geometry).nDv = i_cnt
                        gm(num.Geometry).Dvs = D2

                        ' Re-checks the final PID, catching a value inherited from the previous
                        ' entry that skipped the check in the PID column.
                        Dim iPidTemp As Integer = gm(num.Geometry).pid
                        If iPidTemp <> 0 And InIdx(iPidTemp).So = 0 Then
                            MdSprChange.SprTopLeftActive(SprObj, i, 2)
                            Return "PIDを確認して下さい。" &
                                    "ソリッドプロパティのPIDに" & iPidTemp.ToString & "は入力されていません。"
                        End If
                    Next i
                End With
            End With
            ' An empty string tells the caller that every row was read without error.
            Return ""
        Catch ex As Exception
            ' Any exception, including one from the run-time-resolved calls on SprObj, is turned
            ' into a message carrying its text and stack trace instead of propagating.
            Return "｢サーフェイス｣シートの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
