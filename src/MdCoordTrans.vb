Option Strict Off
Option Explicit On
Imports System.Math
''' <summary>
''' All angles passed between these routines are in degrees. Only dtor and rtod work in radians.
''' </summary>
Module MdCoordTrans

    'CCoordTransクラス
    'ＤＢでθが0度きっかりだとエラーになる。直交座標->円筒座標関数にて
    '事象回避
    '初項修正関数　on 18時29分37秒 02月
    Sub dtor(ByVal deg, ByRef rad)
        '
        '   角度単位をdegからradianへ変換する。
        '
        '  deg   : 度
        '    rad   : ラジアン
        '
        rad = deg * PI / 180
    End Sub
    ''' <summary>
    ''' Example: PI/2 gives 90.
    ''' </summary>
    Sub rtod(ByVal rad, ByRef deg)
        '
        '   角度単位をradianからdegへ変換する。
        '
        '   rad   : ラジアン
        '   deg   : 度
        '
        deg = rad * 180 / PI
    End Sub
    ''' <summary>
    ''' t comes back in degrees, from -180 to 180, and r is never negative. Example: (1, 1) gives r
    ''' ≈ 1.4142 and t = 45.
    ''' </summary>
    Sub dtop2(ByVal xo, ByVal yo, ByRef r, ByRef t)
        '
        '    直交座標系への変換
        '
        '   xo,
        '  yo : 直交座標
        '  r,
        '  t  : 円筒座標
        '     t : [degree Unit]
        r = Sqrt(xo * xo + yo * yo)
        ' On the y axis the angle is set directly to ±90. At the origin both r and t come out 0.
        If xo = 0 Then
            If yo < 0.0# Then
                t = -90.0#
            ElseIf yo > 0.0# Then
                t = 90.0#
            Else
                t = 0.0#
            End If
        Else
            rtod(Math.Atan2(yo, xo), t)
        End If
    End Sub
    ''' <summary>
    ''' t is in degrees. Results carry floating error, so (2, 90) gives x of about 1.2e-16 rather
    ''' than exactly 0.
    ''' </summary>
    Sub ptod2(ByVal r, ByVal t, ByRef x, ByRef y)
        '
        '   円筒座標系への変換
        '
        '  r,                   1)   xo =r cos(phai)
        '  t  : 円筒座標        2)   yo =r sin(phai)
        '  xo,
        '  yo : 直交座標
        '  t  : [degree Unit]
        Dim phai As Double
        dtor(t, phai)
        x = r * Math.Cos(phai)
        y = r * Math.Sin(phai)
    End Sub
    Sub dmov2(ByVal xo, ByVal yo, ByVal xm, ByVal ym, ByRef x, ByRef y)
        '
        '   直交座標系の移動
        '
        '  xo,
        '  yo : 移動前の座標
        '  xm,
        '  ym : ベクトルの成分
        '  x,y: 移動後の座標
        '
        x = xo + xm
        y = yo + ym
    End Sub
    Sub pmov2(ByVal ro, ByVal tho, ByVal xm, ByVal ym, ByRef r, ByRef t)
        '
        '   円筒座標系の移動
        '
        '  ro,
        '  tho: 移動前の座標
        '  xm,
        '  ym : ベクトルの成分
        '  r, t: 移動後の座標
        '      tho  :  [degree Unit]
        Dim xo As Double, yo As Double, xn As Double, yn As Double
        ' The shift is done in rectangular form, so t comes back within -180..180 even when tho
        ' was, say, 370. Example: (1, 0) moved by (0, 1) gives r ≈ 1.4142 and t = 45.
        ptod2(ro, tho, xo, yo)
        dmov2(xo, yo, xm, ym, xn, yn)
        dtop2(xn, yn, r, t)
    End Sub
    Sub drot2(ByVal xo, ByVal yo, ByVal t, ByRef x, ByRef y)
        '
        '   直交座標の回転
        '
        '   xo,
        '   yo : 回転する前の座標
        '   x,y: 回転後の座標
        '   t  : 回転する角度
        '        [degree Unit]
        '
        Dim r As Double, tho As Double, thn As Double
        ' Rotation adds t to the polar angle of the point while its length r is kept. Example: (1,
        ' 0) turned by 90 gives about (0, 1).
        dtop2(xo, yo, r, tho)
        dtor(t + tho, thn)
        x = r * Math.Cos(thn)
        y = r * Math.Sin(thn)
    End Sub
    Sub prot2(ByVal ro, ByVal tho, ByVal trot, ByRef r, ByRef t)
        '
        '   円筒座標系の回転
        '   ro, tho: 回転前の座標
        '   r, t   : 回転後の座標
        '   trot   : 回転する角度
        '            [degree Unit]
        '  但し    t=tho + trot

        t = tho + trot
        r = ro
    End Sub
    Sub dtoc3(ByVal dx, ByVal dy, ByVal dz, ByRef cr, ByRef ct, ByRef cz)
        '
        '   円筒座標系への変換
        ' dx,   1)   cr=sqrt(dx*dx + dy*dy)
        ' dy : 2)   ct=arctan(dy/dx)
        ' dz 3)  cz=dz
        ' cr,
        ' ct : 円筒座標 tはdeg単位
        ' cz :

        dtop2(dx, dy, cr, ct)
        ' Only the xy part is converted, and z passes through unchanged.
        cz = dz
    End Sub
    Sub ctod3(ByVal cr, ByVal ct, ByVal cz, ByRef dx, ByRef dy, ByRef dz)
        '
        ' 直交座標系への変換
        '   dx,  1) dx=cr cos(ct)
        '   dy,  2) dy=cr sin(ct)
        '   dz : 3) dz=cz
        '   cr,
        '   ct : 円筒座標 但し ct はdeg
        '   cz :

        ptod2(cr, ct, dx, dy)
        dz = cz
    End Sub
    Sub dtop3(ByVal dx, ByVal dy, ByVal dz, ByRef pr, ByRef pe, ByRef pp)
        '
        '   球座標系への変換
        '   dx,  1) pr =sqrt(dx^2 + dy^2 + dz^2)
        '   dy,  2) pe = arctan(dy/dx)                     -180<= pe <= 180
        '   dz : 3) pp = arctan(sqrt(dx^2 + dy^2)/dz)      0<= pp <= 180
        '
        '   pr,
        '   pe : 球座標 但し pe, pp はdeg
        '   pp :

        pr = Sqrt((dx * dx) + (dy * dy) + (dz * dz))
        If dx = 0.0# Then   'Atan2(y, x)
            If dy < 0.0# Then
                pe = -90.0#
            ElseIf dy > 0.0# Then
                pe = 90.0#
            ElseIf dy = 0.0# Then
                pe = 0.0#
            End If
        Else
            rtod(System.Math.Atan2(dy, dx), pp)
        End If
        ' pe always ends as Atan2(dy, dx) in degrees, from -180 to 180. At the origin it is 0.
        rtod(System.Math.Atan2(dy, dx), pe)

        Dim ddxy As Double
        ddxy = (dx * dx) + (dy * dy)
        ' pp is measured from the +z axis, 0 to 180. A point in the xy plane gives 90, and the
        ' origin gives 0. Example: (1, 1, 1.4142) gives pr = 2, pe = 45, pp = 45. (0, 0, -1) gives
        ' pp = 180.
        If dz = 0.0# Then   'Atan2(y, x)
            If ddxy < 0 Then
                pp = -90.0#
            ElseIf ddxy > 0 Then
                pp = 90.0#
            ElseIf ddxy = 0 Then
                pp = 0.0#
            End If
        Else
            rtod(System.Math.Atan2(Math.Sqrt(ddxy), dz), pp)
        End If
    End Sub
    Sub ptod3(ByVal pr, ByVal pe, ByVal pp, ByRef dx, ByRef dy, ByRef dz)
        '
        '   直交座標系への変換
        '   pr,  1) dx=pr*sin(pp)*cos(pe)
        '   pe,  2) dy=pr*sin(pp)*sin(pe)
        '   pp  : 3) dz=pr*cos(pp)
        '   dx,
        '   dy,
        '   dz :

        Dim rad_pt As Double, rad_pp As Double

        ' pe is the angle in the xy plane, and pp the angle from +z.
        dtor(pe, rad_pt)
        dtor(pp, rad_pp)
        dx = pr * System.Math.Sin(rad_pp) * Math.Cos(rad_pt)
        dy = pr * System.Math.Sin(rad_pp) * Math.Sin(rad_pt)
        dz = pr * Math.Cos(rad_pp)

    End Sub
    Sub ptoc3(ByVal pr, ByVal pe, ByVal pp, ByRef cr, ByRef ct, ByRef cz)
        '
        '   円筒座標系への変換
        '   pr,
        '   pe, 　 1 cr = pr * sin(pp) : 動径
        '   pp 　 2 ct = pe : 偏角（変化なし)
        '   z　　 3 cz = pr * cos(pp) :
        '   cr,
        '   ct,
        '   cz : ppはdeg

        Dim rad_pp As Double

        dtor(pp, rad_pp)
        cr = pr * Math.Sin(rad_pp)
        ' The azimuth carries over unchanged. cr is not negative while pr >= 0 and pp is within
        ' 0..180.
        ct = pe
        cz = pr * Math.Cos(rad_pp)

    End Sub

    Sub ctop3(ByVal cr, ByVal ct, ByVal cz, ByRef pr, ByRef pe, ByRef pp)
        '
        '   球座標系への変換
        '   cr,     1 ） pr = sqrt(cr^2+cz^2) : 動径
        '   ct,     2 ) pe = ct : 偏角（変化なし）
        '   cz  3 ) pp = arctan(cr/cz) : θ
        '   pr,
        '   pe, 　 pp : pp は deg
        '

        pr = Sqrt(cr * cr + cz * cz)
        pe = ct
        If cz = 0.0# Then   'Atan2(y, x)
            If cr < 0.0# Then
                pp = -90.0#
            ElseIf cr > 0.0# Then
                pp = 90.0#
            ElseIf cr = 0.0# Then
                pp = 0.0#
            End If
        Else
            ' A negative cr yields a negative pp, which lies outside 0..180.
            rtod(System.Math.Atan2(cr, cz), pp)
        End If
    End Sub
    Sub dpmov3(ByVal xo, ByVal yo, ByVal zo, ByVal dx, ByVal dy, ByVal dz, ByRef x, ByRef y, ByRef z)
        '
        '   直交座標系のベクトル移動範囲
        '   xo, yo, zo : 移動前の座標
        '   xm, ym, zn : ベクトルの成分
        '   x , y , z  : 移動後の座標
        '
        '.bas 追記
        '
        'function name : dpmov3
        x = xo + dx
        y = yo + dy
        z = zo + dz
    End Sub
    Sub cpmov3(ByVal cro, ByVal cto, ByVal czo, ByVal dx, ByVal dy, ByVal dz, ByRef cr, ByRef ct, ByRef cz)
        '
        '   直交座標系のベクトル移動範囲
        '   cro, cto, czo : 移動前の座標
        '   xm, ym, zn : ベクトルの成分
        '   cro, ct, cz : 移動後の座標
        '
        '.bas 追記
        '
        Dim xo As Double, yo As Double, zo As Double
        Dim xn As Double, yn As Double, zn As Double

        ' Round trip through rectangular form, so ct comes back within -180..180.
        ctod3(cro, cto, czo, xo, yo, zo)
        dpmov3(xo, yo, zo, dx, dy, dz, xn, yn, zn)
        dtoc3(xn, yn, zn, cr, ct, cz)
    End Sub
    Sub ppmov3(ByVal pro, ByVal peo, ByVal ppo, ByVal dx, ByVal dy, ByVal dz, ByRef pr, ByRef pe, ByRef pp)
        '
        '   ベクトル移動前の座標
        '   pr,  : 移動前の座標
        '   tho, : 円筒座標
        '   xm, ym : ベクトルの成分
        '   r,   : 移動後の座標
        '   t
        '
        '.bas 追記
        '
        Dim xo As Double, yo As Double, zo As Double
        Dim xn As Double, yn As Double, zn As Double

        ' Round trip through rectangular form. pe and pp come back in the ranges that dtop3 gives.
        ptod3(pro, peo, ppo, xo, yo, zo)
        dpmov3(xo, yo, zo, dx, dy, dz, xn, yn, zn)
        dtop3(xn, yn, zn, pr, pe, pp)
    End Sub
    Sub drot3(ByVal dxo, ByVal dyo, ByVal dzo, ByVal phai, ByVal thet, ByVal psai, ByRef dx, ByRef dy, ByRef dz)
        '
        '   直交座標系の３軸中心の回転
        '   dxo,
        '   dyo,
        '   dzo : 回転する前の座標
        '   phai, 　　　x軸回転角
        '   thet, 　　　y軸回転角
        '   psai :  　　z軸回転角
        '   dx,
        '   dy,
        '   dz :　　　　回転後の座標
        '
        '.bas 追記
        '
        Dim cx As Double, cy As Double, cz As Double
        Dim sx As Double, sy As Double, sz As Double

        Call dtor(phai, cx)
        Call dtor(thet, cy)
        Call dtor(psai, cz)
        ' sx, sy, sz hold the cosines and cx, cy, cz the sines, opposite to what the names
        ' suggest.
        sx = Math.Cos(cx)
        sy = Math.Cos(cy)
        sz = Math.Cos(cz)
        cx = Math.Sin(cx)
        cy = Math.Sin(cy)
        cz = Math.Sin(cz)
        ' With all three angles 0 this is the identity. With only psai = 90, (1, 0, 0) becomes (0,
        ' -1, 0).
        dx = (sx * sz - cx * sy * cz) * dxo + (cx * sz + sx * sy * cz) * dyo + cy * cz * dzo
        dy = ((-sx) * cz - cx * sy * sz) * dxo + ((-cx) * cz + sx * sy * sz) * dyo + cy * sz * dzo
        dz = cy * cx * dxo - cy * sx * dyo + sy * dzo

    End Sub
    Sub crot3(ByVal cro, ByVal cto, ByVal czo, ByVal phai, ByVal thet, ByVal psai, ByRef cr, ByRef ct, ByRef cz)
        '
        '   円筒座標系の回転
        '   dxo,
        '   dyo,
        '   dzo : 回転する前の座標
        '   phai, 　　　x軸回転角
        '   thet, 　　　y軸回転角
        '   psai :  　　z軸回転角
        '   dx,
        '   dy,
        '   dz :　　　　回転後の座標
        '
        '
        Dim dxo As Double, dyo As Double, dzo As Double
        Dim dx As Double, dy As Double, dz As Double

        ' Cylindrical input goes to rectangular form, is rotated, then converted back, so ct ends
        ' within -180..180.
        ctod3(cro, cto, czo, dxo, dyo, dzo)
        drot3(dxo, dyo, dzo, phai, thet, psai, dx, dy, dz)
        dtoc3(dx, dy, dz, cr, ct, cz)
    End Sub
    Sub prot3(ByVal pro, ByVal peo, ByVal ppo, ByVal phai, ByVal thet, ByVal psai, ByRef pr, ByRef pe, ByRef pp)
        '
        '   極座標系の回転
        '   dxo,
        '   dyo,
        '   dzo : 回転する前の座標
        '   phai, 　　　x軸回転角
        '   thet, 　　　y軸回転角
        '   psai :  　　z軸回転角
        '   dx,
        '   dy,
        '   dz :　　　　回転後の座標
        '
        '
        Dim dxo As Double, dyo As Double, dzo As Double
        Dim dx As Double, dy As Double, dz As Double

        ' Spherical input goes to rectangular form, is rotated, then converted back, so the
        ' results follow the ranges of dtop3.
        ptod3(pro, peo, ppo, dxo, dyo, dzo)
        drot3(dxo, dyo, dzo, phai, thet, psai, dx, dy, dz)
        dtop3(dx, dy, dz, pr, pe, pp)
    End Sub
End Module
