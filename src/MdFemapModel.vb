' Reads geometry and mesh data through the late-bound femap object and turns it into the arrays
' and ID lists used elsewhere in the program; the untyped object variables are why Option Strict
' is Off. Every function returns an empty string on success and a message otherwise, and catches
' exceptions by returning their message and stack trace, so callers test the result's length
' instead of using Try. Most lookups follow one pattern: get the entity by ID, treat rc = 0 as
' "not found", then call a list method and hand its array back through a ByRef argument. The
' helpers chain: GetSurfacePointCuve calls GetSurfaceCurve and GetCurvePointXYZ, which in turn
' calls GetCurveEndPoint and GetPointCoord. GetPointCurve appends to the counters num.Point and
' num.Geometry without resetting them, so a second call adds after the first call's entries.
Option Strict Off
Option Explicit On

Imports System.Math

Module MdFemapModel

    '-------------------------------------------------------------------------------
    '　機能：Femap解析モデルファイル中のカーブデータとポイントデータを配列に読込む
    '　引数：なし　
    '　戻値：エラーメッセージ、なし=正常終了
    '-------------------------------------------------------------------------------
    Function GetPointCurve() As String
        ' Every point and then every curve in the model is appended to Po and Gm. Their positions
        ' are recorded in InIdx under each entity ID, so later code can go from an ID to an array
        ' slot.
        Try
            'フェマップ　オブジェクト
            Dim fePoint, feCurve, pdata, cdata, msgStr

            ''■ポイントの処理 ****************************************************
            fePoint = femap.fePoint
            feCurve = femap.feCurve

            pdata = fePoint
            ' An empty model makes first() return False, so the loop body is skipped and nothing
            ' is appended.
            Dim found As Boolean = pdata.first()
            Do While found
                ' The counter is raised before writing, so the first point lands at index
                ' num.Point + 1. With counters starting at 0, this fills Po from index 1 upward.
                num.Point = num.Point + 1
                With Po(num.Point)
                    .id = pdata.id
                    .x = pdata.x
                    .y = pdata.y
                    .z = pdata.z
                End With
                ' InIdx is indexed by entity ID, not by position. For example, if point ID 57 is
                ' the third point read from a zero counter, InIdx(57).Po becomes 3. An ID above
                ' InIdx's upper bound throws and ends in the catch message.
                InIdx(Po(num.Point).id).Po = num.Point
                found = pdata.Next()
            Loop

            ''■カーブの処理 ****************************************************
            cdata = feCurve
            found = cdata.first()
            Do While found
                ' The counter and .id are set before the type is examined. Even a curve that is
                ' later rejected as type 4 or 5 leaves a counted Gm entry holding only its ID.
                num.Geometry = num.Geometry + 1
                With Gm(num.Geometry)
                    .id = cdata.id
                    ' The curve type selects which StdPoint slots are copied. Type 0 becomes iType
                    ' 0 and takes slots 0 and 1. Type 1 becomes 21 and takes slots 0, 1 and 3.
                    ' Type 2 becomes 41 and takes slots 0 and 1. Type 3 becomes 61 and takes all
                    ' four slots into sPoi.
                    Select Case cdata.type
                        Case 0
                            .iType = 0
                            .p1 = cdata.StdPoint(0)
                            .p2 = cdata.StdPoint(1)
                        Case 1
                            .iType = 21
                            .p1 = cdata.StdPoint(0)
                            .p2 = cdata.StdPoint(1)
                            .p3 = cdata.StdPoint(3)
                        Case 2
                            .iType = 41
                            .p1 = cdata.StdPoint(0)
                            .p2 = cdata.StdPoint(1)
                        Case 3
                            .iType = 61
                            ' The Dim runs each time this case is reached, creating a new
                            ' four-element array. Each type-3 Gm entry therefore holds its own
                            ' sPoi, not one shared between curves.
                            Dim sPoi(3) As Integer
                            sPoi(0) = cdata.StdPoint(0)
                            sPoi(1) = cdata.StdPoint(1)
                            sPoi(2) = cdata.StdPoint(2)
                            sPoi(3) = cdata.StdPoint(3)
                            .sPoi = sPoi
                        Case 4
                            ' A type 4 or 5 curve stops the whole read and returns this message.
                            ' Points and curves appended before it stay in Po and Gm, and the
                            ' counters keep their raised values.
                            msgStr = "現在モデルファイル中のカーブのB-スプラインは読み込めません。" & Chr(10) & "システム管理者に相談して下さい。"
                            Return msgStr
                        Case 5
                            msgStr = "現在モデルファイル中のカーブのソリッドは読み込めません。" & Chr(10) & "システム管理者に相談して下さい。"
                            Return msgStr
                    End Select
                End With
                ' This mirrors the point index: InIdx(curve ID).Gm holds the curve's slot in Gm.
                InIdx(Gm(num.Geometry).id).Gm = num.Geometry
                found = cdata.Next()
            Loop

            Return ""

        Catch ex As Exception
            Return "Femapモデルファイルのポイントデータとカーブデータとを読み込み中に予期しないエラーが発生しました。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '　機能：Femapモデルデータから指定した座標定数の節点を調べる
    '　引数：
    '　戻値：エラーメッセージ、なし=正常終了
    '-------------------------------------------------------------------------------
    Public Function GetPlaneNode(ByRef nNd As Integer, ByRef ndID() As Integer, ByRef x() As Double, ByRef y() As Double,
                                  ByRef z() As Double, ByVal iSysCoord As Integer, ByVal axis As String, ByRef coord As Double,
                                  ByRef nNode As Integer, ByRef nd() As Integer) As String
        ' Nodes are selected whose coordinate along one axis, in the given coordinate system, lies
        ' within a tolerance of coord. The tolerance depends on the system type and the axis.
        Try
            '座標変換係数をセットする
            Dim i, [cType] As Integer
            ' cType stays 0 (rectangular tolerance) when iSysCoord is 0 or matches no Cs(i).id.
            ' Abs lets a negative system ID match. If several entries share the ID, the last one
            ' wins.
            [cType] = 0
            If iSysCoord <> 0 Then '0:絶対座標系
                For i = 1 To num.Csys
                    If Abs(iSysCoord) = Cs(i).id Then
                        [cType] = Cs(i).type
                    End If
                Next
            End If

            '比較誤差
            Dim erVal As Double = Opt.ErDou
            '座標系の指定があれば距離レコードを取得
            Select Case [cType]
                ' In the rectangular case, all three axes compare with Opt.ErDou.
                Case 0 '直交系
                ' In a cylindrical system, only the Y comparison switches to Opt.ErDoa; X and Z
                ' keep Opt.ErDou.
                Case 1 '円筒系
                    '値変換されるZを優先
                    If axis.Trim.ToUpper = "Y" Then
                        erVal = Opt.ErDoa
                    End If
                Case 2 '球座標
                    ' In a spherical system X is the radius and keeps Opt.ErDou. Y and Z are
                    ' angles, so they take Opt.ErDoa here.
                    If axis.Trim.ToUpper <> "X" Then
                        erVal = Opt.ErDoa
                    End If
            End Select

            '座標系毎の値を調べて指定された座標定数と比較する
            Dim m As Integer = 0
            Dim X1, X2, X3 As Double
            Dim Xv As Double
            Dim ndTmp() As Integer
            nNode = 0
            For m = 0 To nNd - 1

                ' Node m's global x, y, z go through FemapMoveRotate with 0 and the system ID, and
                ' X1, X2, X3 receive the results. The axis letter then picks one of them.
                Call FemapMoveRotate(0, Abs(iSysCoord), x(m), y(m), z(m), X1, X2, X3)

                ' The axis string is trimmed and upper-cased, so " y" selects X2. A letter outside
                ' X, Y, Z matches no case, so Xv keeps the previous node's value, starting at 0.
                Select Case axis.Trim.ToUpper
                    Case "X"
                        '直交系のときDはx,円筒系のときDはr,球座標のときDはr
                        '直交系のときRはy,円筒系のときRはθ,球座標のときRはθ
                        '直交系のときZはz,円筒系のときZはZ,球座標のときZはφ
                        Xv = X1
                    Case "Y"
                        Xv = X2
                    Case "Z"
                        Xv = X3
                End Select

                ' The test is strict. For example, with coord 100 and erVal 0.01, Xv 100.005
                ' matches but Xv 100.01 does not.
                If Abs(Xv - coord) < erVal Then
                    ' ndTmp grows by one for each match, so matched IDs keep the order of ndID.
                    ReDim Preserve ndTmp(nNode)
                    ndTmp(nNode) = ndID(m)
                    nNode = nNode + 1
                End If
            Next m

            ' With no match, the message is returned and nd keeps whatever the caller passed in.
            If nNode = 0 Then
                Return "指定した面:" & axis & "の座標値:" & coord.ToString & " に節点はありませんでした。"
            End If

            ' nd is replaced by an array of exactly nNode IDs.
            nd = ndTmp
            Return "" '正常終了

        Catch ex As Exception
            Return "面座標で指定した節点を読込み中に予期しないエラーが発生しました。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '　機能：Femapモデルデータの全節点の座標を読込む
    '　引数：なし
    '　戻値：エラーメッセージ、なし=正常終了
    '-------------------------------------------------------------------------------
    Public Function GetNodeXYZ(ByRef nNode As Integer, ByRef entID() As Integer, ByRef idx() As Integer, ByRef x() As Double,
                           ByRef y() As Double, ByRef z() As Double) As String
        ' All nodes are loaded in one GetAllArray call. Each node's coordinates are split into x,
        ' y, z, and an ID-to-position index idx is built.
        Try
            Dim rcID() As Integer
            Dim r() As Double
            Dim fdtyp() As Integer
            Dim sol() As Integer
            Dim bco() As Integer
            Dim spc() As Integer
            Dim mpc() As Integer
            Dim temp() As Integer

            ' nNode receives the count and r the coordinates, three per node. The remaining arrays
            ' are filled by the call but not used here.
            rc = femap.fenode.GetAllArray(0, nNode, rcID, r, fdtyp, sol, bco, spc, mpc, temp)
            ' With zero nodes, the output arrays are left as the caller passed them and the result
            ' is still "".
            If nNode <> 0 Then
                ReDim entID(nNode - 1)
                ' idx is sized by the last returned ID. This relies on that ID being the largest;
                ' a larger earlier ID would fall outside idx and throw.
                ReDim idx(rcID(nNode - 1))
                ReDim x(nNode - 1)
                ReDim y(nNode - 1)
                ReDim z(nNode - 1)
                Dim i As Integer
                For i = 0 To nNode - 1
                    entID(i) = rcID(i)
                    ' idx maps an ID to its position. For example, IDs 5, 8, 12 give idx(5)=0,
                    ' idx(8)=1, idx(12)=2. Unused slots stay 0, the same value as the first node's
                    ' position.
                    idx(entID(i)) = i
                    ' Node i's coordinates sit at r(3i) to r(3i+2); for i = 2, that is r(6), r(7),
                    ' r(8).
                    x(i) = r(i * 3)
                    y(i) = r(i * 3 + 1)
                    z(i) = r(i * 3 + 2)
                Next i
            End If
            Return ""
        Catch ex As Exception
            Return "Femapモデルファイルの節点座標データの読込み中に予期しないエラーが発生しました。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '　機能：Femapモデルデータの節点全てのデバッグ用出力
    '　引数：なし
    '　戻値：なし
    '-------------------------------------------------------------------------------
    Public Sub DebugPrintNodeAll()
        Dim nNode As Integer
        Dim entID() As Integer
        Dim idx() As Integer
        Dim x() As Double
        Dim y() As Double
        Dim z() As Double
        ' The returned message is not checked. If the read fails before nNode is set, the count
        ' prints as 0 and no lines follow.
        Call GetNodeXYZ(nNode, entID, idx, x, y, z)
        System.Console.WriteLine("=========　Femapモデル　全節点データ==========")
        System.Console.WriteLine("節点数:" & nNode)
        Dim i As Integer
        For i = 0 To nNode - 1
            System.Console.WriteLine("Node ID:" & entID(i) & " x:" & x(i) & " y:" & y(i) & " z:" & z(i))
        Next
    End Sub


    '-------------------------------------------------------------------------------
    '　機能：Femapモデルデータの要素を調べる
    '　引数：numElem:全要素数
    '　戻値：エラーメッセージ、なし=正常終了
    '-------------------------------------------------------------------------------
    Public Function GetElemNode(ByRef numElem As Integer, ByRef entID() As Integer, ByRef idx() As Integer, ByRef propID() As Integer,
                                 ByRef elemTYPE() As Integer, ByRef topology() As Integer, ByRef Node(,) As Integer) As String
        ' Element data is read in one call. The packed node list is reshaped into a 20-by-n table,
        ' and an ID-to-position index is built.
        Try
            Dim explic() As Integer
            Dim layer() As Integer
            Dim surface() As Integer
            Dim THICK() As Double
            Dim damping() As Double
            Dim orient() As Integer
            Dim form() As Integer
            Dim material() As Integer
            Dim elemNode() As Integer
            Dim cordout() As Integer
            Dim xform() As Integer
            ' entID, propID, elemTYPE and topology are filled directly into the caller's arrays.
            ' elemNode holds 20 node slots per element, back to back.
            rc = femap.feElem.GetAllArray(0, numElem, entID, propID, elemTYPE, topology, explic, layer, surface, THICK, damping, orient, form, material, elemNode, cordout, xform)

            ' With numElem 0, entID(-1) throws and the call returns the catch message. As in
            ' GetNodeXYZ, the last ID must be the largest.
            ReDim Preserve idx(entID(numElem - 1))
            ' ReDim Preserve can change only the last dimension. A Node the caller passes in must
            ' therefore already have a first dimension of 0 to 19, or be Nothing.
            ReDim Preserve Node(19, numElem - 1)
            Dim j, i As Integer
            For i = 0 To numElem - 1
                idx(entID(i)) = i
                For j = 0 To 19
                    ' Node(j, i) is slot j of element i; for example, element 1, slot 3 reads
                    ' elemNode(1*20+3) = elemNode(23).
                    Node(j, i) = elemNode(i * 20 + j)
                Next
            Next i
            Return ""

        Catch ex As Exception
            Return "Femapモデルファイルの要素データの読込み中に予期しないエラーが発生しました。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '　機能：Femapモデルデータから指定した座標の節点を調べる
    '　引数：
    '　戻値：nNode:節点数, Node:節点ID
    '-------------------------------------------------------------------------------
    Public Function GetNodeCoord(ByRef nNd As Integer, ByRef ndID() As Integer, ByRef x() As Double, ByRef y() As Double,
                                  ByRef z() As Double, ByRef cx As Double, ByRef cy As Double, ByRef cz As Double,
                                  ByRef nNode As Integer, ByRef Node() As Integer) As String
        ' A linear scan collects every node lying within Opt.ErDou of (cx, cy, cz) on all three
        ' axes. Coincident nodes are all returned.
        Try
            Dim nd() As Integer
            nNode = 0
            For i As Integer = 0 To nNd - 1
                ' Each axis is tested on its own, so the region is a box, not a sphere. With a
                ' tolerance of 0.001, a node off by 0.0009 on each axis still matches.
                If Abs(cx - x(i)) < Opt.ErDou AndAlso Abs(cy - y(i)) < Opt.ErDou AndAlso Abs(cz - z(i)) < Opt.ErDou Then
                    ReDim Preserve nd(nNode)
                    nd(nNode) = ndID(i)
                    nNode = nNode + 1
                End If
            Next
            ' With no match, Node becomes Nothing and nNode 0, yet the result is "", unlike
            ' GetPlaneNode.
            Node = nd
            Return "" '正常終了

        Catch ex As Exception
            Return "節点座標で指定したノードIDを読込み中に予期しないエラーが発生しました。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '　機能：Femapモデルデータのカーブに関連するポイントの数とポイントIDを調べる
    '　引数：id:カーブid
    '　戻値：CuType:カーブタイプ, nPt:カーブを構成するポイントの数, Pt:カーブを構成するポイント
    '-------------------------------------------------------------------------------
    Public Function GetCurvePoint(id As Integer, ByRef CuType As Integer, ByRef nPt As Integer, ByRef Pt() As Integer) As String
        Try
            Dim feCurve
            feCurve = femap.feCurve

            nPt = 0
            ' The module-wide rc receives get's result; 0 is treated as "no such curve".
            rc = feCurve.get(id)
            If rc = 0 Then
                Return "指定したFemapカーブID:" & id.ToString & "はありませんでした。"
            Else
                CuType = feCurve.type
                ' The curve type fixes how many StdPoint slots are read. Type 0 reads 2, types 1
                ' and 3 read 4, type 2 reads 5, and type 4 takes its count from
                ' feCurve.BSplinenum.Points.
                Select Case CuType
                    Case 0
                        Dim i As Integer
                        nPt = 2
                        ReDim Preserve Pt(nPt - 1)
                        For i = 0 To nPt - 1
                            Pt(i) = feCurve.StdPoint(i)
                        Next
                    Case 1, 3
                        Dim i As Integer
                        nPt = 4
                        ReDim Preserve Pt(nPt - 1)
                        For i = 0 To nPt - 1
                            Pt(i) = feCurve.StdPoint(i)
                        Next
                    Case 2
                        Dim i As Integer
                        nPt = 5
                        ReDim Preserve Pt(nPt - 1)
                        For i = 0 To nPt - 1
                            Pt(i) = feCurve.StdPoint(i)
                        Next
                    Case 4
                        Dim i As Integer
                        nPt = feCurve.BSplinenum.Points
                        ReDim Preserve Pt(nPt - 1)
                        For i = 0 To nPt - 1
                            Pt(i) = feCurve.StdPoint(i)
                        Next
                    Case 5
                        nPt = 2
                        ' Type 5 delegates to GetCurveEndPoint, which calls get again for the same
                        ' ID and replaces Pt with a two-element array. Its returned message is not
                        ' checked here.
                        GetCurveEndPoint(id, CuType, Pt)
                    Case Else
                        ' An unlisted type reports nPt = 0 and leaves Pt untouched.
                        nPt = 0
                End Select
            End If
            feCurve = Nothing

            Return "" '正常終了

        Catch ex As Exception
            Return "カーブに関連付けされているポイントIDを読込み中に予期しないエラーが発生しました。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '　機能：Femapモデルデータのカーブの両端のポイントIDを調べる
    '　引数：id:カーブid
    '　戻値：CuType:カーブタイプ, Pt:カーブの両端ポイント
    '-------------------------------------------------------------------------------
    Public Function GetCurveEndPoint(id As Integer, ByRef CuType As Integer, ByRef Pt() As Integer) As String
        Try
            Dim feCurve
            feCurve = femap.feCurve

            rc = feCurve.get(id)

            If rc = 0 Then
                Return "指定したFemapカーブID:" & id.ToString & "はありませんでした。"
            Else
                CuType = feCurve.type
                ' This allocates a fresh two-element array, discarding whatever Pt held.
                ReDim Pt(1)
                ' The two end point IDs are requested into Pt(0) and Pt(1). GetCurvePointXYZ
                ' relies on this pair.
                feCurve.EndPoints(Pt(0), Pt(1))
            End If

            feCurve = Nothing

            Return "" '正常終了

        Catch ex As Exception
            Return "カーブに関連付けされているポイントIDを読込み中に予期しないエラーが発生しました。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '　機能：Femapモデルデータのカーブに関連する要素IDを調べる
    '　引数：id:カーブid
    '　戻値：El:カーブに関連する要素ID
    '-------------------------------------------------------------------------------
    Public Function GetCurveElement(id As Integer, ByRef El() As Integer) As String
        Try
            Dim feCurve
            ' This local num hides the module-level num whose counters GetPointCurve uses.
            Dim num As Integer
            Dim Ele() As Integer

            feCurve = femap.feCurve
            rc = feCurve.get(id)

            If rc = 0 Then
                Return "指定したFemapカーブID:" & id.ToString & "はありませんでした。"
            Else
                ' The call reports the element count in num and the IDs in Ele.
                feCurve.Elements(num, Ele)
            End If
            feCurve = Nothing

            ' A curve with no elements is reported as an error, and El is left as passed.
            If num <> 0 Then
                ReDim Preserve El(num - 1)
                El = Ele
            Else
                Return "指定したFemapカーブID:" & id.ToString & "に要素はありませんでした。"
            End If

            Return "" '正常終了

        Catch ex As Exception
            Return "カーブに関連付けされている要素IDを読込み中に予期しないエラーが発生しました。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '　機能：Femapモデルデータのカーブに関連するノードIDを調べる
    '　引数：id:カーブid, 
    '　戻値：Node:カーブに関連するノード
    '-------------------------------------------------------------------------------
    Public Function GetCurveNode(id As Integer, ByRef nnd As Integer, ByRef nd() As Integer) As String
        Try
            Dim feCurve
            Dim sendid As Boolean
            Dim retnid As Boolean
            feCurve = femap.feCurve
            Dim Node() As Integer

            ' Both flags are passed as True to nodes(). Their meaning is set by that method.
            sendid = True
            retnid = True
            nnd = 0
            rc = feCurve.get(id)

            If rc = 0 Then
                Return "指定したFemapカーブID:" & id.ToString & "はありませんでした。"
            Else
                rc = feCurve.nodes(sendid, retnid, nnd, Node)
            End If
            feCurve = Nothing

            ' nd receives Node even when nnd is 0. There is no empty check here, unlike
            ' GetSurfaceNode and GetSolidNode.
            nd = Node

            Return "" '正常終了

        Catch ex As Exception
            Return "カーブに関連付けされているノードIDを読込み中に予期しないエラーが発生しました。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '　機能：Femapモデルデータのサーフェイスに関連する要素IDを調べる
    '　引数：id:サーフェイスid
    '　戻値：El:サーフェイスに関連する要素ID
    '-------------------------------------------------------------------------------
    Public Function GetSurfaceElement(id As Integer, ByRef El() As Integer) As String
        Try
            Dim feSurface
            Dim num As Integer
            Dim Ele() As Integer
            feSurface = femap.feSurface
            rc = feSurface.get(id)

            If rc = 0 Then
                Return "指定したFemapサーフェイスID:" & id.ToString & "はありませんでした。"
            Else
                ' This follows the same pattern as GetCurveElement, but on the surface object.
                feSurface.Elements(num, Ele)
            End If
            feSurface = Nothing

            If num <> 0 Then
                ReDim Preserve El(num - 1)
                El = Ele
            Else
                Return "指定したFemapサーフェイスID:" & id.ToString & "に要素はありませんでした。"
            End If

            Return "" '正常終了

        Catch ex As Exception
            Return "サーフェイスに関連付けされている要素IDを読込み中に予期しないエラーが発生しました。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '　機能：Femapモデルデータのサーフェイスに関連するラインIDを調べる
    '　引数：id:サーフェイスid
    '　戻値：cu:サーフェイスを構成するカーブ
    '-------------------------------------------------------------------------------
    Public Function GetSurfaceCurve(id As Integer, ByRef nCu As Integer, ByRef cu() As Integer) As String
        Try
            Dim fesurface
            fesurface = femap.fesurface
            nCu = 0

            rc = fesurface.get(id)
            If rc = 0 Then
                Return "指定したサーフェイスからカーブIDを求めようとしましたがFemapサーフェイスid:" & id.ToString & "はありませんでした。"
            Else
                Dim curveID() As Integer
                ' Curves receives 0 as its first argument and returns the count and IDs. With a
                ' count of 0, cu is left as passed and the result is still "".
                rc = fesurface.Curves(0, nCu, curveID)
                If nCu <> 0 Then
                    ReDim Preserve cu(nCu - 1)
                    cu = curveID
                End If
            End If
            fesurface = Nothing

            Return "" '正常終了

        Catch ex As Exception
            Return "サーフェイスに関連付けされているカーブを読込み中に予期しないエラーが発生しました。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '　機能：Femapモデルデータのソリッドに関連するカーブIDを調べる
    '　引数：id:ソリッドid
    '　戻値：Curves:ソリッドに関連するカーブID
    '-------------------------------------------------------------------------------
    Public Function GetSolidCurve(id As Integer, ByRef nCu As Integer, ByRef cu() As Integer) As String
        Try
            Dim fesolid
            fesolid = femap.feSolid
            nCu = 0

            rc = fesolid.get(id)
            If rc = 0 Then
                Return "指定したソリッドからカーブIDを求めようとしましたがFemapソリッドid:" & id.ToString & "はありませんでした。"
            Else
                Dim curveID() As Integer
                ' This mirrors GetSurfaceCurve, using the solid object.
                rc = fesolid.Curves(0, nCu, curveID)
                If nCu <> 0 Then
                    ReDim Preserve cu(nCu - 1)
                    cu = curveID
                End If
            End If
            fesolid = Nothing

            Return "" '正常終了

        Catch ex As Exception
            Return "サーフェイスに関連付けされているカーブを読込み中に予期しないエラーが発生しました。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '　機能：Femapモデルデータのサーフェイスに関連するポイントを調べる
    '　引数：id:サーフェイスid
    '　戻値：Pt:サーフェイスに関連するポイント
    '-------------------------------------------------------------------------------
    Public Function GetSurfacePoint(id As Integer, ByRef nPt As Integer, ByRef Pt() As Integer) As String
        Try
            Dim fesurface
            fesurface = femap.fesurface
            nPt = 0

            rc = fesurface.get(id)
            If rc = 0 Then
                ' This path releases the reference before returning; the other early returns do
                ' not.
                fesurface = Nothing
                Return "指定したサーフェイスからポイントIDを求めようとしましたがFemapサーフェイスid:" & id.ToString & "はありませんでした。"
            Else
                Dim pointID() As Integer
                rc = fesurface.Points(0, nPt, pointID)
                If nPt <> 0 Then
                    ReDim Preserve Pt(nPt - 1)
                    Pt = pointID
                End If
            End If
            fesurface = Nothing

            Return "" '正常終了

        Catch ex As Exception
            Return "サーフェイスに関連付けされているポイントを読込み中に予期しないエラーが発生しました。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '　機能：Femapモデルデータのサーフェイスに関連するノードIDを調べる
    '　引数：id:サーフェイスid
    '　戻値：Node:サーフェイスに関連するノード
    '-------------------------------------------------------------------------------
    Public Function GetSurfaceNode(id As Integer, ByRef nnd As Integer, ByRef nd() As Integer) As String
        Try
            Dim fesurface
            fesurface = femap.fesurface
            Dim sendid As Boolean
            Dim retnid As Boolean

            sendid = True
            retnid = True
            nnd = 0

            rc = fesurface.get(id)
            If rc = 0 Then
                Return "指定したサーフェイスから節点を求めようとしましたがFemapサーフェイスid:" & id.ToString & "はありませんでした。"
            Else
                Dim nodeid() As Integer
                rc = fesurface.nodes(sendid, retnid, nnd, nodeid)
                ' A surface with no nodes is reported as an error, and nd keeps its prior value.
                If nnd = 0 Then
                    Return "指定したサーフェイスから節点を求めようとしましたがFemapサーフェイスid:" & id.ToString & "に節点はありませんでした。"
                End If
                nd = nodeid
            End If
            fesurface = Nothing

            Return "" '正常終了

        Catch ex As Exception
            Return "サーフェイスに関連付けされている節点を検索中に予期しないエラーが発生しました。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '　機能：Femapモデルデータのサーフェイスの断面積と重心Zを読込む
    '　引数：id:サーフェイスid, iProp:特性ID(0:面積,1:重心x,2:重心y,3:重心z)
    '　戻値：Prop:特性値(面積,重心x,重心y,重心z)
    '　作成日：1997/2/21
    '-------------------------------------------------------------------------------
    Public Function GetSurfaceMeasure(id As Integer, iProp As Integer, ByRef Prop As Double) As String
        Try
            Dim fesurface
            fesurface = femap.fesurface
            Prop = 0

            ' iProp 0 asks for the area; 1 to 3 ask for one component of the centroid array.
            Select Case iProp
                Case 0 '面積
                    fesurface.Get(id)
                    rc = fesurface.area(Prop)
                    If rc = 0 Then
                        Return "サーフェイスの面積計算に失敗しました。"
                    End If
                Case 1, 2, 3 '重心
                    fesurface.Get(id)
                    Dim cg() As Double
                    rc = fesurface.cg(cg)
                    If rc = 0 Then
                        Return "サーフェイスの重心計算に失敗しました。"
                    Else
                        ' The centroid array is zero-based, so iProp 1 gives cg(0) (x) and iProp 3
                        ' gives cg(2) (z).
                        Prop = cg(iProp - 1)
                    End If
                Case Else
                    ' Any other iProp returns this message with Prop left at 0.
                    Return "サーフェイスの断面特性の読込みに失敗しました。 求める断面特性IDは0～3です。プログラムをチェックして下さい。"
            End Select
            fesurface = Nothing

            Return "" '正常終了

        Catch ex As Exception
            Return "Femapモデルデータのサーフェイスの断面特性D読込み中に予期しないエラーが発生しました。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '　機能：FemapモデルデータのソリッドIDからポイントを調べる
    '　引数：id:ソリッドid
    '　戻値：Pt:ポイントID
    '-------------------------------------------------------------------------------
    Public Function GetSolidPoint(id As Integer, ByRef nPt As Integer, ByRef Pt() As Integer) As String
        Try
            Dim fesolid
            fesolid = femap.fesolid
            nPt = 0

            rc = fesolid.get(id)
            If rc = 0 Then
                fesolid = Nothing
                Return "指定したソリッドからポイントIDを求めようとしましたがFemapサーフェイスid:" & id.ToString & "はありませんでした。"
            Else
                Dim pointID() As Integer
                ' Unlike the surface version, Points is called here with two arguments.
                rc = fesolid.Points(nPt, pointID)
                If nPt <> 0 Then
                    ReDim Preserve Pt(nPt - 1)
                    Pt = pointID
                End If
            End If
            fesolid = Nothing

            Return "" '正常終了
        Catch ex As Exception
            Return "ソリッドに関連付けされているポイントを読込み中に予期しないエラーが発生しました。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '　機能：Femapモデルデータのサーフェイスに関連するポイントIDと座標を調べる
    '　引数：id:サーフェイスid, x,y,z:座標
    '　戻値：idPt:座標とマッチするポイントID
    '-------------------------------------------------------------------------------
    Public Function GetSurfaceCoordPoint(id As Integer, ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef idPt As Integer) As String
        ' This returns the first surface point whose coordinates CoordConpair accepts as matching
        ' (x, y, z). idPt stays 0 when none match.
        Try
            Dim fesurface
            fesurface = femap.fesurface
            idPt = 0

            rc = fesurface.get(id)
            If rc = 0 Then
                Return "指定したサーフェイスからポイントIDを求めようとしましたがFemapサーフェイスid:" & id.ToString & "はありませんでした。"
            Else
                Dim i, nPt As Integer, pointID() As Integer, msgStr As String, tempX, tempY, tempZ As Double
                ' Each point's coordinates are fetched one call at a time. A failed fetch aborts
                ' the scan and returns that message.
                rc = fesurface.Points(0, nPt, pointID)
                For i = 0 To nPt - 1
                    msgStr = GetPointCoord(pointID(i), tempX, tempY, tempZ)
                    If msgStr.Length <> 0 Then
                        Return msgStr
                    End If
                    If CoordConpair(x, y, z, tempX, tempY, tempZ) Then
                        idPt = pointID(i)
                        ' The scan stops at the first accepted point, so later coincident points
                        ' are not considered.
                        Exit For
                    End If
                Next
            End If
            fesurface = Nothing

            Return "" '正常終了

        Catch ex As Exception
            Return "サーフェイスに関連付けされているポイントを読込み中に予期しないエラーが発生しました。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '　機能：FemapモデルデータのソリッドIDと座標を調べる
    '　引数：x,y,z:座標
    '　戻値：idPt:座標とマッチするポイントID
    '-------------------------------------------------------------------------------
    Public Function GetSolidCoordPoint(id As Integer, ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef idPt As Integer) As String
        ' This follows the same scan as GetSurfaceCoordPoint, over the solid's points.
        Try
            Dim fesolid
            fesolid = femap.fesolid
            idPt = 0

            rc = fesolid.get(id)
            If rc = 0 Then
                Return "指定したサーフェイスからポイントIDを求めようとしましたがFemapサーフェイスid:" & id.ToString & "はありませんでした。"
            Else
                Dim i, nPt As Integer, pointID() As Integer, msgStr As String, tempX, tempY, tempZ As Double
                rc = fesolid.Points(nPt, pointID)
                For i = 0 To nPt - 1
                    msgStr = GetPointCoord(pointID(i), tempX, tempY, tempZ)
                    If msgStr.Length <> 0 Then
                        Return msgStr
                    End If
                    If CoordConpair(x, y, z, tempX, tempY, tempZ) Then
                        idPt = pointID(i)
                        Exit For
                    End If
                Next
            End If
            fesolid = Nothing

            Return "" '正常終了

        Catch ex As Exception
            Return "ソリッドに関連付けされているポイントを読込み中に予期しないエラーが発生しました。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '　機能：Femapモデルデータのソリッドに関連するサーフェイスIDを調べる
    '　引数：id:ソリッドid
    '　戻値：Su:ソリッドに関連する面id
    '-------------------------------------------------------------------------------
    Public Function GetSolidSurface(id As Integer, ByRef nSu As Integer, ByRef Su() As Integer) As String
        Try
            Dim fesolid
            fesolid = femap.fesolid
            nSu = 0

            rc = fesolid.get(id)
            If rc = 0 Then
                Return "指定したソリッドからサーフェイスIDを求めようとしましたがFemapソリッドid:" & id.ToString & "はありませんでした。"
            Else
                Dim surfaceID() As Integer
                ' The list comes back in one call; a zero count leaves Su as passed.
                rc = fesolid.surfaces(0, nSu, surfaceID)
                If nSu <> 0 Then
                    ReDim Preserve Su(nSu - 1)
                    Su = surfaceID
                End If
            End If
            fesolid = Nothing

            Return "" '正常終了

        Catch ex As Exception
            Return "ソリッドに関連付けされているサーフェイスを読込み中に予期しないエラーが発生しました。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '　機能：Femapモデルデータのソリッドに関連するノードIDを調べる
    '　引数：id:ソリッドid
    '　戻値：Node:ソリッドに関連するノード
    '-------------------------------------------------------------------------------
    Public Function GetSolidNode(id As Integer, ByRef nnd As Integer, ByRef nd() As Integer) As String
        Try
            Dim fesolid
            fesolid = femap.fesolid
            Dim sendid As Boolean
            Dim retnid As Boolean

            sendid = True
            retnid = True
            nnd = 0

            rc = fesolid.get(id)
            If rc = 0 Then
                Return "指定したソリッドから節点を求めようとしましたがFemapソリッドid:" & id.ToString & "はありませんでした。"
            Else
                Dim nodeid() As Integer
                ' As with the surface version, zero nodes is treated as an error.
                rc = fesolid.nodes(sendid, retnid, nnd, nodeid)
                If nnd = 0 Then
                    Return "指定したソリッドから節点を求めようとしましたがFemapソリッドid:" & id.ToString & "に節点はありませんでした。"
                End If
                nd = nodeid
            End If
            fesolid = Nothing

            Return "" '正常終了

        Catch ex As Exception
            Return "ソリッドに関連付けされている節点を検索中に予期しないエラーが発生しました。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '　機能：指定されたカーブに関連するポイントの座標値を調べる
    '　引数：nCurve：カーブの数
    '　　　：id(nCurve-1)：カーブのid配列
    '　戻値：xyz(1,2,nCurve-1) AS Double：Curve座標配列
    '-------------------------------------------------------------------------------
    Public Function GetCurvePointXYZ(nCurve As Integer, id() As Integer, ByRef xyz(,,) As Double) As String
        ' The caller must size xyz as (1, 2, nCurve-1). Index (end, axis, curve) means xyz(1, 2,
        ' 0) is the z of the second end of the first curve.
        Try
            Dim msgStr As String = ""
            Dim type As Integer
            Dim pt(1) As Integer
            For i As Integer = 0 To nCurve - 1
                ' pt is replaced with a fresh two-element array on each call, so its initial size
                ' does not matter.
                msgStr = GetCurveEndPoint(id(i), type, pt)
                If msgStr.Length <> 0 Then
                    Return msgStr
                End If
                For j As Integer = 0 To 1
                    ' An end ID of 0 is skipped, and those three xyz slots keep whatever the
                    ' caller put there.
                    If pt(j) <> 0 Then
                        msgStr = GetPointCoord(pt(j), xyz(j, 0, i), xyz(j, 1, i), xyz(j, 2, i))
                        If msgStr.Length <> 0 Then
                            Return msgStr
                        End If
                    End If
                Next
            Next
            Return ""

        Catch ex As Exception
            Return "カーブに関連するポイントの座標値を求める際にに予期しないエラーが発生しました。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '　機能：指定されたサーフェイスに関連するカーブとカーブ座標値を調べる
    '　引数：nCu：カーブ数
    '　　　：CuPoint(1,2,nCu-1) AS Double：カーブ座標値
    '　　　：nSu：サーフェイス数
    '　戻値：IdSu(nSu-1) AS Integer: サーフェイスID
    '　戻値：IdCu(nCu-1) AS Integer: nSuのサーフェイスに関連するカーブID
    '-------------------------------------------------------------------------------
    Public Function GetSurfacePointCuve(nCu As Integer, CuPoint(,,) As Double, nSu As Integer, ByRef IdSu() As Integer, ByRef IdCu() As Integer) As String
        ' For each target curve i, given by its two end coordinates in CuPoint, the surfaces are
        ' searched in IdSu order. The first surface curve whose ends coincide with those of i is
        ' taken. IdCu(i) stays 0 when nothing matches.
        Try
            Dim msgStr As String = ""
            Dim nCuLoc As Integer
            Dim IdCuLoc() As Integer

            ' IdCu is zeroed so that 0 can mean "not yet found", which the early exit below
            ' depends on.
            Array.Clear(IdCu, 0, IdCu.Length)
            For i As Integer = 0 To nCu - 1
                For j As Integer = 0 To nSu - 1
                    ' The surface's curves and their end coordinates are read again for each
                    ' target curve, so a full run performs up to nCu × nSu surface reads.
                    msgStr = GetSurfaceCurve(IdSu(j), nCuLoc, IdCuLoc)
                    If msgStr.Length <> 0 Then
                        Return msgStr
                    End If
                    ' For a surface with no curves, nCuLoc-1 is -1, which gives an empty last
                    ' dimension. The k loop below then does nothing.
                    Dim CuPointLoc(1, 2, nCuLoc - 1) As Double
                    msgStr = GetCurvePointXYZ(nCuLoc, IdCuLoc, CuPointLoc)
                    If msgStr.Length <> 0 Then
                        Return msgStr
                    End If
                    For k As Integer = 0 To nCuLoc - 1
                        ' The ends may match in either order. For example, a target running from A
                        ' to B matches a surface curve stored from B to A.
                        If (CoordConpair(CuPoint(0, 0, i), CuPoint(0, 1, i), CuPoint(0, 2, i), CuPointLoc(0, 0, k), CuPointLoc(0, 1, k), CuPointLoc(0, 2, k)) AndAlso
                            CoordConpair(CuPoint(1, 0, i), CuPoint(1, 1, i), CuPoint(1, 2, i), CuPointLoc(1, 0, k), CuPointLoc(1, 1, k), CuPointLoc(1, 2, k))) OrElse
                           (CoordConpair(CuPoint(0, 0, i), CuPoint(0, 1, i), CuPoint(0, 2, i), CuPointLoc(1, 0, k), CuPointLoc(1, 1, k), CuPointLoc(1, 2, k)) AndAlso
                            CoordConpair(CuPoint(1, 0, i), CuPoint(1, 1, i), CuPoint(1, 2, i), CuPointLoc(0, 0, k), CuPointLoc(0, 1, k), CuPointLoc(0, 2, k))) Then
                            IdCu(i) = IdCuLoc(k)
                            Exit For
                        End If
                    Next
                    ' Once curve i is found, the remaining surfaces are skipped and the search
                    ' moves to the next target.
                    If IdCu(i) <> 0 Then
                        Exit For
                    End If
                Next
            Next
            Return ""

        Catch ex As Exception
            Return "カーブ座標値からサーフェイスのラインIDを求める際に予期しないエラーが発生しました。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '　機能：Femapモデルデータからポイントの座標を取り出す
    '　引数：id:　ポイントID
    '　戻値：x,y,z: 座標値
    '-------------------------------------------------------------------------------
    Public Function GetPointCoord(id As Integer, ByRef x As Double, ByRef y As Double, ByRef z As Double) As String
        Try
            Dim fePoint
            fePoint = femap.fePoint
            rc = fePoint.get(id)
            ' A missing point returns this message, which does not include the ID, and x, y, z are
            ' left unchanged.
            If rc = 0 Then
                Return "指定したポイントはありませんでした。"
            Else
                x = fePoint.x
                y = fePoint.y
                z = fePoint.z
            End If
            fePoint = Nothing

            Return "" '正常終了

        Catch ex As Exception
            Return "ポイントに関連付けされているノードIDをゲット中に予期しないエラーが発生しました。" & Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        End Try
    End Function

End Module
