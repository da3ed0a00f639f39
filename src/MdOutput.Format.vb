Partial Module MdOutput
    Public Function FormDou(ByVal iw As Integer, ByVal id As Integer, ByVal dval As Double) As String
        '浮動小数点数をテキスト列(幅 iw,有効桁数 iw,0<=id<iw)に変換
        '空白を含む指定数の文字列に展開する
        ' 入力幅：iw
        ' 入力桁：id
        ' 入力値：dval

        Dim str As String = ""
        Dim strvals() As String

        '指定桁数で四捨五入
        dval = CDbl(dval.ToString("0.".PadRight(id + 2, "0")))
        strvals = Split(dval.ToString(System.Globalization.CultureInfo.InvariantCulture), ".")

        '整数部（スペースで幅より埋める）
        str = strvals(0).ToString.PadLeft(iw - id - 1, " ")

        ' A whole number has no "." after Split, so ".0" plus id-1 spaces (only "." when id=0) keeps the width at iw:
        ' integer part iw-id-1, point, then id characters.
        If strvals.Length = 1 Then
            '小数部
            str += Left(".0" + Space(id), id + 1)
        ElseIf strvals.Length = 2 Then
            '小数部
            str += "." + strvals(1).ToString.PadRight(id, " ")
        End If

        Return str
    End Function

    Public Function FormExp(ByVal iw As Integer, ByVal id As Integer, ByVal dval As Double) As String
        '浮動小数点数をテキスト列(幅 iw,有効桁数 iw,0<=id<iw)に変換
        '文字列に展開する
        ' 入力幅：iw
        ' 入力桁：id
        ' 入力値：dval

        Dim mstr As String
        ' With id=2 the pattern is "0.00E+00", so 1234.5 becomes "1.23E+03", left-padded to iw.
        mstr = dval.ToString("0.".PadRight(id + 2, "0") + "E+00").ToString.PadLeft(iw, " ")
        Return mstr
    End Function

    Public Function LenB(ByVal str As String) As Integer
        '形式：LenB(文字列)
        '機能：Shift JIS に従って、文字列を構成するバイト数を返す。

        If str = "" Then
            LenB = 0
        Else
            ' Code page 932 is Shift JIS, where full-width characters count two bytes, so padding
            ' by bytes keeps mixed-text columns aligned.
            LenB = System.Text.Encoding.GetEncoding(932).GetByteCount(str)
        End If
    End Function

    Public Function PadRightB(ByVal n As Integer, ByVal str As String) As String
        '形式：PadRightB(幅,文字列)
        '機能：Shift JIS に従って、文字列を指定の長さになるようにスペースで右詰め

        If str = "" Then
            PadRightB = Space(n)
        Else
            PadRightB = str + Space(Math.Max(n - LenB(str), 0))
        End If

    End Function
End Module
