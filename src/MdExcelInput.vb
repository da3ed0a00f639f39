' Reads an analysis-model workbook through the ACE OLE DB provider in one of two ways: GetExcelAll
' and GetExcelPutSheet copy whole sheets into a late-bound spreadsheet control, and the other Get*
' readers parse single sheets into the global record arrays and settings. GetExcelAll and
' GetExcelPropaty open the one module-level connection, and every reader uses it, so a reader
' called on its own needs that connection already open. Each reader builds its own adapter and
' table in the shared fields and disposes them in its Finally block. In most array readers the
' first sheet row holds column titles and data cells map to fields by title. A blank cell takes
' the value of the record above, and reading stops at the first row whose third column is empty.
' Every reader returns an empty string on success and a message otherwise, rather than throwing.
Imports System.Data.OleDb
Imports System.IO

''' <summary>
''' エクセル入力処理モジュール
''' </summary>
''' <remarks></remarks>
Module MdExcelInput
    ''' <summary>
    ''' Shared by every reader in this module. GetExcelAll and GetExcelPropaty replace it with a new
    ''' connection, open it, and close it at the end of their normal path. The other public readers
    ''' use it as they find it, so they need it to be open already when they are called.
    ''' </summary>
    Private oleCon As OleDbConnection = Nothing         '変数oleConへのOLEDB接続Objectの格納
    ''' <summary>
    ''' Holds the adapter of the read in progress. Each reader assigns a fresh one and its Finally
    ''' block disposes it and sets the field back to Nothing. A reader started inside another reader
    ''' would replace the outer reader's adapter.
    ''' </summary>
    Private oleAdp As OleDbDataAdapter = Nothing        '変数oleAdpへのOleDbDataAdapterの格納
    ''' <summary>
    ''' Holds the rows of the sheet being read. The connection uses HDR=NO, so title rows come back
    ''' as ordinary rows and columns are reached by position. This is why every reader skips its
    ''' header rows by counting them rather than by column name.
    ''' </summary>
    Private adoTbl As DataTable = Nothing                '変数adoTblへのDataTableの格納

    '*** サブルーチン　エクセル形式のインプットファイルを全読込みする ***
    Public Function GetExcelAll(ByVal SprObj As Object, ByVal GetFile As String) As String

        ' Loads the whole workbook into the spreadsheet control SprObj in these steps: clear
        ' existing data, check the file and its sheet list, open the shared connection, then copy
        ' a fixed list of 19 sheets through GetExcelPutSheet. Messages from failing sheets are
        ' collected and returned together, and an empty result means every step succeeded. SprObj
        ' is typed Object, so all of its members are resolved at run time.
        Try
            Dim ErrMsg As String = ""

            ' One hundred slots that GetSheetName fills with the workbook's sheet names. Here only
            ' its error result is used; the names themselves are not examined.
            Dim SheetName(99) As String                         '＜副プログラム＞シート名

            ' This runs before the file checks, so existing data is cleared even when the file
            ' turns out to be missing or unreadable.
            ErrMsg = MdInput.ClearData()                       '全てのデータをクリア

            ' File.Exists also returns False for an empty or malformed path, so those cases end
            ' here with the same message.
            If File.Exists(GetFile) = False Then
                Return "Excelファイル" & GetFile & "は存在しません。"
            End If
            ' A non-empty result from GetSheetName is returned unchanged, before any connection is
            ' opened.
            ErrMsg = MdExcelTable.GetSheetName(GetFile, SheetName)                  '該当シートが存在するかチェック
            If 0 < ErrMsg.Length Then Return (ErrMsg)

            'マルチシートのインプットデータをオープンする
            Try
                ' The extension tests are case-sensitive. A path ending in anything other than
                ' exactly ".xls" or ".xlsx" keeps this bare connection with no connection string,
                ' and the Open call below then fails into the Catch.
                oleCon = New OleDbConnection
                ' Both extensions get the same ACE 12.0 string. HDR=NO makes the first sheet row
                ' data, and IMEX=1 asks the provider to read mixed-type columns as text.
                If Path.GetExtension(GetFile) = ".xls" Then
                    oleCon = New OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0;Data source=" & GetFile & ";Extended properties=""Excel 12.0;HDR=NO;IMEX=1""")
                ElseIf Path.GetExtension(GetFile) = ".xlsx" Then
                    oleCon = New OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0;Data source=" & GetFile & ";Extended properties=""Excel 12.0;HDR=NO;IMEX=1""")
                End If
                ' Any failure while opening ends the whole load with one open-failure message, and
                ' no sheet is read.
                oleCon.Open()
            Catch ex As Exception
                Return "Excel形式インプットファイル" & GetFile & "のオープンに失敗しました。"
            End Try

            '*** インプットデータから各データをセットする ***
            '＜解析セット＞
            ErrMsg = AddMsg(ErrMsg, GetExcelPutSheet(SprObj, "解析セット"))
            '＜ファイル名＞
            ErrMsg = AddMsg(ErrMsg, GetExcelPutSheet(SprObj, "ファイル名"))
            '＜マテリアル＞
            ErrMsg = AddMsg(ErrMsg, GetExcelPutSheet(SprObj, "マテリアル"))
            '＜板プロパティ＞
            ErrMsg = AddMsg(ErrMsg, GetExcelPutSheet(SprObj, "板プロパティ"))
            '＜梁プロパティ＞
            ErrMsg = AddMsg(ErrMsg, GetExcelPutSheet(SprObj, "梁プロパティ"))
            '＜ポイント＞
            ErrMsg = AddMsg(ErrMsg, GetExcelPutSheet(SprObj, "ポイント"))
            '＜ライン＞
            ErrMsg = AddMsg(ErrMsg, GetExcelPutSheet(SprObj, "ライン"))
            '＜カーブ＞
            ErrMsg = AddMsg(ErrMsg, GetExcelPutSheet(SprObj, "カーブ"))
            '＜サーフェイス＞
            ErrMsg = AddMsg(ErrMsg, GetExcelPutSheet(SprObj, "サーフェイス"))
            '＜座標系＞
            ErrMsg = AddMsg(ErrMsg, GetExcelPutSheet(SprObj, "座標系"))
            '＜座標系設定＞
            ErrMsg = AddMsg(ErrMsg, GetExcelPutSheet(SprObj, "座標系設定"))
            '＜節点質量＞
            ErrMsg = AddMsg(ErrMsg, GetExcelPutSheet(SprObj, "節点質量"))
            '＜剛体要素＞
            ErrMsg = AddMsg(ErrMsg, GetExcelPutSheet(SprObj, "剛体要素"))
            '＜多点拘束＞
            ErrMsg = AddMsg(ErrMsg, GetExcelPutSheet(SprObj, "多点拘束"))
            '＜サポート＞
            ErrMsg = AddMsg(ErrMsg, GetExcelPutSheet(SprObj, "サポート"))
            '＜拘束条件＞
            ErrMsg = AddMsg(ErrMsg, GetExcelPutSheet(SprObj, "拘束条件"))
            '＜静解析＞
            ErrMsg = AddMsg(ErrMsg, GetExcelPutSheet(SprObj, "静解析"))
            '＜固有値解析＞
            ErrMsg = AddMsg(ErrMsg, GetExcelPutSheet(SprObj, "固有値解析"))
            '＜動解析＞
            ErrMsg = AddMsg(ErrMsg, GetExcelPutSheet(SprObj, "動解析"))

            ' The 19 GetExcelPutSheet calls above run in a fixed order. Each failure is appended
            ' through AddMsg and does not stop the later sheets. Each call leaves its own sheet
            ' active, so the analysis-set sheet is made active again here.
            SprObj.ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "解析セット")

            ' The connection is closed only on this normal path.
            oleCon.Close()

            ' Holds one line per sheet that failed, separated by vbLf, or is empty when all 19
            ' sheets were copied.
            Return (ErrMsg)

        Catch ex As Exception
            ' Catches anything thrown outside the inner handlers and returns its message and stack
            ' trace instead of rethrowing.
            Return ("予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace)
        End Try

    End Function

    ''' <summary>
    ''' Joins two messages with vbLf and drops empty parts. For example, ("", "A") gives "A", ("A",
    ''' "") gives "A", and ("A", "B") gives "A" &amp; vbLf &amp; "B". This keeps the combined result
    ''' empty while no sheet has failed.
    ''' </summary>
    Private Function AddMsg(ByVal Msg As String, ByVal NewMsg As String) As String
        If NewMsg.Length = 0 Then Return Msg
        If Msg.Length = 0 Then Return NewMsg
        Return Msg & vbLf & NewMsg
    End Function

    ''' <summary>
    ''' Maps a bar section type to the number of DIMn values it uses. GetExcelBar uses the count to
    ''' decide how many blank DIM cells inherit from the record above. The match is exact and
    ''' case-sensitive, so callers pass an upper-cased type. For example, "ROD" gives 1, "TUBE"
    ''' gives 2, "HAT1" gives 5 and "I" gives 6.
    ''' </summary>
    Private Function GetBarDimension(ByVal BarType As String) As Integer
        Select Case BarType
            Case "ROD"
                Return 1
            Case "TUBE", "BAR"
                Return 2
            Case "HEXA"
                Return 3
            Case "L", "CHAN", "T", "BOX", "CROSS", "H", "T1", "I1", "CHAN1", "Z", _
                "CHAN2", "T2", "HAT"
                Return 4
            Case "HAT1"
                Return 5
            Case "I", "BOX1"
                Return 6
            Case Else
                ' Types not listed here give 0. Examples are "INPUT" and the "J" or "U" lookup
                ' types, which have no DIM fill-down.
                Return 0
        End Select
    End Function

    '*** サブルーチン　エクセル形式のインプットファイルの指定シートをスプレッドにセットする ***
    Public Function GetExcelPutSheet(ByVal SprObj As Object, ByVal TargetSheet As String) As String

        ' Copies one named sheet into the sheet of SprObj that GetSheetIndex finds under the same
        ' name. It starts below the control's column-header rows and to the right of its
        ' row-header columns. It also runs the sheet's row formatter wherever a row's first cell
        ' is written. It returns an empty string or a message naming the sheet.
        Try
            ' The sheet name goes into the query text exactly as given, inside brackets and with
            ' the "$" suffix that the provider uses for worksheet tables.
            Dim conSql As String = "SELECT * FROM [" & TargetSheet & "$]"         'SpreadＳheetのWorksheet名をセット(Sheetの記載方法を間違わない事＝実際のシート名に'$'を付加した名称)
            Dim Rw As DataRow
            Dim Ri, Rx, Cy As Integer
            '[Sheet名$]で読込む為、エラーは発生しない
            Try
                ' Fill fails when the workbook has no sheet of that name. The Catch returns the
                ' open-failure message, and the Finally block still releases the adapter and
                ' table.
                oleAdp = New OleDbDataAdapter(conSql, oleCon)                               '個別のOleDbDataAdapterをセット
                adoTbl = New DataTable()                                                    '個別のDataTableをセット
                oleAdp.Fill(adoTbl)                                                         '個別のデータアプタからデータをセット、シートが存在しない場合はエラー
            Catch ex As Exception
                Return ("Excel形式のインプットファイルの｢" & TargetSheet & "｣シートのオープンに失敗しました。")       'キャッチした場合はオープンエラーメッセージ
            End Try
            ' A sheet with no rows at all is reported as having no data, and SprObj is left
            ' untouched.
            If adoTbl.Rows.Count = 0 Then                                                           'シートのデータが無し
                Return ("Excel形式のインプットファイルの｢" & TargetSheet & "｣シートにデータがありません。")
            End If

            ' Ri counts every table row, including the skipped header rows. Rx counts only the
            ' spreadsheet rows written. Cy is the spreadsheet column for the current table column.
            Ri = 0
            Rx = 0
            Cy = 0
            ' The target sheet is made active before the loop. All later member reads on SprObj
            ' happen after this switch, and the sheet stays active when the function returns.
            SprObj.ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, TargetSheet)

            With SprObj
                For Each Rw In adoTbl.Rows

                    ' Table rows whose index is below ColumnHeaderRowCount are skipped. With two
                    ' header rows, for example, table rows 0 and 1 are skipped and table row 2 is
                    ' written to spreadsheet row 0.
                    If Ri > (.ColumnHeaderRowCount - 1) Then          '表のデータの始まり (1行目はタイトルなので飛ばす)
                        Cy = 0
                        ' Reads table columns that line up with the control's data columns. With
                        ' RowHeaderColumnCount = 1 and ColumnCount = 5, Cx runs from 1 to 5 and Cy
                        ' from 0 to 4, so table column 0 is never copied. A table narrower than
                        ' Cx's range makes Rw(Cx) throw, which ends in the unexpected-error
                        ' message.
                        For Cx As Integer = .RowHeaderColumnCount To (.RowHeaderColumnCount + .ColumnCount) - 1

                            ' Shifts the table column index left by the row-header width to get
                            ' the spreadsheet column.
                            Cy = Cx - .RowHeaderColumnCount

                            '対象の要素にセットする
                            If VarType(Rw(Cx)) <> VariantType.Null Or .Cells(Rx, Cy).CanFocus Then
                                ' A cell is written when the source value is not null, or when the
                                ' target cell can take focus. A null source therefore overwrites
                                ' focusable cells but leaves non-focusable cells with their
                                ' existing value.
                                .Cells(Rx, Cy).Value = Rw(Cx)

                                '入力のフォーマットをセット
                                If Cy = 0 Then
                                    ' The row formatter runs right after column 0 of the row is
                                    ' written and before the remaining columns. Whatever it
                                    ' applies to the row is in place before those cells receive
                                    ' their values. It does not run when column 0 was skipped by
                                    ' the test above. Sheet names not tested here get no per-row
                                    ' formatting.
                                    If TargetSheet = "梁プロパティ" Then
                                        MdSprChange.SprFormatPBar(SprObj, Rx)
                                    End If
                                    If TargetSheet = "ライン" Then
                                        MdSprChange.SprFormatLine(SprObj, Rx)
                                    End If
                                    If TargetSheet = "カーブ" Then
                                        MdSprChange.SprFormatCurve(SprObj, Rx)
                                    End If
                                    ' サークル, スプライン, カーブ編集, ワークプレーン, ビュー and オプション are not among the
                                    ' 19 sheets GetExcelAll passes in. Their formatters run only
                                    ' when GetExcelPutSheet is called with those names directly.
                                    If TargetSheet = "サークル" Then
                                        MdSprChange.SprFormatCircle(SprObj, Rx)
                                    End If
                                    If TargetSheet = "スプライン" Then
                                        MdSprChange.SprFormatSpline(SprObj, Rx)
                                    End If
                                    If TargetSheet = "カーブ編集" Then
                                        MdSprChange.SprFormatEditCurve(SprObj, Rx)
                                    End If
                                    If TargetSheet = "サーフェイス" Then
                                        MdSprChange.SprFormatSurface(SprObj, Rx)
                                    End If
                                    If TargetSheet = "剛体要素" Then
                                        MdSprChange.SprFormatRigid(SprObj, Rx)
                                    End If
                                    If TargetSheet = "座標系設定" Then
                                        MdSprChange.SprFormatLocalId(SprObj, Rx)
                                    End If
                                    If TargetSheet = "ワークプレーン" Then
                                        MdSprChange.SprFormatWorkSys(SprObj, Rx)
                                    End If
                                    If TargetSheet = "多点拘束" Then
                                        MdSprChange.SprFormatCupling(SprObj, Rx)
                                    End If
                                    If TargetSheet = "拘束条件" Then
                                        MdSprChange.SprFormatBoundary(SprObj, Rx)
                                    End If
                                    If TargetSheet = "静解析" Then
                                        MdSprChange.SprFormatLoad(SprObj, Rx)
                                    End If
                                    If TargetSheet = "ビュー" Then
                                        MdSprChange.SprFormatView(SprObj, Rx)
                                    End If
                                    If TargetSheet = "オプション" Then
                                        MdSprChange.SprFormatOption(SprObj, Rx)
                                    End If
                                End If
                            End If

                        Next
                        ' Increments once per data row, so the spreadsheet rows stay contiguous
                        ' from 0 whatever the number of skipped header rows.
                        Rx = Rx + 1
                    End If

                    ' Increments for every table row, header or data, so the header test above
                    ' compares it against the raw table position.
                    Ri = Ri + 1
                Next
            End With

            ' An empty string tells GetExcelAll, through AddMsg, that this sheet added no message.
            Return ("")

        Catch ex As Exception
            ' Reached, for example, when the table has fewer columns than the control expects, or
            ' when a late-bound member call on SprObj fails.
            Return ("｢" & TargetSheet & "｣シートの読込みで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace)
        Finally
            ' Runs on every exit, including the early returns for a missing or empty sheet. It
            ' releases the table and adapter and resets the shared fields to Nothing.
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then
                oleAdp.Dispose()
            End If
            oleAdp = Nothing
        End Try

    End Function

    '*** サブルーチン　エクセル形式のインプットファイルのマテリアルと板、梁のプロパティを読込む ***
    Public Function GetExcelPropaty(ByVal GetFile As String) As String

        ' Loads only the material, shell-property and bar-property sheets into their record
        ' arrays. It walks the workbook's sheet list and calls the matching reader for each. The
        ' first reader that returns a message closes the connection and ends the load with that
        ' message.
        Try
            Dim ErrMsg As String = ""

            Dim SheetName(99) As String                         '＜副プログラム＞シート名

            ' As in GetExcelAll, all data is cleared before the file is checked, so a failed load
            ' still leaves the data empty.
            ErrMsg = MdInput.ClearData()                       '全てのデータをクリア

            If File.Exists(GetFile) = False Then
                Return "Excelファイル" & GetFile & "は存在しません。"
            End If
            '全てのシートでループ
            ErrMsg = MdExcelTable.GetSheetName(GetFile, SheetName)                  '該当シートが存在するかチェック
            If 0 < ErrMsg.Length Then Return (ErrMsg)

            'マルチシートのインプットデータをオープンする
            Try
                ' Uses the same connection rules as GetExcelAll. Any extension other than exactly
                ' ".xls" or ".xlsx" leaves the connection without a connection string, and Open
                ' then fails.
                oleCon = New OleDbConnection
                If Path.GetExtension(GetFile) = ".xls" Then
                    oleCon = New OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0;Data source=" & GetFile & ";Extended properties=""Excel 12.0;HDR=NO;IMEX=1""")
                ElseIf Path.GetExtension(GetFile) = ".xlsx" Then
                    oleCon = New OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0;Data source=" & GetFile & ";Extended properties=""Excel 12.0;HDR=NO;IMEX=1""")
                End If
                oleCon.Open()
            Catch ex As Exception
                Return "Excel形式インプットファイル" & GetFile & "のオープンに失敗しました。"
            End Try

            '*** インプットデータから各データをセットする ***
            For Ni = 0 To SheetName.Length - 1
                ' All 100 slots are scanned in the order GetSheetName filled them, so the three
                ' readers run in the order their sheets appear in that list. Slots left empty
                ' match no name, and a sheet with none of these names is ignored.
                If SheetName(Ni) = "マテリアル" Then
                    ErrMsg = GetExcelMaterial()
                    ' The shared connection is closed before returning the error, because no later
                    ' code on this path would close it.
                    If 0 < ErrMsg.Length Then oleCon.Close() : Return (ErrMsg)
                End If
                If SheetName(Ni) = "板プロパティ" Then
                    ErrMsg = GetExcelShell()
                    If 0 < ErrMsg.Length Then oleCon.Close() : Return (ErrMsg)
                End If
                If SheetName(Ni) = "梁プロパティ" Then
                    ' True makes a failure to read a section lookup file end the bar read with
                    ' that file's message, instead of going on to compute the bar values.
                    ErrMsg = GetExcelBar(True)
                    If 0 < ErrMsg.Length Then oleCon.Close() : Return (ErrMsg)
                End If
            Next

            ' Normal path: every matching sheet has been read without error.
            oleCon.Close()
            Return ("")

        Catch ex As Exception
            Return ("予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace)
        End Try
    End Function

    '*** サブルーチン　エクセル形式の入力データから解析セットデータを読込む ***
    Public Function GetExcelAnalysis() As String
        ' Fills Main's header settings and the Output flags from the analysis-set sheet. Keys are
        ' read from the first two columns and values from the third. No row is skipped as a header
        ' and no blank row stops the loop. A row whose key matches none of the cases changes
        ' nothing.
        Try
            Dim conSql As String = "SELECT * FROM [解析セット$]"         'SpreadＳheetのWorksheet名をセット(Sheetの記載方法を間違わない事＝実際のシート名に'$'を付加した名称)
            Dim Rw As DataRow
            '[Sheet名$]で読込む為、エラーは発生しない
            Try
                oleAdp = New OleDbDataAdapter(conSql, oleCon)                               '個別のOleDbDataAdapterをセット
                adoTbl = New DataTable()                                                    '個別のDataTableをセット
                oleAdp.Fill(adoTbl)                                                         '個別のデータアプタからデータをセット、シートが存在しない場合はエラー
            Catch ex As Exception
                Return ("Excel形式のインプットファイルの｢解析セット｣シートのオープンに失敗しました。")       'キャッチした場合はオープンエラーメッセージ
            End Try
            If adoTbl.Rows.Count = 0 Then                                                           'シートのデータが無し
                Return ("Excel形式のインプットファイルの｢解析セット｣シートにデータがありません。")
            End If

            ' Each row is one of two kinds. A row with a column-0 key sets a Main field, for
            ' example ("タイトル", null, "Model A") sets Main.Title. A row with column 0 blank and a
            ' column-1 key sets an output flag, for example (null, "節点変位", True) sets
            ' Output.flagDisp.
            For Each Rw In adoTbl.Rows

                With Main
                    ' A row is used only when both its key and its column-2 value are present. A
                    ' key with an empty value leaves the setting at whatever ClearData or an
                    ' earlier row left.
                    If VarType(Rw(0)) <> VariantType.Null Then            '第1項目がnullでない場合
                        If VarType(Rw(2)) <> VariantType.Null Then            '第3項目がnullでない場合
                            ' Rw(0) is an Object, so the comparison with each key string is
                            ' resolved at run time, and each assignment converts the cell to the
                            ' target field's type. A value that cannot be converted throws, which
                            ' ends in the unexpected-error message.
                            Select Case Rw(0)
                                Case "バージョン"
                                    .Version = Rw(2)
                                Case "タイトル"
                                    .Title = Rw(2)
                                Case "サブタイトル"
                                    .SubTitle = Rw(2)
                                Case "ソルバー"
                                    .Solver = Rw(2)
                                Case "解析タイプ"
                                    .AnaType = Rw(2)
                                Case "処理ステップ"
                                    .StepNo = Rw(2)
                                Case "拘束(SID)"
                                    .Sid = Rw(2)
                                Case "多点拘束(MID)"
                                    .Mid = Rw(2)
                                Case "静荷重(LID)"
                                    .Load = Rw(2)
                                Case "固有値解析(METHOD)"
                                    .Meth = Rw(2)
                                Case "動解析(DLOAD)"
                                    .Dload = Rw(2)
                                Case "出力"
                                    ' The key "出力" in column 0 writes the same Output.flagOloa
                                    ' field as the "節点荷重" sub-key below.
                                    Output.flagOloa = Rw(2)
                            End Select
                        End If
                    ElseIf VarType(Rw(1)) <> VariantType.Null Then            '第2項目がnullでない場合
                        ' This branch is reached only when column 0 is blank. Column 2 again has
                        ' to be present before anything is set.
                        If VarType(Rw(2)) <> VariantType.Null Then            '第3項目がnullでない場合
                            ' The cell is converted to Boolean. Output.flag is only ever raised
                            ' here, never lowered. One enabled output row is enough to leave it
                            ' True for the rest of the sheet.
                            If Rw(2) Then        '第3項目がTRUE(出力がONの場合)、出力判定FlagをTRUEにする　※初期値はFALSE
                                Output.flag = Rw(2)
                            End If
                            ' Each sub-key writes its own flag with the same column-2 value,
                            ' whether True or False.
                            Select Case Rw(1)
                                Case "節点荷重"
                                    Output.flagOloa = Rw(2)
                                Case "節点反力"
                                    Output.flagSpcf = Rw(2)
                                Case "節点変位"
                                    Output.flagDisp = Rw(2)
                                Case "加速度"
                                    Output.flagAcce = Rw(2)
                                Case "要素荷重"
                                    Output.flagForc = Rw(2)
                                Case "要素応力"
                                    Output.flagStre = Rw(2)
                            End Select
                        End If
                    End If
                End With

            Next

            ' Rows with unknown keys or missing values have simply been passed over, so success
            ' does not mean every setting was found.
            Return ("")

        Catch ex As Exception
            Return ("｢解析セット｣シートの読込みで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace)
        Finally
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then
                oleAdp.Dispose()
            End If
            oleAdp = Nothing
        End Try

    End Function

    '*** サブルーチン　エクセル形式のインプットファイルから各種ファイル名をセットする ***
    Public Function GetExcelFile() As String
        ' Fills Main's file-path settings from the file-name sheet. Column 0 holds the key and
        ' column 1 the path. No row is treated as a header, and reading goes on to the last row.
        Try
            Dim conSql As String = "SELECT * FROM [ファイル名$]"         'SpreadＳheetのWorksheet名をセット(Sheetの記載方法を間違わない事＝実際のシート名に'$'を付加した名称)
            Dim Rw As DataRow
            '[Sheet名$]で読込む為、エラーは発生しない
            Try
                oleAdp = New OleDbDataAdapter(conSql, oleCon)                               '個別のOleDbDataAdapterをセット
                adoTbl = New DataTable()                                                    '個別のDataTableをセット
                oleAdp.Fill(adoTbl)                                                         '個別のデータアプタからデータをセット、シートが存在しない場合はエラー
            Catch ex As Exception
                Return ("Excel形式のインプットファイルの｢ファイル名｣シートのオープンに失敗しました。")       'キャッチした場合はオープンエラーメッセージ
            End Try
            If adoTbl.Rows.Count = 0 Then                                                           'シートのデータが無し
                Return ("Excel形式のインプットファイルの｢ファイル名｣シートにデータがありません。")
            End If

            For Each Rw In adoTbl.Rows

                With Main
                    ' A row is used only when both key and path are present. A later row with the
                    ' same key overwrites an earlier one.
                    If VarType(Rw(0)) <> VariantType.Null Then            '第1項目がnullでない場合
                        If VarType(Rw(1)) <> VariantType.Null Then            '第2項目がnullでない場合
                            Select Case Rw(0)
                                Case "アウトプットファイル"
                                    .FileExport = Rw(1)
                                Case "Femapモデルファイル"
                                    .FileFemap = Rw(1)
                                Case "床応答ファイル"
                                    .FileTable = Rw(1)
                                Case "JIS梁部材ファイル"
                                    .FileBarPropJis = Rw(1)
                                Case "ユーザー梁部材ファイル"
                                    .FileBarPropUser = Rw(1)
                                Case "チェックリストファイル"
                                    .FileCheck = Rw(1)
                            End Select
                        End If
                    End If
                End With

            Next

            Return ("")

        Catch ex As Exception
            Return ("｢ファイル名｣シートの読込みで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace)
        Finally
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then
                oleAdp.Dispose()
            End If
            oleAdp = Nothing
        End Try

    End Function

    '*** サブルーチン　エクセル形式の入力データからマテリアルデータを読込む ***
    Public Function GetExcelMaterial() As String
        ' Rebuilds the material array from the material sheet. The first row gives column titles,
        ' and each later row with a value in column 2 becomes one record. Cells are matched to
        ' fields by their column title.
        Try
            Dim conSql As String = "SELECT * FROM [マテリアル$]"         'SpreadＳheetのWorksheet名をセット(Sheetの記載方法を間違わない事＝実際のシート名に'$'を付加した名称)
            Dim Rw As DataRow
            Dim Irow As Integer
            Dim ColumnTitle() As String
            '[Sheet名$]で読込む為、エラーは発生しない
            Try
                oleAdp = New OleDbDataAdapter(conSql, oleCon)                               '個別のOleDbDataAdapterをセット
                adoTbl = New DataTable()                                                    '個別のDataTableをセット
                oleAdp.Fill(adoTbl)                                                         '個別のデータアプタからデータをセット、シートが存在しない場合はエラー
            Catch ex As Exception
                Return ("Excel形式インプットファイルの｢マテリアル｣シートのオープンに失敗しました。")       'キャッチした場合はオープンエラーメッセージ
            End Try
            If adoTbl.Rows.Count = 0 Then                                                           'シートのデータが無し
                Return ("Excel形式インプットファイルの｢マテリアル｣シートにデータがありません。")
            End If

            ' Irow starts at -1 so that the first row becomes index 0, the title row. ColumnTitle
            ' gets one slot per table column. Slot 0 is never filled because column 0 is never
            ' read.
            Irow = -1
            ReDim ColumnTitle(adoTbl.Columns.Count - 1)
            num.Material = 0
            ' The count and the whole array are reset, so records from an earlier load cannot
            ' survive. Slot 0 stays at default values because records are numbered from 1.
            Array.Clear(Ma, 0, Ma.Length)

            For Each Rw In adoTbl.Rows
                Irow = Irow + 1

                ' Titles are taken from column 1 onward. A column whose title cell is blank keeps
                ' a Nothing title and matches none of the field names below.
                If Irow = 0 Then                                        'タイトル項目
                    For Ni = 1 To adoTbl.Columns.Count - 1
                        If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                            ColumnTitle(Ni) = Rw(Ni)
                        End If
                    Next
                End If

                If Irow > 0 Then                    '2行目以降　data項目

                    ' The first data row with an empty third column ends the sheet. Rows after it
                    ' are not read even when they hold data.
                    If VarType(Rw(2)) = VariantType.Null Then       '第3列のデータが無い場合は終了
                        Exit For
                    End If

                    ' Counts records from 1, so Ma(1) is the first material. The count also
                    ' becomes the index stored in InIdx.
                    num.Material = num.Material + 1
                    With Ma(num.Material)
                        For Ni = 1 To adoTbl.Columns.Count - 1
                            If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                                Select Case ColumnTitle(Ni)
                                    Case "MID"
                                        .id = Rw(Ni)
                                        ' Records where the material with this id sits in Ma, so
                                        ' later code can go from id to position. An id outside
                                        ' InIdx's bounds throws and ends in the unexpected-error
                                        ' message.
                                        InIdx(.id).Ma = num.Material
                                    Case "タイトル"
                                        .Title = Rw(Ni)
                                    Case "ヤング率"
                                        .Ex = Rw(Ni)
                                    Case "ポアソン比"
                                        .Nuxy = Rw(Ni)
                                    Case "質量密度"
                                        .den = Rw(Ni)
                                End Select
                            ElseIf num.Material <> 1 Then       '1番目以外の全ての項目にないデータは1つ上のデータをコピーする
                                ' Fill-down: a blank cell in any record after the first copies
                                ' that field from the record above. If the first material has ヤング率
                                ' 205000 and the second leaves it blank, the second also gets
                                ' 205000. The id is never copied.
                                Select Case ColumnTitle(Ni)
                                    Case "タイトル"
                                        .Title = Ma(num.Material - 1).Title
                                    Case "ヤング率"
                                        .Ex = Ma(num.Material - 1).Ex
                                    Case "ポアソン比"
                                        .Nuxy = Ma(num.Material - 1).Nuxy
                                    Case "質量密度"
                                        .den = Ma(num.Material - 1).den
                                End Select
                            End If
                        Next
                    End With

                End If

            Next

            ' The count now equals the number of materials read.
            Return ("")

        Catch ex As Exception
            Return ("｢マテリアル｣シートの読込みで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace)
        Finally
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then
                oleAdp.Dispose()
            End If
            oleAdp = Nothing
        End Try

    End Function

    '*** サブルーチン　エクセル形式の入力データから板プロパティデータを読込む ***
    Public Function GetExcelShell() As String
        ' Rebuilds the shell-property array from its sheet, following the same layout as the
        ' material reader. There is one title row, one record per row until column 2 is blank, and
        ' fill-down from the record above.
        Try
            Dim conSql As String = "SELECT * FROM [板プロパティ$]"         'SpreadＳheetのWorksheet名をセット(Sheetの記載方法を間違わない事＝実際のシート名に'$'を付加した名称)
            Dim Rw As DataRow
            Dim Irow As Integer
            Dim ColumnTitle() As String
            '[Sheet名$]で読込む為、エラーは発生しない
            Try
                oleAdp = New OleDbDataAdapter(conSql, oleCon)                               '個別のOleDbDataAdapterをセット
                adoTbl = New DataTable()                                                    '個別のDataTableをセット
                oleAdp.Fill(adoTbl)                                                         '個別のデータアプタからデータをセット、シートが存在しない場合はエラー
            Catch ex As Exception
                Return ("Excel形式インプットファイルの｢板プロパティ｣シートのオープンに失敗しました。")       'キャッチした場合はオープンエラーメッセージ
            End Try
            If adoTbl.Rows.Count = 0 Then                                                           'シートのデータが無し
                Return ("Excel形式インプットファイルの｢板プロパティ｣シートにデータがありません。")
            End If

            Irow = -1
            ReDim ColumnTitle(adoTbl.Columns.Count - 1)
            num.Shell = 0
            ' Clears every slot, so slot 0 and any records left over from a larger earlier sheet
            ' are back at default values.
            Array.Clear(Sh, 0, Sh.Length)

            For Each Rw In adoTbl.Rows
                Irow = Irow + 1

                If Irow = 0 Then                                        'タイトル項目
                    For Ni = 1 To adoTbl.Columns.Count - 1
                        If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                            ColumnTitle(Ni) = Rw(Ni)
                        End If
                    Next
                End If

                If Irow > 0 Then                    '2行目以降　data項目

                    If VarType(Rw(2)) = VariantType.Null Then       '第3列のデータが無い場合は終了
                        Exit For
                    End If

                    num.Shell = num.Shell + 1
                    With Sh(num.Shell)
                        For Ni = 1 To adoTbl.Columns.Count - 1
                            If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                                Select Case ColumnTitle(Ni)
                                    Case "PID"
                                        .id = Rw(Ni)
                                        ' Stores the record's position under its property id,
                                        ' which MID references from other sheets can then resolve.
                                        InIdx(.id).Sh = num.Shell
                                    Case "タイトル"
                                        .Title = Rw(Ni)
                                    Case "MID"
                                        .mid = Rw(Ni)
                                    Case "板厚"
                                        .thic = Rw(Ni)
                                End Select
                            ElseIf num.Shell <> 1 Then       '1番目以外の全ての項目にないデータは1つ上のデータをコピーする
                                ' Title, MID and thickness inherit from the previous record when
                                ' blank. The PID column has no fill-down.
                                Select Case ColumnTitle(Ni)
                                    Case "タイトル"
                                        .Title = Sh(num.Shell - 1).Title
                                    Case "MID"
                                        .mid = Sh(num.Shell - 1).mid
                                    Case "板厚"
                                        .thic = Sh(num.Shell - 1).thic
                                End Select
                            End If
                        Next
                    End With

                End If

            Next

            Return ("")

        Catch ex As Exception
            Return ("｢板プロパティ｣シートの読込みで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace)
        Finally
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then
                oleAdp.Dispose()
            End If
            oleAdp = Nothing
        End Try

    End Function

    '*** サブルーチン　エクセル形式の入力データから梁プロパティデータを読込む ***
    Public Function GetExcelBar(ByVal flagRead As Boolean) As String
        ' Rebuilds the bar-property array. Two header rows give the column titles and the DIMn
        ' tags. Each later row becomes a record until column 2 is blank. Records whose type starts
        ' with J or U take their section values from a lookup file through MdInput.SetBarValue.
        ' Failures are returned with the record number added.
        Try
            Dim Ret As String = ""
            Dim conSql As String = "SELECT * FROM [梁プロパティ$]"         'SpreadＳheetのWorksheet名をセット(Sheetの記載方法を間違わない事＝実際のシート名に'$'を付加した名称)
            Dim Rw As DataRow
            Dim Irow As Integer
            Dim ColumnTitle(), ColumnData() As String
            '[Sheet名$]で読込む為、エラーは発生しない
            Try
                oleAdp = New OleDbDataAdapter(conSql, oleCon)                               '個別のOleDbDataAdapterをセット
                adoTbl = New DataTable()                                                    '個別のDataTableをセット
                oleAdp.Fill(adoTbl)                                                         '個別のデータアプタからデータをセット、シートが存在しない場合はエラー
            Catch ex As Exception
                Return ("Excel形式インプットファイルの｢梁プロパティ｣シートのオープンに失敗しました。")       'キャッチした場合はオープンエラーメッセージ
            End Try
            If adoTbl.Rows.Count = 0 Then                                                           'シートのデータが無し
                Return ("Excel形式インプットファイルの｢梁プロパティ｣シートにデータがありません。")
            End If

            ' Starts at -2 because of the two header rows: -1 is the title row, 0 is the DIM tag
            ' row, and data starts at 1.
            Irow = -2
            ReDim ColumnTitle(adoTbl.Columns.Count - 1)
            ReDim ColumnData(adoTbl.Columns.Count - 1)
            num.Bar = 0
            Array.Clear(Ba, 0, Ba.Length)

            For Each Rw In adoTbl.Rows
                Irow = Irow + 1

                If Irow = -1 Then                                        'タイトル項目
                    For Ni = 1 To adoTbl.Columns.Count - 1
                        If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                            ColumnTitle(Ni) = Rw(Ni)
                        End If
                    Next
                End If

                ' The second header row tags the dimension columns (DIM1 to DIM6). Those columns
                ' are matched by this tag rather than by their title.
                If Irow = 0 Then                                        'データタイプ項目
                    For Ni = 1 To adoTbl.Columns.Count - 1
                        If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                            ColumnData(Ni) = Rw(Ni)
                        End If
                    Next
                End If

                If Irow > 0 Then                    '2行目以降　data項目

                    ' A data row with an empty third column ends the sheet.
                    If VarType(Rw(2)) = VariantType.Null Then       'ＰID項目が無い場合は終了
                        Exit For
                    End If

                    ' FlagDimension is reset to 0 for every record and is raised by a TYPE
                    ' cell in the same row or by an inherited TYPE. It counts how many DIMn values the section
                    ' type uses, and fill-down below copies DIMn only when n is within that
                    ' count. Example: "TUBE" gives 2, so a blank DIM1 or DIM2 cell copies from
                    ' the record above but a blank DIM3 does not.
                    Dim FlagDimension As Integer = 0
                    num.Bar = num.Bar + 1
                    ' Record numbering starts at 1, so Ba(1) is the first bar property.
                    With Ba(num.Bar)
                        For Ni = 1 To adoTbl.Columns.Count - 1
                            ' For a DBNull cell the first test fails and its ToString is empty, so
                            ' a cell counts as present exactly when it is not null.
                            If VarType(Rw(Ni)) <> VariantType.Null OrElse Rw(Ni).ToString.Length <> 0 Then            'データがnullでない場合
                                Select Case ColumnTitle(Ni)
                                    Case "PID"
                                        .id = Rw(Ni)
                                        InIdx(.id).Ba = num.Bar
                                    Case "タイトル"
                                        .Title = Rw(Ni)
                                    Case "MID"
                                        .mid = Rw(Ni)
                                    Case "TYPE"
                                        ' The type is upper-cased so GetBarDimension's shape match and
                                        ' the "J", "U" and "INPUT" tests accept any letter
                                        ' case from the sheet. ToUpper is late-bound, so the
                                        ' TYPE cell must come back as text.
                                        .Type = Rw(Ni).ToUpper()
                                        FlagDimension = GetBarDimension(.Type)
                                    Case Else
                                        ' Reached for any column whose title is not PID, タイトル, MID
                                        ' or TYPE, including untitled DIM columns. It reads .Type,
                                        ' so the TYPE column has to lie left of these columns.
                                        ' Otherwise .Type is still unset here, Substring throws,
                                        ' and the read ends in the unexpected-error message.
                                        If .Type.Substring(0, 1) <> "J" AndAlso .Type.Substring(0, 1) <> "U" Then
                                            ' An "INPUT" type takes its section properties
                                            ' straight from the titled columns. Any other type
                                            ' that does not start with J or U takes DIM1 to DIM6
                                            ' by tag.
                                            If .Type = "INPUT" Then
                                                Select Case ColumnTitle(Ni)
                                                    Case "断面積"
                                                        .a = Rw(Ni)
                                                    Case "断面二次Iz"
                                                        .i1 = Rw(Ni)
                                                    Case "断面二次Iy"
                                                        .i2 = Rw(Ni)
                                                    Case "ねじり定数"
                                                        .j = Rw(Ni)
                                                    Case "NSM"
                                                        .nsm = Rw(Ni)
                                                    Case "C1"
                                                        .c1 = Rw(Ni)
                                                    Case "C2"
                                                        .c2 = Rw(Ni)
                                                    Case "D1"
                                                        .d1 = Rw(Ni)
                                                    Case "D2"
                                                        .d2 = Rw(Ni)
                                                    Case "E1"
                                                        .e1 = Rw(Ni)
                                                    Case "E2"
                                                        .e2 = Rw(Ni)
                                                    Case "F1"
                                                        .f1 = Rw(Ni)
                                                    Case "F2"
                                                        .f2 = Rw(Ni)
                                                    Case "K1"
                                                        .k1 = Rw(Ni)
                                                    Case "K2"
                                                        .k2 = Rw(Ni)
                                                    Case "I12"
                                                        .i12 = Rw(Ni)
                                                End Select
                                            Else
                                                ' Every DIM cell present is stored, even beyond the
                                                ' count GetBarDimension gives for the type. The
                                                ' count limits only the fill-down of blank cells.
                                                Select Case ColumnData(Ni)
                                                    Case "DIM1"
                                                        .di1 = Rw(Ni)
                                                    Case "DIM2"
                                                        .di2 = Rw(Ni)
                                                    Case "DIM3"
                                                        .di3 = Rw(Ni)
                                                    Case "DIM4"
                                                        .di4 = Rw(Ni)
                                                    Case "DIM5"
                                                        .di5 = Rw(Ni)
                                                    Case "DIM6"
                                                        .di6 = Rw(Ni)
                                                End Select
                                            End If
                                        End If
                                End Select
                            ElseIf num.Bar <> 1 Then       '1番目以外の全ての項目にないデータは1つ上のデータをコピーする
                                ' Fill-down for records after the first: a blank cell inherits
                                ' from the previous record, following the same INPUT/DIM split as
                                ' the branch above.
                                Select Case ColumnTitle(Ni)
                                    Case "タイトル"
                                        .Title = Ba(num.Bar - 1).Title
                                    Case "MID"
                                        .mid = Ba(num.Bar - 1).mid
                                    Case "TYPE"
                                        .Type = Ba(num.Bar - 1).Type
                                        ' An inherited type recomputes the DIM count, so later
                                        ' blank DIM cells in the row copy as far as the inherited
                                        ' shape uses.
                                        FlagDimension = GetBarDimension(.Type)
                                    Case Else
                                        If .Type.Substring(0, 1) <> "J" AndAlso .Type.Substring(0, 1) <> "U" Then
                                            If .Type = "INPUT" Then
                                                Select Case ColumnTitle(Ni)
                                                    Case "断面積"
                                                        .a = Ba(num.Bar - 1).a
                                                    Case "断面二次Iz"
                                                        .i1 = Ba(num.Bar - 1).i1
                                                    Case "断面二次Iy"
                                                        .i2 = Ba(num.Bar - 1).i2
                                                    Case "ねじり定数"
                                                        .j = Ba(num.Bar - 1).j
                                                    Case "NSM"
                                                        .nsm = Ba(num.Bar - 1).nsm
                                                    Case "C1"
                                                        .c1 = Ba(num.Bar - 1).c1
                                                    Case "C2"
                                                        .c2 = Ba(num.Bar - 1).c2
                                                    Case "D1"
                                                        .d1 = Ba(num.Bar - 1).d1
                                                    Case "D2"
                                                        .d2 = Ba(num.Bar - 1).d2
                                                    Case "E1"
                                                        .e1 = Ba(num.Bar - 1).e1
                                                    Case "E2"
                                                        .e2 = Ba(num.Bar - 1).e2
                                                    Case "F1"
                                                        .f1 = Ba(num.Bar - 1).f1
                                                    Case "F2"
                                                        .f2 = Ba(num.Bar - 1).f2
                                                    Case "K1"
                                                        .k1 = Ba(num.Bar - 1).k1
                                                    Case "K2"
                                                        .k2 = Ba(num.Bar - 1).k2
                                                    Case "I12"
                                                        .i12 = Ba(num.Bar - 1).i12
                                                End Select
                                            Else
                                                ' A blank DIMn inherits only when n is within
                                                ' FlagDimension. For example, a "ROD" record under
                                                ' an "I" record copies DIM1 but not DIM2 to DIM6.
                                                Select Case ColumnData(Ni)
                                                    Case "DIM1"
                                                        If FlagDimension >= 1 Then
                                                            .di1 = Ba(num.Bar - 1).di1
                                                        End If
                                                    Case "DIM2"
                                                        If FlagDimension >= 2 Then
                                                            .di2 = Ba(num.Bar - 1).di2
                                                        End If
                                                    Case "DIM3"
                                                        If FlagDimension >= 3 Then
                                                            .di3 = Ba(num.Bar - 1).di3
                                                        End If
                                                    Case "DIM4"
                                                        If FlagDimension >= 4 Then
                                                            .di4 = Ba(num.Bar - 1).di4
                                                        End If
                                                    Case "DIM5"
                                                        If FlagDimension >= 5 Then
                                                            .di5 = Ba(num.Bar - 1).di5
                                                        End If
                                                    Case "DIM6"
                                                        If FlagDimension >= 6 Then
                                                            .di6 = Ba(num.Bar - 1).di6
                                                        End If
                                                End Select
                                            End If
                                        End If
                                End Select
                            End If
                        Next

                        ' After all columns are read, a type starting with J and a second letter
                        ' of L, I, C or H is resolved from the JIS lookup data. Any other J type
                        ' gets no resolution here.
                        If .Type.Substring(0, 1) = "J" Then
                            Select Case .Type.Substring(1, 1)
                                Case "L", "I", "C", "H"
                                    ' flagJisBarData is set after the first load attempt, so the
                                    ' JIS file is read at most once. A later bar, or a later call,
                                    ' reuses the data already loaded.
                                    If flagJisBarData = False Then
                                        Dim FileJisBarProp As String = ""
                                        ' The path set in Main wins. The other file-path variable
                                        ' is used only when Main's entry is empty.
                                        If Main.FileBarPropJis.Length <> 0 Then
                                            FileJisBarProp = Main.FileBarPropJis
                                        Else
                                            FileJisBarProp = FileBarPropJis
                                        End If

                                        'JIS梁部材ファイルの読込み
                                        Ret = MdExcelTable.GetFileBarJisData(FileJisBarProp)
                                        If Ret.Length <> 0 Then
                                            If flagRead = True Then
                                                ' This leaves the row loop with Ret still holding
                                                ' the load message, which the final Return then
                                                ' passes back. With flagRead False the code instead
                                                ' goes on, and SetBarValue's result overwrites Ret.
                                                Exit For
                                            End If
                                        End If
                                        flagJisBarData = True
                                    End If
                                    ' Computes this bar's section values from the loaded lookup
                                    ' data, using its record number.
                                    Ret = MdInput.SetBarValue(num.Bar)
                                    ' Success moves straight to the next row. A failure is wrapped
                                    ' with the record number and returned, ending the read.
                                    If Ret.Length = 0 Then
                                        Continue For
                                    Else
                                        Ret = "｢梁プロパティ｣シートの" & num.Bar.ToString() & "番目のデータをチェックして下さい。" & vbLf & Ret
                                    End If
                                    Return Ret
                            End Select
                        ' The user lookup file follows the same rules for U types. Here a load
                        ' failure with flagRead True returns directly.
                        ElseIf .Type.Substring(0, 1) = "U" Then
                            Select Case .Type.Substring(1, 1)
                                Case "L", "I", "C", "H"
                                    ' flagUserBarData works like the JIS flag: it is set after the
                                    ' first attempt, so the user file is read at most once.
                                    If flagUserBarData = False Then
                                        Dim FileUserBarProp As String = ""
                                        If Len(Main.FileBarPropUser) <> 0 Then
                                            FileUserBarProp = Main.FileBarPropUser
                                        Else
                                            FileUserBarProp = FileBarPropUser
                                        End If

                                        'ユーザー梁部材ファイルの読込み
                                        Ret = MdExcelTable.GetFileBarUserData(FileUserBarProp)
                                        If Ret.Length <> 0 Then
                                            If flagRead = True Then
                                                Return Ret
                                            End If
                                        End If
                                        flagUserBarData = True
                                    End If

                                    Ret = MdInput.SetBarValue(num.Bar)
                                    If Ret.Length <> 0 Then
                                        Ret = "｢梁プロパティ｣シートの" & num.Bar.ToString() & "番目のデータをチェックして下さい。" & vbLf & Ret
                                        Return Ret
                                    End If
                            End Select
                        End If
                    End With

                End If

            Next

            ' Ret holds the result of the last lookup step. It is empty when every J or U bar
            ' resolved, or when no bar needed a lookup.
            Return (Ret)

        Catch ex As Exception
            Return ("｢梁プロパティ｣シートの読込みで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace)
        Finally
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then
                oleAdp.Dispose()
            End If
            oleAdp = Nothing
        End Try

    End Function

    '*** サブルーチン　エクセル形式の入力データからポイントデータを読込む ***
    Public Function GetExcelPoint() As String
        ' Rebuilds the point array from the point sheet: one title row, then one record per row
        ' until column 2 is blank. Coordinates, both coordinate systems and the degrees of freedom
        ' inherit from the record above when blank.
        Try
            Dim conSql As String = "SELECT * FROM [ポイント$]"         'SpreadＳheetのWorksheet名をセット(Sheetの記載方法を間違わない事＝実際のシート名に'$'を付加した名称)
            Dim Rw As DataRow
            Dim Irow As Integer
            Dim ColumnTitle() As String
            '[Sheet名$]で読込む為、エラーは発生しない
            Try
                oleAdp = New OleDbDataAdapter(conSql, oleCon)                               '個別のOleDbDataAdapterをセット
                adoTbl = New DataTable()                                                    '個別のDataTableをセット
                oleAdp.Fill(adoTbl)                                                         '個別のデータアプタからデータをセット、シートが存在しない場合はエラー
            Catch ex As Exception
                Return ("Excel形式インプットファイルの｢ポイント｣シートのオープンに失敗しました。")       'キャッチした場合はオープンエラーメッセージ
            End Try
            If adoTbl.Rows.Count = 0 Then                                                           'シートのデータが無し
                Return ("Excel形式インプットファイルの｢ポイント｣シートにデータがありません。")
            End If

            Irow = -1
            ReDim ColumnTitle(adoTbl.Columns.Count - 1)
            num.Point = 0
            Array.Clear(Po, 0, Po.Length)

            For Each Rw In adoTbl.Rows
                Irow = Irow + 1

                If Irow = 0 Then                                        'タイトル項目
                    For Ni = 1 To adoTbl.Columns.Count - 1
                        If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                            ColumnTitle(Ni) = Rw(Ni)
                        End If
                    Next
                End If

                If Irow > 0 Then                    '2行目以降　data項目

                    If VarType(Rw(2)) = VariantType.Null Then       'ＰID項目が無い場合は終了
                        Exit For
                    End If

                    num.Point = num.Point + 1
                    With Po(num.Point)
                        For Ni = 1 To adoTbl.Columns.Count - 1
                            If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                                Select Case ColumnTitle(Ni)
                                    Case "ID"
                                        .id = Rw(Ni)
                                        ' Records where the point with this id sits in Po, so
                                        ' references to points by id can be resolved.
                                        InIdx(.id).Po = num.Point
                                    Case "X"
                                        .x = Rw(Ni)
                                    Case "Y"
                                        .y = Rw(Ni)
                                    Case "Z"
                                        .z = Rw(Ni)
                                    Case "入力座標系"
                                        .cp = Rw(Ni)
                                    Case "拘束座標系"
                                        .cd = Rw(Ni)
                                    Case "自由度"
                                        .ps = Rw(Ni)
                                End Select
                            ElseIf num.Point <> 1 Then       '1番目以外の全ての項目にないデータは1つ上のデータをコピーする
                                ' The ID column is not filled down. Every point row is expected to
                                ' carry its own id.
                                Select Case ColumnTitle(Ni)
                                    Case "X"
                                        .x = Po(num.Point - 1).x
                                    Case "Y"
                                        .y = Po(num.Point - 1).y
                                    Case "Z"
                                        .z = Po(num.Point - 1).z
                                    Case "入力座標系"
                                        .cp = Po(num.Point - 1).cp
                                    Case "拘束座標系"
                                        .cd = Po(num.Point - 1).cd
                                    Case "自由度"
                                        .ps = Po(num.Point - 1).ps
                                End Select
                            End If
                        Next
                    End With
                End If

            Next

            Return ("")

        Catch ex As Exception
            Return ("｢ポイント｣シートの読込みで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace)
        Finally
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then
                oleAdp.Dispose()
            End If
            oleAdp = Nothing
        End Try

    End Function

    '*** サブルーチン　エクセル形式の入力データからラインデータを読込む ***
    Public Function GetExcelLine() As String
        ' Appends line records to the geometry array Gm. It does not rebuild it: num.Geometry is
        ' not reset here, so lines go after whatever Gm already holds. The order in which the
        ' line, curve and surface readers run decides their positions in Gm.
        Try
            Dim conSql As String = "SELECT * FROM [ライン$]"         'SpreadＳheetのWorksheet名をセット(Sheetの記載方法を間違わない事＝実際のシート名に'$'を付加した名称)
            Dim Rw As DataRow
            Dim Irow, Igrc As Integer
            Dim ColumnTitle() As String
            ' Igrc counts only the records read by this call. Fill-down then starts from this
            ' sheet's second record and never copies from the last record of another sheet already
            ' in Gm.
            Igrc = 0
            '[Sheet名$]で読込む為、エラーは発生しない
            Try
                oleAdp = New OleDbDataAdapter(conSql, oleCon)                               '個別のOleDbDataAdapterをセット
                adoTbl = New DataTable()                                                    '個別のDataTableをセット
                oleAdp.Fill(adoTbl)                                                         '個別のデータアプタからデータをセット、シートが存在しない場合はエラー
            Catch ex As Exception
                Return ("Excel形式インプットファイルの｢ライン｣シートのオープンに失敗しました。")       'キャッチした場合はオープンエラーメッセージ
            End Try
            If adoTbl.Rows.Count = 0 Then                                                           'シートのデータが無し
                Return ("Excel形式インプットファイルの｢ライン｣シートにデータがありません。")
            End If

            Irow = -1
            ReDim ColumnTitle(adoTbl.Columns.Count - 1)

            For Each Rw In adoTbl.Rows
                Irow = Irow + 1

                If Irow = 0 Then                                        'タイトル項目
                    For Ni = 1 To adoTbl.Columns.Count - 1
                        If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                            ColumnTitle(Ni) = Rw(Ni)
                        End If
                    Next
                End If

                If Irow > 0 Then                    '2行目以降　data項目

                    If VarType(Rw(2)) = VariantType.Null Then       'ライン番号項目が無い場合は終了
                        Exit For
                    End If

                    ' Continues the shared geometry count, then counts this record for the local
                    ' fill-down rule.
                    num.Geometry = num.Geometry + 1
                    Igrc = Igrc + 1
                    With Gm(num.Geometry)
                        For Ni = 1 To adoTbl.Columns.Count - 1
                            If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                                Select Case ColumnTitle(Ni)
                                    Case "ID"
                                        .id = Rw(Ni)
                                        ' The line type 0 is set only when the ID cell is present.
                                        ' Without an id the record keeps whatever type its Gm slot
                                        ' already held.
                                        .iType = 0
                                        InIdx(.id).Gm = num.Geometry
                                    Case "PID"
                                        .pid = Rw(Ni)
                                    Case "ポイント1"
                                        .p1 = Rw(Ni)
                                    Case "ポイント2"
                                        ' ToUpper is called late-bound on the cell, so the second
                                        ' point cell has to come back as text. A numeric cell
                                        ' would throw.
                                        .p2 = Rw(Ni).ToUpper
                                    Case "分割数"
                                        .dv = Rw(Ni)
                                    Case "オフセットX"
                                        .x = Rw(Ni)
                                    Case "オフセットY"
                                        .y = Rw(Ni)
                                    Case "オフセットZ"
                                        .z = Rw(Ni)
                                End Select
                            ElseIf Igrc <> 1 Then       '1番目以外の全ての項目にないデータは1つ上のデータをコピーする
                                ' The first record of this sheet (Igrc = 1) inherits nothing.
                                ' Later records copy blank fields from the Gm entry just before
                                ' them, which belongs to this sheet.
                                Select Case ColumnTitle(Ni)
                                    Case "PID"
                                        .pid = Gm(num.Geometry - 1).pid
                                    Case "ポイント1"
                                        .p1 = Gm(num.Geometry - 1).p1
                                    Case "ポイント2"
                                        .p2 = Gm(num.Geometry - 1).p2
                                    Case "分割数"
                                        .dv = Gm(num.Geometry - 1).dv
                                    Case "オフセットX"
                                        .x = Gm(num.Geometry - 1).x
                                    Case "オフセットY"
                                        .y = Gm(num.Geometry - 1).y
                                    Case "オフセットZ"
                                        .z = Gm(num.Geometry - 1).z
                                End Select
                            End If
                        Next
                    End With
                End If

            Next

            Return ("")

        Catch ex As Exception
            Return ("｢ライン｣シートの読込みで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace)
        Finally
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then
                oleAdp.Dispose()
            End If
            oleAdp = Nothing
        End Try

    End Function

    '*** サブルーチン　エクセル形式の入力データからカーブデータを読込む ***
    Public Function GetExcelCurve() As String
        ' Appends curve records to Gm after the existing entries, with the same layout as the line
        ' reader plus a third point column. Each record with an id is tagged with type 10.
        Try
            Dim conSql As String = "SELECT * FROM [カーブ$]"         'SpreadＳheetのWorksheet名をセット(Sheetの記載方法を間違わない事＝実際のシート名に'$'を付加した名称)
            Dim Rw As DataRow
            Dim Irow, Igrc As Integer
            Dim ColumnTitle() As String
            Igrc = 0
            '[Sheet名$]で読込む為、エラーは発生しない
            Try
                oleAdp = New OleDbDataAdapter(conSql, oleCon)                               '個別のOleDbDataAdapterをセット
                adoTbl = New DataTable()                                                    '個別のDataTableをセット
                oleAdp.Fill(adoTbl)                                                         '個別のデータアプタからデータをセット、シートが存在しない場合はエラー
            Catch ex As Exception
                Return ("Excel形式インプットファイルの｢カーブ｣シートのオープンに失敗しました。")       'キャッチした場合はオープンエラーメッセージ
            End Try
            If adoTbl.Rows.Count = 0 Then                                                           'シートのデータが無し
                Return ("Excel形式インプットファイルの｢カーブ｣シートにデータがありません。")
            End If

            Irow = -1
            ReDim ColumnTitle(adoTbl.Columns.Count - 1)

            For Each Rw In adoTbl.Rows
                Irow = Irow + 1

                If Irow = 0 Then                                        'タイトル項目
                    For Ni = 1 To adoTbl.Columns.Count - 1
                        If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                            ColumnTitle(Ni) = Rw(Ni)
                        End If
                    Next
                End If

                If Irow > 0 Then                    '2行目以降　data項目

                    If VarType(Rw(2)) = VariantType.Null Then       'カーブ番号項目が無い場合は終了
                        Exit For
                    End If

                    ' As with lines, num.Geometry carries on from earlier readers and Igrc
                    ' restarts at 0 for this sheet.
                    num.Geometry = num.Geometry + 1
                    Igrc = Igrc + 1
                    With Gm(num.Geometry)
                        For Ni = 1 To adoTbl.Columns.Count - 1
                            If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                                Select Case ColumnTitle(Ni)
                                    Case "ID"
                                        .id = Rw(Ni)
                                        .iType = 10             'カーブはiType＝10とする
                                        InIdx(.id).Gm = num.Geometry
                                    Case "PID"
                                        .pid = Rw(Ni)
                                    Case "ポイント1"
                                        .p1 = Rw(Ni)
                                    Case "ポイント2"
                                        ' Both the second and third point cells are upper-cased
                                        ' late-bound, so they have to read back as text.
                                        .p2 = Rw(Ni).ToUpper
                                    Case "ポイント3"
                                        .p3 = Rw(Ni).ToUpper
                                    Case "分割数"
                                        .dv = Rw(Ni)
                                    Case "オフセットX"
                                        .x = Rw(Ni)
                                    Case "オフセットY"
                                        .y = Rw(Ni)
                                    Case "オフセットZ"
                                        .z = Rw(Ni)
                                End Select
                            ElseIf Igrc <> 1 Then       '1番目以外の全ての項目にないデータは1つ上のデータをコピーする
                                Select Case ColumnTitle(Ni)
                                    Case "PID"
                                        .pid = Gm(num.Geometry - 1).pid
                                    Case "ポイント1"
                                        .p1 = Gm(num.Geometry - 1).p1
                                    Case "ポイント2"
                                        .p2 = Gm(num.Geometry - 1).p2
                                    Case "ポイント3"
                                        .p3 = Gm(num.Geometry - 1).p3
                                    Case "分割数"
                                        .dv = Gm(num.Geometry - 1).dv
                                    Case "オフセットX"
                                        .x = Gm(num.Geometry - 1).x
                                    Case "オフセットY"
                                        .y = Gm(num.Geometry - 1).y
                                    Case "オフセットZ"
                                        .z = Gm(num.Geometry - 1).z
                                End Select
                            End If
                        Next
                    End With
                End If

            Next

            Return ("")

        Catch ex As Exception
            Return ("｢カーブ｣シートの読込みで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace)
        Finally
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then
                oleAdp.Dispose()
            End If
            oleAdp = Nothing
        End Try

    End Function

    '*** サブルーチン　エクセル形式の入力データからサーフェイスデータを読込む ***
    Public Function GetExcelSurface() As String
        ' Appends surface records to Gm. Each record has an id, a PID and a variable-length list
        ' of line ids taken from every other non-blank cell in the row. The surface type field is
        ' not set here.
        Dim LidList() As Integer
        Try
            Dim conSql As String = "SELECT * FROM [サーフェイス$]"         'SpreadＳheetのWorksheet名をセット(Sheetの記載方法を間違わない事＝実際のシート名に'$'を付加した名称)
            Dim Rw As DataRow
            Dim Irow, Li, Igrc As Integer
            Igrc = 0
            Dim ColumnTitle() As String
            '[Sheet名$]で読込む為、エラーは発生しない
            Try
                oleAdp = New OleDbDataAdapter(conSql, oleCon)                               '個別のOleDbDataAdapterをセット
                adoTbl = New DataTable()                                                    '個別のDataTableをセット
                oleAdp.Fill(adoTbl)                                                         '個別のデータアプタからデータをセット、シートが存在しない場合はエラー
            Catch ex As Exception
                Return ("Excel形式インプットファイルの｢サーフェイス｣シートのオープンに失敗しました。")       'キャッチした場合はオープンエラーメッセージ
            End Try
            If adoTbl.Rows.Count = 0 Then                                                           'シートのデータが無し
                Return ("Excel形式インプットファイルの｢サーフェイス｣シートにデータがありません。")
            End If

            Irow = -1
            ReDim ColumnTitle(adoTbl.Columns.Count - 1)

            For Each Rw In adoTbl.Rows
                Irow = Irow + 1

                If Irow = 0 Then                                        'タイトル項目
                    For Ni = 1 To adoTbl.Columns.Count - 1
                        If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                            ColumnTitle(Ni) = Rw(Ni)
                        End If
                    Next
                End If

                If Irow > 0 Then                    '2行目以降　data項目

                    If VarType(Rw(2)) = VariantType.Null Then       'サーフェイス番号項目が無い場合は終了
                        Exit For
                    End If
                    num.Geometry = num.Geometry + 1
                    Igrc = Igrc + 1
                    ' The list and its index are reset for each record, so line ids never carry
                    ' over from the row above.
                    Li = -1
                    LidList = Nothing
                    With Gm(num.Geometry)
                        For Ni = 1 To adoTbl.Columns.Count - 1
                            If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                                Select Case ColumnTitle(Ni)
                                    Case "ID"
                                        .id = Rw(Ni)
                                        InIdx(.id).Gm = num.Geometry
                                    Case "PID"
                                        .pid = Rw(Ni)
                                    Case Else
                                        'ラインリストの場合は任意数の列にラインIDが入る
                                        Li = Li + 1
                                        ReDim Preserve LidList(Li)
                                        LidList(Li) = Rw(Ni)
                                End Select
                            ElseIf Igrc <> 1 Then       '1番目以外の全ての項目にないデータは1つ上のデータをコピーする
                                ' Only PID inherits from the record above. The line list does not.
                                Select Case ColumnTitle(Ni)
                                    Case "PID"
                                        .pid = Gm(num.Geometry - 1).pid
                                End Select
                            End If
                        Next
                        ' A row with no line cells stores Nothing rather than an empty array.
                        .lid = LidList
                    End With
                End If

            Next

            Return ("")

        Catch ex As Exception
            Return ("｢サーフェイス｣シートの読込みで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace)
        Finally
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then
                oleAdp.Dispose()
            End If
            oleAdp = Nothing
        End Try

    End Function

    '*** サブルーチン　エクセル形式の入力データから節点質量データを読込む ***
    Public Function GetExcelMass() As String
        ' Rebuilds the node-mass array. A title row and a tag row come first, then one record per
        ' row until column 2 is blank. The offset is split across a titled X column and untitled Y
        ' and Z columns.
        Try
            Dim conSql As String = "SELECT * FROM [節点質量$]"         'SpreadＳheetのWorksheet名をセット(Sheetの記載方法を間違わない事＝実際のシート名に'$'を付加した名称)
            Dim Rw As DataRow
            Dim Irow As Integer
            Dim ColumnTitle(), ColumnData() As String
            '[Sheet名$]で読込む為、エラーは発生しない
            Try
                oleAdp = New OleDbDataAdapter(conSql, oleCon)                               '個別のOleDbDataAdapterをセット
                adoTbl = New DataTable()                                                    '個別のDataTableをセット
                oleAdp.Fill(adoTbl)                                                         '個別のデータアプタからデータをセット、シートが存在しない場合はエラー
            Catch ex As Exception
                Return ("Excel形式インプットファイルの｢節点質量｣シートのオープンに失敗しました。")       'キャッチした場合はオープンエラーメッセージ
            End Try
            If adoTbl.Rows.Count = 0 Then                                                           'シートのデータが無し
                Return ("Excel形式インプットファイルの｢節点質量｣シートにデータがありません。")
            End If

            ' Irow starts at -2 because this sheet has two header rows: row -1 holds the
            ' column titles and row 0 holds the Y and Z tags of the untitled offset columns,
            ' so the first record is the third sheet row.
            Irow = -2
            ReDim ColumnTitle(adoTbl.Columns.Count - 1)
            ReDim ColumnData(adoTbl.Columns.Count - 1)
            num.Mass = 0
            Array.Clear(Ms, 0, Ms.Length)

            For Each Rw In adoTbl.Rows
                Irow = Irow + 1

                If Irow = -1 Then                                        'タイトル項目
                    For Ni = 1 To adoTbl.Columns.Count - 1
                        If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                            ColumnTitle(Ni) = Rw(Ni)
                        End If
                    Next
                End If

                ' In the second header row the untitled offset columns carry Y and Z, which are
                ' matched below.
                If Irow = 0 Then                                        'スカラー項目
                    For Ni = 1 To adoTbl.Columns.Count - 1
                        If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                            ColumnData(Ni) = Rw(Ni)
                        End If
                    Next
                End If

                If Irow > 0 Then                    '2行目以降　data項目

                    If VarType(Rw(2)) = VariantType.Null Then       '第3列のデータが無い場合は終了
                        Exit For
                    End If
                    num.Mass = num.Mass + 1
                    With Ms(num.Mass)
                        For Ni = 1 To adoTbl.Columns.Count - 1
                            If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                                Select Case ColumnTitle(Ni)
                                    Case "ID"
                                        .id = Rw(Ni)
                                        InIdx(.id).Ms = num.Mass
                                    Case "ポイントID"
                                        .p = Rw(Ni)
                                    Case "質量"
                                        .Mass = Rw(Ni)
                                    Case "オフセット"
                                        .Offx = Rw(Ni)
                                    ' An untitled column keeps Nothing in ColumnTitle, and Visual
                                    ' Basic treats Nothing as equal to "" in this string
                                    ' comparison. So untitled columns arrive here and the tag row
                                    ' decides between Y and Z.
                                    Case ""
                                        Select Case ColumnData(Ni)
                                            Case "Y"
                                                .Offy = Rw(Ni)
                                            Case "Z"
                                                .Offz = Rw(Ni)
                                        End Select
                                End Select
                            ElseIf num.Mass <> 0 Then       '1番目以外の全ての項目にないデータは1つ上のデータをコピーする
                                ' num.Mass is at least 1 here, so this branch also runs for the
                                ' first record. A blank cell there copies from slot 0, which
                                ' Array.Clear left at default values.
                                Select Case ColumnTitle(Ni)
                                    Case "ポイントID"
                                        .p = Ms(num.Mass - 1).p
                                    Case "質量"
                                        .Mass = Ms(num.Mass - 1).Mass
                                    Case "オフセット"
                                        .Offx = Ms(num.Mass - 1).Offx
                                    Case ""
                                        Select Case ColumnData(Ni)
                                            Case "Y"
                                                .Offy = Ms(num.Mass - 1).Offy
                                            Case "Z"
                                                .Offz = Ms(num.Mass - 1).Offz
                                        End Select
                                End Select
                            End If
                        Next
                    End With
                End If

            Next

            Return ("")

        Catch ex As Exception
            Return ("｢節点質量｣シートの読込みで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace)
        Finally
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then
                oleAdp.Dispose()
            End If
            oleAdp = Nothing
        End Try

    End Function

    '*** サブルーチン　エクセル形式の入力データから剛体要素データを読込む ***
    Public Function GetExcelRigid() As String
        ' Rebuilds the rigid-element array. Each record has a type, id, main point, two DOF
        ' fields, a factor, and a variable-length list of sub-points from all other non-blank
        ' cells in the row.
        Dim SubpList() As Integer
        Try
            Dim conSql As String = "SELECT * FROM [剛体要素$]"         'SpreadＳheetのWorksheet名をセット(Sheetの記載方法を間違わない事＝実際のシート名に'$'を付加した名称)
            Dim Rw As DataRow
            Dim Irow, Li As Integer
            Dim ColumnTitle() As String
            '[Sheet名$]で読込む為、エラーは発生しない
            Try
                oleAdp = New OleDbDataAdapter(conSql, oleCon)                               '個別のOleDbDataAdapterをセット
                adoTbl = New DataTable()                                                    '個別のDataTableをセット
                oleAdp.Fill(adoTbl)                                                         '個別のデータアプタからデータをセット、シートが存在しない場合はエラー
            Catch ex As Exception
                Return ("Excel形式インプットファイルの｢剛体要素｣シートのオープンに失敗しました。")       'キャッチした場合はオープンエラーメッセージ
            End Try
            If adoTbl.Rows.Count = 0 Then                                                           'シートのデータが無し
                Return ("Excel形式インプットファイルの｢剛体要素｣シートにデータがありません。")
            End If

            Irow = -1
            ReDim ColumnTitle(adoTbl.Columns.Count - 1)
            num.Rigid = 0
            Array.Clear(Rb, 0, Rb.Length)

            For Each Rw In adoTbl.Rows
                Irow = Irow + 1

                If Irow = 0 Then                                        'タイトル項目
                    For Ni = 1 To adoTbl.Columns.Count - 1
                        If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                            ColumnTitle(Ni) = Rw(Ni)
                        End If
                    Next
                End If

                If Irow > 0 Then                    '2行目以降　data項目

                    If VarType(Rw(2)) = VariantType.Null Then       '第3列のデータが無い場合は終了
                        Exit For
                    End If
                    num.Rigid = num.Rigid + 1
                    Li = -1
                    SubpList = Nothing
                    With Rb(num.Rigid)
                        For Ni = 1 To adoTbl.Columns.Count - 1
                            If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                                Select Case ColumnTitle(Ni)
                                    Case "TYPE"
                                        .Type = Rw(Ni)
                                        ' The element is recorded in InIdx under .id as it stands
                                        ' when the TYPE cell is read. The ID column therefore has
                                        ' to lie left of TYPE for the current row's id to be used.
                                        InIdx(.id).Rb = num.Rigid       'IDは先に設定しているものとする
                                    Case "ID"
                                        .id = Rw(Ni)
                                    Case "ポイントID"
                                        .MainId = Rw(Ni)
                                    Case "自由度1"
                                        .comp1 = Rw(Ni)
                                    Case "係数"
                                        .Factor = Rw(Ni)
                                    Case "自由度2"
                                        .comp2 = Rw(Ni)
                                    ' Every other non-blank cell, including untitled columns, is
                                    ' appended to the sub-point list in column order.
                                    Case Else
                                        Li = Li + 1
                                        ReDim Preserve SubpList(Li)
                                        SubpList(Li) = Rw(Ni)
                                End Select
                            ElseIf num.Rigid <> 0 Then       '1番目以外の全ての項目にないデータは1つ上のデータをコピーする
                                ' As in the mass reader, the count is at least 1 here, so blank
                                ' cells in the first record copy default values from slot 0. An
                                ' inherited TYPE also registers the record in InIdx.
                                Select Case ColumnTitle(Ni)
                                    Case "TYPE"
                                        .Type = Rb(num.Rigid - 1).Type
                                        InIdx(.id).Rb = num.Rigid
                                    Case "ポイントID"
                                        .MainId = Rb(num.Rigid - 1).MainId
                                    Case "自由度1"
                                        .comp1 = Rb(num.Rigid - 1).comp1
                                    Case "係数"
                                        .Factor = Rb(num.Rigid - 1).Factor
                                    Case "自由度2"
                                        .comp2 = Rb(num.Rigid - 1).comp2
                                End Select
                            End If
                        Next
                        ' A row with no sub-point cells stores Nothing.
                        .Subp = SubpList
                    End With
                End If

            Next

            Return ("")

        Catch ex As Exception
            Return ("｢剛体要素｣シートの読込みで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace)
        Finally
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then
                oleAdp.Dispose()
            End If
            oleAdp = Nothing
        End Try

    End Function

    '*** サブルーチン　エクセル形式の入力データから多点拘束データを読込む ***
    Public Function GetExcelCupling() As String
        ' Rebuilds the multi-point-constraint array. Unlike most readers it has no column-2 test:
        ' the first row with no cell at all ends the sheet. Records are not registered in InIdx.
        Try
            Dim conSql As String = "SELECT * FROM [多点拘束$]"         'SpreadＳheetのWorksheet名をセット(Sheetの記載方法を間違わない事＝実際のシート名に'$'を付加した名称)
            Dim Rw As DataRow
            Dim Irow As Integer
            Dim ColumnTitle() As String
            '[Sheet名$]で読込む為、エラーは発生しない
            Try
                oleAdp = New OleDbDataAdapter(conSql, oleCon)                               '個別のOleDbDataAdapterをセット
                adoTbl = New DataTable()                                                    '個別のDataTableをセット
                oleAdp.Fill(adoTbl)                                                         '個別のデータアプタからデータをセット、シートが存在しない場合はエラー
            Catch ex As Exception
                Return ("Excel形式インプットファイルの｢多点拘束｣シートのオープンに失敗しました。")       'キャッチした場合はオープンエラーメッセージ
            End Try
            If adoTbl.Rows.Count = 0 Then                                                           'シートのデータが無し
                Return ("Excel形式インプットファイルの｢多点拘束｣シートにデータがありません。")
            End If

            Irow = -1
            ReDim ColumnTitle(adoTbl.Columns.Count - 1)
            num.Mpc = 0
            Array.Clear(Mp, 0, Mp.Length)

            For Each Rw In adoTbl.Rows
                Irow = Irow + 1

                If Irow = 0 Then                                        'タイトル項目
                    For Ni = 1 To adoTbl.Columns.Count - 1
                        If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                            ColumnTitle(Ni) = Rw(Ni)
                        End If
                    Next
                End If

                If Irow > 0 Then                    '2行目以降　data項目

                    '空白の行は読込まない
                    Dim flag As Boolean = False
                    ' The record is counted before anyone knows whether the row is empty. The
                    ' blank-row test after the column loop undoes this.
                    num.Mpc = num.Mpc + 1
                    With Mp(num.Mpc)
                        For Ni = 1 To adoTbl.Columns.Count - 1
                            If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                                Select Case ColumnTitle(Ni)
                                    Case "ID"
                                        .id = Rw(Ni)
                                    Case "MID"
                                        .mid = Rw(Ni)
                                    Case "スカラーID"
                                        .sp = Rw(Ni)
                                    Case "自由度"
                                        .comp = Rw(Ni)
                                End Select
                                ' Set by any non-blank cell in the row, including cells whose
                                ' title matches no field.
                                flag = True
                            ElseIf num.Mpc <> 0 Then       '1番目以外の全ての項目にないデータは1つ上のデータをコピーする
                                Select Case ColumnTitle(Ni)
                                    Case "MID"
                                        .mid = Mp(num.Mpc - 1).mid
                                    Case "スカラーID"
                                        .sp = Mp(num.Mpc - 1).sp
                                    Case "自由度"
                                        .comp = Mp(num.Mpc - 1).comp
                                End Select
                            End If
                        Next
                        ' An all-blank row rolls the count back and ends the read. Fill-down may
                        ' already have written into that slot, but the count no longer covers it.
                        If flag = False Then
                            num.Mpc = num.Mpc - 1
                            Exit For
                        End If
                    End With
                End If

            Next

            Return ("")

        Catch ex As Exception
            Return ("｢多点拘束｣シートの読込みで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace)
        Finally
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then
                oleAdp.Dispose()
            End If
            oleAdp = Nothing
        End Try

    End Function

    '*** サブルーチン　エクセル形式の入力データからサポートデータを読込む ***
    Public Function GetExcelSupport() As String
        ' Rebuilds the support array. Every row after the title row becomes a record: there is no
        ' end-of-data test. Records are not registered in InIdx.
        Try
            Dim conSql As String = "SELECT * FROM [サポート$]"         'SpreadＳheetのWorksheet名をセット(Sheetの記載方法を間違わない事＝実際のシート名に'$'を付加した名称)
            Dim Rw As DataRow
            Dim Irow As Integer
            Dim ColumnTitle() As String
            '[Sheet名$]で読込む為、エラーは発生しない
            Try
                oleAdp = New OleDbDataAdapter(conSql, oleCon)                               '個別のOleDbDataAdapterをセット
                adoTbl = New DataTable()                                                    '個別のDataTableをセット
                oleAdp.Fill(adoTbl)                                                         '個別のデータアプタからデータをセット、シートが存在しない場合はエラー
            Catch ex As Exception
                Return ("Excel形式インプットファイルの｢サポート｣シートのオープンに失敗しました。")       'キャッチした場合はオープンエラーメッセージ
            End Try
            If adoTbl.Rows.Count = 0 Then                                                           'シートのデータが無し
                Return ("Excel形式インプットファイルの｢サポート｣シートにデータがありません。")
            End If

            Irow = -1
            ReDim ColumnTitle(adoTbl.Columns.Count - 1)
            num.Support = 0
            Array.Clear(Vs, 0, Vs.Length)

            For Each Rw In adoTbl.Rows
                Irow = Irow + 1

                If Irow = 0 Then                                        'タイトル項目
                    For Ni = 1 To adoTbl.Columns.Count - 1
                        If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                            ColumnTitle(Ni) = Rw(Ni)
                        End If
                    Next
                End If

                If Irow > 0 Then                    '2行目以降　data項目

                    ' Even a row with no cells becomes a record. Its 自由度 is then filled down from
                    ' the record above.
                    num.Support = num.Support + 1
                    With Vs(num.Support)
                        For Ni = 1 To adoTbl.Columns.Count - 1
                            If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                                Select Case ColumnTitle(Ni)
                                    Case "仮想支持節点"
                                        .id = Rw(Ni)
                                    Case "自由度"
                                        .comp = Rw(Ni)
                                End Select
                            ElseIf num.Support <> 1 Then       '1番目以外の全ての項目にないデータは1つ上のデータをコピーする
                                ' A blank 自由度 copies from the previous record. The num.Support <>
                                ' 1 check keeps the first record from copying.
                                Select Case ColumnTitle(Ni)
                                    Case "MID"
                                        .id = Vs(num.Support - 1).id
                                    Case "自由度"
                                        .comp = Vs(num.Support - 1).comp
                                End Select
                            End If
                        Next
                    End With
                End If

            Next

            Return ("")

        Catch ex As Exception
            Return ("｢サポート｣シートの読込みで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace)
        Finally
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then
                oleAdp.Dispose()
            End If
            oleAdp = Nothing
        End Try

    End Function

    '*** サブルーチン　エクセル形式の入力データから拘束条件データを読込む ***
    Public Function GetExcelBoundary() As String
        ' Rebuilds the boundary-condition array. Each record has a type code, id, SID, DOF, plane
        ' coordinate, and a variable-length point list from all other non-blank cells in the row.
        Dim PointList() As Integer
        Try
            Dim conSql As String = "SELECT * FROM [拘束条件$]"         'SpreadＳheetのWorksheet名をセット(Sheetの記載方法を間違わない事＝実際のシート名に'$'を付加した名称)
            Dim Rw As DataRow
            Dim Irow, Li As Integer
            Dim ColumnTitle() As String
            '[Sheet名$]で読込む為、エラーは発生しない
            Try
                oleAdp = New OleDbDataAdapter(conSql, oleCon)                               '個別のOleDbDataAdapterをセット
                adoTbl = New DataTable()                                                    '個別のDataTableをセット
                oleAdp.Fill(adoTbl)                                                         '個別のデータアプタからデータをセット、シートが存在しない場合はエラー
            Catch ex As Exception
                Return ("Excel形式インプットファイルの｢拘束条件｣シートのオープンに失敗しました。")       'キャッチした場合はオープンエラーメッセージ
            End Try
            If adoTbl.Rows.Count = 0 Then                                                           'シートのデータが無し
                Return ("Excel形式インプットファイルの｢拘束条件｣シートにデータがありません。")
            End If

            Irow = -1
            ReDim ColumnTitle(adoTbl.Columns.Count - 1)
            num.Boundary = 0
            Array.Clear(Bc, 0, Bc.Length)

            For Each Rw In adoTbl.Rows
                Irow = Irow + 1

                If Irow = 0 Then                                        'タイトル項目
                    For Ni = 1 To adoTbl.Columns.Count - 1
                        If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                            ColumnTitle(Ni) = Rw(Ni)
                        End If
                    Next
                End If

                If Irow > 0 Then                    '2行目以降　data項目

                    If VarType(Rw(2)) = VariantType.Null Then       '第3列のデータが無い場合は終了
                        Exit For
                    End If
                    num.Boundary = num.Boundary + 1
                    Li = -1
                    PointList = Nothing
                    With Bc(num.Boundary)
                        For Ni = 1 To adoTbl.Columns.Count - 1
                            If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                                Select Case ColumnTitle(Ni)
                                    Case "TYPE"
                                        ' The TYPE letter selects the type code. X, Y and Z give
                                        ' code 0 and keep the letter as the axis; P gives 1, C
                                        ' gives 2 and S gives 3. Any other value leaves the code
                                        ' as it was, which is the default after Array.Clear.
                                        Select Case Rw(Ni)
                                            Case "X", "Y", "Z"
                                                .iType = 0
                                                .axis = Rw(Ni)
                                            Case "P"
                                                .iType = 1
                                            Case "C"
                                                .iType = 2
                                            Case "S"
                                                .iType = 3
                                        End Select
                                    Case "ID"
                                        .id = Rw(Ni)
                                    Case "SID"
                                        .sid = Rw(Ni)
                                    Case "自由度"
                                        .comp = Rw(Ni)
                                    Case "面座標値"
                                        .coord = Rw(Ni)
                                    ' Non-blank cells under any other title, or with no title, are
                                    ' collected as point ids in column order.
                                    Case Else
                                        Li = Li + 1
                                        ReDim Preserve PointList(Li)
                                        PointList(Li) = Rw(Ni)
                                End Select
                            ElseIf num.Boundary <> 0 Then       '1番目以外の全ての項目にないデータは1つ上のデータをコピーする
                                ' An inherited TYPE copies both the code and the axis, so an X/Y/Z
                                ' record's axis carries down with it.
                                Select Case ColumnTitle(Ni)
                                    Case "TYPE"
                                        .iType = Bc(num.Boundary - 1).iType
                                        .axis = Bc(num.Boundary - 1).axis
                                    Case "SID"
                                        .sid = Bc(num.Boundary - 1).sid
                                    Case "自由度"
                                        .comp = Bc(num.Boundary - 1).comp
                                    Case "面座標値"
                                        .coord = Bc(num.Boundary - 1).coord
                                End Select
                            End If
                        Next
                        ' A row with no point cells stores Nothing.
                        .p = PointList
                    End With
                End If

            Next

            Return ("")

        Catch ex As Exception
            Return ("｢拘束条件｣シートの読込みで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace)
        Finally
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then
                oleAdp.Dispose()
            End If
            oleAdp = Nothing
        End Try

    End Function

    '*** サブルーチン　エクセル形式の入力データから静解析データを読込む ***
    Public Function GetExcelLoad() As String
        ' Rebuilds the static-load array: one title row, then one record per row until column 2 is
        ' blank. Here LID also inherits from the record above, so several load rows can share one
        ' id.
        Try
            Dim conSql As String = "SELECT * FROM [静解析$]"         'SpreadＳheetのWorksheet名をセット(Sheetの記載方法を間違わない事＝実際のシート名に'$'を付加した名称)
            Dim Rw As DataRow
            Dim Irow As Integer
            Dim ColumnTitle() As String
            '[Sheet名$]で読込む為、エラーは発生しない
            Try
                oleAdp = New OleDbDataAdapter(conSql, oleCon)                               '個別のOleDbDataAdapterをセット
                adoTbl = New DataTable()                                                    '個別のDataTableをセット
                oleAdp.Fill(adoTbl)                                                         '個別のデータアプタからデータをセット、シートが存在しない場合はエラー
            Catch ex As Exception
                Return ("Excel形式インプットファイルの｢静解析｣シートのオープンに失敗しました。")       'キャッチした場合はオープンエラーメッセージ
            End Try
            If adoTbl.Rows.Count = 0 Then                                                           'シートのデータが無し
                Return ("Excel形式インプットファイルの｢静解析｣シートにデータがありません。")
            End If

            Irow = -1
            ReDim ColumnTitle(adoTbl.Columns.Count - 1)
            num.Load = 0
            Array.Clear(Lo, 0, Lo.Length)

            For Each Rw In adoTbl.Rows
                Irow = Irow + 1

                If Irow = 0 Then                                        'タイトル項目
                    For Ni = 1 To adoTbl.Columns.Count - 1
                        If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                            ColumnTitle(Ni) = Rw(Ni)
                        End If
                    Next

                End If

                If Irow > 0 Then                    '2行目以降　data項目

                    If VarType(Rw(2)) = VariantType.Null Then       '第3列のデータが無い場合は終了
                        Exit For
                    End If
                    num.Load = num.Load + 1
                    With Lo(num.Load)
                        For Ni = 1 To adoTbl.Columns.Count - 1
                            If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                                Select Case ColumnTitle(Ni)
                                    Case "TYPE"
                                        .Type = Rw(Ni)
                                    Case "LID"
                                        .id = Rw(Ni)
                                    Case "荷重"
                                        .sc = Rw(Ni)
                                    Case "荷重X"
                                        .Loadx = Rw(Ni)
                                    Case "荷重Y"
                                        .Loady = Rw(Ni)
                                    Case "荷重Z"
                                        .Loadz = Rw(Ni)
                                End Select
                            ElseIf num.Load <> 0 Then       '1番目以外の全ての項目にないデータは1つ上のデータをコピーする
                                ' The count is at least 1 in this branch, so blank cells in the
                                ' first record copy default values from slot 0.
                                Select Case ColumnTitle(Ni)
                                    Case "TYPE"
                                        .Type = Lo(num.Load - 1).Type
                                    Case "LID"
                                        .id = Lo(num.Load - 1).id
                                    Case "荷重"
                                        .sc = Lo(num.Load - 1).sc
                                    Case "荷重X"
                                        .Loadx = Lo(num.Load - 1).Loadx
                                    Case "荷重Y"
                                        .Loady = Lo(num.Load - 1).Loady
                                    Case "荷重Z"
                                        .Loadz = Lo(num.Load - 1).Loadz
                                End Select
                            End If
                        Next
                    End With
                End If

            Next

            Return ("")

        Catch ex As Exception
            Return ("｢静解析｣シートの読込みで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace)
        Finally
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then
                oleAdp.Dispose()
            End If
            oleAdp = Nothing
        End Try

    End Function

    '*** サブルーチン　エクセル形式の入力データから固有値解析データを読込む ***
    Public Function GetExcelMode() As String
        ' Rebuilds the eigenvalue-settings array from the METHOD id and the maximum-frequency
        ' column. Only the frequency inherits from the record above.
        Try
            Dim conSql As String = "SELECT * FROM [固有値解析$]"         'SpreadＳheetのWorksheet名をセット(Sheetの記載方法を間違わない事＝実際のシート名に'$'を付加した名称)
            Dim Rw As DataRow
            Dim Irow As Integer
            Dim ColumnTitle() As String
            '[Sheet名$]で読込む為、エラーは発生しない
            Try
                oleAdp = New OleDbDataAdapter(conSql, oleCon)                               '個別のOleDbDataAdapterをセット
                adoTbl = New DataTable()                                                    '個別のDataTableをセット
                oleAdp.Fill(adoTbl)                                                         '個別のデータアプタからデータをセット、シートが存在しない場合はエラー
            Catch ex As Exception
                Return ("Excel形式インプットファイルの｢固有値解析｣シートのオープンに失敗しました。")       'キャッチした場合はオープンエラーメッセージ
            End Try
            If adoTbl.Rows.Count = 0 Then                                                           'シートのデータが無し
                Return ("Excel形式インプットファイルの｢固有値解析｣シートにデータがありません。")
            End If

            Irow = -1
            ReDim ColumnTitle(adoTbl.Columns.Count - 1)
            num.Eigen = 0
            Array.Clear(Eg, 0, Eg.Length)

            For Each Rw In adoTbl.Rows
                Irow = Irow + 1

                If Irow = 0 Then                                        'タイトル項目
                    For Ni = 1 To adoTbl.Columns.Count - 1
                        If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                            ColumnTitle(Ni) = Rw(Ni)
                        End If
                    Next
                End If

                If Irow > 0 Then                    '2行目以降　data項目

                    If VarType(Rw(2)) = VariantType.Null Then       '第3列のデータが無い場合は終了
                        Exit For
                    End If
                    num.Eigen = num.Eigen + 1
                    With Eg(num.Eigen)
                        For Ni = 1 To adoTbl.Columns.Count - 1
                            If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                                Select Case ColumnTitle(Ni)
                                    ' METHOD is stored as the record id. The analysis-set reader
                                    ' refers to it through Main.Meth.
                                    Case "METHOD"
                                        .id = Rw(Ni)
                                    Case "最高周波数"
                                        .FreqMax = Rw(Ni)
                                End Select
                            ElseIf num.Eigen <> 0 Then       '1番目以外の全ての項目にないデータは1つ上のデータをコピーする
                                Select Case ColumnTitle(Ni)
                                    Case "最高周波数"
                                        .FreqMax = Eg(num.Eigen - 1).FreqMax
                                End Select
                            End If
                        Next
                    End With
                End If

            Next

            Return ("")

        Catch ex As Exception
            Return ("｢固有値解析｣シートの読込みで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace)
        Finally
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then
                oleAdp.Dispose()
            End If
            oleAdp = Nothing
        End Try

    End Function

    '*** サブルーチン　エクセル形式の入力データから動解析データを読込む ***
    Public Function GetExcelDload() As String
        ' Rebuilds the dynamic-load array: one title row, then one record per row until column 2
        ' is blank. All fields except the DLOAD id inherit from the record above when blank.
        Try
            Dim conSql As String = "SELECT * FROM [動解析$]"         'SpreadＳheetのWorksheet名をセット(Sheetの記載方法を間違わない事＝実際のシート名に'$'を付加した名称)
            Dim Rw As DataRow
            Dim Irow As Integer
            Dim ColumnTitle() As String
            '[Sheet名$]で読込む為、エラーは発生しない
            Try
                oleAdp = New OleDbDataAdapter(conSql, oleCon)                               '個別のOleDbDataAdapterをセット
                adoTbl = New DataTable()                                                    '個別のDataTableをセット
                oleAdp.Fill(adoTbl)                                                         '個別のデータアプタからデータをセット、シートが存在しない場合はエラー
            Catch ex As Exception
                Return ("Excel形式インプットファイルの｢動解析｣シートのオープンに失敗しました。")       'キャッチした場合はオープンエラーメッセージ
            End Try
            If adoTbl.Rows.Count = 0 Then                                                           'シートのデータが無し
                Return ("Excel形式インプットファイルの｢動解析｣シートにデータがありません。")
            End If

            Irow = -1
            ReDim ColumnTitle(adoTbl.Columns.Count - 1)
            num.Dload = 0
            Array.Clear(Dl, 0, Dl.Length)

            For Each Rw In adoTbl.Rows
                Irow = Irow + 1

                If Irow = 0 Then                                        'タイトル項目
                    For Ni = 1 To adoTbl.Columns.Count - 1
                        If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                            ColumnTitle(Ni) = Rw(Ni)
                        End If
                    Next
                End If

                If Irow > 0 Then                    '2行目以降　data項目

                    If VarType(Rw(2)) = VariantType.Null Then       '第3列のデータが無い場合は終了
                        Exit For
                    End If
                    num.Dload = num.Dload + 1
                    With Dl(num.Dload)
                        For Ni = 1 To adoTbl.Columns.Count - 1
                            If VarType(Rw(Ni)) <> VariantType.Null Then            '第1項目がnullでない場合
                                Select Case ColumnTitle(Ni)
                                    Case "DLOAD"
                                        .id = Rw(Ni)
                                    Case "係数1"
                                        .sc1 = Rw(Ni)
                                    Case "係数2"
                                        .sc2 = Rw(Ni)
                                    Case "テーブルID"
                                        .tid = Rw(Ni)
                                    Case "減衰比"
                                        .damp = Rw(Ni)
                                    ' The sheet-name and load-name cells are stored as they are
                                    ' read. Nothing in this reader opens or checks the sheet they
                                    ' name.
                                    Case "シート名"
                                        .Sheet = Rw(Ni)
                                    Case "荷重名"
                                        .Cond = Rw(Ni)
                                End Select
                            ElseIf num.Dload <> 0 Then       '1番目以外の全ての項目にないデータは1つ上のデータをコピーする
                                Select Case ColumnTitle(Ni)
                                    Case "係数1"
                                        .sc1 = Dl(num.Dload - 1).sc1
                                    Case "係数2"
                                        .sc2 = Dl(num.Dload - 1).sc2
                                    Case "テーブルID"
                                        .tid = Dl(num.Dload - 1).tid
                                    Case "減衰比"
                                        .damp = Dl(num.Dload - 1).damp
                                    Case "シート名"
                                        .Sheet = Dl(num.Dload - 1).Sheet
                                    Case "荷重名"
                                        .Cond = Dl(num.Dload - 1).Cond
                                End Select
                            End If
                        Next
                    End With
                End If

            Next

            ' The count now equals the number of dynamic-load rows read before the first row with
            ' an empty third column.
            Return ("")

        Catch ex As Exception
            Return ("｢動解析｣シートの読込みで予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace)
        Finally
            If adoTbl IsNot Nothing Then
                adoTbl.Clear()
                adoTbl.Dispose()
            End If
            adoTbl = Nothing
            If oleAdp IsNot Nothing Then
                oleAdp.Dispose()
            End If
            oleAdp = Nothing
        End Try

    End Function

End Module
