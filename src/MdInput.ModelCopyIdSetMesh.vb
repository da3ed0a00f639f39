' Creates copies of existing model records at shifted IDs, one function per record kind: geometry
' entries, curve mesh settings, surface mesh approach settings and surface mesh size settings.
' Each function walks its own table of copy records; a record gives a source ID range idf..idl
' and, per segment j, a repeat count n(j) and an ID step inc(j), and every occupied source ID in
' range gets a copy at ID + inc(j)*m for m = 1..n(j). The shared InIdx table maps an ID to its
' slot in each kind's array, with 0 meaning none; every copy is appended after that kind's current
' count and registered in InIdx at once, so later iterations and duplicate checks see it. IDs
' referenced inside a copy, and geometry coordinates, are shifted by the record's matching
' per-segment increments times m. Each function returns an empty string on success, or a message
' on the first duplicate, type mismatch or exception, and copies made before that point stay in
' place.
Option Strict Off
Option Explicit On

Partial Module MdInput
    ''' <summary>
    ''' Copies geometry (Gm) entries of types 600 to 643. Before shifting any field, it checks that
    ''' the increment kind declared in CopyId(n).iType is the one the source entry's type requires,
    ''' and returns a message if not.
    ''' </summary>
    Function ModelCopyIdSet() As String
        Dim n, n1, m, me0, i, j As Integer
        Dim incid As Integer
        Try
            ' CopyId is 1-based and records run in order, so a later record can copy entries
            ' created by an earlier one if its range covers their IDs.
            For n = 1 To MdMain.num.CopyId
                With MdMain.CopyId(n)
                    Dim idf As Integer = .idf
                    ' idf stays fixed for every segment of the record, while me0, the upper end of
                    ' the source range, starts at idl and is widened for each later segment.
                    me0 = .idl
                    ' Every increment array, including x, y and z, is indexed by segment j in
                    ' parallel with .n, so each needs at least .n.Length elements.
                    Dim inc() As Integer = .inc
                    Dim incPo() As Integer = .incPo
                    Dim incCu() As Integer = .incCu
                    Dim incSu() As Integer = .incSu
                    Dim incSo() As Integer = .incSo
                    Dim xx() As Double = .x
                    Dim yy() As Double = .y
                    Dim zz() As Double = .z
                    ' Segments run in array order and .n(j) is the repeat count for segment j; a
                    ' count of zero or less skips that segment's m loop, so it makes no copies.
                    For j = 0 To .n.Length - 1
                        Dim inid As Integer
                        ' From the second segment on, the source range ends at the last ID written
                        ' so far, so that segment copies the originals and all copies made before
                        ' it. Example: idf=1, idl=2, segment 0 with inc=10 and n=2 makes 11, 12,
                        ' 21 and 22; segment 1 then spans 1..22, finds 1, 2, 11, 12, 21 and 22
                        ' (empty IDs are skipped), and with inc=100 and n=1 makes 101, 102, 111,
                        ' 112, 121 and 122.
                        If j <> 0 Then me0 = incid
                        For m = 1 To .n(j)
                            ' me0 does not change inside the m loop, so each repeat m copies the
                            ' same source set with a larger offset instead of building on the
                            ' previous repeat.
                            For n1 = idf To me0
                                ' A zero Gm slot means no geometry is stored under this ID, so
                                ' gaps in the range are skipped and produce no copy.
                                If MdMain.InIdx(n1).Gm <> 0 Then
                                    '点番号算出
                                    incid = n1 + inc(j) * m
                                    ' A target ID that already holds geometry ends the whole
                                    ' function with a duplicate message naming both IDs and the
                                    ' record's range. Because InIdx is updated after every copy,
                                    ' this also catches two copies from the same run landing on
                                    ' one ID.
                                    If MdMain.InIdx(incid).Gm <> 0 Then
                                        Return "ID設定データのコピーID:" & n1.ToString & "が既存ID:" & incid.ToString & "データと重複しました。" & vbLf & "最初のID:" & .idf.ToString & "と最後のID:" & .idl.ToString & "の形状の繰り返しデータの増分値をチェックして下さい。"
                                    End If
                                    ' Fresh three-element arrays are made for every copy, so each
                                    ' new entry gets its own c1 and c2 arrays instead of sharing
                                    ' the ones given to the previous copy.
                                    Dim newXX(2) As Double
                                    Dim newXY(2) As Double
                                    '位置決定
                                    num.Geometry += 1
                                    ' inid is the source entry's slot, found through its ID; the
                                    ' copy goes into the next slot after the current geometry
                                    ' count.
                                    inid = MdMain.InIdx(n1).Gm
                                    With MdMain.Gm(num.Geometry)
                                        ' Only source types 600 to 643 get their fields set in
                                        ' this block.
                                        Select Case MdMain.Gm(inid).iType
                                            Case 600 To 643
                                                .id = incid
                                                ' Registering the new slot under incid right away
                                                ' lets the duplicate check above see this copy in
                                                ' later iterations.
                                                MdMain.InIdx(incid).Gm = num.Geometry
                                                .iType = Gm(inid).iType
                                                .iSub = Gm(inid).iSub
                                                ' pid is copied unchanged for types 610 to 634 and
                                                ' 641 to 643; the next block copies dv and the x, y
                                                ' and z fields unchanged for 610 to 618 and 641.
                                                Select Case .iType
                                                    Case 610 To 634, 641 To 643
                                                        .pid = Gm(inid).pid
                                                End Select
                                                Select Case .iType
                                                    Case 610 To 618, 641
                                                        .dv = Gm(inid).dv
                                                        .x = Gm(inid).x
                                                        .y = Gm(inid).y
                                                        .z = Gm(inid).z
                                                End Select
                                                ' Each source type is paired with exactly one
                                                ' CopyId(n).iType value: 0 for coordinate
                                                ' increments, 1 for point IDs, 2 for curve IDs, 3
                                                ' for surface IDs, 10 to 12 for a curve, surface or
                                                ' solid ID plus coordinates, 21 and 22 for surface
                                                ' or solid plus point IDs, 31 and 32 for surface or
                                                ' solid plus curve IDs, and 41 for the 640 to 643
                                                ' group. On a mismatch the message names the input
                                                ' kind of the source ID.
                                                Select Case .iType
                                                    Case 610, _
                                                         612, _
                                                         614, _
                                                         622, _
                                                         632, _
                                                         620, _
                                                         630
                                                        If MdMain.CopyId(n).iType <> 0 Then
                                                            Return "ID設定データのコピー中にエラーが発生しました。" & vbLf & "コピーID:" & idf & "～" & me0 & "のID" & n1 & "は座標値の増分で入力されています。"
                                                        End If
                                                    Case 611, _
                                                         613, _
                                                         621, _
                                                         631
                                                        If MdMain.CopyId(n).iType <> 1 Then
                                                            Return "ID設定データのコピー中にエラーが発生しました。" & vbLf & "コピーID:" & idf & "～" & me0 & "のID" & n1 & "はポイントIDの増分で入力されています。"
                                                        End If
                                                    Case 623, _
                                                         633
                                                        If MdMain.CopyId(n).iType <> 2 Then
                                                            Return "ID設定データのコピー中にエラーが発生しました。" & vbLf & "コピーID:" & idf & "～" & me0 & "のID" & n1 & "はカーブIの増分で入力されています。"
                                                        End If
                                                    Case 634
                                                        If MdMain.CopyId(n).iType <> 3 Then
                                                            Return "ID設定データのコピー中にエラーが発生しました。" & vbLf & "コピーID:" & idf & "～" & me0 & "のID" & n1 & "はサーフェイスIDの増分で入力されています。"
                                                        End If
                                                    Case 600
                                                        ' Type 600 is checked by iSub: 0 and 1 require kind
                                                        ' 10, the 11 to 32 group requires kind 41, and any
                                                        ' other iSub, 2 included, passes unchecked.
                                                        Select Case .iSub
                                                            Case 0, 1
                                                                If MdMain.CopyId(n).iType <> 10 Then
                                                                    Return "ID設定データのコピー中にエラーが発生しました。" & vbLf & "コピーID:" & idf & "～" & me0 & "のID" & n1 & "はカーブIDと座標値の増分で入力されています。"
                                                                End If
                                                            Case 11, 12, 21, 22, 31, 32
                                                                If MdMain.CopyId(n).iType <> 41 Then
                                                                    Return "ID設定データのコピー中にエラーが発生しました。" & vbLf & "コピーID:" & idf & "～" & me0 & "のID" & n1 & "はカーブIの増分で入力されています。"
                                                                End If
                                                            Case Else
                                                        End Select
                                                    Case 601, _
                                                         615, _
                                                         624
                                                        If MdMain.CopyId(n).iType <> 11 Then
                                                            Return "ID設定データのコピー中にエラーが発生しました。" & vbLf & "コピーID:" & idf & "～" & me0 & "のID" & n1 & "はサーフェイスIDと座標値の増分で入力されています。"
                                                        End If
                                                    Case 602, _
                                                         617, _
                                                         627
                                                        If MdMain.CopyId(n).iType <> 12 Then
                                                            Return "ID設定データのコピー中にエラーが発生しました。" & vbLf & "コピーID:" & idf & "～" & me0 & "のID" & n1 & "はソリッドIDと座標値の増分で入力されています。"
                                                        End If
                                                    Case 616, _
                                                         625
                                                        If MdMain.CopyId(n).iType <> 21 Then
                                                            Return "ID設定データのコピー中にエラーが発生しました。" & vbLf & "コピーID:" & idf & "～" & me0 & "のID" & n1 & "はサーフェイスIDとポイントIDの増分で入力されています。"
                                                        End If
                                                    Case 618, _
                                                         628
                                                        If MdMain.CopyId(n).iType <> 22 Then
                                                            Return "ID設定データのコピー中にエラーが発生しました。" & vbLf & "コピーID:" & idf & "～" & me0 & "のID" & n1 & "はソリッドIDとポイントIDの増分で入力されています。"
                                                        End If
                                                    Case 626
                                                        If MdMain.CopyId(n).iType <> 31 Then
                                                            Return "ID設定データのコピー中にエラーが発生しました。" & vbLf & "コピーID:" & idf & "～" & me0 & "のID" & n1 & "はサーフェイスIDとカーブIDの増分で入力されています。"
                                                        End If
                                                    Case 629
                                                        If MdMain.CopyId(n).iType <> 32 Then
                                                            Return "ID設定データのコピー中にエラーが発生しました。" & vbLf & "コピーID:" & idf & "～" & me0 & "のID" & n1 & "はソリッドIDとカーブIDの増分で入力されています。"
                                                        End If
                                                    Case 640 To 643
                                                        If MdMain.CopyId(n).iType <> 41 Then
                                                            Return "ID設定データのコピー中にエラーが発生しました。" & vbLf & "コピーID:" & idf & "～" & me0 & "のID" & n1 & "はジオメトリIDの増分で入力されています。"
                                                        End If
                                                End Select
                                                ' Each referenced ID field is shifted by one of the
                                                ' per-segment ID increments times m; the increment
                                                ' chosen depends on the type, and for type 600 also
                                                ' on iSub.
                                                Select Case .iType
                                                    Case 600
                                                        Select Case .iSub
                                                            Case 0, 1, 2
                                                                ' For type 600, iSub 0 to 2 shift p1 by incCu and
                                                                ' the 11 to 32 group by incPo; other iSub values
                                                                ' leave p1 unassigned on the copy.
                                                                .p1 = Gm(inid).p1 + incCu(j) * m
                                                            Case 11, 12, 21, 22, 31, 32
                                                                .p1 = Gm(inid).p1 + incPo(j) * m
                                                            Case Else
                                                        End Select
                                                    Case 601, _
                                                         615, _
                                                         624
                                                        ' p1 is signed here: its magnitude grows by the
                                                        ' increment while its sign is kept. Example: p1 =
                                                        ' -5, incSu(j) = 3, m = 2 gives (5 + 6) * (-5 / 5) =
                                                        ' -11.
                                                        .p1 = (Math.Abs(Gm(inid).p1) + incSu(j) * m) * (Gm(inid).p1) / Math.Abs(Gm(inid).p1)
                                                    Case 602
                                                        .p1 = Gm(inid).p1 + incSo(j) * m
                                                    Case 611, _
                                                         621, _
                                                         631
                                                        ' Both end references of these types move by the
                                                        ' same point increment.
                                                        .p1 = Gm(inid).p1 + incPo(j) * m
                                                        .p2 = Gm(inid).p2 + incPo(j) * m
                                                    Case 613
                                                        .p1 = Gm(inid).p1 + incPo(j) * m
                                                    Case 616, _
                                                         625
                                                        ' p1 follows the sign-keeping rule with the incSu
                                                        ' increment, while p2 and p3 get plain incPo shifts.
                                                        .p1 = (Math.Abs(Gm(inid).p1) + incSu(j) * m) * (Gm(inid).p1) / Math.Abs(Gm(inid).p1)
                                                        .p2 = Gm(inid).p2 + incPo(j) * m
                                                        .p3 = Gm(inid).p3 + incPo(j) * m
                                                    Case 618, _
                                                         628
                                                        ' Same sign-keeping rule for p1, but with the solid
                                                        ' increment incSo; p2 and p3 get plain incPo shifts.
                                                        .p1 = (Math.Abs(Gm(inid).p1) + incSo(j) * m) * (Gm(inid).p1) / Math.Abs(Gm(inid).p1)
                                                        .p2 = Gm(inid).p2 + incPo(j) * m
                                                        .p3 = Gm(inid).p3 + incPo(j) * m
                                                    Case 623, _
                                                         633
                                                        ' Both references move by the curve increment incCu.
                                                        .p1 = Gm(inid).p1 + incCu(j) * m
                                                        .p2 = Gm(inid).p2 + incCu(j) * m
                                                    Case 626
                                                        ' p1 moves by incSu and p2 and p3 by incCu, matching
                                                        ' kind 31, which this type must carry.
                                                        .p1 = Gm(inid).p1 + incSu(j) * m
                                                        .p2 = Gm(inid).p2 + incCu(j) * m
                                                        .p3 = Gm(inid).p3 + incCu(j) * m
                                                    Case 617, _
                                                         627
                                                        .p1 = (Math.Abs(Gm(inid).p1) + incSo(j) * m) * (Gm(inid).p1) / Math.Abs(Gm(inid).p1)
                                                    Case 629
                                                        ' p1 moves by incSo and p2 and p3 by incCu, matching
                                                        ' kind 32.
                                                        .p1 = Gm(inid).p1 + incSo(j) * m
                                                        .p2 = Gm(inid).p2 + incCu(j) * m
                                                        .p3 = Gm(inid).p3 + incCu(j) * m
                                                    Case 634
                                                        .p1 = Gm(inid).p1 + incSu(j) * m
                                                        .p2 = Gm(inid).p2 + incSu(j) * m
                                                    ' Types 640 to 643 shift only p1, by incPo; iRev is
                                                    ' carried over only for 641 and 642.
                                                    Case 640 To 643
                                                        .p1 = Gm(inid).p1 + incPo(j) * m
                                                        Select Case .iType
                                                            Case 641, 642
                                                                .iRev = Gm(inid).iRev
                                                        End Select
                                                    Case Else
                                                End Select
                                                ' Coordinates are moved only when the record's kind
                                                ' includes coordinates (0, 10, 11 or 12); for other
                                                ' kinds c1 and c2 are not assigned on the copy.
                                                Select Case CopyId(n).iType
                                                    Case 0, 10 To 12
                                                        Select Case .iType
                                                            Case 600, _
                                                                 601, _
                                                                 602, _
                                                                 610, _
                                                                 612, _
                                                                 614, _
                                                                 615, _
                                                                 617, _
                                                                 620, _
                                                                 622, _
                                                                 624, _
                                                                 627, _
                                                                 630, _
                                                                 632
                                                                ' c1 becomes the source point moved by (x(j), y(j),
                                                                ' z(j)) * m. Example: c1 = (1, 0, 0), x = 2, y = 0,
                                                                ' z = 0.5, m = 3 gives (7, 0, 1.5).
                                                                newXX(0) = Gm(inid).c1(0) + xx(j) * m
                                                                newXX(1) = Gm(inid).c1(1) + yy(j) * m
                                                                newXX(2) = Gm(inid).c1(2) + zz(j) * m
                                                                .c1 = newXX
                                                            Case Else
                                                        End Select
                                                        ' The listed types also hold a second point c2,
                                                        ' which moves by the same vector.
                                                        Select Case .iType
                                                            Case 610, _
                                                                 615, _
                                                                 617, _
                                                                 620, _
                                                                 624, _
                                                                 627, _
                                                                 630
                                                                newXY(0) = Gm(inid).c2(0) + xx(j) * m
                                                                newXY(1) = Gm(inid).c2(1) + yy(j) * m
                                                                newXY(2) = Gm(inid).c2(2) + zz(j) * m
                                                                .c2 = newXY
                                                            Case Else
                                                        End Select
                                                    Case Else
                                                End Select
                                            Case Else
                                        End Select
                                    End With
                                End If
                            Next
                        Next
                    Next
                End With
            Next
            ' An empty string tells the caller that every record was copied.
            ModelCopyIdSet = ""
        Catch ex As Exception
            ' Any runtime exception, such as an ID past the bounds of InIdx or an increment array
            ' shorter than .n, becomes a message with the exception text and stack trace instead
            ' of propagating.
            ModelCopyIdSet = "｢ID設定｣データのコピー中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' Copies curve mesh (Cum) settings using the same range, segment and duplicate rules as
    ''' ModelCopyIdSet, but with no check that type and increment kind match.
    ''' </summary>
    Function ModelCopyCurveMesh() As String
        Dim n, n1, m, me0, i, j As Integer
        Dim incid As Integer
        Try
            For n = 1 To MdMain.num.CopyCum
                With MdMain.CopyCum(n)
                    me0 = .idl
                    Dim inc() As Integer = .inc
                    ' incL(j) shifts the curve ID range that a copied setting applies to, apart
                    ' from inc(j), which shifts the setting's own ID.
                    Dim incl() As Integer = .incL
                    For j = 0 To .n.Length - 1
                        Dim inid As Integer
                        ' Segments chain as in the geometry copy: later segments cover every ID up
                        ' to the last one created.
                        If j <> 0 Then me0 = incid
                        For m = 1 To .n(j)
                            For n1 = .idf To me0
                                ' Sources are found through the Cum column of InIdx only, so
                                ' geometry or other data stored under the same ID does not count.
                                If MdMain.InIdx(n1).Cum <> 0 Then
                                    '点番号算出
                                    incid = n1 + inc(j) * m
                                    ' A clash with an existing curve mesh ID stops the function,
                                    ' and copies already made stay appended.
                                    If MdMain.InIdx(incid).Cum <> 0 Then
                                        Return "カーブメッシュデータのコピーにコピーID:" & n1.ToString & "が既存ID:" & incid.ToString & "データと重複しました。" & vbLf & "最初のID:" & .idf.ToString & "と最後のID:" & .idl.ToString & "の形状の繰り返しデータの増分値をチェックして下さい。"
                                    End If
                                    '位置決定
                                    num.CurveMesh += 1
                                    ' The copy takes the next slot after the current curve mesh
                                    ' count, and inid is the source's slot.
                                    inid = MdMain.InIdx(n1).Cum
                                    With MdMain.Cum(num.CurveMesh)
                                        .id = incid
                                        MdMain.InIdx(incid).Cum = num.CurveMesh
                                        .iType = MdMain.Cum(inid).iType
                                        ' Only iType 0 entries have their fields filled; any other
                                        ' type's copy keeps only id and iType.
                                        Select Case .iType
                                            Case 0
                                                ' The applied range idf..idl moves by incL(j)*m,
                                                ' while the stride inc and all size, spacing and
                                                ' bias settings are copied unchanged. Example:
                                                ' source range 5..8 with incL = 20 and m = 2 gives
                                                ' 45..48.
                                                .idf = MdMain.Cum(inid).idf + incl(j) * m
                                                .idl = MdMain.Cum(inid).idl + incl(j) * m
                                                .inc = MdMain.Cum(inid).inc
                                                .numElem = MdMain.Cum(inid).numElem
                                                .meshSize = MdMain.Cum(inid).meshSize
                                                .minLine = MdMain.Cum(inid).minLine
                                                .minClosed = MdMain.Cum(inid).minClosed
                                                .minOther = MdMain.Cum(inid).minOther
                                                .spacing = MdMain.Cum(inid).spacing
                                                .biasMethod = MdMain.Cum(inid).biasMethod
                                                .bias = MdMain.Cum(inid).bias
                                                .biasLoc = MdMain.Cum(inid).biasLoc
                                        End Select
                                    End With
                                End If
                            Next
                        Next
                    Next
                End With
            Next
            ModelCopyCurveMesh = ""
        Catch ex As Exception
            ModelCopyCurveMesh = "｢カーブメッシュ｣データのコピー中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' Copies surface mesh approach (Sua) settings: it shifts the surface range by incS and, for
    ''' approaches 3 to 6, the point IDs held in p by incP, using the same segment chaining and
    ''' duplicate check as above.
    ''' </summary>
    Function ModelCopySurfaceMeshApproach() As String
        Dim n, n1, m, me0, i, j As Integer
        Dim incid As Integer
        Try
            For n = 1 To MdMain.num.CopySua
                With MdMain.CopySua(n)
                    me0 = .idl
                    Dim inc() As Integer = .inc
                    Dim incs() As Integer = .incS
                    Dim incp() As Integer = .incP
                    For j = 0 To .n.Length - 1
                        Dim inid As Integer
                        If j <> 0 Then me0 = incid
                        For m = 1 To .n(j)
                            For n1 = .idf To me0
                                ' Only IDs that have a Sua slot are copied; empty IDs in the range
                                ' are skipped.
                                If MdMain.InIdx(n1).Sua <> 0 Then
                                    '点番号算出
                                    incid = n1 + inc(j) * m
                                    If MdMain.InIdx(incid).Sua <> 0 Then
                                        Return "サーフェスメッシュアプローチデータのコピーID:" & n1.ToString & "が既存ID:" & incid.ToString & "データと重複しました。" & vbLf & "最初のID:" & .idf.ToString & "と最後のID:" & .idl.ToString & "の形状の繰り返しデータの増分値をチェックして下さい。"
                                    End If
                                    '位置決定
                                    num.SurfMeshAppr += 1
                                    inid = MdMain.InIdx(n1).Sua
                                    With MdMain.Sua(num.SurfMeshAppr)
                                        .id = incid
                                        ' Registering the copy at once lets a later copy on the
                                        ' same ID fail the duplicate check.
                                        MdMain.InIdx(incid).Sua = num.SurfMeshAppr
                                        .iType = MdMain.Sua(inid).iType
                                        ' pp is made fresh for each copy with four slots, so slots
                                        ' past count stay zero and copies never share one array.
                                        Dim pp(3) As Integer
                                        Select Case .iType
                                            Case 0
                                                ' The surface range idf..idl moves by incS(j)*m; the
                                                ' stride inc and the approach number are copied
                                                ' unchanged.
                                                .idf = MdMain.Sua(inid).idf + incs(j) * m
                                                .idl = MdMain.Sua(inid).idl + incs(j) * m
                                                .inc = MdMain.Sua(inid).inc
                                                .Approach = MdMain.Sua(inid).Approach
                                                ' Only approaches 3 to 6 carry point IDs; for any
                                                ' other approach p is not set on the copy.
                                                Select Case .Approach
                                                    Case 3 To 6
                                                        Dim count As Integer
                                                        Select Case .Approach
                                                            Case 3
                                                                count = 3
                                                            Case 4, 5
                                                                count = 2
                                                            Case 6
                                                                count = 0
                                                        End Select
                                                        ' count is the last index copied: approach 3 shifts
                                                        ' p(0) to p(3), 4 and 5 shift p(0) to p(2), and 6
                                                        ' shifts only p(0). Example: approach 4 with p(0..2)
                                                        ' = (10, 11, 12), incP = 100 and m = 1 gives (110,
                                                        ' 111, 112, 0).
                                                        For i = 0 To count
                                                            pp(i) = MdMain.Sua(inid).p(i) + incp(j) * m
                                                        Next
                                                        .p = pp
                                                    Case Else
                                                End Select
                                        End Select
                                    End With
                                End If
                            Next
                        Next
                    Next
                End With
            Next
            ModelCopySurfaceMeshApproach = ""
        Catch ex As Exception
            ModelCopySurfaceMeshApproach = "｢サーフェイスメッシュアプローチ｣データのコピー中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' Copies surface mesh size (Sum) settings; only the surface range idf..idl moves, by
    ''' incS(j)*m, and every sizing parameter is copied as is, with the same segment chaining and
    ''' duplicate check as the functions above.
    ''' </summary>
    Function ModelCopySurfaceMeshSize() As String
        Dim n, n1, m, me0, i, j As Integer
        Dim incid As Integer
        Try
            For n = 1 To MdMain.num.CopySum
                With MdMain.CopySum(n)
                    me0 = .idl
                    Dim inc() As Integer = .inc
                    Dim incs() As Integer = .incS
                    For j = 0 To .n.Length - 1
                        Dim inid As Integer
                        If j <> 0 Then me0 = incid
                        For m = 1 To .n(j)
                            For n1 = .idf To me0
                                ' Sources are found through the Sum column of InIdx, and IDs
                                ' without a slot there are skipped.
                                If MdMain.InIdx(n1).Sum <> 0 Then
                                    '点番号算出
                                    incid = n1 + inc(j) * m
                                    ' A target ID that already has a Sum slot stops the function
                                    ' with a duplicate message.
                                    If MdMain.InIdx(incid).Sum <> 0 Then
                                        Return "サーフェイスメッシュサイズデータのコピーID:" & n1.ToString & "が既存ID:" & incid.ToString & "データと重複しました。" & vbLf & "最初のID:" & .idf.ToString & "と最後のID:" & .idl.ToString & "の形状の繰り返しデータの増分値をチェックして下さい。"
                                    End If
                                    '位置決定
                                    num.SurfMeshSize += 1
                                    inid = MdMain.InIdx(n1).Sum
                                    ' The copy takes the next slot after the current surface mesh
                                    ' size count and is registered under its new ID at once.
                                    With MdMain.Sum(num.SurfMeshSize)
                                        .id = incid
                                        MdMain.InIdx(incid).Sum = num.SurfMeshSize
                                        .iType = MdMain.Sum(inid).iType
                                        ' Only iType 0 entries have their range and sizing fields
                                        ' filled; other types keep only id and iType.
                                        Select Case .iType
                                            Case 0
                                                ' Example: source range 3..6 with incS = 10 and m =
                                                ' 2 gives 23..26.
                                                .idf = MdMain.Sum(inid).idf + incs(j) * m
                                                .idl = MdMain.Sum(inid).idl + incs(j) * m
                                                .inc = MdMain.Sum(inid).inc
                                                .MeshSize = MdMain.Sum(inid).MeshSize
                                                .MinEdge = MdMain.Sum(inid).MinEdge
                                                .MaxAngle = MdMain.Sum(inid).MaxAngle
                                                .MaxOnSmall = MdMain.Sum(inid).MaxOnSmall
                                                .SmallSize = MdMain.Sum(inid).SmallSize
                                                .VertexAspect = MdMain.Sum(inid).VertexAspect
                                                .MappedRefinement = MdMain.Sum(inid).MappedRefinement
                                                .GrowthFactor = MdMain.Sum(inid).GrowthFactor
                                                .RefineRatio = MdMain.Sum(inid).RefineRatio
                                        End Select
                                    End With
                                End If
                            Next
                        Next
                    Next
                End With
            Next
            ' An empty string tells the caller that every surface mesh size record was copied.
            ModelCopySurfaceMeshSize = ""
        Catch ex As Exception
            ModelCopySurfaceMeshSize = "｢サーフェイスメッシュサイズ｣データのコピー中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
End Module
