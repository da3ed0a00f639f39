' Fills four sheets of a FarPoint Spread control from module-level data: eigenvalue analysis,
' dynamic analysis, view and options. Each routine finds its sheet by name through
' MdSprInit.GetSheetIndex, makes it active, clears its whole data model and then writes values
' cell by cell through DefaultSheetDataModel. The eigenvalue and dynamic routines walk InIdx from
' 1 to MAX_INDEX and emit a row only for nonzero entries. A value that repeats the previous
' emitted row is left blank unless the matching vFlag is set. The dynamic routine calls
' CbxCondNameSet to give column 7 a list of condition names read from the Excel table file, and
' every routine returns an empty string on success or a message otherwise.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType

Partial Module MdSprSet

    ''' <summary>
    ''' SPREADシートに固有値解析条件設定data代入(SprSet)
    ''' </summary>
    ''' <param name="SprObj">SPREADオブジェクト</param>
    Public Function SprSetMode(ByVal SprObj As Object) As String

        Try
            ' wr is the next sheet row and starts at -1 so the first increment writes row 0; k
            ' keeps the Eg index of the previous written row for the repeat check.
            Dim i As Integer, wr As Integer
            Dim j As Integer, k As Integer

            'sheet活性化 
            wr = -1
            With SprObj
                .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "固有値解析")
                Dim pDefine As FarPoint.Win.Spread.Model.DefaultSheetDataModel = CType(.ActiveSheet.Models.Data, FarPoint.Win.Spread.Model.DefaultSheetDataModel)
                pDefine.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)

                '固有値解析DATA代入
                For i = 1 To MAX_INDEX
                    ' A zero in InIdx(i).Eg means slot i has no eigenvalue record, and a nonzero
                    ' value is the index into Eg.
                    If InIdx(i).Eg <> 0 Then
                        j = InIdx(i).Eg
                        wr += 1

                        With Eg(j)
                            '対称データ行   
                            pDefine.SetValue(wr, 1, .id)
                            ' Example: if Eg(3) and then Eg(5) are written with FreqMax 10 each
                            ' and vFlag.Mode is False, the second row gets only its id and column
                            ' 2 stays blank. The wr = 0 test forces the first row, and OrElse
                            ' skips the Eg(k) comparison there.
                            If vFlag.Mode OrElse wr = 0 OrElse .FreqMax <> Eg(k).FreqMax Then
                                pDefine.SetValue(wr, 2, .FreqMax)
                            End If
                        End With
                        ' Updated only after a row is written, so the next emitted row is compared
                        ' with this one and not with a skipped slot.
                        k = j

                    End If
                Next i
            End With

            ' An empty string tells the caller the sheet was filled.
            Return ""

        Catch ex As Exception
            ' The exception is turned into a message with its detail and is not rethrown.
            Return "｢固有値解析｣シートの表示中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    ''' <summary>
    ''' SPREADシートに動解析条件設定data代入(SprSet)
    ''' </summary>
    ''' <param name="SprObj">SPREADオブジェクト</param>
    Public Function SprSetDload(ByVal SprObj As Object) As String

        Try
            Dim BfName As String = ""
            Dim i As Integer, wr As Integer = -1
            Dim j As Integer, k As Integer

            'sheet活性化 
            With SprObj
                .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "動解析")
                Dim pDefine As FarPoint.Win.Spread.Model.DefaultSheetDataModel = CType(.ActiveSheet.Models.Data, FarPoint.Win.Spread.Model.DefaultSheetDataModel)
                pDefine.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)

                '動解析DATA代入
                For i = 1 To MAX_INDEX
                    ' Same walk as the eigenvalue sheet, but nonzero InIdx(i).Dl values index Dl.
                    If InIdx(i).Dl <> 0 Then
                        j = InIdx(i).Dl
                        wr += 1

                        With Dl(j)
                            '対称データ行
                            pDefine.SetValue(wr, 1, .id)
                            ' Each of columns 2 to 7 uses the same rule: it is written when
                            ' vFlag.Dload is set, on the first row, or when the value differs from
                            ' the previous emitted Dl record.
                            If vFlag.Dload OrElse wr = 0 OrElse .sc1 <> Dl(k).sc1 Then
                                pDefine.SetValue(wr, 2, .sc1)
                            End If
                            If vFlag.Dload OrElse wr = 0 OrElse .sc2 <> Dl(k).sc2 Then
                                pDefine.SetValue(wr, 3, .sc2)
                            End If
                            If vFlag.Dload OrElse wr = 0 OrElse .tid <> Dl(k).tid Then
                                pDefine.SetValue(wr, 4, .tid)
                            End If
                            If vFlag.Dload OrElse wr = 0 OrElse .damp <> Dl(k).damp Then
                                pDefine.SetValue(wr, 5, .damp)
                            End If
                            If vFlag.Dload OrElse wr = 0 OrElse .Sheet <> Dl(k).Sheet Then
                                ' The sheet-name column is filled only when Main.FileTable has an
                                ' .xls or .xlsx extension, and the string comparison is exact.
                                If IO.Path.GetExtension(Main.FileTable) = ".xls" Or IO.Path.GetExtension(Main.FileTable) = ".xlsx" Then
                                    pDefine.SetValue(wr, 6, .Sheet)
                                    ' The cell text is read back after SetValue, and a blank sheet
                                    ' name skips building the condition list.
                                    If SprObj.ActiveSheet.Cells(wr, 6).Text.Trim.Length <> 0 Then
                                        BfName = CbxCondNameSet(SprObj, SprObj.ActiveSheet.Cells(wr, 6).Text.Trim, wr)
                                        ' A nonempty message from CbxCondNameSet ends the fill at
                                        ' once, so later rows stay empty.
                                        If BfName.Length <> 0 Then Return BfName
                                    End If
                                End If
                            End If
                            If vFlag.Dload OrElse wr = 0 OrElse .Cond <> Dl(k).Cond Then
                                pDefine.SetValue(wr, 7, .Cond)
                            End If
                        End With
                        k = j
                    End If
                Next i
            End With

            Return ""

        Catch ex As Exception
            Return "｢動解析｣シートの表示中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    ''' <summary>
    ''' SPREADシートに設定data代入(Value)
    ''' </summary>
    ''' <param name="SprObj">SPREADオブジェクト</param>
    ''' <param name="GetSheet">シート名</param>
    Public Function CbxCondNameSet(ByVal SprObj As Object, ByVal GetSheet As Object, ByVal Row As Object) As String

        Try
            '条件取得
            Dim BfName As String = ""
            Dim CondName(99) As String
            ' GetFileCondExcel fills CondName from the named sheet of the table file and returns a
            ' nonempty message when it fails, which is passed straight up.
            BfName = MdExcelTable.GetFileCondExcel(Main.FileTable, GetSheet, CondName)
            If BfName.Length <> 0 Then Return BfName

            With SprObj.ActiveSheet
                ' An empty slot 1 is taken to mean no condition names, and slot 0 is not read.
                If CondName(1).Length = 0 Then
                    'EXCELにシート名がない場合
                    Dim Tx As New FarPoint.Win.Spread.CellType.TextCellType()
                    ' The whole of column 7 becomes text cells, not just the given row.
                    .Columns(7).CellType = Tx

                Else
                    Dim Cnd(0) As String
                    Dim wk As Integer
                    ' Copies names from slots 1 to 99 into Cnd starting at 0 and stops at the
                    ' first empty slot; with slots 1 to 3 filled, Cnd ends with three trimmed
                    ' names.
                    For wk = 0 To 98
                        If CondName(wk + 1).Length = 0 Then Exit For
                        ' Grows Cnd by one element each pass while keeping the names already
                        ' copied.
                        ReDim Preserve Cnd(wk)
                        Cnd(wk) = CondName(wk + 1).Trim
                    Next wk

                    Dim cc As New ComboBoxCellType
                    cc.Items = Cnd
                    ' The combo box is set only on the given row, so each row can carry the list
                    ' from its own Excel sheet.
                    .Cells(Row, 7).CellType = cc

                End If

            End With

            Return ""

        Catch ex As Exception
            ' Unlike the sheet routines, this message carries no exception detail.
            Return "予期しないエラーが発生しました。"
        End Try

    End Function


    ''' <summary>
    ''' SPREADシートにビューdata代入(SprSet)
    ''' </summary>
    ''' <param name="SprObj">SPREADオブジェクト</param>
    Public Function SprSetView(ByVal SprObj As Object) As String

        Try
            Dim wr As Integer = -1
            Dim i As Integer

            'sheet活性化 
            With SprObj
                .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "ビュー")
                Dim pDefine As FarPoint.Win.Spread.Model.DefaultSheetDataModel = CType(.ActiveSheet.Models.Data, FarPoint.Win.Spread.Model.DefaultSheetDataModel)
                pDefine.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)

                'ビューDATA代入
                For i = 1 To num.View
                    With Vi(i)
                        wr += 1

                        pDefine.SetValue(wr, 1, .id)
                        pDefine.SetValue(wr, 2, .Title)
                        pDefine.SetValue(wr, 3, .iType)

                        ' 書式設定
                        SprFormatView(SprObj, wr)

                        ' Rotation angles are written only for type 0, and other types leave
                        ' columns 4 to 6 blank after SprFormatView has formatted the row.
                        If .iType = 0 Then
                            pDefine.SetValue(wr, 4, .RotaX)
                            pDefine.SetValue(wr, 5, .RotaY)
                            pDefine.SetValue(wr, 6, .RotaZ)
                        End If

                    End With
                Next i
            End With

            Return ""

        Catch ex As Exception
            Return "｢ビュー｣シートの表示中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

    ''' <summary>
    ''' SPREADシートにオプションdata代入
    ''' </summary>
    ''' <param name="SprObj">SPREADオブジェクト</param>
    Public Function SprSetOption(ByVal SprObj As Object) As String

        Try
            Dim nowIdx As Integer
            With SprObj
                ' The current sheet index is saved and restored at the end, so this routine leaves
                ' the caller's sheet active, unlike the other routines.
                nowIdx = .ActiveSheetIndex
                .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "オプション")
                Dim pDefine As FarPoint.Win.Spread.Model.DefaultSheetDataModel = CType(.ActiveSheet.Models.Data, FarPoint.Win.Spread.Model.DefaultSheetDataModel)
                pDefine.ClearData(0, 0, .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)
                With Opt
                    pDefine.SetValue(0, 0, .CommandName)
                    pDefine.SetValue(1, 0, .CommandPara)
                    pDefine.SetValue(2, 0, .ErDou)
                    pDefine.SetValue(3, 0, .ErDoa)
                    pDefine.SetValue(4, 0, .ErRbe)
                    pDefine.SetValue(5, 0, .ErMpc)
                    ' Row 6 shows the inverse of flagBarCalc as an integer, which in Visual Basic
                    ' is -1 for True and 0 for False.
                    If .flagBarCalc = False Then
                        pDefine.SetValue(6, 0, CInt(True))
                    Else
                        pDefine.SetValue(6, 0, CInt(False))
                    End If
                    pDefine.SetValue(7, 0, .iRoundA)
                    pDefine.SetValue(8, 0, .iRoundI)
                    pDefine.SetValue(9, 0, .iRoundO)
                    pDefine.SetValue(10, 0, .iRoundK)
                    '桁数定義の行なので、数値フォーマットを設定します。
                    Call MdSprChange.SprFormatOption(SprObj, 7)
                    ' Runs for rows 7 to 10, the same rows whose column 1 receives the decimal
                    ' counts just below.
                    Call MdSprChange.SprFormatOption(SprObj, 8)
                    Call MdSprChange.SprFormatOption(SprObj, 9)
                    Call MdSprChange.SprFormatOption(SprObj, 10)

                    '数値を代入します。
                    pDefine.SetValue(7, 1, .iDecA)
                    pDefine.SetValue(8, 1, .iDecI)
                    pDefine.SetValue(9, 1, .iDecO)
                    pDefine.SetValue(10, 1, .iDecK)
                    With FmtL
                        ' The FmtL width and decimal settings go in rows 11 to 15 of column 0,
                        ' under the rounding rows.
                        pDefine.SetValue(11, 0, .IntW)
                        pDefine.SetValue(12, 0, .DouW)
                        pDefine.SetValue(13, 0, .DouD)
                        pDefine.SetValue(14, 0, .ExpW)
                        pDefine.SetValue(15, 0, .ExpD)
                    End With
                End With
                .ActiveSheetIndex = nowIdx
            End With
            Return ""
        Catch ex As Exception
            Return "｢ビュー｣シートの表示中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
