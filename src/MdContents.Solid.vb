' Returns the guidance text for one cell of the solid-input Spread sheet, chosen from the column
' header text and the row's solid type code in column 0. Fixed columns such as TYPE, ID, PID and
' the option columns are answered directly from the first header row. Other columns are resolved
' through the second header row and neighbouring first-row headers into a group (iMd) and an axis
' (iMdN), then matched against the type code and other cells of the row. DV columns get
' division-count help. An empty string means no message applies, and the late-bound calls on the
' Object argument rely on Option Strict Off.
Option Strict Off
Option Explicit On
Imports FarPoint.Win.Spread
Partial Module MdContents
    ''' <summary>
    ''' マクロ用
    ''' </summary>
    ''' <param name="SprObj">SpreadObject</param>
    ''' <param name="iRow">行位置</param>
    ''' <param name="iCol">列位置</param>
    Public Function ContSolid(ByVal SprObj As Object, ByVal iRow As Integer, ByVal iCol As Integer) As String
        'メッセージ選択変数
        '   1: 深さ/座標
        '   2: 基点座標
        '   3: 先端座標
        Dim iMd As Integer
        'メッセ―ジ座標項目位置(Spreadのcolの値と1ずれる)
        '   1: X座標
        '   2: Y座標
        '   3: Z座標
        Dim iMdN As Integer

        ' Row type code read from column 0 (PEX, NEX, PRE, NRE or PR); almost every branch below
        ' keys off it.
        Dim str1 As String
        Dim strHead As String
        ' Declared as Object, so the comparisons with header strings below are late-bound.
        Dim str2 As Object
        Dim str3 As Object
        Dim msg As String
        ' Indexed by iMdN; slot 0 is empty so that 1, 2 and 3 map directly to X, Y and Z.
        Dim sXyz() As String

        ' The type comes from the same row as the cell, while the header comes from row 0 of the
        ' column header for the cell's column.
        str1 = SprObj.ActiveSheet.Cells(iRow, 0).Text
        strHead = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text

        ' Headers are compared as exact strings, including the embedded line feed in two-line
        ' headers.
        Select Case strHead

            ' The TYPE and ID prompts do not depend on the row's type code.
            Case "TYPE"
                msg = "ソリッドの入力形式を選択して下さい。EX:押し出しソリッド、RE:回転押し出しソリッド、PR:プリミティブソリッド(直方体、円筒、円錐、球)の入力です。"
                Return msg

            Case "ID"
                ' MsgId is appended as a shared suffix to the ID prompt.
                msg = "ソリッドのIDを入力して下さい。" + MsgId
                Return msg

            Case "PID"
                msg = "ソリッドプロパティのIDを入力して下さい。0以外を入力するとソリッド要素が作成されます。0を入力するとソリッド要素は作成されません。" + MsgYb
                Return msg

            Case "操作"
                ' Only the five known type codes get an operation prompt; any other value in
                ' column 0, blank included, gives an empty string.
                If str1 = "PEX" Or str1 = "PRE" Or str1 = "PR" Or str1 = "NEX" Or str1 = "NRE" Then
                    msg = "操作タイプを選択して下さい。"
                    Return msg
                Else
                    msg = ""
                    Return msg
                End If

            Case "長さ/角度"
                ' The length/angle prompt applies to the four extrusion and rotation codes but not
                ' to PR.
                If str1 = "PEX" Or str1 = "NEX" Or str1 = "PRE" Or str1 = "NRE" Then
                    msg = "押し出しタイプを選択して下さい。。"
                    Return msg
                Else
                    msg = ""
                    Return msg
                End If

            Case "方向"
                ' Wording follows the type: PEX, NEX and PR get the extrusion direction, and PRE
                ' and NRE get the rotation direction.
                If str1 = "PEX" Or str1 = "NEX" Then
                    msg = "押し出し方向を選択して下さい。"
                    Return msg
                ElseIf str1 = "PRE" Or str1 = "NRE" Then
                    msg = "回転方向を選択して下さい。"
                    Return msg
                ElseIf str1 = "PR" Then
                    msg = "押し出し方向を選択して下さい。"
                    Return msg
                Else
                    msg = ""
                    Return msg
                End If

            Case "プリミティブ"
                If str1 = "PR" Then
                    msg = "プリミティブタイプを選択して下さい。"
                    Return msg
                Else
                    msg = ""
                    Return msg
                End If

            Case "座標系"
                ' Only the NEX and NRE codes use the coordinate-system column.
                If str1 = "NEX" Or str1 = "NRE" Then
                    msg = "押し出し方向の座標系を選択して下さい。"
                    Return msg
                Else
                    msg = ""
                    Return msg
                End If

            ' Matches a two-line header whose lines are separated by vbLf, so the header cell must
            ' use a bare line feed.
            Case "サーフェイス" & vbLf & "ID"
                If str1 = "PEX" Or str1 = "NEX" Or str1 = "PRE" Or str1 = "NRE" Then
                    msg = "押し出すサーフェイスIDを入力して下さい。"
                    Return msg
                Else
                    msg = ""
                    Return msg
                End If

            Case "アクティブ" & vbLf & "ソリッドID"
                ' Unlike the surface ID column, this column also prompts for PR rows.
                If str1 = "PEX" Or str1 = "NEX" Or str1 = "PR" Or str1 = "PRE" Or str1 = "NRE" Then
                    msg = "アクティブソリッドIDを入力して下さい。"
                    Return msg
                Else
                    msg = ""
                    Return msg
                End If

            Case "タイトル"
                ' Only PR rows get a title prompt.
                If str1 = "PR" Then
                    msg = "ソリッドのタイトルを入力して下さい。"
                    Return msg
                Else
                    msg = ""
                    Return msg
                End If

            ' Any header not matched above is treated as a coordinate or DV column. For these
            ' columns, the second header row and neighbouring first-row headers decide which field
            ' is meant.
            Case Else
                str2 = SprObj.ActiveSheet.ColumnHeader.Cells(1, iCol).Text
                Select Case str2
                    ' The first column of the depth/angle group has its own combined second-row
                    ' header, which maps to group 1, axis X.
                    Case "深さ/角度" & vbLf & "P1/X"
                        iMd = 1
                        iMdN = 1
                    ' P2/X and P3/X share a branch and are separated by this column's first-row
                    ' header: 基点 gives group 2 and 先端 gives group 3. Any other header leaves iMd
                    ' at 0, so no coordinate prompt is produced.
                    Case "P2/X", "P3/X"
                        If strHead = "基点" Then
                            iMd = 2
                            iMdN = 1
                        ElseIf strHead = "先端" Then
                            iMd = 3
                            iMdN = 1
                        End If
                    Case "Y"
                        ' The group name for a Y column is read from the first-row header one
                        ' column to the left. For example, 基点 at iCol-1 gives iMd=2, iMdN=2.
                        str3 = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol - 1).Text
                        If str3 = "深さ/角度/位置" Then
                            iMd = 1
                            iMdN = 2
                        ElseIf str3 = "基点" Then
                            iMd = 2
                            iMdN = 2
                        ElseIf str3 = "先端" Then
                            iMd = 3
                            iMdN = 2
                        End If
                    Case "Z"
                        ' For a Z column, the group header is read two columns to the left, at the
                        ' X column of the same group.
                        str3 = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol - 2).Text
                        If str3 = "深さ/角度/位置" Then
                            iMd = 1
                            iMdN = 3
                        ElseIf str3 = "基点" Then
                            iMd = 2
                            iMdN = 3
                        ElseIf str3 = "先端" Then
                            iMd = 3
                            iMdN = 3
                        End If
                End Select

                'メッセ―ジ座標項目位置 1: X座標 2: Y座標  3: Z座標
                sXyz = {"", "X", "Y", "Z"}
                ' The second dispatch pairs the resolved group and axis with the type code to pick
                ' the field prompt.
                Select Case str1
                    Case "PEX", "NEX"
                        Select Case iMd
                            Case 1
                                Select Case iMdN
                                    Case 1
                                        '深さ/角度入力
                                        If SprObj.ActiveSheet.Cells(iRow, 4).value = 0 Then
                                            msg = "深さを入力して下さい。"
                                            Return msg
                                        Else
                                            If str1 = "PEX" Then
                                                '位置
                                                msg = "位置のポイントIDを入力して下さい。"
                                                Return msg
                                            ElseIf str1 = "NEX" Then
                                                '位置
                                                msg = "位置の" + sXyz(iMdN) + "座標値を入力して下さい。"
                                                Return msg
                                            End If
                                        End If

                                    ' For extrusions, the Y and Z columns of group 1 always ask
                                    ' for position, whatever column 4 holds.
                                    Case 2, 3
                                        If str1 = "PEX" Then
                                            '位置
                                            msg = "位置のポイントIDを入力して下さい。"
                                            Return msg
                                        ElseIf str1 = "NEX" Then
                                            '位置
                                            msg = "位置の" + sXyz(iMdN) + "座標値を入力して下さい。"
                                            Return msg
                                        End If
                                End Select
                            Case 2
                                ' Base and tip prompts appear only when column 5 holds a value
                                ' from 3 to 5 inclusive. A value of 2 or 6 falls through to the DV
                                ' check and ends with an empty string.
                                If SprObj.ActiveSheet.Cells(iRow, 5).value >= 3 Then
                                    If SprObj.ActiveSheet.Cells(iRow, 5).value <= 5 Then
                                        If str1 = "PEX" Then
                                            '基点
                                            msg = "基点のポイントIDを入力して下さい。"
                                            Return msg
                                        ElseIf str1 = "NEX" Then
                                            msg = "基点の" + sXyz(iMdN) + "座標を入力して下さい。"
                                            Return msg
                                        End If
                                    End If
                                End If
                            Case 3
                                If SprObj.ActiveSheet.Cells(iRow, 5).value >= 3 Then
                                    If SprObj.ActiveSheet.Cells(iRow, 5).value <= 5 Then
                                        If str1 = "PEX" Then
                                            msg = "先端のポイントIDを入力して下さい。"
                                            Return msg
                                        ElseIf str1 = "NEX" Then
                                            msg = "先端の" + sXyz(iMdN) + "座標を入力して下さい。"
                                            Return msg
                                        End If
                                    End If
                                End If
                        End Select
                    Case "PRE", "NRE"
                        Select Case iMd
                            Case 1
                                Select Case iMdN
                                    Case 1
                                        '深さ/角度入力
                                        If SprObj.ActiveSheet.Cells(iRow, 4).value = 0 Then
                                            msg = "角度を入力して下さい。"
                                            Return msg
                                        Else
                                            If SprObj.ActiveSheet.Cells(iRow, 4).value = 1 Then
                                                If str1 = "PRE" Then
                                                    '位置
                                                    msg = "位置のポイントIDを入力して下さい。"
                                                    Return msg
                                                ElseIf str1 = "NRE" Then
                                                    '位置
                                                    msg = "位置の" + sXyz(iMdN) + "座標値を入力して下さい。"
                                                    Return msg
                                                End If
                                            End If
                                        End If
                                    ' The Y and Z position fields of a rotation prompt only when
                                    ' column 4 is 1.
                                    Case 2, 3
                                        If str1 = "PRE" Then
                                            '位置
                                            If SprObj.ActiveSheet.Cells(iRow, 4).value = 1 Then
                                                msg = "位置のポイントIDを入力して下さい。"
                                                Return msg
                                            End If
                                        ElseIf str1 = "NRE" Then
                                            '位置
                                            If SprObj.ActiveSheet.Cells(iRow, 4).value = 1 Then
                                                msg = "位置の" + sXyz(iMdN) + "座標値を入力して下さい。"
                                                Return msg
                                            End If
                                        End If
                                End Select
                            ' Rotation-axis base and tip prompts have no column-5 condition,
                            ' unlike the extrusion base and tip.
                            Case 2
                                If str1 = "PRE" Then
                                    '回転軸基点
                                    msg = "回転軸基点のポイントID入力して下さい。"
                                    Return msg
                                ElseIf str1 = "NRE" Then
                                    msg = "回転軸基点の" + sXyz(iMdN) + "座標を入力して下さい。"
                                    Return msg
                                End If
                            Case 3
                                If str1 = "PRE" Then
                                    '回転軸先端
                                    msg = "回転軸先端のポイントIDを入力して下さい。"
                                    Return msg
                                ElseIf str1 = "NRE" Then
                                    msg = "回転軸先端の" + sXyz(iMdN) + "座標を入力して下さい。"
                                    Return msg
                                End If
                        End Select
                    Case "PR"
                        Select Case iMd
                            Case 1
                                ' For primitives, the group-1 fields depend on the shape text in
                                ' column 6. A cylinder uses only the X and Z columns, and a sphere
                                ' only X, so for example 円筒 with iMdN 2 falls through.
                                Select Case SprObj.ActiveSheet.Cells(iRow, 6).Text
                                    Case "直方体-中心", "直方体-ｺｰﾅｰ"
                                        Select Case iMdN
                                            Case 1
                                                msg = "直方体のXを入力して下さい。"
                                                Return msg
                                            Case 2
                                                msg = "直方体のYを入力して下さい。"
                                                Return msg
                                            Case 3
                                                msg = "直方体のZを入力して下さい。"
                                                Return msg
                                        End Select
                                    Case "円筒"
                                        Select Case iMdN
                                            Case 1
                                                msg = "円柱の半径を入力して下さい。"
                                                Return msg
                                            Case 3
                                                msg = "円柱の高さを入力して下さい。"
                                                Return msg
                                        End Select
                                    Case "円錐"
                                        Select Case iMdN
                                            Case 1
                                                msg = "下面半径を力して下さい。"
                                                Return msg
                                            Case 2
                                                msg = "上面半径を入力して下さい。"
                                                Return msg
                                            Case 3
                                                msg = "円錐の高さを入力して下さい。"
                                                Return msg
                                        End Select
                                    Case "球-8面体", "球-6面体"
                                        If iMdN = 1 Then
                                            msg = "球の半径を入力して下さい。"
                                            Return msg
                                        End If
                                End Select
                            ' Group 2 of a primitive offers only origin X and Y. Its Z column and
                            ' every group-3 column fall through with no message.
                            Case 2
                                Select Case iMdN
                                    Case 1
                                        msg = "原点のX座標を入力して下さい。"
                                        Return msg
                                    Case 2
                                        msg = "原点のY座標を入力して下さい。"
                                        Return msg
                                End Select
                        End Select
                End Select
                ' Two spaces are appended before the first two characters are taken, so Substring
                ' cannot throw on a header shorter than two characters. For example, DV3 yields
                ' DV, while a one-character header becomes that character plus a space and matches
                ' nothing.
                Select Case (strHead & Space(2)).Substring(0, 2)
                    Case "DV"
                        ' All four extrusion and rotation codes share one DV message; PR rows get
                        ' a shape-specific message keyed on column 6.
                        If str1 = "PEX" Or str1 = "NEX" Or str1 = "PRE" Or str1 = "NRE" Then
                            msg = "DV1に押し出し方向のカーブ分割数、DV2～DVnにサーフェイスを構成するカーブの分割数を入力して下さい。"
                            Return msg
                        ElseIf str1 = "PR" Then
                            Select Case SprObj.ActiveSheet.Cells(iRow, 6).Text
                                Case "直方体-中心", "直方体-ｺｰﾅｰ"
                                    msg = "DV1にX方向の分割数、DV2にX方向の分割数、DV3にX方向の分割数を入力して下さい。またはDV1～DV4にZ方向の分割数、DV5～DV8にXY面の分割数、DV9～DV12に押し出されたXY面の分割数を入力して下さい。DV2以降はブランクにすると前の分割数が使用されます。"
                                    Return msg
                                Case "円筒"
                                    msg = "DV1にZ方向の分割数、DV2に下面半円の分割数、DV3に上面半円の分割数を入力して下さい。またはDV1及びDV2にZ方向の分割数、DV3及びDV4に下面半円の分割数、DV5及びDV6に上面半円の分割数を入力して下さい。DV4以降はブランクにすると前の分割数が使用されます。"
                                    Return msg
                                Case "円錐"
                                    ' For a cone, nonzero values in both columns 8 and 9 select
                                    ' the three-part wording. A zero in either column selects the
                                    ' shorter two-part wording.
                                    If SprObj.ActiveSheet.Cells(iRow, 8).Value <> 0 And SprObj.ActiveSheet.Cells(iRow, 9).Value <> 0 Then
                                        msg = "DV1にZ方向の分割数、DV2に下面半円の分割数、DV3に上面半円の分割数を入力して下さい。またはDV1及びDV2にZ方向の分割数、DV3及びDV4に下面半円の分割数、DV5及びDV6に上面半円の分割数を入力して下さい。DV4以降はブランクにすると前の分割数が使用されます。"
                                        Return msg
                                    Else
                                        msg = "DV1にZ方向の分割数、DV2に下面または上面半円の分割数の分割数を入力して下さい。またはDV1及びDV2にZ方向の分割数、DV3及びDV4に下面または上面半円の分割数を入力して下さい。DV3以降はブランクにすると前の分割数が使用されます。"
                                        Return msg
                                    End If
                                Case "球-8面体", "球-6面体"
                                    msg = "DV1に全カーブの分割数を入力して下さい。またはDV1～DV12に全カーブの分割数を入力して下さい。DV2以降はブランクにすると前の分割数が使用されます。"
                                    Return msg
                            End Select
                        End If
                End Select
                ' Reached when no branch above returned, including unknown type codes, unresolved
                ' groups and non-DV headers.
                msg = ""
                Return msg
        End Select
    End Function
End Module
