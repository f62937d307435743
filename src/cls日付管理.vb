'*************************************
'日付管理（週・締め月・４半期・年度の範囲）
' 日付は yyyymmdd の数値。週開始は 1:日曜 ～ 7:土曜。
'*************************************
Public Class cls日付管理
    ''' <summary>
    ''' Date range calculator on yyyymmdd integers. Set the week start, the fiscal start month and
    ''' the closing day, put a date in mintStartDate, and call Fnc日付範囲取得 for its week or Fnc年月範囲取得
    ''' for its closing month, quarter and year. Results go to the Start/End field pairs. Months are
    ''' handled as a running number (year*12 + month-1), so stepping across a year boundary is plain
    ''' integer arithmetic.
    ''' </summary>
    Public mint週開始 As Integer
    Public mint期首 As Integer
    Public mint締日 As Integer
    Public mintStartDate As Integer
    Public mintEndDate As Integer

    Public mintStart週日付 As Integer
    Public mintEnd週日付 As Integer
    Public mintStart月日付 As Integer
    Public mintEnd月日付 As Integer
    Public mintStart４半日付 As Integer
    Public mintEnd４半日付 As Integer
    Public mintStart年日付 As Integer
    Public mintEnd年日付 As Integer

    Private Shared Function FncToDate(ByVal intDate As Integer) As Date
        ' Splits yyyymmdd by integer division; an impossible date makes the Date constructor
        ' throw.
        Return New Date(intDate \ 10000, (intDate \ 100) Mod 100, intDate Mod 100)
    End Function

    Private Shared Function FncToInt(ByVal dtDate As Date) As Integer
        Return dtDate.Year * 10000 + dtDate.Month * 100 + dtDate.Day
    End Function

    ''' <summary>月番号（年*12+月-1）の締日</summary>
    Private Function FncSimeDate(ByVal intMonthNo As Integer) As Date
        ' Turns the running number back into a year and a 1–12 month.
        Dim intYear As Integer = intMonthNo \ 12
        Dim intMonth As Integer = intMonthNo Mod 12 + 1
        Dim intLast As Integer = Date.DaysInMonth(intYear, intMonth)
        ' A closing day of 0 or less, or one beyond the month's end, means the last day of the
        ' month. For example, 31 in a 30-day month gives the 30th.
        If mint締日 <= 0 Or mint締日 > intLast Then
            Return New Date(intYear, intMonth, intLast)
        End If
        Return New Date(intYear, intMonth, mint締日)
    End Function

    '*************************************
    '週の範囲
    '*************************************
    Public Function Fnc日付範囲取得() As Boolean
        Dim dtDate As Date = FncToDate(mintStartDate)
        ' Weekday counts 1 for Sunday through 7 for Saturday, and adding 7 before Mod keeps the
        ' step back in 0..6. For example, a Wednesday (4) with week start 2 goes back 2 days and
        ' ends 4 days ahead.
        Dim intBack As Integer = (Weekday(dtDate) - mint週開始 + 7) Mod 7
        mintStart週日付 = FncToInt(dtDate.AddDays(-intBack))
        mintEnd週日付 = FncToInt(dtDate.AddDays(6 - intBack))
        Return True
    End Function

    '*************************************
    '締め月・４半期・年度の範囲
    '*************************************
    Public Function Fnc年月範囲取得() As Boolean
        Dim dtDate As Date = FncToDate(mintStartDate)
        Dim intMonthNo As Integer = dtDate.Year * 12 + dtDate.Month - 1
        ' A fiscal start outside 1–12 is treated as 1.
        Dim int期首 As Integer = If(mint期首 >= 1 And mint期首 <= 12, mint期首, 1)
        Dim intYearStart As Integer
        Dim intQuarterStart As Integer

        '締日を過ぎていれば翌月の締め分
        If dtDate > FncSimeDate(intMonthNo) Then
            intMonthNo = intMonthNo + 1
        End If
        ' The period starts the day after the previous month's closing day.
        mintStart月日付 = FncToInt(FncSimeDate(intMonthNo - 1).AddDays(1))
        mintEnd月日付 = FncToInt(FncSimeDate(intMonthNo))

        '期首月からの経過月
        intYearStart = intMonthNo - ((intMonthNo Mod 12) - (int期首 - 1) + 12) Mod 12
        ' The quarter starts at the year start plus a whole number of three-month steps; five
        ' months in gives an offset of 3.
        intQuarterStart = intYearStart + ((intMonthNo - intYearStart) \ 3) * 3

        ' Each range runs from the day after the closing day of the month before it to the closing
        ' day of its last month: the third month for a quarter, the twelfth for a year.
        mintStart４半日付 = FncToInt(FncSimeDate(intQuarterStart - 1).AddDays(1))
        mintEnd４半日付 = FncToInt(FncSimeDate(intQuarterStart + 2))
        mintStart年日付 = FncToInt(FncSimeDate(intYearStart - 1).AddDays(1))
        mintEnd年日付 = FncToInt(FncSimeDate(intYearStart + 11))
        Return True
    End Function
End Class

'*************************************
'四捨五入
' mintInType 0:四捨五入 / mintInKETA 小数以下の桁数
'*************************************
Public Class cls4Out5In
    Public mdecInData As Decimal
    Public mintInType As Integer
    Public mintInKETA As Integer
    Public mdecOutData As Decimal

    Public Sub sub4Out5In()
        ' Midpoints round away from zero, so 2.5 with 0 digits gives 3 and -2.5 gives -3.
        mdecOutData = Math.Round(mdecInData, mintInKETA, MidpointRounding.AwayFromZero)
    End Sub
End Class
