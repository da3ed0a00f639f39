Imports System.Windows.Forms

''' <summary>The input sheets: ファイルを開く and ファイルを保存, 新しいファイルを開く, typing into cells, Delete.</summary>
<Collection("Program")>
Public Class SheetTests

    ' The main window as the program starts it (trial check, settings, sheets made by SprInitAll)
    Friend Shared Function NewForm() As frmMain
        ' the default instance, as the program's start and its modules (SprClear …) use it
        BELVOZA.My.MyProject.Forms.frmMain = Nothing
        Dim frm = BELVOZA.My.MyProject.Forms.frmMain
        frm.Show()
        Assert.Equal("Z-CUI(試用版)", frm.Text)
        Assert.Equal(40, frm.SprInput.Sheets.Count)
        Return frm
    End Function

    ''' <summary>ファイル > ファイルを開く on a text model.</summary>
    Friend Shared Function Opened(model As String) As frmMain
        Dim frm = NewForm()
        Assert.Equal({"インプットファイルを読込みました。"}, Ui.Click(frm.MnuFileOpen, Ui.FileName(model)))
        Return frm
    End Function

    <Fact>
    Public Sub OpenTextModelFillsSheets()
        Dim frm = Opened(FileModelTests.Data("minimal.inp"))
        Assert.EndsWith("minimal.inp】", frm.Text)
        Assert.Equal("MINIMAL BEAM", frm.SprInput.Sheets(0).Cells(1, 0).Text)
        Dim points = frm.SprInput.Sheets("ポイント")
        Assert.Equal(1000.0, CDbl(points.Cells(2, 3).Value))  ' point 3, Y
        Assert.Equal("STEEL", frm.SprInput.Sheets("マテリアル").Cells(0, 2).Text)
    End Sub

    ''' <summary>Open, save, open the saved file, save again: the same sheets and the same text, over rows
    ''' whose blanks the reader fills from other rows.</summary>
    <Fact>
    Public Sub SavedModelOpensBackTheSame()
        Dim dir = FemapTests.NewFolder()
        Dim out1 = Path.Combine(dir, "saved1.inp"), out2 = Path.Combine(dir, "saved2.inp")
        Dim frm = Opened(FileModelTests.Data("roundtrip.inp"))
        Assert.Equal({"CSV形式で" & out1 & "に保存しました。"}, Ui.Click(frm.MnuFileSave, Ui.FileName(out1)))
        frm = Opened(out1)
        Assert.Equal({"CSV形式で" & out2 & "に保存しました。"}, Ui.Click(frm.MnuFileSave, Ui.FileName(out2)))
        Assert.Equal(File.ReadAllText(out1), File.ReadAllText(out2))
        ' what the second save read from the reopened sheets is the first model's
        With Sh(InIdx(12).Sh)
            Assert.Equal(3, .ElemShape)        ' 三角形(2次)
            Assert.Equal(0, .mappedlevel)
        End With
        Assert.Equal(0.0, Ma(InIdx(2).Ma).den)
        Assert.Equal({0.0, 0.0, -1.0}, {Lo(InIdx(2).Lo).Loadx, Lo(InIdx(2).Lo).Loady, Lo(InIdx(2).Lo).Loadz})
        Assert.Equal({0.0, 0.0, -1.0}, {Lo(InIdx(3).Lo).Loadx, Lo(InIdx(3).Lo).Loady, Lo(InIdx(3).Lo).Loadz})
        Assert.Equal({100.0, 60.0, 6.0, 6.0}, {Ba(InIdx(22).Ba).di1, Ba(InIdx(22).Ba).di2, Ba(InIdx(22).Ba).di3, Ba(InIdx(22).Ba).di4})
        Assert.Equal(500.0, Ba(InIdx(24).Ba).a)
        Assert.Equal(250.0, Eg(InIdx(9).Eg).FreqMax)
        Assert.Equal(8, Cum(InIdx(80).Cum).numElem)
        Assert.Equal({1000.0, 0.0, 0.0}, {Lo(InIdx(5).Lo).x(0), Lo(InIdx(5).Lo).y(0), Lo(InIdx(5).Lo).z(0)})   ' MOMN at the FORN's point
        Assert.Equal({0.0, 1000.0, 0.0}, {Lo(InIdx(6).Lo).x(0), Lo(InIdx(6).Lo).y(0), Lo(InIdx(6).Lo).z(0)})   ' DISN at its own
        Assert.Equal({100.0, 200.0, 100.0, 300.0, 400.0, 300.0}, {90, 91, 92, 93, 94, 95}.Select(Function(id) Gm(InIdx(id).Gm).Width))  ' SUNP and SUPP
        Assert.Equal(5.0, Bc(InIdx(5).Bc).coord)   ' BCY under a BCY at 1.0
        Assert.Equal(1, Ms(InIdx(3).Ms).p)   ' NMP at the point of the NMP above
        Assert.Equal(1, Gm(InIdx(14).Gm).p1)   ' LIPH at the point of the LIPP above the LICC at 3
        Dim lines = frm.SprInput.Sheets("ライン")
        Assert.Equal({"1", "2"}, {lines.Cells(8, 3).Text, lines.Cells(11, 4).Text})   ' LICC offsets under an LINP at 3 and an LICN at 4
        Assert.Equal({"MOMC", "FORC"}, {Lo(InIdx(18).Lo).Type, Lo(InIdx(19).Lo).Type})   ' CPLOC copies of both
    End Sub

    <Fact>
    Public Sub MissingRequiredDataGivesMessage()
        Dim frm = Opened(FileModelTests.Data("minimal.inp"))
        frm.SprInput.Sheets(0).Cells(6, 0).Value = 0  ' 処理ステップ: analysis needs SID and a load
        Assert.Equal({"拘束(SID)は必ず入力して下さい。"}, Ui.Click(frm.MnuFileSave))
        frm = Opened(FileModelTests.Data("minimal.inp"))
        frm.SprInput.Sheets("梁プロパティ").Cells(0, 5).Text = ""  ' the BAR row with no DIM at all
        frm.SprInput.Sheets("梁プロパティ").Cells(0, 6).Text = ""
        Assert.Equal({"DIM1は必ず入力して下さい。"}, Ui.Click(frm.MnuFileSave))
        ' a blank coordinate of the first X plane, after a read whose first plane was an X plane
        Dim model = Path.Combine(FemapTests.NewFolder(), "planes.inp")
        Dim withPlanes = Sub(planes As String) File.WriteAllText(model, File.ReadAllText(FileModelTests.Data("minimal.inp")).Replace("END", planes & vbCrLf & "END"))
        withPlanes("WSX , 1 , 0 , 100.0 , 0.0 , 0.0")
        Assert.Empty(Ui.Click(Opened(model).MnuFileSave))  ' read, then the save dialog is cancelled
        withPlanes("WSN , 1 , 0 , 0.0 , 0.0 , 0.0 , 1.0 , 0.0 , 0.0 , 0.0 , 1.0 , 0.0" & vbCrLf & "WSX , 2 , 0 , 5.0 , 0.0 , 0.0")
        frm = Opened(model)
        frm.SprInput.Sheets("ワークプレーン").Cells(1, 3).Text = ""
        Assert.Equal({"原点ポイントは必ず入力して下さい。"}, Ui.Click(frm.MnuFileSave))
    End Sub

    <Fact>
    Public Sub TypedTablePathIsChecked()
        Dim frm = NewForm()
        frm.SprInput.ActiveSheetIndex = 1  ' ファイル名
        frm.SprInput.ActiveSheet.SetActiveCell(3, 0)
        Dim messages = Ui.Act(Sub() Ui.Type(frm.SprInput, "/no/such.tbl"))
        Assert.Equal("/no/such.tbl", frm.SprInput.ActiveSheet.Cells(3, 0).Text)
        Assert.Equal({"テキスト形式の床応答ファイル/no/such.tblは存在しません。"}, messages)
    End Sub

    <Fact>
    Public Sub MovingOnShowsRowAndCellHelp()
        Dim frm = NewForm()
        frm.SprInput.ActiveSheetIndex = 6  ' ポイント
        frm.SprInput.ActiveSheet.SetActiveCell(0, 2)
        Assert.Empty(Ui.Act(Sub() Ui.Type(frm.SprInput, "10")))
        Assert.Equal(1, frm.SprInput.ActiveSheet.ActiveRowIndex)
        Assert.EndsWith(" / 2", frm.StaLabel.Text)
        Assert.Equal("X軸の座標値を入力して下さい。", frm.Content.Text)
    End Sub

    ''' <summary>A click on a sheet's tab shows its row count, active row and the active cell's help.</summary>
    <Fact>
    Public Sub TabClickShowsTheSheetsHelp()
        Dim frm = NewForm()
        Dim spread = frm.SprInput
        spread.Sheets(6).SetActiveCell(2, 3)  ' ポイント: point 3, Y
        spread.Refresh()
        Const flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
        Dim tabs = CType(spread.GetType().GetField("tabHits", flags).GetValue(spread), List(Of KeyValuePair(Of Integer, Drawing.Rectangle)))
        Dim tab = tabs.Single(Function(h) h.Key = 6).Value
        spread.GetType().GetMethod("OnMouseDown", flags).Invoke(spread, {New MouseEventArgs(MouseButtons.Left, 1, tab.X + 4, tab.Y + 4, 0)})
        Assert.Equal(6, spread.ActiveSheetIndex)
        Assert.Equal(spread.Sheets(6).RowCount & " / 3", frm.StaLabel.Text)
        Assert.Equal("Y軸の座標値を入力して下さい。", frm.Content.Text)
    End Sub

    ''' <summary>F9 on a TYPE sheet copies the row above's TYPE and its cell pattern (here TYPE P's grey Pin).</summary>
    <Fact>
    Public Sub F9CopiesTypeAndCellPatternFromRowAbove()
        Dim frm = NewForm()
        Dim lines = frm.SprInput.Sheets(7)
        frm.SprInput.ActiveSheetIndex = 7  ' ライン
        lines.SetActiveCell(0, 0)
        Ui.Act(Sub() Ui.Type(frm.SprInput, "P"))
        lines.SetActiveCell(1, 0)
        Ui.Press(frm.SprInput, Keys.F9)
        Assert.Equal(lines.Cells(0, 0).Text, lines.Cells(1, 0).Text)
        Assert.False(lines.Cells(1, 3).CanFocus)
        Assert.Equal(lines.Cells(0, 3).BackColor, lines.Cells(1, 3).BackColor)
        Assert.Equal(1, lines.ActiveColumnIndex)
    End Sub

    ''' <summary>Ctrl+Tab and Ctrl+Shift+Tab on サーフェイス go to the next and back to the previous column group.</summary>
    <Fact>
    Public Sub CtrlTabJumpsBetweenSurfaceColumnGroups()
        Dim frm = NewForm()
        frm.SprInput.ActiveSheetIndex = frm.SprInput.Sheets.IndexOf(frm.SprInput.Sheets("サーフェイス"))
        Dim sheet = frm.SprInput.ActiveSheet
        sheet.SetActiveCell(0, 3)
        Dim cols As New List(Of Integer)
        For Each key In {Keys.Tab, Keys.Tab, Keys.Shift Or Keys.Tab, Keys.Shift Or Keys.Tab}
            Ui.Press(frm.SprInput, Keys.Control Or key)
            cols.Add(sheet.ActiveColumnIndex)
        Next
        Assert.Equal({6, 18, 6, 0}, cols)
    End Sub

    ''' <summary>F5 on ファイル名 opens a file dialog for the row: a .dat file goes into the cell, another is refused.</summary>
    <Fact>
    Public Sub F5OnFileSheetTakesTheChosenFile()
        Dim frm = NewForm()
        frm.SprInput.ActiveSheetIndex = 1  ' ファイル名
        Dim sheet = frm.SprInput.ActiveSheet
        sheet.SetActiveCell(1, 0)  ' the deck exported
        Dim deck = Path.Combine(FemapTests.NewFolder(), "deck.dat")
        Assert.Empty(Ui.Act(Sub() Ui.Press(frm.SprInput, Keys.F5), Ui.FileName(deck)))
        Assert.Equal(deck, sheet.Cells(1, 0).Text)
        Assert.Equal({sheet.RowHeader.Cells(1, 0).Text & "を指定して下さい。"}, Ui.Act(Sub() Ui.Press(frm.SprInput, Keys.F5), Ui.FileName(deck & ".txt")))
        Assert.Equal(deck, sheet.Cells(1, 0).Text)
    End Sub

    ''' <summary>次元 2D changes the sheets; 新しいファイルを開く then gives them as a fresh start does.</summary>
    <Fact>
    Public Sub NewFileAfterTwoDimensionsGivesFreshSheets()
        Dim frm = NewForm()
        Dim lines = frm.SprInput.Sheets(7)
        frm.SprInput.ActiveSheetIndex = 7  ' ライン: TYPE P greys the Pin column
        lines.SetActiveCell(0, 0)
        Ui.Act(Sub() Ui.Type(frm.SprInput, "P"))
        Assert.False(lines.Cells(0, 3).CanFocus)
        frm.SprInput.ActiveSheetIndex = 0
        frm.SprInput.ActiveSheet.SetActiveCell(4, 0)  ' 解析セット: 次元
        Ui.Act(Sub() Ui.Type(frm.SprInput, "2"))
        Assert.Equal("軸対称プロパティ", frm.SprInput.Sheets(3).SheetName)
        Assert.False(frm.SprInput.Sheets(4).Visible)

        Assert.Empty(Ui.Click(frm.MnuFileNew))
        Assert.Equal(3, CInt(frm.SprInput.Sheets(0).Cells(4, 0).Value))
        Assert.Equal("板プロパティ", frm.SprInput.Sheets(3).SheetName)
        Assert.All(Enumerable.Range(0, frm.SprInput.Sheets.Count), Sub(i) Assert.True(frm.SprInput.Sheets(i).Visible))
        Assert.All(Enumerable.Range(0, frm.SprInput.Sheets(0).RowCount), Sub(r) Assert.True(frm.SprInput.Sheets(0).Rows(r).Visible))
        lines = frm.SprInput.Sheets(7)
        Assert.Equal("", lines.Cells(0, 0).Text)
        Assert.True(lines.Cells(0, 3).CanFocus)
        Assert.Equal(lines.Cells(1, 3).BackColor, lines.Cells(0, 3).BackColor)
        Assert.Equal(0, num.Point)
    End Sub

    <Fact>
    Public Sub DeleteKeyClearsActiveCell()
        Dim frm = NewForm()
        Dim sheet = frm.SprInput.ActiveSheet
        sheet.Cells(1, 0).Text = "TITLE"
        sheet.Cells(2, 0).Text = "SUB"
        sheet.SetActiveCell(1, 0)
        Ui.Press(frm.SprInput, Keys.Delete)
        Assert.Equal("", sheet.Cells(1, 0).Text)
        Assert.Equal("SUB", sheet.Cells(2, 0).Text)
    End Sub
End Class
