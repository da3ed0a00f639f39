Option Strict Off
Option Explicit On

Imports System
Partial Module MdSprGet
    ''' <summary>
    ''' Returns "" when every filled row is accepted and otherwise a message naming the rejected
    ''' column. Exceptions are not rethrown; the Catch turns them into a message that carries their
    ''' text and stack trace.
    ''' </summary>
    Public Function SprGetLocalId(ByVal SprObj As Object) As String

        ' Holds the row's ID entries for TYPE 2 to 15. Each entry is either a positive single ID
        ' or a negative value that closes a range opened by the entry before it. It is not erased
        ' per row, but ReDim Preserve at pnum 0 cuts it back to one element before the row's first
        ' entry is written.
        Dim varNodeMesh() As Integer
        ' Holds the coordinate lists for TYPE 1 rows, one element per filled X, Y or Z column.
        ' These arrays are erased at the start of every row, so an axis with no filled column ends
        ' up stored as Nothing.
        Dim varNodeX() As Double
        Dim varNodeY() As Double
        Dim varNodeZ() As Double

        Try

            ' stSt and stDb are parse buffers for integer and real cells. stPo is the label prefix
            ' for the "not found" message. endPo and endSt bound the ID range being looked up.
            ' proce records whether any ID in that range matched.
            Dim stSt As Integer
            Dim stDb As Double
            Dim stPo As String
            Dim endPo As Integer
            Dim endSt As Integer
            Dim proce As Boolean

            stPo = ""

            ' Activates the sheet found by name so that the With block below reads its cells.
            SprObj.ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "座標系設定")

            With SprObj.ActiveSheet

                ' Each row becomes one Ln entry, and the per-row counters below track how many ID
                ' entries (pnum) and X/Y/Z values (tnum, fnum, ffnum) the row has produced.
                For row As Integer = 0 To .RowCount - 1
                    Dim noBlank = False
                    Dim pnum As Integer = 0
                    Dim tnum As Integer = 0
                    Dim fnum As Integer = 0
                    Dim ffnum As Integer = 0
                    Erase varNodeX, varNodeY, varNodeZ
                    ' A row counts as filled if any focusable cell has non-blank trimmed text.
                    ' Non-focusable cells are ignored in this test.
                    For ii As Integer = 0 To .ColumnCount - 1
                        If .Cells(row, ii).CanFocus Then
                            If .Cells(row, ii).Text.Trim.Length <> 0 Then noBlank = True : Exit For
                        End If
                    Next
                    ' The first empty row ends the whole scan, so rows below a gap are never read.
                    If noBlank = False Then Exit For

                    ' While no row has been read yet, the first four columns are mandatory. Later
                    ' rows may leave them blank and copy from the row above, but the first row has
                    ' no row to copy from.
                    If MdMain.num.LocalId = 0 Then
                        For ii = 0 To 3
                            If .Cells(row, ii).Text.Length = 0 Then
                                Call SprTopLeftActive(SprObj, row, ii)
                                SprGetLocalId = "最初の行の" & .ColumnHeader.Cells(0, ii).Text & "は必ず入力して下さい。"
                                Exit Function
                            End If
                        Next
                    End If

                    ' Incremented before the columns are read, so Ln indices start at 1, and an
                    ' InIdx(...).Ln of 0 can mean "not yet used".
                    MdMain.num.LocalId += 1
                    For ii As Integer = 0 To .ColumnCount - 1

                        If .Cells(row, ii).Text.Length <> 0 Then
                            ' Column meaning is chosen by the first header row's text, so column
                            ' order on the sheet does not matter for these named cases.
                            Select Case .ColumnHeader.Cells(0, ii).Text

                                Case "TYPE"
                                    ' When the type is negative, the character at index 1 of the
                                    ' cell text is kept as the axis. The 面座標値 column is read only
                                    ' when that axis is X, Y or Z.
                                    MdMain.Ln(MdMain.num.LocalId).iType = .Cells(row, ii).value
                                    If MdMain.Ln(MdMain.num.LocalId).iType < 0 Then
                                        MdMain.Ln(MdMain.num.LocalId).axis = .Cells(row, ii).text.substring(1, 1)
                                    End If

                                Case "ID"
                                    ' The ID must parse as an integer, be at least 1 and not
                                    ' already be mapped in InIdx. On success the reverse mapping
                                    ' InIdx(id).Ln is set, which is how a repeat is caught: with
                                    ' two rows both holding ID 5, the first sets InIdx(5).Ln = 1,
                                    ' and the second then sees a non-zero value and fails.
                                    If Not Integer.TryParse(.Cells(row, ii).Text, stSt) Then
                                        Call SprTopLeftActive(SprObj, row, ii)
                                        SprGetLocalId = .ColumnHeader.Cells(0, ii).Text & "には整数を入力して下さい。"
                                        Exit Function
                                    ElseIf stSt <= 0 Then
                                        Call SprTopLeftActive(SprObj, row, ii)
                                        SprGetLocalId = .ColumnHeader.Cells(0, ii).Text & "には1以上を入力して下さい。"
                                        Exit Function
                                    ElseIf MdMain.InIdx(stSt).Ln <> 0 Then
                                        Call SprTopLeftActive(SprObj, row, ii)
                                        SprGetLocalId = "入力のIDが重複しています。IDを確認して下さい。"
                                        Exit Function
                                    Else
                                        MdMain.InIdx(stSt).Ln = MdMain.num.LocalId
                                        MdMain.Ln(MdMain.num.LocalId).id = stSt
                                    End If

                                Case "入力CID", "出力CID"

                                    ' The output CID must be 0 or more, while the input CID may be
                                    ' negative. Absolute values 0, 1 and 2 pass without lookup,
                                    ' and any other value must exist as a coordinate system in
                                    ' InIdx(|value|).Cs. For example, an input CID of -7 passes
                                    ' when InIdx(7).Cs is non-zero, and it is stored as -7.
                                    If Not Integer.TryParse(.Cells(row, ii).Text, stSt) Then
                                        Call SprTopLeftActive(SprObj, row, ii)
                                        SprGetLocalId = .ColumnHeader.Cells(0, ii).Text & "には整数を入力して下さい。"
                                        Exit Function
                                    ElseIf .ColumnHeader.Cells(0, ii).Text = "出力CID" AndAlso stSt < 0 Then
                                        Call SprTopLeftActive(SprObj, row, ii)
                                        SprGetLocalId = .ColumnHeader.Cells(0, ii).Text & "には0以上を入力して下さい。"
                                        Exit Function
                                    ElseIf Math.Abs(stSt) <> 1 AndAlso Math.Abs(stSt) <> 2 AndAlso stSt <> 0 AndAlso MdMain.InIdx(Math.Abs(stSt)).Cs = 0 Then
                                        Call SprTopLeftActive(SprObj, row, ii)
                                        SprGetLocalId = "入力のCIDがありません。座標系にCIDがあるか確認して下さい。"
                                        Exit Function
                                    End If

                                    ' The value is stored with its sign, and it is the pair of
                                    ' values later copied into cp and cd of each referenced
                                    ' record.
                                    Select Case .ColumnHeader.Cells(0, ii).Text
                                        Case "入力CID"
                                            MdMain.Ln(MdMain.num.LocalId).defCsys = stSt
                                        Case "出力CID"
                                            MdMain.Ln(MdMain.num.LocalId).outCsys = stSt
                                    End Select

                                Case "面座標値"
                                    ' The plane coordinate is parsed only for rows whose axis is
                                    ' X, Y or Z. In other rows the cell is skipped without any
                                    ' check, even if it is not a number.
                                    If MdMain.Ln(MdMain.num.LocalId).axis = "X" Or MdMain.Ln(MdMain.num.LocalId).axis = "Y" Or MdMain.Ln(MdMain.num.LocalId).axis = "Z" Then
                                        If Not Double.TryParse(.Cells(row, ii).Text, stDb) Then
                                            Call SprTopLeftActive(SprObj, row, ii)
                                            SprGetLocalId = .ColumnHeader.Cells(0, ii).Text & "には実数を入力して下さい。"
                                            Exit Function
                                        Else
                                            MdMain.Ln(MdMain.num.LocalId).coord = stDb
                                        End If
                                    End If

                                Case Else
                                    ' Every other filled column means something that depends on
                                    ' the row's type. For TYPE 1 it holds a real value, filed by
                                    ' the first three characters of the second header row. A real
                                    ' value under any other header passes the parse but is not
                                    ' kept.
                                    If MdMain.Ln(MdMain.num.LocalId).iType = 1 Then
                                        If Not Double.TryParse(.Cells(row, ii).Text, stDb) Then
                                            Call SprTopLeftActive(SprObj, row, ii)
                                            SprGetLocalId = .ColumnHeader.Cells(0, ii).Text & "には実数を入力して下さい。"
                                            Exit Function
                                        End If
                                        Select Case .ColumnHeader.Cells(1, ii).Text.substring(0, 3)
                                            Case "X座標"
                                                ReDim Preserve varNodeX(tnum)
                                                varNodeX(tnum) = stDb
                                                tnum += 1
                                            Case "Y座標"
                                                ReDim Preserve varNodeY(fnum)
                                                varNodeY(fnum) = stDb
                                                fnum += 1
                                            Case "Z座標"
                                                ReDim Preserve varNodeZ(ffnum)
                                                varNodeZ(ffnum) = stDb
                                                ffnum += 1
                                        End Select
                                    ElseIf MdMain.Ln(MdMain.num.LocalId).iType >= 2 AndAlso MdMain.Ln(MdMain.num.LocalId).iType <= 15 Then
                                        If Not Integer.TryParse(.Cells(row, ii).Text, stSt) Then
                                            Call SprTopLeftActive(SprObj, row, ii)
                                            SprGetLocalId = .ColumnHeader.Cells(0, ii).Text & "には整数を入力して下さい。"
                                            Exit Function
                                        ElseIf stSt = 0 Then
                                            Call SprTopLeftActive(SprObj, row, ii)
                                            SprGetLocalId = .ColumnHeader.Cells(0, ii).Text & "には0以外を入力して下さい。"
                                            Exit Function
                                        ElseIf ii = 5 AndAlso stSt < 0 Then
                                            Call SprTopLeftActive(SprObj, row, ii)
                                            SprGetLocalId = .ColumnHeader.Cells(0, ii).Text & "には1以上を入力して下さい。"
                                            Exit Function
                                        ElseIf stSt < 0 AndAlso Math.Abs(stSt) <= Math.Abs(varNodeMesh(pnum - 1)) Then
                                            Call SprTopLeftActive(SprObj, row, ii)
                                            SprGetLocalId = .ColumnHeader.Cells(0, ii).Text & "には" & .ColumnHeader.Cells(0, ii - 1).Text & "より大きい値を入力して下さい。"
                                            Exit Function
                                        End If

                                        ' This step turns the entry into a lookup range. A
                                        ' positive value checks only itself. A negative value
                                        ' checks from one past the previous entry up to its
                                        ' magnitude, so 10 followed by -15 first checks 10..10 and
                                        ' then 11..15, and each ID is checked once.
                                        If 0 < stSt Then
                                            endPo = Math.Abs(stSt)
                                            endSt = endPo
                                        Else
                                            If pnum <> 0 Then
                                                endPo = Math.Abs(varNodeMesh(pnum - 1)) + 1
                                            Else
                                                endPo = Math.Abs(varNodeMesh(pnum))
                                            End If
                                            endSt = Math.Abs(stSt)
                                        End If

                                        proce = False
                                        ' The target table is picked by the text in column 0 of
                                        ' the row, not by the TYPE value. Each ID in the range
                                        ' that exists gets cp set to the input CID and cd set to
                                        ' the output CID, and IDs in the range with no entry are
                                        ' skipped. The row fails only if none in the range exist.
                                        ' CU, SU, SO and ID all resolve through the same Gm table
                                        ' and differ only in the label used in the message.
                                        Select Case .Cells(row, 0).Text
                                            Case "PO"
                                                For i = endPo To endSt
                                                    If MdMain.InIdx(i).Po <> 0 Then
                                                        proce = True
                                                        MdMain.Po(MdMain.InIdx(i).Po).cp = MdMain.Ln(MdMain.num.LocalId).defCsys
                                                        MdMain.Po(MdMain.InIdx(i).Po).cd = MdMain.Ln(MdMain.num.LocalId).outCsys
                                                    End If
                                                Next
                                                If proce = False Then stPo = "ポイントID:"
                                            Case "CU"
                                                For i = endPo To endSt
                                                    If MdMain.InIdx(i).Gm <> 0 Then
                                                        proce = True
                                                        MdMain.Gm(MdMain.InIdx(i).Gm).cp = MdMain.Ln(MdMain.num.LocalId).defCsys
                                                        MdMain.Gm(MdMain.InIdx(i).Gm).cd = MdMain.Ln(MdMain.num.LocalId).outCsys
                                                    End If
                                                Next
                                                If proce = False Then stPo = "ライン、カーブ又はサークルID:"
                                            Case "SU"
                                                For i = endPo To endSt
                                                    If MdMain.InIdx(i).Gm <> 0 Then
                                                        proce = True
                                                        MdMain.Gm(MdMain.InIdx(i).Gm).cp = MdMain.Ln(MdMain.num.LocalId).defCsys
                                                        MdMain.Gm(MdMain.InIdx(i).Gm).cd = MdMain.Ln(MdMain.num.LocalId).outCsys
                                                    End If
                                                Next
                                                If proce = False Then stPo = "サーフェイスID:"
                                            Case "SO"
                                                For i = endPo To endSt
                                                    If MdMain.InIdx(i).Gm <> 0 Then
                                                        proce = True
                                                        MdMain.Gm(MdMain.InIdx(i).Gm).cp = MdMain.Ln(MdMain.num.LocalId).defCsys
                                                        MdMain.Gm(MdMain.InIdx(i).Gm).cd = MdMain.Ln(MdMain.num.LocalId).outCsys
                                                    End If
                                                Next
                                                If proce = False Then stPo = "ソリッドID:"
                                            Case "ID"
                                                For i = endPo To endSt
                                                    If MdMain.InIdx(i).Gm <> 0 Then
                                                        proce = True
                                                        MdMain.Gm(MdMain.InIdx(i).Gm).cp = MdMain.Ln(MdMain.num.LocalId).defCsys
                                                        MdMain.Gm(MdMain.InIdx(i).Gm).cd = MdMain.Ln(MdMain.num.LocalId).outCsys
                                                    End If
                                                Next
                                                If proce = False Then stPo = "ID設定ID:"
                                            Case "MA"
                                                For i = endPo To endSt
                                                    If MdMain.InIdx(i).Ms <> 0 Then
                                                        proce = True
                                                        MdMain.Ms(MdMain.InIdx(i).Ms).cp = MdMain.Ln(MdMain.num.LocalId).defCsys
                                                        MdMain.Ms(MdMain.InIdx(i).Ms).cd = MdMain.Ln(MdMain.num.LocalId).outCsys
                                                    End If
                                                Next
                                                If proce = False Then stPo = "節点質量ID:"
                                            Case "RI"
                                                For i = endPo To endSt
                                                    If MdMain.InIdx(i).Rb <> 0 Then
                                                        proce = True
                                                        MdMain.Rb(MdMain.InIdx(i).Rb).cp = MdMain.Ln(MdMain.num.LocalId).defCsys
                                                        MdMain.Rb(MdMain.InIdx(i).Rb).cd = MdMain.Ln(MdMain.num.LocalId).outCsys
                                                    End If
                                                Next
                                                If proce = False Then stPo = "剛体要素ID:"
                                            Case "MP"
                                                For i = endPo To endSt
                                                    If MdMain.InIdx(i).Mp <> 0 Then
                                                        proce = True
                                                        MdMain.Mp(MdMain.InIdx(i).Mp).cp = MdMain.Ln(MdMain.num.LocalId).defCsys
                                                        MdMain.Mp(MdMain.InIdx(i).Mp).cd = MdMain.Ln(MdMain.num.LocalId).outCsys
                                                    End If
                                                Next
                                                If proce = False Then stPo = "多点拘束ID:"
                                            Case "BC"
                                                For i = endPo To endSt
                                                    If MdMain.InIdx(i).Bc <> 0 Then
                                                        proce = True
                                                        MdMain.Bc(MdMain.InIdx(i).Bc).cp = MdMain.Ln(MdMain.num.LocalId).defCsys
                                                        MdMain.Bc(MdMain.InIdx(i).Bc).cd = MdMain.Ln(MdMain.num.LocalId).outCsys
                                                    End If
                                                Next
                                                If proce = False Then stPo = "拘束条件ID:"
                                            Case "ST"
                                                For i = endPo To endSt
                                                    If MdMain.InIdx(i).Lo <> 0 Then
                                                        proce = True
                                                        MdMain.Lo(MdMain.InIdx(i).Lo).cp = MdMain.Ln(MdMain.num.LocalId).defCsys
                                                        MdMain.Lo(MdMain.InIdx(i).Lo).cd = MdMain.Ln(MdMain.num.LocalId).outCsys
                                                    End If
                                                Next
                                                If proce = False Then stPo = "静解析ID:"
                                        End Select

                                        ' The message is produced when nothing in the range
                                        ' matched, including when the column 0 text fits no case.
                                        ' A single ID gives "label + ID + は存在しません。", and a range
                                        ' such as 11 to 15 gives "label11～15にIDは存在しません。".
                                        If proce = False Then
                                            Call SprTopLeftActive(SprObj, row, ii)
                                            If endPo = endSt Then
                                                SprGetLocalId = stPo & endPo.ToString & "は存在しません。"
                                            Else
                                                SprGetLocalId = stPo & endPo.ToString & "～" & endSt.ToString & "にIDは存在しません。"
                                            End If
                                            Exit Function
                                        End If

                                        ' The entry is appended only after it has passed every
                                        ' check, so pnum - 1 in the range tests above always
                                        ' points at the last accepted entry of this row.
                                        ReDim Preserve varNodeMesh(pnum)
                                        varNodeMesh(pnum) = stSt
                                        pnum += 1
                                    End If

                            End Select
                        Else

                            ' Blank cells from the second row onward copy TYPE, both CIDs and the
                            ' plane coordinate from the row above, so a run of rows can share
                            ' settings given once. ID is the exception and is always required. In
                            ' the first row blank cells are left as they are, since its first four
                            ' columns were already required.
                            If MdMain.num.LocalId <> 1 Then
                                Select Case .ColumnHeader.Cells(0, ii).Text
                                    Case "TYPE"
                                        MdMain.Ln(MdMain.num.LocalId).iType = MdMain.Ln(MdMain.num.LocalId - 1).iType
                                        ' The axis is inherited only when the inherited type is negative.
                                        If MdMain.Ln(MdMain.num.LocalId).iType < 0 Then
                                            MdMain.Ln(MdMain.num.LocalId).axis = MdMain.Ln(MdMain.num.LocalId - 1).axis
                                        End If
                                    Case "ID"
                                        Call SprTopLeftActive(SprObj, row, ii)
                                        SprGetLocalId = .ColumnHeader.Cells(0, ii).Text & "は必ず入力して下さい。"
                                        Exit Function
                                    Case "入力CID"
                                        MdMain.Ln(MdMain.num.LocalId).defCsys = MdMain.Ln(MdMain.num.LocalId - 1).defCsys
                                    Case "出力CID"
                                        MdMain.Ln(MdMain.num.LocalId).outCsys = MdMain.Ln(MdMain.num.LocalId - 1).outCsys
                                    Case "面座標値"
                                        MdMain.Ln(MdMain.num.LocalId).coord = MdMain.Ln(MdMain.num.LocalId - 1).coord
                                End Select
                            End If
                        End If
                    Next
                    ' After all columns are read, TYPE 1 stores its three coordinate lists. TYPE 2
                    ' to 15 must have produced at least one ID entry, and the error then points at
                    ' column 5, where the list starts. Any other type stores neither kind of list.
                    If MdMain.Ln(MdMain.num.LocalId).iType = 1 Then
                        MdMain.Ln(MdMain.num.LocalId).x = varNodeX
                        MdMain.Ln(MdMain.num.LocalId).y = varNodeY
                        MdMain.Ln(MdMain.num.LocalId).z = varNodeZ
                    ElseIf MdMain.Ln(MdMain.num.LocalId).iType >= 2 AndAlso MdMain.Ln(MdMain.num.LocalId).iType <= 15 AndAlso pnum = 0 Then
                        Call SprTopLeftActive(SprObj, row, 5)
                        SprGetLocalId = "IDは最低1つは入力して下さい。"
                        Exit Function
                    ElseIf MdMain.Ln(MdMain.num.LocalId).iType >= 2 AndAlso MdMain.Ln(MdMain.num.LocalId).iType <= 15 AndAlso pnum <> 0 Then
                        MdMain.Ln(MdMain.num.LocalId).p = varNodeMesh
                    End If
                Next
            End With

            ' Reached only when the row loop ends, at the first empty row or after the last row.
            ' The empty result tells the caller that the whole sheet was accepted.
            SprGetLocalId = ""

        Catch ex As Exception
            ' Any runtime error while reading is turned into a message that names the sheet and
            ' adds the exception text and stack trace on separate lines, so the caller handles it
            ' like a validation message.
            SprGetLocalId = "｢座標系設定｣シートの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
