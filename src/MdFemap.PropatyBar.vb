' Creates one FEMAP beam property for each bar record Ba(1) to Ba(num.Bar), reusing a single
' property object from femap.feProp. For each bar it fills in the ID, title, material and colour.
' It then takes one of two paths: explicit section values for types "INPUT" or types starting with
' "J" or "U", or a standard cross-section computed from the di dimensions for named shapes. Each
' property is stored with Put under the bar's own id. The result is an empty string on success or
' when there are no bars, and an error text when an exception is raised.
Imports femap
Imports GrapeCity.Win.Spread
Imports Spread.Sheets
Imports BELVOZA.MdMain
Imports BELVOZA.MdFunctions
Imports BELVOZA.MdCalcuNodes
Imports System.Drawing.Imaging


Partial Module MdFemap

    ''' <summary>
    ''' Failures are not thrown to the caller but returned as text, so callers must treat any
    ''' non-empty result as an error.
    ''' </summary>
    Public Function FemapPropatyBar() As String

        Try


            ' With no bars nothing is written; num.Bar is also the loop bound and the first
            ' argument to GetColor.
            If num.Bar = 0 Then Return ""

            Dim prop As Object
            ' The same object is filled and stored for every bar, so a value set for one bar stays
            ' set for the next unless overwritten, such as flagi(1) from the explicit path or
            ' unused Pp slots from a previous shape.
            prop = femap.feProp

            Dim rc As Integer

            For i As Integer = 1 To num.Bar
                With Ba(i)
                    'ｖ０組みIDの割り振り
                    prop.id = .id

                    'ｖ００タイトル文字の割り振り
                    prop.title = .Title

                    'ｖ０１材料テーブル
                    prop.matlID = .mid

                    'ｖ０２色指定
                    prop.color = GetColor(num.Bar, i)

                    prop.type = CType(2, zElementType) '梁

                    ' Or does not short-circuit, so Substring(0, 1) runs even for "INPUT". An
                    ' empty Type makes Substring throw, and the Catch below turns that into the
                    ' returned message.
                    If .Type = "INPUT" Or .Type.Substring(0, 1) = "J" Or .Type.Substring(0, 1) = "U" Then

                        ' The array has 100 slots, and only slots 0 to 15 are filled below; the
                        ' rest stay 0 when assigned to pmat.
                        Dim Pp(99) As Double
                        If .Type.Substring(0, 1) = "J" Then
                            ' This runs before the section values are copied out of Ba(i), so
                            ' anything it changes in the record is what gets stored.
                            MdRound.BarRound(i) '一般梁の場合、要素の方向を統一させる
                        End If
                        prop.flagi(1) = 1
                        Pp(0) = .a
                        Pp(1) = .i1
                        Pp(2) = .i2
                        Pp(3) = .i12
                        Pp(4) = .j
                        ' Slots 5 and 6 hold the factor times the area, for example k1 = 0.833 and
                        ' a = 1200 give 999.6.
                        Pp(5) = .k1 * .a
                        Pp(6) = .k2 * .a

                        'ｖ７e重量
                        Pp(7) = .nsm

                        'ｖ８f応力計算用係数
                        Pp(8) = .c1
                        Pp(9) = .c2
                        Pp(10) = .d1
                        Pp(11) = .d2
                        Pp(12) = .e1
                        Pp(13) = .e2
                        Pp(14) = .f1
                        Pp(15) = .f2

                        prop.pmat = Pp
                        prop.color = GetColor(num.Bar, i)
                        ' The explicit section values are passed to computeshape first, and only
                        ' then is the property stored; the return codes placed in rc are
                        ' overwritten and never inspected.
                        rc = prop.computeshape(False, False, False)
                        rc = prop.Put(prop.id)
                        '一般
                    Else

                        'ｖ一般
                        Dim Pp(5) As Double       'Array(0 To 5) As Double
                        ' A Type matching no case below computes no shape, but the property is
                        ' still stored at the Put further down with the fields already set.
                        Select Case .Type
                            Case "ROD"  'ロッドの場合

                                Pp(0) = .di1
                                ' Every standard shape in this block uses the same orientation 0,
                                ' the value 3 and three True flags; only the shape code and the
                                ' dimension array change.
                                prop.computestdshape(CType(16, zShapeStandard), Pp, CType(0, zShapeOrient), 3, True, True, True)

                            Case "TUBE", "BAR"
                                Pp(0) = .di1
                                Pp(1) = .di2

                                Select Case .Type
                                    Case "TUBE"
                                        prop.computestdshape(CType(17, zShapeStandard), Pp, CType(0, zShapeOrient), 3, True, True, True)
                                    Case "BAR"
                                        prop.computestdshape(CType(23, zShapeStandard), Pp, CType(0, zShapeOrient), 3, True, True, True)
                                End Select

                            Case "HEXA"
                                Pp(0) = .di1
                                Pp(1) = .di2
                                Pp(2) = .di3

                                prop.computestdshape(CType(33, zShapeStandard), Pp, CType(0, zShapeOrient), 3, True, True, True)
                            ' The "L" shape places di3 and di4 in slots 4 and 5, leaving slots 2
                            ' and 3 at 0.
                            Case "L"

                                Pp(0) = .di1
                                Pp(1) = .di2
                                Pp(4) = .di3
                                Pp(5) = .di4
                                prop.computestdshape(CType(11, zShapeStandard), Pp, CType(0, zShapeOrient), 3, True, True, True)

                            ' All these shapes take four dimensions in slots 0 to 3; the inner
                            ' Select only picks the shape code.
                            Case "CHAN", "T", "BOX", "CROSS", "H", "T1", "I1", "CHAN1", "Z", "CHAN2", "T2", "HAT"

                                Pp(0) = .di1
                                Pp(1) = .di2
                                Pp(2) = .di3
                                Pp(3) = .di4

                                Select Case .Type
                                    Case "L"
                                        prop.computestdshape(CType(11, zShapeStandard), Pp, CType(0, zShapeOrient), 3, True, True, True)
                                    Case "CHAN"
                                        prop.computestdshape(CType(20, zShapeStandard), Pp, CType(0, zShapeOrient), 3, True, True, True)
                                    Case "T"
                                        prop.computestdshape(CType(21, zShapeStandard), Pp, CType(0, zShapeOrient), 3, True, True, True)
                                    Case "BOX"
                                        prop.computestdshape(CType(22, zShapeStandard), Pp, CType(0, zShapeOrient), 3, True, True, True)
                                    Case "CROSS"
                                        prop.computestdshape(CType(24, zShapeStandard), Pp, CType(0, zShapeOrient), 3, True, True, True)
                                    Case "H"
                                        prop.computestdshape(CType(25, zShapeStandard), Pp, CType(0, zShapeOrient), 3, True, True, True)
                                    Case "T1"
                                        prop.computestdshape(CType(26, zShapeStandard), Pp, CType(0, zShapeOrient), 3, True, True, True)
                                    Case "I1"
                                        prop.computestdshape(CType(27, zShapeStandard), Pp, CType(0, zShapeOrient), 3, True, True, True)
                                    Case "CHAN1"
                                        prop.computestdshape(CType(28, zShapeStandard), Pp, CType(0, zShapeOrient), 3, True, True, True)
                                    Case "Z"
                                        prop.computestdshape(CType(29, zShapeStandard), Pp, CType(0, zShapeOrient), 3, True, True, True)
                                    Case "CHAN2"
                                        prop.computestdshape(CType(30, zShapeStandard), Pp, CType(0, zShapeOrient), 3, True, True, True)
                                    Case "T2"
                                        prop.computestdshape(CType(31, zShapeStandard), Pp, CType(0, zShapeOrient), 3, True, True, True)
                                    Case "HAT"
                                        prop.computestdshape(CType(34, zShapeStandard), Pp, CType(0, zShapeOrient), 3, True, True, True)

                                End Select

                            ' "HAT1" is the only shape here with exactly five dimensions.
                            Case "HAT1"
                                Pp(0) = .di1
                                Pp(1) = .di2
                                Pp(2) = .di3
                                Pp(3) = .di4
                                Pp(4) = .di5

                                prop.computestdshape(CType(35, zShapeStandard), Pp, CType(0, zShapeOrient), 3, True, True, True)
                            ' "I" and "BOX1" fill all six slots from di1 to di6.
                            Case "I", "BOX1"
                                Pp(0) = .di1
                                Pp(1) = .di2
                                Pp(2) = .di3
                                Pp(3) = .di4
                                Pp(4) = .di5
                                Pp(5) = .di6

                                Select Case .Type
                                    Case "I"
                                        prop.computestdshape(CType(19, zShapeStandard), Pp, CType(0, zShapeOrient), 3, True, True, True)
                                    Case "BOX1"
                                        prop.computestdshape(CType(32, zShapeStandard), Pp, CType(0, zShapeOrient), 3, True, True, True)
                                End Select


                        End Select

                        ' This Put is shared by all standard-shape cases and by unmatched types;
                        ' its return code is not checked, so the loop continues to the next bar.
                        rc = prop.Put(prop.id)

                    End If
                End With

            Next i


            Return ""
        Catch ex As Exception

            ' The exception's message and stack trace follow the fixed heading on separate lines
            ' joined by vbLf.
            Return "梁プロパティ作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


End Module
