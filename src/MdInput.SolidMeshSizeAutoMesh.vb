' Reads one row of solid mesh size or solid auto mesh input into the module's Som or Sop record
' arrays. Each function returns an empty string on success, or a Japanese message naming the row
' at the first problem found. Each function pads the row's string array, takes the ID from column
' 1 and the type from column 0, and registers the record under InIdx(ID). It then walks the
' remaining columns, validating and storing each filled value. A blank column is either demanded,
' copied from the previous record of the same read, or left as the slot already holds it. A static
' tmpidf in each function remembers the previous record's slot between calls, and the caller must
' pass FlagCrear as True on the first call of a read to reset it and seed the defaults in slot 1.
Option Strict Off
Option Explicit On

Imports System.Math
Imports FemapMidasCurveSurface.FemapMidasCurveSurface

Partial Module MdInput

    '// ソリッドメッシュサイズ
    Public Function GetFileSolidMeshSize(ByVal numRow As Object, ByVal str As Object, ByRef FlagCrear As Object) As String

        ' Any exception, such as a type shorter than three characters or a str that is not an
        ' array, lands in the Catch and becomes an error message instead of propagating.
        Try

            ' Labels for columns 2 to 18, indexed by column minus 2, used to name the failing
            ' field in messages; buff.Length (17) also makes the loop end at column 18.
            Dim buff As String() = {"最初のID", "最後のID", "IDの増分", "メッシュタイプ", "メッシュサイズ", "設定方法", "エッジ上の最小エレメント数",
               "最大角度(許容誤差)", "小さなフィーチャの最大エレメント数", "小さなフィーチャの最大サイズ", "頂点アスペクト比", "メッシュサイズリファイン",
                                    "成長ファクタ", "メッシュ改善比", "表面メッシュの改善", "隣接サーフェス間のリンク",
                 "カラー調整"}


            Dim dblbuff As Double

            Dim intbuff As Integer
            ' Slot index in Som of the last row accepted since the reset, where 0 means no row
            ' yet, so blank ID fields are demanded rather than copied. Being Static, it persists
            ' across calls and is separate from the one in GetFileSolidAutoMesh.
            Static tmpidf As Integer
            ' The caller passes True at the start of a read; writing False back through ByRef
            ' makes later rows skip this reset.
            If FlagCrear Then
                tmpidf = 0
                FlagCrear = False

                ' Defaults go into Som(1), the slot the first row fills when num.SolidMeshSize
                ' starts at 0. Blank columns of that row other than the IDs keep these values,
                ' because nothing is copied while tmpidf is 0.
                With Som(1)
                    .hexmesh = 4
                    .meshsize = 14.63988
                    .replaceall = 1
                    .minedge = 1
                    .maxangle = 25
                    .maxonsmall = 6
                    .smallsize = 0
                    .vertexaspect = 0
                    .mappedrefinement = 1
                    .growthfactor = 0
                    .refineratio = 0
                    .refinesurf = 0
                    .matchadjacent = 0
                    .adjustcolor = 0
                End With
            End If

            ' Extends the row to indexes 0 to 18 with empty strings so every column the loop reads
            ' exists. For example, a 7-element row gains indexes 7 to 18. Since str is ByVal,
            ' ReDim Preserve rebinds only the local and the caller's array keeps its length.
            For i As Integer = str.Length To 18
                ReDim Preserve str(i)
                str(i) = ""
            Next

            ' Column 1 holds the record's ID; a non-integer ID stops the row before any slot or
            ' index entry is taken.
            If Integer.TryParse(str(1), intbuff) Then

                ' The count is tested before the increment, so at most 99999 records are stored.
                If num.SolidMeshSize = 99999 Then
                    Return numRow.ToString & "行目のソリッドメッシュサイズデータをチェックして下さい。" & vbLf & "メッシュサイズ数が制限" & 99999 & "を超えています。"
                ElseIf 99999 < intbuff Then
                    Return numRow.ToString & "行目のソリッドメッシュサイズデータのIDをチェックして下さい。" & vbLf & "idが制限" & 99999 & "を超えています。"
                ElseIf intbuff <= 0 Then
                    Return numRow.ToString & "行目のソリッドメッシュサイズデータのIDをチェックして下さい。" & vbLf & "idには1以上を入力して下さい。"
                ElseIf InIdx(intbuff).Som <> 0 Then
                    Return numRow.ToString & "行目のソリッドメッシュサイズデータのIDをチェックして下さい。" & vbLf & "idが重複しています。"
                End If

                ' The new record's slot is the updated count, so slots run 1, 2, 3 in row order.
                num.SolidMeshSize += 1

                With Som(num.SolidMeshSize)
                    .Type = str(0).toUpper.Trim 'Sxx 000/SI/Lyy
                    ' Only the text from the fourth character on is compared, so a type whose
                    ' characters after the first three are exactly SI is accepted. A type of
                    ' exactly three characters yields an empty string and is rejected, and a
                    ' shorter one throws inside Substring and reaches the Catch.
                    Select Case .Type.Substring(3, .Type.Length - 3)
                        Case "SI"
                            .iType = 0
                        Case Else
                            Return numRow.ToString & "行目のソリッドメッシュサイズデータをチェックして下さい。" & vbLf & "最初の文字の" & str(0) & "は使用出ません。"
                    End Select

                    .id = intbuff
                    ' Maps the ID back to its slot so later lookups by ID reach this record.
                    InIdx(intbuff).Som = num.SolidMeshSize
                End With
            Else
                Return numRow.ToString & "行目のソリッドメッシュサイズデータのIDをチェックして下さい。" & vbLf &
                   vbLf &
                    "idには整数を入力して下さい。"

            End If

            With Som(num.SolidMeshSize)

                ' Column i maps to buff(i - 2), so the loop covers columns 2 to 18 in order.
                ' Because column 2 comes first, .idf holds this row's value by the time the last
                ' ID and increment are checked and stored.
                For i = 2 To buff.Length + 1
                    ' A filled column is validated and then stored, and Continue For skips the
                    ' blank-column handling below.
                    If str(i).Trim.Length <> 0 Then

                        Select Case i
                            ' These six columns are real-valued and need only be non-negative; for
                            ' example, 14.5 passes and -1 is rejected.
                            Case 6, 9, 11, 12, 14, 15
                                If Double.TryParse(str(i), dblbuff) = False Then
                                    Return numRow.ToString & "行目のソリッドメッシュサイズデータの" & buff(i - 2) &
                                       "をチェックして下さい。" & buff(i - 2) & "には実数を入力して下さい。"
                                ElseIf dblbuff < 0 Then
                                    Return numRow.ToString & "行目のソリッドメッシュサイズデータの" & buff(i - 2) &
                                       "をチェックして下さい。" & buff(i - 2) & "には0以上の数値を入力して下さい。"

                                End If
                            Case Else
                                ' Every other column must parse as an integer, so 1.5 is rejected
                                ' here; its range is then checked per column.
                                If Integer.TryParse(str(i), intbuff) = False Then
                                    Return numRow.ToString & "行目のソリッドメッシュサイズデータの" & buff(i - 2) &
                                       "をチェックして下さい。" & buff(i - 2) & "には整数を入力して下さい。"

                                End If

                                Select Case i
                                    Case 2
                                        If intbuff < 0 Then
                                            Return numRow.ToString & "行目のソリッドメッシュサイズデータの" & buff(i - 2) &
                                               "をチェックして下さい。" & buff(i - 2) & "には0以上を入力して下さい。"
                                        End If
                                    Case 3, 4
                                        ' Last ID and increment must be at least 1 only when the
                                        ' first ID is positive. With a first ID of 0 they are
                                        ' neither range-checked nor stored below.
                                        If .idf > 0 AndAlso intbuff < 1 Then
                                            Return numRow.ToString & "行目のソリッドメッシュサイズデータの" & buff(i - 2) &
                                               "をチェックして下さい。" & buff(i - 2) & "には1以上を入力して下さい。"
                                        End If
                                    Case 5
                                        ' 4 and 6 fall into the empty case and pass; every other
                                        ' integer returns an error.
                                        Select Case intbuff
                                            Case 4, 6
                                            Case Else
                                                Return numRow.ToString & "行目のソリッドメッシュサイズデータの" & buff(i - 2) &
                                                "をチェックして下さい。" & buff(i - 2) & "には4または6を入力して下さい。"
                                        End Select
                                    Case 8, 10
                                        If intbuff < 0 Then
                                            Return numRow.ToString & "行目のソリッドメッシュサイズデータの" & buff(i - 2) &
                                       "をチェックして下さい。" & buff(i - 2) & "には0以上を入力して下さい。"
                                        End If
                                    Case 7, 13, 16, 17, 18
                                        ' Flag columns accept only 0 or 1.
                                        If intbuff < 0 Or intbuff > 1 Then
                                            Return numRow.ToString & "行目のソリッドメッシュサイズデータの" & buff(i - 2) &
                                       "をチェックして下さい。" & buff(i - 2) & "には0または1を入力して下さい。"
                                        End If
                                End Select
                        End Select

                        ' Stores the value just parsed. Real columns take dblbuff and the rest
                        ' take intbuff, which holds this column's value because each column
                        ' reparses into it.
                        Select Case i
                            Case 2
                                .idf = intbuff
                            Case 3
                                ' With a first ID of 0, the last ID and increment are ignored and
                                ' keep whatever the slot already held.
                                If .idf <> 0 Then .idl = intbuff
                            Case 4
                                If .idf <> 0 Then .inc = intbuff
                            Case 5
                                .hexmesh = intbuff
                            Case 6
                                .meshsize = dblbuff
                            Case 7
                                .replaceall = intbuff
                            Case 8
                                .minedge = intbuff
                            Case 9
                                .maxangle = dblbuff
                            Case 10
                                .maxonsmall = intbuff
                            Case 11
                                .smallsize = dblbuff
                            Case 12
                                .vertexaspect = dblbuff
                            Case 13
                                .mappedrefinement = intbuff
                            Case 14
                                .growthfactor = dblbuff
                            Case 15
                                .refineratio = dblbuff
                            Case 16
                                .refinesurf = intbuff
                            Case 17
                                .matchadjacent = intbuff
                            Case 18
                                .adjustcolor = intbuff
                        End Select

                        Continue For
                    End If

                    '// 最初は最初のIDと追加は必須
                    If tmpidf = 0 Then
                        ' On the first row after a reset nothing can be copied. A blank first ID
                        ' is therefore an error, and so are a blank last ID or increment when the
                        ' first ID is nonzero; other blank columns keep the slot's current values.
                        Select Case i
                            Case 2
                                Return numRow.ToString & "行目のソリッドメッシュサイズデータの" & buff(i - 2) & "をチェックして下さい。" &
                                   buff(i - 2) & "は必ず入力して下さい。"
                            Case 3, 4
                                If .idf <> 0 Then
                                    Return numRow.ToString & "行目のソリッドメッシュサイズデータの" & buff(i - 2) & "をチェックして下さい。" &
                                       buff(i - 2) & "は必ず入力して下さい。"
                                End If
                        End Select
                    End If

                    '// 最初のID以外はコピー
                    If Not tmpidf = 0 Then

                        ' From the second row on, a blank first ID is still an error, while every
                        ' other blank column takes the previous record's value from Som(tmpidf).
                        ' For example, a blank mesh size on the row after one with 5.0 also gets
                        ' 5.0.
                        Select Case i
                            Case 2
                                Return numRow.ToString & "行目のソリッドメッシュサイズデータの最初のIDをチェックして下さい。最初のIDは" &
                               "必ず入力して下さい。"
                            Case 3
                                ' Copied only when this row's first ID is nonzero, matching the
                                ' rule for filled values.
                                If .idf <> 0 Then .idl = Som(tmpidf).idl
                            Case 4
                                If .idf <> 0 Then .inc = Som(tmpidf).inc
                            Case 5
                                .hexmesh = Som(tmpidf).hexmesh
                            Case 6
                                .meshsize = Som(tmpidf).meshsize
                            Case 7
                                .replaceall = Som(tmpidf).replaceall
                            Case 8
                                .minedge = Som(tmpidf).minedge
                            Case 9
                                .maxangle = Som(tmpidf).maxangle
                            Case 10
                                .maxonsmall = Som(tmpidf).maxonsmall
                            Case 11
                                .smallsize = Som(tmpidf).smallsize
                            Case 12
                                .vertexaspect = Som(tmpidf).vertexaspect
                            Case 13
                                .mappedrefinement = Som(tmpidf).mappedrefinement
                            Case 14
                                .growthfactor = Som(tmpidf).growthfactor
                            Case 15
                                .refineratio = Som(tmpidf).refineratio
                            Case 16
                                .refinesurf = Som(tmpidf).refinesurf
                            Case 17
                                .matchadjacent = Som(tmpidf).matchadjacent
                            Case 18
                                .adjustcolor = Som(tmpidf).adjustcolor

                        End Select
                    End If

                Next i
            End With

            ' Reached only when every column passed, so this record becomes the source for the
            ' next row's blank columns.
            tmpidf = num.SolidMeshSize

            ' An empty string tells the caller the row was accepted.
            Return ""

        Catch ex As Exception
            ' Folds any unexpected exception into the same string result, with the row number,
            ' message and stack trace.
            Return "｢ソリッドメッシュサイズ｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    '// ソリッドAUTOメッシュ
    Public Function GetFileSolidAutoMesh(ByVal numRow As Object, ByVal str As Object, ByRef FlagCrear As Object) As String

        ' Follows the same steps as GetFileSolidMeshSize, using Sop, num.SolidAutoMesh and
        ' InIdx().Sop, over columns 2 to 11.
        Try


            ' Labels for columns 2 to 11, indexed by column minus 2; the length of 10 ends the
            ' loop at column 11.
            Dim buff As String() = {"最初のID", "最後のID", "IDの増分", "要素タイプ", "表面メッシュ", "4面体生成比", "平面要素チェック",
                                     "平面要素削除", "中間ノードをジオメトリ上に移動", "中間ノードの最大ねじれ角"}

            Dim dblbuff As Double
            Dim intbuff As Integer
            ' Separate static slot index for auto mesh records, 0 until a row is accepted after a
            ' reset.
            Static tmpidf As Integer
            If FlagCrear Then
                tmpidf = 0
                FlagCrear = False

                ' Defaults for Sop(1), kept by a first row's blank columns. makemidside has no
                ' column in the row, so no row read here changes it.
                With Sop(1)
                    .elemshape = 4 '// 全体寸法/エッジL / 要素辺長。　4τ面体（4点tet）のテクノロジーケースを選択した場合のデフォルト
                    .surfacemeshonly = 0 '// しない repair
                    .makemidside = 0 '// ノードなし
                    .tetgrowth = 1.1 '// デフォルト
                    .checksurfelem = 1 '// する
                    .deleteSurfElem = 1 '// する
                    .midsidegeom = 0 '// 中間ノードをジオメトリ上に移動
                    .midsideangle = 25 '// 中間ノードの最大ねじれ角(度)
                End With
            End If

            ' Pads the row to indexes 0 to 12, so the type, the ID and every label's column exist.
            For i As Integer = str.Length To 12
                ReDim Preserve str(i)
                str(i) = ""
            Next

            ' The ID in column 1 must be an integer before the count, range and duplicate checks
            ' below run.
            If Integer.TryParse(str(1), intbuff) Then

                ' Tested before the increment, capping stored auto mesh records at 99999.
                If num.SolidAutoMesh = 99999 Then
                    Return numRow.ToString & "行目のソリッドオートメッシュデータをチェックして下さい。" & vbLf & "オートメッシュ数が制限" & 99999 & "を超えています。"
                ElseIf 99999 < intbuff Then
                    Return numRow.ToString & "行目のソリッドオートメッシュデータのIDをチェックして下さい。" & vbLf & "idが制限" & 99999 & "を超えています。"
                ElseIf intbuff <= 0 Then
                    Return numRow.ToString & "行目のソリッドオートメッシュデータのIDをチェックして下さい。" & vbLf & "idには1以上を入力して下さい。"
                ElseIf InIdx(intbuff).Sop <> 0 Then
                    Return numRow.ToString & "行目のソリッドオートメッシュデータのIDをチェックして下さい。" & vbLf & "idが重複しています。"
                End If

                ' The updated count is this row's slot.
                num.SolidAutoMesh += 1

                With Sop(num.SolidAutoMesh)
                    .Type = str(0).toUpper.Trim
                    ' Accepted only when the characters after the first three are exactly AU; a
                    ' three-character type gives an empty string and is rejected, and a shorter
                    ' one throws into the Catch.
                    Select Case .Type.Substring(3, .Type.Length - 3)
                        Case "AU"
                            .iType = 0
                        Case Else
                            Return numRow.ToString & "行目のソリッドオートメッシュデータをチェックして下さい。" & vbLf & "最初の文字の" & str(0) & "は使用出ません。"

                    End Select

                    .id = intbuff
                    ' Registers the ID so a later auto mesh row reusing it is rejected.
                    InIdx(intbuff).Sop = num.SolidAutoMesh

                End With
            Else
                Return numRow.ToString & "行目のソリッドオートメッシュデータのIDをチェックして下さい。" & vbLf &
                   vbLf &
                    "idには整数を入力して下さい。"
            End If

            With Sop(num.SolidAutoMesh)

                ' As above, column i maps to buff(i - 2), covering columns 2 to 11. Column 2 is
                ' handled first, so .idf is current when the last ID and increment are checked.
                For i = 2 To buff.Length + 1
                    If str(i).Trim.Length <> 0 Then

                        Select Case i
                            ' Growth ratio and maximum twist angle are the real columns and must
                            ' be non-negative; for example, the default 1.1 passes.
                            Case 7, 11
                                If Double.TryParse(str(i), dblbuff) = False Then
                                    Return numRow.ToString & "行目のソリッドオートメッシュデータの" & buff(i - 2) & "をチェックして下さい。" &
                                       buff(i - 2) & "には実数を入力して下さい。"
                                ElseIf dblbuff < 0 Then
                                    Return numRow.ToString & "行目のソリッドオートメッシュデータの" & buff(i - 2) & "をチェックして下さい。" &
                                       buff(i - 2) & "には0以上の数値を入力して下さい。"
                                End If
                            Case Else
                                If Integer.TryParse(str(i), intbuff) = False Then
                                    Return numRow.ToString & "行目のソリッドオートメッシュデータの" & buff(i - 2) & "をチェックして下さい。" &
                                       buff(i - 2) & "には整数を入力して下さい。"
                                End If

                                Select Case i
                                    Case 2
                                        If intbuff < 0 Then
                                            Return numRow.ToString & "行目のソリッドオートメッシュデータの" & buff(i - 2) & "をチェックして下さい。" &
                                               buff(i - 2) & "には0以上を入力して下さい。"
                                        End If
                                    Case 3, 4
                                        ' As in the mesh size function, this range applies only
                                        ' when the first ID is positive.
                                        If .idf > 0 AndAlso intbuff < 1 Then
                                            Return numRow.ToString & "行目のソリッドオートメッシュデータの" & buff(i - 2) & "をチェックして下さい。" &
                                               buff(i - 2) & "には1以上を入力して下さい。"
                                        End If
                                    Case 5
                                        ' Element type accepts the whole range 4 to 6, so 5 passes
                                        ' here, unlike the mesh size type, which allows only 4 or
                                        ' 6.
                                        If intbuff < 4 OrElse intbuff > 6 Then
                                            Return numRow.ToString & "行目のソリッドオートメッシュデータの" & buff(i - 2) & "をチェックして下さい。" &
                                               buff(i - 2) & "には4～6を入力して下さい。"
                                        End If
                                    Case 6, 8, 9, 10
                                        ' Flag columns accept only 0 or 1.
                                        If intbuff < 0 Or intbuff > 1 Then
                                            Return numRow.ToString & "行目のソリッドオートメッシュデータの" & buff(i - 2) & "をチェックして下さい。" &
                                               buff(i - 2) & "には0または1を入力して下さい。"
                                        End If
                                End Select
                        End Select

                        ' Stores the value just parsed: columns 7 and 11 from dblbuff, the rest
                        ' from intbuff.
                        Select Case i
                            Case 2
                                .idf = intbuff
                            Case 3
                                ' Ignored when the first ID is 0, leaving the slot's previous last
                                ' ID and increment.
                                If .idf <> 0 Then .idl = intbuff
                            Case 4
                                If .idf <> 0 Then .inc = intbuff
                            Case 5
                                .elemshape = intbuff
                            Case 6
                                .surfacemeshonly = intbuff
                            Case 7
                                .tetgrowth = dblbuff
                            Case 8
                                .checksurfelem = intbuff
                            Case 9
                                .deleteSurfElem = intbuff
                            Case 10
                                .midsidegeom = intbuff
                            Case 11
                                .midsideangle = dblbuff
                        End Select

                        Continue For
                    End If

                    '// 最初は最初のIDと追加は必須
                    If tmpidf = 0 Then
                        ' The first row after a reset must give a first ID, and also a last ID and
                        ' increment when that first ID is nonzero.
                        Select Case i
                            Case 2
                                Return numRow.ToString & "行目のソリッドオートメッシュデータの" & buff(i - 2) & "をチェックして下さい。" &
                                       buff(i - 2) & "は必ず入力して下さい。"
                            Case 3, 4
                                If .idf <> 0 Then
                                    Return numRow.ToString & "行目のソリッドオートメッシュデータの" & buff(i - 2) & "をチェックして下さい。" &
                                           buff(i - 2) & "は必ず入力して下さい。"
                                End If
                        End Select
                    End If

                    '// 最初のID以外はコピー
                    If Not tmpidf = 0 Then

                        ' Later rows must still give a first ID; other blank columns copy the
                        ' previous auto mesh record, for example its element type of 4.
                        Select Case i
                            Case 2
                                Return numRow.ToString & "行目のソリッドオートメッシュデータの最初のIDをチェックして下さい。最初のIDは" &
                               "必ず入力して下さい。"
                            Case 3
                                If .idf <> 0 Then .idl = Sop(tmpidf).idl
                            Case 4
                                If .idf <> 0 Then .inc = Sop(tmpidf).inc
                            Case 5
                                .elemshape = Sop(tmpidf).elemshape
                            Case 6
                                .surfacemeshonly = Sop(tmpidf).surfacemeshonly
                            Case 7
                                .tetgrowth = Sop(tmpidf).tetgrowth
                            Case 8
                                .checksurfelem = Sop(tmpidf).checksurfelem
                            Case 9
                                .deleteSurfElem = Sop(tmpidf).deleteSurfElem
                            Case 10
                                .midsidegeom = Sop(tmpidf).midsidegeom
                            Case 11
                                .midsideangle = Sop(tmpidf).midsideangle

                        End Select
                    End If

                Next i
            End With

            ' This accepted record becomes the source for the next row's blank columns.
            tmpidf = num.SolidAutoMesh

            Return ""

        Catch ex As Exception
            ' Any unexpected exception is returned as text with the row number, message and stack
            ' trace.
            Return "｢ソリッドオートメッシュ｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
