' Rounds one bar element's values to a set number of significant digits, using truncation, half-up
' or round-up. BarRound reads the element Ba(idx) and, for each group of fields, a digit count and
' mode from Opt, and passes each value through ValRoundEx, which picks RoundDownEx, RoundEx or
' RoundUpEx. ValRound with RoundUp and RoundDown is a separate family that counts decimal places
' instead of significant digits.
Option Explicit On 

Module MdRound
    Public Sub BarRound(ByVal idx)
        '棒要素を指定された桁数に丸める
        'in  : idx = 棒要素データインデックス

        With Ba(idx)
            .a = ValRoundEx(.a, Opt.iDecA, Opt.iRoundA)
            .i1 = ValRoundEx(.i1, Opt.iDecI, Opt.iRoundI)
            .i2 = ValRoundEx(.i2, Opt.iDecI, Opt.iRoundI)
            .j = ValRoundEx(.j, Opt.iDecI, Opt.iRoundI)
            .i12 = ValRoundEx(.i12, Opt.iDecI, Opt.iRoundI)
            Ba(idx).nsm = .nsm  'nsmは丸めない

            .c1 = ValRoundEx(.c1, Opt.iDecO, Opt.iRoundO)
            .c2 = ValRoundEx(.c2, Opt.iDecO, Opt.iRoundO)
            .d1 = ValRoundEx(.d1, Opt.iDecO, Opt.iRoundO)
            .d2 = ValRoundEx(.d2, Opt.iDecO, Opt.iRoundO)
            .e1 = ValRoundEx(.e1, Opt.iDecO, Opt.iRoundO)
            .e2 = ValRoundEx(.e2, Opt.iDecO, Opt.iRoundO)
            .f1 = ValRoundEx(.f1, Opt.iDecO, Opt.iRoundO)
            .f2 = ValRoundEx(.f2, Opt.iDecO, Opt.iRoundO)

            .k1 = ValRoundEx(.k1, Opt.iDecK, Opt.iRoundK)
            .k2 = ValRoundEx(.k2, Opt.iDecK, Opt.iRoundK)
        End With
    End Sub


    Public Function ValRoundEx(ByVal val As Double, ByVal iDec As Integer, ByVal iFlag As Integer) As Double
        '切り上げ、切り捨てを行う
        'in  : val = 対象数値
        '    : iDec = 有効桁数
        '    : iFlag = 処理フラグ（-1:切り捨て，0:四捨五入，1:切り上げ，9:無視）
        'out : val = 丸め後の数値

        If val = 0.0# Then
            ' Zero is returned before dispatch because the helpers take Log10 of the value, which
            ' has no finite exponent at zero.
            ValRoundEx = val
        Else
            Select Case iFlag
                Case -1
                    ValRoundEx = RoundDownEx(val, iDec) '切り捨て
                Case 0
                    ValRoundEx = RoundEx(val, iDec) '四捨五入
                Case 1
                    ValRoundEx = RoundUpEx(val, iDec) '切り上げ
                Case 9
                    ValRoundEx = val    '無視

                Case Else

                    ValRoundEx = val    '無視

            End Select
        End If

    End Function

    Public Function RoundEx(ByVal val As Double, ByVal iDec As Integer) As Double
        '四捨五入を行う
        'in  : val = 対象数値
        '    : iDec = 有効桁数
        'out : val = 丸め後の数値

        Dim dSign As Double = 1.0#
        Dim i As Integer

        If val < 0.0# Then dSign = -1.0#
        val = Math.Abs(val)
        ' The value is scaled so one digit sits before the point, e.g. 1234.5 gives i=3 and a
        ' mantissa of 1.2345, which is then rounded to iDec-1 decimals.
        i = Math.Floor(Math.Log10(val))
        ' The 1.0E-10 nudge lifts exact ties above the midpoint so Math.Round's default to-even
        ' rule rounds them up; 1234.5 with iDec=3 gives 1.23*1000=1230.
        RoundEx = Math.Round((val / (10.0# ^ i)) + 1.0E-10, iDec - 1) * (10.0# ^ i) * dSign
    End Function

    Public Function RoundUpEx(ByVal val As Double, ByVal iDec As Integer) As Double
        '切り上げを行う
        'in  : val = 対象数値
        '    : iDec = 有効桁数
        'out : Val = 丸め後の数値

        Dim dSign As Double = 1.0#
        Dim i As Integer

        If val < 0.0# Then dSign = -1.0#
        val = Math.Abs(val)
        i = Math.Floor(Math.Log10(val))
        ' Adding half a unit of the last kept digit, less 1.0E-10, turns rounding into a ceiling:
        ' 1231 with iDec=3 gives 1.236, so 1.24 and 1240, while an exact 1230 stays 1230.
        RoundUpEx = Math.Round((val / (10.0# ^ i)) - 1.0E-10 + 0.5 * (10.0# ^ -(iDec - 1)), iDec - 1) * (10.0# ^ i) * dSign
    End Function

    Public Function RoundDownEx(ByVal val As Double, ByVal iDec As Integer) As Double
        '切り捨てを行う
        'in  : val = 対象数値
        '    : iDec = 有効桁数
        'out : val = 丸め後の数値

        Dim dSign As Double = 1.0#
        Dim i As Integer

        If val < 0.0# Then dSign = -1.0#
        val = Math.Abs(val)
        i = Math.Floor(Math.Log10(val))
        ' Subtracting half a unit turns rounding into a floor: 1239 with iDec=3 gives 1.234, so
        ' 1.23 and 1230.
        RoundDownEx = Math.Round(val / (10.0# ^ i) + 1.0E-10 - 0.5 * (10.0# ^ -(iDec - 1)), iDec - 1) * (10.0# ^ i) * dSign

    End Function


    Public Function ValRound(ByVal val As Double, ByVal iDec As Integer, ByVal iFlag As Integer) As Double
        '切り上げ、切り捨てを行う
        'in  : val = 対象数値
        '    : iDec = 有効桁数
        '    : iFlag = 処理フラグ（0:無処理，-1:切り捨て，1:切り上げ，99:無処理）
        'out : val = 丸め後の数値

        Select Case iFlag
            Case -1 : ValRound = RoundDown(val, iDec) '切り捨て
            ' Unlike ValRoundEx, a flag of 0 here leaves the value unrounded.
            Case 0 : ValRound = val
            Case 1 : ValRound = RoundUp(val, iDec)  '切り上げ
            Case 99 : ValRound = val    '無処理

            Case Else
                ValRound = val

        End Select

    End Function

    Public Function RoundUp(ByVal val As Double, ByVal iDec As Integer) As Double
        '切り上げを行う
        'in  : val = 対象数値
        '    : iDec = 有効桁数
        'out : val = 丸め後の数値

        If val.ToString = Math.Round(val, iDec).ToString Then
            ' Values whose text already equals their rounded form have no digits past iDec and are
            ' returned unchanged.
            RoundUp = val
        Else
            ' Half a unit at the iDec-th decimal is added before rounding, so 2.341 with iDec=2
            ' becomes 2.346 and then 2.35.
            RoundUp = Math.Round(val + (0.5 * (10.0# ^ -iDec)), iDec)
        End If
    End Function

    Public Function RoundDown(ByVal val As Double, ByVal iDec As Integer) As Double
        '切り捨てを行う
        'in  : val = 対象数値
        '    : iDec = 有効桁数
        'out : val = 丸め後の数値

        If val.ToString = Math.Round(val, iDec).ToString Then
            RoundDown = val
        Else
            val += 1.0E-10
            ' 2.349 with iDec=2 becomes 2.344 after the nudge and the half-unit subtraction, then
            ' rounds to 2.34.
            RoundDown = Math.Round(val - (0.5 * (10.0# ^ -iDec)), iDec)
        End If

    End Function


End Module
