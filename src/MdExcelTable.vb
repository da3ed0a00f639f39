' Reads Excel workbooks through the ACE OLE DB provider into program-wide data: x/y tables,
' condition-name header rows, two lists of steel section properties, a CSV copy of a sheet and a
' check for AN/CN rows. Most readers are layered. An outer function checks the file and sheet
' names through GetSheetName. A middle function opens the module-level connection. An inner
' function fills the module-level DataTable through the adapter and parses it. The inner functions
' depend on the middle ones having opened oleCon first; both layers release the table and adapter
' in Finally blocks, but only the middle layer closes the connection. Failures come back as a
' non-empty message string and success as an empty one, and caught exceptions are turned into
' messages. Option Strict Off lets cell values be assigned to numeric and string fields through
' late-bound conversion.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.OleDb
Imports System.IO

Module MdExcelTable
    ''' <summary>
    ''' Shared by each middle/inner pair of functions. The middle function creates and opens it, the
    ''' inner one queries through it, and the middle one's Finally closes, disposes and clears it.
    ''' The table readers all reuse these fields, so their calls must not overlap.
    ''' </summary>
    Dim oleCon As OleDb.OleDbConnection = Nothing
    ''' <summary>
    ''' Runs the SELECT against oleCon. It is disposed and set to Nothing in the Finally of both the
    ''' inner and the middle function, so the second disposal finds Nothing and skips.
    ''' </summary>
    Dim oleAdp As OleDb.OleDbDataAdapter = Nothing
    ''' <summary>
    ''' Holds the whole sheet as read with HDR=NO, so the sheet's first row is Rows(0) and header
    ''' rows are reached by position. It is cleared and released in the same Finally blocks as the
    ''' adapter.
    ''' </summary>
    Dim adoTbl As DataTable = Nothing


    ''' <summary>
    ''' GetSheet is ByRef so that a sheet chosen automatically for a blank name is written back to
    ''' the caller.
    ''' </summary>
    Public Function GetFileTableExcel(ByVal GetFile As String, ByRef GetSheet As String, ByRef GetCond As String) As String
        Try
            Dim SheetName() As String
            Dim StrRtn As String = ""

            If Not File.Exists(GetFile) Then
                GetFileTableExcel = "Excelファイル" & GetFile & "は存在しません。"
                Exit Function
            End If

            ' GetSheetName fills SheetName with the workbook's sheet names, with $ and quotes
            ' stripped, and returns a message for a missing file or an extension other than .xlsx.
            StrRtn = GetSheetName(GetFile, SheetName)
            If StrRtn.Length() <> 0 Then
                GetFileTableExcel = StrRtn
                Exit Function
            End If

            ' A blank sheet name is accepted only when there is one usable sheet: a single name,
            ' or a second entry that is empty. For example, sheets {"Data"} select "Data" and
            ' write it back through GetSheet, while {"A","B"} return the multiple-sheets message.
            If GetSheet.Trim().Length() = 0 Then
                If SheetName.Length() < 2 OrElse SheetName(1).Length() = 0 Then
                    GetSheet = SheetName(0)
                Else
                    GetFileTableExcel = "床応答曲線ファイル" & GetFile & "には複数のシートがあります。" & Chr(10) & "動解析データにシート名を入力して下さい。"
                    Exit Function
                End If
            Else
                ' Exact, case-sensitive search under the default Option Compare Binary. The
                ' not-found message is returned only when the last index is reached without a
                ' match, so a match at any earlier index leaves the loop with GetSheet unchanged.
                For i As Integer = 0 To SheetName.Length() - 1
                    If GetSheet = SheetName(i) Then
                        Exit For
                    Else
                        If i = SheetName.Length() - 1 Then
                            GetFileTableExcel = "床応答曲線ファイル" & GetFile & "にシート名" & GetSheet & "はありません。" & Chr(10) & "動解析データのシート名をチェックして下さい。"
                            Exit Function

                        End If
                    End If
                Next i
            End If

            ' Reached only once the sheet is known to exist. The result, empty on success, is
            ' passed straight back.
            StrRtn = GetFileTableExcel1(GetFile, GetSheet, GetCond)
            GetFileTableExcel = StrRtn
        Catch ex As Exception
            ' The message carries the exception text and stack trace, joined by Chr(10), so
            ' callers get a multi-line string.
            GetFileTableExcel = "予期しないエラーが発生しました。" + Chr(10) + ex.Message + Chr(10) + ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' Middle layer that opens the shared connection for GetFileTableExcel2. Its Finally tears down
    ''' the shared connection, adapter and table, including after an early return from the inner
    ''' call.
    ''' </summary>
    Public Function GetFileTableExcel1(ByVal GetFile As String, ByVal SheetName As String, ByVal CondName As String) As String
        Dim StrRtn As String = ""

        Try
            Try
                ' The blank connection is replaced only for .xls and .xlsx, and both get the same
                ' ACE 12.0 string. For any other extension the connection string stays empty, so
                ' Open throws and the open-failure message is returned. HDR=NO makes the first
                ' sheet row a data row, and IMEX=1 asks the driver to read mixed-type columns as
                ' text.
                oleCon = New OleDb.OleDbConnection()
                If Path.GetExtension(GetFile) = ".xls" Then
                    oleCon = New OleDb.OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0;Data source=" & GetFile & ";Extended properties=""Excel 12.0;HDR=NO;IMEX=1""")
                ElseIf Path.GetExtension(GetFile) = ".xlsx" Then
                    oleCon = New OleDb.OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0;Data source=" & GetFile & ";Extended properties=""Excel 12.0;HDR=NO;IMEX=1""")
                End If
                oleCon.Open()
            Catch ex As Exception
                GetFileTableExcel1 = "床応答曲線ファイル" & GetFile & "のオープンに失敗しました。"
                ' Exit Function here still runs the outer Finally, which closes and disposes the
                ' connection that failed to open.
                Exit Function
            End Try

            StrRtn = GetFileTableExcel2(SheetName, CondName)
            GetFileTableExcel1 = StrRtn

        Catch ex As Exception
            GetFileTableExcel1 = "予期しないエラーが発生しました。" + Chr(10) + ex.Message + Chr(10) + ex.StackTrace
        Finally
            ' GetFileTableExcel2 has usually released the table and adapter already, so these
            ' checks mostly find Nothing. The connection is the resource this Finally actually
            ' owns.
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then oleAdp.Dispose()
            oleAdp = Nothing
            If oleCon IsNot Nothing Then
                oleCon.Close()
                oleCon.Dispose()
            End If
            oleCon = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds one x/y table from the sheet and stores it at the next index of Ta after raising
    ''' num.Table. It requires oleCon to be open already. Layout: row 0 holds condition names across
    ''' the columns, rows 1 and 2 are skipped, and from row 3 onward column 0 supplies x and the
    ''' chosen column supplies y.
    ''' </summary>
    Public Function GetFileTableExcel2(ByVal SheetName As String, ByVal CondName As String) As String
        ' The provider exposes each worksheet as a table named with a trailing $, written in
        ' brackets so that names with spaces still parse.
        Dim SqlStr As String = "SELECT * FROM [" & SheetName & "$]"
        Try
            Dim adoRec As DataRow
            Dim x() As Double
            Dim y() As Double
            Try
                oleAdp = New OleDb.OleDbDataAdapter(SqlStr, oleCon)
                adoTbl = New DataTable()
                oleAdp.Fill(adoTbl)
            Catch ex As Exception
                GetFileTableExcel2 = "床応答曲線ファイルの" & SheetName & "シートのオープンに失敗しました。"
                Exit Function
            End Try

            ' CondIndex is the column that feeds y. iData counts the stored points and is also the
            ' next array index. iRec is the zero-based row index; it starts at -1 so the first
            ' increment gives 0.
            Dim CondIndex As Integer = 0
            Dim iData As Integer = 0
            Dim iRec As Integer = -1

            For Each adoRec In adoTbl.Rows
                iRec = iRec + 1
                If iRec = 0 Then
                    ' With no condition name the last column is used; for example, a five-column
                    ' sheet reads y from column 4.
                    If CondName.Length() = 0 Then
                        CondIndex = adoTbl.Columns.Count - 1

                    Else
                        For i As Integer = 0 To adoTbl.Columns.Count - 1
                            ' Null header cells are never matched. If no column has matched when
                            ' the last one is checked, the missing-condition message is returned
                            ' and no table is added.
                            If VarType(adoRec(i)) <> VariantType.Null AndAlso CondName = adoRec(i) Then
                                CondIndex = i
                                Exit For
                            Else
                                If i = adoTbl.Columns.Count - 1 Then
                                    GetFileTableExcel2 = "床応答曲線ファイルの" & SheetName & "シートに条件名" & CondName & "はありません。" + Chr(10) + "シートヘッダの条件名をチェックして下さい。"
                                    Exit Function
                                End If
                            End If
                        Next i
                    End If
                End If

                ' Data rows run until the first row whose column 0 is empty, so anything below a
                ' blank row is ignored.
                If iRec > 2 Then
                    If VarType(adoRec(0)) = VariantType.Null Then Exit For

                    ' Both arrays grow by one element per row, so after n data rows they hold
                    ' indexes 0 to n-1.
                    ReDim Preserve x(iData)
                    ReDim Preserve y(iData)

                    ' Column 0 is inverted into x. For example, 0.5 gives x = 2, and 0 gives the
                    ' fixed value 1000 instead of a division by zero.
                    If adoRec(0) = 0 Then
                        x(iData) = 1000
                    Else
                        x(iData) = 1 / adoRec(0)
                    End If
                    ' y is converted late-bound from the chosen cell; an empty or non-numeric cell
                    ' throws and ends in the generic error message with no table added.
                    y(iData) = adoRec(CondIndex)
                    iData = iData + 1
                End If
            Next
            ' The table is stored only after the whole sheet has been parsed. num.Table is raised
            ' before use, so it ends as the index of the new entry. With no data rows, nData is 0
            ' and x and y stay Nothing.
            num.Table = num.Table + 1
            Ta(num.Table).nData = iData
            Ta(num.Table).x = x
            Ta(num.Table).y = y
            GetFileTableExcel2 = ""

        Catch ex As Exception
            GetFileTableExcel2 = "予期しないエラーが発生しました。" + Chr(10) + ex.Message + Chr(10) + ex.StackTrace
        Finally
            ' Releases only the table and adapter; the connection is left to GetFileTableExcel1.
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then oleAdp.Dispose()
            oleAdp = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Unlike GetFileTableExcel, a blank sheet name is rejected here rather than chosen
    ''' automatically. The elements of GetCond receive the header row of the named sheet.
    ''' </summary>
    Public Function GetFileCondExcel(ByVal GetFile As String, ByRef GetSheet As String, ByRef GetCond() As String) As String
        Try
            Dim SheetName() As String
            Dim StrRtn As String = ""

            If GetSheet.Trim().Length() = 0 Then
                GetFileCondExcel = "床応答曲線ファイルのシート名が入力されていません。"
                Exit Function
            End If

            If Not File.Exists(GetFile) Then
                GetFileCondExcel = "Excelファイル" & GetFile & "は存在しません。"
                Exit Function
            End If

            StrRtn = GetSheetName(GetFile, SheetName)
            If StrRtn.Length() <> 0 Then
                GetFileCondExcel = StrRtn
                Exit Function
            End If

            ' Same exact-match search as in GetFileTableExcel: reaching the last index without a
            ' match returns the missing-sheet message.
            For i As Integer = 0 To SheetName.Length() - 1
                If GetSheet = SheetName(i) Then
                    Exit For
                Else
                    If i = SheetName.Length() - 1 Then
                        GetFileCondExcel = "床応答曲線ファイル" & GetFile & "にシート名" & GetSheet & "はありません。" & Chr(10) & "動解析データのシート名をチェックして下さい。"
                        Exit Function

                    End If
                End If
            Next i

            StrRtn = GetFileCondExcel1(GetFile, GetSheet, GetCond)
            GetFileCondExcel = StrRtn
        Catch ex As Exception
            GetFileCondExcel = "予期しないエラーが発生しました。" + Chr(10) + ex.Message + Chr(10) + ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' Same open, query and teardown structure as GetFileTableExcel1. The caller's array is handed
    ''' on and its elements are filled in place, since arrays are reference types.
    ''' </summary>
    Public Function GetFileCondExcel1(ByVal GetFile As String, ByVal SheetName As String, ByVal CondName() As String) As String
        Dim StrRtn As String = ""

        Try
            Try
                oleCon = New OleDb.OleDbConnection()
                If Path.GetExtension(GetFile) = ".xls" Then
                    oleCon = New OleDb.OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0;Data source=" & GetFile & ";Extended properties=""Excel 12.0;HDR=NO;IMEX=1""")
                ElseIf Path.GetExtension(GetFile) = ".xlsx" Then
                    oleCon = New OleDb.OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0;Data source=" & GetFile & ";Extended properties=""Excel 12.0;HDR=NO;IMEX=1""")
                End If
                oleCon.Open()

            Catch ex As Exception
                GetFileCondExcel1 = "床応答曲線ファイル" & GetFile & "のオープンに失敗しました。"
                Exit Function
            End Try

            StrRtn = GetFileCondExcel2(SheetName, CondName)
            GetFileCondExcel1 = StrRtn

        Catch ex As Exception
            GetFileCondExcel1 = "予期しないエラーが発生しました。" + Chr(10) + ex.Message + Chr(10) + ex.StackTrace
        Finally
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then oleAdp.Dispose()
            oleAdp = Nothing
            If oleCon IsNot Nothing Then
                oleCon.Close()
                oleCon.Dispose()
            End If
            oleCon = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Copies the first sheet row into CondName by column position. It requires oleCon to be open.
    ''' </summary>
    Public Function GetFileCondExcel2(ByVal SheetName As String, ByVal CondName() As String) As String
        Dim SqlStr As String = "SELECT * FROM [" & SheetName & "$]"
        Try
            Dim adoRec As DataRow
            Try
                oleAdp = New OleDb.OleDbDataAdapter(SqlStr, oleCon)
                adoTbl = New DataTable()
                oleAdp.Fill(adoTbl)
            Catch ex As Exception
                GetFileCondExcel2 = "床応答曲線ファイルの" & SheetName & "シートのオープンに失敗しました。"
                Exit Function
            End Try
            ' Every element is blanked first, so columns whose header cell is Null, elements past
            ' the sheet's width, and all elements for an empty sheet end up as empty strings.
            For i As Integer = 0 To CondName.Length - 1
                CondName(i) = ""
            Next
            ' Only row 0 is used, because the Exit For after the inner loop stops at the first
            ' row. The array needs at least as many elements as the sheet has columns; otherwise
            ' indexing throws and the generic message is returned. For example, headers {"X",
            ' Null, "Case1"} with a four-element array give {"X", "", "Case1", ""}.
            For Each adoRec In adoTbl.Rows
                For i As Integer = 0 To adoTbl.Columns.Count - 1
                    If VarType(adoRec(i)) = VariantType.Null Then Continue For
                    CondName(i) = adoRec(i)
                Next
                Exit For
            Next
            GetFileCondExcel2 = ""
        Catch ex As Exception
            GetFileCondExcel2 = "予期しないエラーが発生しました。" + Chr(10) + ex.Message + Chr(10) + ex.StackTrace
        Finally
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then oleAdp.Dispose()
            oleAdp = Nothing
        End Try
    End Function

    Public Function GetFileBarJisData(ByVal GetFile As String) As String
        Try
            Dim SheetName() As String
            Dim StrRtn As String = ""
            ' The count and array are reset before any sheet is read, so each call reloads the
            ' list from scratch, and a failure leaves it empty or partly filled.
            numBarJisData = 0
            Array.Clear(BarJisData, 0, BarJisData.Length)
            StrRtn = GetSheetName(GetFile, SheetName)
            If StrRtn.Length() <> 0 Then
                GetFileBarJisData = StrRtn
                Exit Function
            End If

            ' Only the six fixed section sheet names are read, in the order GetSheetName lists
            ' them; other sheets are ignored. A sheet's error is shown in a message box and the
            ' loop goes on. The returned string is therefore the last processed sheet's result,
            ' and an earlier error is not passed back.
            For i As Integer = 0 To SheetName.Length() - 1
                If SheetName(i).Length() = 0 Then Continue For
                Select Case SheetName(i)
                    Case "等辺山形鋼", "不等辺山形鋼", "不等辺不等厚山形鋼", "I形鋼", "みぞ形鋼", "H形鋼"
                        StrRtn = GetFileBarJisDataAll(GetFile, SheetName(i))
                        If StrRtn.Length() <> 0 Then
                            MessageBox.Show(StrRtn, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End If
                End Select
            Next i
            GetFileBarJisData = StrRtn
        Catch ex As Exception
            GetFileBarJisData = "予期しないエラーが発生しました。" + Chr(10) + ex.Message + Chr(10) + ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' Called once per section sheet, so the workbook is opened and closed again for each one. The
    ''' Finally clears the shared fields before the next call.
    ''' </summary>
    Public Function GetFileBarJisDataAll(ByVal GetFile As String, ByVal SheetName As String) As String
        Dim StrRtn As String = ""

        Try
            Try
                oleCon = New OleDb.OleDbConnection()
                If Path.GetExtension(GetFile) = ".xls" Then
                    oleCon = New OleDb.OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0;Data source=" & GetFile & ";Extended properties=""Excel 12.0;HDR=NO;IMEX=1""")
                ElseIf Path.GetExtension(GetFile) = ".xlsx" Then
                    oleCon = New OleDb.OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0;Data source=" & GetFile & ";Extended properties=""Excel 12.0;HDR=NO;IMEX=1""")
                End If
                oleCon.Open()

            Catch ex As Exception
                GetFileBarJisDataAll = "JIS梁部材Excelファイル" & GetFile & "のオープンに失敗しました。"
                Exit Function
            End Try

            StrRtn = GetFileBarJisDataSheet(SheetName)
            GetFileBarJisDataAll = StrRtn

        Catch ex As Exception
            GetFileBarJisDataAll = "予期しないエラーが発生しました。" + Chr(10) + ex.Message + Chr(10) + ex.StackTrace
        Finally
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then oleAdp.Dispose()
            oleAdp = Nothing
            If oleCon IsNot Nothing Then
                oleCon.Close()
                oleCon.Dispose()
            End If
            oleCon = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Appends one BarJisData entry per data row. Row 0 is ignored, row 1 holds column keys such as
    ''' AXB, t1, cm2 or Ix, and data starts at row 2. It requires oleCon to be open.
    ''' </summary>
    Public Function GetFileBarJisDataSheet(ByVal SheetName As String) As String
        Dim SqlStr As String = "SELECT * FROM [" & SheetName & "$]"
        Try
            Dim adoRec As DataRow
            Try
                oleAdp = New OleDb.OleDbDataAdapter(SqlStr, oleCon)
                adoTbl = New DataTable()
                oleAdp.Fill(adoTbl)
            Catch ex As Exception
                GetFileBarJisDataSheet = "JIS梁部材Excelファイルの" & SheetName & "シートのオープンに失敗しました。"
                Exit Function
            End Try

            ' A sheet with no rows returns a message, which GetFileBarJisData shows before moving
            ' on to the next sheet.
            If adoTbl.Rows.Count = 0 Then
                GetFileBarJisDataSheet = "JIS梁部材Excelファイルの" & SheetName & "シートに梁部材データがありません。"
                Exit Function
            End If
            ' Starting at -2 makes the first row -1 (ignored), the second row 0 (the key row) and
            ' every later row positive (data).
            Dim iRec As Integer = -2
            ' z maps each column index to its key cell. A Null key stays Nothing, matches no Case
            ' below, and the column is ignored.
            Dim z(adoTbl.Columns.Count - 1) As String
            For Each adoRec In adoTbl.Rows
                iRec = iRec + 1
                If iRec = 0 Then
                    For i As Integer = 0 To adoTbl.Columns.Count - 1
                        If VarType(adoRec(i)) = VariantType.Null Then Continue For
                        z(i) = adoRec(i)
                    Next
                End If
                If iRec > 0 Then
                    If VarType(adoRec(0)) = VariantType.Null Then Exit For
                    ' The count is raised before use, so entries fill from index 1 and
                    ' numBarJisData is both the count and the last index used. Entries build up
                    ' across all sheets of one GetFileBarJisData call.
                    numBarJisData += 1
                    With BarJisData(numBarJisData)
                        ' Columns are handled left to right, and the AXB/HXB case resets Type to
                        ' the section letter. The size column must therefore come before the t, t1
                        ' and t2 columns, or the thickness parts they append are lost.
                        For j As Integer = 0 To adoTbl.Columns.Count - 1

                            Select Case z(j)
                                ' Type becomes the section letter plus the size cell, with X
                                ' turned into x; thickness columns then append with a leading x.
                                ' For example, on the sheet mapped to H, 200X100, t1 5.5 and t2 8
                                ' give H200x100x5.5x8.
                                Case "AXB", "HXB"
                                    Select Case SheetName
                                        Case "等辺山形鋼", "不等辺山形鋼", "不等辺不等厚山形鋼"
                                            .Type = "L"

                                        Case "I形鋼"
                                            .Type = "I"

                                        Case "みぞ形鋼"
                                            .Type = "C"

                                        Case "H形鋼"
                                            .Type = "H"

                                    End Select
                                    .Type &= adoRec(j)
                                    .Type = .Type.Trim.Replace("X", "x")
                                Case "t", "t1"
                                    ' Thic1 is set from the cell here and set again further down
                                    ' from the parsed Type when it splits into enough parts.
                                    .Thic1 = adoRec(j)
                                    .Type = .Type + "x" + adoRec(j).ToString.Trim
                                Case "t2"
                                    .Thic2 = adoRec(j)
                                    .Type = .Type + "x" + adoRec(j).ToString.Trim

                                Case "cm2"
                                    .Area = adoRec(j)

                                Case "Cx"
                                    .Cx = adoRec(j)

                                Case "Cy"
                                    .Cy = adoRec(j)

                                Case "Ix"
                                    .Ix = adoRec(j)

                                Case "Iy"
                                    .Iy = adoRec(j)

                            End Select
                        Next
                        ' Type is split on x and the section letter dropped from the first part.
                        ' H200x100x5.5x8 gives Height 200, Width 100, Thic1 5.5 and Thic2 8;
                        ' L65x65x6 gives Height 65, Width 65 and Thic1 6. Fewer than three parts
                        ' leaves the dimensions unset.
                        Dim sTemp() As String = Split(.Type, "x")
                        If sTemp.Length > 2 Then
                            sTemp(0) = sTemp(0).Substring(1, sTemp(0).Length - 1)
                            ' The case is picked from Type's first character, upper-cased.
                            Select Case .Type.ToUpper.Substring(0, 1)
                                Case "L"
                                    .Height = sTemp(0)
                                    .Width = sTemp(1)
                                    .Thic1 = sTemp(2)

                                ' These types need a fourth part; a three-part I, C or H string
                                ' makes sTemp(3) throw and ends the sheet with the generic
                                ' message.
                                Case "I", "C", "H"
                                    .Height = sTemp(0)
                                    .Width = sTemp(1)
                                    .Thic1 = sTemp(2)
                                    .Thic2 = sTemp(3)

                            End Select
                        End If
                    End With
                End If
            Next
            GetFileBarJisDataSheet = ""

        Catch ex As Exception
            GetFileBarJisDataSheet = "予期しないエラーが発生しました。" + Chr(10) + ex.Message + Chr(10) + ex.StackTrace
        Finally
            ' Releases only the table and adapter; the connection is closed by
            ' GetFileBarJisDataAll.
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then oleAdp.Dispose()
            oleAdp = Nothing

        End Try
    End Function

    Public Function GetFileBarUserData(ByVal GetFile As String) As String
        Try
            Dim SheetName() As String
            Dim StrRtn As String = ""

            ' The count and array are reset on each call, as in GetFileBarJisData.
            numBarUserData = 0
            Array.Clear(BarUserData, 0, BarUserData.Length)

            StrRtn = GetSheetName(GetFile, SheetName)
            If StrRtn.Length() <> 0 Then
                GetFileBarUserData = StrRtn
                Exit Function
            End If

            ' Same filter as in GetFileBarJisData, but the first failing sheet stops the load and
            ' its message is returned, leaving entries from earlier sheets in BarUserData.
            For i As Integer = 0 To SheetName.Length() - 1
                If SheetName(i).Length() = 0 Then Continue For
                Select Case SheetName(i)
                    Case "等辺山形鋼", "不等辺山形鋼", "不等辺不等厚山形鋼", "I形鋼", "みぞ形鋼", "H形鋼"
                        StrRtn = GetFileBarUserDataAll(GetFile, SheetName(i))
                        If StrRtn.Length() <> 0 Then
                            GetFileBarUserData = StrRtn
                            Exit Function
                        End If
                End Select
            Next
            GetFileBarUserData = StrRtn
        Catch ex As Exception
            GetFileBarUserData = "予期しないエラーが発生しました。" + Chr(10) + ex.Message + Chr(10) + ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' Opens the workbook for one section sheet and tears the shared fields down afterwards, once
    ''' per sheet.
    ''' </summary>
    Public Function GetFileBarUserDataAll(ByVal GetFile As String, ByVal SheetName As String) As String
        Dim StrRtn As String = ""

        Try
            Try
                oleCon = New OleDb.OleDbConnection()
                If Path.GetExtension(GetFile) = ".xls" Then
                    oleCon = New OleDb.OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0;Data source=" & GetFile & ";Extended properties=""Excel 12.0;HDR=NO;IMEX=1""")
                ElseIf Path.GetExtension(GetFile) = ".xlsx" Then
                    oleCon = New OleDb.OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0;Data source=" & GetFile & ";Extended properties=""Excel 12.0;HDR=NO;IMEX=1""")
                End If
                oleCon.Open()

            Catch ex As Exception
                GetFileBarUserDataAll = "ユーザー梁部材Excelファイル" & GetFile & "のオープンに失敗しました。"
                Exit Function
            End Try

            StrRtn = GetFileBarUserDataSheet(SheetName)
            GetFileBarUserDataAll = StrRtn

        Catch ex As Exception
            GetFileBarUserDataAll = "予期しないエラーが発生しました。" + Chr(10) + ex.Message + Chr(10) + ex.StackTrace
        Finally
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then oleAdp.Dispose()
            oleAdp = Nothing
            If oleCon IsNot Nothing Then
                oleCon.Close()
                oleCon.Dispose()
            End If
            oleCon = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Uses the same row layout as GetFileBarJisDataSheet (row 0 ignored, row 1 keys, data from row
    ''' 2 to the first blank column-0 cell). Properties are copied directly by key, and the
    ''' dimension string is kept whole in Type without being split.
    ''' </summary>
    Public Function GetFileBarUserDataSheet(ByVal SheetName As String) As String
        Dim SqlStr As String = "SELECT * FROM [" & SheetName & "$]"

        Try
            Dim adoRec As DataRow
            Try
                oleAdp = New OleDb.OleDbDataAdapter(SqlStr, oleCon)
                adoTbl = New DataTable()
                oleAdp.Fill(adoTbl)
            Catch ex As Exception
                GetFileBarUserDataSheet = "ユーザー梁部材Excelファイルの" & SheetName & "シートのオープンに失敗しました。"
                Exit Function
            End Try

            If adoTbl.Rows.Count = 0 Then
                GetFileBarUserDataSheet = "ユーザー梁部材Excelファイルの" & SheetName & "シートに梁部材データがありません。"
                Exit Function
            End If

            Dim iRec As Integer = -2
            Dim z(adoTbl.Columns.Count - 1) As String
            For Each adoRec In adoTbl.Rows
                iRec = iRec + 1
                If iRec = 0 Then
                    For i As Integer = 0 To adoTbl.Columns.Count - 1
                        If VarType(adoRec(i)) = VariantType.Null Then Continue For
                        z(i) = adoRec(i)
                    Next
                End If
                If iRec > 0 Then
                    If VarType(adoRec(0)) = VariantType.Null Then Exit For
                    numBarUserData += 1
                    ' Entries fill from index 1 and build up across sheets, because numBarUserData
                    ' is reset only in GetFileBarUserData.
                    With BarUserData(numBarUserData)
                        For j As Integer = 0 To adoTbl.Columns.Count - 1

                            Select Case z(j)
                                ' The whole dimension cell is appended to the section letter; for
                                ' example, 200X100X5.5X8 on the sheet mapped to H becomes
                                ' H200x100x5.5x8. No other column touches Type, so column order
                                ' does not matter here.
                                Case "AXBXt", "AXBXt1Xt2", "HXBXt1Xt2"
                                    Select Case SheetName
                                        Case "等辺山形鋼", "不等辺山形鋼", "不等辺不等厚山形鋼"
                                            .Type = "L"

                                        Case "I形鋼"
                                            .Type = "I"

                                        Case "みぞ形鋼"
                                            .Type = "C"

                                        Case "H形鋼"
                                            .Type = "H"

                                    End Select
                                    .Type &= adoRec(j)
                                    .Type = .Type.Trim.Replace("X", "x")

                                ' Keys match exactly and case-sensitively, so a key row holding a
                                ' lower-case i1 would leave that column unread.
                                Case "A"
                                    .a = adoRec(j)

                                Case "I1"
                                    .i1 = adoRec(j)

                                Case "I2"
                                    .i2 = adoRec(j)

                                Case "J"
                                    .j = adoRec(j)

                                Case "NSM"
                                    .nsm = adoRec(j)

                                Case "C1"
                                    .c1 = adoRec(j)

                                Case "C2"
                                    .c2 = adoRec(j)

                                Case "D1"
                                    .d1 = adoRec(j)

                                Case "D2"
                                    .d2 = adoRec(j)

                                Case "E1"
                                    .e1 = adoRec(j)

                                Case "E2"
                                    .e2 = adoRec(j)

                                Case "F1"
                                    .f1 = adoRec(j)

                                Case "F2"
                                    .f2 = adoRec(j)

                                Case "K1"
                                    .k1 = adoRec(j)

                                Case "K2"
                                    .k2 = adoRec(j)

                                Case "I12"
                                    .i12 = adoRec(j)

                            End Select
                        Next
                    End With
                End If
            Next
            GetFileBarUserDataSheet = ""

        Catch ex As Exception
            GetFileBarUserDataSheet = "予期しないエラーが発生しました。" + Chr(10) + ex.Message + Chr(10) + ex.StackTrace
        Finally
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then oleAdp.Dispose()
            oleAdp = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Writes one sheet to a text file through COM ADODB instead of the shared OLE DB fields. Each
    ''' record becomes one line, with cells trimmed, joined by " , " and trailing empty cells left
    ''' out.
    ''' </summary>
    Public Function GetExcelCsv(ByVal GetFile As String, ByVal GetSheet As String, ByVal PutFile As String) As String
        If Not File.Exists(GetFile) Then
            GetExcelCsv = "Excelファイル" & GetFile & "は存在しません。"
            Exit Function
        End If

        ' Created before the Try so that the Finally can check their State on every path.
        Dim xCon As New ADODB.Connection
        Dim xRec As New ADODB.Recordset

        Try
            Dim Cmd As String
            Dim sCsv As StreamWriter

            Try
                ' Only .xlsx opens the connection; for other extensions it stays closed, so the
                ' recordset Open below fails with the sheet-open message.
                If Path.GetExtension(GetFile) = ".xlsx" Then
                    xCon.Open("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & GetFile & ";Extended properties=""Excel 12.0;HDR=NO;IMEX=1""")
                End If
            Catch ex As Exception
                GetExcelCsv = "Excelファイル" & GetFile & "のオープンに失敗しました。"
                Exit Function
            End Try

            Try
                xRec.Open("SELECT  * from [" & GetSheet & "$]", xCon, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            Catch ex As Exception
                GetExcelCsv = "Excelファイル" & GetFile & "のシート" & GetSheet & "オープンに失敗しました。" + Chr(10) + ex.Message
                Exit Function
            End Try

            Try
                ' The file is overwritten (append False) and written in Shift_JIS.
                sCsv = New StreamWriter(PutFile, False, System.Text.Encoding.GetEncoding("Shift_JIS"))
            Catch ex As Exception
                GetExcelCsv = "CSV形式ファイル" & PutFile & "のオープンに失敗しました。"
                Exit Function
            End Try

            xRec.MoveFirst()
            Do Until xRec.EOF
                Cmd = ""
                ' Fields are walked from the last to the second. Cmd stays empty while cells from
                ' the right are Null, and once a non-Null cell is found every cell to its left is
                ' written, with Null cells as empty text. For example, fields a, b, Null, c, Null
                ' give "a , b ,  , c".
                For i As Integer = xRec.Fields.Count - 1 To 1 Step -1
                    If Cmd.Length() <> 0 Or VarType(xRec.Fields(i).Value) <> VariantType.Null Then
                        Cmd = " , " & xRec.Fields(i).Value.ToString.Trim & Cmd
                    End If
                Next i
                ' Column 0 is always written first, even when it is Null, so each record yields
                ' exactly one line.
                Cmd = xRec.Fields(0).Value.ToString.Trim & Cmd
                sCsv.Write(Cmd)
                sCsv.Write(vbCrLf)
                xRec.MoveNext()
            Loop
            sCsv.Close()
            sCsv = Nothing

        Catch ex As Exception
            GetExcelCsv = "Excelファイル" & GetFile & "の出力に失敗しました。" + Chr(10) + ex.Message
            Exit Function

        Finally
            ' Also runs after the early Exit Function paths, closing whichever of the recordset
            ' and connection was opened.
            If xRec.State = ADODB.ObjectStateEnum.adStateOpen Then xRec.Close()
            xRec = Nothing
            If xCon.State = ADODB.ObjectStateEnum.adStateOpen Then xCon.Close()
        End Try

        ' Reached only when no Catch exited, so an empty string means every record was written.
        GetExcelCsv = ""
    End Function

    ''' <summary>
    ''' Lists the worksheet names of an .xlsx workbook into SheetName, growing the array one name at
    ''' a time. The caller's array is left as passed when no worksheet qualifies.
    ''' </summary>
    Public Function GetSheetName(ByVal GetFile As String, ByRef SheetName() As String) As String
        ' This local connection hides the module field, so listing sheets does not disturb the
        ' shared connection used by the table readers.
        Dim oleCon As OleDb.OleDbConnection
        Dim k As Integer
        If Not File.Exists(GetFile) Then
            GetSheetName = "Excelファイル" & GetFile & "は存在しません。"
            Exit Function
        End If

        oleCon = New OleDb.OleDbConnection
        Try
            ' Only .xlsx is accepted, which limits every reader that calls GetSheetName to .xlsx
            ' files.
            If Path.GetExtension(GetFile) = ".xlsx" Then
                oleCon = New OleDb.OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0;Data source=" & GetFile & ";Extended properties=""Excel 12.0;HDR=YES;IMEX=1""")
            Else
                GetSheetName = "Excelファイルの拡張子はxlsxとして下さい。"
                Exit Function
            End If
        Catch ex As Exception
            GetSheetName = "Excelファイル" & GetFile & "のオープンに失敗しました。" + Chr(10) + ex.Message
            Exit Function
        End Try

        Try
            oleCon.Open()
            Dim oleSchema As System.Data.DataTable
            ' Restricting the schema rows to TABLE returns worksheets and named ranges. Worksheets
            ' are told apart by a TABLE_NAME ending in $, or in a quote when the provider quotes
            ' the name.
            oleSchema = oleCon.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            For i As Integer = 0 To oleSchema.Rows.Count - 1
                Dim WorkSheetName As String = oleSchema.Rows(i)("TABLE_NAME").ToString
                ' Every $ and quote is removed, including any inside the name: Data$ gives Data,
                ' and 'My Sheet$' gives My Sheet.
                If WorkSheetName.EndsWith("$") Or WorkSheetName.EndsWith("'") Then
                    ReDim Preserve SheetName(k)
                    SheetName(k) = WorkSheetName.Replace("$", "")
                    SheetName(k) = SheetName(k).Replace("'", "")
                    SheetName(k) = SheetName(k).Replace("'", "")
                    k = k + 1

                End If
            Next i
            GetSheetName = ""

        Catch ex As Exception
            GetSheetName = "Excelファイル" & GetFile & "のシート名の読み込みに失敗しました。" + Chr(10) + ex.Message
        Finally
            ' Closes the connection after success or failure of the schema read.
            oleCon.Close()
        End Try
    End Function

    ''' <summary>
    ''' Opens the workbook itself through the shared fields and sets Flag to True when the sheet has
    ''' both a row whose first cell is AN and a row whose first cell is CN, in either order.
    ''' </summary>
    Public Function GetExcelBelvoza(ByVal GetFile As String, ByVal SheetName As String, ByRef Flag As Boolean) As String
        Dim Sql As String
        Dim AN As Boolean = False
        Dim CN As Boolean = False

        Try
            Try
                oleCon = New OleDb.OleDbConnection()
                If Path.GetExtension(GetFile) = ".xls" Then
                    oleCon = New OleDb.OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0;Data source=" & GetFile & ";Extended properties=""Excel 12.0;HDR=NO;IMEX=1""")
                ElseIf Path.GetExtension(GetFile) = ".xlsx" Then
                    oleCon = New OleDb.OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0;Data source=" & GetFile & ";Extended properties=""Excel 12.0;HDR=NO;IMEX=1""")
                End If
                oleCon.Open()
            Catch ex As Exception
                GetExcelBelvoza = "Excel形式インプットファイル" & GetFile & "のオープンに失敗しました。"
                Exit Function
            End Try

            Sql = "SELECT * FROM [" & SheetName & "$]"
            Try
                oleAdp = New OleDb.OleDbDataAdapter(Sql, oleCon)
                adoTbl = New DataTable
                oleAdp.Fill(adoTbl)
            Catch ex As Exception
                GetExcelBelvoza = "Excel形式のインプットファイルの｢" & SheetName & "｣シートのオープンに失敗しました。"
                Exit Function
            End Try

            ' A sheet with no rows returns a message; Flag is not touched in that case.
            If adoTbl.Rows.Count = 0 Then
                GetExcelBelvoza = "Excel形式のインプットファイルの｢" & SheetName & "｣シートにデータがありません。"
                Exit Function
            End If

            ' Flag is reset only after the sheet has been read, so after an open or read failure
            ' it keeps the caller's value.
            Flag = False
            For Each RowCur As DataRow In adoTbl.Rows
                ' Rows with a Null in either of the first two cells are skipped, so AN or CN
                ' counts only when column 1 also has a value. The comparison trims and
                ' upper-cases, so " an " matches.
                If VarType(RowCur(0)) = VariantType.Null OrElse VarType(RowCur(1)) = VariantType.Null Then Continue For
                If RowCur(0).ToString.Trim.ToUpper = "AN" Then
                    ' Rows in the order AN, other, CN set AN at the first row; the CN row then
                    ' finds AN set, raises Flag and ends the scan, and the check below handles the
                    ' reverse order.
                    If CN Then
                        Flag = True
                        Exit For
                    End If
                    AN = True

                ElseIf RowCur(0).ToString.Trim.ToUpper = "CN" Then
                    CN = True
                    If AN Then
                        Flag = True
                        Exit For
                    End If

                Else
                    Continue For
                End If

            Next
            ' Empty even when Flag stays False; only read problems produce a message.
            GetExcelBelvoza = ""

        Catch ex As Exception
            GetExcelBelvoza = "｢" & SheetName & "｣シートの読込みで予期しないエラーが発生しました。" + Chr(10) & ex.Message & Chr(10) & ex.StackTrace
        Finally
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then oleAdp.Dispose()
            oleAdp = Nothing
            If oleCon IsNot Nothing Then
                oleCon.Close()
                oleCon.Dispose()
            End If
            oleCon = Nothing

        End Try
    End Function

End Module
