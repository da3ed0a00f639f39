Module MdBar
    ''' <summary>
    ''' L形、I形、H形、C形断面特性の算定
    ''' </summary>
    ''' <param name="flagCalc">計算フラグ</param>
    ''' <param name="idx">算定する要素のインデックス </param>
    ''' <returns name="Msg">エラーの場合はエラーメッセージ、処理を継続する場合は空欄 </returns>
    Public Function BarCalc(ByVal flagCalc As Boolean, ByVal idx As Integer) As String
        Try
            Dim Strl, Strs As String
            Dim b, h, t1, t2 As Double
            Dim a, j, ix, iy As Double
            Dim x, y, zx, zy, kx, ky As Double

            With Ba(idx)
                ' Strs drops the first character of Type, and its first letter picks the shape;
                ' Strl drops the first two characters and holds the dimensions. For example, Type
                ' xL100X75X7 gives Strs L100X75X7 and Strl 100X75X7. A Type shorter than two
                ' characters throws here and ends in the Catch.
                Strs = .Type.ToUpper.Substring(1, Ba(idx).Type.Length - 1)
                Strl = .Type.ToUpper.Substring(2, Ba(idx).Type.Length - 2)
                Select Case Strs.Substring(0, 1)
                    Case "L"
                        ' Val reads the leading number of each part, so a non-numeric part gives
                        ' 0. With only three parts the two thicknesses are equal, and with fewer
                        ' than three the index throws into the Catch.
                        Dim ss() As String = Split(Strl, "X")
                        b = Val(ss(0))
                        h = Val(ss(1))
                        t1 = Val(ss(2))
                        If ss.Length = 3 Then        '3つしか寸法がない場合は
                            t2 = t1
                        Else
                            t2 = Val(ss(3))
                        End If
                    Case "I", "H", "C"
                        ' These shapes need all four values; a shorter list throws and is reported
                        ' by the Catch. Any other shape letter skips both parsing and calculation,
                        ' so every result written below stays 0.
                        Dim ss() As String = Split(Strl, "X")
                        b = Val(ss(0))
                        h = Val(ss(1))
                        t1 = Val(ss(2))
                        t2 = Val(ss(3))
                End Select

                '断面特性計算
                Select Case Strs.Substring(0, 1)
                    Case "L"
                        ' The parsed h goes into the callee's first parameter, named b, and the
                        ' parsed b into its second. BarHI and BarG get the same order, and the
                        ' stress-point formulas below rely on it.
                        If BarL1(h, b, t1, t2, a, ix, iy, j, x, y, zx, zy, kx, ky) Then
                        Else
                            Return "プログラムまたは梁部材データエラー"
                        End If
                    Case "I", "H"
                        If BarHI(h, b, t1, t2, a, ix, iy, j, x, y, zx, zy, kx, ky) Then
                        Else
                            Return "プログラムまたは梁部材データエラー"
                        End If
                    Case "C"
                        If BarG(h, b, t1, t2, a, ix, iy, j, x, y, zx, zy, kx, ky) Then
                        Else
                            Return "プログラムまたは梁部材データエラー"
                        End If
                End Select

                ' Area and the two bending inertias are overwritten only when Opt.flagBarCalc is
                ' set; I1 takes iy and I2 takes ix.
                If Opt.flagBarCalc Then
                    .A = a              '捩り定数算定で付加。単純鋼材なので剪断応力に考慮
                    .I1 = iy
                    .I2 = ix
                End If
                .J = j
                .nsm = 0
                .K1 = kx
                .K2 = ky
                .I12 = 0

                Select Case Strs.Substring(0, 1)
                    ' Corner points measured from the centroid. For 100X75X7, BarL1 gets b=75,
                    ' h=100, t1=t2=7 and returns x≈18.68 and y≈31.18. That gives
                    ' C≈(-18.68,-31.18), D≈(56.32,-31.18), E≈(-11.68,68.82) and F≈(-18.68,68.82),
                    ' so D1-C1=h and F2-C2=b.
                    Case "L"
                        .C1 = -x
                        .C2 = -y
                        .D1 = h - x
                        .D2 = -y
                        .E1 = -x + t1
                        .E2 = b - y
                        .F1 = -x
                        .F2 = b - y
                    ' For I/H, BarHI returns x=h/2 and y=b/2 in parsed dimensions. With b=200 and
                    ' h=100 the points are C=(50,100), D=(50,-100), E=(-50,-100) and F=(-50,100),
                    ' the four corners of the bounding box. For C, E1 works out to -x1 from BarG.
                    Case "I", "H", "C"
                        .C1 = x
                        .C2 = y
                        .D1 = x
                        .D2 = -(b - y)
                        .E1 = -(h - x)
                        .E2 = -(b - y)
                        .F1 = -(h - x)
                        .F2 = y
                End Select
            End With

            Return ""
        Catch ex As Exception
            ' Parsing, indexing and null-reference failures all land here; the message, exception
            ' text and stack trace are joined with line feeds.
            Return "予期しないエラーが発生しました。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' Z-CUIで不足している部材の断面特性を求める
    ''' </summary>
    ''' <returns>成功でTrue</returns>
    Public Function BarRect1(ByVal b As Double, ByVal h As Double,
                          ByRef a As Double, ByRef ix As Double, ByRef iy As Double, ByRef j As Double,
                          ByRef x As Double, ByRef y As Double, ByRef zx As Double, ByRef zy As Double,
                          ByRef kx As Double, ByRef ky As Double) As Boolean
        Try
            ' Solid b-by-h rectangle. ix is about the axis parallel to b, so h is cubed and y=h/2
            ' is its extreme-fibre distance; kx and ky are left at 0.
            a = b * h
            ix = 1.0# / 12 * b * h ^ 3       '高さ、幅注意
            iy = 1.0# / 12 * h * b ^ 3
            Dim hb As Double
            Dim j1 As Double
            hb = h / b
            ' Approximate torsion factor for a solid rectangle. Example: b=10, h=20 gives hb=2,
            ' j1≈0.2289 and j≈4578.
            j1 = 1.0# / 3 * (1 - 0.63 / hb + 0.052 / (hb ^ 5))
            ' The expression is not symmetric in b and h. For example, b=20 and h=10 give hb=0.5,
            ' j1≈0.468 and j≈37440, so argument order changes j.
            j = j1 * h * b ^ 3
            y = h / 2
            x = b / 2
            zx = ix / y
            zy = iy / x
            kx = 0
            ky = 0
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <returns>成功でTrue</returns>
    Public Function BarRect2(ByVal b As Double, ByVal h As Double, ByVal t1 As Double, ByVal t2 As Double,
                          ByRef a As Double, ByRef ix As Double, ByRef iy As Double, ByRef j As Double,
                          ByRef x As Double, ByRef y As Double, ByRef zx As Double, ByRef zy As Double,
                          ByRef kx As Double, ByRef ky As Double) As Boolean
        Try
            ' Hollow rectangle with t1 taken off each side of the width and t2 off the top and
            ' bottom. For example, b=100, h=200, t1=t2=10 gives a=20000-180*80=5600.
            a = h * b - (h - 2 * t2) * (b - 2 * t1)
            '2006.12.13計算間違い修正
            ix = 1.0# / 12 * (b * (h ^ 3) - (b - 2 * t1) * ((h - 2 * t2) ^ 3))       '高さ、幅注意
            iy = 1.0# / 12 * (h * (b ^ 3) - (h - 2 * t2) * ((b - 2 * t1) ^ 3))

            ' Closed thin-wall torsion: 4·Am²/Σ(length/thickness), where Am=(b-t1)(h-t2) is the
            ' area enclosed by the wall mid-lines. For the example above, Am=17100, the sum is 56
            ' and j≈2.09e7.
            j = 4 * ((b - t1) ^ 2) * (h - t2) ^ 2 / (2 * ((h - t2) / (t1) + (b - t1) / (t2)))
            y = h / 2
            x = b / 2
            zx = ix / y
            zy = iy / x
            kx = 0
            ky = 0
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function BarRect3(ByVal h As Double,
                          ByRef a As Double, ByRef ix As Double, ByRef iy As Double, ByRef j As Double,
                          ByRef x As Double, ByRef y As Double, ByRef zx As Double, ByRef zy As Double,
                          ByRef kx As Double, ByRef ky As Double) As Boolean
        Try
            ' Equals BarRect1's j1 at hb=1, since (1-0.63+0.052)/3≈0.1407.
            Dim j2 As Double = 0.1406
            a = h * h
            ix = 1.0# / 12 * h ^ 4       '高さ、幅注意
            iy = ix
            j = j2 * h ^ 4
            ' Half the diagonal, the distance from the centre to a corner, so zx and zy use the
            ' corner as the extreme fibre.
            x = h / Math.Sqrt(2)
            y = x
            zx = ix / x
            zy = zx
            kx = 0
            ky = 0
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function BarRect4(ByVal h As Double, ByVal t As Double,
                          ByRef a As Double, ByRef ix As Double, ByRef iy As Double, ByRef j As Double,
                          ByRef x As Double, ByRef y As Double, ByRef zx As Double, ByRef zy As Double,
                          ByRef kx As Double, ByRef ky As Double) As Boolean
        Try
            a = h * h - (h - 2 * t) ^ 2
            '2006.12.13計算間違い修正
            ix = 1.0# / 12 * (h ^ 4 - (h - 2 * t) ^ 4)       '高さ、幅注意
            iy = ix

            ' Closed thin-wall formula with Am=(h-t)² and a perimeter sum of 4(h-t)/t, which
            ' reduces to 4(h-t)⁴·t/(4(h-t))=(h-t)³·t.
            j = (h - t) ^ 3 * t
            x = h / Math.Sqrt(2)
            y = x
            zx = ix / x
            zy = zx
            kx = 0
            ky = 0
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function BarCir1(ByVal d As Double,
                          ByRef a As Double, ByRef ix As Double, ByRef iy As Double, ByRef j As Double,
                          ByRef x As Double, ByRef y As Double, ByRef zx As Double, ByRef zy As Double,
                          ByRef kx As Double, ByRef ky As Double) As Boolean
        Try
            a = Math.PI / 4 * d ^ 2
            ix = Math.PI / 64.0# * d ^ 4       '高さ、幅注意
            iy = ix

            ' Polar moment of a solid circle, equal to ix+iy.
            j = Math.PI / 32.0# * d ^ 4
            x = d / 2
            y = x
            zx = ix / x
            zy = zx
            kx = 0
            ky = 0
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function BarCir2(ByVal d As Double, ByVal t As Double,
                          ByRef a As Double, ByRef ix As Double, ByRef iy As Double, ByRef j As Double,
                          ByRef x As Double, ByRef y As Double, ByRef zx As Double, ByRef zy As Double,
                          ByRef kx As Double, ByRef ky As Double) As Boolean
        Try
            a = Math.PI / 4 * (d ^ 2 - (d - 2 * t) ^ 2)
            '2006.12.13計算間違い修正
            ix = Math.PI / 64.0# * (d ^ 4 - (d - 2 * t) ^ 4)       '高さ、幅注意
            iy = ix

            ' Thin-wall tube from the mid-line diameter d-t: Am=π(d-t)²/4 and a perimeter sum of
            ' π(d-t)/t give π(d-t)³·t/4.
            j = Math.PI / 4 * (d - t) ^ 3 * t
            x = d / 2
            y = x
            zx = ix / x
            zy = zx
            kx = 0
            ky = 0
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function BarHI(ByVal b As Double, ByVal h As Double, ByVal t1 As Double, ByVal t2 As Double,
                         ByRef a As Double, ByRef ix As Double, ByRef iy As Double, ByRef j As Double,
                         ByRef x As Double, ByRef y As Double, ByRef zx As Double, ByRef zy As Double,
                         ByRef kx As Double, ByRef ky As Double) As Boolean
        Try
            ' I/H section with flange width b, depth h, web thickness t1 and flange thickness t2;
            ' the web runs only between the flanges.
            a = 2 * b * t2 + (h - 2 * t2) * t1
            ix = 1.0# / 12 * b * h ^ 3 - 1.0# / 12 * (b - t1) * (h - 2 * t2) ^ 3
            iy = 1.0# / 6 * t2 * b ^ 3 + 1.0# / 12 * (h - 2 * t2) * t1 ^ 3
            ' Open-section torsion sums length·thickness³/3 over the plates, with the web length
            ' taken as h-t2.
            j = 2.0# / 3 * b * t2 ^ 3 + 1.0# / 3 * (h - t2) * t1 ^ 3
            y = h / 2
            x = b / 2
            zx = ix / y
            zy = iy / x
            ' kx is the share of area in both flanges and ky the share in a full-depth web. For
            ' b=100, h=200, t1=6, t2=8 the values are a=2704, kx≈0.592 and ky≈0.444; their sum can
            ' exceed 1 because the web is counted over the full h.
            kx = b * t2 * 2 / a
            ky = h * t1 / a

            Return True
        Catch e As Exception
            Return False
        End Try
    End Function
    Public Function BarC(ByVal b As Double, ByVal h As Double, ByVal h2 As Double, ByVal t1 As Double, ByVal t2 As Double, ByVal t3 As Double,
                         ByRef a As Double, ByRef ix As Double, ByRef iy As Double, ByRef j As Double,
                         ByRef x As Double, ByRef y As Double, ByRef zx As Double, ByRef zy As Double,
                         ByRef kx As Double, ByRef ky As Double) As Boolean
        Try
            ' Channel with lips: a web h×t1, two flanges between the web and the lips, and two
            ' lips h2×t3 at the flange tips.
            a = h * t1 + 2 * h2 * t3 + 2 * (b - t1 - t3) * t2
            ix = 1.0# / 12 * b * h ^ 3 - 1.0# / 12 * (b - t1 - t3) * (h - 2 * t2) ^ 3 - 1.0# / 12 * t3 * (h - 2 * h2) ^ 3

            Dim x1, iy1 As Double
            ' Centroid distance from the back of the web, found as the first moment of the web,
            ' flanges and lips about that face divided by a. iy then moves iy1 from that face to
            ' the centroid.
            x1 = (1.0# / 2 * h * t1 ^ 2 + t2 * ((b - t3) ^ 2 - t1 ^ 2) + h2 * (b ^ 2 - (b - t3) ^ 2)) / a

            iy1 = h / 3 * t1 ^ 3 + 2.0# / 3 * t2 * ((b - t3) ^ 3 - t1 ^ 3) + 2.0# / 3 * h2 * (b ^ 3 - (b - t3) ^ 3)
            iy = iy1 - a * x1 ^ 2  'ex.3-8

            j = 2.0# / 3 * (h2 - t2 / 2) * t3 ^ 3 + 2.0# / 3 * (b - t1 / 2 - t3 / 2) * t2 ^ 3 + t1 ^ 3 / 3 * (h - t2)

            y = h / 2
            ' The distance from the centroid to the lip edge is used as the extreme fibre for zy.
            ' kx and ky are set to 0 for this shape.
            x = b - x1
            zx = ix / y
            zy = iy / x
            kx = 0
            ky = 0

            Return True
        Catch e As Exception
            Return False
        End Try
    End Function
    Public Function BarG(ByVal b As Double, ByVal h As Double, ByVal t1 As Double, ByVal t2 As Double,
                         ByRef a As Double, ByRef ix As Double, ByRef iy As Double, ByRef j As Double,
                         ByRef x As Double, ByRef y As Double, ByRef zx As Double, ByRef zy As Double,
                         ByRef kx As Double, ByRef ky As Double) As Boolean
        Try
            a = 2 * b * t2 + (h - 2 * t2) * t1
            ix = 1.0# / 12 * b * h ^ 3 - 1.0# / 12 * (b - t1) * (h - 2 * t2) ^ 3

            Dim x1, iy1 As Double

            ' Centroid distance from the back of the web, from the web and the two flanges. For
            ' b=50, h=100, t1=5, t2=7: a=1130 and x1≈16.44, so x≈33.56.
            x1 = (1.0# / 2 * h * t1 ^ 2 + t2 * (b ^ 2 - t1 ^ 2)) / a
            iy1 = 1.0# / 3 * h * t1 ^ 3 + 2.0# / 3 * t2 * (b ^ 3 - t1 ^ 3)
            iy = iy1 - a * x1 ^ 2
            j = 2.0# / 3 * (b - 1.0# / 2 * t1) * t2 ^ 3 + 1.0# / 3 * (h - t2) * t1 ^ 3
            y = h / 2
            ' zy divides by the distance from the centroid to the flange tips.
            x = b - x1
            zx = ix / y
            zy = iy / x
            kx = b * t2 * 2 / a
            ky = h * t1 / a

            Return True
        Catch e As Exception
            Return False
        End Try
    End Function
    Public Function BarT1(ByVal b As Double, ByVal h As Double, ByVal t1 As Double, ByVal t2 As Double,
                         ByRef a As Double, ByRef ix As Double, ByRef iy As Double, ByRef j As Double,
                         ByRef x As Double, ByRef y As Double, ByRef zx As Double, ByRef zy As Double,
                         ByRef kx As Double, ByRef ky As Double) As Boolean
        Try
            a = b * t2 + (h - t2) * t1
            ' T section whose flange b×t2 lies at the top, from h-t2 to h, above a stem t1×(h-t2).
            ' y1 is the centroid height from the stem's bottom, and ix1 is taken about that face
            ' before the parallel-axis shift.
            Dim y1 As Double = (1.0# / 2 * t1 * (h - t2) ^ 2 + 1.0# / 2 * b * (h ^ 2 - (h - t2) ^ 2)) / a
            Dim ix1 As Double = 1.0# / 3 * t1 * (h - t2) ^ 3 + 1.0# / 3 * b * (h ^ 3 - (h - t2) ^ 3)
            ix = ix1 - a * y1 ^ 2
            iy = 1.0# / 12 * t2 * b ^ 3 + 1.0# / 12 * (h - t2) * t1 ^ 3
            j = 1.0# / 3 * b * t2 ^ 3 + 1.0# / 3 * (h - 1.0# / 2 * t2) * t1 ^ 3
            ' zx uses the distance from the centroid to the bottom of the stem.
            y = y1
            x = b / 2
            zx = ix / y
            zy = iy / x
            kx = 0
            ky = 0
            Return True
        Catch e As Exception
            Return False
        End Try
    End Function

    Public Function BarL2(ByVal h As Double, ByVal t As Double,
                          ByRef a As Double, ByRef ix As Double, ByRef iy As Double, ByRef j As Double,
                          ByRef x As Double, ByRef y As Double, ByRef zx As Double, ByRef zy As Double,
                          ByRef kx As Double, ByRef ky As Double) As Boolean
        Try
            ' Equal-leg angle area, counting the corner square once. e is used both as the
            ' parallel-axis offset in ix and as the fibre distance y.
            a = h * t + (h - t) * t                          ' 断面積
            Dim e As Double = h * h / (Math.Sqrt(2) * ((h) + (h - t)))         '図心位置、入力上辺に合わせてある。
            ix = 1.0# / 24 * (h + t) ^ 4 - 1.0# / 24 * ((h - t) ^ 4 + 2 * t ^ 4) - a * e ^ 2
            iy = 1.0# / 12 * (h ^ 4 - (h - t) ^ 4)
            j = 2.0# / 3 * (h - 1.0# / 2 * t) * t ^ 3
            y = e
            ' zy divides by h/√2.
            x = h / Math.Sqrt(2)
            zx = ix / y
            zy = iy / x
            kx = 0
            ky = 0

            Return True
        Catch e As Exception
            Return False
        End Try
    End Function
    Public Function BarL1(ByVal b As Double, ByVal h As Double, ByVal t1 As Double, ByVal t2 As Double,
                          ByRef a As Double, ByRef ix As Double, ByRef iy As Double, ByRef j As Double,
                          ByRef x As Double, ByRef y As Double, ByRef zx As Double, ByRef zy As Double,
                          ByRef kx As Double, ByRef ky As Double) As Boolean
        Try
            a = h * t1 + (b - t1) * t2     '高さ、幅の指定順が間違っている
            Dim ix1, iy1 As Double
            ' Angle with a leg of length h and thickness t1 and a leg of length b and thickness
            ' t2, with the corner counted once. y1 is the centroid distance from the outer face of
            ' the b leg; ix1 is about that face and is shifted by a·y1².
            Dim y1 As Double = (1.0# / 2 * b * t2 ^ 2 + 1.0# / 2 * t1 * (h ^ 2 - t2 ^ 2)) / a
            ix1 = 1.0# / 3 * b * t2 ^ 3 + 1.0# / 3 * t1 * (h ^ 3 - t2 ^ 3)
            ix = ix1 - a * y1 ^ 2
            ' The same steps in the other direction give the centroid distance from the outer face
            ' of the h leg, which is returned as x.
            Dim y2 As Double = (1.0# / 2 * h * t1 ^ 2 + 1.0# / 2 * t2 * (b ^ 2 - t1 ^ 2)) / a
            iy1 = 1.0# / 3 * h * t1 ^ 3 + 1.0# / 3 * t2 * (b ^ 3 - t1 ^ 3)
            iy = iy1 - a * y2 ^ 2
            j = (b * t2 ^ 3 + (h - t2) * t1 ^ 3) / 3
            y = y1
            x = y2
            zx = ix / y
            zy = iy / x
            ' Area fractions of each leg. For b=75, h=100, t1=t2=7, a=1176, so kx≈0.446 and
            ' ky≈0.595.
            kx = b * t2 / a
            ky = h * t1 / a
            Return True
        Catch e As Exception
            Return False
        End Try
    End Function

    Public Function BarTI1(ByVal b1 As Double, ByVal b2 As Double, ByVal h As Double, ByVal t1 As Double, ByVal t2 As Double, ByVal t3 As Double,
                           ByRef a As Double, ByRef ix As Double, ByRef iy As Double, ByRef j As Double,
                           ByRef x As Double, ByRef y As Double, ByRef zx As Double, ByRef zy As Double,
                           ByRef kx As Double, ByRef ky As Double) As Boolean
        Try
            ' A b1×t1 plate sits on top of a web h×t2 that starts at the base, beside a bottom
            ' plate t3 thick. The (b2-t2) term keeps the web and bottom plate from being counted
            ' twice.
            a = b1 * t1 + h * t2 + (b2 - t2) * t3
            Dim ix1, iy1 As Double
            Dim x1 As Double = (1.0# / 2 * b2 * t3 ^ 2 +
                  1.0# / 2 * t2 * (h ^ 2 - t3 ^ 2) +
                  1.0# / 2 * b1 * ((h + t1) ^ 2 - h ^ 2)) / a
            ix1 = 1.0# / 3 * b2 * t3 ^ 3 +
                 1.0# / 3 * t2 * (h ^ 3 - t3 ^ 3) +
                 1.0# / 3 * b1 * ((h + t1) ^ 3 - h ^ 3)
            ix = ix1 - a * x1 ^ 2         'ex4-25
            ' Horizontal centroid measured from the top plate's edge. The web is centred at b1/2,
            ' and the bottom plate runs from the web face (b1+t2)/2 to (b1-t2+2·b2)/2.
            Dim y1 As Double = (1.0# / 2 * t1 * b1 ^ 2 +
                  1.0# / 8 * h * ((b1 + t2) ^ 2 - (b1 - t2) ^ 2) +
                  1.0# / 8 * t3 * ((b1 - t2 + 2 * b2) ^ 2 - (b1 + t2) ^ 2)) / a
            iy1 = 1.0# / 3 * t1 * b1 ^ 3 +
                 1.0# / 24 * h * ((b1 + t2) ^ 3 - (b1 - t2) ^ 3) +
                 1.0# / 24 * t3 * ((b1 - t2 + 2 * b2) ^ 3 - (b1 + t2) ^ 3)
            iy = iy1 - a * y1 ^ 2    'ex4-25
            j = 1.0# / 3 * b1 * t1 ^ 3 +
                1.0# / 3 * t2 ^ 3 * (h + 1.0# / 2 * t1 - 1.0# / 2 * t3) +
                1.0# / 3 * t3 ^ 3 * (b2 - 1.0# / 2 * t2)
            y = x1
            ' The distance from the centroid to the far edge of the top plate is the extreme fibre
            ' for zy.
            x = b1 - y1
            zx = ix / y
            zy = iy / x
            ''2016/06/08 kx,kyを追加
            kx = 0
            ky = 0
            Return True
        Catch e As Exception
            Return False
        End Try

    End Function
    Public Function BarTI2(ByVal b1 As Double, ByVal b2 As Double, ByVal h As Double, ByVal t1 As Double, ByVal t2 As Double, ByVal t3 As Double,
                           ByRef a As Double, ByRef ix As Double, ByRef iy As Double, ByRef j As Double,
                           ByRef x As Double, ByRef y As Double, ByRef zx As Double, ByRef zy As Double,
                           ByRef kx As Double, ByRef ky As Double) As Boolean
        Try
            ' Three stacked plates: a bottom plate b2×t3, a web t2×h above it and a top plate
            ' b1×t1. x1 is the centroid height from the bottom face.
            a = b1 * t1 + h * t2 + b2 * t3
            Dim ix1 As Double
            Dim x1 As Double = (1.0# / 2 * b2 * t3 ^ 2 +
                  1.0# / 2 * t2 * ((h + t3) ^ 2 - t3 ^ 2) +
                  1.0# / 2 * b1 * ((h + t3 + t1) ^ 2 - (h + t3) ^ 2)) / a
            ix1 = 1.0# / 3 * b2 * t3 ^ 3 +
                 1.0# / 3 * t2 * ((h + t3) ^ 3 - t3 ^ 3) +
                 1.0# / 3 * b1 * ((h + t3 + t1) ^ 3 - (h + t3) ^ 3)
            ix = ix1 - a * x1 ^ 2

            ' Each plate's own centroidal term is summed with no offset, so the plates are assumed
            ' centred on one vertical axis.
            iy = 1.0# / 12 * (t1 * b1 ^ 3 + h * t2 ^ 3 + t3 * b2 ^ 3)

            ' Open-section torsion, with the web length stretched by half of each plate thickness.
            j = b1 * t1 ^ 3 / 3 + t2 ^ 3 / 3 * (h + t1 / 2 + t3 / 2) + b2 * t3 ^ 3 / 3
            y = x1
            x = b1 / 2
            zx = ix / y
            zy = iy / x
            kx = 0
            ky = 0
            Return True
        Catch e As Exception
            Return False
        End Try
    End Function

End Module
