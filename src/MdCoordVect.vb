''' <summary>
''' Coordinate geometry helpers: an arctangent in degrees over the full circle, plane coefficients
''' through three points, conversion of a point given in a numbered coordinate system into base
''' coordinates, and the vector between two points. BakMoveRotate and Rotate share one path. The
''' system number is mapped through InIdx to a Cs record, the point is turned from rectangular,
''' cylindrical or spherical form into Cartesian form, and it is then rotated by that record's X, Y
''' and Z angles. Only BakMoveRotate then adds the record's origin offset. System number 0 passes
''' the point through unchanged.
''' </summary>
Module MdCoordVect

    '------------------------------------------------------
    ' アークタンジェントの角度（度）を計算する
    '　　入力：x,y      x座標、y座標
    '　　戻値：Double   アークタンジェント（度）
    '------------------------------------------------------
    Public Function AtanDeg(ByVal x, ByVal y) As Double

        Dim a As Double
        a = Math.Atan(y / x) * 180 / Math.PI
        If x < 0 AndAlso y < 0 Then
            a = a + 180
        ElseIf x < 0 Then
            a = a + 180
        ElseIf y < 0 Then
            a = a + 360
        End If
        Return a

    End Function

    '------------------------------------------------------------------ 
    '　座標値（Ｘ,Ｙ,Ｚ）表される点Ａ,Ｂ,Ｃを通る平面を求める。
    '　その３次元一般式（aX+bY+cZ+d=0）の係数a,b,c,dを求める。
    '------------------------------------------------------------------ 
    Public Sub Plane3pVect(ByVal Ax As Double, ByVal Ay As Double, ByVal Az As Double, ByVal Bx As Double, ByVal By As Double, ByVal Bz As Double, ByVal Cx As Double, ByVal Cy As Double, ByVal Cz As Double, ByRef a As Double, ByRef b As Double, ByRef c As Double, ByRef d As Double)

        a = (By - Ay) * (Cz - Az) - (Cy - Ay) * (Bz - Az)
        b = (Bz - Az) * (Cx - Ax) - (Cz - Az) * (Bx - Ax)
        c = (Bx - Ax) * (Cy - Ay) - (Cx - Ax) * (By - Ay)
        d = -(a * Ax + b * Ay + c * Az)

    End Sub

    '----------------------------------------------------------------------------------
    '　機能：座標移動＆回転変換する
    '　引数：cp     　　   （I) 座標系番号
    '　　：x            （I) x方向座標値
    '　　：y            （I) y方向座標値
    '　　：z            （I) z方向座標値
    '　　：mx           （O) 基本座標系変換なしのx座標
    '　　：my           （O) 基本座標系変換なしのy座標
    '　　：mz           （O) 基本座標系変換なしのz座標
    '—----------------------------------------------------------------------------------
    Sub BakMoveRotate(ByVal cp As Integer, ByVal x As Double, ByVal y As Double, ByVal z As Double, ByRef mx As Double, ByRef my As Double, ByRef mz As Double)

        ' System 0 is the base system, so it skips the lookup in InIdx and Cs.
        If cp = 0 Then
            mx = x
            my = y
            mz = z
            Exit Sub
        End If

        Dim ncs As Integer = InIdx(cp).Cs
        With Cs(ncs)
            Dim dx As Double, dy As Double, dz As Double
            Dim r As Double

            ' 座標系の種類別　最初の回転値計算
            Select Case .type
                Case 0 '直交座標系
                    dx = x
                    dy = y
                    dz = z
                Case 1 '円筒座標系
                    r = y * Math.PI / 180
                    dx = x * Math.Cos(r)
                    dy = x * Math.Sin(r)
                    dz = z
                Case 2 '球面座標系
                    Dim rr As Double
                    r = y * Math.PI / 180
                    rr = z * Math.PI / 180
                    dx = x * Math.Sin(rr) * Math.Cos(r)
                    dy = x * Math.Sin(rr) * Math.Sin(r)
                    dz = x * Math.Cos(rr)
            End Select

            Dim rad_x As Double = .rotx * Math.PI / 180 'X軸回りの回転
            Dim rad_y As Double = .roty * Math.PI / 180 'Y軸回りの回転
            Dim rad_z As Double = .rotz * Math.PI / 180 'Z軸回りの回転

            Dim cos_x As Double = Math.Cos(rad_x)
            Dim cos_y As Double = Math.Cos(rad_y)
            Dim cos_z As Double = Math.Cos(rad_z)
            Dim sin_x As Double = Math.Sin(rad_x)
            Dim sin_y As Double = Math.Sin(rad_y)
            Dim sin_z As Double = Math.Sin(rad_z)

            '回転結果
            mx = cos_y * cos_z * dx + (sin_x * sin_y * cos_z - cos_x * sin_z) * dy + (cos_x * sin_y * cos_z + sin_x * sin_z) * dz
            my = cos_y * sin_z * dx + (sin_x * sin_y * sin_z + cos_x * cos_z) * dy + (cos_x * sin_y * sin_z - sin_x * cos_z) * dz
            mz = -sin_y * dx + sin_x * cos_y * dy + cos_x * cos_y * dz

            '平行移動
            mx = mx + .x
            my = my + .y
            mz = mz + .z

        End With

    End Sub

    '----------------------------------------------------------------------------------
    '　機能：回転変換する
    '　引数：cp     　　   （I) 座標系番号
    '　　：x            （I) x方向座標値
    '　　：y            （I) y方向座標値
    '　　：z            （I) z方向座標値
    '　　：mx           （O) 基本座標系変換なしのx方向座標
    '　　：my           （O) 基本座標系変換なしのy方向座標
    '　　：mz           （O) 基本座標系変換なしのz方向座標
    '—----------------------------------------------------------------------------------
    Public Sub Rotate(ByVal cp As Integer, ByVal x As Double, ByVal y As Double, ByVal z As Double, ByRef mx As Double, ByRef my As Double, ByRef mz As Double)

        If cp = 0 Then
            mx = x
            my = y
            mz = z
            Exit Sub
        End If

        Dim ncs As Integer = InIdx(cp).Cs
        With Cs(ncs)
            Dim dx As Double, dy As Double, dz As Double
            Dim r As Double

            ' 座標系の種類別　最初の回転値計算
            Select Case .type
                Case 0 '直交座標系
                    dx = x
                    dy = y
                    dz = z
                Case 1 '円筒座標系
                    r = y * Math.PI / 180
                    dx = x * Math.Cos(r)
                    dy = x * Math.Sin(r)
                    dz = z
                Case 2 '球面座標系
                    Dim rr As Double
                    r = y * Math.PI / 180
                    rr = z * Math.PI / 180
                    dx = x * Math.Sin(rr) * Math.Cos(r)
                    dy = x * Math.Sin(rr) * Math.Sin(r)
                    dz = x * Math.Cos(rr)
            End Select

            Dim rad_x As Double = .rotx * Math.PI / 180 'X軸回りの回転
            Dim rad_y As Double = .roty * Math.PI / 180 'Y軸回りの回転
            Dim rad_z As Double = .rotz * Math.PI / 180 'Z軸回りの回転

            Dim cos_x As Double = Math.Cos(rad_x)
            Dim cos_y As Double = Math.Cos(rad_y)
            Dim cos_z As Double = Math.Cos(rad_z)
            Dim sin_x As Double = Math.Sin(rad_x)
            Dim sin_y As Double = Math.Sin(rad_y)
            Dim sin_z As Double = Math.Sin(rad_z)

            '回転変換
            mx = cos_y * cos_z * dx + (sin_x * sin_y * cos_z - cos_x * sin_z) * dy + (cos_x * sin_y * cos_z + sin_x * sin_z) * dz
            my = cos_y * sin_z * dx + (sin_x * sin_y * sin_z + cos_x * cos_z) * dy + (cos_x * sin_y * sin_z - sin_x * cos_z) * dz
            mz = -sin_y * dx + sin_x * cos_y * dy + cos_x * cos_y * dz

        End With

    End Sub

    '---------------------------------------------------------------------------------- 
    '　機能：２点間のベクトルを求める
    '　引数：iRota    （I) 回転変換の有無 0:基本座標系変換なしの座標値
    '        ：Origin   （I) 始点
    '　　　：Tip      （I) 終点
    '　　　：Vect     （O) ベクトル 
    '—----------------------------------------------------------------------------------
    Public Sub CalcVect(ByVal iRota As Integer, ByVal Origin() As Double, ByVal Tip() As Double, ByVal Vect() As Double)

        Dim s(2) As Double, e(2) As Double
        ' A value of 0 copies the points as given, while 1 and 2 first pass each point through
        ' ctod3 or ptod3. Any other value leaves s and e at zero, which makes Vect zero.
        Select Case iRota
            Case 0
                For i As Integer = 0 To 2
                    s(i) = Origin(i)
                    e(i) = Tip(i)
                Next
            Case 1
                ctod3(Origin(0), Origin(1), Origin(2), s(0), s(1), s(2))
                ctod3(Tip(0), Tip(1), Tip(2), e(0), e(1), e(2))
            Case 2
                ptod3(Origin(0), Origin(1), Origin(2), s(0), s(1), s(2))
                ptod3(Tip(0), Tip(1), Tip(2), e(0), e(1), e(2))
        End Select

        ' Vect is passed ByVal, but an array is a reference type, so the caller's array, which
        ' needs at least three elements, receives Tip minus Origin.
        For i As Integer = 0 To 2
            Vect(i) = e(i) - s(i)
        Next

    End Sub

End Module
