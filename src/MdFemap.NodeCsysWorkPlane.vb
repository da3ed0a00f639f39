' Sets the definition and output coordinate systems of FEMAP nodes, converts points between FEMAP
' coordinate systems, finds a rotation axis and angle from picked points, and builds and applies
' workplanes. SetWorkPlane fills each Ws entry's origin (gx, gy, gz) and axis arrays (VectX,
' VectY, VectZ) from its stored points. FemapCreateWorkPlane later copies one entry into FEMAP's
' active workplane, so SetWorkPlane must run first for any non-zero Id. SetWorkPlane uses
' FemapMoveRotate to bring picked points into coordinate system 0. RotateAngleVect and
' SetWorkPlane build their axes with the same pair of Plane3pVect calls followed by normalization,
' and most functions here report failure through a returned string that is empty on success.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread
Imports System.Math
Imports FarPoint.Win.Spread.Model
Imports FarPoint.CalcEngine


Partial Module MdFemap

    '------------------------------------------------------------------------------------------------
    '   名称:   FemapNodeCsysSet      
    '   機能:  Femap上にノードの入出力座標系を設定します
    '   返り値：なし           
    '------------------------------------------------------------------------------------------------
    Public Function FemapNodeCsysSet(ByVal feNd As Object, ByVal defCsys As Integer,
                                        ByVal outCsys As Integer, ByVal nNode As Integer,
                                        ByVal Node() As Integer) As Object
        ' Each listed node is loaded into feNd, changed and written back with Put. The output
        ' system is always set to Abs(outCsys), but the definition system changes only when
        ' defCsys is negative, so defCsys = -4 sets system 4 and defCsys = 4 leaves the node's
        ' system as it was.
        Dim i As Integer

        ' Any non-zero nNode enters the block; a negative count makes the loop run zero times, and
        ' there is no Try, so an nNode larger than the Node array raises an index error to the
        ' caller.
        If nNode Then
            For i = 0 To nNode - 1
                ' Get loads the node's current data, so Put writes back its other fields unchanged
                ' along with the new coordinate systems.
                rc = feNd.Get(Node(i))
                If defCsys < 0 Then                             '座標入力座標系以外にすることを指示
                    feNd.defCSys = Abs(defCsys)
                End If
                feNd.outCsys = Abs(outCsys)
                feNd.Put(Node(i))
            Next i
        End If
    End Function

    '------------------------------------------------------------------------------------------------
    '   名称:   FemapNodeInCsys
    '   機能：  ノードの入力座標系の設定                   
    '   返り値： 空白以外 → エラー
    '------------------------------------------------------------------------------------------------
    Public Function FemapNodeInCsys(ByVal id As Integer, ByVal nNode As Integer,
                                       ByVal Node() As Integer) As String
        ' Loads, sets and stores each node through the application's fenode object. An id or nNode
        ' of 0 changes nothing and still returns an empty string, and unlike FemapNodeCsysSet the
        ' id is written as given, without Abs.
        Dim i As Integer
        Dim femp As System.Object

        Try

            femp = femap.fenode
            If id <> 0 Then
                If nNode <> 0 Then
                    For i = 0 To nNode - 1
                        rc = femp.Get(Node(i))
                        femp.defCSys = id            '入力座標系
                        femp.Put(Node(i))
                    Next i
                End If
            End If
            femp = Nothing
            Return ""
        Catch ex As Exception
            ' Nodes processed before the exception keep their new system; the returned text
            ' carries the exception message and stack trace.
            Return "ノードの入力座標系設定中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    '------------------------------------------------------------------------------------------------
    '   名称:   FemapNodeOutCsys
    '   機能：  ノードの変位、反力の出力座標系の設定                   
    '   返り値： 空白以外 → エラー
    '------------------------------------------------------------------------------------------------
    Public Function FemapNodeOutCsys(ByVal id As Integer, ByVal nNode As Integer,
                                                  ByVal Node() As Integer) As String
        ' Same pattern as FemapNodeInCsys but writes outCsys; an id of 0 leaves every node
        ' unchanged.
        Dim i As Integer
        Dim femp As System.Object

        Try

            femp = femap.fenode
            If id <> 0 Then
                If nNode <> 0 Then
                    For i = 0 To nNode - 1
                        rc = femp.Get(Node(i))
                        femp.outCsys = id             '出力座標系
                        femp.Put(Node(i))
                    Next i
                End If
            End If
            femp = Nothing
            Return ""
        Catch ex As Exception
            Return "ノードの出力座標系設定中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    '------------------------------------------------------------------------------------------------
    '   名称:   GetnodeCsysId
    '   機能：  登録されノードがどの座標系に含まれるかを求める                   
    '   返り値：登録されたノードが座標系に含まれればID
    '------------------------------------------------------------------------------------------------
    Public Function GetNodeCsysId(ByVal iType As Integer, ByVal id As Integer) As Integer
        ' Scans Ln(1) through Ln(num.LocalId) in order and returns the first index whose iType
        ' matches and whose p array contains id, so if Ln(2) and Ln(5) both qualify, 2 is
        ' returned; with no match the 0 set below is returned.
        Dim n As Integer

        GetNodeCsysId = 0
        For n = 1 To num.LocalId
            With Ln(n)
                If .iType = iType Then
                    For i = 0 To .p.Length - 1
                        If .p(i) = id Then
                            Return n
                        End If
                    Next
                End If
            End With
        Next n
        Return GetNodeCsysId
    End Function

    '----------------------------------------------------------------------------------------------------------
    '　名称：FemapMoveRotate                                 
    '  機能：Femap座標系で座標変換をする
    '  返り値：なし
    '----------------------------------------------------------------------------------------------------------   

    Public Sub FemapMoveRotate(ByVal ISysCoord As Integer, ByVal OSysCoord As Integer,
                               ByVal x As Double, ByVal y As Double, ByVal z As Double,
                               ByRef mx As Double, ByRef my As Double, ByRef mz As Double)
        Dim iError As Integer
        Dim p(2) As Double
        Dim m() As Double

        ' Only the input system is made positive, so ISysCoord = -5 with OSysCoord = 5 counts as
        ' the same system and the point is copied unchanged, while OSysCoord = -5 still goes
        ' through feCoordTransform.
        ISysCoord = Abs(ISysCoord)
        If ISysCoord <> OSysCoord Then
            p(0) = x : p(1) = y : p(2) = z
            ' feCoordTransform fills m with the point expressed in OSysCoord and returns a status
            ' code.
            iError = femap.feCoordTransform(ISysCoord, p, OSysCoord, m)
            ' Status 4 is the case the message reports as a missing coordinate system ID, and End
            ' terminates the whole application; any other status goes on to read m.
            If iError = 4 Then
                MessageBox.Show("Femap座標系で座標変換で発生しました。FEMAPに座標系IDがありません。プログラムを見直してください。" & vbLf &
                                 "変換前ID:" & ISysCoord & "、変換後ID:" & OSysCoord & "です。", "プログラムエラー",
                                 MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End
            End If
            mx = m(0) : my = m(1) : mz = m(2)
        Else
            mx = x : my = y : mz = z
        End If
    End Sub

    '----------------------------------------------------------------------------------------------------------
    '　名称：RotateAngleVect                               
    '  機能：回転軸と回転角を求める
    '  返り値：空白以外 →エラー発生
    '----------------------------------------------------------------------------------------------------------   
    Public Function RotateAngleVect(ByVal c1 As Double(), ByVal c2 As Double(), ByVal c3 As Double(),
                                    ByVal c4 As Double(), ByVal Vect() As Double,
                                    ByRef angle As Double) As String

        ' Takes c1→c2 as the rotation axis and c3→c4 as a second direction, both moved to start at
        ' a common origin at index 0. Vect is filled element by element, so the caller must pass
        ' an array of at least three elements.
        Dim tx(3), ty(3), tz(3) As Double
        Dim m, angle1 As Double
        Dim onRight As Double
        Dim vec(2), uni(2), vz(2) As Double

        Try

            ' If c1 equals c2, index 1 has zero length and the loop below returns an error, so the
            ' division by m at the end is never reached with m = 0.
            m = Sqrt((c2(0) - c1(0)) ^ 2 + (c2(1) - c1(1)) ^ 2 + (c2(2) - c1(2)) ^ 2)

            ' 1点目
            tx(0) = 0 : ty(0) = 0 : tz(0) = 0
            ' 2点目
            tx(1) = c2(0) - c1(0) : ty(1) = c2(1) - c1(1) : tz(1) = c2(2) - c1(2)
            '3点目
            tx(2) = c4(0) - c3(0) : ty(2) = c4(1) - c3(1) : tz(2) = c4(2) - c3(2)

            '   ピック順で法線を作るように座標系を合わせる

            Plane3pVect(tx(0), ty(0), tz(0), tx(1), ty(1), tz(1), tx(2), ty(2), tz(2), tx(3), ty(3), tz(3), onRight)
            ' The first call takes indices 0 to 2 and passes index 3 last; this call passes 0, 3,
            ' 1 and puts index 2 last. The normalization below needs indices 1 to 3 non-zero after
            ' both calls run in this order.
            Plane3pVect(tx(0), ty(0), tz(0), tx(3), ty(3), tz(3), tx(1), ty(1), tz(1), tx(2), ty(2), tz(2), onRight)

            '   単位ベクトルに
            For n = 1 To 3
                ' angle1 is only the vector length here; a zero length returns the error message
                ' and leaves angle and Vect untouched.
                angle1 = Sqrt(tx(n) * tx(n) + ty(n) * ty(n) + tz(n) * tz(n))
                If angle1 = 0 Then
                    RotateAngleVect = "サーフェイスの座標値からベクトルを求める箇所でエラーが発生しました。"
                    Exit Function
                End If
                ' The arrays are split by component, not by vector: vec holds the x parts of
                ' vectors 1 to 3 and uni the y parts, so vec(1) and uni(1) are the x and y of
                ' vector 2.
                vec(n - 1) = tx(n) / angle1 : uni(n - 1) = ty(n) / angle1 : vz(n - 1) = tz(n) / angle1
            Next
            angle = AtanDeg(vec(1), uni(1))

            '回転軸を単項ベクトル化
            Vect(0) = (c2(0) - c1(0)) / m : Vect(1) = (c2(1) - c1(1)) / m : Vect(2) = (c2(2) - c1(2)) / m
            Return ""
        Catch ex As Exception
            Return "回転軸ベクトル成分と回転角の計算でエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    '----------------------------------------------------------------------------------------------------------
    '　名称：FemapCreateWorkPlane(Id As Integer) As String
    '  返り値：空白以外 →エラー発生
    '----------------------------------------------------------------------------------------------------------   
    Public Function FemapCreateWorkPlane(ByVal Id As Integer) As String
        ' Id 0 resets FEMAP's workplane to the global origin and axes; any other Id copies the
        ' origin and axes that SetWorkPlane stored in the matching Ws entry. ErrMsg is never
        ' changed, so success always returns an empty string.
        Dim ErrMsg As String = ""
        Try

            ' This lookup runs before the Id check, so InIdx(0) is also evaluated when Id is 0.
            Dim WsIdx As Integer = InIdx(Id).Ws
            If Id = 0 Then   'ワークプレーンの原点を(0,0,0)にする。
                Dim PX(2), PY(2), PZ(2) As Double
                Dim n As Integer

                PX(0) = 1 : PX(1) = 0 : PX(2) = 0
                PY(0) = 0 : PY(1) = 1 : PY(2) = 0
                PZ(0) = 0 : PZ(1) = 0 : PZ(2) = 1

                femap.Info_WorkplaneOrigin(0) = 0.0
                femap.Info_WorkplaneOrigin(1) = 0.0
                femap.Info_WorkplaneOrigin(2) = 0.0
                For n = 0 To 2

                    femap.Info_WorkplaneX(n) = PX(n)
                    femap.Info_WorkplaneY(n) = PY(n)
                    femap.Info_WorkplaneZ(n) = PZ(n)

                Next n

                femap.Pref_RenderRotate(17) = False                 'femap上のワークプレーンの表示を制限する
            Else
                ' The axes are copied exactly as SetWorkPlane stored them, without normalizing
                ' here.
                With Ws(WsIdx)
                    femap.Info_WorkplaneOrigin(0) = .gx
                    femap.Info_WorkplaneOrigin(1) = .gy
                    femap.Info_WorkplaneOrigin(2) = .gz
                    For n = 0 To 2
                        femap.Info_WorkplaneX(n) = .VectX(n)
                        femap.Info_WorkplaneY(n) = .VectY(n)
                        femap.Info_WorkplaneZ(n) = .VectZ(n)
                    Next n

                    femap.Pref_RenderRotate(17) = True                 'femap上のワークプレーンを案内表示する

                End With
            End If
            Return ErrMsg
        Catch ex As Exception
            Return "ワークプレーンの作成中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' ワークプレーンの設定
    ''' </summary>
    Public Function SetWorkPlane() As String
        ' For each Ws(1..num.WorkSys) entry, reads up to three points in global coordinates and
        ' stores the first as the origin. The axes come from a fixed set for iType -3, -2 and -1,
        ' or from the plane through the points for iType 1 and 2; iType 0 and other values end
        ' with all-zero axes.
        Dim i As Integer
        Dim gx(3) As Double
        Dim gy(3) As Double
        Dim gz(3) As Double
        Dim vectX() As Double
        Dim vectY() As Double
        Dim vectZ() As Double
        Dim onRight As Double

        Dim n As Double
        Dim id As Integer

        Try

            For i = 1 To num.WorkSys
                ' New arrays are needed on each pass because .VectX = vectX stores the array
                ' reference; reusing one array would leave every workplane sharing the last axes
                ' computed.
                ReDim vectX(2)
                ReDim vectY(2)
                ReDim vectZ(2)

                With Ws(i)
                    id = .id
                    Select Case .iType
                        Case -3 To 1
                            Dim k As Integer
                            For k = 0 To 2
                                Select Case .type
                                    Case 0
                                        gx(k) = .x(k)
                                        gy(k) = .y(k)
                                        gz(k) = .z(k)
                                    Case 1
                                        ctod3(.x(k), .y(k), .z(k), gx(k), gy(k), gz(k))
                                    Case 2
                                        ptod3(.x(k), .y(k), .z(k), gx(k), gy(k), gz(k))
                                End Select
                                ' The read stops after point 0 only for the first workplane with a
                                ' negative iType; later negative entries still read all three
                                ' points.
                                If i = 1 Then If .iType < 0 Then Exit For
                            Next
                        ' Each point ID in .p is found through InIdx and converted from its own
                        ' system .cp to system 0.
                        Case 2
                            Dim m1 As Integer
                            For k = 0 To 2
                                m1 = .p(k)
                                With Po(InIdx(m1).Po)
                                    FemapMoveRotate(.cp, 0, .x, .y, .z, gx(k), gy(k), gz(k))
                                End With
                            Next
                        ' Here nothing is read, so the origin below takes whatever gx(0) still
                        ' holds from an earlier workplane, or 0 for the first one.
                        Case Else
                    End Select

                    'ワークプレーンの原点にのベクトルを未設定のため追加

                    .gx = gx(0)
                    ' The origin is saved in global coordinates before the subtraction below
                    ' shifts point 0 to zero.
                    .gy = gy(0)
                    .gz = gz(0)

                    '原点設定後ワークプレーンベクトルを設定
                    Select Case .iType
                        ' The fixed sets are the global XY plane (-3), the XZ plane with Z along
                        ' -Y (-2), and the YZ plane with X along global Y (-1).
                        Case -3
                            vectX(0) = 1 : vectX(1) = 0 : vectX(2) = 0
                            vectY(0) = 0 : vectY(1) = 1 : vectY(2) = 0
                            vectZ(0) = 0 : vectZ(1) = 0 : vectZ(2) = 1
                        Case -2
                            vectX(0) = 1 : vectX(1) = 0 : vectX(2) = 0
                            vectY(0) = 0 : vectY(1) = 0 : vectY(2) = 1
                            vectZ(0) = 0 : vectZ(1) = -1 : vectZ(2) = 0
                        Case -1
                            vectX(0) = 0 : vectX(1) = 1 : vectX(2) = 0
                            vectY(0) = 0 : vectY(1) = 0 : vectY(2) = 1
                            vectZ(0) = 1 : vectZ(1) = 0 : vectZ(2) = 0
                    End Select

                    If (.iType = 1) Or (.iType = 2) Then
                        Dim k As Integer
                        ' The loop counts down so point 0 is subtracted from itself last; counting
                        ' up would zero gx(0) first and leave points 1 and 2 untranslated. For
                        ' example, x values 5, 8, 5 become 0, 3, 0.
                        For k = 2 To 0 Step -1
                            gx(k) = gx(k) - gx(0)
                            gy(k) = gy(k) - gy(0)
                            gz(k) = gz(k) - gz(0)
                        Next

                        Plane3pVect(gx(0), gy(0), gz(0), gx(1), gy(1), gz(1), gx(2), gy(2), gz(2), gx(3), gy(3), gz(3), onRight)
                        ' As in RotateAngleVect, X follows point 0 to point 1, while indices 2 and
                        ' 3, produced by these calls, become Y and Z after normalization.
                        Plane3pVect(gx(0), gy(0), gz(0), gx(3), gy(3), gz(3), gx(1), gy(1), gz(1), gx(2), gy(2), gz(2), onRight)

                        '単位ベクトル
                        For k = 1 To 3
                            n = Sqrt(gx(k) * gx(k) + gy(k) * gy(k) + gz(k) * gz(k))
                            ' A zero-length axis, such as point 1 coinciding with point 0, returns
                            ' at once: earlier workplanes keep their results and later ones are
                            ' not processed.
                            If n = 0 Then
                                Return "ワークプレーンID:" & id & "の原点とベクトルを作成中にエラーが発生しました。" & vbLf &
                                       "座標値をチェックして下さい。"
                            Else
                                gx(k) /= n
                                gy(k) /= n
                                gz(k) /= n
                            End If
                        Next
                        vectX(0) = gx(1) : vectX(1) = gy(1) : vectX(2) = gz(1)
                        vectY(0) = gx(2) : vectY(1) = gy(2) : vectY(2) = gz(2)
                        vectZ(0) = gx(3) : vectZ(1) = gy(3) : vectZ(2) = gz(3)

                    End If
                    .VectX = vectX
                    .VectY = vectY
                    .VectZ = vectZ
                End With

            Next i
            Return ""
        Catch ex As Exception
            ' id is set at the start of each pass, so the message names the workplane being
            ' processed when the exception occurred.
            Return "ワークプレーンID:" & id & "の原点とベクトルを作成中に予期しないエラーが発生しました。" & vbLf &
                    ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
