' Expands repeat-copy requests for constraint data and static-load data into new records appended
' to the shared Bc and Lo arrays. Each function walks its request list. For every stage and
' repetition it scans the existing records whose IDs fall in the request's range and derives a new
' ID from an increment. IDs above 999 or already registered in InIdx are rejected; otherwise a
' shifted copy is appended and registered. Both functions need num counts and InIdx to agree with
' the arrays on entry. Each returns an empty string on success or a message string on failure.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.FileIO

Partial Module MdInput
    '***************************************
    '　拘束条件 コピー生成
    '***************************************
    Function ModelCopyBoundary() As String

        ' IDs holds the most recently generated copy ID. It outlives the stage loop so the next
        ' stage can use it as its upper bound.
        Dim IDs As Integer
        Dim line As String
        Try
            ''拘束条件 コピー生成
            For i As Integer = 1 To num.CopyBc
                With CopyBc(i)

                    ' The lower bound of the source range stays fixed across all stages, while the
                    ' upper bound starts at idl.
                    Dim IDstart As Integer = .idf
                    Dim IDs2 As Integer = .idl
                    ' incP, x, y, z and c are per-stage arrays indexed by k, read in parallel with
                    ' n and incB.
                    Dim incP() As Integer = .incP

                    Dim dx() As Double = .x
                    Dim dy() As Double = .y
                    Dim dz() As Double = .z
                    Dim dc() As Double = .c

                    For k = 0 To .n.Length - 1
                        ' From the second stage on, the upper bound becomes the last ID created in
                        ' the previous stage, so earlier copies are themselves repeated. Example:
                        ' with idf 1, idl 5, incB(0) 10 and n(0) 2, if ID 5 is scanned last, stage
                        ' 0 ends at 5 + 10*2 = 25, so stage 1 scans IDs 1 to 25.
                        If k <> 0 Then
                            IDs2 = IDs
                        End If

                        ' j is the repetition number, and every offset below is multiplied by it,
                        ' so copy j lies j increments from its source.
                        For j = 1 To .n(k)
                            Dim kk As Integer
                            ' The bound num.Boundary is fixed when this loop starts, so records
                            ' appended during this pass are only scanned in the next repetition.
                            For ii = 1 To num.Boundary
                                If Bc(ii).id >= IDstart And Bc(ii).id <= IDs2 Then
                                    ' kk is the record's slot found through the ID index, and all
                                    ' copied fields come from Bc(kk).
                                    kk = InIdx(Bc(ii).id).Bc
                                    ''条件と座標軸が同じ節点拘束をコピーする場合
                                    If .iType = Bc(kk).iType And .iType > 0 Or .iType = Bc(kk).iType And .iType < 0 And .axis = Bc(kk).axis Then
                                        ' Example: source ID 12 with incB(k) 100 and j 3 gives ID
                                        ' 312.
                                        IDs = Bc(ii).id + .incB(k) * j
                                        ' Records appended by earlier iterations stay in Bc and
                                        ' num.Boundary when this message ends the copy.
                                        If IDs > 999 Then
                                            line = "拘束条件データのIDは" + 999.ToString + "までになるように入力してください。" + vbLf +
                                                   "ID:" + Bc(ii).id.ToString + "、繰り返し回数n:" + .n(k).ToString + "と増分値incb:" + .incB(k).ToString + "をチェックして下さい。"
                                            Return line
                                            ''データが重複する場合
                                        ElseIf InIdx(IDs).Bc <> 0 Then
                                            line = "拘束条件データのコピー中にコピーID:" + Bc(ii).id.ToString + "が既存ID:" + IDs.ToString + "データと重複しました。" + vbLf +
                                                   "最初のID:" + .idf.ToString + "と最後のID:" + .idl.ToString + "の形状の繰り返しデータの増分値をチェックして下さい。"
                                            Return line
                                        End If

                                        ' The copy is registered in InIdx at once, so later
                                        ' duplicate checks see it.
                                        num.Boundary += 1
                                        With Bc(num.Boundary)
                                            .id = IDs

                                            InIdx(IDs).Bc = num.Boundary

                                            .sid = Bc(kk).sid
                                            .comp = Bc(kk).comp
                                            .iType = Bc(kk).iType

                                            ' Negative types keep their axis and move the
                                            ' coordinate by dc(k)*j; for example, coord 2.5 with
                                            ' dc 1.0 and j 2 gives 4.5. Any type not listed gets
                                            ' only sid, comp and iType.
                                            Select Case Bc(kk).iType
                                                Case -3 To -1
                                                    .axis = Bc(kk).axis
                                                    .coord = Bc(kk).coord + dc(k) * j
                                                Case 1
                                                    ' Fresh arrays give the copy its own storage. The
                                                    ' source's y and z must be at least as long as its
                                                    ' x.
                                                    Dim cx(Bc(kk).x.Length - 1) As Double
                                                    Dim cy(Bc(kk).x.Length - 1) As Double
                                                    Dim cz(Bc(kk).x.Length - 1) As Double
                                                    For ll = 0 To Bc(kk).x.Length - 1
                                                        cx(ll) = Bc(kk).x(ll) + dx(k) * j
                                                        cy(ll) = Bc(kk).y(ll) + dy(k) * j
                                                        cz(ll) = Bc(kk).z(ll) + dz(k) * j
                                                    Next
                                                    .x = cx
                                                    .y = cy
                                                    .z = cz
                                                Case 2 To 4
                                                    Dim cp(Bc(kk).p.Length - 1) As Integer
                                                    For ll = 0 To Bc(kk).p.Length - 1
                                                        ' Example: entry 8 with incP(k) 4 and j 2 becomes
                                                        ' 16.
                                                        cp(ll) = Bc(kk).p(ll) + incP(k) * j
                                                    Next
                                                    .p = cp
                                            End Select
                                        End With
                                    End If
                                End If
                            Next
                        Next
                    Next
                End With
            Next

            ' An empty string tells the caller every request was expanded.
            Return ""

        Catch ex As Exception
            ' Any exception is turned into a returned message with its stack trace instead of
            ' propagating.
            line = "｢拘束条件｣データのコピー中に予期しないエラーが発生しました。" + vbLf +
                   ex.Message + vbLf + ex.StackTrace
            Return line
        End Try

    End Function
    '***************************************
    '　静解析 コピー生成
    '***************************************
    Function ModelCopyLoad() As String

        Dim IDs As Integer
        Dim line As String
        Try
            ' Follows the same stage and repetition walk as the constraint copy, over CopyLo and
            ' Lo, with incL as the ID increment.
            For i As Integer = 1 To num.CopyLo
                With CopyLo(i)
                    Dim IDstart As Integer = .idf
                    Dim IDs2 As Integer = .idl
                    Dim incP() As Integer = .incP

                    Dim x() As Double = .x
                    Dim y() As Double = .y
                    Dim z() As Double = .z
                    For k = 0 To .n.Length - 1
                        If k <> 0 Then
                            ' The same widening applies: later stages scan up to the last load ID
                            ' created.
                            IDs2 = IDs
                        End If


                        For j = 1 To .n(k)
                            Dim kk As Integer
                            ' As before, loads appended in this pass are only scanned from the
                            ' next repetition on.
                            For ii = 1 To num.Load
                                If Lo(ii).id >= IDstart And Lo(ii).id <= IDs2 Then
                                    kk = InIdx(Lo(ii).id).Lo

                                    ' A source of a type the request covers is matched through
                                    ' iTyp, so CopyLo(i) keeps its type for the other sources.
                                    Dim iTyp As Integer = .iType
                                    ' Request types 24 and 26 also cover sources of types 34 and
                                    ' 36 respectively.
                                    If iTyp = 24 And Lo(kk).iType = 34 Then iTyp = 34
                                    If iTyp = 26 And Lo(kk).iType = 36 Then iTyp = 36

                                    ''合力を二力に分解のため
                                    If Main.Dimension = 2 Then
                                        ' In 2-D a type-33 request also takes type-24 sources; in
                                        ' 3-D it takes types 41 to 46 instead.
                                        If iTyp = 33 And Lo(kk).iType = 24 Then iTyp = Lo(kk).iType
                                    ElseIf Main.Dimension = 3 Then
                                        If iTyp = 33 And (Lo(kk).iType >= 41 And Lo(kk).iType <= 46) Then iTyp = Lo(kk).iType
                                    End If
                                    ' A type-26 request also covers types 51 to 56 in either
                                    ' dimension.
                                    If iTyp = 26 And (Lo(kk).iType >= 51 And Lo(kk).iType <= 56) Then iTyp = Lo(kk).iType
                                    ' Only sources whose type equals iTyp are copied.
                                    If iTyp = Lo(kk).iType And iTyp > 0 Or iTyp = Lo(kk).iType Then
                                        ' Example: source ID 40 with incL(k) 20 and j 2 gives ID
                                        ' 80.
                                        IDs = Lo(ii).id + .incL(k) * j
                                        If IDs > 999 Then
                                            line = "静解析データのIDは" + 999.ToString + "までになるように入力してください。" + vbLf +
                                                   "ID:" + Lo(ii).id.ToString + "、繰り返し回数n:" + .n(k).ToString + "と増分値incb:" + .incL(k).ToString + "をチェックして下さい。"
                                            Return line
                                            ''データが重複する場合
                                        ElseIf InIdx(IDs).Lo <> 0 Then
                                            line = "静解析データのコピー中にコピーID:" + Lo(ii).id.ToString + "が既存ID:" + IDs.ToString + "データと重複しました。" + vbLf +
                                                   "最初のID:" + .idf.ToString + "と最後のID:" + .idl.ToString + "の形状の繰り返しデータの増分値をチェックして下さい。"
                                            Return line
                                        End If

                                        num.Load += 1
                                        With Lo(num.Load)
                                            .id = IDs

                                            ' Registering immediately lets later checks in the
                                            ' same run detect collisions with this copy.
                                            InIdx(IDs).Lo = num.Load

                                            ' Type, iType, Lid, Title and sc are copied unchanged
                                            ' from the source.
                                            .Type = Lo(kk).Type
                                            .iType = Lo(kk).iType
                                            .Lid = Lo(kk).Lid
                                            .Title = Lo(kk).Title
                                            .sc = Lo(kk).sc
                                            ' Load components are assigned only for these types;
                                            ' for the others the new record's Loadx, Loady and
                                            ' Loadz are not set here.
                                            If Lo(kk).iType = 31 Or Lo(kk).iType = 32 Or Lo(kk).iType = 33 Or
                                               Lo(kk).iType = 34 Or Lo(kk).iType = 36 Or (Lo(kk).iType >= 41 And Lo(kk).iType <= 56) Then
                                                .Loadx = Lo(kk).Loadx
                                                .Loady = Lo(kk).Loady
                                                .Loadz = Lo(kk).Loadz
                                            End If
                                            ' Types 26, 31, 36 and 51 to 56 shift coordinates,
                                            ' while 24, 32, 33, 34 and 41 to 46 shift p; other
                                            ' types get no geometry.
                                            Select Case Lo(kk).iType
                                                Case 26, 31, 36, 51 To 56
                                                    Dim cx(Lo(kk).x.Length - 1) As Double
                                                    Dim cy(Lo(kk).x.Length - 1) As Double
                                                    Dim cz(Lo(kk).x.Length - 1) As Double
                                                    For ll = 0 To Lo(kk).x.Length - 1
                                                        cx(ll) = Lo(kk).x(ll) + x(k) * j
                                                        cy(ll) = Lo(kk).y(ll) + y(k) * j
                                                        cz(ll) = Lo(kk).z(ll) + z(k) * j
                                                    Next
                                                    .x = cx
                                                    .y = cy
                                                    .z = cz
                                                Case 24, 32, 33, 34, 41 To 46
                                                    Dim cp(Lo(kk).p.Length - 1) As Integer
                                                    For ll = 0 To Lo(kk).p.Length - 1
                                                        ' The term p(ll)/Abs(p(ll)) is the entry's sign, so
                                                        ' the offset grows its magnitude and keeps its sign.
                                                        ' Example: -7 with incP 3 and j 2 gives -7 + 6*(-1)
                                                        ' = -13, and 7 gives 13. A zero entry makes 0/0,
                                                        ' which CInt cannot convert, so the run ends in the
                                                        ' catch message.
                                                        cp(ll) = CInt(Lo(kk).p(ll) + incP(k) * j * Lo(kk).p(ll) / Math.Abs(Lo(kk).p(ll)))
                                                    Next
                                                    .p = cp
                                            End Select

                                        End With
                                    End If
                                End If
                            Next
                        Next
                    Next
                End With
            Next

            ' An empty string signals success.
            Return ""

        Catch ex As Exception
            ' Unexpected exceptions become a returned message carrying the exception text and
            ' stack trace.
            line = "｢静解析｣データのコピー中に予期しないエラーが発生しました。" + vbLf +
                   ex.Message + vbLf + ex.StackTrace
            Return line
        End Try

    End Function
End Module
