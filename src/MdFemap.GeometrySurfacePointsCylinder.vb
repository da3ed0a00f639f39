' Builds FEMAP surfaces for entries of Gm: a flat rectangle and a closed surface of revolution
' made from two halves. Each routine first creates the shape at the origin in local axes. It then
' uses feRotateBy and feAlignTo to place the shape with the entry's points, and stores surface ids
' back on the entry. Both routines return an empty string on success and a Japanese message
' otherwise, so callers test the result length. Surface and curve ids are predicted with
' Info_NextID before creation, so nothing else may be created in FEMAP between the prediction and
' the call.
Option Strict Off
Option Explicit On
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports BELVOZA.MdCui
Imports BELVOZA.MdFIpl
Imports BELVOZA.MdFemapZSet
Imports BELVOZA.Z_PROPERTY
Imports BELVOZA.MdFemapFix
Imports BELVOZA.Z_SELECT
Imports BELVOZA.MdFemapLoad
Imports femapConst = femap.zDataType
Partial Module MdFemap
#Region "ジオメトリー==============================================="

    ''' <summary>
    ''' Creates a Width by Hei rectangle centred on the origin in the XY plane. It then turns local
    ''' X toward point0→point1 and local Y toward point0→point2, and moves the origin to point0. p1
    ''' and p2 are overwritten as work arrays. The surface is addressed through .fidx, which this
    ''' function does not set.
    ''' </summary>
    Public Function FemapGeometrySurfacePoints(ByVal idx As Integer, ByVal p1() As Double, ByVal p2() As Double, ByVal fePt As Object) As String
        Try
            With Gm(idx)
                Dim vx(3) As Double
                Dim vy(3) As Double
                Dim vz(3) As Double
                Dim vv(2) As Double
                Dim va(2) As Double
                Dim vn1(2) As Double
                Dim vn2(2) As Double
                Dim vn3(2) As Double
                Dim vn4(2) As Double
                ' Type 106 takes its three placement points from Po through the entry's lid
                ' indices, and type 126 takes them from c1..c3. Any other type leaves all three
                ' points at zero.
                Select Case .iType
                    Case 106
                        For i As Integer = 0 To 2
                            vx(i) = Po(InIdx(.lid(i)).Po).x
                            vy(i) = Po(InIdx(.lid(i)).Po).y
                            vz(i) = Po(InIdx(.lid(i)).Po).z
                        Next
                    Case 126
                        vx(0) = .c1(0) : vy(0) = .c1(1) : vz(0) = .c1(2)
                        vx(1) = .c2(0) : vy(1) = .c2(1) : vz(1) = .c2(2)
                        vx(2) = .c3(0) : vy(2) = .c3(1) : vz(2) = .c3(2)
                End Select
                ' Corners run counter-clockwise from (+W/2,-H/2); e.g. Width 4 and Hei 2 give
                ' (2,-1), (2,1), (-2,1), (-2,-1).
                vn1(0) = .Width / 2 : vn1(1) = -.Hei / 2 : vn1(2) = 0
                vn2(0) = .Width / 2 : vn2(1) = .Hei / 2 : vn2(2) = 0
                vn3(0) = -.Width / 2 : vn3(1) = .Hei / 2 : vn3(2) = 0
                vn4(0) = -.Width / 2 : vn4(1) = -.Hei / 2 : vn4(2) = 0
                rc = femap.feSurfaceCorners(True, vn1, vn2, vn3, vn4)
                If rc = 0 Then
                    FemapGeometrySurfacePoints = "サーフェイスid:" & .id & "が作成できませんでした。"
                    Exit Function
                End If

                p1(0) = 0 : p1(1) = 0 : p1(2) = 0
                p2(0) = vx(0) : p2(1) = vy(0) : p2(2) = vz(0)
                vv(0) = 1 : vv(1) = 0 : vv(2) = 0
                va(0) = vx(1) - vx(0) : va(1) = vy(1) - vy(0) : va(2) = vz(1) - vz(0)
                ' The first call turns local X onto the first edge and keeps the origin. The
                ' second turns local Y onto the second edge and moves the origin to point0, so the
                ' order matters.
                rc = femap.feAlignTo(femapConst.FT_SURFACE, -.fidx, p1, vv, p1, va)
                vv(0) = 0 : vv(1) = 1 : vv(2) = 0
                va(0) = vx(2) - vx(0) : va(1) = vy(2) - vy(0) : va(2) = vz(2) - vz(0)
                rc = femap.feAlignTo(femapConst.FT_SURFACE, -.fidx, p1, vv, p2, va)

            End With
            Return ""

        Catch ex As Exception
            Return "サーフェイスID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    Public Function FemapGeometrySurfaceCylinder(ByVal idx As Integer, ByVal Dvs() As Integer) As String
        Try
            With Gm(idx)
                Dim msg As String = ""
                Dim ndids(1) As Integer
                Dim fdids(1) As Integer
                Dim vv1(2) As Double
                Dim va(2) As Double
                Dim vortex As Double
                Dim ang1 As Double
                Dim pt1(2) As Double
                Dim pt2(2) As Double
                Dim p1(2) As Double
                Dim p2(2) As Double
                ' vortex is the c1-c2 distance and serves as the height. E.g. c1=(0,0,0),
                ' c2=(0,0,10), Rad=3 and RadT=3 give a profile line from (3,0,0) to (3,10,0). With
                ' RadT=0 the line ends on the Y axis instead.
                vortex = Math.Sqrt((.c2(0) - .c1(0)) ^ 2 + (.c2(1) - .c1(1)) ^ 2 + (.c2(2) - .c1(2)) ^ 2)
                pt1(0) = .Rad : pt1(1) = 0 : pt1(2) = 0
                pt2(0) = .RadT : pt2(1) = vortex : pt2(2) = 0
                ' The two identical profile lines are expected to receive consecutive curve ids
                ' starting at the predicted next id.
                ndids(0) = femap.Info_NextID(femapConst.FT_CURVE)
                ndids(1) = ndids(0) + 1
                rc = femap.feLinePoints(False, pt1, pt2, flMessages)
                rc = femap.feLinePoints(False, pt1, pt2, flMessages)
                pt1(0) = 0 : pt1(1) = 0 : pt1(2) = 0
                pt2(0) = 0 : pt2(1) = 1 : pt2(2) = 0
                .nfidxs = 0
                Dim i As Integer
                For i = 0 To 1
                    .fidx = femap.Info_NextID(femapConst.FT_SURFACE)
                    fdids(.nfidxs) = femap.Info_NextID(femapConst.FT_SURFACE)
                    .nfidxs += 1
                    rc = femap.feSurfaceRevolve(-ndids(i), 180, pt1, pt2)
                    If rc = 0 Then
                        FemapGeometrySurfaceCylinder = "サーフェイスid:" & .id & "が作成できませんでした。"
                        Exit Function
                    End If
                    Dim nc As Integer
                    Dim cv() As Integer
                    msg = MdFemapModel.GetSurfaceCurve(.fidx, nc, cv)
                    If msg.Length <> 0 Then
                        FemapGeometrySurfaceCylinder = msg
                        Exit Function
                    End If
                    Dim iDiv As Integer
                    ' Maps each boundary-curve position to a Dvs entry. With RadT nonzero,
                    ' positions 0 and 2 use Dvs(0), 1 uses Dvs(1) and 3 uses Dvs(2); with RadT
                    ' zero, position 2 uses Dvs(1) and the others use Dvs(0).
                    For iD As Integer = 0 To nc - 1
                        If Gm(idx).RadT <> 0 Then
                            Select Case iD
                                Case 0, 2
                                    iDiv = 0
                                Case 1
                                    iDiv = 1
                                Case 3
                                    iDiv = 2
                            End Select
                        Else
                            If iD = 2 Then
                                iDiv = 1
                            Else
                                iDiv = 0
                            End If
                        End If
                        msg = FemapCurveSize(cv(iD), Dvs(iDiv))
                        If msg.Length <> 0 Then
                            FemapGeometrySurfaceCylinder = "サーフェイスを構成するカーブの分割でエラーが発生しました。" & vbLf _
                                & "サーフェイスID:" & Gm(idx).id & " FemapカーブID:" & cv(iD)
                            Exit Function
                        End If
                    Next
                Next i


                .fidxs = fdids
                '面を回転
                vv1(0) = 0 : vv1(1) = 1 : vv1(2) = 0
                ' Turning the second half 180 degrees about Y places it opposite the first half,
                ' closing the revolution.
                rc = femap.feRotateBy(femapConst.FT_SURFACE, -fdids(.nfidxs - 1), pt1, vv1, 180.0, 0.0)
                ' RotateAngleVect fills va and ang1 from c1..c4. A nonempty message means those
                ' coordinates could not be used.
                msg = RotateAngleVect(.c1, .c2, .c3, .c4, va, ang1)
                If msg.Length <> 0 Then
                    FemapGeometrySurfaceCylinder = "サーフェイスID:" & Gm(idx).id & "の座標値をチェックして下さい。" & vbLf & msg
                    Exit Function
                End If
                ' p1 is still all zeros here, so both halves turn by ang1 about the Y axis through
                ' the origin before alignment.
                rc = femap.feRotateBy(femapConst.FT_SURFACE, -fdids(.nfidxs - 2), p1, vv1, ang1, 0.0)
                rc = femap.feRotateBy(femapConst.FT_SURFACE, -fdids(.nfidxs - 1), p1, vv1, ang1, 0.0)
                p1(0) = 0 : p1(1) = 0 : p1(2) = 0
                p2(0) = .c1(0) : p2(1) = .c1(1) : p2(2) = .c1(2)
                ' Local Y, the revolve axis, is turned onto va and the origin is moved to c1,
                ' which puts the base there.
                rc = femap.feAlignTo(femapConst.FT_SURFACE, -fdids(.nfidxs - 2), p1, vv1, p2, va)
                rc = femap.feAlignTo(femapConst.FT_SURFACE, -fdids(.nfidxs - 1), p1, vv1, p2, va)
            End With
            Return ""
        Catch ex As Exception
            Return "サーフェイスID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

#End Region

End Module
