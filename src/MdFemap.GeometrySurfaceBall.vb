' Builds a sphere surface set in Femap for one model entry, and sets element division counts on
' the edges of generated surfaces. The ball routine creates a temporary sphere solid at the origin
' and copies its six faces. It records the copy IDs in Gm(idx).fidx, fidxs and nfidxs, deletes the
' solid, then rotates and moves the copies onto the entry's coordinates. The division routine
' reads surface IDs stored in Gm(idx).fidx or fidxs, fetches each surface's curves and applies
' counts from Dvs. Both return an empty string on success and a Japanese error message otherwise,
' the same contract used for RotateAngleVect and FemapCurveSize.
Imports femap

Partial Module MdFemap

    ''' <summary>
    ''' Femap メッシュ要素を作成する
    ''' </summary>
    ''' <param name="idx">Gm配列のインデックス</param>
    ''' <param name="Dvs">辺の分割数</param>
    Public Function FemapGeometrySurfaceBall(ByVal idx As Integer, ByVal Dvs() As Integer) As String

        Try
            ' ボール・サーフェイスの設定
            Dim Gm_ As MdMain.ModelLine
            ' モデル用線要素の取得
            Gm_ = Gm(idx)

            ' Femap ソリッド・プリミティブを使用したサーフェイスの作成
            Dim msg As String = ""
            Dim ori As Double() = New Double(2) {}
            Dim sz As Double() = New Double(2) {}
            Dim ids As Integer() = New Integer(1) {}
            Dim szs As Integer() = New Integer(1) {}
            Dim SId As Integer
            Dim SvId As Integer
            Dim SNum As Integer
            Dim CId As Integer
            Dim CvId As Double
            Dim fidxs As Integer()
            Dim vc1 As Double() = New Double(2) {}
            Dim vc2 As Double() = New Double(2) {}
            Dim vc3 As Double() = New Double(2) {}
            Dim vc4 As Double() = New Double(2) {}
            Dim RotAngle As Double
            Dim theSolid As Object
            theSolid = femap.feSolid()
            Dim n As Integer
            Dim theSurfNode As Object
            theSurfNode = femap.feSurface()
            Dim theIdList As Object
            theIdList = femap.feSet()

            ' Femap ソリッド・プリミティブを使用する
            SId = femap.Info_NextID(zDataType.FT_SOLID)
            ' The next free solid and surface IDs are taken before creation, because the checks
            ' below expect the new solid and its faces to receive exactly these IDs.
            SvId = femap.Info_NextID(zDataType.FT_SURFACE)

            ' Femap 球ソリッド生成
            sz(0) = Gm_.Rad
            ' The primitive is built at the origin, since ori stays all zero, with sz(0) as the
            ' radius. A return code of 0 is treated as failure.
            rc = femap.feSolidPrimitive(0, 5, True, ori, sz, "")
            If rc = 0 Then
                Return "サーフェイスID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。" & vbLf &
                    "サーフェイスを作成するための球ソリッドが作成できませんでした。"
            End If

            ' Get the solid
            theSolid.last()
            ' After moving to the last solid, its ID must equal the predicted SId, which confirms
            ' that the newest solid is the one just made.
            If SId <> theSolid.id Then
                Return "サーフェイスID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。" & vbLf &
                    "サーフェイスを作成するための球ソリッド数が間違っています。"
            End If

            ' Get the surfaces
            SNum = femap.Info_NextID(zDataType.FT_SURFACE) - SvId
            ' The face count is the jump in the next free surface ID. For example, SvId 10 and a
            ' next ID of 16 give 6; any other count aborts.
            If SNum <> 6 Then
                Return "サーフェイスID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。" & vbLf &
                    "サーフェイスを作成するための球ソリッドのサーフェイス数が間違っています。"
            End If

            theIdList.clear()
            For n = 0 To SNum - 1
                theIdList.Add(SvId + n)
            Next

            ' vc3 is still all zero at this point, so the faces are copied in place with no
            ' offset.
            rc = femap.feGenerateCopy(zDataType.FT_SURFACE, theIdList.id, vc3, 0, False)
            ' SvId is reset to the first copy ID by counting back SNum from the next free ID,
            ' which assumes the copies took consecutive IDs. For example, a next ID of 22 with
            ' SNum 6 gives copies 16 to 21.
            SvId = femap.Info_NextID(zDataType.FT_SURFACE) - SNum

            ' サーフェイスを抽出する
            theIdList.clear()
            ' The set now holds the copied faces, and these are the ones rotated, aligned and
            ' stored in Gm below. The loop grows fidxs by one slot per face.
            For n = 0 To SNum - 1
                theIdList.Add(SvId + n)
                ReDim Preserve fidxs(n)
                Gm(idx).fidx = SvId + n
                fidxs(n) = Gm(idx).fidx
            Next
            ' After the loop, fidx is set to the second copied face (SvId + 1), replacing the last
            ' value written inside the loop.
            Gm(idx).fidx = SvId + 1
            Gm(idx).nfidxs = SNum
            Gm(idx).fidxs = fidxs

            ' Femap 球ソリッドの削除
            rc = femap.fedelete(zDataType.FT_SOLID, -theSolid.id)

            ' ベクトルの設定
            vc1(0) = 0
            ' vc1 is the Y axis. It serves as the rotation axis below and as the source direction
            ' for the alignment.
            vc1(1) = 1
            vc1(2) = 0
            CvId = Math.Sqrt(Math.Pow((Gm_.c2(0) - Gm_.c1(0)), 2) +
                    Math.Pow((Gm_.c2(1) - Gm_.c1(1)), 2) +
                    Math.Pow((Gm_.c2(2) - Gm_.c1(2)), 2))
            vc3(0) = 0
            vc3(1) = 0
            vc3(2) = 0

            ' 回転角度の計算と向きの確認
            msg = RotateAngleVect(Gm_.c1, Gm_.c2, Gm_.c3, Gm_.c4, vc2, RotAngle)
            If msg.Length <> 0 Then
                Return "サーフェイスID:" & Gm_.id & "の座標値をチェックして下さい。" & vbLf & msg
            End If

            ' サーフェイスの回転
            rc = femap.feRotateBy(zDataType.FT_SURFACE, theIdList.id,
                                  vc3, vc1, RotAngle, 0.0)

            ' サーフェイスの位置調整
            vc3(0) = 0
            vc3(1) = 0
            vc3(2) = 0
            vc4(0) = Gm_.c1(0)
            vc4(1) = Gm_.c1(1)
            vc4(2) = Gm_.c1(2)
            ' The alignment maps the origin to c1 and the Y axis vc1 onto vc2, so the sphere's
            ' centre lands on c1. The earlier rotation about Y fixes the turn around that axis,
            ' which aligning one vector to another leaves open.
            rc = femap.feAlignTo(zDataType.FT_SURFACE, theIdList.id,
                                 vc3, vc1, vc4, vc2)

            Return ""
        Catch ex As Exception
            ' Any exception is returned as a message carrying the entry ID, the exception text and
            ' the stack trace.
            Return "サーフェイスID:" & Gm(idx).id & "を作成中に予期しないエラーが発生しました。" & vbLf _
                & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' Sets division counts on the curves bounding surfaces already created for Gm(idx). A Dvs
    ''' value of -1 leaves that curve untouched, and an iType not listed below does nothing and
    ''' returns "".
    ''' </summary>
    Public Function FemapGeometrySurfaceCuveDivid(ByVal idx As Integer, ByVal id() As Integer, ByVal Dvs() As Integer) As String
        Try

            '　エラーメッセージ
            Dim msg As String = ""

            '　サーフェイスを構成するカーブを分割する
            Dim CNE As Integer
            Dim Cid() As Integer

            '　モデル用線要素の取得
            Dim Gm_ As MdMain.ModelLine = Gm(idx)

            Select Case Gm_.iType
                ' For these types, the curves of the single surface Gm_.fidx are fetched, and
                ' Dvs(n) is applied to Cid(n) by position. Cid must therefore hold at least as
                ' many curves as Dvs has entries.
                Case 81, 82, 83, 91, 100, 101, 102, 106, 126
                    '　Femapサーフェイスを構成するカーブIDの取得
                    msg = MdFemapModel.GetSurfaceCurve(Gm_.fidx, CNE, Cid)
                    If msg.Length <> 0 Then Return msg

                    '　ソートする
                    Select Case Gm_.iType
                        ' Types 81, 91, 106 and 126 sort the curves by ascending ID so that Dvs
                        ' positions follow ID order. Type 100 with exactly four counts reverses
                        ' the curve order instead.
                        Case 81, 91, 106, 126
                            '　2円間 または 楕円面の時
                            Array.Sort(Cid)
                        Case 100
                            If Dvs.Length = 4 Then
                                '　サーフェイスの逆順としてカーブを取得する
                                Array.Reverse(Cid)
                            End If
                    End Select

                    '　辺の分割数を設定する
                    For n As Integer = 0 To Dvs.Length - 1
                        If Dvs(n) = -1 Then Continue For
                        msg = FemapCurveSize(Cid(n), Dvs(n))
                        If msg.Length <> 0 Then
                            Return "サーフェイスを構成するカーブの分割でエラーが発生しました。" & vbLf &
                                "サーフェイスID:" & Gm_.id & " FemapカーブID:" & Cid(n)
                        End If
                    Next

                ' Each entry of id has one surface, taken from fidxs(n). With L = id.Length,
                ' Dvs(0..L-1) are the bottom circle counts per surface, Dvs(L) is a single top
                ' count for all surfaces, and Dvs(L+1+n) is applied to Cid(2). For example, L 4
                ' uses Dvs(0) to Dvs(8).
                Case 103
                    '　錐台面
                    For n As Integer = 0 To id.Length - 1
                        '　Femapサーフェイスを構成するカーブIDの取得
                        msg = MdFemapModel.GetSurfaceCurve(Gm_.fidxs(n), CNE, Cid)
                        If msg.Length <> 0 Then Return msg

                        '　辺の分割数を設定する
                        If Dvs(n) <> -1 Then ' 円（下面）
                            msg = FemapCurveSize(Cid(0), Dvs(n))
                            If msg.Length <> 0 Then
                                Return "サーフェイスを構成するカーブの分割でエラーが発生しました。" & vbLf &
                                    "サーフェイスID:" & Gm_.id & " FemapカーブID:" & Cid(0)
                            End If
                        End If
                        If Dvs(n + id.Length + 1) <> -1 Then ' 曲面（角錐台） ※nとの差は"1"
                            msg = FemapCurveSize(Cid(2), Dvs(n + id.Length + 1))
                            If msg.Length <> 0 Then
                                Return "サーフェイスを構成するカーブの分割でエラーが発生しました。" & vbLf &
                                    "サーフェイスID:" & Gm_.id & " FemapカーブID:" & Cid(2)
                            End If
                        End If
                        ' The one top value is applied to both Cid(1) and Cid(3) of every surface.
                        If Dvs(id.Length) <> -1 Then ' 円（上面）
                            msg = FemapCurveSize(Cid(1), Dvs(id.Length))
                            If msg.Length <> 0 Then
                                Return "サーフェイスを構成するカーブの分割でエラーが発生しました。" & vbLf &
                                    "サーフェイスID:" & Gm_.id & " FemapカーブID:" & Cid(1)
                            End If
                            msg = FemapCurveSize(Cid(3), Dvs(id.Length))
                            If msg.Length <> 0 Then
                                Return "サーフェイスを構成するカーブの分割でエラーが発生しました。" & vbLf &
                                    "サーフェイスID:" & Gm_.id & " FemapカーブID:" & Cid(3)
                            End If
                        End If
                    Next

                ' With L = id.Length, surface n takes Cid(0) from Dvs(n), Cid(1) from Dvs(L+n+1),
                ' Cid(2) from Dvs(2L+n+1) and, when it has four curves, Cid(3) from Dvs(L+n). For
                ' example, L 4 reads Dvs(0) to Dvs(12), and Cid(1) of surface 0 shares Dvs(5) with
                ' Cid(3) of surface 1.
                Case 104
                    '　矩形ダクト
                    For n As Integer = 0 To id.Length - 1
                        '　Femapサーフェイスを構成するカーブIDの取得
                        msg = MdFemapModel.GetSurfaceCurve(Gm_.fidxs(n), CNE, Cid)
                        If msg.Length <> 0 Then Return msg

                        '　辺の分割数を設定する
                        If Dvs(n) <> -1 Then ' 正方形（下面）
                            msg = FemapCurveSize(Cid(0), Dvs(n))
                            If msg.Length <> 0 Then
                                Return "サーフェイスを構成するカーブの分割でエラーが発生しました。" & vbLf &
                                    "サーフェイスID:" & Gm_.id & " FemapカーブID:" & Cid(0)
                            End If
                        End If
                        If Dvs(id.Length * 2 + n + 1) <> -1 Then ' 曲面（矩形ダクト） ※nとの差は"1"
                            msg = FemapCurveSize(Cid(2), Dvs(id.Length * 2 + n + 1))
                            If msg.Length <> 0 Then
                                Return "サーフェイスを構成するカーブの分割でエラーが発生しました。" & vbLf &
                                    "サーフェイスID:" & Gm_.id & " FemapカーブID:" & Cid(2)
                            End If
                        End If
                        If Dvs(id.Length + n + 1) <> -1 Then ' 正方形（上面）
                            msg = FemapCurveSize(Cid(1), Dvs(id.Length + n + 1))
                            If msg.Length <> 0 Then
                                Return "サーフェイスを構成するカーブの分割でエラーが発生しました。" & vbLf &
                                    "サーフェイスID:" & Gm_.id & " FemapカーブID:" & Cid(1)
                            End If
                        End If
                        ' Cid(3) is read only when CNE is 4, so surfaces with three curves skip
                        ' it.
                        If (CNE = 4) Then
                            If Dvs(id.Length + n + 0) <> -1 Then ' 矩形または台形
                                msg = FemapCurveSize(Cid(3), Dvs(id.Length + n + 0))
                                If msg.Length <> 0 Then
                                    Return "サーフェイスを構成するカーブの分割でエラーが発生しました。" & vbLf &
                                        "サーフェイスID:" & Gm_.id & " FemapカーブID:" & Cid(3)
                                End If
                            End If
                        End If
                    Next
            End Select
            Return ""
        Catch ex As Exception
            ' Exceptions, such as a Dvs or Cid index out of range, are returned as a message
            ' rather than thrown.
            Return "作成されたサーフェイスで追加されたカーブを分割中に予期しないエラーが発生しました。" & vbLf _
                & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
