' Fills several spreadsheet sheets, one per kind of model record, from global record arrays. Each
' function walks the InIdx order table and writes one row for each non-zero index it finds. Every
' function selects its sheet by name through MdSprInit.GetSheetIndex, clears that sheet's data
' model, and then appends rows from row 0 downward. Every function except the layer one also
' remembers the array index of the previously written record; unless the matching vFlag switch is
' set, a field equal to that record's value is left blank, so only changes show. Each function
' returns an empty string on success, or a message text on failure, and never rethrows.
Option Strict Off
Option Explicit On

Imports FarPoint.Win
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports FarPoint.Win.Spread.CellType

Partial Module MdSprSet

#Region "ソリッドオートメッシュの表示"
    ''' <summary>
    ''' Writes only Sop records whose iType is 0, so rows stay contiguous even when other types sit
    ''' between them in InIdx. Columns 0 to 2 hold iType, id and idf. Columns 3 to 11 are blanked
    ''' when equal to the previous written row, unless vFlag.SolidAutoMesh is set.
    ''' </summary>
    Public Function SprSetSolidAutoMesh(ByVal SprObj As Object) As String
        ' Holds the Sop index of the previous written row. Its default of 0 means no row has been
        ' written yet, which is why the tests below write every column on the first row.
        Dim iSopF As Integer
        Try
            SprSetSolidAutoMesh = ""

            Dim State As String
            State = ""

            Dim iSopCnt As Integer
            ' Starts at -1 so the first increment lands on row 0.
            iSopCnt = -1

            Dim iSopIdx As Integer

            With SprObj
                ' The sheet must be made active first, because every later call goes through
                ' ActiveSheet.
                .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "ソリッドオートメッシュ")

                Dim cModel As FarPoint.Win.Spread.Model.DefaultSheetDataModel
                cModel = .ActiveSheet.Models.Data
                ' Clears the whole sheet extent, so rows from an earlier, longer fill do not
                ' survive below the new data.
                cModel.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)

                ' InIdx(i) maps display position i to an index into each record array; 0 means
                ' there is no record of that kind at that position.
                For i As Integer = 1 To MAX_INDEX
                    iSopIdx = InIdx(i).Sop
                    If iSopIdx = 0 Then
                        GoTo Continue_For
                    End If

                    With Sop(iSopIdx)
                        ' Skipped records consume no row number.
                        If .iType <> 0 Then
                            GoTo Continue_For
                        End If

                        iSopCnt = iSopCnt + 1
                        cModel.SetValue(iSopCnt, 0, .iType)
                        cModel.SetValue(iSopCnt, 1, .id)
                        cModel.SetValue(iSopCnt, 2, .idf)

                        ' idl and inc are shown only when idf is non-zero; otherwise columns 3 and
                        ' 4 stay empty for this row.
                        If .idf <> 0 Then
                            ' Example: the previous row had idl 4 and this row also has 4; with
                            ' vFlag.SolidAutoMesh off, column 3 stays blank. A value of 5 would be
                            ' written.
                            If vFlag.SolidAutoMesh Or iSopF = 0 Then
                                cModel.SetValue(iSopCnt, 3, .idl)
                            ElseIf .idl <> Sop(iSopF).idl Then
                                cModel.SetValue(iSopCnt, 3, .idl)
                            End If

                            If vFlag.SolidAutoMesh Or iSopF = 0 Then
                                cModel.SetValue(iSopCnt, 4, .inc)
                            ElseIf .inc <> Sop(iSopF).inc Then
                                cModel.SetValue(iSopCnt, 4, .inc)
                            End If
                        End If

                        ' Because of the iType filter above, only Case 0 can be reached here.
                        Select Case .iType
                            Case 0
                                If vFlag.SolidAutoMesh Or iSopF = 0 Then
                                    cModel.SetValue(iSopCnt, 5, .elemshape)
                                ElseIf .elemshape <> Sop(iSopF).elemshape Then
                                    cModel.SetValue(iSopCnt, 5, .elemshape)
                                End If

                                If vFlag.SolidAutoMesh Or iSopF = 0 Then
                                    cModel.SetValue(iSopCnt, 6, .surfacemeshonly)
                                ElseIf .surfacemeshonly <> Sop(iSopF).surfacemeshonly Then
                                    cModel.SetValue(iSopCnt, 6, .surfacemeshonly)
                                End If

                                If vFlag.SolidAutoMesh Or iSopF = 0 Then
                                    cModel.SetValue(iSopCnt, 7, .tetgrowth)
                                ElseIf .tetgrowth <> Sop(iSopF).tetgrowth Then
                                    cModel.SetValue(iSopCnt, 7, .tetgrowth)
                                End If

                                If vFlag.SolidAutoMesh Or iSopF = 0 Then
                                    cModel.SetValue(iSopCnt, 8, .checksurfelem)
                                ElseIf .checksurfelem <> Sop(iSopF).checksurfelem Then
                                    cModel.SetValue(iSopCnt, 8, .checksurfelem)
                                End If

                                If vFlag.SolidAutoMesh Or iSopF = 0 Then
                                    cModel.SetValue(iSopCnt, 9, .deleteSurfElem)
                                ElseIf .deleteSurfElem <> Sop(iSopF).deleteSurfElem Then
                                    cModel.SetValue(iSopCnt, 9, .deleteSurfElem)
                                End If

                                If vFlag.SolidAutoMesh Or iSopF = 0 Then
                                    cModel.SetValue(iSopCnt, 10, .midsidegeom)
                                ElseIf .midsidegeom <> Sop(iSopF).midsidegeom Then
                                    cModel.SetValue(iSopCnt, 10, .midsidegeom)
                                End If

                                If vFlag.SolidAutoMesh Or iSopF = 0 Then
                                    cModel.SetValue(iSopCnt, 11, .midsideangle)
                                ElseIf .midsideangle <> Sop(iSopF).midsideangle Then
                                    cModel.SetValue(iSopCnt, 11, .midsideangle)
                                End If
                        End Select

                        If State.Length <> 0 Then
                            SprSetSolidAutoMesh = State
                            Exit Function
                        End If

                        ' Updated only after a row is written, so each comparison is against the
                        ' row directly above.
                        iSopF = iSopIdx
                    End With
Continue_For:
                Next i
            End With
        Catch ex As Exception
            ' Any exception ends the fill and becomes the return value; rows already written stay
            ' on the sheet.
            SprSetSolidAutoMesh = "｢ソリッドオートメッシュ｣シートの表示中に予期しないエラーが発生しました。" & vbLf &
                ex.Message & vbLf &
                ex.StackTrace
        End Try
    End Function
#End Region

#Region "座標系データの表示"
    ''' <summary>
    ''' Lists every Cs record in InIdx order. Column 0 is left empty, id goes in column 1, and Title
    ''' through rotz go in columns 2 to 9. Those fields are blanked when equal to the previous row,
    ''' unless vFlag.CoordSys is set.
    ''' </summary>
    Public Function SprSetCoordSys(ByVal SprObj As Object) As String
        ' Cs index of the previous written row, used as the comparison record.
        Dim CsysF As Integer
        Try
            SprSetCoordSys = ""

            Dim CsysCnt As Integer
            CsysCnt = -1

            Dim CsysIdx As Integer

            With SprObj
                .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "座標系")

                Dim cModel As FarPoint.Win.Spread.Model.DefaultSheetDataModel

                cModel = .ActiveSheet.Models.Data
                cModel.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)

                For i As Integer = 1 To MAX_INDEX
                    CsysIdx = InIdx(i).Cs
                    If CsysIdx = 0 Then
                        GoTo Continue_For
                    End If

                    With Cs(CsysIdx)
                        CsysCnt = CsysCnt + 1
                        cModel.SetValue(CsysCnt, 1, .id)

                        ' The first row is detected by row number rather than by CsysF, so it is
                        ' always written in full.
                        If vFlag.CoordSys Or CsysCnt = 0 Then
                            cModel.SetValue(CsysCnt, 2, .Title)
                        ElseIf .Title <> Cs(CsysF).Title Then
                            cModel.SetValue(CsysCnt, 2, .Title)
                        End If

                        If vFlag.CoordSys Or CsysCnt = 0 Then
                            cModel.SetValue(CsysCnt, 3, .type)
                        ElseIf .type <> Cs(CsysF).type Then
                            cModel.SetValue(CsysCnt, 3, .type)
                        End If

                        If vFlag.CoordSys Or CsysCnt = 0 Then
                            cModel.SetValue(CsysCnt, 4, .x)
                        ElseIf .x <> Cs(CsysF).x Then
                            cModel.SetValue(CsysCnt, 4, .x)
                        End If

                        If vFlag.CoordSys Or CsysCnt = 0 Then
                            cModel.SetValue(CsysCnt, 5, .y)
                        ElseIf .y <> Cs(CsysF).y Then
                            cModel.SetValue(CsysCnt, 5, .y)
                        End If

                        If vFlag.CoordSys Or CsysCnt = 0 Then
                            cModel.SetValue(CsysCnt, 6, .z)
                        ElseIf .z <> Cs(CsysF).z Then
                            cModel.SetValue(CsysCnt, 6, .z)
                        End If

                        If vFlag.CoordSys Or CsysCnt = 0 Then
                            cModel.SetValue(CsysCnt, 7, .rotx)
                        ElseIf .rotx <> Cs(CsysF).rotx Then
                            cModel.SetValue(CsysCnt, 7, .rotx)
                        End If

                        If vFlag.CoordSys Or CsysCnt = 0 Then
                            cModel.SetValue(CsysCnt, 8, .roty)
                        ElseIf .roty <> Cs(CsysF).roty Then
                            cModel.SetValue(CsysCnt, 8, .roty)
                        End If

                        If vFlag.CoordSys Or CsysCnt = 0 Then
                            cModel.SetValue(CsysCnt, 9, .rotz)
                        ElseIf .rotz <> Cs(CsysF).rotz Then
                            cModel.SetValue(CsysCnt, 9, .rotz)
                        End If

                        ' Set after all columns are written, so the next row compares against this
                        ' one.
                        CsysF = CsysIdx
                    End With
Continue_For:
                Next i
            End With

        Catch ex As Exception
            SprSetCoordSys = "｢座標系｣シートの表示中に予期しないエラーが発生しました。" & vbLf &
                ex.Message & vbLf &
                ex.StackTrace
        End Try
    End Function
#End Region

#Region "ローカルID定義の表示"
    ''' <summary>
    ''' Lists every Ln record on its sheet. The column layout from column 4 onward depends on iType:
    ''' negative types use one coord column, type 1 uses x/y/z triples, and types 2 to 15 use a row
    ''' of integer parameters. Row-level fields are blanked against the previous row of any type.
    ''' Point coordinates are blanked against the previous type-1 row.
    ''' </summary>
    Public Function SprSetLocalId(ByVal SprObj As Object) As String
        ' LclF is the previous written Ln of any type and is used for defCsys and outCsys.
        Dim LclF As Integer
        ' LF is the previous type-1 Ln, so point coordinates are compared across type-1 rows even
        ' when other types sit between them.
        Dim LF As Integer
        Try
            SprSetLocalId = ""

            Dim State As String
            State = ""

            Dim ltNum As NumberCellType
            ' ltNum shows whole numbers (0 decimal places) for parameter rows. ltGen uses a format
            ' with one fixed and up to five optional decimals, so 2 shows as 2.0 and 1.2345678 as
            ' 1.234568.
            ltNum = New NumberCellType
            Dim ltGen As GeneralCellType
            ltGen = New GeneralCellType

            ltNum.DecimalPlaces = 0
            ltGen.FormatString = "0.0#####"

            Dim LclCnt As Integer
            LclCnt = -1
            Dim LclIdx As Integer
            Dim LdpFlag As Boolean

            With SprObj
                .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "座標系設定")

                Dim cModel As FarPoint.Win.Spread.Model.DefaultSheetDataModel
                cModel = .ActiveSheet.Models.Data
                cModel.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)

                For i As Integer = 1 To MAX_INDEX
                    LclIdx = InIdx(i).Ln
                    If LclIdx = 0 Then
                        GoTo Continue_For
                    End If

                    With Ln(LclIdx)
                        ' Only Ln(1) passes True to StartDataFlag. Together with vFlag.LocalId,
                        ' the result decides whether this row's point coordinates are written
                        ' without blanking.
                        If LclIdx = 1 Then
                            LdpFlag = StartDataFlag(True, .iType)
                        Else
                            LdpFlag = StartDataFlag(False, .iType)
                        End If

                        LclCnt = LclCnt + 1
                        cModel.SetValue(LclCnt, 0, .iType)
                        ' Formatting runs after column 0 holds the row's iType and before the
                        ' other values are set. A non-empty result stops the whole fill and is
                        ' returned, leaving later rows unwritten.
                        State = SprFormatLocalId(SprObj, LclCnt)
                        If State.Length <> 0 Then
                            SprSetLocalId = State
                            Exit Function
                        End If

                        cModel.SetValue(LclCnt, 1, .id)

                        If vFlag.LocalId Or LclCnt = 0 Then
                            cModel.SetValue(LclCnt, 2, .defCsys)
                        ElseIf .defCsys <> Ln(LclF).defCsys Then
                            cModel.SetValue(LclCnt, 2, .defCsys)
                        End If

                        If vFlag.LocalId Or LclCnt = 0 Then
                            cModel.SetValue(LclCnt, 3, .outCsys)
                        ElseIf .outCsys <> Ln(LclF).outCsys Then
                            cModel.SetValue(LclCnt, 3, .outCsys)
                        End If

                        Select Case .iType
                            ' Negative types carry a single coord value in column 4 and nothing
                            ' from column 5 on.
                            Case -1, -2, -3
                                cModel.SetValue(LclCnt, 4, .coord)
                            Case 1
                                ' Cell types are set per row, because rows of different types
                                ' share the same columns 5 and up.
                                For j As Integer = 5 To SprObj.ActiveSheet.ColumnCount - 1
                                    SprObj.ActiveSheet.Cells(LclCnt, j).CellType = ltGen
                                Next j
                                ' Point j occupies three columns starting at 5 + 3j; for example,
                                ' j = 2 fills columns 11, 12 and 13.
                                For j As Integer = 0 To Ln(LclIdx).x.Length - 1
                                    If vFlag.LocalId Or LdpFlag Then
                                        cModel.SetValue(LclCnt, 5 + j * 3, .x(j))
                                    ElseIf .x(j) <> Ln(LF).x(j) Then
                                        cModel.SetValue(LclCnt, 5 + j * 3, .x(j))
                                    End If
                                    If vFlag.LocalId Or LdpFlag Then
                                        cModel.SetValue(LclCnt, 6 + j * 3, .y(j))
                                    ElseIf .y(j) <> Ln(LF).y(j) Then
                                        cModel.SetValue(LclCnt, 6 + j * 3, .y(j))
                                    End If
                                    If vFlag.LocalId Or LdpFlag Then
                                        cModel.SetValue(LclCnt, 7 + j * 3, .z(j))
                                    ElseIf .z(j) <> Ln(LF).z(j) Then
                                        cModel.SetValue(LclCnt, 7 + j * 3, .z(j))
                                    End If
                                Next j
                                ' LF moves only on type-1 rows; LclF below moves on every row.
                                LF = LclIdx
                            ' Types 2 to 15 put p(j) in column 5 + j, always in full with no
                            ' blanking.
                            Case 2 To 15
                                For j As Integer = 5 To SprObj.ActiveSheet.ColumnCount - 1
                                    SprObj.ActiveSheet.Cells(LclCnt, j).CellType = ltNum
                                Next j
                                For j As Integer = 0 To Ln(LclIdx).p.Length - 1
                                    cModel.SetValue(LclCnt, 5 + j, .p(j))
                                Next j
                        End Select
                        LclF = LclIdx
                    End With
Continue_For:
                Next i
            End With
        Catch ex As Exception
            SprSetLocalId = "｢座標系設定｣シートの表示中に予期しないエラーが発生しました。" & vbLf &
                ex.Message & vbLf &
                ex.StackTrace
        End Try
    End Function
#End Region

#Region "ワークプレーンID定義の表示"
    ''' <summary>
    ''' Lists every Ws record. Columns 0 and 1 hold iType and id, and column 2 holds type except for
    ''' iType 2. Point coordinates start at column 3: iType -3 to 0 carry one point and iType 1
    ''' carries three. Each group is blanked only against the previous record of the same group.
    ''' </summary>
    Public Function SprSetWorkSys(ByVal SprObj As Object) As String
        ' WF is the previous record of a point type (-3 to 1), used for the column 2 comparison.
        Dim WF As Integer
        ' WpF is the previous record with iType -3 to 0.
        Dim WpF As Integer
        ' WpF1 is the previous record with iType 1.
        Dim WpF1 As Integer
        Try
            SprSetWorkSys = ""

            Dim State As String
            State = ""

            Dim WorkCnt As Integer
            WorkCnt = -1
            Dim WorkIdx As Integer
            Dim WpIdx As Integer
            Dim WdpFlag As Boolean

            With SprObj
                .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "ワークプレーン")

                Dim cModel As FarPoint.Win.Spread.Model.DefaultSheetDataModel
                cModel = .ActiveSheet.Models.Data
                cModel.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)

                For i As Integer = 1 To MAX_INDEX
                    WorkIdx = InIdx(i).Ws
                    If WorkIdx = 0 Then
                        GoTo Continue_For
                    End If

                    With Ws(WorkIdx)
                        If WorkIdx = 1 Then
                            WdpFlag = StartDataFlag(True, .iType)
                        Else
                            WdpFlag = StartDataFlag(False, .iType)
                        End If
                        WorkCnt = WorkCnt + 1
                        cModel.SetValue(WorkCnt, 0, .iType)
                        cModel.SetValue(WorkCnt, 1, .id)
                        ' iType 2 rows leave column 2 empty.
                        If .iType <> 2 Then
                            If vFlag.WorkSys Or WdpFlag Then
                                cModel.SetValue(WorkCnt, 2, .type)
                            ElseIf .type <> Ws(WF).type Then
                                cModel.SetValue(WorkCnt, 2, .type)
                            End If
                        End If

                        ' Formatting runs after columns 0 to 2 are set. A non-empty result stops
                        ' the fill and is returned.
                        State = SprFormatWorkSys(SprObj, WorkCnt)
                        If State.Length <> 0 Then
                            SprSetWorkSys = State
                            Exit Function
                        End If

                        Select Case .iType
                            ' X_Cnt is the last point index: 0 for a single point, 2 for three
                            ' points.
                            Case -3 To 0, 1
                                Dim X_Cnt As Integer
                                X_Cnt = 0
                                If .iType = 1 Then
                                    X_Cnt = 2
                                    ' The comparison index is taken before the group tracker is
                                    ' moved to the current record, so it refers to the earlier
                                    ' record of the same group.
                                    WpIdx = WpF1
                                    WpF1 = WorkIdx
                                Else
                                    WpIdx = WpF
                                    WpF = WorkIdx
                                End If
                                For j As Integer = 0 To X_Cnt
                                    If vFlag.WorkSys Or WdpFlag Then
                                        ' Point j fills columns 3 + 3j to 5 + 3j; for example,
                                        ' iType 1 with j = 1 fills columns 6, 7 and 8.
                                        cModel.SetValue(WorkCnt, 3 + j * 3, .x(j))
                                    ElseIf .x(j) <> Ws(WpIdx).x(j) Then
                                        cModel.SetValue(WorkCnt, 3 + j * 3, .x(j))
                                    End If
                                    If vFlag.WorkSys Or WdpFlag Then
                                        cModel.SetValue(WorkCnt, 4 + j * 3, .y(j))
                                    ElseIf .y(j) <> Ws(WpIdx).y(j) Then
                                        cModel.SetValue(WorkCnt, 4 + j * 3, .y(j))
                                    End If
                                    If vFlag.WorkSys Or WdpFlag Then
                                        cModel.SetValue(WorkCnt, 5 + j * 3, .z(j))
                                    ElseIf .z(j) <> Ws(WpIdx).z(j) Then
                                        cModel.SetValue(WorkCnt, 5 + j * 3, .z(j))
                                    End If
                                Next j
                                ' Only point types update WF, so an iType 2 row never becomes the
                                ' reference for column 2.
                                WF = WorkIdx
                            ' iType 2 writes p(0) to p(2) into columns 3 to 5 in full.
                            Case 2
                                For j As Integer = 0 To 2
                                    cModel.SetValue(WorkCnt, 3 + j, .p(j))
                                Next j
                        End Select

                    End With
Continue_For:
                Next i
            End With

        Catch ex As Exception
            SprSetWorkSys = "｢ワークプレーン｣シートの表示中に予期しないエラーが発生しました。" & vbLf &
                ex.Message & vbLf &
                ex.StackTrace
        End Try
    End Function
#End Region

#Region "ワークプレーン定義の表示"
    ''' <summary>
    ''' Lists every Wp record. Columns 0 and 1 hold iType and id, wid goes in column 2 (blanked
    ''' against the previous row unless vFlag.WorkId is set), and every element of c follows from
    ''' column 3.
    ''' </summary>
    Public Function SprSetWorkId(ByVal SprObj As Object) As String
        Dim WpF As Integer
        Try
            SprSetWorkId = ""

            Dim WorkCnt As Integer
            WorkCnt = -1
            Dim WorkIdx As Integer

            With SprObj
                .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "ワークプレーン設定")

                Dim cModel As FarPoint.Win.Spread.Model.DefaultSheetDataModel
                cModel = .ActiveSheet.Models.Data
                cModel.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)

                For i As Integer = 1 To MAX_INDEX
                    WorkIdx = InIdx(i).Wp
                    If WorkIdx = 0 Then
                        GoTo Continue_For
                    End If

                    With Wp(WorkIdx)
                        WorkCnt = WorkCnt + 1
                        cModel.SetValue(WorkCnt, 0, .iType)
                        cModel.SetValue(WorkCnt, 1, .id)

                        ' Row 0 is detected by row number, so it always shows wid.
                        If vFlag.WorkId Or WorkCnt = 0 Then
                            cModel.SetValue(WorkCnt, 2, .wid)
                        ElseIf .wid <> Wp(WpF).wid Then
                            cModel.SetValue(WorkCnt, 2, .wid)
                        End If

                        ' The number of columns used follows the length of each record's c array,
                        ' so rows may differ in width.
                        For j As Integer = 0 To .c.Length - 1
                            cModel.SetValue(WorkCnt, 3 + j, .c(j))
                        Next j
                        WpF = WorkIdx
                    End With
Continue_For:
                Next i
            End With

        Catch ex As Exception
            SprSetWorkId = "｢ワークプレーン設定｣シートの表示中に予期しないエラーが発生しました。" & vbLf &
                ex.Message & vbLf &
                ex.StackTrace
        End Try
    End Function
#End Region

#Region "レイヤの表示"
    ''' <summary>
    ''' Lists every Ls record with id in column 1 and Title in column 2. Every value is written in
    ''' full, with no vFlag switch and no previous-row comparison.
    ''' </summary>
    Public Function SprSetLayerSys(ByVal SprObj As Object) As String
        Try
            SprSetLayerSys = ""

            Dim LayCnt As Integer
            LayCnt = -1
            Dim LayIdx As Integer

            With SprObj
                .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "レイヤ")

                Dim cModel As FarPoint.Win.Spread.Model.DefaultSheetDataModel
                cModel = .ActiveSheet.Models.Data
                cModel.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)

                For i As Integer = 1 To MAX_INDEX
                    LayIdx = InIdx(i).Ls
                    If LayIdx = 0 Then
                        GoTo Continue_For
                    End If

                    With Ls(LayIdx)
                        LayCnt = LayCnt + 1
                        ' Column 0 is left empty in this sheet.
                        cModel.SetValue(LayCnt, 1, .id)
                        cModel.SetValue(LayCnt, 2, .Title)
                    End With
Continue_For:
                Next i
            End With
        Catch ex As Exception
            SprSetLayerSys = "｢レイヤ｣シートの表示中に予期しないエラーが発生しました。" & vbLf &
                ex.Message & vbLf &
                ex.StackTrace
        End Try
    End Function
#End Region


End Module
