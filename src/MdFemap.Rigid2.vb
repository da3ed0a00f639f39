' Turns each rigid definition in Rb(1..num.Rigid) whose Type is 11–13 or 21–23 into FEMAP
' elements. FemapRigid2 finds a main node and a set of dependent nodes. It does this by
' transforming coordinates or points with FemapMoveRotate and matching them against the supplied
' node table through GetNodeCoord, or by collecting the nodes of curves and surfaces. It then
' sorts the dependent IDs, hands them to FemapRigidNode and finally sets node coordinate systems.
' FemapRigidNode writes springs or RBE3-style elements and records written pairs in ab/ac, counted
' by nRbe across calls. Every function returns "" on success or a Japanese message, and the first
' message stops processing.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Windows.Forms
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports GrapeCity.Spreadsheet
Imports BELVOZA.MdFunction
Imports BELVOZA.MdMain

Partial Module MdFemap

    ''' <summary>
    ''' ab and ac hold, side by side, the main node and first dependent node of each RBE3-style
    ''' element written; nRbe is their length, so the same counter must be passed in on every call.
    ''' </summary>
    Private ab() As Integer
    Private ac() As Integer

    ''' <summary>
    ''' nNd, ndID, x, y and z are the node table searched for coordinate matches; index slots are
    ''' resolved through InIdx, and each error from a helper is returned with a prefix.
    ''' </summary>
    Function FemapRigid2(ByRef nRbe As Integer, ByRef nNd As Integer, ByRef ndID() As Integer, ByRef x() As Double, ByRef y() As Double, ByRef z() As Double) As String
        Try

            If num.Rigid = 0 Then Return ""

            Dim fenode As Object
            fenode = femap.fenode
            Dim errs As String = ""

            Dim me_x, me_y, me_z As Double
            Dim mNode As Integer
            Dim nIdx As Integer = 0

            Dim mnd() As Integer
            Dim n As Integer = 0

            Dim sub_NdX() As Integer
            Dim sub_NdP() As Integer
            Dim sub_NdG() As Integer

            Dim sub_Nd() As Integer
            Dim np As Integer

            ' Each Rb entry is handled on its own; types outside the listed six are skipped
            ' without error.
            For k = 1 To num.Rigid
                Dim m As Integer = 0
                sub_Nd = New Integer() {}
                With Rb(k)
                    If .Type = 11 Or .Type = 12 Or .Type = 13 Or .Type = 21 Or .Type = 22 Or .Type = 23 Then
                    Else
                        Continue For
                    End If

                    ' MainType 1 gives the main node by coordinates in system .cp, and MainType 2
                    ' gives it by a point looked up through InIdx and Po.
                    If .MainType = 1 Then
                        np = 0
                        FemapMoveRotate(.cp, 0, .MainX, .MainY, .MainZ, me_x, me_y, me_z)
                        errs = MdFemapModel.GetNodeCoord(nNd, ndID, x, y, z, me_x, me_y, me_z, mNode, mnd)

                        If errs.Length <> 0 Then Return "剛体要素で" & errs
                        If mNode = 0 Then Return "剛体要素ID:" & .id & "のメインの座標値をチェックして下さい。" & vbLf & "指定した座標値の節点はありませんでした。"
                        ' Only the first matching node becomes the main node, even when several
                        ' nodes share the coordinates.
                        n = mnd(0)
                    ElseIf .MainType = 2 Then
                        np = 0
                        nIdx = InIdx(.MainId).Po
                        FemapMoveRotate(Po(nIdx).cp, 0, Po(nIdx).x, Po(nIdx).y, Po(nIdx).z, me_x, me_y, me_z)
                        errs = MdFemapModel.GetNodeCoord(nNd, ndID, x, y, z, me_x, me_y, me_z, mNode, mnd)
                        If errs.Length <> 0 Then Return "剛体要素で" & errs
                        If mNode = 0 Then Return "剛体要素ID:" & .id & "のメインポイントの座標値をチェックして下さい。" & vbLf & "指定したポイント" & .MainId & "に節点はありませんでした。"
                        n = mnd(0)
                    End If

                    Select Case .SubType
                        Case 1 '座標値
                            For i = 0 To .x.Length - 1
                                np = 0
                                FemapMoveRotate(.cp, 0, .x(i), .y(i), .z(i), me_x, me_y, me_z)
                                errs = MdFemapModel.GetNodeCoord(nNd, ndID, x, y, z, me_x, me_y, me_z, np, sub_NdX)
                                If errs.Length <> 0 Then Return "剛体要素で" & errs
                                If np = 0 Then Return "剛体要素ID:" & .id & "の追従の座標値をチェックして下さい。" & vbLf & "指定した座標値の節点はありませんでした。"
                                ' The array grows by one per coordinate, so three coordinates
                                ' leave three entries and m = 3.
                                ReDim Preserve sub_Nd(m)
                                sub_Nd(m) = sub_NdX(0)
                                m += 1
                            Next
                            ' m stays below 1 only when .x is empty, since every failed match
                            ' already returned.
                            If m < 1 Then Return "剛体要素ID:" & .id & "には従属の節点座標値を入力して下さい。"

                            ' Sorting matters because FemapRigidNode uses the first remaining
                            ' dependent as the duplicate key; dependents {12,5,9} become {5,9,12},
                            ' and with main 5 the key is 9.
                            errs = IntSort(sub_Nd)
                            If errs.Length <> 0 Then Return "剛体要素で" & errs
                            errs = FemapRigidNode(nRbe, .Type, InIdx(k).Rb, .comp1, .comp2, .Factor, n, m, sub_Nd)
                        Case 2 '節点
                            For Each isub In .Subp
                                np = 0
                                nIdx = InIdx(isub).Po
                                FemapMoveRotate(Po(nIdx).cp, 0, Po(nIdx).x, Po(nIdx).y, Po(nIdx).z, me_x, me_y, me_z)
                                errs = MdFemapModel.GetNodeCoord(nNd, ndID, x, y, z, me_x, me_y, me_z, np, sub_NdP)
                                If errs.Length <> 0 Then Return "剛体要素で" & errs
                                If np = 0 Then Return "剛体要素ID:" & .id & "の従属ポイントの座標値をチェックして下さい。" & vbLf & "指定したポイント" & isub & "に節点はありませんでした。"
                                ReDim Preserve sub_Nd(m)
                                sub_Nd(m) = sub_NdP(0)
                                m += 1
                            Next
                            errs = IntSort(sub_Nd)
                            If errs.Length <> 0 Then Return "剛体要素で" & errs
                            ' sub_Nd.Length equals m here because each point adds exactly one
                            ' node.
                            errs = FemapRigidNode(nRbe, .Type, InIdx(k).Rb, .comp1, .comp2, .Factor, n, sub_Nd.Length, sub_Nd)
                        Case 3, 4 'カーブ(ライン)またはサーフェイス
                            For Each isub In .Subp
                                np = 0
                                Select Case .SubType
                                    Case 3
                                        nIdx = Gm(InIdx(isub).Gm).fidx
                                        errs = MdFemapModel.GetCurveNode(nIdx, np, sub_NdG)
                                        If errs.Length <> 0 Then Return "剛体要素で" & errs
                                        If np = 0 Then Return "剛体要素のカーブ(ラインを含む)ID:" & isub.ToString & "に節点がありません。"
                                    Case 4
                                        nIdx = Gm(InIdx(isub).Gm).fidx
                                        errs = MdFemapModel.GetSurfaceNode(nIdx, np, sub_NdG)
                                        If errs.Length <> 0 Then Return "剛体要素で" & errs
                                        If np = 0 Then Return "剛体要素のサーフェイスID:" & isub.ToString & "に節点がありません。"
                                End Select
                                ' Curve or surface nodes are appended at offset m; with m = 2 and
                                ' np = 3 the array is resized to upper bound 4, nodes go to slots
                                ' 2–4, and m becomes 5.
                                ReDim Preserve sub_Nd(m + np - 1)
                                For n1 = 0 To np - 1
                                    sub_Nd(m + n1) = sub_NdG(n1)
                                Next
                                m += np
                            Next
                            errs = IntSort(sub_Nd)
                            If errs.Length <> 0 Then Return "剛体要素で" & errs
                            errs = FemapRigidNode(nRbe, .Type, InIdx(k).Rb, .comp1, .comp2, .Factor, n, sub_Nd.Length, sub_Nd)
                    End Select
                    If errs.Length <> 0 Then Return errs

                    ' mNode and m serve as the node counts for the main and dependent lists passed
                    ' with .cp and .cd.
                    FemapNodeCsysSet(fenode, .cp, .cd, mNode, mnd)
                    FemapNodeCsysSet(fenode, .cp, .cd, m, sub_Nd)
                End With
            Next
            ' Releases the reference to the FEMAP node object.
            fenode = Nothing

            Return ""
        Catch ex As Exception
            ' The message carries the exception text and stack trace so the failing step can be
            ' located.
            Return "剛体要素(異なる入力タイプ)の作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' Returns "" on success, including when nothing is written. index receives the last element ID
    ''' written, and nBeNode is how many entries of BeSubp are read.
    ''' </summary>
    Function FemapRigidNode(ByRef nRbe As Integer, type As Integer, ByRef index As Integer, comp1 As Integer, comp2 As Integer, Factor As Double, idMain As Integer, nBeNode As Integer, BeSubp() As Integer) As String
        Try
            Dim mdArray() As Integer
            Dim mdIdx As Integer

            ' Drops every dependent equal to the main node, keeping the others in their sorted
            ' order.
            For n As Long = 0 To nBeNode - 1
                If idMain <> BeSubp(n) Then
                    ReDim Preserve mdArray(mdIdx)
                    mdArray(mdIdx) = BeSubp(n)
                    mdIdx += 1
                End If
            Next

            ' When every dependent equals the main node, nothing is written and index and nRbe
            ' stay unchanged.
            If mdIdx = 0 Then Return "" '従属節点がメイン節点と同じでした。

            Dim feelem As Object
            feelem = femap.feelem
            Dim chk As Boolean
            Dim id As Integer = 0

            ' For each dependent node and each digit position of comp1, a property is looked up
            ' whose Factor matches and whose comp is that digit of comp1 followed by the same
            ' digit of comp2. For example, comp1 = 123 and comp2 = 456 look for 14, 25 and 36. If
            ' comp2 has fewer digits, Substring throws and the catch returns an error.
            If type Mod 10 = 1 Then ' 変換タイプが1ならばね要素に変換
                feelem.Type = 7
                feelem.topology = 0
                feelem.color = UserColor.Elas
                feelem.node(0) = idMain
                Dim idComp1 As String = comp1.ToString
                Dim idComp2 As String = comp2.ToString
                For jj = 0 To mdIdx - 1
                    feelem.node(1) = mdArray(jj)

                    For n = 0 To idComp1.Length - 1
                        Dim propid As Integer = 0
                        For nn = 1 To num.Elas
                            With El(nn)
                                If Factor = .Factor AndAlso CInt(idComp1.Substring(n, 1) & idComp2.Substring(n, 1)) = .comp Then
                                    propid = .id
                                    Exit For
                                End If
                            End With
                        Next
                        If propid = 0 Then Return "プログラムエラーです。ばね要素のプロパティ設定でエラーが発生しました。"
                        feelem.propID = propid

                        ' Each element is stored under the next free ID, so index ends as the ID
                        ' of the last spring written.
                        id = feelem.nextemptyid
                        index = id
                        rc = feelem.put(id)
                    Next
                Next

            Else     ' いくつ点でも、RBE3に変換する場合

                '同じIDがないか確認し、なければデータセットする。
                chk = False
                ' A pair counts as already written in either order, and only the first dependent
                ' node is compared.
                For i = 0 To nRbe - 1
                    If (idMain = ab(i) AndAlso mdArray(0) = ac(i)) Or
                       (idMain = ac(i) AndAlso mdArray(0) = ab(i)) Then
                        chk = True
                        Exit For
                    End If
                Next

                ' The pair is recorded before the element is written, so later calls skip the same
                ' main and first dependent.
                If chk = False Then
                    ReDim Preserve ab(nRbe)
                    ReDim Preserve ac(nRbe)
                    ab(nRbe) = idMain
                    ac(nRbe) = mdArray(0)
                    nRbe += 1
                    ' RBE3に変換する場合、AddtionalNodeは依存側のノードとする。

                    Dim AddtionalNodeID(mdIdx) As Integer
                    Dim v6num(mdIdx) As Double
                    Dim AddtionalNodesDOF(mdIdx * 6 - 1) As Integer ' v6numの6つの地で、

                    ' For types ending in 3, each dependent gets weight Factor, and digit d of
                    ' comp2 sets slot n*6+d-1; comp2 = 123 on dependent 1 sets slots 6, 7 and 8.
                    ' For other types, the weights and DOF flags stay zero.
                    If type Mod 10 = 3 Then
                        For n = 0 To mdIdx - 1
                            v6num(n) = Factor
                            For n1 = 0 To comp2.ToString.Trim.Length - 1
                                AddtionalNodesDOF(n * 6 + CInt(comp2.ToString.Trim.Substring(n1, 1)) - 1) = 1
                            Next
                        Next
                    End If

                    feelem.Type = 29
                    feelem.topology = 13        '//MSC NASTRANのRBE3 topology FET_RBE3_MASTER_DOF_TOP
                    feelem.color = UserColor.Rigd
                    feelem.node(0) = idMain    '従属

                    ' Each digit d of comp1 sets the release flag for DOF d-1 on node slot 0, the
                    ' main node.
                    For n = 0 To comp1.ToString.Trim.Length - 1
                        feelem.release(0, CInt(comp1.ToString.Trim.Substring(n, 1)) - 1, 1) ' for dependent node
                    Next

                    If type Mod 10 = 3 Then
                        For n = 0 To comp2.ToString.Trim.Length - 1
                            feelem.release(1, CInt(comp2.ToString.Trim.Substring(n, 1)) - 1, 1) ' for Additional node
                        Next
                    End If

                    ' Passes mdIdx dependent nodes with their weights and DOF flags before the
                    ' element is stored.
                    rc = feelem.PutNodeList(0, mdIdx, mdArray, AddtionalNodeID, v6num, AddtionalNodesDOF)

                    id = feelem.nextemptyid
                    index = id
                    rc = feelem.put(id)
                End If
            End If

            feelem = Nothing
            Return ""
        Catch ex As Exception
            Return "剛体要素の作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
