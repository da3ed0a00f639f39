' Fills the static-analysis sheet of a Spread control with one row for each load case, taking the
' cases from the Lo array in the order that InIdx lists their keys. Each row gets a type code,
' formatting from SprFormatLoad, identifying columns, load components, and then either node
' coordinates or a pressure list, chosen by the case's Type string. Unless vFlag.Load is set, a
' value equal to the one held by an earlier reference record is left blank, so the sheet shows
' only changes. The references are Lo keys kept in local variables and moved forward as rows are
' written. The function returns an empty string on success and an error text otherwise.
Partial Module MdSprSet
    '+-----------------------------------------------------------------------
    '|機能 | 荷重ケースシート表示
    '|諸元 | Function SprSetLoad( _
    '|   |       SprObj As Object       I :スプレッド・オブジェクト _
    '|   |    ) As String               R :エラー時エラーメッセージ
    '|機能説明| ModelLoad配列を使用して、荷重ケースシートを作成、表示する。
    '+-----------------------------------------------------------------------
    Public Function SprSetLoad(ByVal SprObj As Object) As String

        ' Any exception raised while filling, such as an index out of range on a record's
        ' coordinate arrays, lands in the Catch below and becomes the returned text instead of
        ' propagating.
        Try

            Dim Row As Integer
            Dim LINo As Integer
            Dim MLOKey As Integer
            Dim DataModel As FarPoint.Win.Spread.Model.DefaultSheetDataModel

            ' 荷重ケース入力シート作成

            Dim PLoFX As Integer                        ' 節点荷重FX値行保存
            ' PLoFX and PLoML hold keys into Lo, not sheet rows. They point to the last record of
            ' the FX-type group and of the PC/PB group, and the next record of the same group
            ' compares its load components with that record.
            Dim PLoML As Integer                        ' 節点荷重ML値行保存

            ' NextPLo holds the Lo key of the last PREB record, against which the next PREB row's
            ' coordinates are compared.
            Dim NextPLo As Integer                      ' 次の節点荷重
            ' TLoDi holds the Lo key of the last FORN/FORB/MOMN/MOMB/DISN/DISB/ROTN/ROTB record;
            ' PB-type rows also compare with it but never set it.
            Dim TLoDi As Integer                        ' 2節点圧力分布荷重行保存
            ' CmpPLo is the reference key chosen anew for each row that shows coordinates.
            Dim CmpPLo As Integer                       ' 座標比較行
            Dim Kmax As Integer                         ' 負荷点数
            ' Row_Pre is the Lo key of the record on the row just above; it is read only when Row
            ' > 0, so its starting value is never used.
            Dim Row_Pre As Integer                      ' 1つ前の行

            ' Row starts at -1 so the first shown record lands on row 0, and every reference
            ' starts at -1, meaning no earlier record, which forces its values to be written.
            Row = -1
            PLoFX = -1
            PLoML = -1

            TLoDi = -1
            NextPLo = -1

            With SprObj

                ' アクティブシートインデックス設定
                .ActiveSheetIndex = MdSprInit.GetSheetIndex(SprObj, "静解析")

                DataModel = .ActiveSheet.Models.Data

                ' スプレッドシートのクリア
                DataModel.ClearData(0, 0, _
                    .ActiveSheet.RowCount, .ActiveSheet.ColumnCount)

                ' InIdx slots whose Lo is 0 are skipped, so rows are packed with no gaps; if only
                ' slots 2 and 5 hold cases, they fill rows 0 and 1.
                For LINo = 1 To MAX_INDEX
                    If InIdx(LINo).Lo <> 0 Then

                        MLOKey = InIdx(LINo).Lo
                        With Lo(MLOKey)
                            Row = Row + 1
                            ' 種類
                            DataModel.SetValue(Row, 0, .iType)
                            ' SprFormatLoad runs for each row before its values go in; a non-empty
                            ' result is an error text that becomes the return value and stops the
                            ' fill at this row, leaving earlier rows on the sheet.
                            SprSetLoad = SprFormatLoad(SprObj, Row)
                            If SprSetLoad.Length <> 0 Then Exit Function
                            ' 節点荷重
                            If (vFlag.Load = True OrElse Row = 0 _
                                OrElse (.id <> Lo(Row_Pre).id)) Then
                                ' Since Row_Pre is the record on the row above, a blank id cell
                                ' means the same id as that row; Lid and S/C below follow the same
                                ' rule.
                                DataModel.SetValue(Row, 1, .id)
                            End If
                            ' LID
                            If (vFlag.Load = True OrElse Row = 0 _
                                OrElse (.Lid <> Lo(Row_Pre).Lid)) Then
                                DataModel.SetValue(Row, 2, .Lid)
                            End If
                            ' タイトル
                            DataModel.SetValue(Row, 3, .Title)
                            ' S/C
                            If (vFlag.Load = True OrElse Row = 0 _
                                OrElse (.sc <> Lo(Row_Pre).sc)) Then
                                DataModel.SetValue(Row, 4, .sc)
                            End If

                            ' FX-type codes write Loadx, Loady and Loadz into columns 5 to 7,
                            ' while PC/PB codes write only Loadx and Loady into columns 5 and 6.
                            ' Each is compared with the last record of its own group, not the row
                            ' above. For rows FORN (Loadx 10), PCFX, FORN (Loadx 10), the third
                            ' row's column 5 stays blank.
                            Select Case .Type
                                    ' 節点荷重 FXの場合
                                Case "GRAV", _
                                     "FORN", "FORP", "FORC", "FORS", "FORB", _
                                     "MOMN", "MOMP", "MOMC", "MOMS", "MOMB", _
                                     "DISN", "DISP", "DISC", "DISS", "DISB", _
                                     "ROTN", "ROTP", "ROTC", "ROTS", "ROTB"
                                    ' 節点荷重
                                    If (vFlag.Load = True OrElse Row = 0 _
                                        OrElse PLoFX = -1 _
                                        OrElse (.Loadx <> Lo(PLoFX).Loadx)) Then
                                        DataModel.SetValue(Row, 5, .Loadx)
                                    End If
                                    ' 節点荷重
                                    If (vFlag.Load = True OrElse Row = 0 _
                                        OrElse PLoFX = -1 _
                                        OrElse (.Loady <> Lo(PLoFX).Loady)) Then
                                        DataModel.SetValue(Row, 6, .Loady)
                                    End If
                                    ' 節点荷重
                                    If (vFlag.Load = True OrElse Row = 0 _
                                        OrElse PLoFX = -1 _
                                        OrElse (.Loadz <> Lo(PLoFX).Loadz)) Then
                                        DataModel.SetValue(Row, 7, .Loadz)
                                    End If
                                    ' After its comparison, this record becomes the reference for
                                    ' the next FX-type row.
                                    PLoFX = MLOKey
                                    ' 節点荷重 PCFXの場合
                                Case "PCFX", "PCFY", "PCFZ", _
                                     "PCXE", "PCYE", "PCZE", _
                                     "PBFX", "PBFY", "PBFZ", _
                                     "PBXE", "PBYE", "PBZE"
                                    ' 節点荷重
                                    If (vFlag.Load = True OrElse Row = 0 _
                                        OrElse PLoML = -1 _
                                        OrElse (.Loadx <> Lo(PLoML).Loadx)) Then
                                        DataModel.SetValue(Row, 5, .Loadx)
                                    End If
                                    ' 節点荷重
                                    If (vFlag.Load = True OrElse Row = 0 _
                                        OrElse PLoML = -1 _
                                        OrElse (.Loady <> Lo(PLoML).Loady)) Then
                                        DataModel.SetValue(Row, 6, .Loady)
                                    End If
                                    ' Likewise, this record becomes the reference for the next
                                    ' PC/PB-type row.
                                    PLoML = MLOKey
                            End Select

                            ' Node-point types write coordinate triples and distributed types
                            ' write a pressure list; both start at column 8, so a row holds only
                            ' one of the two.
                            Select Case .Type
                                Case "PREB", "FORN", "FORB", _
                                 "MOMN", "MOMB", _
                                 "DISN", "DISB", _
                                 "ROTN", "ROTB", _
                                 "PBFX", "PBFY", "PBFZ", _
                                 "PBXE", "PBYE", "PBZE"

                                    ' PREB rows compare with the last PREB row, and FORN-type and
                                    ' PB-type rows compare with the last FORN-type row held in
                                    ' TLoDi.
                                    Select Case .Type
                                        Case "PREB"
                                            CmpPLo = NextPLo
                                        Case "FORN", "FORB", _
                                             "MOMN", "MOMB", _
                                             "DISN", "DISB", _
                                             "ROTN", "ROTB"
                                            CmpPLo = TLoDi
                                        Case "PBFX", "PBFY", "PBFZ", _
                                             "PBXE", "PBYE", "PBZE"
                                            CmpPLo = TLoDi
                                    End Select

                                    ' The x, y and z columns for point LaCnt start at 8 + LaCnt *
                                    ' 3; for example, the second point (LaCnt = 1) fills columns
                                    ' 11, 12 and 13. The y and z arrays must have at least as many
                                    ' entries as x, because all three are indexed by x's length. A
                                    ' row with another number of points than CmpPLo shows them all.
                                    For LaCnt As Integer = 0 To .x.Length - 1
                                        ' 節点x座標
                                        If (vFlag.Load = True _
                                           OrElse (CmpPLo = -1) _
                                           OrElse (.x.Length <> Lo(CmpPLo).x.Length _
                                               OrElse .x(LaCnt) <> Lo(CmpPLo).x(LaCnt))) Then

                                            ' A coordinate is written when forced by vFlag.Load,
                                            ' when there is no reference, or when it differs from
                                            ' the reference's value at the same index.
                                            DataModel.SetValue _
                                                    (Row, 8 + (LaCnt * 3), .x(LaCnt))
                                        End If
                                        ' 節点y座標
                                        If (vFlag.Load = True _
                                           OrElse (CmpPLo = -1) _
                                           OrElse (.y.Length <> Lo(CmpPLo).y.Length _
                                               OrElse .y(LaCnt) <> Lo(CmpPLo).y(LaCnt))) Then
                                            ' y is checked against the reference's own y length,
                                            ' apart from x, so a y array that differs only in
                                            ' length is written in full.
                                            DataModel.SetValue _
                                                    (Row, 9 + (LaCnt * 3), .y(LaCnt))
                                        End If
                                        ' z座標
                                        If (vFlag.Load = True _
                                           OrElse (CmpPLo = -1) _
                                           OrElse (.z.Length <> Lo(CmpPLo).z.Length _
                                               OrElse .z(LaCnt) <> Lo(CmpPLo).z(LaCnt))) Then
                                            DataModel.SetValue _
                                                    (Row, 10 + (LaCnt * 3), .z(LaCnt))
                                        End If
                                    Next

                                    ' 2節点圧力分布荷重
                                Case "PRES", "FORP", "FORC", "FORS", _
                                     "MOMP", "MOMC", "MOMS", _
                                     "DISP", "DISC", "DISS", _
                                     "ROTP", "ROTC", "ROTS", _
                                     "PCFX", "PCFY", "PCFZ", _
                                     "PCXE", "PCYE", "PCZE"

                                    ' Kmax is the last index of p; an empty p gives -1 and the
                                    ' loop writes nothing.
                                    Kmax = .p.Length - 1
                                    For LaCnt As Integer = 0 To Kmax
                                        ' A zero ends the list, so p = {5, 3, 0, 7} fills columns
                                        ' 8 and 9 and the 7 is never shown. Unlike coordinates,
                                        ' pressures are always written, whatever vFlag.Load or
                                        ' earlier rows hold.
                                        If .p(LaCnt) = 0 Then
                                            Exit For
                                        End If
                                        DataModel.SetValue _
                                            (Row, 8 + LaCnt, .p(LaCnt))
                                    Next
                            End Select

                            ' This runs after the coordinates are written, so the row has been
                            ' compared with the old reference before it becomes the new one; types
                            ' outside these two groups leave both NextPLo and TLoDi as they were.
                            Select Case .Type
                                Case "PREB"
                                    NextPLo = MLOKey
                                Case "FORN", "FORB", _
                                     "MOMN", "MOMB", _
                                     "DISN", "DISB", _
                                     "ROTN", "ROTB"
                                    TLoDi = MLOKey
                                Case Else
                            End Select

                            Select Case .Type
                                Case "GRAV", _
                                     "FORN", "FORP", "FORC", "FORS", "FORB", _
                                     "MOMN", "MOMP", "MOMC", "MOMS", "MOMB", _
                                     "DISN", "DISP", "DISC", "DISS", "DISB", _
                                     "ROTN", "ROTP", "ROTC", "ROTS", "ROTB"
                                    PLoFX = MLOKey
                                Case "PCFX", "PCFY", "PCFZ", _
                                     "PCXE", "PCYE", "PCZE", _
                                     "PBFX", "PBFY", "PBFZ", _
                                     "PBXE", "PBYE", "PBZE"
                                    PLoML = MLOKey
                                Case Else
                                    ' 何もしない

                            End Select
                            ' Row_Pre is moved only at the end, so every id, Lid and S/C
                            ' comparison in this row used the record above it.
                            Row_Pre = MLOKey
                        End With
                    End If
                Next LINo
            End With

            ' An empty string signals success, the same convention this function relies on for
            ' SprFormatLoad's result.
            SprSetLoad = ""

        Catch ex As Exception
            ' The error text joins a fixed message, the exception message and the stack trace with
            ' line feeds; rows written before the failure stay on the sheet, because the clearing
            ' happened earlier.
            SprSetLoad = "｢静解析｣シートの表示中に予期しないエラーが発生しました。" + vbLf _
                        + ex.Message + vbLf _
                        + ex.StackTrace
        End Try

    End Function

End Module
