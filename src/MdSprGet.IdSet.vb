' Reads the ID設定 sheet row by row into the shared geometry table Gm, stopping at the first row
' whose cells are all blank, and returns the first validation message or an empty string. Each row
' takes the next num.Geometry slot. Its TYPE value decides which checks apply. Its ID is
' registered in InIdx, and also in Po for point types, and nonzero PIDs are checked against
' property entries that InIdx must already hold. Blank editable cells inherit values from the
' latest earlier row of a matching type group, tracked in local indices that are updated after
' each row. On any error the offending cell is made active before returning.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Module MdSprGet

    ''' <summary>
    ''' スプレッドシートの内容を構造体に格納する(ID設定)
    ''' </summary>
    ''' <param name="SprObj"></param>
    ''' <returns>エラーメッセージ</returns>
    Public Function SprGetIdSet(ByVal SprObj As Object) As String

        ' Result returned to the caller; it is set only on an error path, at the end of the Try,
        ' or in the Catch.
        Dim msg As String
        ' Slot of the row just finished, written into whichever inheritance indices that row's
        ' type feeds.
        Dim GeoOld As Integer
        ' Parse target reused for every integer column in turn: ID, PID, ID1, ID2, ID3 and 分割数.
        Dim iID As Integer
        ' Parse target for the 座標 and Y軸 columns.
        Dim dX As Double
        ' Gm slot of the latest row with type 610 or above; blank PID cells copy from it.
        Dim iP1 As Integer
        ' Latest type 600 row, the only source for blank ID1 cells of type 600.
        Dim iP2 As Integer
        ' Latest row of type 601, 615, 616 or 624 to 626, the ID1 source for those same types.
        Dim iP3 As Integer
        ' Latest row of type 602, 617, 618 or 627 to 629, the ID1 source for those same types.
        Dim iDv As Integer
        ' Latest row of type 610 to 618 or 641; blank 分割数 and Y軸 cells copy from it, or fall back
        ' to 0 when it is still unset.
        Dim iX As Integer
        ' Latest row that stored 座標1 values, the source for blank 座標1 cells.
        Dim iY As Integer
        ' Latest row that stored 座標2 values, the source for blank 座標2 cells.
        Dim iZ As Integer
        ' Latest row of type 641 or 642, the source for blank リバース cells. All of these indices
        ' start at 0, which the blank-cell code treats as no source row yet.
        Dim iRev As Integer

        Dim r As Integer
        Dim c As Integer
        ' Becomes True once any cell in the current row has text after trimming; a row that stays
        ' False ends the read.
        Dim bDataExist As Boolean

        ' Any exception inside, such as a failed CInt on a cell Value, becomes the message built
        ' in the Catch.
        Try
            With SprObj
                ' Selects the sheet by name, so every later .ActiveSheet access reads the ID設定
                ' sheet.
                .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "ID設定")

                With .ActiveSheet
                    'データ存在チェック
                    For r = 0 To .RowCount - 1
                        bDataExist = False
                        ' Declared inside the row loop, so each row starts with fresh
                        ' three-element arrays of zeros for 座標1 and 座標2. They reach Gm only for
                        ' the types handled after the row is read.
                        Dim dXc(2) As Double
                        Dim dYc(2) As Double
                        For c = 0 To .ColumnCount - 1
                            ' Whitespace alone counts as blank here, while the read loop below
                            ' tests the untrimmed length.
                            If .Cells(r, c).Text.Trim.Length <> 0 Then
                                bDataExist = True
                                Exit For
                            End If
                        Next

                        ' The first fully blank row ends the sheet; rows below it are never read,
                        ' even if they hold data.
                        If Not bDataExist Then
                            Exit For
                        End If

                        'ジオメトリインデックスをインクリメント
                        num.Geometry += 1

                        'データ読込み
                        For c = 0 To .ColumnCount - 1
                            ' Filled editable cells (and the ID cell) are read from the sheet. Blank
                            ' editable cells take their value from the most recent earlier geometry
                            ' of a matching kind, as tracked by iP1, iP2, iP3, iDv, iX, iY, iZ and
                            ' iRev. Cells that cannot take focus are skipped.
                            If .cells(r, c).CanFocus AndAlso (.Cells(r, c).Text.Length <> 0 OrElse .ColumnHeader.Cells(0, c).Text = "ID") Then
                                'IDは必ず入力する
                                If .ColumnHeader.Cells(0, c).Text = "ID" Then
                                    ' A blank ID reaches this point only because the branch
                                    ' condition admits the ID column whatever its content; this
                                    ' turns the blank into the required-field error.
                                    If .Cells(r, c).Text.Length = 0 Then
                                        SprTopLeftActive(SprObj, r, c)
                                        msg = .ColumnHeader.Cells(0, c).Text & "は必ず入力して下さい。"
                                        Return msg
                                    End If
                                End If

                                ' Past the ID check, every cell handled in this branch has text.
                                If .Cells(r, c).Text.Length <> 0 Then
                                    '項目(ID,TYPE,PID等)ごとに設定
                                    Select Case .ColumnHeader.Cells(0, c).Text
                                        ' TYPE is split into kind and subtype. For example, 2615
                                        ' gives iType = 2615 Mod 1000 = 615 and iSub = Int(2615 /
                                        ' 1000) = 2, while 620 gives 620 and 0. The other cases
                                        ' read this row's iType, so they see it only if the TYPE
                                        ' column lies to the left of theirs.
                                        Case "TYPE"
                                            'どのジオメトリにも必須となる

                                            'TYPE(種類)の設定
                                            Gm(num.Geometry).Type = .Cells(r, c).Text

                                            '数値型へ変換(種類: 600 -)
                                            Gm(num.Geometry).iType = CInt(.Cells(r, c).Value Mod 1000)

                                            'サブタイプの設定 0- (1000で割って整数にする(For Quad Mode))
                                            Gm(num.Geometry).iSub = CInt(Int(.Cells(r, c).Value / 1000))

                                        ' The ID must parse as an integer from 1 to MAX_INDEX, and
                                        ' the checks below then index InIdx by it.
                                        Case "ID"
                                            'どのジオメトリにも必須となる

                                            If Not Integer.TryParse(.Cells(r, c).Text, iID) Then
                                                SprTopLeftActive(SprObj, r, c)
                                                msg = .ColumnHeader.Cells(0, c).Text & "には整数を入力して下さい。"
                                                Return msg
                                            ElseIf iID <= 0 Then
                                                SprTopLeftActive(SprObj, r, c)
                                                msg = .ColumnHeader.Cells(0, c).Text & Str(r) & "には1以上を入力して下さい。"
                                                Return msg
                                            ElseIf iID > MAX_INDEX Then
                                                SprTopLeftActive(SprObj, r, c)
                                                msg = "IDが最大値を超えています。IDの最大値は" & MAX_INDEX & "です。"
                                                Return msg
                                            End If

                                            Select Case Gm(num.Geometry).iType
                                                ' Types 600 to 602 and 640 are points. A second
                                                ' point with the same ID is rejected; otherwise the
                                                ' next Po slot takes the ID, and InIdx maps the ID
                                                ' back to that slot.
                                                Case 600 To 602, 640
                                                    'データがポイントの場合
                                                    If InIdx(iID).Po <> 0 Then
                                                        SprTopLeftActive(SprObj, r, c)
                                                        msg = "ポイントIDが他のポイントIDと重複しています。同じIDは使用しないで下さい。"
                                                        Return msg
                                                    End If

                                                    'ポイントインデックスをインクリメント
                                                    num.Point += 1
                                                    'ポイントIDの設定
                                                    Po(num.Point).id = iID
                                                    '入力データインデックスにポイントインデックスを設定
                                                    InIdx(iID).Po = num.Point

                                                ' Other types check the ID against InIdx(iID).Gm,
                                                ' which is set after this Select by every earlier
                                                ' row, points included.
                                                Case Else
                                                    'データがポイント以外の場合
                                                    If InIdx(iID).Gm <> 0 Then
                                                        SprTopLeftActive(SprObj, r, c)

                                                        ' Only curve (610 to 618), surface (620 to 629) and
                                                        ' solid (630 to 634) types turn a clash into an
                                                        ' error. For any other non-point type, the lookup
                                                        ' below is overwritten with this row's slot.
                                                        Select Case Gm(num.Geometry).iType
                                                            Case 610 To 618
                                                                msg = "カーブIDが他のジオメトリIDと重複しています。同じIDは使用しないで下さい。"
                                                                Return msg
                                                            Case 620 To 629
                                                                msg = "サーフェイスIDが他のジオメトリIDと重複しています。同じIDは使用しないで下さい。"
                                                                Return msg
                                                            Case 630 To 634
                                                                msg = "ソリッドIDが他のジオメトリIDと重複しています。同じIDは使用しないで下さい。"
                                                                Return msg
                                                            Case Else
                                                                'Do nothing
                                                        End Select
                                                    End If
                                            End Select

                                            'ジオメトリIDの設定
                                            Gm(num.Geometry).id = iID

                                            '入力データインデックスにジオメトリインデックスを設定
                                            InIdx(iID).Gm = num.Geometry

                                        ' A PID of 0 means no property. A nonzero PID must already
                                        ' exist in the property index that matches the type group,
                                        ' so the property sheets have to be loaded into InIdx
                                        ' first.
                                        Case "PID"
                                            'データがポイント以外の場合は必須となる

                                            If Not Integer.TryParse(.Cells(r, c).Text, iID) Then
                                                SprTopLeftActive(SprObj, r, c)
                                                msg = .ColumnHeader.Cells(0, c).Text & "には整数を入力して下さい。"
                                                Return msg
                                            ElseIf iID < 0 Then
                                                SprTopLeftActive(SprObj, r, c)
                                                msg = .ColumnHeader.Cells(0, c).Text & "には0以上を入力して下さい。"
                                                Return msg
                                            End If

                                            Select Case Gm(num.Geometry).iType
                                                ' For example, type 612 with PID 7 passes only if
                                                ' InIdx(7).Ba is nonzero.
                                                Case 610 To 618, 641
                                                    'カーブの場合
                                                    If iID <> 0 AndAlso InIdx(iID).Ba = 0 Then
                                                        'PIDは必須
                                                        SprTopLeftActive(SprObj, r, c)
                                                        msg = "カーブのPIDが｢梁プロパティ｣シートに入力されていません。"
                                                        Return msg
                                                    End If

                                                Case 620 To 629, 642
                                                    'サーフェイスの場合
                                                    If iID <> 0 AndAlso InIdx(iID).Sh = 0 Then
                                                        'PIDは必須
                                                        SprTopLeftActive(SprObj, r, c)
                                                        msg = "サーフェイスのPIDが｢板プロパティ｣シートに入力されていません。"
                                                        Return msg
                                                    End If

                                                Case 630 To 634, 643
                                                    'ソリッドの場合
                                                    If iID <> 0 AndAlso InIdx(iID).So = 0 Then
                                                        'PIDは必須
                                                        SprTopLeftActive(SprObj, r, c)
                                                        msg = "ソリッドのPIDが｢ソリッドプロパティ｣シートに入力されていません。"
                                                        Return msg
                                                    End If

                                                ' Points and any type outside these groups keep the
                                                ' PID without a lookup.
                                                Case Else
                                                    'Do nothing
                                            End Select

                                            'PIDの設定
                                            Gm(num.Geometry).pid = iID

                                        ' For types 615 to 618, 624, 625, 627 and 628, ID1 to ID3
                                        ' must be nonzero but may be negative, and 分割数 takes any
                                        ' integer. For every other type, all four must be 0 or
                                        ' more. For example, ID2 = -3 passes on type 616 and fails
                                        ' on type 610.
                                        Case "ID1", "ID2", "ID3", "分割数"
                                            'データが一部のジオメトリで必須となる

                                            If Not Integer.TryParse(.Cells(r, c).Text, iID) Then
                                                SprTopLeftActive(SprObj, r, c)
                                                msg = .ColumnHeader.Cells(0, c).Text & "には整数を入力して下さい。"
                                                Return msg
                                            End If

                                            Select Case Gm(num.Geometry).iType
                                                Case 615 To 618, 624, 625, 627, 628
                                                    'データがカーブ(2次)の場合
                                                    If .ColumnHeader.Cells(0, c).Text <> "分割数" AndAlso iID = 0 Then
                                                        'ID1～ID3が0の場合エラー
                                                        SprTopLeftActive(SprObj, r, c)
                                                        msg = .ColumnHeader.Cells(0, c).Text & "には0以外を入力して下さい。"
                                                        Return msg
                                                    End If
                                                Case Else
                                                    If iID < 0 Then
                                                        SprTopLeftActive(SprObj, r, c)
                                                        msg = .ColumnHeader.Cells(0, c).Text & "には0以上を入力して下さい。"
                                                        Return msg
                                                    End If
                                            End Select

                                            '項目「ID1,ID2,ID3,分割数」の設定
                                            Select Case .ColumnHeader.Cells(0, c).Text
                                                Case "ID1"
                                                    'ID1
                                                    Gm(num.Geometry).p1 = CInt(iID)
                                                Case "ID2"
                                                    'ID2
                                                    Gm(num.Geometry).p2 = CInt(iID)
                                                Case "ID3"
                                                    'ID3
                                                    Gm(num.Geometry).p3 = CInt(iID)
                                                Case "分割数"
                                                    '分割数
                                                    Gm(num.Geometry).dv = CInt(iID)
                                            End Select

                                        ' 座標 values go into this row's temporary arrays, while Y軸
                                        ' values go straight into Gm.
                                        Case "X座標1", "Y座標1", "Z座標1", "X座標2", "Y座標2", "Z座標2", "Y軸X", "Y軸Y", "Y軸Z"
                                            'データがY軸となるジオメトリの場合に必須となる

                                            If Not Double.TryParse(.Cells(r, c).Text, dX) Then
                                                SprTopLeftActive(SprObj, r, c)
                                                msg = .ColumnHeader.Cells(0, c).Text & "には数値を入力して下さい。"
                                                Return msg
                                            End If

                                            Select Case .ColumnHeader.Cells(0, c).Text
                                                Case "X座標1", "Y座標1", "Z座標1"
                                                    ' The array index comes from the sheet column, so
                                                    ' the X, Y and Z 座標1 columns must be sheet columns
                                                    ' 6, 7 and 8, giving indices 0 to 2. Any other
                                                    ' layout throws and ends in the Catch.
                                                    dXc(c - 6) = dX
                                                Case "X座標2", "Y座標2", "Z座標2"
                                                    ' The same rule applies to 座標2, whose columns must
                                                    ' be 9, 10 and 11.
                                                    dYc(c - 9) = dX
                                                Case "Y軸X"
                                                    Gm(num.Geometry).x = dX
                                                Case "Y軸Y"
                                                    Gm(num.Geometry).y = dX
                                                Case "Y軸Z"
                                                    Gm(num.Geometry).z = dX
                                            End Select

                                        ' The cell Value is converted with CInt and not checked
                                        ' against a range.
                                        Case "リバース"
                                            'どのジオメトリにも必須となる

                                            'リバース (1 OR 0)
                                            Gm(num.Geometry).iRev = CInt(.Cells(r, c).Value)
                                    End Select
                                End If
                            ' Editable but blank. Cells that cannot take focus fall through both
                            ' branches and leave their Gm field as it was.
                            ElseIf .cells(r, c).CanFocus Then
                                '未入力セルの場合、前のジオメトリの値を引き継ぐ
                                Select Case .ColumnHeader.Cells(0, c).Text
                                    Case "PID"
                                        ' A blank PID copies from the latest geometry of type 610
                                        ' or above. Before any such row exists it is an error.
                                        If iP1 = 0 Then
                                            SprTopLeftActive(SprObj, r, c)
                                            msg = .ColumnHeader.Cells(0, c).Text & "は必ず入力して下さい。"
                                            Return msg
                                        End If
                                        ' For example, a type 620 row with PID 4 followed by a
                                        ' type 621 row with a blank PID gives the second row pid =
                                        ' 4.
                                        Gm(num.Geometry).pid = Gm(iP1).pid

                                    Case "ID1"
                                        ' A blank ID1 copies from the latest row of the same type
                                        ' group. Groups with no earlier row, and types outside
                                        ' these groups, are errors.
                                        Select Case Gm(num.Geometry).iType
                                            ' Type 600 copies only from the latest type 600 row,
                                            ' never from other point types.
                                            Case 600
                                                If iP2 = 0 Then
                                                    SprTopLeftActive(SprObj, r, c)
                                                    msg = .ColumnHeader.Cells(0, c).Text & "は必ず入力して下さい。"
                                                    Return msg
                                                End If
                                                Gm(num.Geometry).p1 = Gm(iP2).p1
                                            ' For example, a type 615 row with ID1 = 5 followed by
                                            ' a type 616 row with a blank ID1 gives the second row
                                            ' p1 = 5, since both types belong to the iP3 group.
                                            Case 601, 615, 616, 624 To 626
                                                If iP3 = 0 Then
                                                    SprTopLeftActive(SprObj, r, c)
                                                    msg = .ColumnHeader.Cells(0, c).Text & "は必ず入力して下さい。"
                                                    Return msg
                                                End If
                                                Gm(num.Geometry).p1 = Gm(iP3).p1
                                            Case 602, 617, 618, 627 To 629
                                                If iDv = 0 Then
                                                    SprTopLeftActive(SprObj, r, c)
                                                    msg = .ColumnHeader.Cells(0, c).Text & "は必ず入力して下さい。"
                                                    Return msg
                                                End If
                                                Gm(num.Geometry).p1 = Gm(iDv).p1
                                            Case Else
                                                SprTopLeftActive(SprObj, r, c)
                                                msg = .ColumnHeader.Cells(0, c).Text & "は必ず入力して下さい。"
                                                Return msg
                                        End Select

                                    Case "X座標1", "Y座標1", "Z座標1"
                                        ' iY moves only when a row actually stores 座標1, so the
                                        ' source is the latest such row, whatever its type.
                                        If iY = 0 Then
                                            SprTopLeftActive(SprObj, r, c)
                                            msg = .ColumnHeader.Cells(0, c).Text & "は必ず入力して下さい。"
                                            Return msg
                                        End If
                                        Select Case .ColumnHeader.Cells(0, c).Text
                                            Case "X座標1"
                                                ' The value goes into this row's temporary array,
                                                ' which the code after the loop stores only for
                                                ' types that keep 座標1.
                                                dXc(0) = Gm(iY).c1(0)
                                            Case "Y座標1"
                                                dXc(1) = Gm(iY).c1(1)
                                            Case "Z座標1"
                                                dXc(2) = Gm(iY).c1(2)
                                        End Select

                                    Case "X座標2", "Y座標2", "Z座標2"
                                        ' iZ is set only by the types that store both coordinate
                                        ' sets.
                                        If iZ = 0 Then
                                            SprTopLeftActive(SprObj, r, c)
                                            msg = .ColumnHeader.Cells(0, c).Text & "は必ず入力して下さい。"
                                            Return msg
                                        End If
                                        Select Case .ColumnHeader.Cells(0, c).Text
                                            Case "X座標2"
                                                dYc(0) = Gm(iZ).c2(0)
                                            Case "Y座標2"
                                                dYc(1) = Gm(iZ).c2(1)
                                            Case "Z座標2"
                                                dYc(2) = Gm(iZ).c2(2)
                                        End Select

                                    Case "リバース"
                                        ' When there is no earlier 641 or 642 row, a blank リバース
                                        ' defaults to 0 instead of raising an error.
                                        If iRev = 0 Then
                                            Gm(num.Geometry).iRev = 0
                                        Else
                                            ' Copies from the latest 641 or 642 row, whatever this
                                            ' row's own type.
                                            Gm(num.Geometry).iRev = Gm(iRev).iRev
                                        End If

                                    ' Unlike ID1, a blank 分割数 or Y軸 cell never raises an error. It
                                    ' takes the value from the latest 610 to 618 or 641 row, or 0
                                    ' before such a row exists.
                                    Case "分割数"
                                        If iX = 0 Then
                                            Gm(num.Geometry).dv = 0
                                        Else
                                            Gm(num.Geometry).dv = Gm(iX).dv
                                        End If

                                    Case "Y軸X"
                                        If iX = 0 Then
                                            Gm(num.Geometry).x = 0
                                        Else
                                            Gm(num.Geometry).x = Gm(iX).x
                                        End If

                                    Case "Y軸Y"
                                        If iX = 0 Then
                                            Gm(num.Geometry).y = 0
                                        Else
                                            Gm(num.Geometry).y = Gm(iX).y
                                        End If

                                    Case "Y軸Z"
                                        If iX = 0 Then
                                            Gm(num.Geometry).z = 0
                                        Else
                                            Gm(num.Geometry).z = Gm(iX).z
                                        End If

                                    ' Any other blank column, such as ID, TYPE, ID2 or ID3, has
                                    ' no inheritance rule, so a blank cell there is always an
                                    ' error.
                                    Case Else
                                        SprTopLeftActive(SprObj, r, c)
                                        msg = .ColumnHeader.Cells(0, c).Text & "は必ず入力して下さい。"
                                        Return msg
                                End Select
                            End If
                        Next c

                        ' This check runs again after the row is read, because a PID copied from
                        ' an earlier geometry in a blank cell never passes the check in the PID
                        ' case. A PID of 0 means no property and is not looked up.
                        If Gm(num.Geometry).pid <> 0 Then
                            Select Case Gm(num.Geometry).iType
                                ' The error selects fixed column 2, because once the loop ends c
                                ' has run past the last column.
                                Case 610 To 618, 641
                                    'カーブの場合
                                    If InIdx(Gm(num.Geometry).pid).Ba = 0 Then
                                        'PIDは必須
                                        SprTopLeftActive(SprObj, r, 2)
                                        msg = "梁プロパティのPIDが｢梁プロパティ｣シートに入力されていません。"
                                        Return msg
                                    End If
                                Case 620 To 629, 642
                                    'サーフェイスの場合
                                    If InIdx(Gm(num.Geometry).pid).Sh = 0 Then
                                        'PIDは必須
                                        SprTopLeftActive(SprObj, r, 2)
                                        msg = "板プロパティのPIDが｢板プロパティ｣シートに入力されていません。"
                                        Return msg
                                    End If
                                Case 630 To 634, 643
                                    'ソリッドの場合
                                    If InIdx(Gm(num.Geometry).pid).So = 0 Then
                                        'PIDは必須
                                        SprTopLeftActive(SprObj, r, 2)
                                        msg = "ソリッドプロパティのPIDが｢ソリッドプロパティ｣シートに入力されていません。"
                                        Return msg
                                    End If
                                Case Else
                                    'Do nothing.
                            End Select
                        End If

                        '各種インデックスを設定
                        '旧ジオメトリインデックスに現ジオメトリインデックスを格納する
                        GeoOld = num.Geometry
                        ' Indices are updated only after the whole row is read, so a blank cell
                        ' always copies from an earlier row, never from its own.
                        With Gm(num.Geometry)
                            'IDをインデックスに設定
                            If .iType >= 610 Then   '1Dから
                                ' Every type from 610 upward, including 640 to 643, becomes the
                                ' PID source for later blank cells.
                                iP1 = GeoOld
                            End If
                            Select Case .iType
                                Case 600
                                    iP2 = GeoOld
                                Case 601, 615, 616, 624 To 626
                                    iP3 = GeoOld
                                Case 602, 617, 618, 627 To 629
                                    iDv = GeoOld
                            End Select
                            ' Only types 641 and 642 feed blank リバース cells.
                            If .iType >= 641 AndAlso .iType <= 642 Then     'reverseから(2D板要素)
                                iRev = GeoOld
                            End If
                            ' AndAlso binds tighter than OrElse, so this reads as 610 to 618, or
                            ' exactly 641.
                            If .iType >= 610 AndAlso .iType <= 618 OrElse .iType = 641 Then 'IDtoPから(1D梁要素)
                                iX = GeoOld
                            End If

                            Select Case .iType
                                ' For example, TYPE 2612 has iType 612 and iSub 2, so its 座標1
                                ' values are dropped and iY keeps pointing at an earlier row; TYPE
                                ' 1612 keeps them.
                                Case 600 To 602, 612, 614, 622, 632
                                    ' Single-coordinate types keep their coordinates, and become
                                    ' the source for blank 座標1 cells, only when the subtype is 0
                                    ' or 1.
                                    If .iSub <= 1 Then
                                        'TYPE = 600～602,612,614,622,632のとき、
                                        .c1 = dXc
                                        iY = GeoOld
                                    End If

                                ' Types not listed in either group store no coordinates, and any
                                ' 座標 values read or inherited for them are discarded.
                                Case Else
                                    Select Case .iType
                                        ' These types store both coordinate sets and become the
                                        ' source for both blank sets.
                                        Case 610, 615, 617, 620, 624, 627, 630
                                            .c1 = dXc
                                            .c2 = dYc
                                            ' From here on, blank 座標1 and 座標2 cells in later rows
                                            ' copy from this row.
                                            iY = GeoOld
                                            iZ = GeoOld
                                    End Select
                            End Select
                        End With
                    Next r
                End With
            End With

            ' An empty string is the success result. An early return instead leaves num, Gm, Po
            ' and InIdx holding everything registered up to the failing cell, including the partly
            ' read row.
            msg = ""

        Catch ex As System.Exception
            ' Joins the exception text and stack trace with vbLf; rows read before the exception
            ' stay in the shared tables.
            msg = "｢ID設定｣シートの読込み中に予期しないエラーが発生しました。" & vbLf _
                        & ex.Message & vbLf & ex.StackTrace
        End Try

        ' Single exit for both the success result and the Catch message.
        Return msg

    End Function
End Module
