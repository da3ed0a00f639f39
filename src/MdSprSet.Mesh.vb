' Fills five spreadsheet sheets, for curve mesh, surface mesh approach, surface mesh size, surface
' auto mesh and solid mesh size, from the global attribute tables. Each function makes its sheet
' active by name through MdSprInit.GetSheetIndex and clears that sheet's data model. It then walks
' InIdx from 1 to MAX_INDEX, follows that element's index into its own table (Cum, Sua, Sum, Sup
' or Som), and writes one packed row for each record whose iType is 0. A local old_num remembers
' the record behind the previous row, so layer, color and some settings are left blank when they
' equal the row above, unless the matching vFlag member is set. Each function returns an empty
' string on success, or an error message from an SprFormat call or a caught exception.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread.Model

Partial Module MdSprSet

  '-------------------------------------------------------------------------------
  '	機能：｢モデル｣シートのスプレッドシートにカーブメッシュのデータを表示する
  '
  '	名称：SprSetCurveMesh
  '	
  '	引数：SprObj      I   スプレッドシートのオブジェクト
  '	
  ' 戻り値：エラーメッセージ（正常終了時は空文字）
  '-------------------------------------------------------------------------------
  Public Function SprSetCurveMesh(
    ByVal SprObj As Object) As String

    ' Any exception, such as a failed late-bound member on SprObj or a bad table index, is caught
    ' below and returned as text, so callers only have to test for a non-empty string.
    Try

      Dim msg As String
      ' old_num starts at 0, meaning no previous row, which forces the first written row to show
      ' every value; cnt is the current table index.
      Dim rowCnt, cnt, old_num As Integer

      msg = ""
      ' The row counter starts at -1 so that the first increment puts the first record on sheet
      ' row 0.
      rowCnt = -1

      With SprObj

        ' SprObj is typed as Object, so this and the later members are resolved late, which needs
        ' Option Strict Off; the chosen sheet stays active after the function returns.
        .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "カーブメッシュ")
        ' Values are written through the sheet's data model by row and column index, starting from
        ' column 0.
        Dim sheetData As DefaultSheetDataModel = .ActiveSheet.Models.Data

        'クリア
        Call sheetData.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)

        '全要素カーブメッシュの表示
        For i As Integer = 1 To MAX_INDEX

          'サーチ
          If InIdx(i).Cum <> 0 Then

            ' A zero in InIdx(i).Cum means element i has no curve mesh entry, so index 0 of Cum is
            ' never read; rows come out in InIdx order, not in Cum order.
            cnt = InIdx(i).Cum

            'カーブメッシュテーブル
            With Cum(cnt)

              ' Only records of type 0 get a row, and skipped records use no row number, so the
              ' rows stay packed; the Select Case below can therefore only take its Case 0 branch.
              If .iType = 0 Then

                rowCnt = rowCnt + 1

                sheetData.SetValue(rowCnt, 0, .iType)              '属性タイプ
                sheetData.SetValue(rowCnt, 1, .id)                 '属性番号
                sheetData.SetValue(rowCnt, 2, .idf)                '個別設定
                ' Layer and color are shown only when they differ from the previously written
                ' record. For example, records with idl 3, 3 and 5 show 3, a blank and 5. Setting
                ' vFlag.CurveMeshSize shows every value, and here this happens whatever idf holds.
                If vFlag.CurveMeshSize OrElse old_num = 0 OrElse .idl <> Cum(old_num).idl Then
                  sheetData.SetValue(rowCnt, 3, .idl)              '要素ＩＤ1 レイヤ
                End If
                If vFlag.CurveMeshSize OrElse old_num = 0 OrElse .inc <> Cum(old_num).inc Then
                  sheetData.SetValue(rowCnt, 4, .inc)              '要素ＩＤ2 色
                End If

                Select Case .iType
                  Case 0
                    ' When numElem is 0, the size and the minimum element counts go into columns 6
                    ' to 9; any other count, such as 8, leaves those four cells blank.
                    sheetData.SetValue(rowCnt, 5, .numElem)                  '総要素数
                    If .numElem = 0 Then
                      sheetData.SetValue(rowCnt, 6, .meshSize)               'メッシュサイズ
                      sheetData.SetValue(rowCnt, 7, .minLine)                '直線上の要素数
                      sheetData.SetValue(rowCnt, 8, .minClosed)              '閉曲線上の要素数
                      sheetData.SetValue(rowCnt, 9, .minOther)               'その他の曲線上の要素数
                    End If
                    sheetData.SetValue(rowCnt, 10, .biasMethod)              'ビアス方法
                    sheetData.SetValue(rowCnt, 11, .spacing)                 '不均一間隔
                    ' Bias and its location (columns 12 and 13) are written only when a bias
                    ' method other than 0 is set.
                    If Not .biasMethod = 0 Then
                      sheetData.SetValue(rowCnt, 12, .bias)                  'ビアス
                      sheetData.SetValue(rowCnt, 13, .biasLoc)               '作用位置
                    End If
                End Select

                '属性要素数の表示チェック
                msg = SprFormatCurveMesh(SprObj, rowCnt, 5)
                ' The format check runs on columns 5 and 10 of the row just written; the first
                ' non-empty message is returned at once, and rows already written stay on the
                ' sheet.
                If msg.Length <> 0 Then Return msg

                msg = SprFormatCurveMesh(SprObj, rowCnt, 10)
                If msg.Length <> 0 Then Return msg

                ' old_num moves on only after a row is written and has passed its checks, so the
                ' next comparison uses this record.
                old_num = cnt

              End If

            End With

          End If

        Next

      End With

      ' Also reached when no record qualifies, which leaves the sheet cleared and empty.
      Return ""

    Catch ex As Exception

      ' The message joins a fixed sheet-specific text, the exception message and its stack trace,
      ' separated by line feeds.
      Return "｢カーブメッシュ｣シートの表示中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace

    End Try
  End Function

  '-------------------------------------------------------------------------------
  '	機能：｢モデル｣シートのスプレッドシートにサーフェイスメッシュアプローチのデータを表示する
  '
  '	名称：SprSetSurfaceMeshApproach
  '	
  '	引数：SprObj      I   スプレッドシートのオブジェクト
  '	
  ' 戻り値：エラーメッセージ（正常終了時は空文字）
  '-------------------------------------------------------------------------------
  Public Function SprSetSurfaceMeshApproach(
    ByVal SprObj As Object) As String

    Try

      Dim msg As String
      Dim rowCnt, cnt, old_num As Integer

      msg = ""
      rowCnt = -1

      With SprObj

        ' This selects the surface mesh approach sheet by name and then clears the whole used
        ' range, so rows left from an earlier fill do not remain.
        .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "サーフェイスメッシュアプローチ")
        Dim sheetData As DefaultSheetDataModel = .ActiveSheet.Models.Data

        '全要素サーフェイスメッシュアプローチの表示
        Call sheetData.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)

        For i As Integer = 1 To MAX_INDEX

          'サーチ
          If InIdx(i).Sua <> 0 Then

            ' A zero index means the element has no entry in Sua, so Sua(0) is never read.
            cnt = InIdx(i).Sua

            'サーフェイスメッシュアプローチテーブル
            With Sua(cnt)

              ' Records whose type is not 0 are skipped without using a row number.
              If .iType = 0 Then

                rowCnt = rowCnt + 1

                sheetData.SetValue(rowCnt, 0, .iType)              '属性タイプ
                sheetData.SetValue(rowCnt, 1, .id)                 '属性番号
                sheetData.SetValue(rowCnt, 2, .idf)                '個別設定
                ' Unlike the curve mesh sheet, layer and color appear only when idf is nonzero.
                ' old_num still advances past rows whose idf is 0, so the next comparison is made
                ' against that record's idl and inc even though they were not shown.
                If .idf <> 0 Then
                  ' The flag name is used as it stands; when it is set, each layer value is shown
                  ' without comparing it to the previous record.
                  If vFlag.SurfaceMeashApproach OrElse old_num = 0 OrElse .idl <> Sua(old_num).idl Then
                    sheetData.SetValue(rowCnt, 3, .idl)            '要素ＩＤ1 レイヤ
                  End If
                  If vFlag.SurfaceMeashApproach OrElse old_num = 0 OrElse .inc <> Sua(old_num).inc Then
                    sheetData.SetValue(rowCnt, 4, .inc)            '要素ＩＤ2 色
                  End If
                End If

                Select Case .iType
                  Case 0
                    sheetData.SetValue(rowCnt, 5, .Approach)                  '領域アプローチ

                    '領域アプローチ
                    Select Case .Approach
                      ' The number of parameters written depends on Approach. Approach 6 writes
                      ' p(0) to column 6, approaches 4 and 5 write p(0) to p(2) to columns 6 to 8,
                      ' and approach 3 writes p(0) to p(3) to columns 6 to 9. Any other value
                      ' writes no parameters.
                      Case 6
                        sheetData.SetValue(rowCnt, 6, .p(0))          'シードサーフェース(1点目)
                      Case 4, 5
                        For k As Integer = 0 To 2
                          sheetData.SetValue(rowCnt, 6 + k, .p(k)) 'パラメータ(1点目 - 3点目)
                        Next
                      Case 3
                        For k As Integer = 0 To 3
                          sheetData.SetValue(rowCnt, 6 + k, .p(k)) 'パラメータ(1点目 - 4点目)
                        Next
                    End Select
                End Select

                '領域アプローチの表示チェック
                msg = SprFormatSurfaceMeshApproach(SprObj, rowCnt, 5)
                ' Only the approach column (5) is checked here; a failure returns before old_num
                ' is updated.
                If msg.Length <> 0 Then Return msg

                ' This record becomes the reference for the repeat-blanking of the next row.
                old_num = cnt

              End If

            End With

          End If

        Next

      End With

      Return ""

    Catch ex As Exception

      Return "｢サーフェイスメッシュアプローチ｣シートの表示中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace

    End Try
  End Function

  '-------------------------------------------------------------------------------
  '	機能：｢モデル｣シートのスプレッドシートにサーフェイスメッシュサイズのデータを表示する
  '
  '	名称：SprSetSurfaceMeshSize
  '	
  '	引数：SprObj      I   スプレッドシートのオブジェクト
  '	
  ' 戻り値：エラーメッセージ（正常終了時は空文字）
  '-------------------------------------------------------------------------------
  Public Function SprSetSurfaceMeshSize(
    ByVal SprObj As Object) As String

    Try

      ' No format check is called in this function, so it returns an error message only when an
      ' exception is caught.
      Dim rowCnt, cnt, old_num As Integer

      rowCnt = -1

      With SprObj

        .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "サーフェイスメッシュサイズ")
        Dim sheetData As DefaultSheetDataModel = .ActiveSheet.Models.Data

        '全要素サーフェイスメッシュサイズの表示
        Call sheetData.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)

        For i As Integer = 1 To MAX_INDEX

          'サーチ
          If InIdx(i).Sum <> 0 Then

            ' This is the index into Sum for element i; zero entries were filtered out just above.
            cnt = InIdx(i).Sum

            'サーフェイスメッシュサイズテーブル
            With Sum(cnt)

              If .iType = 0 Then

                rowCnt = rowCnt + 1

                sheetData.SetValue(rowCnt, 0, .iType)              '属性タイプ
                sheetData.SetValue(rowCnt, 1, .id)                 '属性番号
                sheetData.SetValue(rowCnt, 2, .idf)                '個別設定
                ' Layer and color follow the same idf and repeat rules as the approach sheet,
                ' using vFlag.SurfaceMeshSize.
                If .idf <> 0 Then
                  If vFlag.SurfaceMeshSize OrElse old_num = 0 OrElse .idl <> Sum(old_num).idl Then
                    sheetData.SetValue(rowCnt, 3, .idl)            '要素ＩＤ1 レイヤ
                  End If
                  If vFlag.SurfaceMeshSize OrElse old_num = 0 OrElse .inc <> Sum(old_num).inc Then
                    sheetData.SetValue(rowCnt, 4, .inc)            '要素ＩＤ2 色
                  End If
                End If

                Select Case .iType
                  Case 0
                    ' Each size setting in columns 5 to 13 is blanked when it equals the previous
                    ' record's value. For example, two consecutive records with the same MeshSize
                    ' leave column 5 empty on the second row, so a blank cell here means the value
                    ' equals the record shown above it.
                    If vFlag.SurfaceMeshSize OrElse old_num = 0 OrElse .MeshSize <> Sum(old_num).MeshSize Then sheetData.SetValue(rowCnt, 5, .MeshSize)    '要素サイズ
                    If vFlag.SurfaceMeshSize OrElse old_num = 0 OrElse .MinEdge <> Sum(old_num).MinEdge Then sheetData.SetValue(rowCnt, 6, .MinEdge)      '最小稜線長
                    If vFlag.SurfaceMeshSize OrElse old_num = 0 OrElse .MaxAngle <> Sum(old_num).MaxAngle Then sheetData.SetValue(rowCnt, 7, .MaxAngle)    '最大角度
                    If vFlag.SurfaceMeshSize OrElse old_num = 0 OrElse .MaxOnSmall <> Sum(old_num).MaxOnSmall Then sheetData.SetValue(rowCnt, 8, .MaxOnSmall) '最大角度補正
                    If vFlag.SurfaceMeshSize OrElse old_num = 0 OrElse .SmallSize <> Sum(old_num).SmallSize Then sheetData.SetValue(rowCnt, 9, .SmallSize)   '極小エッジ
                    If vFlag.SurfaceMeshSize OrElse old_num = 0 OrElse .VertexAspect <> Sum(old_num).VertexAspect Then sheetData.SetValue(rowCnt, 10, .VertexAspect)     '頂点近傍の形状制御
                    If vFlag.SurfaceMeshSize OrElse old_num = 0 OrElse .MappedRefinement <> Sum(old_num).MappedRefinement Then sheetData.SetValue(rowCnt, 11, .MappedRefinement)  '要素間隔
                    If vFlag.SurfaceMeshSize OrElse old_num = 0 OrElse .GrowthFactor <> Sum(old_num).GrowthFactor Then sheetData.SetValue(rowCnt, 12, .GrowthFactor)  '要素成長率
                    If vFlag.SurfaceMeshSize OrElse old_num = 0 OrElse .RefineRatio <> Sum(old_num).RefineRatio Then sheetData.SetValue(rowCnt, 13, .RefineRatio)     '再要素化サイズ
                End Select

                ' The reference advances for every written row, including rows whose cells were
                ' all blanked.
                old_num = cnt

              End If
            End With

          End If

        Next

      End With

      Return ""

    Catch ex As Exception

      Return "｢サーフェイスメッシュサイズ｣シートの表示中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace

    End Try
  End Function

  '-------------------------------------------------------------------------------
  '	機能：｢モデル｣シートのスプレッドシートにサーフェイスオートメッシュのデータを表示する
  '
  '	名称：SprSetSurfaceAutoMesh
  '	
  '	引数：SprObj      I   スプレッドシートのオブジェクト
  '	
  ' 戻り値：エラーメッセージ（正常終了時は空文字）
  '-------------------------------------------------------------------------------
  Public Function SprSetSurfaceAutoMesh(
    ByVal SprObj As Object) As String

    Try

      Dim msg As String
      Dim rowCnt, cnt, old_num As Integer

      msg = ""
      rowCnt = -1

      With SprObj

        .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "サーフェイスオートメッシュ")
        Dim sheetData As DefaultSheetDataModel = .ActiveSheet.Models.Data

        '全要素サーフィスオートメッシュの表示
        Call sheetData.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)

        For i As Integer = 1 To MAX_INDEX

          'サーチ
          If InIdx(i).Sup <> 0 Then

            ' This is the index into Sup for element i.
            cnt = InIdx(i).Sup

            'サーフェイスオートメッシュテーブル
            With Sup(cnt)

              If .iType = 0 Then

                rowCnt = rowCnt + 1

                sheetData.SetValue(rowCnt, 0, .iType)              '属性タイプ
                sheetData.SetValue(rowCnt, 1, .id)                 '属性番号
                sheetData.SetValue(rowCnt, 2, .idf)                '個別設定
                ' Layer and color are written only when idf is nonzero, with repeats blanked
                ' unless vFlag.SurfaceAutoMesh is set.
                If .idf <> 0 Then
                  If vFlag.SurfaceAutoMesh OrElse old_num = 0 OrElse .idl <> Sup(old_num).idl Then
                    sheetData.SetValue(rowCnt, 3, .idl)            '要素ＩＤ1 レイヤ
                  End If
                  If vFlag.SurfaceAutoMesh OrElse old_num = 0 OrElse .inc <> Sup(old_num).inc Then
                    sheetData.SetValue(rowCnt, 4, .inc)            '要素ＩＤ2 色
                  End If
                End If

                Select Case .iType
                  Case 0
                    ' ElemShape controls which columns are filled. The mesher (column 6) is
                    ' written only for shapes 2 and 3. The midside option (column 7) is written
                    ' for shapes 3 and 5, and its angle (column 8) only when MidsideGeom is 1.
                    sheetData.SetValue(rowCnt, 5, .ElemShape)                   '要素形状
                    If .ElemShape = 2 Or .ElemShape = 3 Then
                      sheetData.SetValue(rowCnt, 6, .Mesher)                    '使用するメッサー
                    End If
                    If .ElemShape = 3 Or .ElemShape = 5 Then
                      sheetData.SetValue(rowCnt, 7, .MidsideGeom)               '中間節点を厳密位置
                      If .MidsideGeom = 1 Then
                        sheetData.SetValue(rowCnt, 8, .MidsideAngle)            '中間節点を厳密位置角度
                      End If
                    End If
                    ' Columns 9 to 15, covering merge tolerance, smoothing, offset and
                    ' MapPedLevel, are written for every type-0 record, without repeat-blanking.
                    sheetData.SetValue(rowCnt, 9, .ConnectEdgeNodeTol)          'サーフェイス上の共通位置の節点のマージ(%)
                    sheetData.SetValue(rowCnt, 10, .SmoothLaplacian)            'スムージング
                    sheetData.SetValue(rowCnt, 11, .SmoothIter)                 'イタレーションの数
                    sheetData.SetValue(rowCnt, 12, .SmoothTolerance)            '公差
                    sheetData.SetValue(rowCnt, 13, .OffsetFrom)                 'オフセット
                    sheetData.SetValue(rowCnt, 14, .Offset)                     'オフセット(T-toler or AbsSize)
                    sheetData.SetValue(rowCnt, 15, .MapPedLevel)                'Ped
                    ' Columns 16 to 19 are written only when MapPedLevel is 1. Columns 21 and 22
                    ' also need shape 2 or 3 and MapSplitQuads equal to 0; for example, shape 4 or
                    ' a split value of 1 leaves them blank.
                    If .MapPedLevel = 1 Then
                      sheetData.SetValue(rowCnt, 16, .MapAngleDeviation)        '角度偏差
                      sheetData.SetValue(rowCnt, 17, .MapMinCornerAngle)        '最小コーナー角度
                      sheetData.SetValue(rowCnt, 18, .MapEqualOnly)             '限定等
                      sheetData.SetValue(rowCnt, 19, .MapSubdivisions)          'Subdivisions
                      If .ElemShape = 2 Or .ElemShape = 3 Then
                        If .MapSplitQuads = 0 Then
                          sheetData.SetValue(rowCnt, 21, .MapAltTri)            'Diagonal
                          sheetData.SetValue(rowCnt, 22, .MapRightBias)         'Bias
                        End If
                      End If
                    End If
                    ' Column 20 is written after the conditional block, outside the MapPedLevel
                    ' test, so Split is shown even when columns 16 to 19 stay empty.
                    sheetData.SetValue(rowCnt, 20, .MapSplitQuads)              'Split
                    sheetData.SetValue(rowCnt, 23, .PostMeshCleanup)            '新しい四辺形要素を作成し荒い要素を改善
                    ' The quad layer and cut angle settings (columns 24 and 25) apply only to
                    ' shapes 4 and 5.
                    If .ElemShape = 4 Or .ElemShape = 5 Then
                      sheetData.SetValue(rowCnt, 24, .QuadMeshLayers)           '四辺形要素
                      sheetData.SetValue(rowCnt, 25, .QuadCutAngle)             'コーナー角度(度)
                    End If
                    ' Columns 26 to 28 are written for shapes 4 and 5 whatever the mesher, and for
                    ' shapes 2 and 3 only when Mesher is 0. For example, shape 3 with Mesher 1
                    ' leaves them blank.
                    If .ElemShape = 4 Or .ElemShape = 5 Or
                        ((.ElemShape = 2 Or .ElemShape = 3) AndAlso .Mesher = 0) Then
                      sheetData.SetValue(rowCnt, 26, .MinBetween)               '最小節点間要素数
                      sheetData.SetValue(rowCnt, 27, .MaxAspect)                '最大アスペクト比
                      sheetData.SetValue(rowCnt, 28, .QuickCutNodes)            'スナップ
                    End If
                End Select

                '要素形状
                msg = SprFormatSurfaceAutoMesh(SprObj, rowCnt, 5)
                If msg.Length <> 0 Then Return msg

                '使用するメッサー
                msg = SprFormatSurfaceAutoMesh(SprObj, rowCnt, 6)
                If msg.Length <> 0 Then Return msg

                '中間節点を厳密位置
                msg = SprFormatSurfaceAutoMesh(SprObj, rowCnt, 7)
                If msg.Length <> 0 Then Return msg

                'Ped
                msg = SprFormatSurfaceAutoMesh(SprObj, rowCnt, 15)
                If msg.Length <> 0 Then Return msg

                'Split
                msg = SprFormatSurfaceAutoMesh(SprObj, rowCnt, 20)
                If msg.Length <> 0 Then Return msg

                ' old_num is set only after all five checks pass.
                old_num = cnt

              End If

            End With

          End If

        Next

      End With

      Return ""

    Catch ex As Exception

      Return "｢サーフェイスオートメッシュ｣シートの表示中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace

    End Try
  End Function

  '-------------------------------------------------------------------------------
  '	機能：｢モデル｣シートのスプレッドシートにソリッドメッシュサイズのデータを表示する
  '
  '	名称：SprSetSolidMeshSize
  '	
  '	引数：SprObj      I   スプレッドシートのオブジェクト
  '	
  ' 戻り値：エラーメッセージ（正常終了時は空文字）
  '-------------------------------------------------------------------------------
  Public Function SprSetSolidMeshSize(
    ByVal SprObj As Object) As String

    Try

      ' As in the surface size sheet, there are no format checks here, so success always returns
      ' an empty string.
      Dim rowCnt, cnt, old_num As Integer

      rowCnt = -1

      With SprObj

        .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "ソリッドメッシュサイズ")
        Dim sheetData As DefaultSheetDataModel = .ActiveSheet.Models.Data

        '全要素ソリッドメッシュサイズの表示
        Call sheetData.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)

        For i As Integer = 1 To MAX_INDEX

          'サーチ
          If InIdx(i).Som <> 0 Then

            ' This is the index into Som for element i; Som(0) is never read because zero entries
            ' are skipped.
            cnt = InIdx(i).Som

            'ソリッドメッシュサイズテーブル
            With Som(cnt)

              ' Only type-0 records produce a row, and rows stay packed from 0 upward.
              If .iType = 0 Then

                rowCnt = rowCnt + 1
                sheetData.SetValue(rowCnt, 0, .iType)              '属性タイプ
                sheetData.SetValue(rowCnt, 1, .id)                 '属性番号
                sheetData.SetValue(rowCnt, 2, .idf)                '個別設定
                ' Layer and color follow the idf rule and the repeat rule, driven by
                ' vFlag.SolidMeshSize.
                If .idf <> 0 Then
                  If vFlag.SolidMeshSize OrElse old_num = 0 OrElse .idl <> Som(old_num).idl Then
                    sheetData.SetValue(rowCnt, 3, .idl)            '要素ＩＤ1 レイヤ
                  End If
                  If vFlag.SolidMeshSize OrElse old_num = 0 OrElse .inc <> Som(old_num).inc Then
                    sheetData.SetValue(rowCnt, 4, .inc)            '要素ＩＤ2 色
                  End If
                End If
                Select Case .iType
                  Case 0
                    ' Each setting in columns 5 to 18 is blanked when it matches the previous
                    ' record. For example, if hexmesh is 1 on two consecutive records, column 5 is
                    ' empty on the second row. The first row, or any row while vFlag.SolidMeshSize
                    ' is set, shows every value.
                    If vFlag.SolidMeshSize OrElse old_num = 0 OrElse .hexmesh <> Som(old_num).hexmesh Then
                      sheetData.SetValue(rowCnt, 5, .hexmesh)                '六面体のみで要素
                    End If
                    If vFlag.SolidMeshSize OrElse old_num = 0 OrElse .meshsize <> Som(old_num).meshsize Then
                      sheetData.SetValue(rowCnt, 6, .meshsize)               '要素サイズ
                    End If
                    If vFlag.SolidMeshSize OrElse old_num = 0 OrElse .replaceall <> Som(old_num).replaceall Then
                      sheetData.SetValue(rowCnt, 7, .replaceall)             '全ての要素サイズ値を置き換え
                    End If
                    If vFlag.SolidMeshSize OrElse old_num = 0 OrElse .minedge <> Som(old_num).minedge Then
                      sheetData.SetValue(rowCnt, 8, .minedge)                '最小稜線長
                    End If
                    If vFlag.SolidMeshSize OrElse old_num = 0 OrElse .maxangle <> Som(old_num).maxangle Then
                      sheetData.SetValue(rowCnt, 9, .maxangle)               '最大角度
                    End If
                    If vFlag.SolidMeshSize OrElse old_num = 0 OrElse .maxonsmall <> Som(old_num).maxonsmall Then
                      sheetData.SetValue(rowCnt, 10, .maxonsmall)            '最大角度の補正
                    End If
                    If vFlag.SolidMeshSize OrElse old_num = 0 OrElse .smallsize <> Som(old_num).smallsize Then
                      sheetData.SetValue(rowCnt, 11, .smallsize)             '極めて小さいエッジの制御
                    End If
                    If vFlag.SolidMeshSize OrElse old_num = 0 OrElse .vertexaspect <> Som(old_num).vertexaspect Then
                      sheetData.SetValue(rowCnt, 12, .vertexaspect)          '頂点のアスペクト比
                    End If
                    If vFlag.SolidMeshSize OrElse old_num = 0 OrElse .mappedrefinement <> Som(old_num).mappedrefinement Then
                      sheetData.SetValue(rowCnt, 13, .mappedrefinement)      '要素の間隔
                    End If
                    If vFlag.SolidMeshSize OrElse old_num = 0 OrElse .growthfactor <> Som(old_num).growthfactor Then
                      sheetData.SetValue(rowCnt, 14, .growthfactor)          '要素の成長率
                    End If
                    If vFlag.SolidMeshSize OrElse old_num = 0 OrElse .refineratio <> Som(old_num).refineratio Then
                      sheetData.SetValue(rowCnt, 15, .refineratio)           '再要素サイズ
                    End If
                    If vFlag.SolidMeshSize OrElse old_num = 0 OrElse .refinesurf <> Som(old_num).refinesurf Then
                      sheetData.SetValue(rowCnt, 16, .refinesurf)            'サーフェイス・メッシュの再メッシュ
                    End If
                    If vFlag.SolidMeshSize OrElse old_num = 0 OrElse .matchadjacent <> Som(old_num).matchadjacent Then
                      sheetData.SetValue(rowCnt, 17, .matchadjacent)         '隣接立体メッシュのマッチング
                    End If
                    If vFlag.SolidMeshSize OrElse old_num = 0 OrElse .adjustcolor <> Som(old_num).adjustcolor Then
                      sheetData.SetValue(rowCnt, 18, .adjustcolor)           '着色の調整
                    End If

                End Select

                ' The last written record becomes the comparison base for the next qualifying
                ' record.
                old_num = cnt

              End If

            End With

          End If

        Next

      End With

      ' This is also the result when no Som record qualifies, leaving the sheet cleared and empty.
      Return ""

    Catch ex As Exception

      ' Any caught exception ends the fill, and the rows written so far stay on the sheet.
      Return "｢ソリッドメッシュサイズ｣シートの表示中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace

    End Try
  End Function

End Module
