' Expands repeat-copy rows into new work-plane, layer, point and geometry (line, curve, circle,
' spline, edited-curve) records. Each function walks its copy rows (CopyWp, CopyLy, CopyPo,
' CopyLi) and then each repeat set and repeat count, appending every copy to the shared arrays
' (Wp, Ly, Po, Gm) and raising the matching counter in num. Each new ID is registered in InIdx, so
' later passes, later rows and the duplicate checks can all see it. In most modes a new value is
' the source value plus the set's increment times the repeat count m. A target ID that is already
' registered stops the function with a Japanese message, and copies appended before that point
' stay in the arrays. Every function returns an empty string on success, or a message from its
' Catch that includes the exception text and stack trace.
Option Strict Off
Option Explicit On

Partial Module MdInput
    '************************************************************************************************
    '* Name         : ModelCopyWorkId
    '* Purpose      : ワークプレーンデータのコピーを行う
    '************************************************************************************************
    Function ModelCopyWorkId() As String

        ' Holds the most recent generated copy ID. It is declared outside the loops so that a
        ' later repeat set can move its range end to it.
        Dim id As Integer

        Try

            ' Rows run in order, and num.WorkId grows as copies are added, so copies made by
            ' earlier rows can be sources for later rows.
            For i = 1 To num.CopyWp

                With CopyWp(i)

                    ' st and en bound the source IDs. cw and cc hold one increment per repeat set,
                    ' for wid and for each plane parameter.
                    Dim st, en, cw(), cc() As Integer
                    Dim wst As Integer

                    st = .idf
                    en = .idl
                    cw = .incW
                    cc = .incC

                    For j = 0 To .n.Length - 1

                        ' Chains the repeat sets. Example: idf=1, idl=3, inc(0)=10 and n(0)=1
                        ' create IDs 11 to 13, and en becomes 13. With inc(1)=100 and n(1)=1, IDs
                        ' 1 to 13 are then scanned, so both the originals and the first copies are
                        ' copied again (101, 111 and so on).
                        If j <> 0 Then
                            en = id
                        End If

                        ' m runs from 1 to n(j), so a count of 0 makes no copies for that set.
                        For m = 1 To .n(j)

                            ' The bound num.WorkId is read once when this loop starts. Records
                            ' appended during this pass are not rescanned in the same pass, but
                            ' the next m or j pass sees them, and the ID range decides whether
                            ' they are copied.
                            For k = 1 To num.WorkId
                                '共通座標内のIDが対象にあたるか調べる
                                If Wp(k).id >= st And Wp(k).id <= en Then

                                    ' Looks up the array index of the record that holds this ID;
                                    ' that index is the source of every copied field below.
                                    wst = InIdx(Wp(k).id).Wp

                                    'タイプで対象のデータかを調べる
                                    If .iType = Wp(wst).iType Then

                                        ' The ID moves by inc while wid moves by incW. Example:
                                        ' ID 5, inc = 10, m = 2 gives ID 25.
                                        id = Wp(k).id + .inc(j) * m
                                        ' Checked before InIdx(id) is read, so the lookup below
                                        ' only sees IDs up to 999.
                                        If id > 999 Then
                                            Return "ワークプレーン設定データのIDは" & 999.ToString & "までになるように入力してください。" _
                                                & vbLf & "ID:" & Wp(k).id.ToString & "、繰り返し回数n:" & .n(j).ToString & "と増分値incb:" & .inc(j).ToString & "をチェックして下さい。"
                                        End If

                                        ' A non-zero InIdx entry means the ID is already in use.
                                        ' The function returns at once, and the copies appended so
                                        ' far are not removed.
                                        If InIdx(id).Wp Then
                                            Return "ワークプレーン設定データを繰り返しデータを使用して作成中にコピーID:" & Wp(k).id.ToString & "が既存ID:" & id.ToString & "データと重複しました。" _
                                                & vbLf & "最初のID:" & .idf.ToString & "と最後のID:" & .idl.ToString & "の形状の繰り返しデータの増分値をチェックして下さい。"
                                        End If

                                        ' The counter is raised first, so the new record is
                                        ' written at the next free slot at the end of Wp.
                                        num.WorkId += 1
                                        With Wp(num.WorkId)
                                            '共通座標以降データセット
                                            .id = id
                                            ' Registering here lets the duplicate check catch a
                                            ' later copy that lands on this same ID.
                                            InIdx(id).Wp = num.WorkId
                                            .iType = Wp(wst).iType
                                            ' The work-plane number moves by cw(j) per repeat.
                                            ' Example: wid 2, cw(j)=1 and m=3 give wid 5.
                                            .wid = Wp(wst).wid + cw(j) * m

                                            ' Allocates a new array for each copy, sized like the
                                            ' source's parameters, so the copy does not share the
                                            ' source's array.
                                            Dim c(Wp(wst).c.Length - 1) As Integer
                                            'ワークプレーンパラメータセット
                                            For p = 0 To Wp(wst).c.Length - 1
                                                ' Grows the magnitude while keeping the sign.
                                                ' Example: c(p)=-3, cc(j)=2 and m=1 give
                                                ' -1*(3+2)=-5; c(p)=4 gives 6.
                                                c(p) = (Wp(wst).c(p) / Math.Abs(Wp(wst).c(p))) * (Math.Abs(Wp(wst).c(p)) + cc(j) * m)
                                            Next p
                                            .c = c

                                        End With
                                    End If
                                End If
                            Next k
                        Next m
                    Next j
                End With
            Next i

            ' An empty string tells the caller that every row was copied.
            Return ""

        Catch ex As Exception
            ' The message carries the exception text and stack trace for diagnosis.
            Return "｢ワークプレーン設定｣データのコピー中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace

        End Try

    End Function
    '************************************************************************************************
    '* Name         : ModelCopyLayerId
    '* Purpose      : レイヤーデータのコピーを行う
    '************************************************************************************************
    Function ModelCopyLayerId() As String

        ' Keeps the last generated layer ID, used to widen the source range for later repeat sets.
        Dim id As Integer

        Try

            ' Uses the same scheme as the work-plane copy, but each copy keeps its source's Layer
            ' value and only the ID and parameters change.
            For i = 1 To num.CopyLy

                With CopyLy(i)

                    Dim st, en, cc() As Integer
                    Dim wst As Integer

                    st = .idf
                    en = .idl
                    cc = .incC

                    For j = 0 To .n.Length - 1

                        ' For each set after the first, the range end moves to the last ID
                        ' created, so earlier copies are copied again.
                        If j <> 0 Then
                            en = id
                        End If

                        For m = 1 To .n(j)

                            ' num.LayerId is read once at the start of each scan, so copies
                            ' appended in this scan are only seen by later m or j passes.
                            For k = 1 To num.LayerId
                                '共通座標内のIDが対象にあたるか調べる
                                If Ly(k).id >= st And Ly(k).id <= en Then

                                    ' Maps the matched ID to its array index in Ly; the type test
                                    ' and all copied fields read from that index.
                                    wst = InIdx(Ly(k).id).Ly
                                    'タイプで対象のデータかを調べる
                                    If .iType = Ly(wst).iType Then

                                        ' Example: ID 7, inc(j)=20 and m=2 give ID 47.
                                        id = Ly(k).id + .inc(j) * m
                                        ' The 999 cap is tested before InIdx(id) is read.
                                        If id > 999 Then
                                            Return "レイヤ設定データのIDは" & 999.ToString & "までになるように入力してください。" _
                                                & vbLf & "ID:" & Ly(k).id.ToString & "、繰り返し回数n:" & .n(j).ToString & "をチェックして下さい。"
                                        End If

                                        ' Stops on the first copy that would reuse an existing
                                        ' layer ID.
                                        If InIdx(id).Ly Then
                                            Return "レイヤ設定データを繰り返しデータを使用して作成中にコピーID:" & Ly(k).id.ToString & "が既存ID:" & id.ToString & "データと重複しました。" _
                                                & vbLf & "最初のID:" & .idf.ToString & "と最後のID:" & .idl.ToString & "の形状の繰り返しデータの増分値をチェックして下さい。"
                                        End If

                                        num.LayerId += 1
                                        With Ly(num.LayerId)
                                            '共通座標以降データセット
                                            .id = id
                                            InIdx(id).Ly = num.LayerId
                                            .iType = Ly(wst).iType
                                            ' The layer assignment itself is carried over without
                                            ' an increment.
                                            .Layer = Ly(wst).Layer

                                            Dim c(Ly(wst).c.Length - 1) As Integer
                                            'レイヤパラメータセット
                                            For p = 0 To Ly(wst).c.Length - 1
                                                ' Same sign-keeping rule as for work planes.
                                                ' Example: -10 with cc(j)=5 and m=2 gives -20.
                                                c(p) = (Ly(wst).c(p) / Math.Abs(Ly(wst).c(p))) * (Math.Abs(Ly(wst).c(p)) + cc(j) * m)
                                            Next p
                                            .c = c

                                        End With
                                    End If
                                End If
                            Next k
                        Next m
                    Next j
                End With
            Next i

            Return ""

        Catch ex As Exception
            ' Unexpected failures come back as text instead of propagating to the caller.
            Return "｢レイヤ設定｣データのコピー中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace

        End Try

    End Function
    '************************************************************************************************
    '* Name         : ModelCopyPoint
    '* Purpose      : ポイントデータのコピーを行う
    '************************************************************************************************
    Function ModelCopyPoint() As String

        Try

            ' Each row either translates points (blank axis) or places copies at fixed positions
            ' on one axis.
            For acc = 1 To num.CopyPo
                With CopyPo(acc)

                    '点対称でコピー
                    If .axis.Trim.Length = 0 Then

                        ' Translation mode: IDs are offset per set, and the coordinates are offset
                        ' by x, y and z times m.
                        Dim st, en, i, pt As Integer
                        Dim wst As Integer
                        Dim ID_Port(), n(), incb() As Integer
                        Dim x(), y(), z() As Double

                        'コピー対象id (st～en)を求める
                        st = .idf
                        en = .idl
                        'コピーループ開始、終了インデックス
                        'コピー対象として利用するid格納配列
                        'コピー単位として利用することはないためid毎にインデックス化する
                        i = 0
                        ' Only IDs in idf..idl that are registered as points go into ID_Port, so
                        ' gaps in the range are skipped.
                        For j = .idf To .idl
                            If InIdx(j).Po Then
                                ReDim Preserve ID_Port(i)
                                ID_Port(i) = j
                                i = i + 1
                            End If
                        Next j
                        ' From here, st and en are positions in ID_Port, not IDs. If no point
                        ' exists in the range, en is -1 and no copies are made.
                        st = 0
                        en = i - 1
                        '点の対象としたid格納配列
                        'コピー単位毎に点対象としたデータを加算する
                        n = .n
                        incb = .inc
                        x = .x
                        y = .y
                        z = .z
                        ' Example: ID_Port=[1,2], inc(0)=10 and n(0)=2 give 11 and 12 (m=1), then
                        ' 21 and 22 (m=2). en becomes 5, so a second set with inc 100 copies all
                        ' six IDs.
                        For j = 0 To n.Length - 1
                            For m = 1 To n(j)
                                ' en stays fixed for a whole set, so copies made during the m loop
                                ' are not sources until en is widened after the set.
                                For k = st To en     'loopエンド
                                    '対象としたポイントデータのindexが有効（id）な場合
                                    If InIdx(ID_Port(k)).Po Then
                                        ' New ID: source ID plus incb(j) times m.
                                        wst = ID_Port(k) + incb(j) * m   '加算値
                                        ' The new ID is added to ID_Port so that later sets can
                                        ' use it as a source.
                                        ReDim Preserve ID_Port(i)
                                        ID_Port(i) = wst
                                        i += 1         'コピーデータが複数の場合も作成可能
                                        '加算値が既存点であるか確認
                                        If InIdx(wst).Po Then
                                            Return "ポイントデータを繰り返しデータを使用して作成中にコピーID:" & ID_Port(k).ToString & "が既存ID:" & wst.ToString & "データと重複しました。" _
                                                  & vbLf & "最初のID:" & .idf.ToString & "と最後のID:" & .idl.ToString & "の形状の繰り返しデータの増分値をチェックして下さい。"
                                        End If
                                        num.Point += 1
                                        ' pt is the array index of the source point; the
                                        ' coordinates and the cd, cp and ps fields are read from
                                        ' it.
                                        pt = InIdx(ID_Port(k)).Po   'このID_PortをINDEX化
                                        With Po(num.Point)
                                            .id = wst
                                            InIdx(wst).Po = num.Point
                                            ' Example: x=1.5, x(j)=2.0 and m=3 give 7.5.
                                            .x = Po(pt).x + x(j) * m
                                            .y = Po(pt).y + y(j) * m
                                            .z = Po(pt).z + z(j) * m
                                            .cd = Po(pt).cd
                                            .cp = Po(pt).cp
                                            .ps = Po(pt).ps
                                        End With
                                    End If
                                Next k

                            Next m
                            ' Widens the source list to cover every ID generated so far, for the
                            ' next set.
                            en = i - 1
                        Next j

                        '軸対称でコピー
                    Else
                        '軸情報より数値分基準とは異なる座標となるポイントを作成
                        Dim st, en, wpt, pt As Integer
                        Dim c() As Double

                        'コピー基準Id（fIdからtIdまで）の抽出
                        st = .idf
                        en = .idl

                        ' Axis mode: each c(j) is a target coordinate. The IDs in idf..idl are
                        ' used directly, and copies from earlier sets are not used as sources.
                        c = .c
                        For j = 0 To c.Length - 1
                            'コピー対象id（fIdからtIdまで）の抽出
                            For k = st To en
                                'id有効のポイントデータであるか確認
                                If InIdx(k).Po Then
                                    ' The ID offset grows by set, not by m. Example: k=3 and
                                    ' incP=100 give 103 for the first c value and 203 for the
                                    ' second.
                                    wpt = k + .incP * (j + 1) '加算値
                                    '加算値が既存点であるか確認
                                    If InIdx(wpt).Po Then
                                        Return "ポイントデータを繰り返しデータを使用して作成中にコピーID:" & k.ToString & "が既存ID:" & wpt.ToString & "データと重複しました。" _
                                              & vbLf & "最初のID:" & .idf.ToString & "と最後のID:" & .idl.ToString & "の形状の繰り返しデータの増分値をチェックして下さい。"
                                    End If
                                    num.Point += 1
                                    pt = InIdx(k).Po
                                    With Po(num.Point)
                                        .id = wpt   'コピー後のポイントデータ
                                        InIdx(wpt).Po = num.Point
                                        ' ToUpper lets a lower-case axis letter match. Only the
                                        ' named coordinate is replaced by c(j), and the other two
                                        ' are kept.
                                        Select Case CopyPo(acc).axis.ToUpper  '軸対称に基準より数値分異なる座標に変換
                                            Case "X"
                                                .x = c(j)
                                                .y = Po(pt).y
                                                .z = Po(pt).z
                                            Case "Y"
                                                .x = Po(pt).x
                                                .y = c(j)
                                                .z = Po(pt).z
                                            Case "Z"
                                                .x = Po(pt).x
                                                .y = Po(pt).y
                                                .z = c(j)
                                        End Select
                                        ' These three fields are carried over unchanged in both
                                        ' modes.
                                        .cd = Po(pt).cd
                                        .cp = Po(pt).cp
                                        .ps = Po(pt).ps
                                    End With
                                End If
                            Next k
                        Next j
                    End If
                End With
            Next acc
            Return ""
        Catch ex As Exception
            Return "｢ポイント｣データのコピー中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace

        End Try

    End Function
    '************************************************************************************************
    '* Name         : ModelCopyCurve
    '* Purpose      : ライン、カーブ、サークル及びスプラインデータのコピーを行う
    '************************************************************************************************
    Function ModelCopyCurve() As String

        ' Keeps the last generated geometry ID, used to extend the range for later repeat sets.
        Dim id As Integer
        ' Holds the category name of the current record, used in error messages and in the Catch.
        Dim fName As String = ""

        Try
            ' Each copy row supplies ID increments (inc), point-reference increments (incP), angle
            ' increments (incC) and x, y, z offsets, one of each per repeat set.
            For acc = 1 To num.CopyLi
                Dim st, en, cst As Integer
                Dim inc(), incb(), incc() As Integer
                Dim x(), y(), z() As Double
                With CopyLi(acc)

                    st = .idf
                    en = .idl
                    inc = .inc
                    incb = .incP
                    incc = .incC
                    x = .x
                    y = .y
                    z = .z

                    For j = 0 To .n.Length - 1

                        ' As for work planes, each later set's range ends at the last ID created,
                        ' so earlier copies are copied again.
                        If j <> 0 Then
                            en = id
                        End If

                        For m = 1 To .n(j)

                            ' k walks raw IDs from st to en, not array positions, so unused IDs
                            ' are skipped below.
                            For k = st To en
                                '対象としたラインデータのindexが無い（id未使用）場合は次へ
                                If InIdx(k).Gm = 0 Then
                                    Continue For
                                End If
                                ' Example: k=5, inc(j)=100 and m=2 give ID 205.
                                id = k + inc(j) * m 'k

                                ' Stops as soon as the target ID is already registered for
                                ' geometry.
                                If InIdx(id).Gm Then
                                    Return "" & fName & "データのコピーID:" & k.ToString & "が既存ID:" & id.ToString & "データと重複しました。" _
                                        & vbLf & "最初のID:" & .idf.ToString & "と最後のID:" & .idl.ToString & "の形状の繰り返しデータの増分値をチェックして下さい。"
                                End If

                                '色々な形状を判定
                                Dim PosiO(2) As Double
                                Dim PosiI(2) As Double
                                Dim PosiS(2) As Double

                                ' The type ranges decide the category: 0-19 line, 20-39 curve,
                                ' 40-59 circle, 60-79 spline, 140-155 edited curve.
                                Select Case Gm(InIdx(k).Gm).iType
                                    Case 0 To 19
                                        fName = "ライン"
                                    Case 20 To 39
                                        fName = "カーブ"
                                    Case 40 To 59
                                        fName = "サークル"
                                    Case 60 To 79
                                        fName = "スプライン"
                                    Case 140 To 155
                                        fName = "カーブ編集"
                                End Select

                                ' The slot is reserved before the fields are filled; cst below
                                ' points at the source.
                                num.Geometry += 1

                                'ラインデータのindex（k）
                                cst = InIdx(k).Gm
                                '共通座標以降データのセット(id_PortはID/)
                                With Gm(num.Geometry)
                                    .id = id
                                    InIdx(id).Gm = num.Geometry
                                    ' The type and these common fields are copied unchanged; only
                                    ' the fields handled below are offset.
                                    .iType = Gm(cst).iType
                                    .pid = Gm(cst).pid
                                    .dv = Gm(cst).dv
                                    .x = Gm(cst).x
                                    .y = Gm(cst).y
                                    .z = Gm(cst).z

                                    Select Case .iType
                                        ' These types reference other entities by ID. A copy row
                                        ' of type 1 is rejected for them, and the inner Select
                                        ' checks which copy-row type each subgroup needs.
                                        Case 0 To 9,
                                            19,
                                            20 To 25,
                                            40 To 48,
                                            56,
                                            60 To 66,
                                            140 To 145
                                            ' The error message reports the row's range st..en,
                                            ' which may already have been widened by an earlier
                                            ' set.
                                            If CopyLi(acc).iType = 1 Then
                                                Return fName & "データのコピー中にエラーが発生しました。" & vbLf _
                                                & "コピーID:" & st & "～" & en & "のID" & k & "は座標値で入力されています。"
                                            End If

                                            Select Case .iType
                                                Case 3,
                                                    5 To 8,
                                                    46,
                                                    66,
                                                    140 To 145
                                                    ' Types in this subgroup need a copy row of type 2.
                                                    If CopyLi(acc).iType <> 2 Then
                                                        Return fName & "データのコピー中にエラーが発生しました。" & vbLf _
                                                        & "コピーID:" & st & "～" & en & "のID" & k & "はポイントIDとライン、カーブ及びサークルIDで入力されています。"
                                                    End If
                                                Case 9,
                                                    47,
                                                    48
                                                    ' Types 9, 47 and 48 need a copy row of type 3.
                                                    If CopyLi(acc).iType <> 3 Then
                                                        Return fName & "データのコピー中にエラーが発生しました。" & vbLf _
                                                        & "コピーID:" & st & "～" & en & "のID" & k & "はライン、カーブ及びサークルIDで入力されています。"
                                                    End If
                                                Case 13,
                                                    15 To 18,
                                                    56,
                                                    76
                                                    ' Type 56 reaches this case and needs a copy row of
                                                    ' type 4, which also satisfies the coordinate check
                                                    ' further down.
                                                    If CopyLi(acc).iType <> 4 Then
                                                        Return fName & "データのコピー中にエラーが発生しました。" & vbLf _
                                                        & "コピーID:" & st & "～" & en & "のID" & k & "は座標値とサークルIDで入力されています。"
                                                    End If
                                                Case Else
                                                    ' Any other type in the outer group needs a copy row
                                                    ' of type 0.
                                                    If CopyLi(acc).iType <> 0 Then
                                                        Return fName & "データのコピー中にエラーが発生しました。" & vbLf _
                                                            & "コピーID:" & st & "～" & en & "のID" & k & "はポイントIDで入力されています。"
                                                    End If
                                            End Select

                                            'p1,p2,p3
                                            If .iType <= 46 OrElse
                                                (.iType >= 62 AndAlso .iType <= 66) OrElse
                                                (.iType >= 140 AndAlso .iType <= 145) Then
                                                ' A zero reference is treated as unset and stays
                                                ' zero. Example: p1=4, incb(j)=10 and m=2 give 24.
                                                If Gm(cst).p1 Then .p1 = Gm(cst).p1 + incb(j) * m
                                                If Gm(cst).p2 Then .p2 = Gm(cst).p2 + incb(j) * m
                                                If Gm(cst).p3 Then .p3 = Gm(cst).p3 + incb(j) * m
                                            End If
                                            '中心基点
                                            If .iType >= 60 AndAlso .iType <= 61 Then
                                                ' Shifts the spline base-point references by
                                                ' magnitude and keeps their sign. Example: -7 with
                                                ' incb(j)=10 and m=1 gives -17.
                                                Dim sPoi(Gm(cst).sPoi.Length - 1) As Integer
                                                For pp = 0 To Gm(cst).sPoi.Length - 1
                                                    sPoi(pp) = (Gm(cst).sPoi(pp) / Math.Abs(Gm(cst).sPoi(pp))) * (Math.Abs(Gm(cst).sPoi(pp)) + incb(j) * m)
                                                Next pp
                                                .sPoi = sPoi
                                            End If
                                    End Select

                                    '中点[Max]
                                    Select Case .iType
                                        ' Coordinate-based types: the copy row must be of type 1
                                        ' or 4.
                                        Case 10 To 18,
                                            30 To 35,
                                            50 To 56,
                                            72 To 76,
                                            150 To 155
                                            If CopyLi(acc).iType <> 1 AndAlso CopyLi(acc).iType <> 4 Then
                                                Return fName & "データのコピー中にエラーが発生しました。" & vbLf _
                                                    & "コピーID:" & st & "～" & en & "のID:" & k.ToString & "はIDで入力されています。"
                                            End If

                                            Select Case .iType
                                                Case 10 To 18,
                                                    30 To 35,
                                                    50 To 55,
                                                    56,
                                                    72 To 76,
                                                    150 To 155
                                                    ' Translates the first point. Example: c1=(1,2,3),
                                                    ' x(j)=10, y(j)=0, z(j)=0 and m=2 give (21,2,3).
                                                    PosiO(0) = Gm(cst).c1(0) + x(j) * m
                                                    PosiO(1) = Gm(cst).c1(1) + y(j) * m
                                                    PosiO(2) = Gm(cst).c1(2) + z(j) * m
                                                    .c1 = PosiO
                                            End Select

                                            Select Case .iType
                                                Case 10,
                                                    16,
                                                    17,
                                                    30 To 35,
                                                    50 To 52,
                                                    55,
                                                    73 To 76
                                                    ' Only this subset has a second coordinate point,
                                                    ' which is shifted by the same offset.
                                                    PosiI(0) = Gm(cst).c2(0) + x(j) * m
                                                    PosiI(1) = Gm(cst).c2(1) + y(j) * m
                                                    PosiI(2) = Gm(cst).c2(2) + z(j) * m
                                                    .c2 = PosiI
                                            End Select

                                            Select Case .iType
                                                Case 30 To 31,
                                                    50,
                                                    73
                                                    ' Types 30, 31, 50 and 73 also carry a third point.
                                                    PosiS(0) = Gm(cst).c3(0) + x(j) * m
                                                    PosiS(1) = Gm(cst).c3(1) + y(j) * m
                                                    PosiS(2) = Gm(cst).c3(2) + z(j) * m
                                                    .c3 = PosiS
                                            End Select
                                    End Select

                                    '方向ベクトル・傾き角度
                                    If .iType = 3 OrElse
                                        (.iType >= 5 AndAlso .iType <= 9) OrElse
                                        .iType = 13 OrElse
                                        (.iType >= 15 AndAlso .iType <= 19) OrElse
                                        (.iType >= 46 AndAlso .iType <= 49) OrElse
                                        .iType = 56 OrElse .iType = 66 OrElse .iType = 76 OrElse
                                        (.iType >= 140 AndAlso .iType <= 155) Then
                                        ' Non-zero direction or angle values move by incc(j) times
                                        ' m; zero values are left unset.
                                        If Gm(cst).t1 Then .t1 = Gm(cst).t1 + incc(j) * m
                                        If Gm(cst).t2 Then .t2 = Gm(cst).t2 + incc(j) * m
                                    End If
                                    'スプライン通過点
                                    If .iType >= 70 AndAlso .iType <= 71 Then
                                        ' All three pass-point arrays are sized from sPox, and
                                        ' each point is shifted by the set's offset times m.
                                        Dim sPox(Gm(cst).sPox.Length - 1) As Double
                                        Dim sPoy(Gm(cst).sPox.Length - 1) As Double
                                        Dim sPoz(Gm(cst).sPox.Length - 1) As Double

                                        For pp = 0 To Gm(cst).sPox.Length - 1
                                            sPox(pp) = Gm(cst).sPox(pp) + x(j) * m
                                            sPoy(pp) = Gm(cst).sPoy(pp) + y(j) * m
                                            sPoz(pp) = Gm(cst).sPoz(pp) + z(j) * m
                                        Next pp
                                        .sPox = sPox
                                        .sPoy = sPoy
                                        .sPoz = sPoz
                                    End If

                                    ' Dimensions such as radius, diameter, length, angle, height
                                    ' and factor are copied unchanged, and only those used by the
                                    ' record's type are copied.
                                    Select Case .iType
                                        Case 22, 32, 44, 45, 47, 48, 54, 55, 57, 58
                                            .Rad = Gm(cst).Rad
                                        Case 43, 53
                                            .Dia = Gm(cst).Dia
                                        Case 4, 5, 14, 15
                                            .Leng = Gm(cst).Leng
                                            .Ang = Gm(cst).Ang
                                        Case 23, 24, 33, 34
                                            .Ang = Gm(cst).Ang
                                        Case 1 To 3, 11 To 13, 25, 35
                                            .Leng = Gm(cst).Leng
                                        Case 62, 72
                                            .Rad = Gm(cst).Rad
                                            .RadE = Gm(cst).RadE
                                            .DradL = Gm(cst).DradL
                                        Case 64, 74
                                            .Ang = Gm(cst).Ang
                                            .Hei = Gm(cst).Hei
                                        Case 66, 76
                                            .Fact = Gm(cst).Fact
                                        Case 143, 153
                                            .Rad = Gm(cst).Rad
                                        Case 144, 154
                                            .Leng = Gm(cst).Leng
                                            .Leng2 = Gm(cst).Leng2
                                    End Select

                                    '各種複合カーブ矩形
                                    Select Case .iType
                                        ' The composite-curve fields are copied as they are; sVe2
                                        ' is copied only for types 65 and 75.
                                        Case 62, 64, 65, 72, 74, 75
                                            .sVe1 = Gm(cst).sVe1

                                            Select Case .iType
                                                Case 65, 75
                                                    .sVe2 = Gm(cst).sVe2
                                            End Select
                                    End Select

                                End With
                            Next k
                        Next m
                    Next j
                End With
            Next acc

            Return ""

        Catch ex As Exception
            ' Names the category when the failure happened after a record's type was read;
            ' otherwise a generic message is used.
            If fName.Length <> 0 Then
                Return "｢" & fName & "｣データのコピー中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
            Else
                Return "ライン、カーブ、サークル又はスプラインデータのコピー中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
            End If
        End Try

    End Function

End Module
