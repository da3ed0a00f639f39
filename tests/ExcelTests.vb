Imports ExcelDataReader

''' <summary>The Excel jobs: opening a model sheet of a workbook, saving the sheets as .xls, the beam-section
''' workbooks (梁部材ファイル名の設定) and their sections on the beam sheet.</summary>
<Collection("Program")>
Public Class ExcelTests

    <Fact>
    Public Sub OpenWorkbookOffersItsModelSheets()
        Dim frm = SheetTests.NewForm()
        ' No handler is passed: a workbook with no model sheet is refused with this message alone.
        Assert.Equal({"選択されたExcelファイルにはZ-CUIのモデルデータの含まれたシートはありませんでした。"},
                     Ui.Click(frm.MnuFileOpen, Ui.FileName(FileModelTests.Data("nomodel.xlsx"))))
        Dim offered() As String = Nothing
        ' The handler records the names offered, picks the second (index 1) and confirms.
        Dim chooseSecond = Sub(f As Windows.Forms.Form)
                               Dim dlg = DirectCast(f, DlgSheetName)
                               offered = dlg.LstSheet.Items.Cast(Of Object)().Select(Function(o) o.ToString()).ToArray()
                               dlg.LstSheet.SelectedIndex = 1
                               dlg.OK_Button.PerformClick()
                           End Sub
        Assert.Equal({"インプットファイルを読込みました。"}, Ui.Click(frm.MnuFileOpen, Ui.FileName(FileModelTests.Data("model.xlsx"), chooseSecond)))
        ' Only the two model sheets are offered, in workbook order.
        Assert.Equal({"モデル1", "モデル2"}, offered)
        ' The window title ends with the chosen sheet's name in parentheses, before 】.
        Assert.EndsWith("(モデル2)】", frm.Text)
        ' The cells show data from モデル2: its title in row 1, column 0, and 1000 at ポイント row 2,
        ' column 3.
        Assert.Equal("SECOND BEAM", frm.SprInput.Sheets(0).Cells(1, 0).Text)
        Assert.Equal(1000.0, CDbl(frm.SprInput.Sheets("ポイント").Cells(2, 3).Value))
    End Sub

    <Fact>
    Public Sub ExcelSaveWritesSheetValues()
        Dim frm = SheetTests.Opened(FileModelTests.Data("minimal.inp"))
        Dim xls = Path.Combine(FemapTests.NewFolder(), "sheets.xls")
        Assert.Equal({"Excel形式で" & xls & "に保存しました。"}, Ui.Click(frm.MnuFileSprSave, Ui.FileName(xls)))
        ' NextResult steps through every sheet, so all names are collected, but only the ポイント
        ' cells are scanned for the text "1000".
        Using s = File.OpenRead(xls), r = ExcelReaderFactory.CreateReader(s)
            Dim names As New List(Of String)
            Dim found = False
            Do
                names.Add(r.Name)
                If r.Name = "ポイント" Then
                    While r.Read()
                        For c = 0 To r.FieldCount - 1
                            ' Convert.ToString turns a numeric cell of 1000.0 into "1000", so a
                            ' number stored as a double still matches.
                            If Convert.ToString(r.GetValue(c)) = "1000" Then found = True
                        Next
                    End While
                End If
            Loop While r.NextResult()
            Assert.Contains("マテリアル", names)
            Assert.True(found)
        End Using
    End Sub

    <Theory>
    <InlineData("JIS", "FileBarPropJis", "部材合成_JIS.xlsx")>
    <InlineData("ユーザー", "FileBarPropUser", "部材合成_USER.xlsx")>
    Public Sub BeamSectionWorkbookIsChosen(item As String, key As String, book As String)
        Dim frm = SheetTests.NewForm()
        ' The submenu entry is found by its text prefix; Single fails if none or more than one
        ' entry matches.
        Dim menu = frm.MnuFileBarProp.DropDownItems.Cast(Of Windows.Forms.ToolStripMenuItem)().Single(Function(m) m.Text.StartsWith(item))
        ' The stored path is kept so the test can restore it at the end.
        Dim before = GetSetting("Z-CUI", "Database", key, "")
        ' Only the JIS case checks that a .csv file is refused with this message.
        If key = "FileBarPropJis" Then Assert.Equal({"Excelファイルを指定して下さい。"}, Ui.Click(menu, Ui.FileName("/tmp/sections.csv")))  ' one row is enough
        Dim chosen = Path.Combine(FemapTests.NewFolder(), book)
        ' The bundled workbook is copied into a new folder so the stored path differs from the
        ' default one.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, book), chosen)
        ' The copy is accepted with no message, and its full path is stored under Database and the
        ' key.
        Assert.Empty(Ui.Click(menu, Ui.FileName(chosen)))
        Assert.Equal(chosen, GetSetting("Z-CUI", "Database", key, ""))
        ' the next start reads the sections from the chosen workbook
        Assert.Equal(chosen, If(key = "FileBarPropJis", MdMain.FileBarPropJis, MdMain.FileBarPropUser))
        ' With no earlier value the key is deleted; otherwise the earlier value is written back.
        If before = "" Then DeleteSetting("Z-CUI", "Database", key) Else SaveSetting("Z-CUI", "Database", key, before)
    End Sub

    ''' <summary>A JIS section on the beam sheet takes the workbook's values; one the workbook lacks is named.</summary>
    <Fact>
    Public Sub BeamSheetSectionsComeFromTheWorkbook()
        Dim dir = FemapTests.NewFolder()
        ' This writes a copy of minimal.inp whose BAR section is replaced by the given JIS section
        ' name, in a file named after the section.
        Dim model = Function(section As String)
                        Dim f = Path.Combine(dir, section & ".inp")
                        File.WriteAllText(f, File.ReadAllText(FileModelTests.Data("minimal.inp")).Replace("BAR50X100 , 1 , BAR , 50.0 , 100.0", "L , 1 , " & section))
                        Return f
                    End Function
        Dim frm = SheetTests.Opened(model("JL75x75x6"))
        Dim saved = Path.Combine(dir, "saved.inp")
        Assert.Equal({"CSV形式で" & saved & "に保存しました。"}, Ui.Click(frm.MnuFileSave, Ui.FileName(saved)))
        ' After the save, the value a read through InIdx(1) is 872.7, compared to three decimal
        ' places.
        Assert.Equal(872.7, Ba(InIdx(1).Ba).a, 3)
        frm = SheetTests.Opened(model("JH999x999x9x9"))
        ' No file name is given: a section missing from the JIS workbook stops the save with a
        ' message naming it.
        Assert.Equal({"断面タイプJH999x999x9x9はJIS梁部材データベースにありません。"}, Ui.Click(frm.MnuFileSave))
    End Sub
End Class
