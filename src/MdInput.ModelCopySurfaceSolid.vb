' Replicates geometry records that are already loaded by repeating a source ID range with integer
' ID increments. Each copy is appended to Gm and registered in InIdx. All three functions follow
' one pattern. For each copy record, each increment set Ij and each repetition mj from 1 to n(Ij),
' every occupied ID Ik in the range yields the new ID Ik + inc(Ij)*mj. The IDs the copy refers to,
' or its coordinates, are then shifted by the matching per-set increment times mj. The functions
' read and grow the shared num.Geometry counter and the InIdx and Gm tables, so the source shapes
' must already be present. Each function returns an empty string when finished. At the first
' duplicate ID, mismatched input type or exception it returns a message instead, and copies
' already appended stay in place.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread.Model
Imports FarPoint.Win.Spread
Imports FarPoint.Win.SpreadSheet
Imports GrapeCity.Documents.Excel
Imports System.Math

Partial Module MdInput
    ' Gm().iType codes of the surface (GetFileSurface), edit-surface (GetFileEditSurface) and
    ' solid (GetFileSolid) readers
    Enum SGTYP
        ''' <summary>
        ''' ModelCopySolid selects codes 130–136 and ModelCopyEditSurface selects 160–177 as ranges,
        ''' so a new code placed inside those bounds enters their copy branches; ModelCopySurface
        ''' lists each of its codes explicitly.
        ''' </summary>
        BSURFACE = 80
        POINT = 81
        CIRCLE = 82
        PLANE_BOUND = 91
        EXTRACT_SURFACES = 92
        THICK = 93
        ARC = 101
        LINE = 102
        CONIC_PC = 103
        CONIC_MS = 104
        SWEEP = 105
        RECTANGLE_FOUR_POINT = 106
        SPHERE_LINE = 107
        SPHERE_POINT = 108
        RECTANGLE_THREE_POINT = 126
        BODY_BOX = 130
        BODY_BOX_BY_LINE = 131
        REV = 132
        CONE = 135
        EXT = 136
        EE_UNIT_BOX = 160
        EE_CURVES = 161
        EE_UNIT_BOX_BY_LOC = 162
        EE_UNIT_CYINDER = 163
        EE_UNIT_CONE = 164
        EE_UNIT_DOME = 165
        EE_T_BOX = 166
        EE_SWEPT_BLEND = 167
        EE_EXTRUDE = 176
        EE_SWEEP = 177
    End Enum

    ''' <summary>
    ''' Copies surface records described by CopySu. ID-list shapes get their lid entries shifted by
    ''' incP, incL or incS, and coordinate-defined shapes get c1–c4 moved by (x, y, z).
    ''' CopySu(lc).iType must match the input kind of each source shape: 0 for point IDs, 1 for
    ''' coordinates, 2 for curve IDs, 3 for surface IDs, 4 for sweeps.
    ''' </summary>
    Function ModelCopySurface() As String

        Try

            ' Copy records are read from index 1 to num.CopySu; with a count of zero the loop does
            ' not run and nothing is copied.
            For lc = 1 To num.CopySu
                With CopySu(lc)
                    Dim Int1() As Integer
                    Dim Int2() As Integer
                    Dim Int3() As Integer
                    Dim Int4() As Integer
                    Dim Dbl1() As Double
                    Dim Dbl2() As Double
                    Dim Dbl3() As Double

                    Dim ii As Integer
                    ' ia stays at the first source ID for every increment set; ib equals the last
                    ' source ID only while the first set runs.
                    Dim ia As Integer = .idf
                    Dim ib As Integer = .idl

                    ' These are per-set arrays indexed by Ij: inc moves the record's own ID, incP,
                    ' incL and incS move referenced point, curve and surface IDs, and x, y, z move
                    ' coordinates, so wherever they are read they must be at least as long as n.
                    Int1 = .inc
                    Int2 = .incP
                    Int3 = .incL
                    Int4 = .incS
                    Dbl1 = .x
                    Dbl2 = .y
                    Dbl3 = .z
                    For Ij = 0 To .n.Length - 1 ' 増分ループカウンタの最小値
                        ' From the second set on, the upper bound becomes ii, the last ID created
                        ' so far, so each later set copies the originals plus every copy from
                        ' earlier sets. Example: idf=1, idl=3, inc(0)=10, n(0)=2 creates 11–13 and
                        ' 21–23; set 1 then scans 1..23 and copies the nine occupied IDs, skipping
                        ' the empty 4..10 and 14..20.
                        If Ij <> 0 Then ib = ii
                        ' mj multiplies every increment, so the k-th copy is offset k times from
                        ' the source rather than from the previous copy.
                        For mj = 1 To .n(Ij) ' 増分ループカウンタの最大値
                            For Ik = ia To ib ' コピーID範囲
                                ' IDs in the range without a geometry entry are skipped, so gaps
                                ' in the source range are allowed.
                                If InIdx(Ik).Gm <> 0 Then
                                    ' Example: Ik=5, inc(Ij)=100, mj=3 gives the new ID 305.
                                    ii = Ik + Int1(Ij) * mj
                                    ' A copy may never land on an occupied ID, including one
                                    ' created earlier in this same run; the first collision ends
                                    ' the function with a message asking the user to check the
                                    ' increment.
                                    If InIdx(ii).Gm <> 0 Then
                                        Return "サーフェイスデータのコピーID:" + Ik.ToString +
                                            "が既存ID:" + ii.ToString + "データと重複しました。" + vbLf +
                                            "最初のID:" + .idf.ToString + "と最後のID:" + .idl.ToString + "の形状の繰り返しデータの増分値をチェックして下さい。"
                                    End If
                                    ' Fresh coordinate arrays are made for each copy, so no two
                                    ' copies share the arrays assigned to c1–c4.
                                    Dim c1(2) As Double
                                    Dim c2(2) As Double
                                    Dim c3(2) As Double
                                    Dim c4(2) As Double
                                    Dim bb As Integer
                                    ' The copy is appended after the current last entry, and
                                    ' InIdx(ii) is pointed at it so that later duplicate checks
                                    ' and lookups find it.
                                    num.Geometry += 1
                                    ' bb is the Gm position of the source shape; every value
                                    ' copied below is read from there.
                                    bb = InIdx(Ik).Gm
                                    With Gm(num.Geometry)
                                        .id = ii
                                        InIdx(ii).Gm = num.Geometry
                                        .iType = Gm(bb).iType
                                        .Type = Gm(bb).Type
                                        .pid = Gm(bb).pid
                                        .nId = Gm(bb).nId

                                        Select Case .iType
                                            ' These types hold their inputs as an ID list in lid,
                                            ' so the copy receives a renumbered list instead of
                                            ' moved coordinates.
                                            Case SGTYP.BSURFACE, SGTYP.POINT, SGTYP.EXTRACT_SURFACES, SGTYP.THICK, SGTYP.LINE, SGTYP.ARC,
                                                 SGTYP.CIRCLE, SGTYP.CONIC_PC, SGTYP.CONIC_MS, SGTYP.RECTANGLE_FOUR_POINT
                                                ' Each shape kind must be copied with the matching
                                                ' CopySu input type; a mismatch returns a message
                                                ' naming the range and the source ID.
                                                Select Case .iType
                                                    Case SGTYP.POINT, SGTYP.RECTANGLE_FOUR_POINT
                                                        If CopySu(lc).iType <> 0 Then
                                                            Return _
                                                                "サーフェイスデータのコピー中にエラーが発生しました。" + vbLf +
                                                                "コピーID:" + ia.ToString + "～" + ib.ToString + "のID" + Ik.ToString +
                                                                "はポイントIDで入力されています。"
                                                        End If
                                                    Case SGTYP.BSURFACE, SGTYP.LINE, SGTYP.ARC, SGTYP.CIRCLE, SGTYP.CONIC_PC, SGTYP.CONIC_MS
                                                        If CopySu(lc).iType <> 2 Then
                                                            Return _
                                                                "サーフェイスデータのコピー中にエラーが発生しました。" + vbLf +
                                                                "コピーID:" + ia.ToString + "～" + ib.ToString + "のID" + Ik.ToString +
                                                                "はカーブIDで入力されています。"
                                                        End If
                                                    Case SGTYP.EXTRACT_SURFACES, SGTYP.THICK
                                                        If CopySu(lc).iType <> 3 Then
                                                            Return _
                                                                "サーフェイスデータのコピー中にエラーが発生しました。" + vbLf +
                                                                "コピーID:" + ia.ToString + "～" + ib.ToString + "のID" + Ik.ToString +
                                                                "はサーフェイスIDで入力されています。"
                                                        End If
                                                    Case Else
                                                        Return "サーフェイスデータのコピー中にプログラムエラーが発生しました。システム管理者に相談して下さい。"
                                                End Select

                                                ' The shifted IDs go into a newly sized array, so
                                                ' the source's lid is left untouched.
                                                Dim Int5(Gm(bb).lid.Length - 1) As Integer
                                                Select Case .iType
                                                    Case SGTYP.POINT, SGTYP.RECTANGLE_FOUR_POINT
                                                        For hg = 0 To Gm(bb).lid.Length - 1
                                                            ' The sign of each ID is kept and only its magnitude
                                                            ' grows, because lid/Abs(lid) is ±1; VB's / yields a
                                                            ' Double here, which is converted back to Integer on
                                                            ' assignment. Example: lid=-12, incP=5, mj=2 gives
                                                            ' -(12+10) = -22, while 12 gives 22.
                                                            Int5(hg) = Gm(bb).lid(hg) / Abs(Gm(bb).lid(hg)) * (Abs(Gm(bb).lid(hg)) + Int2(Ij) * mj)
                                                        Next
                                                    Case SGTYP.BSURFACE, SGTYP.LINE, SGTYP.ARC, SGTYP.CIRCLE, SGTYP.CONIC_PC, SGTYP.CONIC_MS
                                                        For il = 0 To Gm(bb).lid.Length - 1
                                                            ' Curve-based shapes shift their listed IDs by the
                                                            ' curve increment incL.
                                                            Int5(il) = Gm(bb).lid(il) / Abs(Gm(bb).lid(il)) * (Abs(Gm(bb).lid(il)) + Int3(Ij) * mj)
                                                        Next
                                                    Case SGTYP.EXTRACT_SURFACES, SGTYP.THICK
                                                        For im = 0 To Gm(bb).lid.Length - 1
                                                            ' EXTRACT_SURFACES and THICK shift their listed IDs
                                                            ' by the surface increment incS.
                                                            Int5(im) = Gm(bb).lid(im) / Abs(Gm(bb).lid(im)) * (Abs(Gm(bb).lid(im)) + Int4(Ij) * mj)
                                                        Next
                                                End Select
                                                .lid = Int5
                                                .nId = Gm(bb).nId
                                        End Select

                                        Select Case .iType
                                            Case SGTYP.SWEEP
                                                ' Sweeps accept only CopySu input type 4; type 1 and
                                                ' every other value return an error.
                                                Select Case CopySu(lc).iType
                                                    Case 1
                                                        Return _
                                                            "サーフェイスデータのコピー中にエラーが発生しました。" + vbLf +
                                                            "コピーID:" + ia.ToString + "～" + ib.ToString + "のID" + Ik.ToString +
                                                            "は座標値で入力されています。"
                                                    Case 4
                                                    Case Else
                                                        Return _
                                                            "サーフェイスデータのコピー中にエラーが発生しました。" + vbLf +
                                                            "コピーID:" + ia.ToString + "～" + ib.ToString + "のID" + Ik.ToString +
                                                            "はスイープのカーブID以外で入力されています。"
                                                End Select

                                                Dim Int5(Gm(bb).lid.Length - 1) As Integer
                                                ' Both lid and lid2 are shifted by incL with the
                                                ' same sign-keeping formula; e.g. lid2=-4, incL=10,
                                                ' mj=1 gives -14.
                                                For hg = 0 To Gm(bb).lid.Length - 1
                                                    Int5(hg) = Gm(bb).lid(hg) / Abs(Gm(bb).lid(hg)) * (Abs(Gm(bb).lid(hg)) + Int3(Ij) * mj)
                                                Next
                                                .lid = Int5
                                                .nId = Gm(bb).nId

                                                Dim Int6(Gm(bb).lid2.Length - 1) As Integer
                                                For hk = 0 To Gm(bb).lid2.Length - 1
                                                    Int6(hk) = Gm(bb).lid2(hk) / Abs(Gm(bb).lid2(hk)) * (Abs(Gm(bb).lid2(hk)) + Int3(Ij) * mj)
                                                Next
                                                .lid2 = Int6
                                                .nId2 = Gm(bb).nId2
                                        End Select

                                        Select Case .iType
                                            ' Coordinate-defined shapes require input type 1 and
                                            ' are moved in space rather than renumbered.
                                            Case SGTYP.PLANE_BOUND, SGTYP.SPHERE_LINE, SGTYP.SPHERE_POINT, SGTYP.RECTANGLE_THREE_POINT
                                                If CopySu(lc).iType <> 1 Then
                                                    Return _
                                                        "サーフェイスデータのコピー中にエラーが発生しました。" + vbLf +
                                                        "コピーID:" + ia.ToString + "～" + ib.ToString + "のID:" + Ik.ToString + "はIDで入力されています。"
                                                End If

                                                Select Case .iType
                                                    Case SGTYP.PLANE_BOUND, SGTYP.SPHERE_LINE, SGTYP.SPHERE_POINT, SGTYP.RECTANGLE_THREE_POINT
                                                        ' All three points get the same displacement, (x, y,
                                                        ' z)(Ij) times mj. Example: c1=(0,0,0), x=5, y=0,
                                                        ' z=2, mj=3 gives (15,0,6).
                                                        c1(0) = Gm(bb).c1(0) + Dbl1(Ij) * mj
                                                        c1(1) = Gm(bb).c1(1) + Dbl2(Ij) * mj
                                                        c1(2) = Gm(bb).c1(2) + Dbl3(Ij) * mj
                                                        .c1 = c1
                                                        c2(0) = Gm(bb).c2(0) + Dbl1(Ij) * mj
                                                        c2(1) = Gm(bb).c2(1) + Dbl2(Ij) * mj
                                                        c2(2) = Gm(bb).c2(2) + Dbl3(Ij) * mj
                                                        .c2 = c2
                                                        c3(0) = Gm(bb).c3(0) + Dbl1(Ij) * mj
                                                        c3(1) = Gm(bb).c3(1) + Dbl2(Ij) * mj
                                                        c3(2) = Gm(bb).c3(2) + Dbl3(Ij) * mj
                                                        .c3 = c3
                                                End Select

                                                Select Case .iType
                                                    Case SGTYP.PLANE_BOUND, SGTYP.SPHERE_LINE, SGTYP.SPHERE_POINT
                                                        ' A fourth point is shifted for both sphere types,
                                                        ' and for PLANE_BOUND only when nId is 4; other
                                                        ' planes get no c4 assignment here.
                                                        If .iType = SGTYP.SPHERE_LINE OrElse .iType = SGTYP.SPHERE_POINT OrElse _
                                                            (.iType = SGTYP.PLANE_BOUND AndAlso .nId = 4) Then
                                                            c4(0) = Gm(bb).c4(0) + Dbl1(Ij) * mj
                                                            c4(1) = Gm(bb).c4(1) + Dbl2(Ij) * mj
                                                            c4(2) = Gm(bb).c4(2) + Dbl3(Ij) * mj
                                                            .c4 = c4
                                                        End If
                                                End Select
                                        End Select

                                        ' Dvs is taken over for every surface type handled here
                                        ' except EXTRACT_SURFACES and THICK.
                                        Select Case .iType
                                            Case SGTYP.BSURFACE, SGTYP.POINT, SGTYP.LINE, SGTYP.ARC, SGTYP.CIRCLE, SGTYP.CONIC_PC,
                                                 SGTYP.CONIC_MS, SGTYP.SWEEP, SGTYP.RECTANGLE_FOUR_POINT, SGTYP.SPHERE_LINE, SGTYP.SPHERE_POINT,
                                                 SGTYP.PLANE_BOUND, SGTYP.RECTANGLE_THREE_POINT
                                                .Dvs = Gm(bb).Dvs
                                        End Select

                                            Select Case .iType
                                                Case SGTYP.CONIC_PC, SGTYP.CONIC_MS
                                                    ' Conic copies take c1–c4 unchanged from the source,
                                                    ' so they are renumbered through lid but not moved.
                                                    .Ang = Gm(bb).Ang
                                                    .iRota = Gm(bb).iRota
                                                    .c1 = Gm(bb).c1
                                                    .c2 = Gm(bb).c2
                                                    .c3 = Gm(bb).c3
                                                    .c4 = Gm(bb).c4
                                                Case SGTYP.RECTANGLE_FOUR_POINT, SGTYP.RECTANGLE_THREE_POINT
                                                    ' Rectangles keep the source dimensions; only their
                                                    ' point IDs or corner coordinates change.
                                                    .Width = Gm(bb).Width
                                                    .Hei = Gm(bb).Hei
                                                Case SGTYP.SPHERE_LINE
                                                    .Rad = Gm(bb).Rad
                                                    .RadT = Gm(bb).RadT
                                                    .iRota = Gm(bb).iRota
                                                Case SGTYP.SPHERE_POINT
                                                    .Rad = Gm(bb).Rad
                                                    .iRota = Gm(bb).iRota
                                                Case SGTYP.SWEEP
                                            End Select

                                    End With
                                End If
                            Next
                        Next
                    Next
                End With
            Next

        Catch ex As Exception
            ' A runtime error, such as an index outside an array, is returned as text with its
            ' message and stack trace instead of being thrown; entries appended before it remain
            ' in Gm.
            Return _
                "｢サーフェイス｣データのコピー中に予期しないエラーが発生しました。" + vbLf _
                + ex.Message + vbLf _
                + ex.StackTrace
        End Try
        ' Reached only after every copy record was processed without a duplicate or type mismatch.
        Return ""
    End Function

    ''' <summary>
    ''' Copies edit-surface records from CopyEsu with the same ID-range and repetition scheme as
    ''' ModelCopySurface. Every copy takes the source's dv, x, y and z unchanged. p1 and the curve
    ''' lists are renumbered by incS, incS2, incP or incL, and c1 and c2 move by the copy record's
    ''' x, y, z increments.
    ''' </summary>
    Function ModelCopyEditSurface() As String

        Try

            For lc = 1 To num.CopyEsu
                With CopyEsu(lc)
                    Dim Dbl1() As Double
                    Dim Dbl2() As Double
                    Dim Dbl3() As Double
                    Dim Int1() As Integer
                    Dim Int2() As Integer
                    Dim Int3() As Integer
                    Dim Int4() As Integer
                    Dim Int5() As Integer

                    Dim ii As Integer
                    Dim ia As Integer = .idf
                    Dim ib As Integer = .idl

                    Int1 = .inc
                    Int2 = .incP
                    Int3 = .incL
                    Int4 = .incS
                    ' incS2 is read only for the p2 of EE_UNIT_BOX.
                    Int5 = .incS2
                    Dbl1 = .x
                    Dbl2 = .y
                    Dbl3 = .z
                    For Ij = 0 To .n.Length - 1 ' 増分ループカウンタの最小値
                        ' As in ModelCopySurface, after the first set the upper bound becomes the
                        ' last ID created, so later sets also copy earlier copies.
                        If Ij <> 0 Then ib = ii
                        For mj = 1 To .n(Ij) ' 増分ループカウンタの最大値
                            For Ik = ia To ib ' コピーID範囲
                                If InIdx(Ik).Gm <> 0 Then
                                    ii = Ik + Int1(Ij) * mj
                                    ' A collision with any occupied ID, including one created in
                                    ' this run, stops the function with a message.
                                    If InIdx(ii).Gm <> 0 Then
                                        Return "サーフェイス編集データのコピーID:" + Ik.ToString +
                                            "が既存ID:" + ii.ToString + "データと重複しました。" + vbLf +
                                            "最初のID:" + .idf.ToString + "と最後のID:" + .idl.ToString + "の形状の繰り返しデータの増分値をチェックして下さい。"
                                    End If
                                    Dim c1(2) As Double
                                    Dim c2(2) As Double
                                    Dim bb As Integer
                                    ' The copy is appended after the current last Gm entry, and
                                    ' InIdx(ii) is linked to it.
                                    num.Geometry += 1
                                    bb = InIdx(Ik).Gm
                                    With Gm(num.Geometry)
                                        .id = ii
                                        InIdx(ii).Gm = num.Geometry
                                        .iType = Gm(bb).iType
                                        .pid = Gm(bb).pid
                                        ' These four fields are taken over unshifted for every
                                        ' edit type, inside or outside the 160–177 range.
                                        .dv = Gm(bb).dv
                                        .x = Gm(bb).x
                                        .y = Gm(bb).y
                                        .z = Gm(bb).z

                                        Select Case .iType
                                            ' The range also admits codes 168–175, which match no
                                            ' inner case and receive only the p1 shift.
                                            Case SGTYP.EE_UNIT_BOX To SGTYP.EE_SWEEP
                                                Select Case .iType
                                                    ' Required CopyEsu input types: EE_UNIT_BOX 0,
                                                    ' EE_CURVES 1, EE_UNIT_BOX_BY_LOC and EE_EXTRUDE 4,
                                                    ' EE_T_BOX 2, EE_SWEPT_BLEND 3, EE_SWEEP 5;
                                                    ' EE_UNIT_CYINDER, EE_UNIT_CONE and EE_UNIT_DOME
                                                    ' pass with any type.
                                                    Case SGTYP.EE_UNIT_BOX
                                                        If CopyEsu(lc).iType <> 0 Then
                                                            Return "サーフェイス編集データのコピー中にエラーが発生しました。" + vbLf +
                                                            "コピーID:" + ia.ToString + "～" + ib.ToString + "のID" + Ik.ToString + "はサーフェイIDで入力されています。"
                                                        End If
                                                    Case SGTYP.EE_CURVES
                                                        If CopyEsu(lc).iType <> 1 Then
                                                            Return "サーフェイス編集データのコピー中にエラーが発生しました。" + vbLf +
                                                            "コピーID:" + ia.ToString + "～" + ib.ToString + "のID" + Ik.ToString + "はサーフェイIDとカーブIDで入力されています。"
                                                        End If
                                                    Case SGTYP.EE_UNIT_BOX_BY_LOC, SGTYP.EE_EXTRUDE
                                                        If CopyEsu(lc).iType <> 4 Then
                                                            Return "サーフェイス編集データのコピー中にエラーが発生しました。" + vbLf +
                                                            "コピーID:" + ia.ToString + "～" + ib.ToString + "のID" + Ik.ToString + "はサーフェイIDと座標値で入力されています。"
                                                        End If
                                                    Case SGTYP.EE_T_BOX
                                                        If CopyEsu(lc).iType <> 2 Then
                                                            Return "サーフェイス編集データのコピー中にエラーが発生しました。" + vbLf +
                                                            "コピーID:" + ia.ToString + "～" + ib.ToString + "のID" + Ik.ToString + "はサーフェイIDとポイントIDで入力されています。"
                                                        End If
                                                    Case SGTYP.EE_SWEPT_BLEND
                                                        If CopyEsu(lc).iType <> 3 Then
                                                            Return "サーフェイス編集データのコピー中にエラーが発生しました。" + vbLf +
                                                            "コピーID:" + ia.ToString + "～" + ib.ToString + "のID" + Ik.ToString + "はサーフェイID、ポイントIDとカーブIDで入力されています。"
                                                        End If
                                                    Case SGTYP.EE_SWEEP
                                                        If CopyEsu(lc).iType <> 5 Then
                                                            Return "サーフェイス編集データのコピー中にエラーが発生しました。" + vbLf +
                                                            "コピーID:" + ia.ToString + "～" + ib.ToString + "のID" + Ik.ToString + "はサーフェイID、座標値とカープIDで入力されています。"
                                                        End If
                                                    Case SGTYP.EE_UNIT_CYINDER
                                                    Case SGTYP.EE_UNIT_CONE
                                                    Case SGTYP.EE_UNIT_DOME
                                                End Select

                                                ' A non-zero p1 is shifted by incS for every type in
                                                ' the range; a zero p1 is neither shifted nor
                                                ' assigned.
                                                If Gm(bb).p1 <> 0 Then .p1 = Gm(bb).p1 + Int4(Ij) * mj
                                                Select Case .iType
                                                    Case SGTYP.EE_UNIT_BOX
                                                        ' Unlike the other p fields, this p2 is shifted even
                                                        ' when it is zero. Example: p2=0, incS2=3, mj=2
                                                        ' gives 6.
                                                        .p2 = Gm(bb).p2 + Int5(Ij) * mj
                                                    Case SGTYP.EE_CURVES
                                                        If CopyEsu(lc).iType <> 1 Then
                                                            Return "サーフェイス編集データのコピー中にエラーが発生しました。" + vbLf +
                                                              "コピーID:" + ia.ToString + "～" + ib.ToString + "のID" + Ik.ToString + "はサーフェイスIDとカーブIDで入力されています。"
                                                        End If
                                                        If .iType = SGTYP.EE_CURVES Then
                                                            ' Curve edits get new lists: lid shifted by incS and
                                                            ' lid2 by incL, each keeping the ID's sign. Example:
                                                            ' lid=-7, incS=2, mj=1 gives -9.
                                                            Dim Int6(Gm(bb).lid.Length - 1) As Integer
                                                            For ol = 0 To Gm(bb).lid.Length - 1
                                                                Int6(ol) = Gm(bb).lid(ol) / Abs(Gm(bb).lid(ol)) * (Abs(Gm(bb).lid(ol)) + Int4(Ij) * mj)
                                                            Next
                                                            .nId = Gm(bb).nId
                                                            .lid = Int6
                                                        End If
                                                        If .iType = SGTYP.EE_CURVES Then
                                                            Dim Int7(Gm(bb).lid2.Length - 1) As Integer
                                                            For ny = 0 To Gm(bb).lid2.Length - 1
                                                                Int7(ny) = Gm(bb).lid2(ny) / Abs(Gm(bb).lid2(ny)) * (Abs(Gm(bb).lid2(ny)) + Int3(Ij) * mj)
                                                            Next
                                                            .nId2 = Gm(bb).nId2
                                                            .lid2 = Int7
                                                        End If
                                                    Case SGTYP.EE_T_BOX
                                                        ' EE_T_BOX shifts both p2 and p3 by the point
                                                        ' increment, each only when non-zero.
                                                        If Gm(bb).p2 <> 0 Then .p2 = Gm(bb).p2 + Int2(Ij) * mj
                                                        If Gm(bb).p3 <> 0 Then .p3 = Gm(bb).p3 + Int2(Ij) * mj
                                                    Case SGTYP.EE_SWEPT_BLEND
                                                        ' EE_SWEPT_BLEND shifts p2 by incP and p3 by incL,
                                                        ' each only when non-zero.
                                                        If Gm(bb).p2 <> 0 Then .p2 = Gm(bb).p2 + Int2(Ij) * mj
                                                        If Gm(bb).p3 <> 0 Then .p3 = Gm(bb).p3 + Int3(Ij) * mj
                                                    Case SGTYP.EE_SWEEP
                                                        If Gm(bb).p3 <> 0 Then .p3 = Gm(bb).p3 + Int3(Ij) * mj
                                                End Select
                                        End Select

                                        Select Case .iType
                                            Case SGTYP.EE_UNIT_BOX_BY_LOC, SGTYP.EE_EXTRUDE, SGTYP.EE_SWEEP
                                                ' This test admits 4 or 5; the per-type checks above
                                                ' have already narrowed it to 4 for
                                                ' EE_UNIT_BOX_BY_LOC and EE_EXTRUDE and to 5 for
                                                ' EE_SWEEP.
                                                If CopyEsu(lc).iType <> 4 AndAlso CopyEsu(lc).iType <> 5 Then
                                                    Return "サーフェイス編集データのコピー中にエラーが発生しました。" + vbLf +
                                                          "コピーID:" + ia.ToString + "～" + ib.ToString + "のID:" + Ik.ToString + "はIDで入力されています。"
                                                End If

                                                Select Case .iType
                                                    Case SGTYP.EE_UNIT_BOX_BY_LOC, SGTYP.EE_EXTRUDE, SGTYP.EE_SWEEP
                                                        ' c1 moves by (x, y, z)(Ij)*mj. EE_EXTRUDE also
                                                        ' moves c2 by the same amount, so the vector from c1
                                                        ' to c2 is unchanged. Example: c1=(0,0,0),
                                                        ' c2=(0,0,10), z=5, mj=2 gives (0,0,10) and
                                                        ' (0,0,20).
                                                        c1(0) = Gm(bb).c1(0) + Dbl1(Ij) * mj
                                                        c1(1) = Gm(bb).c1(1) + Dbl2(Ij) * mj
                                                        c1(2) = Gm(bb).c1(2) + Dbl3(Ij) * mj
                                                        .c1 = c1
                                                End Select

                                                Select Case .iType
                                                    Case SGTYP.EE_EXTRUDE
                                                        c2(0) = Gm(bb).c2(0) + Dbl1(Ij) * mj
                                                        c2(1) = Gm(bb).c2(1) + Dbl2(Ij) * mj
                                                        c2(2) = Gm(bb).c2(2) + Dbl3(Ij) * mj
                                                        .c2 = c2
                                                End Select
                                        End Select


                                        Select Case .iType
                                            Case SGTYP.EE_UNIT_BOX, SGTYP.EE_CURVES, SGTYP.EE_UNIT_BOX_BY_LOC
                                                ' These values are copied without any shift;
                                                ' EE_UNIT_BOX_BY_LOC also keeps the source p2 as is,
                                                ' because only EE_UNIT_BOX shifts p2 above.
                                                .DradL = Gm(bb).DradL
                                                .t1 = Gm(bb).t1
                                                .t2 = Gm(bb).t2
                                                Select Case .iType
                                                    Case SGTYP.EE_UNIT_BOX_BY_LOC
                                                        .p2 = Gm(bb).p2
                                                End Select
                                        End Select

                                        Select Case .iType
                                            Case SGTYP.EE_CURVES
                                                ' EE_CURVES keeps the source sVe1 unchanged.
                                                .sVe1 = Gm(bb).sVe1
                                        End Select

                                    End With
                                End If
                            Next
                        Next
                    Next
                End With
            Next

        Catch ex As Exception
            ' Exceptions become a returned message with the stack trace; earlier copies stay
            ' appended.
            Return _
                "｢サーフェイス編集｣データのコピー中に予期しないエラーが発生しました。" + vbLf _
                + ex.Message + vbLf _
                + ex.StackTrace
        End Try
        ' Reached only when every edit copy record finished without an error.
        Return ""

    End Function

    ''' <summary>
    ''' Copies solid records from CopySo with the same ID-range and repetition scheme. Solids are
    ''' not renumbered through lid: t1 moves by incSu, t2 by incSo, and a CONE's sVe1 moves in x and
    ''' y. Entries whose type lies outside 130–136 receive only id, iType, Type and pid.
    ''' </summary>
    Function ModelCopySolid() As String

        Try

            For lc = 1 To num.CopySo
                With CopySo(lc)
                    Dim Int1() As Integer
                    Dim Int2() As Integer
                    Dim Int3() As Integer
                    Dim Dbl1() As Double
                    Dim Dbl2() As Double

                    Dim ii As Integer
                    Dim ia As Integer = .idf
                    Dim ib As Integer = .idl

                    ' Only x and y increments are read, so solid copies are never moved in z.
                    Int1 = .inc
                    Int2 = .incSu
                    Int3 = .incSo
                    Dbl1 = .x
                    Dbl2 = .y
                    For Ij = 0 To .n.Length - 1 ' 増分ループカウンタの最小値
                        ' After the first set the range extends to the last created ID, as in the
                        ' surface copies.
                        If Ij <> 0 Then ib = ii
                        For mj = 1 To .n(Ij) ' 増分ループカウンタの最大値
                            For Ik = ia To ib ' コピーID範囲
                                If InIdx(Ik).Gm <> 0 Then
                                    ii = Ik + Int1(Ij) * mj
                                    ' Any occupied target ID aborts the function with a message
                                    ' asking to check the increment.
                                    If InIdx(ii).Gm <> 0 Then
                                        Return "ソリッドデータのコピーID:" + Ik.ToString +
                                            "が既存ID:" + ii.ToString + "データと重複しました。" + vbLf +
                                            "最初のID:" + .idf.ToString + "と最後のID:" + .idl.ToString + "の形状の繰り返しデータの増分値をチェックして下さい。"
                                    End If
                                    Dim c1(2) As Double
                                    Dim bb As Integer
                                    ' The copy is appended after the last Gm entry and linked from
                                    ' InIdx(ii).
                                    num.Geometry += 1
                                    bb = InIdx(Ik).Gm
                                    With Gm(num.Geometry)
                                        .id = ii
                                        InIdx(ii).Gm = num.Geometry
                                        .iType = Gm(bb).iType
                                        .Type = Gm(bb).Type
                                        .pid = Gm(bb).pid

                                        Select Case .iType
                                            ' Inside 130–136 the codes 133 and 134 reach Case Else
                                            ' and return the program-error message.
                                            Case SGTYP.BODY_BOX To SGTYP.EXT
                                                Select Case .iType
                                                    ' BODY_BOX, BODY_BOX_BY_LINE, REV and EXT need
                                                    ' CopySo input type 0; CONE needs 1.
                                                    Case SGTYP.BODY_BOX, SGTYP.BODY_BOX_BY_LINE, SGTYP.REV, SGTYP.EXT
                                                        If CopySo(lc).iType <> 0 Then
                                                            Return _
                                                                "ソリッドデータのコピー中にエラーが発生しました。" + vbLf +
                                                                "コピーID:" + ia.ToString + "～" + ib.ToString + "のID" + Ik.ToString +
                                                                "はポイントIDで入力されています。"
                                                        End If
                                                    Case SGTYP.CONE
                                                        If CopySo(lc).iType <> 1 Then
                                                            Return _
                                                                "ソリッドデータのコピー中にエラーが発生しました。" + vbLf +
                                                                "コピーID:" + ia.ToString + "～" + ib.ToString + "のID" + Ik.ToString +
                                                                "はカーブIDで入力されています。"
                                                        End If
                                                    Case Else
                                                        Return "ソリッドデータのコピー中にプログラムエラーが発生しました。システム管理者に相談して下さい。"
                                                End Select

                                                Select Case .iType
                                                    Case SGTYP.BODY_BOX, SGTYP.BODY_BOX_BY_LINE, SGTYP.REV, SGTYP.EXT
                                                        ' All settings, p1–p3, c1 and both vectors are
                                                        ' copied unchanged; only t1 and t2 are shifted.
                                                        ' Example: t1=20, incSu=4, mj=2 gives 28.
                                                        .iOperation = Gm(bb).iOperation
                                                        .iDepthMode = Gm(bb).iDepthMode
                                                        .iDirMode = Gm(bb).iDirMode
                                                        .iRota = Gm(bb).iRota
                                                        .p1 = Gm(bb).p1
                                                        .p2 = Gm(bb).p2
                                                        .p3 = Gm(bb).p3
                                                        .t1 = Gm(bb).t1 + Int2(Ij) * mj
                                                        .t2 = Gm(bb).t2 + Int3(Ij) * mj
                                                        .c1 = Gm(bb).c1
                                                        .sVe1 = Gm(bb).sVe1
                                                        .sVe2 = Gm(bb).sVe2
                                                        .Dvs = Gm(bb).Dvs
                                                    Case SGTYP.CONE
                                                        .iOperation = Gm(bb).iOperation
                                                        .iDirMode = Gm(bb).iDirMode
                                                        .iShape = Gm(bb).iShape
                                                        .c1 = Gm(bb).c1
                                                        ' sVe1 is rebuilt in the fresh local array c1, with
                                                        ' x and y moved and z kept from the source. Example:
                                                        ' sVe1=(10,5,3), x=2, y=-1, mj=3 gives (16,2,3).
                                                        c1(0) = Gm(bb).sVe1(0) + Dbl1(Ij) * mj
                                                        c1(1) = Gm(bb).sVe1(1) + Dbl2(Ij) * mj
                                                        c1(2) = Gm(bb).sVe1(2)
                                                        .sVe1 = c1
                                                        ' CONE shifts only t2; t1 is not assigned in this
                                                        ' branch.
                                                        .t2 = Gm(bb).t2 + Int3(Ij) * mj
                                                        .Title = Gm(bb).Title
                                                        .Dvs = Gm(bb).Dvs
                                                End Select

                                        End Select

                                    End With

                                End If
                            Next
                        Next
                    Next
                End With
            Next

        Catch ex As Exception
            ' Exceptions become a returned message with the stack trace; solids appended before
            ' the error stay in Gm.
            Return _
                "｢ソリッド｣データのコピー中に予期しないエラーが発生しました。" + vbLf _
                + ex.Message + vbLf _
                + ex.StackTrace
        End Try
        ' Reached only when every solid copy record finished without a duplicate or type mismatch.
        Return ""

    End Function

End Module
