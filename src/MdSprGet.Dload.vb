Option Strict Off
Option Explicit On

Imports System.IO

Partial Module MdSprGet
    ''' <summary>
    ''' 動解析
    ''' </summary>
    ''' <param name="SprObj">スプレッド</param>
    ''' <returns>エラーメッセージ</returns>
    Public Function SprGetDload(ByVal SprObj As Object) As String

        ' Any exception thrown while reading, such as an index outside the bounds of Dl or InIdx,
        ' is turned into a returned message rather than propagated.
        Try
            Dim i As Integer
            Dim j As Integer
            Dim work As Integer
            Dim dwork As Double
            ' These fixed positions are used only to select the cell and read its header when the
            ' Excel check fails. Other columns are found by header text, so these two must match
            ' the sheet layout.
            Dim col_n7 As Integer = 7      'シート名列指定名 [7列目]
            Dim col_n8 As Integer = 8      '条件列指定名 [8列目]

            With SprObj
                .ActiveSheetIndex = GetSheetIndex(SprObj, "動解析")
                With .ActiveSheet
                    For i = 0 To .RowCount - 1
                        '空白行
                        Dim blank As Boolean = False
                        ' Column 0 is never read. The row counts as empty only when every column
                        ' from 1 on is blank after trimming, and in that case blank stays False
                        ' despite its name.
                        For j = 1 To .ColumnCount - 1
                            If .Cells(i, j).Text.Trim.Length <> 0 Then
                                blank = True
                                '次の行
                                Exit For
                            End If
                        Next
                        ' The first empty row ends the whole read, so any rows below a gap are
                        ' ignored.
                        If blank = False Then
                            Exit For
                        End If

                        ' This runs only while no row has been stored yet, so only the first data
                        ' row must fill columns 1 to 5.
                        If num.Dload = 0 Then
                            For j = 1 To 5                 '最初の行の必須入力チェック
                                If .Cells(i, j).Text.Length = 0 Then
                                    Call SprTopLeftActive(SprObj, i, j)
                                    Return "最初の行の" & .ColumnHeader.Cells(0, j).Text & "は必ず入力して下さい。"
                                End If
                            Next
                        End If

                        ' Dl is filled from index 1. Sheet and Cond are cleared first so the Excel
                        ' check later sees this row's values or carried-over ones.
                        num.Dload = num.Dload + 1
                        Dl(num.Dload).Sheet = ""
                        Dl(num.Dload).Cond = ""
                        For j = 1 To .ColumnCount - 1
                            If .Cells(i, j).Text.Length <> 0 Then   'データあり
                                ' Cells are dispatched by header text, so column order does not
                                ' matter here, and headers not listed are skipped.
                                Select Case .ColumnHeader.Cells(0, j).Text
                                    Case "DLOAD"
                                        If Integer.TryParse(.Cells(i, j).Text, work) = False Then
                                            Call SprTopLeftActive(SprObj, i, j)
                                            Return .ColumnHeader.Cells(0, j).Text & "には整数を入力して下さい。"
                                        End If
                                        If work <= 0 Then
                                            Call SprTopLeftActive(SprObj, i, j)
                                            Return .ColumnHeader.Cells(0, j).Text & "には1以上を入力して下さい。"
                                        End If
                                        ' A nonzero InIdx entry means the number is already taken.
                                        ' For example, if DLOAD 3 appears in rows 1 and 2, row 1
                                        ' sets InIdx(3).Dl to 1, and row 2 finds 1 and is
                                        ' rejected.
                                        If InIdx(work).Dl <> 0 Then
                                            Call SprTopLeftActive(SprObj, i, j)
                                            Return "動解析のDLOADが重複しています。同じDLOADは使用しないで下さい。"
                                        End If
                                        InIdx(work).Dl = num.Dload
                                        Dl(num.Dload).id = work

                                    Case "係数1", "係数2", "減衰比"
                                        If Double.TryParse(.Cells(i, j).Text, dwork) = False Then
                                            Call SprTopLeftActive(SprObj, i, j)
                                            Return .ColumnHeader.Cells(0, j).Text & "には実数を入力して下さい。"
                                        End If
                                        ' Zero is accepted for both coefficients and the damping
                                        ' ratio. Only negative values are refused.
                                        If dwork < 0.0 Then
                                            Call SprTopLeftActive(SprObj, i, j)
                                            Return .ColumnHeader.Cells(0, j).Text & "には0以上を入力して下さい。"
                                        End If
                                        Select Case .ColumnHeader.Cells(0, j).Text
                                            Case "係数1"
                                                Dl(num.Dload).sc1 = dwork
                                            Case "係数2"
                                                Dl(num.Dload).sc2 = dwork
                                            Case "減衰比"
                                                Dl(num.Dload).damp = dwork
                                        End Select

                                    Case "テーブルID"
                                        If Integer.TryParse(.Cells(i, j).Text, work) = False Then
                                            Call SprTopLeftActive(SprObj, i, j)
                                            Return .ColumnHeader.Cells(0, j).Text & "には整数を入力して下さい。"
                                        End If
                                        ' Unlike DLOAD, which must be at least 1, a table ID of 0
                                        ' is allowed.
                                        If work < 0 Then
                                            Call SprTopLeftActive(SprObj, i, j)
                                            Return .ColumnHeader.Cells(0, j).Text & "には0以上を入力して下さい。"
                                        End If
                                        Dl(num.Dload).tid = work

                                    Case "シート名"
                                        Dl(num.Dload).Sheet = .Cells(i, j).Text.Trim

                                    Case "荷重名"
                                        Dl(num.Dload).Cond = .Cells(i, j).Text.Trim

                                End Select

                            Else                       'データがない場合
                                ' An empty cell copies the previous row's value. For example, if
                                ' row 2 leaves 係数1 blank, Dl(2).sc1 takes Dl(1).sc1. DLOAD is not
                                ' in this list, so it is never copied.
                                If num.Dload <> 1 Then ' 最初のデータの場合は、前のデータをコピーをしない
                                    Select Case .ColumnHeader.Cells(0, j).Text
                                        Case "係数1"
                                            Dl(num.Dload).sc1 = Dl(num.Dload - 1).sc1
                                        Case "係数2"
                                            Dl(num.Dload).sc2 = Dl(num.Dload - 1).sc2
                                        Case "テーブルID"
                                            Dl(num.Dload).tid = Dl(num.Dload - 1).tid
                                        Case "減衰比"
                                            Dl(num.Dload).damp = Dl(num.Dload - 1).damp
                                        Case "シート名"
                                            Dl(num.Dload).Sheet = Dl(num.Dload - 1).Sheet
                                        Case "荷重名"
                                            Dl(num.Dload).Cond = Dl(num.Dload - 1).Cond
                                    End Select
                                End If
                            End If
                        Next
                        ' This check runs only after every column of the row is read, so a sheet
                        ' name or load name carried over from the row above satisfies it.
                        ' Comparing in upper case makes the extension match regardless of case.
                        If Path.GetExtension(Main.FileTable).ToUpper = ".XLS" Or Path.GetExtension(Main.FileTable).ToUpper = ".XLSX" Then
                            If Dl(num.Dload).Sheet.Trim.Length = 0 Then  'シート名
                                Call SprTopLeftActive(SprObj, i, col_n7)
                                Return "床応答ファイルにExcelファイルを使用する場合は" & .ColumnHeader.Cells(0, col_n7).Text & "を必ず入力して下さい。"
                            End If
                            If Dl(num.Dload).Cond.Trim.Length = 0 Then   '荷重名
                                Call SprTopLeftActive(SprObj, i, col_n8)
                                Return "床応答ファイルにExcelファイルを使用する場合は" & .ColumnHeader.Cells(0, col_n8).Text & "を必ず入力して下さい。"
                            End If
                        End If
                    Next i
                End With
            End With

            ' An empty result means every stored row passed its checks.
            Return ""
        Catch ex As Exception
            ' The fixed text, the exception message and the stack trace are joined with line feeds
            ' into a single returned string.
            Return "｢動解析｣シートの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
