' Writes the model's materials and shell properties into the femap object's material and property
' records, reusing one record object per function and storing each entry with Put. Both functions
' return an empty string on success or when there is nothing to write, and error text on failure.
Imports BELVOZA.MdMain

Partial Module MdFemap
    ''' ***************************************************************************************
    ''' <summary>
    ''' マテリアル定義
    ''' </summary>
    ''' <returns></returns>
    Public Function FemapMaterial() As String
        Try
            ' 要素数をチェック
            If num.Material = 0 AndAlso num.Bar = 0 Then
                Return ""
            End If

            Dim pmat(99) As Double
            Dim imat2 = femap.feMatl
            Dim imat As Object

            For inum As Integer = 1 To num.Material   '材料数カウント
                ' The array is read back from the record on each pass, so entries other than 0, 3,
                ' 6 and 49 keep what the record already held.
                imat = imat2.mmat

                imat(0) = Ma(inum).Ex
                imat(3) = Ma(inum).Gx
                imat(6) = Ma(inum).Nuxy
                imat(49) = Ma(inum).den

                imat2.id = Ma(inum).id
                imat2.Title = Ma(inum).Title
                imat2.mmat = imat
                imat2.color = GetColor(num.Material, inum)
                ' Put stores the record under its id, so every field must be set first.
                imat2.Put(imat2.id)
            Next

            imat2 = Nothing
            imat = Nothing

            Return ""
        Catch ex As Exception
            Return "マテリアルデータ作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' プロパティ板または軸
    ''' </summary>
    ''' <returns></returns>
    Public Function FemapPropatyShell() As String
        Try
            If num.Shell = 0 Then
                Return ""
            End If

            Dim pmat = New Double(99) {}
            Dim iprop = femap.feProp
            Dim mmax As Integer
            Dim m3 As Integer
            Dim m2 As Integer
            Dim m1 As Integer
            Dim dum As Double
            Dim ix As Integer

            mmax = num.Shell
            For m3 = 1 To mmax
                With Sh(m3)
                    iprop.id = .id
                    iprop.title = .Title
                    iprop.matlID = .mid
                    iprop.type = .ShellType

                    ' pmat is created once, so for other types pmat(0) keeps the thickness of the
                    ' last type 17 or 18 shell, or 0 if none came before.
                    If .ShellType = 17 Or .ShellType = 18 Then
                        pmat(0) = .thic
                    End If

                    iprop.pmat = pmat
                    iprop.color = GetColor(num.Shell, m3)
                    iprop.Put(.id)
                End With
            Next

            iprop = Nothing

            Return ""

        Catch ex As Exception
            Return "板または軸対象プロパティ作成中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try

    End Function

End Module
