' Rewrites a NASTRAN input file so that each Femap property comment whose title encodes a bar
' cross-section is followed by regenerated PropShape and PropOrient comment lines. The module can
' also find or kill running Femap processes and sort an integer array while removing duplicates.
' ChnPbar streams the input in code page 932 (Shift-JIS) to a temporary file and drops any
' existing shape and orient lines. It writes new ones after each qualifying Property line and
' copies the temporary file over the input only if no error text was produced. Every function
' returns an empty string on success and a Japanese message otherwise.
Imports FarPoint.Win.Spread
Module MdFemap
    ''' <summary>
    ''' Declared As Object, so any member calls on it are late-bound.
    ''' </summary>
    Public femap As Object
    ''' <summary>
    ''' Returns "" on success; on any message the input file is left as it was, because the copy
    ''' back only happens when temp is still empty.
    ''' </summary>
    Public Function ChnPbar(ByVal GetFile As String) As String
        Dim temp As String = ""
        Dim work As Double

        If Not System.IO.File.Exists(GetFile) Then
            Return "NASTRANインプット" & GetFile & "は存在しません。"
        End If
        Dim rd As System.IO.StreamReader
        Try
            ' Reader and writer both use code page 932, so Japanese titles such as ■ or 六
            ' round-trip unchanged.
            rd = New System.IO.StreamReader(GetFile, System.Text.Encoding.GetEncoding(932))
        Catch ex As Exception
            Return "NASTRANインプット" & GetFile & "のオープンに失敗しました。"
        End Try

        ' GetTempFileName creates an empty file, and the writer below overwrites it (append =
        ' False).
        Dim tempFile As String = System.IO.Path.GetTempFileName
        Dim wr As System.IO.StreamWriter
        Try
            wr = New System.IO.StreamWriter(tempFile, False, System.Text.Encoding.GetEncoding(932))
        Catch ex As Exception
            Return "テンポラリファイルのオープンに失敗しました。"
        End Try

        Dim rdLine As String = ""  'カード読込み用変数
        Dim rdType As Integer = 0  '1:Femap 2:Femap with NX Nastran
        Dim wrLineBase As String = ""  'PBARセクション書き込み行のプレフィックス
        Dim wrOrietBase As String = ""  'PBARオリエント書き込み行のプレフィックス
        Dim PBARid As String = ""
        Try

            Do Until rd.EndOfStream
                rdLine = rd.ReadLine
                ' Padding with 40 spaces keeps every Substring below from throwing on short lines,
                ' since the longest prefix tested is 34 characters. Old shape and orient lines are
                ' dropped here and regenerated, so running the function twice does not duplicate
                ' them.
                If (rdLine & Space(40)).Substring(0, 17) = "$ Femap PropShape" Or (rdLine & Space(40)).Substring(0, 33) = "$ Femap with NX Nastran PropShape" Then
                    Continue Do    '読み込んだ行の$ Femap PropShape、$ Femap with NX Nastran PropShapeで始まるものはskip
                End If
                If (rdLine & Space(40)).Substring(0, 18) = "$ Femap PropOrient" Or (rdLine & Space(40)).Substring(0, 34) = "$ Femap with NX Nastran PropOrient" Then
                    Continue Do    '読み込んだ行の$ Femap PropOrient、で始まるものはskip
                End If
                ' Every surviving line is echoed before it is inspected, so generated lines land
                ' directly after their Property line.
                wr.WriteLine(rdLine)
                ' Reset on every line; only a Property line sets it non-zero, which triggers the
                ' title parsing below.
                rdType = 0
                If (rdLine & Space(40)).Substring(0, 16) = "$ Femap Property" Then
                    rdType = 1
                    ' The id runs from column 17 to just before the colon. For example, "$ Femap
                    ' Property 12 : ■100X50X6" has its colon at index 20, so Substring(17, 2)
                    ' gives "12". A Property line with no colon makes the length negative, and the
                    ' outer Catch reports it.
                    PBARid = rdLine.Substring(17, rdLine.IndexOf(":") - 18).Trim
                    wrLineBase = "$ Femap PropShape "
                    wrOrietBase = "$ Femap PropOrient "
                End If
                If (rdLine & Space(40)).Substring(0, 32) = "$ Femap with NX Nastran Property" Then
                    rdType = 2
                    ' The prefix is 32 characters, so the id starts after it and Trim removes the
                    ' leading space.
                    PBARid = rdLine.Substring(32, rdLine.IndexOf(":") - 33).Trim
                    wrLineBase = "$ Femap with NX Nastran PropShape "
                    wrOrietBase = "$ Femap with NX Nastran PropOrient "
                End If
                If rdType <> 0 Then  'Femap PropertyまたはFemap with NX Nastran Property行のとき
                    rdLine &= Space(200)
                    Dim sa As Integer = rdLine.IndexOf(":")
                    ' The title is everything after the first colon, trimmed and upper-cased.
                    ' Because of this, lowercase "x" separators and "i", "h" or "c" initials still
                    ' match.
                    Dim GetTitle As String = rdLine.Substring(sa + 1, rdLine.Length - sa - 1).Trim.ToUpper
                    Dim judge As Boolean = False
                    Dim chkTitle As String
                    chkTitle = GetTitle.Substring(0, 1).ToUpper
                    ' Circle and hexagon titles qualify on their first character alone, since they
                    ' may hold a single dimension. The other shapes also need an X and must not
                    ' contain BOX or HEXA.
                    If chkTitle = "●" Or chkTitle = "六" Then
                        judge = True
                    ElseIf GetTitle.IndexOf("BOX") = -1 AndAlso GetTitle.IndexOf("HEXA") = -1 _
                    AndAlso GetTitle.IndexOf("X") <> -1 AndAlso (chkTitle = "■" Or chkTitle = "□" Or chkTitle = "◎" _
                    Or chkTitle = "I" Or chkTitle = "H" Or chkTitle = "C" Or chkTitle = "L" _
                    Or chkTitle = "T" Or chkTitle = "Z" Or chkTitle = "凸") Then
                        judge = True
                    End If
                    If judge Then
                        ' The title splits on X, and ds(0) still carries the shape character,
                        ' which is stripped below. For example, "■100X50X6" gives ds =
                        ' {"■100","50","6"}, so D1 = 100, D2 = 50 and T1 = 6, and parts not
                        ' present stay 0.
                        Dim ds() As String = GetTitle.Split("X"c)
                        Dim D1 As Double = 0
                        Dim D2 As Double = 0
                        Dim T1 As Double = 0
                        Dim T2 As Double = 0
                        Dim W2 As Double = 0
                        Dim W3 As Double = 0

                        ' The first unparsable part sets the message and leaves the loop. Nothing
                        ' is copied back, so the original file is kept.
                        If Double.TryParse(ds(0).Substring(1, ds(0).Length - 1), work) Then
                            D1 = work
                        Else
                            temp = "PBARタイトルの" & rdLine & "の行をの" & ds(0) & "チェックして下さい。"
                            Exit Do
                        End If
                        If ds.Length >= 2 Then
                            If Double.TryParse(ds(1), work) Then
                                D2 = work
                            Else
                                temp = "PBARタイトルの" & rdLine & "の行をの" & ds(1) & "チェックして下さい。"
                                Exit Do
                            End If
                        End If
                        If ds.Length >= 3 Then
                            If Double.TryParse(ds(2), work) Then
                                T1 = work
                            Else
                                temp = "PBARタイトルの" & rdLine & "の行をの" & ds(2) & "チェックして下さい。"
                                Exit Do
                            End If
                        End If
                        If ds.Length >= 4 Then
                            If Double.TryParse(ds(3), work) Then
                                T2 = work
                            Else
                                temp = "PBARタイトルの" & rdLine & "の行をの" & ds(3) & "チェックして下さい。"
                                Exit Do
                            End If
                        End If
                        If ds.Length >= 5 Then
                            If Double.TryParse(ds(4), work) Then
                                W2 = work
                            Else
                                temp = "PBARタイトルの" & rdLine & "の行をの" & ds(4) & "チェックして下さい。"
                                Exit Do
                            End If
                        End If
                        If ds.Length >= 6 Then
                            If Double.TryParse(ds(5), work) Then
                                W3 = work
                            Else
                                temp = "PBARタイトルの" & rdLine & "の行をの" & ds(5) & "チェックして下さい。"
                                Exit Do
                            End If
                        End If
                        ' The prefixes are rebuilt from their base text on each Property line, so
                        ' appending the id here affects only this property.
                        wrLineBase &= PBARid & " :"
                        wrOrietBase &= PBARid & " :"
                        ' Each case writes a shape line (a type code followed by the dimension
                        ' list) and an orient line with the matching code. For ■, 2 parts give
                        ' code 1 and 3 parts give code 3; for □, 3 parts give 2 and 4 parts give
                        ' 4. Any other part count writes neither line.
                        Select Case chkTitle
                            Case "■"
                                If ds.Length = 2 Then
                                    wr.WriteLine(wrLineBase & " 1,0.," & D1.ToString & "," & D2.ToString & "," & T1.ToString & ",0.,0.,0.")
                                    wr.WriteLine(wrOrietBase & " 1,0,0.,1.,2.,3.,4.,-1.,0.,0.")
                                ElseIf ds.Length = 3 Then
                                    wr.WriteLine(wrLineBase & " 3,0.," & D1.ToString & "," & D2.ToString & "," & T1.ToString & ",0.,0.,0.")
                                    wr.WriteLine(wrOrietBase & " 3,0,0.,1.,2.,3.,4.,-1.,0.,0.")
                                End If
                            Case "□"
                                If ds.Length = 3 Then
                                    wr.WriteLine(wrLineBase & " 2,0.," & D1.ToString & "," & D2.ToString & ",0.,0.,0.," & T1.ToString)
                                    wr.WriteLine(wrOrietBase & " 2,0,0.,1.,2.,3.,4.,-1.,0.,0.")
                                ElseIf ds.Length = 4 Then
                                    wr.WriteLine(wrLineBase & " 4,0.," & D1.ToString & "," & D2.ToString & "," & T1.ToString & ",0.,0.," & T2.ToString)
                                    wr.WriteLine(wrOrietBase & " 4,0,0.,1.,2.,3.,4.,-1.,0.,0.")
                                End If
                            Case "●"
                                wr.WriteLine(wrLineBase & " 5,0.," & D1.ToString & ",0.,0.,0.,0.")
                                wr.WriteLine(wrOrietBase & " 5,0,0.,1.,2.,3.,4.,-1.,0.,0.")
                            Case "◎"
                                wr.WriteLine(wrLineBase & " 6,0.," & D1.ToString & ",0.,,0.,0.," & D2.ToString & ",0.")
                                wr.WriteLine(wrOrietBase & " 6,0,0.,1.,2.,3.,4.,-1.,0.,0.")
                            Case "六"
                                ' A plain hexagon uses code 7 and one with a second value uses
                                ' code 8; other part counts write nothing.
                                If ds.Length = 1 Then
                                    wr.WriteLine(wrLineBase & " 7,0.," & D1.ToString & ",0.,0.,0.,0.,0.")
                                    wr.WriteLine(wrOrietBase & " 7,0,0.,1.,3.,4.,6.,-1.,0.,0.")
                                ElseIf ds.Length = 2 Then
                                    wr.WriteLine(wrLineBase & " 8,0.," & D1.ToString & ",0.,0.,0.,0.," & D2.ToString)
                                    wr.WriteLine(wrOrietBase & " 8,0,0.,1.,3.,4.,6.,-1.,0.,0.")
                                End If
                            ' With 4 parts, D2 fills both flange widths and T2 both flange
                            ' thicknesses, with T1 last. For example, "H200X100X5.5X8" yields "
                            ' 9,0.,200,100,100,8,8,5.5". With 6 parts the values go in title
                            ' order. The orient line is written for any part count.
                            Case "I", "H"
                                If ds.Length = 4 Then
                                    wr.WriteLine(wrLineBase & " 9,0.," & D1.ToString & "," & D2.ToString & "," & D2.ToString & "," & T2.ToString & "," & T2.ToString & "," & T1.ToString)
                                ElseIf ds.Length = 6 Then
                                    wr.WriteLine(wrLineBase & " 9,0.," & D1.ToString & "," & D2.ToString & "," & T1.ToString & "," & W2.ToString & "," & W3.ToString & "," & T2.ToString)
                                End If
                                wr.WriteLine(wrOrietBase & " 9,0,0.,7.,2.,1.,8.,-1.,0.,0.")
                            Case "C"
                                If ds.Length = 4 Then
                                    wr.WriteLine(wrLineBase & " 10,0.," & D1.ToString & "," & D2.ToString & "," & D2.ToString & "," & T2.ToString & "," & T2.ToString & "," & T1.ToString)
                                ElseIf ds.Length = 6 Then
                                    wr.WriteLine(wrLineBase & " 10,0.," & D1.ToString & "," & D2.ToString & "," & T1.ToString & "," & W2.ToString & "," & W3.ToString & "," & T2.ToString)
                                End If
                                wr.WriteLine(wrOrietBase & " 10,0,0.,7.,2.,1.,8.,-1.,0.,0.")
                            Case "L"
                                ' A three-part L, T or Z title reuses T1 as the missing T2. For Z,
                                ' an absent W2 or W3 stays 0.
                                If T2 = 0 Then
                                    T2 = T1
                                End If
                                wr.WriteLine(wrLineBase & " 11,0.," & D1.ToString & "," & D2.ToString & ",0.,0.," & T2.ToString & "," & T1.ToString)
                                wr.WriteLine(wrOrietBase & " 11,0,0.,1.,2.,5.,6.,-1.,0.,0.")
                            Case "T"
                                If T2 = 0 Then
                                    T2 = T1
                                End If
                                wr.WriteLine(wrLineBase & " 12,0.," & D1.ToString & "," & D2.ToString & ",0.," & T2.ToString & ",0.," & T1.ToString)
                                wr.WriteLine(wrOrietBase & " 12,0,0.,1.,2.,5.,6.,-1.,0.,0.")
                            Case "Z"
                                If T2 = 0 Then
                                    T2 = T1
                                End If
                                wr.WriteLine(wrLineBase & " 13,0.," & D1.ToString & "," & D2.ToString & "," & T1.ToString & "," & W2.ToString & "," & W3.ToString & "," & T2.ToString)
                                wr.WriteLine(wrOrietBase & " 13,0,0.,1.,2.,5.,6.,-1.,0.,0.")
                            Case "凸"
                                wr.WriteLine(wrLineBase & " 14,0.," & D1.ToString & "," & D2.ToString & "," & T1.ToString & ",0.,0.," & T2.ToString)
                                wr.WriteLine(wrOrietBase & " 14,0,0.,1.,6.,9.,10.,-1.,0.,0.")
                            Case Else
                                wr.WriteLine(rdLine)
                        End Select
                    End If
                End If
            Loop
            ' Closing before the copy flushes the writer and releases both files, so File.Copy can
            ' read the temp file and overwrite the input.
            If rd IsNot Nothing Then
                rd.Close()
                rd = Nothing
            End If
            If wr IsNot Nothing Then
                wr.Close()
                wr = Nothing
            End If
            If temp.Length = 0 Then
                System.IO.File.Copy(tempFile, GetFile, True)
            End If
            Return temp
        Catch ex As Exception
            ' Any exception, including a failed copy, returns the message with its stack trace. In
            ' that case the input is not replaced by this function.
            Return "NASTRANインプットの読込み中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' Returns the Id of the first process whose upper-cased name is FEMAP, or "" if none is found.
    ''' A found id and an error message are both non-empty strings.
    ''' </summary>
    Public Function FemapActive() As String
        For Each work As Process In Process.GetProcesses
            ' The Try sits inside the loop, so a process whose properties throw ends the search
            ' with a message instead of an exception.
            Try
                If work.ProcessName.ToUpper = "FEMAP" Then
                    Return CStr(work.Id)
                End If
            Catch ex As Exception
                Return "予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
            End Try
        Next work
        Return ""
    End Function
    ''' <summary>
    ''' Kills only femap processes that have an empty main window title, so instances showing a
    ''' titled main window keep running. The first failure returns a message, and the remaining
    ''' processes are not visited.
    ''' </summary>
    Public Function FemapKill() As String
        Try
            For Each work As Process In Process.GetProcessesByName("femap")
                If work.MainWindowTitle.Length = 0 Then
                    work.Kill()
                End If
            Next work
            Return ""
        Catch ex As Exception
            Return "予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' Sorts ascending and removes duplicates in place; ByRef lets the caller see the shortened
    ''' array. For example, {3,1,3,2} sorts to {1,2,3,3}, wid becomes {1,2,3}, and id ends as
    ''' {1,2,3}.
    ''' </summary>
    Public Function IntSort(ByRef id() As Integer) As String
        Try
            Dim cnts As Integer = 0
            ' wid starts with one slot for id(0) and grows by one for each new distinct value.
            ' Because the array is sorted, comparing with the previous element is enough to detect
            ' a duplicate.
            Dim wid(cnts) As Integer
            ' A single element is already sorted and unique. An empty array fails at id(0) below,
            ' and the Catch reports it.
            If id.Length = 1 Then
                Return ""
            End If
            Array.Sort(id)
            wid(cnts) = id(0)
            For ii As Integer = 1 To id.Length - 1
                If id(ii) <> id(ii - 1) Then
                    cnts += 1
                    ReDim Preserve wid(cnts)
                    wid(cnts) = id(ii)
                End If
            Next ii
            ' Shrinks id to the distinct count before copying, so Array.Copy fills it exactly.
            ReDim Preserve id(cnts)
            Array.Copy(wid, id, wid.Length)
            Return ""
        Catch ex As Exception
            Return "配列の整数のソート中に予期しないエラーが発生しました。" & vbLf & ex.Message & vbLf & ex.StackTrace
        End Try
    End Function
    ''' <summary>
    ''' A value type holding one Integer each for Node, Elem, Bound, Cupling, Rigd, Elas and Orient.
    ''' Being a Structure, it is copied on assignment.
    ''' </summary>
    Structure UserInputColor
        Friend Node As Integer
        Friend Elem As Integer
        Friend Bound As Integer
        Friend Cupling As Integer
        Friend Rigd As Integer
        Friend Elas As Integer
        Friend Orient As Integer
    End Structure
End Module
