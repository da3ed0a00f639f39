' Locks or unlocks spreadsheet cells for focus. SprFormatOption reads column 0 of a row on the
' active sheet, then calls SprSetFocus either to lock column 1 or to unlock it and, for rows 6 to
' 9, write a fixed value into it. SprSetFocus applies one rule to a single cell and SprSetFocus2
' to a span of columns: an enabled cell takes the back colour of column 0 in its row, and a
' disabled one turns dark grey and loses its text. Each function returns an empty string on
' success, or an error message with the stack trace instead of throwing. Option Strict Off lets
' the untyped SprObj be used through late binding.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread.CellType
Imports System.Drawing
Imports System.Windows.Forms

Partial Module MdSprChange

    ''' <summary>
    ''' ｢オプション｣シートの指定行のフォーカス設定を行う
    ''' </summary>
    Public Function SprFormatOption(ByVal SprObj As Object, ByVal idxRow As Integer) As String

        Try
            'アクティブシート情報定義
            With SprObj.ActiveSheet

                '対象行の1列目セルの値が9（使用不可）であればフォーカスを設定しない
                If .Cells(idxRow, 0).value = 9 Then
                    ' Locking greys and clears column 1, so any value it held is lost.
                    Call SprSetFocus(SprObj, idxRow, 1, False)
                Else
                    '上記に該当しない場合
                    Call SprSetFocus(SprObj, idxRow, 1)

                    '組織改廃情報自動更新指定
                    Select Case idxRow
                        ' Example: for row 7 whose column 0 is not 9, column 1 becomes focusable
                        ' and is set to 3, while rows outside 6 to 9 keep their column 1 value.
                        Case 6
                            .cells(idxRow, 1).value = 4
                        Case 7
                            .cells(idxRow, 1).value = 3
                        Case 8
                            .cells(idxRow, 1).value = 6
                        Case 9
                            .cells(idxRow, 1).value = 6
                    End Select

                End If

            End With

            SprFormatOption = ""

        Catch ex As System.Exception

            SprFormatOption = "｢オプション｣シートのフォーカス設定で予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
            Exit Function

        End Try

    End Function

    ''' <summary>
    ''' スプレッドの指定行のフォーカス設定を行う
    ''' </summary>
    Public Function SprSetFocus(ByVal SprObj As Object, ByVal idxRow As Integer, ByVal idxCol As Integer,
                                Optional ByVal flag As Boolean = True) As String

        Try
            With SprObj.ActiveSheet

                If flag Then
                    ' Copying the colour of column 0 makes an enabled cell match the rest of its
                    ' row.
                    .cells(idxRow, idxCol).BackColor = .cells(idxRow, 0).BackColor
                Else
                    .cells(idxRow, idxCol).BackColor = Color.DarkGray
                    .cells(idxRow, idxCol).text = ""
                End If

                .cells(idxRow, idxCol).CanFocus = flag

            End With

            SprSetFocus = ""

        Catch ex As System.Exception

            SprSetFocus = "｢" & SprObj.ActiveSheet.Sheetname & "｣シートのフォーカス設定で予期しないエラーが発生しました。" & _
                          vbLf & ex.Message & vbLf & ex.StackTrace
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' スプレッドの指定行の特定列間のフォーカス設定を行う
    ''' </summary>
    Public Function SprSetFocus2(ByVal SprObj As Object, ByVal idxRow As Integer,
                                 ByVal idxCol1 As Integer, ByVal idxCol2 As Integer, ByVal flag As Boolean) As String

        Try

            ' The four-argument Cells call addresses the span from idxCol1 to idxCol2 in one row,
            ' so every cell in it changes together.
            With SprObj.ActiveSheet.cells(idxRow, idxCol1, idxRow, idxCol2)

                If flag Then
                    .BackColor = SprObj.ActiveSheet.cells(idxRow, 0).BackColor
                Else
                    .BackColor = Color.DarkGray
                    .text = ""
                End If

                .CanFocus = flag

            End With

            SprSetFocus2 = ""

        Catch ex As System.Exception

            SprSetFocus2 = "｢" & SprObj.ActiveSheet.Sheetname & "｣シートのフォーカス設定で予期しないエラーが発生しました。" & _
                          vbLf & ex.Message & vbLf & ex.StackTrace
            Exit Function
        End Try

    End Function

End Module
