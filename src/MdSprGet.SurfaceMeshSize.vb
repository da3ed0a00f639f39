' Reads the rows of the サーフェイスメッシュサイズ spreadsheet sheet into the Sum array, one entry per row,
' checking each cell and registering each row's ID in InIdx. Rows are read top to bottom until the
' first row whose columns from 1 onward are all blank. Each row increments num.SurfMeshSize before
' its cells are stored at that index. Cells are matched to fields by their column header text, and
' columns are visited left to right, so the 最初のID column must lie left of 最後のID and IDの増分 for
' their checks to see this row's value. On the first row most fields are required, on later rows a
' blank field copies the previous row's value, and the first bad cell is selected via
' SprTopLeftActive and reported as a returned message, while success returns an empty string.
Partial Module MdSprGet

    '-----------------------------------------------------------------------
    '　機能：  ｢サーフェイスメッシュサイズ｣シートの読込み
    '　引数：  SprObj      (I/ ) OBJ   : Fpspreadのオブジェクト
    '　戻値：  エラーメッセージ
    '-----------------------------------------------------------------------
    Public Function SprGetSurfaceMeshSize(ByVal SprObj As Object) As String
        ' strWK holds the current column's header with line feeds removed, and every Select Case
        ' below chooses its field by it.
        Dim strWK As String     'ﾜｰｸ
        ' iWk and dWk keep the value TryParse read from the current cell; the range checks in the
        ' later Select reuse them, so they only describe this cell for headers that went through
        ' the parse Select in the same pass.
        Dim iWk As Integer
        Dim dWk As Double
        Dim R As Integer
        Dim C As Integer
        ' iID is the Sum index of the previous data row and stays 0 while the first row of this
        ' call is read; it decides whether a blank cell is an error or is inherited.
        Dim iID As Integer
        Try
            'GUI->Main Sum[].xxx 読込み

            iID = 0     '一つ前のID

            'シートのインデックスを取得する
            With SprObj
                ' The sheet is found by its name rather than its position and made active, so
                ' .ActiveSheet below reads from it.
                .ActiveSheetIndex = GetSheetIndex(SprObj, "サーフェイスメッシュサイズ")
                With .ActiveSheet
                    'SHEET << 1ページ(サーフェイスメッシュサイズ)

                    For R = 0 To .RowCount - 1
                        'データの終わりまで
                        '文字列が入力された列が一つでもあればデータがあるものと判断する
                        Dim bDataOK As Boolean = False
                        ' Column 0 is skipped in the emptiness test, so a row with text only in
                        ' column 0 ends the data; text made only of spaces also counts as blank
                        ' because of Trim.
                        For CC As Integer = 1 To .ColumnCount - 1
                            With .Cells(R, CC)
                                If .Text.Trim().Length <> 0 Then
                                    bDataOK = True
                                    Exit For
                                End If
                            End With
                        Next CC
                        ' Reading stops at the first blank row, so rows below a gap are never
                        ' read.
                        If bDataOK = False Then
                            'データがなくなったのでループを抜ける
                            Exit For
                        End If

                        ' The counter is not reset here: rows are appended after whatever
                        ' num.SurfMeshSize held on entry, e.g. 0 on entry stores the first row in
                        ' Sum(1). The increment and InIdx entries from earlier rows stay in place
                        ' if a later cell returns an error.
                        num.SurfMeshSize = num.SurfMeshSize + 1
                        For C = 1 To .ColumnCount - 1
                            ' Cells that cannot take focus are skipped entirely: not checked, not
                            ' stored and not inherited.
                            If .cells(R, C).CanFocus Then
                                'Sum[].xxx << SS(C,R)

                                strWK = Replace(.ColumnHeader.Cells(0, C).Text, Chr(10), "")
                                Select Case strWK
                                    Case "ID"       'サーフェイスメッシュサイズ ID
                                        ' This test runs before the empty/non-empty split, so a
                                        ' blank ID is an error on every row, not only the first.
                                        If .Cells(R, C).Text.Length = 0 Then
                                            SprTopLeftActive(SprObj, R, C)
                                            Return .ColumnHeader.Cells(0, C).Text & "は必ず入力して下さい。"
                                        End If
                                End Select

                                If .Cells(R, C).Text.Length <> 0 Then
                                    Select Case strWK
                                        ' Each numeric column is parsed once here and a failed
                                        ' parse returns, so the store block below can rely on iWk
                                        ' or dWk holding this cell's value.
                                        Case "ID", "最初のID", "最後のID", "IDの増分", "最小エレメント", "フィーチャの最大エレメント"
                                            If Integer.TryParse(.Cells(R, C).Text, iWk) = False Then
                                                SprTopLeftActive(SprObj, R, C)
                                                Return strWK & "には整数を入力して下さい。" 'Fall Throughしない
                                            End If
                                        Case "エレメントサイズ", "最大角度", "フィーチャの基準大きさ",
                                            "頂点アスペクト比", "成長ファクタ", "曲率改善比"
                                            If Double.TryParse(.Cells(R, C).Text, dWk) = False Then
                                                SprTopLeftActive(SprObj, R, C)
                                                Return strWK & "には実数を入力して下さい。" 'Fall Throughしない
                                            End If
                                    End Select

                                    Select Case strWK
                                        Case "TYPE"         'サーフェイスメッシュサイズ Type
                                            ' Type keeps the displayed text and iType the cell's
                                            ' Value; TYPE is neither parsed nor required, and a
                                            ' blank TYPE is neither an error nor inherited.
                                            Sum(num.SurfMeshSize).Type = .Cells(R, C).Text
                                            Sum(num.SurfMeshSize).iType = .Cells(R, C).Value

                                        Case "ID"           'サーフェイスメッシュサイズ ID
                                            ' Accepted IDs run from 1 to MAX_INDEX, so InIdx(iWk)
                                            ' below is only read for IDs in that range.
                                            If iWk < 1 Then
                                                SprTopLeftActive(SprObj, R, C)
                                                Return strWK & "には1以上を入力して下さい。" 'Fall Throughしない
                                            ElseIf iWk > MAX_INDEX Then
                                                SprTopLeftActive(SprObj, R, C)
                                                Return "IDが最大値を超えています。" & "IDの最大値は" & MAX_INDEX & "です。" 'Fall Throughしない
                                            Else
                                                ' InIdx(id).Sum is nonzero once an ID has been
                                                ' taken; with IDs 3 and 3 on two rows, the first
                                                ' sets InIdx(3).Sum and the second fails here.
                                                If InIdx(iWk).Sum <> 0 Then
                                                    SprTopLeftActive(SprObj, R, C)
                                                    Return "IDが他のサーフェイスメッシサイズIDと重複しています。同じIDは使用しないで下さい。" 'Fall Throughしない
                                                End If

                                                Sum(num.SurfMeshSize).id = iWk
                                                ' InIdx(id).Sum now holds this row's Sum index,
                                                ' which is what the duplicate check above tests for
                                                ' later rows.
                                                InIdx(iWk).Sum = num.SurfMeshSize
                                            End If

                                        Case "最初のID"         'サーフェイスメッシュサイズ IDf
                                            If iWk < 0 Then
                                                SprTopLeftActive(SprObj, R, C)
                                                Return strWK & "には0以上を入力して下さい。" 'Fall Throughしない
                                            Else
                                                Sum(num.SurfMeshSize).idf = iWk
                                            End If

                                        Case "最後のID"         'サーフェイスメッシュサイズ IDl
                                            ' An Integer in an If test is True when nonzero, so
                                            ' 最後のID is checked and stored only when this row's
                                            ' 最初のID is nonzero; e.g. with idf 10, 5 is rejected
                                            ' and 10 is stored, while with idf 0 the value is
                                            ' dropped.
                                            If Sum(num.SurfMeshSize).idf Then
                                                If iWk < Sum(num.SurfMeshSize).idf Then
                                                    SprTopLeftActive(SprObj, R, C)
                                                    Return strWK & "には" & CStr(Sum(num.SurfMeshSize).idf) & "以上を入力して下さい。" 'Fall Throughしない
                                                Else
                                                    Sum(num.SurfMeshSize).idl = iWk
                                                End If
                                            Else
                                                'IDfの入力がない場合はnull
                                            End If

                                        Case "IDの増分"         'サーフェイスメッシュサイズ inc
                                            ' Same gate as 最後のID: the increment is kept only when
                                            ' 最初のID is nonzero, and then it must be at least 1.
                                            If Sum(num.SurfMeshSize).idf Then
                                                If iWk < 1 Then
                                                    SprTopLeftActive(SprObj, R, C)
                                                    Return strWK & "には1以上を入力して下さい。" 'Fall Throughしない
                                                Else
                                                    Sum(num.SurfMeshSize).inc = iWk
                                                End If
                                            Else
                                                'IDfの入力がない場合はnull
                                            End If

                                        Case "エレメントサイズ"     'サーフェイスメッシュサイズ MeshSize
                                            If dWk < 0.0 Then
                                                SprTopLeftActive(SprObj, R, C)
                                                Return strWK & "には0.0以上を入力して下さい。" 'Fall Throughしない
                                            Else
                                                Sum(num.SurfMeshSize).MeshSize = dWk
                                            End If

                                        Case "最小エレメント"       'サーフェイスメッシュサイズ MinEdge
                                            ' Like the other integer counts, 最小エレメント accepts 0 and
                                            ' rejects negatives.
                                            If iWk < 0 Then
                                                SprTopLeftActive(SprObj, R, C)
                                                Return strWK & "には0以上を入力して下さい。" 'Fall Throughしない
                                            Else
                                                Sum(num.SurfMeshSize).MinEdge = iWk
                                            End If

                                        Case "最大角度"         'サーフェイスメッシュサイズ MaxAngle
                                            If dWk < 0.0 Then
                                                SprTopLeftActive(SprObj, R, C)
                                                Return strWK & "には0.0以上を入力して下さい。" 'Fall Throughしない
                                            Else
                                                Sum(num.SurfMeshSize).MaxAngle = dWk
                                            End If

                                        Case "フィーチャの最大エレメント"  'サーフェイスメッシュサイズ MaxOnSmall
                                            If iWk < 0 Then
                                                SprTopLeftActive(SprObj, R, C)
                                                Return strWK & "には0以上を入力して下さい。" 'Fall Throughしない
                                            Else
                                                Sum(num.SurfMeshSize).MaxOnSmall = iWk
                                            End If

                                        Case "フィーチャの基準大きさ"  'サーフェイスメッシュサイズ SmallSize
                                            If dWk < 0.0 Then
                                                SprTopLeftActive(SprObj, R, C)
                                                Return strWK & "には0.0以上を入力して下さい。" 'Fall Throughしない
                                            Else
                                                Sum(num.SurfMeshSize).SmallSize = dWk
                                            End If

                                        Case "頂点アスペクト比"  'サーフェイスメッシュサイズ VertexAspect
                                            If dWk < 0.0 Then
                                                SprTopLeftActive(SprObj, R, C)
                                                Return strWK & "には0.0以上を入力して下さい。" 'Fall Throughしない
                                            Else
                                                Sum(num.SurfMeshSize).VertexAspect = dWk
                                            End If

                                        Case "マップドメッシュ"  'サーフェイスメッシュサイズ  MappedRefinement
                                            ' マップドメッシュ is stored from the cell's Value with no
                                            ' parse or range check.
                                            Sum(num.SurfMeshSize).MappedRefinement = .Cells(R, C).Value

                                        Case "成長ファクタ"  'サーフェイスメッシュサイズ GrowthFactor
                                            If dWk < 0.0 Then
                                                SprTopLeftActive(SprObj, R, C)
                                                Return strWK & "には0.0以上を入力して下さい。" 'Fall Throughしない
                                            Else
                                                Sum(num.SurfMeshSize).GrowthFactor = dWk
                                            End If

                                        Case "曲率改善比"  'サーフェイスメッシュサイズ RefineRatio
                                            ' Only values of at least 0.0 or exactly -1.0 pass:
                                            ' -2.0 fails the first test and -0.5 the second, while
                                            ' -1.0 and 0.3 are stored.
                                            If dWk < -1.0 Or (dWk < 0.0 AndAlso dWk <> -1.0) Then
                                                SprTopLeftActive(SprObj, R, C)
                                                Return strWK & "には0.0以上たまは-1.0を入力して下さい。" 'Fall Throughしない
                                            Else
                                                Sum(num.SurfMeshSize).RefineRatio = dWk
                                            End If
                                    End Select

                                Else
                                    'IDfの入力がない場合のIDl,inc
                                    If iID = 0 Then
                                        'サーフェイスメッシュサイズ id 1処理中のみ必須、IDfの入力があればIDlとincも必須
                                        Select Case strWK
                                            ' On the first row every listed field is mandatory,
                                            ' and because these cases return, the inheritance
                                            ' block below never copies from Sum(0) for them.
                                            Case "最初のID", "エレメントサイズ", "最小エレメント", "最大角度", "フィーチャの最大エレメント", "フィーチャの基準大きさ",
                                                    "頂点アスペクト比", "マップドメッシュ", "成長ファクタ", "曲率改善比"
                                                SprTopLeftActive(SprObj, R, C)
                                                Return "最初の" & strWK & "は必ず入力して下さい。" 'Fall Throughしない
                                            ' These two are mandatory on the first row only once
                                            ' 最初のID has been read as nonzero.
                                            Case "最後のID", "IDの増分"
                                                If Sum(num.SurfMeshSize).idf <> 0 Then
                                                    SprTopLeftActive(SprObj, R, C)
                                                    Return "最初の" & strWK & "は必ず入力して下さい。" 'Fall Throughしない
                                                End If
                                        End Select
                                    End If

                                    ' Blank cells on later rows take the previous row's value, so
                                    ' one value carries down: エレメントサイズ 5.0 on row 1 with blanks
                                    ' below gives 5.0 on rows 2 and 3. 最初のID is the exception and
                                    ' may never be blank.
                                    Select Case strWK
                                        Case "最初のID"
                                            SprTopLeftActive(SprObj, R, C)
                                            Return strWK & "は必ず入力して下さい。" 'Fall Throughしない
                                        Case "最後のID"
                                            ' The previous row's 最後のID is inherited only when this
                                            ' row's 最初のID is nonzero; otherwise idl is left
                                            ' untouched.
                                            If Sum(num.SurfMeshSize).idf <> 0 AndAlso iID <> 0 Then
                                                Sum(num.SurfMeshSize).idl = Sum(iID).idl
                                            End If
                                        Case "IDの増分"
                                            If Sum(num.SurfMeshSize).idf <> 0 AndAlso iID <> 0 Then
                                                Sum(num.SurfMeshSize).inc = Sum(iID).inc
                                            End If
                                        Case "エレメントサイズ"
                                            Sum(num.SurfMeshSize).MeshSize = Sum(iID).MeshSize
                                        Case "最小エレメント"
                                            Sum(num.SurfMeshSize).MinEdge = Sum(iID).MinEdge
                                        Case "最大角度"
                                            Sum(num.SurfMeshSize).MaxAngle = Sum(iID).MaxAngle
                                        Case "フィーチャの最大エレメント"
                                            Sum(num.SurfMeshSize).MaxOnSmall = Sum(iID).MaxOnSmall
                                        Case "フィーチャの基準大きさ"
                                            Sum(num.SurfMeshSize).SmallSize = Sum(iID).SmallSize
                                        Case "頂点アスペクト比"
                                            Sum(num.SurfMeshSize).VertexAspect = Sum(iID).VertexAspect
                                        Case "マップドメッシュ"
                                            Sum(num.SurfMeshSize).MappedRefinement = Sum(iID).MappedRefinement
                                        Case "成長ファクタ"
                                            Sum(num.SurfMeshSize).GrowthFactor = Sum(iID).GrowthFactor
                                        Case "曲率改善比"
                                            Sum(num.SurfMeshSize).RefineRatio = Sum(iID).RefineRatio
                                    End Select
                                End If
                            End If
                        Next C
                        ' Recording this row's index here makes it the source for the next row's
                        ' blank cells.
                        iID = num.SurfMeshSize
                    Next R

                End With
            End With

            ' Assigning the function name sets an empty return value, which tells the caller every
            ' row was read without error.
            SprGetSurfaceMeshSize = ""

        Catch ex As Exception
            ' Any exception thrown while reading comes back as text holding its message and stack
            ' trace instead of propagating to the caller.
            Return "｢サーフェイスメッシュサイズ｣シートの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


End Module
