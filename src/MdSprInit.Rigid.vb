' Builds the rigid-element sheet of a spreadsheet control. SprInitRigid adds a new sheet to the
' late-bound control passed in, makes it active, and sets its size, cell types, two-row column
' header and frozen columns. Late binding of SprObj relies on Option Strict Off. The caller gets
' an empty string on success or an error text, so failures are reported rather than thrown.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices

Partial Module MdSprInit
    ''' <summary>
    '''Sprシート(剛体要素)初期化
    ''' </summary>
    ''' <param name="SprObj">Sprオブジェクト</param>
    ''' <returns>メッセージ</returns>
    ''' <remarks></remarks>
    Public Function SprInitRigid(ByVal SprObj As Object) As String

        ' Any exception from the late-bound calls below falls to the Catch, which turns it into
        ' the returned message.
        Try

            '項目名/列Index(就在，データの種類、必要であれば桁数)
            Dim TitleTmp() As String = _
                {"TYPE", "ID", "自由度1", "係数", "自由度2", "メインID", "メイン座標", "", ""}
            'Celltype初期設定
            Dim wTypeCeTx As New FarPoint.Win.Spread.CellType.TextCellType
            Dim wTypeCeNu As New FarPoint.Win.Spread.CellType.NumberCellType
            Dim wTypeCeS2 As New FarPoint.Win.Spread.CellType.GeneralCellType
            Dim wTypeCeS3 As New FarPoint.Win.Spread.CellType.GeneralCellType
            ' Number cells show whole numbers. This type becomes the default for every column
            ' before specific columns are overridden.
            wTypeCeNu.DecimalPlaces = 0
            wTypeCeS3.FormatString = "0.0#####"
            ' The coefficient column shows exponent notation, so 1.5 appears as 1.5E+00. The other
            ' general type shows up to six decimals for the coordinate columns.
            wTypeCeS2.FormatString = "0.0#####E+00"
            With SprObj
                ' Adding a sheet and then pointing ActiveSheetIndex at Count - 1 makes every
                ' following ActiveSheet setting apply to the new sheet only.
                .Sheets.Count += 1
                '新しい追加されたシートをアクティブシートにする。
                .ActiveSheetIndex = .Sheets.Count - 1
                .TabStrip(.ActiveSheetIndex).BackColor = System.Drawing.Color.LightGreen
                Dim w_Model As FarPoint.Win.Spread.Model.DefaultSheetDataModel = .ActiveSheet.Models.Data
                With .ActiveSheet
                    .SheetName = "剛体要素"
                    .RowHeaderColumnCount = 1
                    .ColumnHeaderRowCount = 2
                    .RowCount = 99999
                    ' 9 titles plus 99 give 108 columns. Indexes 0–8 hold the fixed fields and
                    ' 9–107 hold the ID1–ID99 columns labeled below.
                    .ColumnCount = TitleTmp.Length + 99

                    '行列設定
                    '行ヘッダ幅設定
                    .RowHeader.Columns(0).Width = 40
                    .RowHeader.Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                    '列ヘッダ行高設定
                    .ColumnHeader.Rows(-1).Height = 25

                    '設定が面倒くさい場合に･･･
                    .Rows(-1).Height = 20
                    .Rows(-1).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                    '全列幅指定
                    .Columns(-1).Width = 70
                    '１列目幅指定
                    .Columns(0).Width = 65
                    '２列目幅指定
                    .Columns(1).Width = 60

                    'フォーマット設定
                    .Columns(-1).CellType = wTypeCeNu

                    '係数
                    .Columns(3).CellType = wTypeCeS2

                    'メイン座標
                    .Columns(6).CellType = wTypeCeS3
                    .Columns(7).CellType = wTypeCeS3
                    .Columns(8).CellType = wTypeCeS3

                    '（備考以外)使用シート
                    '配置の設定
                    .Columns(-1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right
                    .Columns(0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                    'リストボックス選択
                    'タイプ選択


                    Dim cnt As Integer   '列カウンタ
                    Dim wTypeCeComb As New FarPoint.Win.Spread.CellType.ComboBoxCellType
                    Dim wListBox() As String = {"ELASN", "ELASP", "ELASC", "ELASS", "ELASNP", "ELASNC", "ELASNS", "ELASPN", _
                                                "ELASPC", "ELASPS", "RBE2N", "RBE2P", "RBE2C", "RBE2S", "RBE2NP", "RBE2NC", _
                                                "RBE2NS", "RBE2PN", "RBE2PC", "RBE2PS", "RBE3N", "RBE3P", "RBE3C", "RBE3S", _
                                                "RBE3NP", "RBE3NC", "RBE3NS", "RBE3PN", "RBE3PC", "RBE3PS"}
                    wTypeCeComb.Items = wListBox
                    wTypeCeComb.ItemData = New String() _
                        {"11", "12", "13", "14", "112", "113", "114", "211", _
                         "213", "214", "21", "22", "23", "24", "122", "123", _
                         "124", "221", "223", "224", "31", "32", "33", "34", _
                         "132", "133", "134", "231", "233", "234"}
                    wTypeCeComb.EditorValue = FarPoint.Win.Spread.CellType.EditorValue.ItemData

                    ' Setting MaxDrop to the item count (30) lists every type without scrolling.
                    wTypeCeComb.MaxDrop = wListBox.Length
                    ' This replaces the number type on column 0 with the combo box, so the TYPE
                    ' column stores the ItemData code of the chosen name: choosing RBE2N stores
                    ' "21". Items and ItemData must keep the same length and order.
                    .Columns(0).CellType = wTypeCeComb

                    'スプレッドのタイトル作成
                    For cnt = 0 To TitleTmp.Length() - 3
                        .ColumnHeader.Cells(0, cnt).Text = TitleTmp(cnt)
                        ' The loop runs cnt from 0 to 6. Columns 0–5 span both header rows, while
                        ' column 6 spans one row across three columns so that row 1 can carry the
                        ' X/Y/Z labels for columns 6–8. The two empty titles are never written.
                        If (cnt <> TitleTmp.Length() - 3) Then
                            .AddColumnHeaderSpanCell(0, cnt, 2, 1)
                        Else
                            .AddColumnHeaderSpanCell(0, cnt, 1, 3)
                            .ColumnHeader.Cells(1, cnt).Text = "X座標"
                            .ColumnHeader.Cells(1, cnt + 1).Text = "Y座標"
                            .ColumnHeader.Cells(1, cnt + 2).Text = "Z座標"
                        End If
                    Next


                    '操作ID欄自動採番用：開始位置取得
                    Dim w_cntf As Integer = TitleTmp.Length() - 1
                    Dim w_XYZP As Integer = 0
                    ' Each pass labels one extra column from 9 to 107. Row 1 cycles X, Y, Z, with
                    ' the point number raised on every X. So ID1–ID3 become X座標1, Y座標1, Z座標1, ID4
                    ' becomes X座標2, and ID99 ends as Z座標33.
                    For w_cnt As Integer = 1 To 99
                        w_cntf += 1
                        '操作ID自動採番 
                        .ColumnHeader.Cells(0, w_cntf).Text = "ID" & w_cnt.ToString.Trim
                        Select Case w_cnt Mod 3
                            Case 1 : w_XYZP += 1 : .ColumnHeader.Cells(1, w_cntf).Text = "X座標" & w_XYZP.ToString.Trim
                            Case 2 : .ColumnHeader.Cells(1, w_cntf).Text = "Y座標" & w_XYZP.ToString.Trim
                            Case 0 : .ColumnHeader.Cells(1, w_cntf).Text = "Z座標" & w_XYZP.ToString.Trim
                        End Select
                    Next

                    '固定範囲の指定
                    .FrozenColumnCount = 6
                End With
                '色々設定

                '通常色
                .Sheets(.ActiveSheetIndex).AlternatingRows.Count = 2
                ' With two alternating row styles, every second row takes the tab's light green,
                ' giving striped rows in the sheet's own colour.
                .Sheets(.ActiveSheetIndex).AlternatingRows(1).BackColor = .TabStrip(.ActiveSheetIndex).BackColor
            End With

            ' An empty string tells the caller that the sheet was built.
            Return ""

        Catch ex As Exception
            ' The returned text joins a fixed message, the exception's message and its stack trace
            ' with line feeds.
            Return "｢剛体要素｣シートの作成で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function


End Module
