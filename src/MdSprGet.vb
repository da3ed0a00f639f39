' Reads every input sheet of the spreadsheet control into the module-level model data, then checks
' that the data fits together, and returns either the first error message or an empty string.
' SprGetInputAll first clears the stored data, then calls one reader per sheet in a fixed order.
' Each reader returns an error string, and the first non-empty one stops the sequence.
' Beam-section, solid-section, support, node-mode and dynamic-load readers run only when
' Main.Dimension is 3. After reading, it restores the original sheet, sets the coordinate systems
' and runs the MdInput checks. It then confirms that the IDs selected for the analysis exist in
' the read data, activating the sheet or analysis-set row the user must correct.
Option Strict Off
Option Explicit On

Imports System.Math
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports FarPoint.Win.Spread.CellType
Imports System
Partial Module MdSprGet

    '================================================================================
    '   機能：モデルシートからデータを得る（データの確認はしない）
    '  引数：SprObj  : スプレッドオブジェクト
    ' 戻り値：エラーメッセージ("":正常)
    '================================================================================
    Function SprGetInputAll(SprObj As Object) As String
        ' Any exception thrown by a reader or check is caught below and turned into a message, so
        ' callers always receive a string rather than an exception.
        Try

            Dim wrk As String = ""

            Dim mesh_load As Integer
            ' The sheet active on entry is saved here and put back only after every reader has
            ' succeeded.
            mesh_load = SprObj.ActiveSheetIndex

            '全てのシートを読込む
            wrk = MdInput.ClearData()                               '構造体の初期化
            ' ClearData runs before any reader so that all the readers fill freshly initialised
            ' structures, and its own error string is returned the same way.
            If wrk.Length <> 0 Then Return wrk
            ' Every reader follows the same contract: an empty string on success, or a message
            ' that is returned unchanged. An early return skips every later sheet and also skips
            ' restoring the original active sheet below.
            wrk = SprGetAnalysis(SprObj)                            '解析
            If wrk.Length <> 0 Then Return wrk

            wrk = SprGetFile(SprObj)                                'ファイル
            If wrk.Length <> 0 Then Return wrk
            wrk = SprGetMaterial(SprObj)                            '材料
            If wrk.Length <> 0 Then Return wrk
            wrk = SprGetPShell(SprObj)                              '板厚
            If wrk.Length <> 0 Then Return wrk
            ' Beam and solid section sheets are read only for three-dimensional models. For any
            ' other value of Main.Dimension they are skipped.
            If Main.Dimension = 3 Then

                wrk = SprGetPBar(SprObj)                            '梁断面(3D)
                If wrk.Length <> 0 Then Return wrk
            End If
            If Main.Dimension = 3 Then

                wrk = SprGetPSolid(SprObj)                          '立体断面(3D)
                If wrk.Length <> 0 Then Return wrk
            End If

            wrk = SprGetIdSet(SprObj)                               'ID(自動採番)
            If wrk.Length <> 0 Then Return wrk
            wrk = SprGetCurveMesh(SprObj)                           '辺メッシュ
            If wrk.Length <> 0 Then Return wrk
            wrk = SprGetSurfaceMeshApproach(SprObj)                 '面メッシュ方法
            If wrk.Length <> 0 Then Return wrk
            wrk = SprGetSurfaceMeshSize(SprObj)                     '面メッシュサイズ
            If wrk.Length <> 0 Then Return wrk
            wrk = SprGetSurfaceAutoMesh(SprObj)                     '面自動メッシュサイズ
            If wrk.Length <> 0 Then Return wrk
            wrk = SprGetSolidMeshSize(SprObj)                       '体メッシュサイズ
            If wrk.Length <> 0 Then Return wrk
            wrk = SprGetSolidAutoMesh(SprObj)                       '体自動メッシュサイズ
            If wrk.Length <> 0 Then Return wrk

            wrk = SprGetPoint(SprObj)                               '点
            If wrk.Length <> 0 Then Return wrk
            wrk = SprGetLine(SprObj)                                '線
            If wrk.Length <> 0 Then Return wrk
            wrk = SprGetCurve(SprObj)                               '曲線
            If wrk.Length <> 0 Then Return wrk
            wrk = SprGetCircle(SprObj)                              '円弧
            If wrk.Length <> 0 Then Return wrk
            wrk = SprGetSpline(SprObj)                              'スプライン
            If wrk.Length <> 0 Then Return wrk

            wrk = SprGetEditCurve(SprObj)                           '曲線編集
            If wrk.Length <> 0 Then Return wrk

            wrk = SprGetSurface(SprObj)                             '面
            If wrk.Length <> 0 Then Return wrk
            wrk = SprGetEditSurface(SprObj)                         '面編集
            If wrk.Length <> 0 Then Return wrk
            wrk = SprGetSolid(SprObj)                               '体
            If wrk.Length <> 0 Then Return wrk
            wrk = SprGetEditSolid(SprObj)                           '体編集
            If wrk.Length <> 0 Then Return wrk
            wrk = SprGetSliceSolid(SprObj)                          '体編集
            If wrk.Length <> 0 Then Return wrk

            wrk = SprGetMass(SprObj)                                '集中質量
            If wrk.Length <> 0 Then Return wrk
            wrk = SprGetRigid(SprObj)                               '剛体
            If wrk.Length <> 0 Then Return wrk

            wrk = SprGetWorkSys(SprObj)                             '作業座標系
            If wrk.Length <> 0 Then Return wrk
            wrk = SprGetWorkId(SprObj)                              '作業ID
            If wrk.Length <> 0 Then Return wrk
            wrk = SprGetLayerSys(SprObj)                            'レイヤー座標系
            If wrk.Length <> 0 Then Return wrk
            wrk = SprGetlayerId(SprObj)                             'レイヤーID
            If wrk.Length <> 0 Then Return wrk
            wrk = SprGetCupling(SprObj)                             '結合剛
            If wrk.Length <> 0 Then Return wrk
            ' The support sheet is read only when Main.Dimension is 3, like the node-mode and
            ' dynamic-load sheets below.
            If Main.Dimension = 3 Then
                wrk = SprGetSupport(SprObj)                         '支持
                If wrk.Length <> 0 Then Return wrk
            End If
            wrk = SprGetBoundary(SprObj)                            '拘束条件
            If wrk.Length <> 0 Then Return wrk
            wrk = SprGetLoad(SprObj)                                '構造荷重
            If wrk.Length <> 0 Then Return wrk
            If Main.Dimension = 3 Then
                wrk = SprGetMode(SprObj)                            '節点モード
                If wrk.Length <> 0 Then Return wrk
            End If
            If Main.Dimension = 3 Then
                wrk = SprGetDload(SprObj)                           '動荷重
                If wrk.Length <> 0 Then Return wrk
            End If

            wrk = SprGetCoordSys(SprObj)                            'ローカル座標系
            If wrk.Length <> 0 Then Return wrk
            wrk = SprGetLocalId(SprObj)                             'ローカルID
            If wrk.Length <> 0 Then Return wrk
            wrk = SprGetView(SprObj)                                '図示
            If wrk.Length <> 0 Then Return wrk
            wrk = SprGetOption(SprObj)                              '図示オプション
            If wrk.Length <> 0 Then Return wrk

            '元のシートに戻す
            SprObj.ActiveSheetIndex = mesh_load

            '同期のため作業座標系とローカル座標系を設定する
            wrk = MdInput.SetLocalCsys()                            'ローカル座標系
            ' Local and work coordinate systems are set only after the work, layer and local
            ' sheets above have been read. A failure here ends the method before any input check.
            If wrk.Length <> 0 Then Return wrk
            wrk = MdInput.SetWorkSys()                              '作業座標系
            If wrk.Length <> 0 Then Return wrk

            '入力内容をチェックする
            If Main.FileCheck.Length <> 0 Then                      '一括実行ファイルチェック
                ' When Main.FileCheck is non-empty, that list is checked first, and its error is
                ' returned before the overall CheckInput runs.
                wrk = MdInput.CheckInputList(Main.FileCheck)
                If wrk.Length <> 0 Then Return wrk
            End If

            If wrk.Length = 0 Then
                wrk = MdInput.CheckInput()                          '全体チェック
            End If

            '未入力チェック
            '連続解析 2016/09/30
            If Main.StepNo <= 0 Then
                ' The required-data check runs only when Main.StepNo is zero or less. AnaType 0
                ' needs static loads, 1 needs eigenvalue data and 2 needs dynamic loads, while any
                ' other value passes without a check.
                Select Case Main.AnaType
                    Case 0                                          '通常，伝達関数
                        If num.Load = 0 Then
                            Return "静解析の場合は必ず静解析荷重データを入力して下さい。"
                        End If
                    Case 1                                          '固有値解析)
                        If num.Eigen = 0 Then
                            Return "固有値解析)の場合は必ず固有値解析データを入力して下さい。"
                        End If
                    Case 2                                          '過渡応答
                        If num.Dload = 0 Then
                            Return "動解析の場合は必ず動解析荷重データを入力して下さい。"
                        End If
                End Select
            End If


            ' Boundary data is required only when Main.StepNo is zero or less. With a positive
            ' step number and no boundaries, the search loop below runs zero times and passes.
            If Main.StepNo <= 0 AndAlso num.Boundary = 0 Then
                SprObj.ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "拘束条件")
                Return "拘束条件が｢拘束条件｣シートに入力れていません。"
            End If
            ' This is a linear search over the 1-based Bc array that stops at the first entry
            ' whose sid equals Main.Sid. Reaching i = num.Boundary without a match means no entry
            ' matched. For example, with sids 1, 2, 4 and Main.Sid 5, the loop reaches i = 3
            ' unmatched and returns the error.
            For i As Integer = 1 To num.Boundary
                If Main.Sid = Bc(i).sid Then Exit For
                If i = num.Boundary Then
                    ' The analysis set sheet is made active before row 7 is selected.
                    SprObj.ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "解析セット")
                    SprObj.ActiveSheet.SetActiveCell(7, 0)
                    Return "拘束(SID)が｢拘束条件｣シートに入力れていません。"
                End If
            Next i
            ' A Main.Mid of 0 means no multi-point constraint is selected, so the MPC count and ID
            ' checks run only for a non-zero Mid.
            If Main.Mid <> 0 AndAlso num.Mpc = 0 Then
                SprObj.ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "多点拘束")
                Return "多点拘束が｢多点拘束｣シートに入力れていません。"
            End If
            If Main.Mid <> 0 Then
                For i As Integer = 1 To num.Mpc
                    If Main.Mid = Mp(i).mid Then Exit For
                    If i = num.Mpc Then
                        SprObj.ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "解析セット")
                        SprObj.ActiveSheet.SetActiveCell(8, 0)
                        ' The message begins with the row-header text of row 8 on the analysis-set
                        ' sheet, so it names the field as the user sees it there.
                        Return SprObj.ActiveSheet.RowHeader.Cells(8, 0).Text & "が｢" & "多点拘束" & "｣シートに入力れていません。"
                    End If
                Next
            End If

            If Main.StepNo <= 0 Then        '連続解析 2016/09/30
                ' For static analysis, Main.Load must match the Lid of some Lo entry. Otherwise
                ' row 9 of the analysis-set sheet is activated and named in the message.
                If Main.AnaType = 0 Then                            '静解析
                    If num.Load = 0 Then
                        SprObj.ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "静解析")
                        Return "静解析条件が｢静解析｣シートに入力れていません。"
                    End If
                    For i As Integer = 1 To num.Load
                        If Main.Load = Lo(i).Lid Then Exit For
                        If i = num.Load Then
                            SprObj.ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "解析セット")
                            SprObj.ActiveSheet.SetActiveCell(9, 0)
                            Return SprObj.ActiveSheet.RowHeader.Cells(9, 0).Text & "が｢" & "静解析" & "｣シートに入力れていません。"
                        End If
                    Next
                End If
                ' Eigenvalue data is required for both eigenvalue (1) and transient (2) analyses.
                ' Main.Meth is matched against Eg(i).id, and a missing ID activates row 10.
                If Main.AnaType = 1 Or Main.AnaType = 2 Then        '固有且つ過渡応解析を含む
                    If num.Eigen = 0 Then
                        SprObj.ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "固有値解析")
                        Return "固有値析条件が｢固有値解析｣シートに入力れていません。"
                    End If
                    For i As Integer = 1 To num.Eigen
                        If Main.Meth = Eg(i).id Then Exit For
                        If i = num.Eigen Then
                            SprObj.ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "解析セット")
                            SprObj.ActiveSheet.SetActiveCell(10, 0)
                            Return SprObj.ActiveSheet.RowHeader.Cells(10, 0).Text & "が｢" & "固有値解析" & "｣シートに入力れていません。"
                        End If
                    Next
                End If
                ' A transient analysis also needs Main.Dload to match the id of a Dl entry.
                ' Otherwise row 11 of the analysis-set sheet is activated and named in the
                ' message.
                If Main.AnaType = 2 Then                            '過渡応答
                    If num.Eigen = 0 Then
                        SprObj.ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "動解析")
                        Return "動解析条件が｢動解析｣シートに入力れていません。"
                    End If
                    For i As Integer = 1 To num.Dload
                        If Main.Dload = Dl(i).id Then Exit For
                        If i = num.Dload Then
                            SprObj.ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "解析セット")
                            SprObj.ActiveSheet.SetActiveCell(11, 0)
                            Return SprObj.ActiveSheet.RowHeader.Cells(11, 0).Text & "が｢" & "動解析" & "｣シートに入力れていません。"
                        End If
                    Next
                End If
            End If

            ' Reaching this point returns an empty string, which callers treat as success.
            Return ""
        Catch ex As Exception
            ' The message joins a fixed prefix, the exception message and the stack trace with
            ' line feeds.
            Return "シートデータの読込み中に予期しないエラーが発生しました。" & vbLf &
                            ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
