' Converts imported bar, solid-property and point input into the module's shared arrays, returning
' an empty string on success and an error message otherwise. SetBarValue fills the bar record
' Ba(idx) from the JIS or user section database, chosen by the first letter of its type.
' GetFilePSolid and GetFilePoint each take one split input row, validate its fields from index 1
' up, and append a record to So or Po. Each append increments num.Solid or num.Point and records
' the new slot in InIdx under its id. Blank optional fields take the value of the previously read
' record, so rows must be read in file order.
Partial Module MdInput

    '# ********************************************************************************************
    '# 機能    ：インプットした梁プロパティデータの内容をのプロパティ値変換する
    '# 引数    ：idx   = 梁・柱データの添字
    '# 戻り値  ：string= errStr (例：errStr.length=0):成功,(例：errStr.length<>0):失敗
    '# 備考    ：なし
    '# 履歴    ：2021.04.19
    '# ********************************************************************************************
    Public Function SetBarValue(idx As Integer) As String
        Try
            Dim result As String = ""
            Dim s As String
            Dim idxB As Integer
            ' The first letter of Type selects the database and the rest is the section name; an
            ' empty Type makes Substring throw, which ends in the Catch message.
            With Ba(idx)
                '＊＊＊ 断面タイプJISの場合 ＊＊＊
                If .Type.ToUpper.Substring(0, 1) = "J" Then
                    '　JIS梁部材データベースからイメージ名が一致するデータを検索する。
                    For idxB = 1 To numBarJisData
                        With BarJisData(idxB)
                            ' Names are compared in upper case after dropping the prefix letter,
                            ' e.g. Type "jh100x50" is matched against database types equal to
                            ' "H100X50" in upper case.
                            If .type.ToUpper = Ba(idx).Type.ToUpper.Substring(1, Ba(idx).Type.Length - 1) Then
                                '　面積、せん断断面積、断面二次モーメントを算出する。
                                result = BarCalc(Opt.flagBarCalc, idx)
                                ' A non-empty string from BarCalc is an error and is returned at
                                ' once, since VB treats any nonzero Length as True. When
                                ' Opt.flagBarCalc is on, the loop is left right after BarCalc and
                                ' no database values are copied.
                                If result.Length Then
                                    SetBarValue = result
                                    Exit Function
                                Else
                                    '# オプションで梁部材の断面性能計算が選択されている場合
                                    If Opt.flagBarCalc = True Then Exit For
                                    ' Otherwise the database values are scaled: area by 100 and
                                    ' both second moments by 10000, with Iy going to i1 and Ix to
                                    ' i2; e.g. Area 12.5 gives a = 1250.
                                    Ba(idx).a = .Area * 100
                                    Ba(idx).i1 = .Iy * 10000
                                    Ba(idx).i2 = .Ix * 10000
                                End If
                                Exit For
                            Else
                                ' A missing name is only reported once the last entry has been
                                ' checked without a match; with numBarJisData at 0 the loop does
                                ' not run and no error is returned.
                                If idxB = numBarJisData Then
                                    s = "断面タイプ" & Ba(idx).Type & "はJIS梁部材データベースにありません。"
                                    SetBarValue = s
                                    Exit Function
                                End If
                            End If
                        End With
                    Next idxB
                End If
                '＊＊＊ 断面タイプUserの場合 ＊＊＊
                If .Type.ToUpper.Substring(0, 1) = "U" Then
                    '　ユーザー梁部材データベースからイメージ名が一致するデータを検索する。
                    For idxB = 1 To numBarUserData
                        With BarUserData(idxB)
                            If .Type.ToUpper = Ba(idx).Type.ToUpper.Substring(1, Ba(idx).Type.Length - 1) Then
                                ' A user section is copied field for field without scaling, and
                                ' BarCalc is not called for it.
                                Ba(idx).a = .a															'# 梁の面積
                                Ba(idx).i1 = .i1														'# 梁のせん断断面積sj
                                Ba(idx).i2 = .i2														'# 梁の断面二次モーメントih
                                Ba(idx).j = .j														    '# 梁のねじり断面二次モーメント
                                Ba(idx).nsm = .nsm														'# 梁の非構造物質量
                                Ba(idx).c1 = .c1														'# 梁の要素座標系方向（部材座標の設定）
                                Ba(idx).c2 = .c2
                                Ba(idx).d1 = .d1														'# 梁のyi方向寸法
                                Ba(idx).d2 = .d2
                                Ba(idx).e1 = .e1														'# 梁のzi方向寸法
                                Ba(idx).e2 = .e2
                                Ba(idx).f1 = .f1														'# 梁のyj方向寸法
                                Ba(idx).f2 = .f2
                                Ba(idx).k1 = .k1														'# 梁のzj方向寸法
                                Ba(idx).k2 = .k2
                                Ba(idx).i12 = .i12														'# 梁の断面二次モーメントih（梁の断面寸法（主軸・副軸を考慮））
                                Exit For
                            Else
                                If idxB = numBarUserData Then
                                    s = "断面タイプ" & Ba(idx).Type & "はユーザー梁部材データベースにありません。"
                                    SetBarValue = s
                                    Exit Function
                                End If
                            End If
                        End With
                    Next idxB
                End If
            End With
            SetBarValue = ""
        Catch ex As Exception
            ' Any exception, such as one from the Substring calls, is turned into an error string
            ' with its message and stack trace instead of being rethrown.
            SetBarValue = "インプットデータの梁プロパティデータの設定中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
   End Function
    '# ********************************************************************************************
    '# 機能    ：Femap読込み「ソリッドプロパティ」入力
    '# 引数    ：numRow= シート行, str=読込み文字配列
    '# 戻り値  ：string= errStr (例：errStr.length=0):成功,(例：errStr.length<>0):失敗
    '# 備考    ：なし
    '# 履歴    ：2023.04.05
    '# ********************************************************************************************
    Public Function GetFilePSolid(numRow, str) As String
        Try
            Dim id As Integer

            ' str is untyped, so it is bound late; this loop grows a short array with ReDim
            ' Preserve so that indices up to 5 exist and missing trailing fields read as empty.
            ' E.g. Length 3 adds str(3) to str(5), while Length 6 or more adds nothing.
            For i As Integer = str.Length To 5
                ReDim Preserve str(i)
                str(i) = ""
            Next

            '## ID
            If str(1).trim.Length = 0 Then
                Return numRow.ToString & "ソリッドプロパティのIDをチェックして下さい。" & vbLf & "idは必ず入力して下さい。"
            End If
            ' The count limit is checked before the id itself, so once 999 solids are stored any
            ' further row fails on capacity even with a valid id. The id must be 1 to 999 and
            ' unused by any bar, shell or solid property, because InIdx(id) holds one slot for
            ' each of these kinds.
            If Integer.TryParse(str(1), id) Then
                If 999 = num.Solid Then
                    Return numRow.ToString & "ソリッドプロパティをチェックして下さい。" & vbLf & "ソリッドプロパティデータ数が制限" & 999 & "を超えています。"
                End If
                If 999 < id Then
                    Return numRow.ToString & "ソリッドプロパティのIDをチェックして下さい。" & vbLf & "idが制限" & 999 & "を超えています。"
                End If
                If id <= 0 Then
                    Return numRow.ToString & "ソリッドプロパティのIDをチェックして下さい。" & vbLf & "idには1以上を入力して下さい。"
                End If
                If InIdx(id).Ba <> 0 Or InIdx(id).Sh <> 0 Or InIdx(id).So <> 0 Then
                    Return numRow.ToString & "ソリッドプロパティのIDをチェックして下さい。" & vbLf & "idが重複しています。"
                End If
                ' The record is appended only after every id check passes: the incremented counter
                ' becomes its 1-based slot in So, and InIdx maps the id back to that slot.
                num.Solid += 1
                So(num.Solid).id = id
                InIdx(id).So = num.Solid
            Else
                Return numRow.ToString & "ソリッドプロパティのIDをチェックして下さい。" & vbLf & "idには整数を入力して下さい。"
            End If

            '## タイトル
            So(num.Solid).Title = str(2).trim  '# プロパティのタイトル  

            '## マテリアルID
            If str(3).Trim.Length <> 0 Then
                If Integer.TryParse(str(3), id) Then
                    If id <= 0 Then
                        Return numRow.ToString & "ソリッドプロパティのmidをチェックして下さい。" & vbLf & "マテリアルデータにmidには1以上を入力して下さい。"
                    End If
                    So(num.Solid).mid = id
                Else
                    Return numRow.ToString & "ソリッドプロパティのmidをチェックして下さい。" & vbLf & "midには整数を入力して下さい。"
                End If
            Else
                If num.Solid = 1 Then
                    Return numRow.ToString & "ソリッドプロパティのmidをチェックして下さい。" & vbLf & "最初のmidは入力して下さい。"
                Else
                    So(num.Solid).mid = So(num.Solid - 1).mid
                End If
            End If

            '## 要素タイプ
            If str(4).Trim.Length = 0 Then
                If num.Solid = 1 Then
                    So(num.Solid).ElemShape = 4
                Else
                    So(num.Solid).ElemShape = So(num.Solid - 1).ElemShape
                End If
            Else
                If Integer.TryParse(str(4), id) Then
                    If (id < 4) Or (id > 7) Then
                        Return numRow.ToString & "ソリッドプロパティの要素タイプをチェックして下さい。" & vbLf & "要素タイプは4～7を入力して下さい。"
                    End If
                    So(num.Solid).ElemShape = id
                Else
                    Return numRow.ToString & "ソリッドプロパティの要素タイプをチェックして下さい。" & vbLf & "要素タイプには整数を入力して下さい。"
                End If
            End If

            '## マップドメッシュオプション
            If str(5).Trim.Length = 0 Then
                If num.Solid = 1 Then
                    So(num.Solid).mappedlevel = 1
                Else
                    So(num.Solid).mappedlevel = So(num.Solid - 1).mappedlevel
                End If
            Else
                If Integer.TryParse(str(5), id) Then
                    If (id <> 0) And (id <> 1) Then
                        Return numRow.ToString & "ソリッドプロパティのマップドメッシュオプションをチェックして下さい。" & vbLf & "マップドメッシュオプションは0または1を入力して下さい。"
                    End If
                    So(num.Solid).mappedlevel = id
                Else
                    Return numRow.ToString & "ソリッドプロパティのマップドメッシュオプションをチェックして下さい。" & vbLf & "マップドメッシュオプションは0または1を入力して下さい。"
                End If
            End If

            GetFilePSolid = ""
        Catch ex As Exception
            GetFilePSolid = "｢ソリッドプロパティ｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    '# ********************************************************************************************
    '# 機能    ：Femap読込み「ポイント」入力
    '# 引数    ：numRow= シート行, str=読込み文字配列
    '# 戻り値  ：string= errStr (例：errStr.length=0):成功,(例：errStr.length<>0):失敗
    '# 備考    ：なし
    '# 履歴    ：2023.03.28
    '# ********************************************************************************************
    Public Function GetFilePoint(numRow, str) As String
        Try
            Dim id As Integer
            Dim val As Double
            Dim title() As String

            ' Pads str so that index 4 (id plus X, Y, Z) can always be read.
            For i As Integer = str.Length To 4
                ReDim Preserve str(i)
                str(i) = ""
            Next

            '## ID
            If str(1).trim.Length = 0 Then
                Return numRow.ToString & "行目のポイントデータのIDをチェックして下さい。" & vbLf & "IDは必ず入力して下さい。"
            End If
            ' These are the same checks as for solids but with a limit of 99999, and the duplicate
            ' test looks only at points, so a point id may equal a property id.
            If Integer.TryParse(str(1), id) Then
                If 99999 = num.Point Then
                    Return numRow.ToString & "行目のポイントデータをチェックして下さい。" & vbLf & "ポイントデータ数が制限" & 99999 & "を超えています。"
                End If
                If 99999 < id Then
                    Return numRow.ToString & "行目のポイントデータのIDをチェックして下さい。" & vbLf & "idが制限" & 99999 & "を超えています。"
                End If
                If id <= 0 Then
                    Return numRow.ToString & "行目のポイントデータのIDをチェックして下さい。" & vbLf & "idには1以上を入力して下さい。"
                End If
                If InIdx(id).Po <> 0 Then
                    Return numRow.ToString & "行目のポイントデータのIDをチェックして下さい。" & vbLf & "idが重複しています。"
                End If
                num.Point += 1
                Po(num.Point).id = id
                InIdx(id).Po = num.Point
            Else
                Return numRow.ToString & "行目のポイントデータのIDをチェックして下さい。" & vbLf & "idには整数を入力して下さい。"
            End If

            ' title maps loop index 2, 3, 4 to X, Y, Z for the error text, e.g. an unparsable
            ' str(3) is reported as Y.
            title = {"X", "Y", "Z"}
            With Po(num.Point)
                For i As Integer = 2 To 4
                    If str(i).Trim.Length <> 0 Then
                        ' Coordinates are parsed as Double with Double.TryParse, which follows the
                        ' current culture's number format.
                        If Double.TryParse(str(i), val) Then
                            Select Case i
                                Case 2
                                    .x = val   'X座標
                                Case 3
                                    .y = val   'Y座標
                                Case 4
                                    .z = val   'Z座標
                            End Select
                        Else
                            Return numRow.ToString & "行目のポイントデータの" & title(i - 2) & "をチェックして下さい。" & vbLf & title(i - 2) & "には整数を入力して下さい。"
                        End If
                    Else
                        If num.Point = 1 Then
                            Select Case i
                                Case 2
                                    .x = 0
                                Case 3
                                    .y = 0
                                Case 4
                                    .z = 0
                            End Select
                        End If
                        ' A blank coordinate is taken from the point read just before, so rows
                        ' that repeat a coordinate may leave it empty.
                        Select Case i
                            Case 2
                                .x = Po(num.Point - 1).x
                            Case 3
                                .y = Po(num.Point - 1).y
                            Case 4
                                .z = Po(num.Point - 1).z
                        End Select
                    End If
                Next
            End With

            GetFilePoint = ""
        Catch ex As Exception
            GetFilePoint = "｢ポイント｣インプットデータの読込み中に予期しないエラーが発生しました。" & numRow.ToString & "行目をチェックして下さい。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
