' Builds Japanese help messages for cells in two input grids: one that assigns IDs to points,
' curves, surfaces and solids, and one that sets up curve meshes. Both functions receive the grid
' as a late-bound Object and choose a message by the header text of the edited column. ContIdSet
' also reads the type code in column 0 of the edited row and tests its characters by position, so
' one column can give different hints for different geometry kinds. Many messages end with a
' shared suffix such as MsgId, MsgYb or MsgNb, and any combination that matches no case returns an
' empty string.
Partial Module MdContents

    '*****************************************
    'Cellsのおけるメッセージ
    '****************************************

    '**************************************************************************************
    ' ＩＤを指定するときの補足情報
    '**************************************************************************************
    Function ContIdSet(ByVal SprObj As Object, ByVal iRow As Integer, ByVal iCol As Integer) As String
        Dim TextCell1 As Object
        Dim TextCell2 As Object
        Dim SelectStr As String
        ' Msg starts empty, so any header and type code pair that no Case below matches returns an
        ' empty string instead of Nothing.
        Dim Msg As String = ""

        ' Column 0 of the edited row holds the type code, for example "POCUN". Every branch below
        ' reads characters from that code by position.
        TextCell1 = SprObj.ActiveSheet.Cells(iRow, 0)
        SelectStr = TextCell1.Text

        ' The header text of the edited column decides which hint applies, not the cell's value.
        ' Header strings must therefore match the Case labels exactly.
        TextCell2 = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol)
        Dim HaveContCol As String
        HaveContCol = TextCell2.Text

        ' The TYPE hint is tested before the check for an empty type code, so it still appears
        ' while column 0 is blank, which is when the user is choosing the type.
        If HaveContCol = "TYPE" Then
            Msg = "ID設定の入力形式を選択して下さい。" &
                "最初の2文字のPO,CU,SU,SOはIDを設定するジオメトリを、" &
                "3,4文字目のCU,SU,SOは参照するジオメトリを示す。" &
                "なお、ジオメトリを参照しない場合は3,4文字目はありません(POCUを除く)。" &
                "最後のN,Pは座標値またはポイントで指定する場合を示す。" &
                "CUはカーブ、SUはサーフェイス、SOはソリッドを示す。"
        ElseIf Len(SelectStr) Then
            ' This branch runs only when the type code is non-empty, because a non-zero Len counts
            ' as True. The Substring calls below assume the code is long enough for the positions
            ' they read.
            Select Case HaveContCol
                Case "ID"
                    ' The first two characters name the geometry that receives the ID. Codes
                    ' starting with SA also need characters 3–4 to pick a message.
                    Select Case SelectStr.Substring(0, 2)
                        Case "PO"
                            Msg = "IDを設定するポイントのIDを入力して下さい。" & MsgId

                        Case "CU"
                            Msg = "IDを設定するカーブのIDを入力して下さい。" & MsgId

                        Case "SU"
                            Msg = "IDを設定するサーフェイスのIDを入力して下さい。" & MsgId

                        Case "SO"
                            Msg = "IDを設定するソリッドのIDを入力して下さい。" & MsgId

                        Case "SA"
                            ' For SA codes, characters 3–4 select the hint. For example, "SACU"
                            ' gives "CU", which asks for a beam property ID.
                            Select Case SelectStr.Substring(2, 2)
                                Case "CU"
                                    Msg = "梁プロパティのIDを入力して下さい。0以外を入力すると梁要素が作成されます。" &
                                      "0を入力すると梁要素は作成されません。"

                                Case "SU"
                                    Msg = "IDを設定するサーフェイスのIDを入力して下さい。"

                                Case "SO"
                                    Msg = "IDを設定するソリッドのIDを入力して下さい。"

                            End Select

                    End Select

                ' This splits the code the same way as the ID column, but it asks for a property
                ' ID where 0 means no elements are created.
                Case "PID"
                    Select Case SelectStr.Substring(0, 2)
                        Case "CU"
                            Msg = "梁プロパティのIDを入力して下さい。0以外を入力すると梁要素が作成されます。" &
                                "0を入力すると梁要素は作成されません。" & MsgYb

                        Case "SU"
                            Msg = "板プロパティのIDを入力して下さい。0以外を入力すると板要素が作成されます。" &
                                "0を入力すると板要素は作成されません。" & MsgYb

                        Case "SO"
                            Msg = "ソリッドプロパティのIDを入力して下さい。0以外を入力するとソリッド素が作成されます。" &
                               "0を入力するとソリッド要素は作成されません。" & MsgYb

                        Case "SA"
                            Select Case SelectStr.Substring(2, 2)
                                Case "CU"
                                    Msg = "梁プロパティのIDを入力して下さい。0以外を入力すると梁要素が作成されます。" &
                                      "0を入力すると梁要素は作成されません。" & MsgYb

                                Case "SU"
                                    Msg = "板プロパティのIDを入力して下さい。0以外を入力すると板要素が作成されます。" &
                                      "0を入力すると板要素は作成されません。" & MsgYb

                                Case "SO"
                                    Msg = "ソリッドプロパティのIDを入力して下さい。0以外を入力するとソリッド素が作成されます。" &
                                      "0を入力するとソリッド要素は作成されません。" & MsgYb

                            End Select

                    End Select

                Case "ID1"
                    ' Codes shorter than four characters are judged by their third character
                    ' alone. For example, "SUP" gives "P" and the point hint. Longer codes use
                    ' characters 3–4, so "POCUN" gives "CU" and the curve hint.
                    If Len(SelectStr) < 4 Then
                        Select Case SelectStr.Substring(2, 1)
                            Case "P"
                                Msg = "参照するポイントIDを入力して下さい。"
                        End Select

                    Else
                        Select Case SelectStr.Substring(2, 2)
                            Case "CU"
                                Msg = "参照するカーブIDを入力して下さい。"
                            Case "CP"
                                Msg = "円または円弧中心のポイントIDを入力して下さい。"
                            Case "SU"
                                Msg = "参照するサーフェイスIDを入力して下さい。"
                            Case "SO"
                                Msg = "参照するソリッドIDを入力して下さい。"
                        End Select

                    End If

                Case "ID2"
                    ' Three length cases apply. A 3-character code uses its third character, and a
                    ' 4-character code uses characters 3–4. Any other length uses characters 3–5,
                    ' so "CUSUP" gives "SUP" and asks for a point ID.
                    If Len(SelectStr) = 3 Then
                        Select Case SelectStr.Substring(2, 1)
                            Case "P"
                                Msg = "参照するポイントIDを入力して下さい。"
                        End Select

                    ElseIf Len(SelectStr) = 4 Then
                        Select Case SelectStr.Substring(2, 2)
                            Case "CU"
                                Msg = "参照するカーブIDを入力して下さい。"

                            Case "SU"
                                Msg = "参照するサーフェイスIDを入力して下さい。"

                        End Select

                    Else
                        Select Case SelectStr.Substring(2, 3)
                            Case "SUP", "SOP"
                                Msg = "参照するポイントIDを入力して下さい。"

                            Case "SUC", "SOC"
                                Msg = "参照するカーブIDを入力して下さい。"

                        End Select

                    End If

                Case "ID3"
                    ' Only the last character matters here. A code ending in "P" asks for a point
                    ' ID and one ending in "C" asks for a curve ID.
                    Select Case Right(SelectStr, 1)
                        Case "P"
                            Msg = "参照するポイントIDを入力して下さい。"

                        Case "C"
                            Msg = "参照するカーブIDを入力して下さい。"

                    End Select

                ' Left(HaveContCol, 3) drops the trailing digit, so header "Y座標1" shows as "Y座標"
                ' in the message. These cases compare the whole type code, not a prefix.
                Case "X座標1", "Y座標1", "Z座標1"
                    Select Case SelectStr
                        Case "POCU", "POCUNE"
                            Msg = "カーブポイントの" & Left(HaveContCol, 3) & "値を入力して下さい。" & MsgYb

                        Case "POSU"
                            Msg = "サーフェイスポイントの" & Left(HaveContCol, 3) & "値を入力して下さい。" & MsgYb

                        Case "POSO"
                            Msg = "ソリッドポイントの" & Left(HaveContCol, 3) & "値を入力して下さい。" & MsgYb

                        Case "CUN"
                            Msg = "カーブ1点目ポイントの" & Left(HaveContCol, 3) & "値を入力して下さい。" & MsgYb

                        Case "CUCN"
                            Msg = "円または円弧中心のポイントの" & Left(HaveContCol, 3) & "値を入力して下さい。" & MsgYb

                        Case "CUNE"
                            Msg = "カーブ、円または円弧の中心に近い" & Left(HaveContCol, 3) & "値を入力して下さい。カーブは端点と端点の平均値、円または円弧は中心点の位置" & MsgYb

                        Case "CUSUN", "SUSUN"
                            Msg = "サーフェイスカーブ1点目ポイントの" & Left(HaveContCol, 3) & "値を入力して下さい。" & MsgYb

                        Case "CUSON"
                            Msg = "ソリッドカーブ1点目ポイントの" & Left(HaveContCol, 3) & "値を入力して下さい。" & MsgYb

                        Case "SUNE"
                            Msg = "サーフェイスの中心に近い" & Left(HaveContCol, 3) & "値を入力して下さい。" & MsgYb

                        Case "SONE"
                            Msg = "ソリッドの重心に近い" & Left(HaveContCol, 3) & "値を入力して下さい。" & MsgYb

                        Case "SUN", "SUSON"
                            Msg = "サーフェイス1点目ポイントの" & Left(HaveContCol, 3) & "値を入力して下さい。" & MsgYb

                        Case "SON"
                            Msg = "ソリッド1点目ポイントの" & Left(HaveContCol, 3) & "値を入力して下さい。" & MsgYb

                    End Select

                ' Only two-point codes have a second coordinate set. Codes such as "POSU" or
                ' "CUCN" match nothing here and return an empty string.
                Case "X座標2", "Y座標2", "Z座標2"
                    Select Case SelectStr
                        Case "CUN"
                            Msg = "カーブ2点目ポイントの" & Left(HaveContCol, 3) & "値を入力して下さい。" & MsgYb

                        Case "CUSUN"
                            Msg = "サーフェイスカーブ2点目ポイントの" & Left(HaveContCol, 3) & "値を入力して下さい。" & MsgYb

                        Case "CUSON"
                            Msg = "ソリッドカーブ2点目ポイントの" & Left(HaveContCol, 3) & "値を入力して下さい。" & MsgYb

                        Case "SUN", "SUSON"
                            Msg = "サーフェイス2点目ポイントの" & Left(HaveContCol, 3) & "値を入力して下さい。" & MsgYb

                        Case "SON"
                            Msg = "ソリッド2点目ポイントの" & Left(HaveContCol, 3) & "値を入力して下さい。" & MsgYb

                    End Select

                Case "リバース"
                    ' Only the first four characters of the type code decide here.
                    Select Case Left(SelectStr, 4)
                        Case "SACU"
                            Msg = "軸方向を反転させる場合はありを選択してください。" & MsgYb

                        Case "SASU"
                            Msg = "要素回りを反転させる場合はありを選択してください。" & MsgYb

                    End Select

                Case "分割数"
                    ' The selector is always at most two characters long, so a code starting with
                    ' SA falls through to Case Else.
                    Select Case SelectStr.Substring(0, 2)
                        Case "CU"
                            Msg = "カーブの分割数を入力して下さい。" &
                                "0にした場合は節点と梁要素は作成されません。" & MsgYb

                        Case "SU", "SUSUN"
                            Msg = "サーフェイスカーブの分割数を入力して下さい。" &
                               "0にした場合は節点と板要素は作成されません。" & MsgYb

                        Case "SO"
                            Msg = "ソリッドカーブの分割数を入力して下さい。" &
                                "0にした場合は節点と板要素は作成されません。" & MsgYb

                        Case Else
                            ' In Case Else the whole code is compared. Only exactly "SACU" gets
                            ' the curve division hint, so "SACUN" gets none.
                            If SelectStr = "SACU" Then
                                Msg = "カーブの分割数を入力して下さい。" &
                                "0にした場合は節点と梁要素は作成されません。" & MsgYb
                            End If
                    End Select

                ' The three Y-axis vector columns give the same hint for any non-empty type code.
                Case "Y軸X"
                    Msg = "梁要素のY軸ベクトルのXを全体座標系で入力して下さい。" & MsgYb

                Case "Y軸Y"
                    Msg = "梁要素のY軸ベクトルのYを全体座標系で入力して下さい。" & MsgYb

                Case "Y軸Z"
                    Msg = "梁要素のY軸ベクトルのZを全体座標系で入力して下さい。" & MsgYb

            End Select
        Else
            ' With an empty type code, every column except TYPE shows no hint.
            Msg = ""
        End If

        Return Msg
    End Function

    '**************************************************************************************
    '　カーブメッシュを指定するときの補足情報
    '**************************************************************************************
    Function ContCurveMesh(ByVal SprObj As Object, ByVal iCol As Integer) As String

        ' Unlike ContIdSet, this function never reads the edited row, so a given column shows the
        ' same hint on every row.
        Dim TextCell As Object
        Dim HaveContCol As Object
        Dim Msg As String

        ' Row 0 of the column header holds the label used to select the message.
        TextCell = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol)
        HaveContCol = TextCell.Text

        ' HaveContCol is declared as Object, so this Select Case compares the header's Text value
        ' late-bound against each string label.
        Select Case HaveContCol

            Case "TYPE"
                Msg = "カーブメッシュの入力形式を選択して下さい。"

            Case "ID"
                Msg = "カーブメッシュのIDを入力して下さい。" & MsgId

            ' The first ID, last ID and ID increment columns together describe the range of
            ' geometry IDs that will be meshed.
            Case "最初のID"
                Msg = "メッシュを行うライン、カーブ、サークル及びスプラインの最初のジオメトリIDを入力して下さい。" & MsgNb

            Case "最後のID"
                Msg = "メッシュを行うライン、カーブ、サークル及びスプラインの最後のジオメトリIDを入力して下さい。" & MsgYb

            Case "IDの増分"
                Msg = "メッシュを行う最初と最後のIDまでのIDの増分を入力して下さい。" & MsgYb

            Case "エレメント数"
                ' The ranges and defaults quoted in these messages are only shown to the user.
                ' This function does not check the entered values against them.
                Msg = "エレメント数を入力して下さい。エレメント数を入力した場合はエレメントサイズ、カーブ上の最小分割数、閉曲線上の最小分割数、その他の最小分割数は不要です。0を入力した場合は最小分割数、閉曲線上の最小分割数、その他の最小分割数でエレメント数を計算します。" & MsgNb

            ' Two-line headers contain a line feed, so their Case labels must include vbLf at the
            ' same position or the hint will not appear.
            Case "エレメント" & vbLf & "サイズ"
                Msg = "エレメントサイズを入力して下さい。この数値から、カーブの長さごとにエレメント数を計算します。(1E-15～9.99E30)(初期値:10)" & MsgNb

            Case "カーブ上の" & vbLf & "最小分割数"
                Msg = "カーブに対する最少エレメント分割数を入力して下さい。機能を使わないときは1を入力して下さい。(1～65535)(初期値:1)" & MsgNb

            Case "閉曲線上の" & vbLf & "最小分割数"
                Msg = "円などの閉曲線に対する最少エレメント分割数を入力して下さい。機能を使わないときは1を入力して下さい。(1～65535)(初期値:12)" & MsgNb

            Case "その他の" & vbLf & "最小分割数"
                Msg = "直線でも閉曲線でもない、円弧やスプラインなどに対する最少エレメント分割数を入力して下さい。、機能を使わないときは1を入力して下さい。(1～65535)(初期値:2)" & MsgNb

            Case "分割方法"
                Msg = "カーブの分割方法を選択して下さい。" & MsgNb

            Case "間隔"
                Msg = "パラメトリックまたは長さを選択して下さい。" & MsgNb

            Case "バイアス値"
                ' The bias hint states that the value becomes the ratio between the longest and
                ' shortest element lengths.
                Msg = "バイアス値を入力して下さい。最小エレメントと最大エレメントの長さの比が、ここで設定された数値になります。(1<9.99E30)(初期値:2)" & MsgNb

            Case "バイアス位置"
                Msg = "バイアスの位置を選択して下さい。" & MsgNb

            ' Headers not listed above, including any label whose wording or line break differs,
            ' produce an empty message.
            Case Else
                Msg = ""

        End Select

        Return Msg
    End Function

End Module
