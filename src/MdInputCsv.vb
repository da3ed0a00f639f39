' Writes a readable check list of the current model to a text file and reports failure as a
' message string instead of throwing. CheckInputList reads the shared Main and Output settings,
' the num counts and the module-level arrays indexed from 1. It walks them in a fixed section
' order: header and settings, materials, shells, bars, points, lines, curves, surfaces, masses,
' rigid links, coordinate systems, supports, boundaries, loads, eigen settings, and last the
' dynamic loads with their tables. Before writing the dynamic-load section it prepares the tables
' named by Main.FileTable, either by reading one Excel sheet per entry or by checking that
' text-format tables already hold the requested ids. A single StreamWriter is opened at the start
' and closed on every exit path that reaches the open file.
Imports System.IO
Imports System.Text

Partial Module MdInput
    ''' <summary>
    ''' テキストチェックリストファイルの出力
    ''' </summary>
    ''' <param name="PutFile">登録するファイル名</param>
    ''' <returns>エラーならエラーメッセージを返す。正常なら空文字</returns>
    Public Function CheckInputList(ByVal PutFile) As String
        ' Kept at Nothing until the file opens, so each cleanup block can test it before Close;
        ' when opening fails the function returns before anything is written and there is no
        ' writer to close.
        Dim Sw As StreamWriter = Nothing
        ' Receives the message from the Excel table reader; a non-empty value ends the whole check
        ' list with that message.
        Dim errs As String = ""

        Try
            Try
                ' False overwrites any existing file instead of appending, and code page 932
                ' writes the Japanese labels in Shift_JIS.
                Sw = New StreamWriter(PutFile, False, Encoding.GetEncoding(932))
            Catch ex As Exception
                Return "チェックリストファイルのオープンに失敗しました。"
            End Try
            With Main
                ' Length is used as the condition, so any non-zero count is True and a field that
                ' is empty or only spaces produces no line; the same test guards each title and
                ' file-name line below.
                If .Version.Trim.Length Then
                    ' The version line is prefixed with the application title taken from the
                    ' assembly information.
                    Sw.WriteLine(My.Application.Info.Title & " Version" & .Version)
                End If
                If .Title.Trim.Length Then
                    Sw.WriteLine("TITLE:" & .Title)
                End If
                If .SubTitle.Trim.Length Then
                    Sw.WriteLine("SUBTITLE:" & .SubTitle)
                End If
                If .FileBarPropJis.Trim.Length Then
                    Sw.WriteLine("FileBarPropJis:" & .FileBarPropJis)
                End If
                If .FileBarPropUser.Trim.Length Then
                    Sw.WriteLine("FileBarPropUser:" & .FileBarPropUser)
                End If
                If .FileTable.Trim.Length Then
                    Sw.WriteLine("FileTable:" & .FileTable)
                End If
                If .FileExport.Trim.Length Then
                    Sw.WriteLine("FileExport:" & .FileExport)
                End If
                If .FileFemap.Trim.Length Then
                    Sw.WriteLine("FileFemap:" & .FileFemap)
                End If
                If .FileCheck.Trim.Length Then
                    Sw.WriteLine("FileCheck:" & .FileCheck)
                End If
                ' Only solver codes 0 and 1 are named; any other value leaves the solver line out,
                ' and the analysis-type choice below likewise writes nothing for values outside 0
                ' to 2.
                If .Solver = 0 Then
                    Sw.WriteLine("ソルバー:MSC/NASTRAN")
                ElseIf .Solver = 1 Then
                    Sw.WriteLine("ソルバー:NX/NASTRAN")
                End If
                If .AnaType = 0 Then
                    Sw.WriteLine("解析タイプ:静解析")
                ElseIf .AnaType = 1 Then
                    Sw.WriteLine("解析タイプ:固有値解析")
                ElseIf .AnaType = 2 Then
                    Sw.WriteLine("解析タイプ:動解析")
                End If
                ' Written unconditionally, so every check list carries the step and case ids even
                ' when they are zero.
                Sw.WriteLine("StepNo:" & .StepNo & " sid:" & .Sid & " mid:" & .Mid & " Lid:" & .Load & " meth:" & .Meth & " dload:" & .Dload)
            End With
            'ModelOutput
            With Output
                Dim str As String
                ' Nothing is written while the master flag is off, whatever the individual flags
                ' hold. Labels are appended in a fixed order, so with only flagDisp and flagStre
                ' set the line is "Output 節点変位 要素応力".
                If .flag = True Then
                    str = "Output"
                    If .flagOloa = True Then
                        str = str & " 節点荷重"
                    End If
                    If .flagSpcf = True Then
                        str = str & " 節点反力"
                    End If
                    If .flagDisp = True Then
                        str = str & " 節点変位"
                    End If
                    If .flagAcce = True Then
                        str = str & " 加速度"
                    End If
                    If .flagForc = True Then
                        str = str & " 要素荷重"
                    End If
                    If .flagStre = True Then
                        str = str & " 要素応力"
                    End If
                    Sw.WriteLine(str)
                End If
            End With

            'ModelMaterial
            For i = 1 To num.Material
                ' Entries run from index 1 to the count, so index 0 is never read and a count of
                ' zero writes no MAT lines; the shell, bar, point and later loops follow the same
                ' rule.
                With Ma(i)
                    Sw.WriteLine("MAT ID:" & .id & " Title:" & .Title & " Ex:" & .Ex & " Gx:" & .Gx & " Nuxy:" & .Nuxy & " den:" & .den)
                End With
            Next
            'ModelShell
            For i = 1 To num.Shell
                With Sh(i)
                    Sw.WriteLine("SHELL ID:" & .id & " Title:" & .Title & " mid:" & .mid & " THIC:" & .thic)
                End With
            Next
            'ModelBar
            For i = 1 To num.Bar
                With Ba(i)
                    ' The comparison with INPUT is case-sensitive; the full section constants are
                    ' spread over three lines that each repeat id, title, mid and type so every
                    ' line reads on its own.
                    If .Type = "INPUT" Then
                        Sw.WriteLine("BAR ID:" & .id & " Title:" & .Title & " mid:" & .mid & " TYPE:" & .Type & " A:" & .a & " I1:" & .i1 & " I2:" & .i2 & " J:" & .j & " NSM:" & .nsm)
                        Sw.WriteLine("BAR ID:" & .id & " Title:" & .Title & " mid:" & .mid & " TYPE:" & .Type & " C1:" & .c1 & " C2:" & .c2 & " D1:" & .d1 & " D2:" & .d2 & " E1:" & .e1 & " E2:" & .e2 & " F1:" & .f1 & " F2:" & .f2)
                        Sw.WriteLine("BAR ID:" & .id & " Title:" & .Title & " mid:" & .mid & " TYPE:" & .Type & " K1:" & .k1 & " K2:" & .k2 & " I12:" & .i12)
                    ' Types whose first letter is J or U in either case get a single line with no
                    ' dimension values; every other type falls through to the six DI dimensions.
                    ElseIf .Type.ToUpper.Substring(0, 1) = "J" Or .Type.ToUpper.Substring(0, 1) = "U" Then
                        Sw.WriteLine("BAR ID:" & .id & " Title:" & .Title & " mid:" & .mid & " TYPE:" & .Type)
                    Else
                        Sw.WriteLine("BAR ID:" & .id & " Title:" & .Title & " mid:" & .mid & " TYPE:" & .Type & " DI1:" & .di1 & " DI2:" & .di2 & " DI3:" & .di3 & " DI4:" & .di4 & " DI5:" & .di5 & " DI6:" & .di6)

                    End If
                End With
            Next
            'ModelPoint
            For i = 1 To num.Point
                With Po(i)
                    Sw.WriteLine("POINT ID:" & .id & " x:" & .x & " y:" & .y & " z:" & .z)
                End With
            Next
            'ModelLine
            For i = 1 To num.Geometry
                With Gm(i)
                    ' iType below 10 is written as a line, and the curve loop below takes 10 to
                    ' 19. An iType of exactly 10 therefore appears only under CURVE.
                    If .iType < 10 Then
                        Sw.WriteLine("LINE ID:" & .id & " pid:" & .pid & " p1:" & .p1 & " p2:" & .p2 & " dv:" & .dv & " x:" & .x & " y:" & .y & " z:" & .z)
                    End If
                End With
            Next
            'ModelCurve
            For i = 1 To num.Geometry
                With Gm(i)
                    ' Together with the line loop this splits the same index range by iType;
                    ' entries of 20 and above are listed only if the surface loop accepts them.
                    If .iType >= 10 AndAlso .iType < 20 Then
                        Sw.WriteLine("CURVE ID:" & .id & " pid:" & .pid & " p1:" & .p1 & " p2:" & .p2 & " p3:" & .p3 & " dv:" & .dv & " x:" & .x & " y:" & .y & " z:" & .z)
                    End If
                End With
            Next
            'ModelSolidSurface
            Dim strLid As String
            For i = 1 To num.Geometry
                With Gm(i)
                    ' Reset for each entry so labels from one surface never carry into the next.
                    strLid = ""
                    With Gm(i).lid
                        ' Only iType 80, 83 and 100 are written, each with its lid array numbered
                        ' from C1; a lid of {4, 7} becomes " C1:4 C2:7". Other geometry codes of
                        ' 20 and above appear nowhere in the list.
                        Select Case Gm(i).iType
                            Case 80, 83, 100
                                For j = 0 To (Gm(i).lid.Length) - 1
                                    strLid = strLid & " C" & (j + 1).ToString.Trim & ":" & Gm(i).lid(j).ToString
                                Next
                                Sw.WriteLine("SURFACE ID:" & Gm(i).id & " pid:" & Gm(i).pid & strLid)
                        End Select
                    End With
                End With
            Next
            'ModelMass
            For i = 1 To num.Mass
                ' Type 1 is written with x, y and z coordinates, type 2 with the value p instead;
                ' any other type is skipped.
                Select Case Ms(i).iType
                    Case 1
                        Sw.WriteLine("MASS ID:" & Ms(i).id & " mass:" & Ms(i).Mass & " offx:" & Ms(i).Offx & " offy:" & Ms(i).Offy & " offz:" & Ms(i).Offz & " x:" & Ms(i).x & " y:" & Ms(i).y & " z:" & Ms(i).z)
                    Case 2
                        Sw.WriteLine("MASS ID:" & Ms(i).id & " mass:" & Ms(i).Mass & " offx:" & Ms(i).Offx & " offy:" & Ms(i).Offy & " offz:" & Ms(i).Offz & " p:" & Ms(i).p)
                End Select
            Next
            'ModelRigid
            For i = 1 To num.Rigid
                With Rb(i)
                    ' str collects the main-side and sub-side values first and is then appended to
                    ' whichever RIGID line the Type and MainType choose below.
                    Dim str As String = ""
                    ' SubType 1 describes the main side by coordinates and SubType 2 or 3 by
                    ' MainId; any other SubType leaves str empty.
                    Select Case Rb(i).SubType
                        Case 1
                            str = str & " x:" & Rb(i).MainX.ToString
                            str = str & " y:" & Rb(i).MainY.ToString
                            str = str & " z:" & Rb(i).MainZ.ToString
                        Case 2, 3
                            str = str & " p:" & Rb(i).MainId.ToString
                    End Select

                    Dim xx(), yy(), zz() As Double
                    Select Case Rb(i).SubType
                        Case 1
                            xx = Rb(i).x
                            yy = Rb(i).y
                            zz = Rb(i).z
                            With Rb(i)
                                ' The x array's length drives the loop and y and z are read at the
                                ' same index, so both must be at least as long as x. With main (0,
                                ' 0, 1) and one sub point (2, 3, 4), str becomes " x:0 y:0 z:1
                                ' x1:2 y1:3 z1:4".
                                For j = 0 To xx.Length - 1
                                    str = str & " x" & (j + 1).ToString.Trim & ":" & xx(j).ToString
                                    str = str & " y" & (j + 1).ToString.Trim & ":" & yy(j).ToString
                                    str = str & " z" & (j + 1).ToString.Trim & ":" & zz(j).ToString
                                Next
                            End With
                        Case 2, 3
                            With Rb(i)
                                ' Sub ids are numbered from p1 in array order.
                                For j = 0 To .Subp.Length - 1
                                    str = str & " p" & (j + 1).ToString.Trim & ":" & .Subp(j).ToString
                                Next
                            End With
                    End Select

                    ' Type 2 writes one component value and Type 3 adds comp2; MainType 1 puts
                    ' nothing between factor and str, while MainType 2 or 3 inserts the main id.
                    ' Types other than 2 or 3 write no RIGID line even though str was built.
                    Select Case Rb(i).Type
                        Case 2
                            Select Case Rb(i).MainType
                                Case 1
                                    Sw.WriteLine("RIGID ID:" & Rb(i).id & " eid:" & Rb(i).id & " copm:" & Rb(i).comp1 & " factor:" & Rb(i).Factor & str)
                                Case 2, 3
                                    Sw.WriteLine("RIGID ID:" & Rb(i).id & " eid:" & Rb(i).id & " comp:" & Rb(i).comp1 & " factor:" & Rb(i).Factor & " p:" & Rb(i).MainId & str)
                            End Select
                        Case 3
                            Select Case Rb(i).MainType
                                Case 1
                                    Sw.WriteLine("RIGID ID:" & Rb(i).id & " eid:" & Rb(i).id & " comp1:" & Rb(i).comp1 & " factor:" & Rb(i).Factor & " comp2:" & Rb(i).comp2 & str)
                                Case 2, 3
                                    Sw.WriteLine("RIGID ID:" & Rb(i).id & " eid:" & Rb(i).id & " comp1:" & Rb(i).comp1 & " factor:" & Rb(i).Factor & " comp2:" & Rb(i).comp2 & " MainId:" & Rb(i).MainId & str)
                            End Select
                    End Select
                End With
            Next
            'ModelCsys
            For i = 1 To num.Csys
                With Cs(i)
                    Sw.WriteLine("LOCAL COODINATE CYSTEM  ID:" & .id & " Title:" & .Title & " x:" & .x & " y:" & .y & " z:" & .z & " rotx:" & .rotx & " roty:" & .roty & " rotz:" & .rotz & " type:" & .type)
                End With
            Next
            'ModelLocalCsys
            For i = 1 To num.LocalId
                With Ln(i)
                    Dim str As String = ""
                    With Ln(i).p
                        ' iType chooses how the definition is listed: 0 as a single axis line, 1
                        ' by coordinate triples, and 2 to 4 by the ids held in p with prefixes p,
                        ' c and s. Any other value writes nothing.
                        Select Case Ln(i).iType
                            Case 0
                                Sw.WriteLine("LOCAL COODINATE CYSTEM INPUT ID:" & Ln(i).defCsys & " OUTPUT ID:" & Ln(i).defCsys & " axis:" & Ln(i).axis & " xoordD:" & Ln(i).coord)
                            Case 1 '座標
                                Dim xx(), yy(), zz() As Double
                                xx = Ln(i).x
                                yy = Ln(i).y
                                zz = Ln(i).z
                                ' As in the rigid case, x's length drives the loop and y and z are
                                ' read at the same index.
                                For j = 0 To xx.Length - 1
                                    str = str & " x" & (j + 1).ToString.Trim & ":" & xx(j).ToString
                                    str = str & " y" & (j + 1).ToString.Trim & ":" & yy(j).ToString
                                    str = str & " z" & (j + 1).ToString.Trim & ":" & zz(j).ToString
                                Next
                                Sw.WriteLine("LOCAL COODINATE CYSTEM INPUT ID:" & Ln(i).defCsys & " OUTPUT ID:" & Ln(i).defCsys & " 座標値" & str)
                            Case 2 'ポイント
                                ' Inside With Ln(i).p, .Length is the length of p, so ids are
                                ' numbered from p1 in array order; the curve and surface cases
                                ' reuse the same array with other prefixes.
                                For j = 0 To .Length - 1
                                    str = str & " p" & (j + 1).ToString.Trim & ":" & Ln(i).p(j).ToString
                                Next
                                Sw.WriteLine("LOCAL COODINATE CYSTEM INPUT ID:" & Ln(i).defCsys & " OUTPUT ID:" & Ln(i).defCsys & " ポイント" & str)
                            Case 3 'カーブ
                                For j = 0 To .Length - 1
                                    str = str & " c" & (j + 1).ToString.Trim & ":" & Ln(i).p(j).ToString
                                Next
                                Sw.WriteLine("LOCAL COODINATE CYSTEM INPUT ID:" & Ln(i).defCsys & " OUTPUT ID:" & Ln(i).defCsys & " カーブ" & str)
                            Case 4
                                For j = 0 To .Length - 1
                                    str = str & " s" & (j + 1).ToString.Trim & ":" & Ln(i).p(j).ToString
                                Next
                                Sw.WriteLine("LOCAL COODINATE CYSTEM INPUT ID:" & Ln(i).defCsys & " OUTPUT ID:" & Ln(i).defCsys & " サーフェイス" & str)
                        End Select
                    End With
                End With
            Next
            For i = 1 To num.Mpc
                With Mp(i)
                    Select Case Mp(i).iType
                        Case 1
                        Case 2
                        Case 3
                        Case 4
                    End Select
                End With
            Next
            'ModelSupport
            For i = 1 To num.Support
                With Vs(i)
                    Sw.WriteLine("SUPORT ID:" & .id & " comp:" & .comp)
                End With
            Next
            'ModelBoundary
            For i = 1 To num.Boundary
                With Bc(i)
                    Dim str As String = ""
                    With Bc(i).p
                        ' Codes -1 to -3 write one line with coordinate system and axis; 1 to 4
                        ' list coordinates or ids as the local coordinate cases do; any other code
                        ' writes no BOUNDARY line.
                        Select Case Bc(i).iType
                            Case -1, -2, -3

                                Sw.WriteLine("BOUNDARY ID:" & Bc(i).id & " coord:" & Bc(i).coord & " comp:" & Bc(i).Comp & " axis:" & Bc(i).axis)

                            Case 1 '座標
                                Dim xx(), yy(), zz() As Double
                                xx = Bc(i).x
                                yy = Bc(i).y
                                zz = Bc(i).z
                                ' Here the y array's length drives the loop, so x and z must hold
                                ' at least as many values as y.
                                For j = 0 To yy.Length - 1
                                    str = str & " x" & (j + 1).ToString.Trim & ":" & xx(j).ToString
                                    str = str & " y" & (j + 1).ToString.Trim & ":" & yy(j).ToString
                                    str = str & " z" & (j + 1).ToString.Trim & ":" & zz(j).ToString
                                Next
                                Sw.WriteLine("BOUNDARY ID:" & Bc(i).id & " comp:" & Bc(i).Comp & " 座標値" & str)
                            Case 2 'ポイント
                                ' As with the local systems, .Length comes from the enclosing With
                                ' Bc(i).p.
                                For j = 0 To .Length - 1
                                    str = str & " p" & (j + 1).ToString.Trim & ":" & Bc(i).p(j).ToString
                                Next
                                Sw.WriteLine("BOUNDARY ID:" & Bc(i).id & " comp:" & Bc(i).Comp & " ポイント" & str)
                            Case 3 'カーブ
                                For j = 0 To .Length - 1
                                    str = str & " c" & (j + 1).ToString.Trim & ":" & Bc(i).p(j).ToString
                                Next
                                Sw.WriteLine("BOUNDARY ID:" & Bc(i).id & " comp:" & Bc(i).Comp & " カーブ" & str)
                            Case 4
                                For j = 0 To .Length - 1
                                    str = str & " s" & (j + 1).ToString.Trim & ":" & Bc(i).p(j).ToString
                                Next
                                Sw.WriteLine("BOUNDARY ID:" & Bc(i).id & " comp:" & Bc(i).Comp & " サーフェイス" & str)
                        End Select
                    End With
                End With
            Next
            'ModelLoad
            For i = 1 To num.Load
                With Lo(i)
                    Sw.WriteLine("LOAD ID:" & .id & " type:" & .Type & " sc:" & .sc & " Loadx:" & .Loadx & " Loady:" & .Loady & " Loadz:" & .Loadz)
                End With
            Next
            'ModelMeth	
            For i = 1 To num.Eigen
                With Eg(i)
                    Sw.WriteLine("EIGEN ID:" & .id & " freqmac:" & .FreqMax)
                End With
            Next
            '動解析テーブル
            If Path.GetExtension(Main.FileTable).ToUpper = ".XLSX" Or Path.GetExtension(Main.FileTable).ToUpper = ".XLS" Then
                ' ToUpper makes the extension test case-insensitive, so ".xlsx" and ".XLS" both
                ' take the Excel path. An extension outside the four checked here skips both
                ' preparation blocks, but DLOAD lines are still written below.
                For i = 1 To num.Dload
                    ' Each entry reads its own sheet and condition from the workbook; the first
                    ' non-empty result closes the writer and is returned, so lines already written
                    ' stay in the file and later entries are not processed.
                    errs = BELVOZA.MdExcelTable.GetFileTableExcel(Main.FileTable, Dl(i).Sheet, Dl(i).Cond)
                    If errs.Length Then
                        If Not Sw Is Nothing Then
                            Sw.Close()
                            Sw = Nothing
                        End If
                        Return errs
                    End If
                    ' Ta(i) takes entry i's tid at the same index, so the id match in the output
                    ' loop below finds it.
                    Ta(i).id = Dl(i).tid
                Next
            End If
            If Path.GetExtension(Main.FileTable).ToUpper = ".TBL" Or Path.GetExtension(Main.FileTable).ToUpper = ".DAT" Then
                For i = 1 To num.Dload
                    For j = 1 To num.Table
                        If Dl(i).tid = Ta(j).id Then
                            Exit For
                        End If
                        ' Text tables must already be loaded; this block only checks each tid. The
                        ' note is written when the last index is reached without a match: with
                        ' num.Table = 3 and ids 2, 5, 9, tid 7 reaches j = 3 unmatched and writes
                        ' it, while ids 2, 5, 7 exit at j = 3 first. With no tables at all the
                        ' note is never written.
                        If j = num.Table Then
                            Sw.WriteLine("テキスト形式のテーブルデータに指定されたテーブルid:" & Dl(i).tid.ToString.Trim & "はありませんでした。")
                        End If
                    Next
                Next
            End If
            For i = 1 To num.Dload
                With Dl(i)
                    ' Sheet and condition are listed only when the table file has an Excel
                    ' extension.
                    If Path.GetExtension(Main.FileTable).ToUpper = ".XLS" Or Path.GetExtension(Main.FileTable).ToUpper = ".XLSX" Then
                        Sw.WriteLine("DLOAD ID:" & .id & " SC1:" & .sc1 & " sc2:" & .sc2 & " tid:" & .tid & " damp:" & .damp & " sheet:" & .Sheet & " cond:" & .Cond)
                    Else
                        Sw.WriteLine("DLOAD ID:" & .id & " SC1:" & .sc1 & " sc2:" & .sc2 & " tid:" & .tid & " damp:" & .damp)
                    End If
                    ' Every table whose id equals the tid is listed, so repeated ids print more
                    ' than once and an unmatched tid prints only its DLOAD line. Each point line
                    ' carries the loop indexes i, j and k, with k counting from 0 up to nData - 1.
                    For j = 1 To num.Table
                        With Ta(j)
                            If Dl(i).tid = Ta(j).id Then
                                Sw.WriteLine("TABLE ID:" & .id)
                                For k = 0 To .nData - 1
                                    Sw.WriteLine("i:" & i & " j:" & j & " k:" & k & " x:" & .x(k) & " y:" & .y(k))
                                Next
                            End If
                        End With
                    Next
                End With
            Next

            ' Normal end: closing flushes the buffered lines, and the empty string is the success
            ' signal.
            If Not Sw Is Nothing Then
                Sw.Close()
                Sw = Nothing
            End If
            Return ""

        Catch ex As Exception
            If Not Sw Is Nothing Then
                Sw.Close()
                Sw = Nothing
            End If
            ' Any exception after the file opened lands here; the partial file is closed and left
            ' in place, and the fixed text, the exception message and the stack trace are joined
            ' with line feeds.
            Return "チェックリストの出力中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

End Module
