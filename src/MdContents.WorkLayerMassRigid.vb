' Supplies the guidance text shown for a spreadsheet cell in the work plane, layer, node mass and
' rigid element input sheets. Each function reads the caption of the given column from the first
' header row of the active sheet and returns a fixed Japanese prompt for it, sometimes with shared
' message fragments appended. For columns whose meaning depends on the row, ContWorkId,
' ContLayerId and ContRigid also read the TYPE text in column 0 of that row and choose a prompt by
' its value, its prefix or its last character. When no case matches, an empty string is returned.
' SprObj is late bound, so the sheet calls are resolved at run time.
Partial Module MdContents

#Region "Worck planeの内容説明をする"
    ''' <summary>
    ''' The fixed captions TYPE, ID and WID are matched first. Any other column is an entity ID
    ''' column, and its prompt depends on the row's TYPE: C for curve-like geometry, or S for
    ''' surfaces and solids.
    ''' </summary>
    Public Function ContWorkId(ByVal SprObj As Object, ByVal iRow As Integer, ByVal iCol As Integer) As String
        Select Case SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text
            Case "TYPE"
                ContWorkId = "指定したワークプレーンにジオメトリがライン、カーブ、サークル及びスプラインの場合はC、サーフェイス及びソリッドの場合はSを選択して下さい。"
            Case "ID"
                ContWorkId = "ワークプレーン設定のIDを入力して下さい。"
            Case "WID"
                ContWorkId = "ワークプレーンのIDを入力して下さい。" & MsgYb
            Case Else
                ' Column 0 holds the TYPE chosen for this row. If it is still blank or holds any
                ' other value, no prompt is given.
                Select Case CStr(SprObj.ActiveSheet.Cells(iRow, 0).Text)
                    Case "C"
                        ContWorkId = "指定したワークプレーンに作成するライン、カーブ、サークル及びスプラインのIDを入力して下さい。" & _
                                     MsgSq & MsgNb
                    Case "S"
                        ContWorkId = "指定したワークプレーンに作成するサーフェイス及びソリッドのIDを入力して下さい。" & _
                                     MsgSq & MsgNb
                    Case Else
                        ContWorkId = ""
                End Select
        End Select
    End Function
#End Region

#Region "Layerの内容説明をする"
    ''' <summary>
    ''' Only the column caption matters here, so every row of a column gets the same prompt.
    ''' </summary>
    Public Function ContLayerSys(ByVal SprObj As Object, ByVal iCol As Integer) As String
        Select Case SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text
            Case "LAYER"
                ContLayerSys = "レイヤのIDを入力して下さい。" & MsgId
            Case "タイトル"
                ContLayerSys = "レイヤのタイトルを入力して下さい。"
            Case Else
                'ここを通ることはないはず
                ContLayerSys = ""
        End Select
    End Function

    ''' <summary>
    ''' This follows the same scheme as ContWorkId, except that the row TYPE in column 0 may also be
    ''' P for points.
    ''' </summary>
    Public Function ContLayerId(ByVal SprObj As Object, ByVal iRow As Integer, ByVal iCol As Integer) As String
        Select Case SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text
            Case "TYPE"
                ContLayerId = "ポイントはP、ライン、カーブ、サークル及びスプラインはC、サーフェイスはS選択して下さい。"
            Case "ID"
                ContLayerId = "レイヤ設定のIDを入力して下さい。"
            Case "LAYER"
                ContLayerId = "レイヤのIDを入力して下さい。"
            Case Else
                Select Case CStr(SprObj.ActiveSheet.Cells(iRow, 0).Text)
                    Case "P"
                        ContLayerId = "レイヤを設定するポイントのIDを入力して下さい。" & _
                                      MsgSq & MsgNb
                    Case "C"
                        ContLayerId = "レイヤを設定するライン、ライン、カーブ、サークル及びスプラインのIDを入力して下さい。" & _
                                      MsgSq & MsgNb
                    Case "S"
                        ContLayerId = "レイヤを設定するサーフェイスのIDを入力して下さい。" & _
                                      MsgSq & MsgNb
                    Case Else
                        ContLayerId = ""
                End Select
        End Select
    End Function
#End Region

#Region "節点質量の内容説明をする"
    ''' <summary>
    ''' The prompt depends only on the column caption. The TYPE choice (P for point ID or N for
    ''' coordinates) decides which columns the user fills, but each column's text is the same
    ''' whichever is chosen.
    ''' </summary>
    Public Function ContNodeMass(ByVal SprObj As Object, ByVal iCol As Integer) As String
        Select Case SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text
            Case "TYPE"
                ContNodeMass = "ポイントIDで入力する場合はPを、節点座標値で入力する場合はNを選択して下さい。"
            Case "ID"
                ContNodeMass = "マスプロパティのIDを入力して下さい。" + MsgId
            Case "質量"
                ContNodeMass = "質量を入力して下さい。"
            Case "オフセットX"
                ContNodeMass = "節点から質量重心でのオフセット距離のXを入力して下さい。"
            Case "オフセットY"
                ContNodeMass = "節点から質量重心でのオフセット距離のYを入力して下さい。"
            Case "オフセットZ"
                ContNodeMass = "節点から質量重心でのオフセット距離のZを入力して下さい。"
            Case "ポイントID"
                ContNodeMass = "ポイントのIDを入力して下さい。"
            Case "X座標"
                ContNodeMass = "座標値で節点を指定する場合はX座標を入力して下さい。"
            Case "Y座標"
                ContNodeMass = "座標値で節点を指定する場合はY座標を入力して下さい。"
            Case "Z座標"
                ContNodeMass = "座標値で節点を指定する場合はZ座標を入力して下さい。"
            Case Else
                ContNodeMass = ""
        End Select
    End Function
#End Region

#Region "剛体要素の内容説明をする"
    ''' <summary>
    ''' Rigid element TYPE codes in column 0 are read by their shape. The first four characters give
    ''' the family, such as ELAS or RBE3. Five-character prefixes ending in N, such as RBE2N, mark
    ''' node-coordinate variants. The last character gives the kind of entity referenced: P, C, S or
    ''' N. Fixed columns are matched by their caption in header row 0, and the remaining
    ''' dependent-item columns are resolved in the final Case Else.
    ''' </summary>
    Public Function ContRigid(ByVal SprObj As Object, ByVal iRow As Integer, ByVal iCol As Integer) As String
        Dim Keis As String
        Dim Str As String
        Dim Col_M As Object
        ' Keis is read once up front because most cases below depend on it. A blank TYPE makes
        ' each of those cases return an empty string.
        Keis = SprObj.ActiveSheet.Cells(iRow, 0).text
        Select Case SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text
            Case "TYPE"
                ContRigid = "剛体要素の入力タイプを選択して下さい。"
            Case "ID"
                ContRigid = "剛体要素のIDを入力して下さい。" & MsgId
            Case "ポイントID"
                ContRigid = "ポイントのIDを入力して下さい。"
            Case "自由度1"
                ContRigid = "1～6の自由度を入力して下さい。"
            Case "係数"
                If (Keis.Length = 0) Then
                    ContRigid = ""
                    Exit Function
                End If
                ' Only the family prefix matters for the coefficient column. For example, a TYPE
                ' of "RBE3P" gives "RBE3を選択した場合は係数を入力して下さい。", while an RBE2 type gets no prompt
                ' here.
                Str = Keis.Substring(0, 4)
                Select Case Str
                    Case "ELAS"
                        'Step 1-3
                        ContRigid = Keis.Substring(0, 4) + "を選択した場合はばね剛性を入力して下さい。"
                        Exit Function
                    Case "RBE3"
                        'Step 1-4
                        ContRigid = Keis.Substring(0, 4) + "を選択した場合は係数を入力して下さい。"
                        Exit Function
                    Case Else
                        ContRigid = ""
                        Exit Function
                End Select
            Case "自由度2"
                If (Keis.Length = 0) Then
                    ContRigid = ""
                    Exit Function
                End If
                'Step 2-2 自由度２を入力して下さい。
                ContRigid = Keis.Substring(0, 4) + "を選択した場合は1～6の自由度を入力して下さい。"
                Exit Function
            Case "メインID"
                If (Keis.Length = 0) Then
                    ContRigid = ""
                    Exit Function
                End If
                ' Node-coordinate variants return empty here because their main node is entered in
                ' the coordinate columns instead, which the final Case Else handles.
                Str = Keis.Substring(0, 5)
                Select Case Str
                    Case "ELASN"
                        ContRigid = ""
                        Exit Function
                    Case "RBE2N"
                        ContRigid = ""
                        Exit Function
                    Case "RBE3N"
                        ContRigid = ""
                        Exit Function
                    Case Else
                        ' For all other types, the last character picks the main entity kind. For
                        ' example, "RBE2C" ends in C, so it asks for a main curve or line ID.
                        Str = Right(Keis, 1)
                        Select Case Str
                            Case "P"
                                'Step 4-3 メインのポイントIDを入力して下さい。
                                ContRigid = "メインのポイントIDを入力して下さい。"
                                Exit Function
                            Case "C"
                                'Step 4-7 メインのカーブ(ライン)IDを入力して下さい。
                                ContRigid = "メインのカーブ(ライン)IDを入力して下さい。"
                                Exit Function
                            Case "S"
                                'Step 4-11 メインのサーフェイスIDを入力して下さい。
                                ContRigid = "メインのサーフェイスIDを入力して下さい。"
                                Exit Function
                            Case Else
                                ContRigid = ""
                                Exit Function
                        End Select
                End Select
            Case Else
                If (Keis.Length = 0) Then
                    ContRigid = ""
                    Exit Function
                End If
                ' Columns not matched by their row-0 caption are told apart by the second header
                ' row, which labels the main-node coordinate columns X座標, Y座標 and Z座標.
                Col_M = SprObj.ActiveSheet.ColumnHeader.Cells(1, iCol).Text
                If (Col_M = "X座標" OrElse Col_M = "Y座標" OrElse Col_M = "Z座標") Then
                    ' Only the three N-suffixed families get a main coordinate prompt. For every
                    ' other type these coordinate columns show no guidance.
                    Str = Keis.Substring(0, 5)
                    Select Case Str
                        Case "ELASN"
                            ContRigid = "メインの節点座標値を入力して下さい。"
                        Case "RBE2N"
                            ContRigid = "メインの節点座標値を入力して下さい。"
                        Case "RBE3N"
                            ContRigid = "メインの節点座標値を入力して下さい。"
                        Case Else
                            ContRigid = ""
                    End Select
                Else
                    ' All remaining columns hold dependent items, chosen by the TYPE's last
                    ' character. N asks for dependent node coordinates, P for one or more point
                    ' IDs, and C or S for a single curve or surface ID. For example, "RBE3N" in
                    ' such a column gets the dependent coordinate prompt.
                    Str = Right(Keis, 1)
                    Select Case Str
                        Case "N"
                            'Step 3-3 従属する座標値の複数入力は可能だ。
                            ContRigid = "従属節点座標値を入力して下さい。複数入力出来ます。ブランクにした場合は前の行が同じTYPEであればコピーされます。ただし、X,Y,Zの1つでも数値が入力されている場合のみ。"
                        Case "P"
                            'Step 2-3 従属するポイントの入力は複数存在する事が可能である。
                            ContRigid = "従属ポイントのIDを入力して下さい。複数入力出来ます。" + MsgNb
                        Case "C"
                            'Step 2-7 入力できるのは１項目だけとする。
                            ContRigid = "従属カーブ(ライン)のIDを入力して下さい。１つのみ入力して下さい。" + MsgNb
                        Case "S"
                            'Step 2-11
                            ContRigid = "従属サーフェイスのIDを入力して下さい。１つのみ入力して下さい。" + MsgNb
                        Case Else
                            ContRigid = ""
                    End Select
                End If
        End Select
    End Function
#End Region

End Module
