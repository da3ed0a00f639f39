''' <summary>The dialogs of the main window: 表示オプション and インプットデータの表示.</summary>
<Collection("Program")>
Public Class DialogTests

    ''' <summary>
    ''' The handler casts the form it receives to DlgViewOption, sets one ChkSheet item and
    ''' confirms, so every call stores the option through the dialog's own OK path.
    ''' </summary>
    Private Shared Sub CheckViewOption(item As Integer, value As Boolean)
        Ui.Click(SheetTests.NewForm().mnuViewOption,
                 Sub(f)
                     Dim dlg = DirectCast(f, DlgViewOption)
                     dlg.ChkSheet.SetItemChecked(item, value)
                     dlg.OK_Button.PerformClick()
                 End Sub)
    End Sub

    <Fact>
    Public Sub ViewOptionHoldsAtNextStart()
        ' Item 0 is ticked, then vFlag.Material is forced False in memory, so only a value the
        ' dialog stored can bring it back to True at the next start.
        CheckViewOption(0, True)
        vFlag.Material = False
        SheetTests.NewForm()
        Assert.True(vFlag.Material)
        ' Unticking and starting again checks the other direction, and it also leaves item 0
        ' unticked after the test.
        CheckViewOption(0, False)
        SheetTests.NewForm()
        Assert.False(vFlag.Material)
    End Sub

    ''' <summary>梁プロパティ unticked: a MID equal to the row above's shows blank; ticked: every MID shows.</summary>
    <Fact>
    Public Sub BeamSheetShowsRepeatedMidOnlyWhenTicked()
        ' The same model is opened once with item 2 unticked and once with it ticked.
        For Each shown In {False, True}
            CheckViewOption(2, shown)
            ' A fresh form is opened on roundtrip.inp on each pass, so the beam sheet is rebuilt
            ' under the option just stored.
            Dim bars = SheetTests.Opened(FileModelTests.Data("roundtrip.inp")).SprInput.Sheets("梁プロパティ")
            Assert.Equal("21", bars.Cells(1, 1).Text)   ' BA 21, MID 1 as BA 1
            ' Row 1's MID equals the MID of the row above, so it shows blank unless the item is
            ' ticked; row 2's MID is 2, which differs, so it shows either way.
            Assert.Equal(If(shown, "1", ""), bars.Cells(1, 3).Text)
            Assert.Equal("2", bars.Cells(2, 3).Text)
        Next
        ' The loop ends with the item ticked, and the setting outlasts the form, so it is put back
        ' unticked.
        CheckViewOption(2, False)
    End Sub

    <Fact>
    Public Sub InputDataViewListsRunningModel()
        ' Run opens frame.inp and asserts that 実行 finished, so the model exists before the input
        ' view is opened.
        Dim frm = FemapTests.Run(FemapTests.NewFolder(), "frame.inp")
        Dim nodes As New List(Of String)
        Ui.Click(frm.MnuFemapInput,
                 Sub(f)
                     Dim view = DirectCast(f, FrmFemap)
                     ' Subitems 1 to 3 of each node row are joined as x,y,z, the form the
                     ' assertions below look for.
                     For Each item As Windows.Forms.ListViewItem In view.LvwNode.Items
                         nodes.Add(item.SubItems(1).Text & "," & item.SubItems(2).Text & "," & item.SubItems(3).Text)
                     Next
                     view.Close()
                 End Sub)
        ' the frame's four points
        Assert.Contains("0,0,0", nodes)
        ' Coordinates are listed as whole numbers with no decimal point, such as 3000.
        Assert.Contains("0,0,3000", nodes)
        Assert.Contains("4000,0,3000", nodes)
        Assert.Contains("4000,0,0", nodes)
    End Sub
End Class

''' <summary>ヘルプ, オプション and 終了.</summary>
<Collection("Program")>
Public Class MenuTests

    <Fact>
    Public Sub VersionBoxNamesProduct()
        ' Both texts are captured inside the handler while the box is open and are checked only
        ' after it is closed.
        Dim product = "", version = ""
        Ui.Click(SheetTests.NewForm().MnuHelpVersion,
                 Sub(f)
                     Dim box = DirectCast(f, AbtBox)
                     product = box.labProductName.Text
                     version = box.labVersion.Text
                     box.Close()
                 End Sub)
        ' Only the endings are checked, so any prefix before the product name or version passes.
        Assert.EndsWith("Z-CUI", product)
        Assert.EndsWith("1.3.0.0", version)
    End Sub

    <Fact>
    Public Sub MissingPdfManualIsReported()
        ' No handler is passed; the manual's pdf is absent, so the click yields exactly one
        ' message naming the file.
        Dim messages = Ui.Click(SheetTests.NewForm().mnuPdfMaual)
        Assert.Single(messages)
        Assert.StartsWith("使用説明書のファイル", messages(0))
        ' A vbLf separates the file name from the rest of the message.
        Assert.Contains("z-cui_manual.pdf" & vbLf & "が存在しません。", messages(0))
    End Sub

    <Fact>
    Public Sub SolverCommandIsSaved()
        Ui.Click(SheetTests.NewForm().mnuOptionSolver,
                 Sub(f)
                     Dim dlg = DirectCast(f, DlgOptSolver)
                     dlg.TxtCommand.Text = "/opt/solver/run"
                     dlg.OK_Button.PerformClick()
                 End Sub)
        ' The command is read back from the VB application settings store under Z-CUI / Option.
        Assert.Equal("/opt/solver/run", GetSetting("Z-CUI", "Option", "MSC/NASTRAN_Com", ""))
    End Sub

    <Fact>
    Public Sub ConditionTolerancesAreCheckedAndSaved()
        Dim frm = SheetTests.NewForm()
        ' There are three OK clicks in one dialog: the first two fail validation with one message
        ' each, and the third passes.
        Dim messages = Ui.Click(frm.mnuOptionCondition,
                 Sub(f)
                     Dim dlg = DirectCast(f, DlgOptCondition)
                     ' -1 breaks the rule that 最大距離 (TxtEp) must be greater than 0.
                     dlg.TxtEp.Text = "-1"
                     dlg.OK_Button.PerformClick()
                     dlg.TxtEp.Text = "0.07"
                     ' TxtEp now passes, but "x" is no real number, so 最大角度 (TxtEpA) gives the
                     ' second message.
                     dlg.TxtEpA.Text = "x"
                     dlg.OK_Button.PerformClick()
                     dlg.TxtEpA.Text = "0.002"
                     dlg.OK_Button.PerformClick()
                 End Sub)
        Assert.Equal({"最大距離には0より大きい値を入力して下さい。", "最大角度には実数を入力して下さい。"}, messages)
        Assert.Equal(0.07, CDbl(GetSetting("Z-CUI", "Option", "ErDou", "")))
        Assert.Equal(0.002, CDbl(GetSetting("Z-CUI", "Option", "ErDoa", "")))
        ' The tolerances are put back to 0.05 and 0.0005 once the test has read them.
        SaveSetting("Z-CUI", "Option", "ErDou", "0.05")
        SaveSetting("Z-CUI", "Option", "ErDoa", "0.0005")
    End Sub

    ''' <summary>終了 closes the window once, storing its size, which the next start takes.</summary>
    <Fact>
    Public Sub ExitStoresWindowForNextStart()
        Dim frm = SheetTests.NewForm()
        ' The window state is set to Normal first so that SetBounds sets the size that exit
        ' stores.
        frm.WindowState = Windows.Forms.FormWindowState.Normal
        frm.SetBounds(20, 30, 900, 700)
        ' Exit shows no message and leaves the form disposed.
        Assert.Empty(Ui.Click(frm.MnuFileExit))
        Assert.True(frm.IsDisposed)
        Windows.Forms.Application.DoEvents()  ' the quit message the exit posted
        Assert.Equal("900", GetSetting("Z-CUI", "FrmMain", "Width", ""))
        frm = SheetTests.NewForm()
        ' The new form starts at the stored 900×700.
        Assert.Equal(New Drawing.Size(900, 700), frm.Size)
    End Sub
End Class
