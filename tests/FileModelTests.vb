<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The rules of the text model reader GetFileModel, which ファイルを開く and the batch menus use.</summary>
<Collection("Program")>
Public Class FileModelTests

    ''' <summary>
    ''' Test models live in a data folder beside the test assembly.
    ''' </summary>
    Friend Shared Function Data(name As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name)
    End Function

    <Theory>
    <InlineData("AN", "最低１つの項目は入力して下さい。")>
    <InlineData("XX , 1", "最初の文字のXXは使用できません。")>
    <InlineData("PO , 1 , 0 , 0 , 0" & vbCrLf & "PO , 1 , 1 , 0 , 0", "idが重複しています。")>
    <InlineData("BA , 22 , BOXB , 1 , BOX , 100.0 , , 6.0 , 6.0", "梁プロパティデータのdim2をチェックして下さい。")>
    <InlineData("LNPX , 1 , 0 , 1 , 0.0" & vbCrLf & "CPLNPX , 1 , 1 , 1 , 1 , 4000.0 , 1", "データ数は３＋３×ｎ入力して下さい。")>
    <InlineData("SUBC , 10 , 0 , 1 , 2 , X , 4 , END , 4", "カーブ3をチェックして下さい。")>
    Public Sub RejectsBadLines(text As String, expected As String)
        Dim f = Path.GetTempFileName()
        ' Each case gets valid AN and CN lines first, so only the line under test can produce the
        ' error.
        File.WriteAllText(f, "AN , 0 , 1 , 3" & vbCrLf & "CN , 3" & vbCrLf & text & vbCrLf)
        ' GetFileModel returns the error text, or an empty string when the file reads without
        ' error, as the next test shows.
        Dim msg = MdInput.GetFileModel(False, f)
        ' The file is deleted before the assertion, so a failing case leaves no temporary file
        ' behind.
        File.Delete(f)
        Assert.Contains(expected, msg)
    End Sub

    <Fact>
    Public Sub OptionLinesAreReadBack()
        Dim f = Path.GetTempFileName()
        ' From OPND, 0.1 goes to Opt.ErDou and its fourth value, 4, to Opt.ErMpc; from OPOU, 14
        ' goes to FmtL.DouW and the fifth value, 7, to FmtL.ExpD.
        File.WriteAllText(f, "AN , 0 , 1 , 3" & vbCrLf & "CN , 3" & vbCrLf & "OPND  , 0.1 , 0.002 , 3 , 4" & vbCrLf & "OPOU  , 9 , 14 , 6 , 16 , 7" & vbCrLf)
        Assert.Equal("", MdInput.GetFileModel(False, f))
        Assert.Equal(0.1, Opt.ErDou)
        Assert.Equal(4.0, Opt.ErMpc)
        Assert.Equal(14, FmtL.DouW)
        Assert.Equal(7, FmtL.ExpD)
    End Sub
End Class
