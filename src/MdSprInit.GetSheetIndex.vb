Option Strict Off
Option Explicit On

Partial Module MdSprInit

    '-----------------------------------------------------------------------------
    'Name       :GetSheetIndex
    'Format     :nSheet_Index% = GetSheetIndex(ActiveSheet.ID, "Sheet5")
    'Purpose    :Spread Sheet Tab의 Index$를 구한다.
    'Parameters :SheetName$
    'Return     :Tab Index(Integer형)
    '-----------------------------------------------------------------------------
    Public Function GetSheetIndex(ByRef SprObj As Object, ByRef SheetName As String) As Integer
        Dim nLoop As Integer

        With SprObj
            For nLoop = 0 To .Sheets.Count - 1
                ' The first matching tab wins, so duplicate sheet names return the lowest index.
                If .Sheets(nLoop).SheetName = SheetName Then
                    GetSheetIndex = nLoop
                    Exit Function
                End If
            Next
        End With
        ' Reached when no name matches or the control has no sheets; callers must check for -1.
        GetSheetIndex = -1
    End Function

End Module
