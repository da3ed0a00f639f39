' Builds FEMAP multipoint constraint equations and the scalar points they reference.
' FemapMultiPoint2 writes one equation per digit of a component number, tying a main node to a sub
' node through an optional scalar point. It records each scalar point it creates in the caller's
' Spoint array and in the shared sPointIdx table. FemapSpointBoundary walks the Mp records and
' creates the same scalar point IDs by the same digit rule. Both return an empty string on success
' and a Japanese error message otherwise.
Partial Module MdFemap
    ''' <summary>
    ''' Upper bound checked against the running scalar point count in FemapMultiPoint2.
    ''' </summary>
    Public Const MAX_SPOINT As Integer = 9999999


    ''' <summary>
    ''' numSpoint is passed ByRef and rises once per component digit whether or not sp is set, so
    ''' the caller's count carries across calls.
    ''' </summary>
    Public Function FemapMultiPoint2(ByVal mid As Integer,
                                    ByVal idMain As Integer, ByVal idSub As Integer,
                                    ByVal sp As Integer, ByVal comp As Integer,
                                    ByRef numSpoint As Integer, ByRef Spoint() As Integer) As String

        Try
            ' FEMAP オブジェクト
            Dim bcs As femap.BCSet = femap.feBCSet
            Dim bcn As femap.BCNode = femap.feBCNode
            Dim bce As femap.BCEqn = femap.feBCEqn
            Dim node As femap.Node = femap.feNode

            ' 多点拘束セットを設定します
            bcs.title = "NASTRAN MPC " & mid.ToString
            bcs.IsCombination = 0
            bcs.Put(mid)

            ' 多点拘束条件（bce)の定義
            bce.setID = mid

            ' 節点データ定義
            bcn.setID = MdMain.Main.Sid
            ' All six DOF flags are cleared before this node constraint is put on each new scalar
            ' point in set MdMain.Main.Sid.
            bcn.dof(0) = 0
            bcn.dof(3) = 0
            bcn.dof(1) = 0
            bcn.dof(4) = 0
            bcn.dof(2) = 0
            bcn.dof(5) = 0

            ' 節点データ設定
            Dim id As Integer

            ' 成分ごとに処理
            For i As Integer = 0 To Str(comp).Trim.Length - 1
                Dim compI = CInt(Str(comp).Trim.Substring(i, 1))
                ' data
                If sp <> 0 Then
                    ' A single-digit comp uses sp itself, while several digits each get sp plus
                    ' the digit, so sp = 1000 and comp = 123 give 1001, 1002 and 1003.
                    If Str(comp).Trim.Length = 1 Then
                        id = sp
                    Else
                        id = sp + compI
                    End If
                    ' set
                    Spoint(numSpoint) = id
                    If numSpoint >= (MAX_SPOINT) Then
                        FemapMultiPoint2 = "スカラーポイント数が制限" & MAX_SPOINT & "を超えています。"
                        Exit Function
                    End If
                    ' sPointIdx holds the 1-based position of each scalar point, and zero means
                    ' the ID is unused, so a nonzero entry stops the run with a duplicate message.
                    If sPointIdx(id) <> 0 Then
                        FemapMultiPoint2 = "スカラーポイントIDが重複しています。" & vbLf &
                                           "スカラーポイントID:" & id.ToString & "をチェックして下さい。"
                        Exit Function
                    End If
                    ' write
                    numSpoint += 1
                    sPointIdx(id) = numSpoint

                    ' Get loads any existing node with this ID so that Put rewrites it as a scalar
                    ' point.
                    node.Get(id)
                    node.ID = id
                    node.Type = 1 ' Scalar Point
                    node.Put(id)

                    bcn.Put(id)
                Else
                    numSpoint += 1
                End If

                ' data comp set
                ' The running count is the equation ID, with or without sp, as a scalar point ID
                ' could equal the count of another call without sp in the same set.
                bce.ID = numSpoint
                ' The terms are the main node's component, the scalar point's DOF 0 and the sub
                ' node's component, with coefficients 1, 1 and -1.
                bce.dof(0) = compI           ' 成分
                bce.dof(1) = 0
                bce.dof(2) = compI           ' 成分
                bce.Node(0) = idMain
                If sp <> 0 Then bce.Node(1) = id
                bce.Node(2) = idSub
                bce.coefficient(0) = 1
                bce.coefficient(1) = 1
                bce.coefficient(2) = -1

                bce.Put(numSpoint)
            Next

            bcn = Nothing
            bce = Nothing
            node = Nothing

            FemapMultiPoint2 = ""
        Catch ex As Exception
            ' Any exception becomes a returned message with its text and stack trace instead of
            ' propagating.
            FemapMultiPoint2 = "多点拘束データ作成中に予期しないエラーが発生しました。" & vbLf &
                               ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' Unlike FemapMultiPoint2, this checks neither the limit nor duplicates, and it adds no node
    ''' constraint or sPointIdx entry.
    ''' </summary>
    Public Function FemapSpointBoundary() As String

        Try
            If num.Mpc = 0 Then
                FemapSpointBoundary = ""
                Exit Function
            End If

            '2 スカラーポイントの作成（TYPE=1:SPOINT)---------------------------------------------------------------------------------

            ' FEMAP オブジェクト
            Dim fNode As femap.Node = femap.feNode


            ' SPOINT-ID 設定 -------------------------------------
            For im As Integer = 1 To num.Mpc
                With Mp(im)

                    Dim nID As Integer
                    ' Records without a scalar point produce no nodes.
                    If .sp = 0 Then Continue For

                    ' 成分ごとに処理
                    For i As Integer = 0 To Str(.comp).Trim.Length - 1
                        Dim compI = CInt(Str(.comp).Trim.Substring(i, 1))
                        ' data
                        If Str(.comp).Trim.Length = 1 Then
                            nID = .sp
                        Else
                            nID = .sp + compI
                        End If

                        ' write
                        fNode.Get(nID)
                        fNode.ID = nID
                        fNode.Type = 1  ' spoint
                        fNode.Put(nID)

                    Next

                End With
            Next

            fNode = Nothing

            FemapSpointBoundary = ""

        Catch ex As Exception
            FemapSpointBoundary = "スカラーポイントの作成中に予期しないエラーが発生しました。" & vbLf &
                                  ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
End Module
