' Validates one input row of plate (or, in two-dimensional mode, axisymmetric) property data and
' stores it in the next Sh slot. It returns an empty string on success, or a message naming the
' row and the first bad field. The fields are read in order: id, title, mid, thickness, element
' type and mapped mesh option. The id is registered in num.Shell and InIdx before the other fields
' are checked. Blank later fields copy the previous record's value, so rows must be read in file
' order.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices.Marshal

Partial Module MdInput
#Region "板プロパティデータ        PSHELL"
    ''' <summary>
    ''' numRow is used only in messages, and str is read as fields 1 to 6, with index 0 not read
    ''' here.
    ''' </summary>
    Public Function GetFilePShell(ByVal numRow As Object, ByVal str As Object) As String
        Try


            '板プロパティデータの読込み
            Dim WIdx As Integer
            Dim WSt As String
            ' The label chosen here goes after the row number in every validation message, and any
            ' Dimension other than 0, 2 or 3 leaves it blank.
            Select Case Main.Dimension
                Case 0, 3
                    WSt = "行目の板プロパティデータ"
                Case 2
                    WSt = "行目の軸対称プロパティデータ"
                Case Else
                    WSt = ""
            End Select

            ' Pads the field array up to index 6 with empty strings so that trailing omitted
            ' fields read as blank. For an array of length 4 this adds indices 4, 5 and 6, and an
            ' array of length 7 or more is left alone.
            For i As Integer = str.Length To 6
                ReDim Preserve str(i)
                str(i) = ""
            Next

            If str(1).trim.Length = 0 Then
                Return numRow.ToString + WSt + "のIDをチェックして下さい。" + vbLf + "idは必ず入力して下さい。"
            End If
            Dim d As Double

            If Integer.TryParse(str(1), WIdx) Then
                ' The count limit is tested before the id itself, so once 999 records exist every
                ' further row fails here, whatever its id.
                If 999 = num.Shell Then
                    Return numRow.ToString + WSt + "を板プロパティデータチェックして下さい。" + vbLf + "板プロパティデータ数が制限" + CStr(999) + "を超えています。"
                ElseIf 999 < WIdx Then
                    Return numRow.ToString + WSt + "のIDをチェックして下さい。" + vbLf + "idが制限" + CStr(999) + "を超えています。"
                ElseIf WIdx <= 0 Then
                    Return numRow.ToString + WSt + "のIDをチェックして下さい。" + vbLf + "idには1以上を入力して下さい。"
                ElseIf InIdx(WIdx).Ba <> 0 Or InIdx(WIdx).Sh <> 0 Or InIdx(WIdx).So <> 0 Then
                    Return numRow.ToString + WSt + "のIDをチェックして下さい。" + vbLf + "idが重複しています。"
                Else
                    ' Claims the next slot and records the id-to-slot mapping that the duplicate
                    ' check above reads for later rows.
                    num.Shell += 1
                    Sh(num.Shell).id = WIdx
                    InIdx(WIdx).Sh = num.Shell
                End If
            Else
                Return numRow.ToString + WSt + "のIDをチェックして下さい。" + vbLf + "idには整数を入力して下さい。"
            End If

            Sh(num.Shell).Title = str(2).trim

            If str(3).Trim.Length <> 0 Then
                If Integer.TryParse(str(3), WIdx) Then
                    If WIdx <= 0 Then
                        Return numRow.ToString + WSt + "のmidをチェックして下さい。" + vbLf + "マテリアルデータにmidには1以上を入力して下さい。"
                    Else
                        Sh(num.Shell).mid = WIdx
                    End If
                Else
                    Return numRow.ToString + WSt + "のmidをチェックして下さい。" + vbLf + "midには整数を入力して下さい。"
                End If
            Else
                ' A blank mid inherits the previous record's value, so only the first record must
                ' give it explicitly.
                If num.Shell = 1 Then
                    Return numRow.ToString + WSt + "のmidをチェックして下さい。" + vbLf + "最初のmidは入力して下さい。"
                Else
                    Sh(num.Shell).mid = Sh(num.Shell - 1).mid
                End If
            End If

            ' Thickness is read only when Dimension is 3, and in other modes field 4 is ignored
            ' and thic is not set here.
            If Main.Dimension = 3 Then
                If str(4).Trim.Length = 0 Then
                    If num.Shell = 1 Then
                        Return numRow.ToString + WSt + "の板厚をチェックして下さい。" + vbLf + "最初の板厚は入力して下さい。"
                    Else
                        Sh(num.Shell).thic = Sh(num.Shell - 1).thic
                    End If
                Else
                    If Double.TryParse(str(4), d) Then
                        If d < 0 Then
                            Return numRow.ToString + WSt + "の板厚をチェックして下さい。" + vbLf + "板厚は0以上を入力して下さい。"
                        Else
                            Sh(num.Shell).thic = d
                        End If
                    Else
                        Return numRow.ToString + WSt + "の板厚をチェックして下さい。" + vbLf + "板厚には実数を入力して下さい。"
                    End If
                End If
            End If

            ' A blank element type defaults to 4 for the first record and otherwise repeats the
            ' previous one. For example, a third row with field 5 empty copies the second row's
            ' type.
            If str(5).Trim.Length = 0 Then
                If num.Shell = 1 Then
                    Sh(num.Shell).ElemShape = 4
                Else
                    Sh(num.Shell).ElemShape = Sh(num.Shell - 1).ElemShape
                End If
            Else
                If Integer.TryParse(str(5), WIdx) Then
                    If WIdx < 2 Or WIdx > 5 Then
                        Return numRow.ToString + WSt + "の要素タイプをチェックして下さい。" + vbLf + "要素タイプは2～5を入力して下さい。"
                    Else
                        Sh(num.Shell).ElemShape = WIdx
                    End If
                Else
                    Return numRow.ToString + WSt + "の要素タイプをチェックして下さい。" + vbLf + "要素タイプには整数を入力して下さい。"
                End If
            End If

            ' A blank mapped mesh option defaults to 1 for the first record and otherwise repeats
            ' the previous record's value, and only 0 or 1 is accepted.
            If str(6).Trim.Length = 0 Then
                If num.Shell = 1 Then
                    Sh(num.Shell).mappedlevel = 1
                Else
                    Sh(num.Shell).mappedlevel = Sh(num.Shell - 1).mappedlevel
                End If
            Else
                If Integer.TryParse(str(6), WIdx) Then
                    If WIdx <> 0 And WIdx <> 1 Then
                        Return numRow.ToString + WSt + "のマップドメッシュオプションをチェックして下さい。" + vbLf + "マップドメッシュオプションは0または1を入力して下さい。"
                    Else
                        Sh(num.Shell).mappedlevel = WIdx
                    End If
                Else
                    Return numRow.ToString + WSt + "のマップドメッシュオプションをチェックして下さい。" + vbLf + "マップドメッシュオプションは0または1を入力して下さい。"
                End If
            End If

            Return ""

        Catch ex As Exception
            Select Case Main.Dimension
                Case 0, 3
                    Return "｢板プロパティ｣インプットデータの読込み中に予期しないエラーが発生しました。" + numRow.ToString + "行目をチェックして下さい。" + vbLf + ex.Message + vbLf + ex.StackTrace
                Case 2
                    Return "｢軸対称プロパティ｣インプットデータの読込み中に予期しないエラーが発生しました。" + numRow.ToString + "行目をチェックして下さい。" + vbLf + ex.Message + vbLf + ex.StackTrace
                Case Else
                    Return "｢板または軸対称プロパティ｣インプットデータの読込み中に予期しないエラーが発生しました。" + numRow.ToString + "行目をチェックして下さい。" + vbLf + ex.Message + vbLf + ex.StackTrace
            End Select
        End Try
    End Function
#End Region

End Module
