' Gives the form a public sheet data model and per-sheet change flags.
Imports femap

Partial Public Class FrmEditProperty

    Public dataModel As New FarPoint.Win.Spread.Model.DefaultSheetDataModel
    ''' <summary>
    ''' Five flags, indices 0 to 4, since VB array bounds include the upper index.
    ''' </summary>
    Private flagSheeetChange(4) As Boolean      'F002: シートに変更がある場合、データ保存対象とする為に追加

    Public Sub New()
        InitializeComponent()
    End Sub
End Class
