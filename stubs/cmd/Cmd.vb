' Stand-in for the Windows command processor (cmd.exe) running a batch file, and for its fc
' command (file compare, text mode). "cmd /c バッチファイル" runs the file's lines one by one: fc with
' its output redirected by > or >>; %% stands for %. Batch files, fc's input and its output are in
' code page 932 (Shift_JIS), as on a Japanese Windows. Paths written with \ are taken with the
' host's separator.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.IO
Imports System.Text

Module Cmd
    Private ReadOnly Sjis As Encoding = Encoding.GetEncoding(932)
    ' fc's defaults: up to 100 differing lines are buffered (/LB100), and 2 equal lines resync (/2).
    Private Const FC_BUFFER As Integer = 100
    Private Const FC_RESYNC As Integer = 2

    Function Main(ByVal args() As String) As Integer
        If args.Length <> 2 OrElse args(0).ToLower() <> "/c" Then
            Console.Error.WriteLine("使い方: cmd /c バッチファイル")
            Return 1
        End If
        Dim batFile As String = HostPath(args(1))
        If Not File.Exists(batFile) Then
            Console.Error.WriteLine("指定されたパスが見つかりません。")
            Return 1
        End If
        Dim rc As Integer = 0
        For Each line As String In File.ReadAllLines(batFile, Sjis)
            rc = RunLine(line)
        Next
        Return rc
    End Function

    Private Function HostPath(ByVal name As String) As String
        If Path.DirectorySeparatorChar = "\"c Then Return name
        Return name.Replace("\"c, Path.DirectorySeparatorChar)
    End Function

    ' Runs one line of the batch file and returns its error level.
    Private Function RunLine(ByVal line As String) As Integer
        Dim cmdLine As String = line.Trim()
        If cmdLine.Length = 0 Then Return 0
        Dim argv As List(Of String) = SplitArgs(cmdLine)
        Dim word As String = argv(0)
        Dim verb As String = word.ToLower()
        Console.WriteLine(Directory.GetCurrentDirectory() & ">" & cmdLine)
        cmdLine = cmdLine.Replace("%%", "%")

        ' Redirection: the first > or >> outside quotes; the rest of the line names the file.
        Dim target As String = ""
        Dim append As Boolean = False
        Dim inQuote As Boolean = False
        For i As Integer = 0 To cmdLine.Length - 1
            If cmdLine(i) = """"c Then
                inQuote = Not inQuote
            ElseIf cmdLine(i) = ">"c AndAlso Not inQuote Then
                append = i + 1 < cmdLine.Length AndAlso cmdLine(i + 1) = ">"c
                target = cmdLine.Substring(i + If(append, 2, 1)).Trim().Trim(""""c)
                cmdLine = cmdLine.Substring(0, i).Trim()
                Exit For
            End If
        Next
        argv = SplitArgs(cmdLine)

        Dim out As TextWriter = Console.Out
        If target.Length <> 0 Then
            Try
                out = New StreamWriter(HostPath(target), append, Sjis)
            Catch ex As Exception
                Console.Error.WriteLine("指定されたパスが見つかりません。")
                Return 1
            End Try
            out.NewLine = vbCrLf
        End If
        Try
            Select Case verb
                Case "fc"
                    Return Fc(argv, out)
                Case Else
                    Console.Error.WriteLine("'" & word & "' は、内部コマンドまたは外部コマンド、" & vbCrLf & "操作可能なプログラムまたはバッチ ファイルとして認識されていません。")
                    Return 9009
            End Select
        Finally
            If target.Length <> 0 Then out.Close()
        End Try
    End Function

    ' Words of a command line, split at blanks outside quotes, with the quotes removed.
    Private Function SplitArgs(ByVal cmdLine As String) As List(Of String)
        Dim argv As New List(Of String)
        Dim word As New StringBuilder()
        Dim inQuote As Boolean = False
        Dim inWord As Boolean = False
        For Each c As Char In cmdLine
            If c = """"c Then
                inQuote = Not inQuote
                inWord = True
            ElseIf (c = " "c OrElse c = vbTab) AndAlso Not inQuote Then
                If inWord Then argv.Add(word.ToString())
                word.Clear()
                inWord = False
            Else
                word.Append(c)
                inWord = True
            End If
        Next
        If inWord Then argv.Add(word.ToString())
        Return argv
    End Function

    ' fc 比較するファイル 比較されるファイル (text mode, no switches): writes what fc writes and
    ' returns its error level, 0 = same, 1 = different, 2 = error.
    Private Function Fc(ByVal argv As List(Of String), ByVal out As TextWriter) As Integer
        If argv.Count <> 3 Then
            out.WriteLine("FC: ファイル指定の数が足りません")
            Return 2
        End If
        Dim name1 As String = argv(1)
        Dim name2 As String = argv(2).ToUpper()
        Dim a() As String = ReadText(name1)
        If a Is Nothing Then
            out.WriteLine("FC: " & name1 & " を開けません - ファイルまたはフォルダーが存在しません")
            Return 2
        End If
        Dim b() As String = ReadText(argv(2))
        If b Is Nothing Then
            out.WriteLine("FC: " & name2 & " を開けません - ファイルまたはフォルダーが存在しません")
            Return 2
        End If
        out.WriteLine("ファイル " & name1 & " と " & name2 & " を比較しています")

        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim differ As Boolean = False
        While i < a.Length OrElse j < b.Length
            If i < a.Length AndAlso j < b.Length AndAlso a(i) = b(j) Then
                i += 1
                j += 1
                Continue While
            End If
            differ = True
            ' The nearest pair of positions from which FC_RESYNC lines are equal again, or both
            ' files end.
            Dim di As Integer = -1
            Dim dj As Integer = -1
            For s As Integer = 1 To 2 * (FC_BUFFER - 1)
                For k As Integer = Math.Max(0, s - FC_BUFFER + 1) To Math.Min(s, FC_BUFFER - 1)
                    If Resynced(a, i + k, b, j + s - k) Then
                        di = k
                        dj = s - k
                        Exit For
                    End If
                Next
                If di >= 0 Then Exit For
            Next
            If di < 0 Then
                WriteBlock(out, name1, a, i, FC_BUFFER)
                WriteBlock(out, name2, b, j, FC_BUFFER)
                out.WriteLine("再同期できませんでした。ファイルの相違が大きすぎます。")
                out.WriteLine("*****")
                out.WriteLine()
                Return 1
            End If
            WriteBlock(out, name1, a, i, di + 1)
            WriteBlock(out, name2, b, j, dj + 1)
            out.WriteLine("*****")
            out.WriteLine()
            i += di
            j += dj
        End While
        If Not differ Then
            out.WriteLine("FC: 相違点は検出されませんでした")
            out.WriteLine()
            Return 0
        End If
        Return 1
    End Function

    ' The file's lines with tabs expanded to every eighth column, as fc compares them; Nothing when
    ' it cannot be read.
    Private Function ReadText(ByVal name As String) As String()
        Try
            Dim lines() As String = File.ReadAllLines(HostPath(name), Sjis)
            For n As Integer = 0 To lines.Length - 1
                Dim line As New StringBuilder()
                For Each c As Char In lines(n)
                    If c = vbTab Then
                        line.Append(" "c, 8 - line.Length Mod 8)
                    Else
                        line.Append(c)
                    End If
                Next
                lines(n) = line.ToString()
            Next
            Return lines
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Function Resynced(ByVal a() As String, ByVal i As Integer, ByVal b() As String, ByVal j As Integer) As Boolean
        For k As Integer = 0 To FC_RESYNC - 1
            If i + k >= a.Length AndAlso j + k >= b.Length Then Return True
            If i + k >= a.Length OrElse j + k >= b.Length Then Return False
            If a(i + k) <> b(j + k) Then Return False
        Next
        Return True
    End Function

    ' One side of a difference: the last equal line before it, then count lines from start.
    Private Sub WriteBlock(ByVal out As TextWriter, ByVal name As String, ByVal lines() As String, ByVal start As Integer, ByVal count As Integer)
        out.WriteLine("***** " & name)
        For n As Integer = Math.Max(0, start - 1) To Math.Min(lines.Length, start + count) - 1
            out.WriteLine(lines(n))
        Next
    End Sub
End Module
