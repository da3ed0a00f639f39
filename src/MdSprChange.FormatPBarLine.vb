' Sets the per-row column flags on two spreadsheet grids from the type code in that row:
' SprFormatPBar uses the section type text in column 4, and SprFormatLine uses the line type text
' in column 0. Each function maps the code to column ranges and passes those ranges, with True or
' False, to SprSetFocus or SprSetFocus2. Neither function throws; each returns an empty string on
' success or an error message otherwise.
Option Strict Off
Option Explicit On

Partial Module MdSprChange

    '==========================================================================================
    '　機能：梁プロパティのスプレッドのフォーカスを設定する
    '　引数：SprObj　スプレッド、IdxRow　行番号
    '　戻値：エラーメッセージ
    '==========================================================================================
    Public Function SprFormatPBar(SprObj As Object, IdxRow As Integer) As String

        Try
            '断面タイプ設定
            Dim StrType As String
            ' Starts at 0, so any text in column 4 that matches no Case below is handled like
            ' "INPUT".
            Dim NumType As Integer = 0

            With SprObj.ActiveSheet
                StrType = .Cells(IdxRow, 4).text
                ' NumType is the count of columns, starting at column 5, that are flagged True for
                ' the section type. For example, "HEXA" gives 3, so columns 5 to 7 are True and
                ' columns 8 to the last are False.
                Select Case StrType
                    Case "INPUT"
                        NumType = 0
                    Case "ROD"
                        NumType = 1
                    Case "TUBE", "BAR"
                        NumType = 2
                    Case "L", "CHAN", "T", "BOX", "CROSS", "H", "T1", "I1", "CHAN1", "Z", "CHAN2", "T2", "HAT"
                        NumType = 4
                    Case "I", "BOX1"
                        NumType = 6
                    Case "HEXA"
                        NumType = 3
                    Case "HAT1"
                        NumType = 5
                End Select

                ' For INPUT, or an unrecognized type, every column from 5 to the last is flagged
                ' True.
                If NumType = 0 Then
                    'インプット
                    Call SprSetFocus2(SprObj, IdxRow, 5, .ColumnCount - 1, True)
                Else
                    '定義タイプ
                    Call SprSetFocus2(SprObj, IdxRow, 5, 4 + NumType, True)
                    ' Starts at 5 + NumType, just past the True range ending at 4 + NumType, so
                    ' the two ranges meet with no gap and no overlap.
                    Call SprSetFocus2(SprObj, IdxRow, 5 + NumType, .ColumnCount - 1, False)
                End If
            End With

            Return ("")
        Catch ex As Exception
            ' On failure the caller gets the message and stack trace instead of an exception, so
            ' it must treat any non-empty return as an error.
            Return ("｢梁プロパティ｣シートのフォーカス設定で予期しないエラーが発生しました。" + vbLf + ex.Message + vbLf + ex.StackTrace)
        End Try

    End Function

    '==========================================================================================
    '　機能：ラインのスプレッドのフォーカスを設定する
    '　引数：SprObj　スプレッド、IdxRow　行番号
    '　戻値：エラーメッセージ
    '==========================================================================================
    Public Function SprFormatLine(SprObj As Object, IdxRow As Integer) As String

        Try
            With SprObj.ActiveSheet
                Dim SetTxt As String
                SetTxt = .Cells(IdxRow, 0).text

                ' An empty type code returns at once, leaving the row's other cells and flags
                ' unchanged.
                If .Cells(IdxRow, 0).Text.length = 0 Then
                    Return ("")
                End If

                ' Every cell from column 3 onward is blanked before the flags are set, so values
                ' typed for an earlier type code do not stay in the row.
                For I As Integer = 3 To .ColumnCount - 1
                    .Cells(IdxRow, I).text = ""
                Next

                'Pin欄
                Dim IsEnable As Boolean = False
                ' Each block below tests SetTxt against its own code list and passes the result
                ' for one column group. For example, "PC" gives True for Pin (3), Move 1 (5),
                ' Scale (7) and Angle (8), and False for the rest.
                Select Case SetTxt
                    Case "PP", "PC", "PT", "PO", "CC", "CM", "NP", "NC", "NT", "NO", "CN"
                        IsEnable = True
                End Select
                Call SprSetFocus(SprObj, IdxRow, 3, IsEnable)

                '回転欄
                IsEnable = False
                If SetTxt = "CC" OrElse SetTxt = "CM" OrElse SetTxt = "CN" Then
                    IsEnable = True
                End If
                Call SprSetFocus(SprObj, IdxRow, 4, IsEnable)

                '移動1欄
                IsEnable = False
                Select Case SetTxt
                    Case "P", "PP", "PH", "PV", "PA", "PC", "PT", "PO", "CC"
                        IsEnable = True
                End Select
                Call SprSetFocus(SprObj, IdxRow, 5, IsEnable)

                '移動2欄
                IsEnable = False
                If SetTxt = "P" OrElse SetTxt = "PT" OrElse SetTxt = "PO" Then
                    IsEnable = True
                End If
                Call SprSetFocus(SprObj, IdxRow, 6, IsEnable)

                '倍率欄
                IsEnable = False
                Select Case SetTxt
                    Case "PH", "PV", "PP", "PA", "PC", "NH", "NV", "NP", "NA", "NC"
                        IsEnable = True
                End Select
                Call SprSetFocus(SprObj, IdxRow, 7, IsEnable)

                '角度欄
                IsEnable = False
                If SetTxt = "PA" OrElse SetTxt = "PC" OrElse SetTxt = "NA" OrElse SetTxt = "NC" Then
                    IsEnable = True
                End If
                Call SprSetFocus(SprObj, IdxRow, 8, IsEnable)

                '接続1欄
                IsEnable = False
                Select Case SetTxt
                    Case "N", "NH", "NV", "NP", "NA", "NC", "NT", "NO", "CN"
                        IsEnable = True
                End Select
                ' The connection fields use column blocks (9 to 11 and 12 to 14) instead of single
                ' columns, so SprSetFocus2 is called with a start and an end column.
                Call SprSetFocus2(SprObj, IdxRow, 9, 11, IsEnable)

                '接続2欄
                IsEnable = False
                If SetTxt = "N" OrElse SetTxt = "NT" OrElse SetTxt = "NO" Then
                    IsEnable = True
                End If
                Call SprSetFocus2(SprObj, IdxRow, 12, 14, IsEnable)

            End With

            Return ("")
        Catch ex As Exception
            Return ("｢ライン｣シートのフォーカス設定で予期しないエラーが発生しました。" + vbLf + ex.Message + vbLf + ex.StackTrace)
        End Try

    End Function

End Module
