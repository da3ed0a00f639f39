' Writes the property sheets edited in the Spread control back into the running FEMAP model,
' either one sheet or every changed sheet. SprEditPropaty first reads and validates each changed
' sheet into the shared arrays Ma, Sh, Ba, So and Ms, with their counts in num, through the
' SprGet* readers such as SprGetPropatyMass. Only after those reads succeed does it delete the
' matching materials or properties from FEMAP and call the Femap* writers to rebuild them from the
' arrays. flagSheeetChange records which sheets need this. Errors come back as a message string,
' with an empty string meaning success.
Imports FarPoint.Win.Spread
Imports femap

Partial Public Class FrmEditProperty
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Passed to GetSheetIndex to select the sheet that SprGetPropatyMass reads.
    ''' </summary>
    Private Const EDITSHEET_NAME_PMASS As String = "質量プロパティ"    '' シート名称

    ''' <summary>
    ''' iType 0 processes every sheet; 1 to 5 select materials, shells, bars, solids or masses, and
    ''' flagSheeetChange index iType-1 is that sheet's change flag.
    ''' </summary>
    Public Function SprEditPropaty(ByVal iType As Integer) As String
        Try
            Dim sError As String = ""
            Dim i1 As Integer
            Dim i2 As Integer
            ' For example, iType = 3 gives i1 = i2 = 2, so only the bar flag is checked and
            ' cleared; iType = 0 spans the whole flag array.
            If iType = 0 Then
                i1 = 0
                i2 = flagSheeetChange.Length - 1
            Else
                i1 = iType - 1
                i2 = iType - 1
            End If
            ' Exits on the first set flag; for example, with flags (F,F,T,F,F) and iType 0 it
            ' stops at i = 2. If it reaches i2 with every flag clear, nothing is saved and the
            ' "not modified" message is returned.
            For i As Integer = i1 To i2
                If flagSheeetChange(i) Then
                    Exit For
                Else
                    If i = i2 Then
                        Return "入力データが修正されていません。"
                    End If
                End If
            Next
            Array.Clear(InIdx, 0, InIdx.Length)
            If flagSheeetChange(0) AndAlso (iType = 0 Or iType = 1) Then
                '' 材料プロパティの読込み
                num.Material = 0
                Array.Clear(Ma, 0, Ma.Length)
                sError = SprGetMaterial(SprPropaty)
                If sError.Length <> 0 Then
                    Return sError
                End If
                Console.WriteLine("num.Material:" & num.Material)
                For i As Integer = 1 To num.Material
                    With Ma(i)
                        Console.WriteLine("id:" & .id & " title:" & .Title & _
                                          " e:" & .Ex & " g:" & .Gx & " v:" & .Nuxy & " deb:" & .den)
                    End With
                Next
            End If
            If flagSheeetChange(1) AndAlso (iType = 0 Or iType = 2) Then
                '' シェルプロパティの読込み
                Dim id(999) As Long
                Dim Shell(999) As Long
                Dim Nid As Long
                Dim ShellType As Long
                With femap.feProp
                    .First()
                    Do
                        ' Records every existing plate or axisymmetric property's id and type, so
                        ' rows re-entered with the same id keep their type. ShellType ends up
                        ' holding the last such type seen, which becomes the default.
                        If .type = zElementType.FET_L_PLATE Or _
                           .type = zElementType.FET_P_PLATE Or _
                           .type = zElementType.FET_L_AXISYM Or _
                           .type = zElementType.FET_P_AXISYM Then
                            Nid += 1
                            id(Nid) = .id
                            Shell(Nid) = .type
                            ShellType = .type
                        End If
                    Loop While .Next
                End With
                ' ShellType is still 0 only when the model had none of the four shell types, so
                ' the user is asked for one.
                If ShellType = 0 Then
                    Dim iVal As Long
                    Do
                        Dim iStr As String
                        iStr = InputBox("板プロパティのタイプを選択して下さい。" & vbNewLine & _
                                        "1:板(線形)、2:板(二次)" & vbNewLine & _
                                        "3:軸対称(線形)、4:軸対称(二次)", _
                                        "タイトルバー文字列", "1")
                        ' Val returns 0 for a cancelled or non-numeric reply, so the prompt
                        ' repeats until 1 to 4 is entered. It reads a leading number, so "2x"
                        ' counts as 2.
                        iVal = Val(iStr)
                        Select Case iVal
                            Case 1
                                ShellType = zElementType.FET_L_PLATE
                            Case 2
                                ShellType = zElementType.FET_P_PLATE
                            Case 3
                                ShellType = zElementType.FET_L_AXISYM
                            Case 4
                                ShellType = zElementType.FET_P_AXISYM
                        End Select
                    Loop While Not (iVal >= 1 And iVal <= 4)
                End If
                ' The reader appends from num.Shell + 1, so the count must be reset first. The
                ' Array.Clear also leaves every ShellType at 0, which the test below relies on.
                num.Shell = 0
                Array.Clear(Sh, 0, Sh.Length)
                sError = SprGetPShell(SprPropaty)
                If sError.Length <> 0 Then
                    Return sError
                End If
                For i As Integer = 1 To num.Shell
                    With Sh(i)
                        For ii As Integer = 1 To Nid
                            If .id = id(ii) Then
                                .ShellType = Shell(ii)
                                Exit For
                            End If
                        Next
                        ' A sheet row whose id matched no existing shell property gets the default
                        ' type: either the last type found in the model or the user's choice.
                        If .ShellType = 0 Then
                            .ShellType = ShellType
                        End If
                    End With
                Next
            End If
            If flagSheeetChange(2) AndAlso (iType = 0 Or iType = 3) Then
                '' バープロパティの読込み
                num.Bar = 0
                Array.Clear(Ba, 0, Ba.Length)
                sError = SprGetPBar(SprPropaty)
                If sError.Length <> 0 Then
                    Return sError
                End If
            End If
            If flagSheeetChange(3) AndAlso (iType = 0 Or iType = 4) Then
                '' ソリッドプロパティの読込み
                num.Solid = 0
                Array.Clear(So, 0, So.Length)
                sError = SprGetPSolid(SprPropaty)
                If sError.Length <> 0 Then
                    Return sError
                End If
            End If
            If flagSheeetChange(4) AndAlso (iType = 0 Or iType = 5) Then
                '' 質量プロパティの読込み
                num.Mass = 0
                Array.Clear(Ms, 0, Lo.Length)
                sError = SprGetPropatyMass()
                If sError.Length <> 0 Then
                    Return sError
                End If
                Console.WriteLine("num.Mass:" & num.Mass)
                For i As Integer = 1 To num.Mass
                    With Ms(i)
                        Console.WriteLine("id:" & .id & " Mass:" & .Mass & _
                                          " e:" & .Offx & " g:" & .Offx & " Offy:" & .Offy & " Offz:" & .Offz)
                    End With
                Next
            End If
            ' Attaches to the running FEMAP model through COM. If FEMAP is not running, this
            ' raises an error that the Catch turns into a message. Because every sheet was read
            ' above, a validation error has already returned before anything in the model is
            ' deleted.
            femap = GetObject(, "femap.model")
            ' Deletes every material in the model, then recreates them all from Ma through
            ' FemapMaterial.
            If flagSheeetChange(0) AndAlso (iType = 0 Or iType = 1) Then
                '' マテリアルの削除
                With femap.feMatl
                    .First()
                    Do
                        .delete(.id)
                    Loop While .Next
                    If sError.Length = 0 Then
                        sError = FemapMaterial()
                        If sError.Length <> 0 Then
                            Return sError
                        End If
                    End If
                End With
            End If
            If flagSheeetChange(1) AndAlso (iType = 0 Or iType = 2) Then
                '' シェルの削除
                With femap.feProp
                    .First()
                    Do
                        ' Deletes only the four types that the earlier scan collected, so
                        ' properties of other kinds survive the shell rebuild.
                        If .type = zElementType.FET_L_PLATE Or _
                           .type = zElementType.FET_P_PLATE Or _
                           .type = zElementType.FET_L_AXISYM Or _
                           .type = zElementType.FET_P_AXISYM Then
                            .delete(.id)
                        End If
                    Loop While .Next
                    If sError.Length = 0 Then
                        sError = FemapPropatyShell()
                        If sError.Length <> 0 Then
                            Return sError
                        End If
                    End If
                End With
            End If
            If flagSheeetChange(2) AndAlso (iType = 0 Or iType = 3) Then
                '' バーの削除
                With femap.feProp
                    .First()
                    Do
                        ' Bar, solid and mass rebuilds follow the shell pattern: delete the
                        ' properties of their own types, then write the array back.
                        If .type = zElementType.FET_L_BAR Then
                            .delete(.id)
                        End If
                    Loop While .Next
                    If sError.Length = 0 Then
                        sError = FemapPropatyBar()
                        If sError.Length <> 0 Then
                            Return sError
                        End If
                    End If
                End With
            End If
            If flagSheeetChange(3) AndAlso (iType = 0 Or iType = 4) Then
                '' ソリッドの削除
                With femap.feProp
                    .First()
                    Do
                        If .type = zElementType.FET_L_SOLID Or _
                           .type = zElementType.FET_P_SOLID Then
                            .delete(.id)
                        End If
                    Loop While .Next
                    If sError.Length = 0 Then
                        sError = FemapPropatySolid()
                        If sError.Length <> 0 Then
                            Return sError
                        End If
                    End If
                End With
            End If
            If flagSheeetChange(4) AndAlso (iType = 0 Or iType = 5) Then
                '' 質量の削除
                With femap.feProp
                    .First()
                    Do
                        If .type = zElementType.FET_L_MASS Then
                            .delete(.id)
                        End If
                    Loop While .Next
                    If sError.Length = 0 Then
                        sError = FemapPropatyMass()
                        If sError.Length <> 0 Then
                            Return sError
                        End If
                    End If
                End With
            End If
            ' Flags are cleared only after every write has succeeded. Any earlier return leaves
            ' them set, so the next call tries again.
            For i As Integer = i1 To i2
                flagSheeetChange(i) = False
            Next
            Return ""
        Catch ex As Exception
            ' Any exception, including one from FEMAP, is returned as a message with its stack
            ' trace instead of being thrown.
            Return "予期しないエラーが発生しました。" + vbLf + ex.Message + vbLf + ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' Appends each filled row to Ms starting at num.Mass + 1, so the caller must reset num.Mass
    ''' first. It returns "" on success, or a message after moving the active cell to the offending
    ''' cell.
    ''' </summary>
    Public Function SprGetPropatyMass() As String
        Try
            Dim RowCount As Integer
            Dim dVal As Double
            Dim Nid As Integer
            With SprPropaty
                .ActiveSheetIndex = GetSheetIndex(SprPropaty, EDITSHEET_NAME_PMASS)
                With .ActiveSheet
                    RowCount = .RowCount - 1
                    For i As Integer = 0 To RowCount
                        ' The trimmed length serves as a Boolean, where any non-zero length is
                        ' true, so rows whose PID cell is blank or whitespace are skipped.
                        If .Cells(i, 0).Text.Trim.Length Then
                            ' Integer.TryParse accepts surrounding spaces, so " 12" is read as PID
                            ' 12.
                            If Not Integer.TryParse(.Cells(i, 0).Text, Nid) Then
                                .SetActiveCell(i, 0)
                                Return "PIDには整数を入力して下さい。"
                            Else
                                If Nid <= 0 Then
                                    .SetActiveCell(i, 0)
                                    Return "PIDには1以上を入力して下さい。"
                                End If
                            End If
                            ' The entry is counted and its id stored before the mass is checked. A
                            ' failing row still raises num.Mass, but the caller stops on the
                            ' returned message.
                            num.Mass += 1
                            Ms(num.Mass).id = Nid
                            If Not Double.TryParse(.Cells(i, 1).Text, dVal) Then
                                .SetActiveCell(i, 1)
                                Return "質量には実数を入力して下さい。"
                            Else
                                ' Zero and negative masses are rejected; any positive value is
                                ' accepted.
                                If dVal <= 0 Then
                                    .SetActiveCell(i, 1)
                                    Return "質量には1以上を入力して下さい。"
                                End If
                            End If
                            Ms(num.Mass).Mass = dVal
                            ' Columns 2 to 4 are the x, y and z offsets and are optional. For
                            ' example, the cells "", "0.1", "" set only Offy to 0.1, leaving Offx
                            ' and Offz with whatever the entry already held.
                            For j As Integer = 2 To 4
                                If .Cells(i, j).Text.Trim.Length Then
                                    If Not Double.TryParse(.Cells(i, j).Text, dVal) Then
                                        .SetActiveCell(i, j)
                                        ' The message uses that column's header text, so it names
                                        ' the offset exactly as the sheet shows it.
                                        Return .ColumnHeader.Cells(0, j).Text + "には実数を入力して下さい。"
                                    End If
                                    Select Case j
                                        Case 2
                                            Ms(num.Mass).Offx = dVal
                                        Case 3
                                            Ms(num.Mass).Offy = dVal
                                        Case 4
                                            Ms(num.Mass).Offz = dVal
                                    End Select
                                End If
                            Next
                        End If
                    Next
                End With
            End With
            Return ""
        Catch ex As Exception
            Return "予期しないエラーが発生しました。" + vbLf + ex.Message + vbLf + ex.StackTrace
        End Try
    End Function
End Class
