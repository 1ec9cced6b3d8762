Option Compare Text
Imports System
Imports Foxtable
Imports Foxtable.Command
Imports Foxtable.Entity
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Threading
Imports System.Globalization
Imports Foxtable.Sys

''' <summary>
''' 公共函数、事件和一些常用的设置
''' </summary>
Public Module UserCode

    Public IsLogin As Boolean = False

#Region "定义变量"

    Public mu As Mutex '唯一实例变量
    Public formTitle As String

    Public userDr As DataRow '用户

    Public _dataString As String
    Public CloseType As String
    Public suoping As Boolean

    Public roomString As String
    Public contractTable As DataTable
    Public configTable As DataTable
    Public roomFilter As String

    Public fees As New List(Of DataRow)

    Public Quyu As Boolean

    Public _cRoom As DataRow '小区资料表
    Public _Room As DataRow '房间资料表
    Public _rent As DataRow '合同资料表
    Public _cust As DataRow '客户资料表
    Public imgStr As New List(Of String)

    Public UpdateInfo As DataRow
    ''' <summary>
    ''' The form that MoveForm, ResizeForm, the resizeDir setter and both mouse handlers act on; it
    ''' must be assigned before any of them runs, since each of them dereferences it without a
    ''' check.
    ''' </summary>
    Public myform As Form

    ''' <summary>
    ''' Win32 entry points bound to the ANSI SendMessageA. MoveForm and ResizeForm call
    ''' ReleaseCapture first and then SendMessage, so the system itself takes over the mouse drag.
    ''' </summary>
    <DllImport("user32", EntryPoint:="SendMessageA", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Public Function SendMessage(ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Boolean
    End Function
    <DllImport("user32", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Public Function ReleaseCapture() As Integer
    End Function

    ''' <summary>
    ''' WM_NCLBUTTONDOWN and the hit-test codes below are the standard Win32 values. Sent together,
    ''' they make Windows treat the left-button press as landing on the caption or on a given
    ''' border, which starts its built-in move or size loop.
    ''' </summary>
    Public Const WM_NCLBUTTONDOWN As Integer = &HA1S
    Public Const HTBORDER As Integer = 18
    Public Const HTBOTTOM As Integer = 15
    Public Const HTBOTTOMLEFT As Integer = 16
    Public Const HTBOTTOMRIGHT As Integer = 17
    Public Const HTCAPTION As Integer = 2
    Public Const HTLEFT As Integer = 10
    Public Const HTRIGHT As Integer = 11
    Public Const HTTOP As Integer = 12
    Public Const HTTOPLEFT As Integer = 13
    Public Const HTTOPRIGHT As Integer = 14

    ''' <summary>
    ''' These images are created once when the module initializes, and every caller shares the same
    ''' instances through these fields.
    ''' </summary>
    Public Cell_jzICO As Image = GetImage("Cell_jzICO.png")
    Public Cell_printICO As Image = GetImage("Cell_printICO.png")
    Public Cell_chaobiaoICO As Image = GetImage("Cell_chaobiaoICO.png")
    Public Cell_deleteICO As Image = GetImage("Delete.ico")
    Public Cell_detailICO As Image = GetImage("Cell_detailICO.png")

#End Region


#Region "常用函数"

    '-------------------------------------
    '下面的示例代码可以修改或删除
    '----------------------------------------

    '-------------------------------------------------------
    '定义一个函数(函数：用于返回结果的部分)
    '函数可以有参数，也可以没有
    '函数可以返回一个类型的数据，如果不定义返回类型，可以自动推断
    '函数也可以不返回数据，此时应使用Sub定义
    '----------------------------------------------------------
    Public Function GetPY(ByVal Val As String, Optional ByVal Initial As Boolean = False) As String
        ' With Initial set, only first letters come back, through GetPY2. Otherwise each
        ' qualifying character is replaced by its full spelling from chs2py.
        If Initial Then
            Return GetPY2(Val)
        Else
            Dim ch As Char
            Dim py As String = ""
            Dim A As String
            For Each ch In Val
                ' Asc works in the current ANSI code page and gives a negative value for
                ' double-byte characters. This test therefore picks letters such as Chinese
                ' ideographs and leaves ASCII letters, digits and punctuation untouched.
                If Char.IsLetter(ch) AndAlso Asc(ch) < 0 Then
                    ' A space goes before every converted character except at the very start, so
                    ' "a" followed by one ideograph gives "a", a space, then the spelling. Plain
                    ' characters get no separator, and py > "" is simply a non-empty test.
                    If py > "" Then py &= " "
                    A = chs2py.convert(ch)
                    ' When the converter returns nothing, the original character is kept, so no
                    ' input is lost.
                    If A > "" Then
                        py &= A
                    Else
                        py &= ch
                    End If
                Else
                    py &= ch
                End If
            Next
            Return py
        End If
    End Function
    ''' <summary>
    ''' Builds the initials one character at a time, and GetGbkX classifies each character on its
    ''' own. In mixed text, characters that match no bucket stay in place.
    ''' </summary>
    Function GetPY2(ByVal strWords As String) As String
        Dim i As Integer
        Dim jc As String
        Dim str As String = ""
        jc = ""
        For i = 0 To strWords.Length - 1
            str = strWords.Substring(i, 1)
            jc &= GetGbkX(str) '根据获取的区位码，取出对应的GBK编码；
        Next
        Return jc
    End Function
    Private Function GetGbkX(ByVal str As String) As String
        ' Select Case True checks the cases top to bottom and takes the first true one, so each
        ' boundary character opens the bucket of the letter returned by the case after it.
        ' String.CompareTo is culture-sensitive, so the buckets follow the current culture's
        ' ordering. There are no I, U or V buckets, and anything sorting before the first boundary
        ' or at or after the last comes back unchanged.
        Select Case True
            Case str.CompareTo("吖") < 0
                Return str
            Case str.CompareTo("八") < 0
                Return "A"
            Case str.CompareTo("嚓") < 0
                Return "B"
            Case str.CompareTo("咑") < 0
                Return "C"
            Case str.CompareTo("妸") < 0
                Return "D"
            Case str.CompareTo("发") < 0
                Return "E"
            Case str.CompareTo("旮") < 0
                Return "F"
            Case str.CompareTo("铪") < 0
                Return "G"
            Case str.CompareTo("讥") < 0
                Return "H"
            Case str.CompareTo("咔") < 0
                Return "J"
            Case str.CompareTo("垃") < 0
                Return "K"
            Case str.CompareTo("嘸") < 0
                Return "L"
            Case str.CompareTo("拏") < 0
                Return "M"
            Case str.CompareTo("噢") < 0
                Return "N"
            Case str.CompareTo("妑") < 0
                Return "O"
            Case str.CompareTo("七") < 0
                Return "P"
            Case str.CompareTo("亽") < 0
                Return "Q"
            Case str.CompareTo("仨") < 0
                Return "R"
            Case str.CompareTo("他") < 0
                Return "S"
            Case str.CompareTo("哇") < 0
                Return "T"
            Case str.CompareTo("夕") < 0
                Return "W"
            Case str.CompareTo("丫") < 0
                Return "X"
            Case str.CompareTo("帀") < 0
                Return "Y"
            Case str.CompareTo("咗") < 0
                Return "Z"
            Case Else
                Return str
        End Select
    End Function

    '----------------------------------------------------
    ' 函数名：Fract
    ' 功能：将数字 V 转换成分数形式返回
    ' 输入：要转换的数字
    ' 精度（默认值 0.001）
    ' 输出：转换后的分数形式字符串
    '----------------------------------------------------------
    Public Function Fract(ByVal V As Double, Optional ByVal Precision As Double = 0.001) As String
        Const MaxIterations As Long = 30, MinimumError As Double = 0.000001
        Dim dblIntPart As Long, delta As Double
        Dim loopCount As Long, fracDenom As Long
        Dim fracNumer As Long, iPreviousNumer As Long
        Dim iPreviousDenom As Long, iTempNumer As Long
        Dim iTempDenom As Long
        ' 初始化。
        delta = V
        ' Seeds the convergents: the latest is 1/0 and the one before it is 0/1, so the first pass
        ' yields the integer part over 1. An integer V such as 2 leaves no remainder and returns
        ' "2/1".
        iPreviousNumer = 1
        iPreviousDenom = 0
        fracNumer = 0
        fracDenom = 1
        ' 不断重复，找到一个很好的近似值。
        For loopCount = 0 To MaxIterations
            ' Each pass takes the integer part as the next continued-fraction term and forms a new
            ' convergent as term × latest + previous, for numerator and denominator alike. Example
            ' V = 0.75: terms 0, 1 and 3 give 0/1, 1/1 and 3/4; the remainder after 3 is nearly
            ' zero, so "3/4" is returned.
            dblIntPart = Math.Floor(delta)
            delta = delta - dblIntPart
            ' 改变。
            iTempNumer = iPreviousNumer * dblIntPart + fracNumer
            iTempDenom = iPreviousDenom * dblIntPart + fracDenom
            ' 旧的变成以前的。
            fracNumer = iPreviousNumer
            fracDenom = iPreviousDenom
            ' 新的变成旧的。
            iPreviousNumer = iTempNumer
            iPreviousDenom = iTempDenom
            ' 到此，已足够近似了吗？
            If delta < MinimumError Then Exit For
            ' The remainder test above means the convergent is exact, and it also keeps the
            ' reciprocal below from dividing by zero. This test stops once the latest convergent
            ' is within Precision of V, so a coarser Precision gives a shorter fraction, within at
            ' most 31 passes.
            If Math.Abs(V - (iPreviousNumer / iPreviousDenom)) < Precision Then Exit For
            ' 把我们的余数倒过来重复一遍。
            delta = ((1 / delta))
        Next loopCount

        Fract = iPreviousNumer & "/" & iPreviousDenom

    End Function

    '-----------------------------------------
    '从身份证号码中获取日期
    '-----------------------------------------
    Public Function ReadBirthDay(ByVal strNo As String) As Date
        '15位数身份证号（从第7位数到第12位为出生年月日）
        Dim Tempdate As Date
        ' Mid is 1-based. IsDate is checked first, so text that is not a date never reaches
        ' Date.Parse, and both calls read the text with the current culture.
        If Len(strNo) = 15 Then
            If IsDate(Mid(strNo, 7, 2) & "-" & Mid(strNo, 9, 2) & "-" & Mid(strNo, 11, 2)) Then
                Tempdate = Date.Parse(Mid(strNo, 7, 2) & "-" & Mid(strNo, 9, 2) & "-" & Mid(strNo, 11, 2))
            End If
            '18位数身份证号（从第7位数到第14位为出生年月日）
        ElseIf Len(strNo) = 18 Then
            If IsDate(Mid(strNo, 7, 4) & "-" & Mid(strNo, 11, 2) & "-" & Mid(strNo, 13, 2)) Then
                Tempdate = Date.Parse(Mid(strNo, 7, 4) & "-" & Mid(strNo, 11, 2) & "-" & Mid(strNo, 13, 2))
            End If
        End If
        '判断得到的生日是否大于今天，如果是则减少100年
        If Tempdate > Date.Today Then
            Tempdate = Tempdate.AddYears(-100)
        End If
        ' When neither length matches or the date part is invalid, Tempdate keeps the Date
        ' default, the first day of year 1, and that value is returned.
        ReadBirthDay = Tempdate
    End Function

    '-----------------------------------------
    '验证身份证合法性
    '-----------------------------------------
    Public Function ValidPIN(ByVal Pin As String) As Boolean
        ' The first 17 characters must be digits, because CInt throws on any other character
        ' instead of the function returning False.
        If Pin.Length <> 18 Then Return False

        Dim X(16) As Integer
        ' Positional weights for the first 17 digits. The weighted sum modulo 11 selects the
        ' expected check character from strJYM.
        X(0) = 7 : X(1) = 9 : X(2) = 10 : X(3) = 5 : X(4) = 8 : X(5) = 4 : X(6) = 2 : X(7) = 1 : X(8) = 6 : X(9) = 3

        X(10) = 7 : X(11) = 9 : X(12) = 10 : X(13) = 5 : X(14) = 8 : X(15) = 4 : X(16) = 2

        ' The remainder is the index: 0 gives '1', 1 gives '0', 2 gives 'X', 3 gives '9', and so
        ' on down to 10, which gives '2'.
        Dim strJYM As String = "10X98765432"
        Dim intTemp As Integer
        Dim strTemp As String

        For n = 0 To 16
            strTemp = Pin(n)
            intTemp += CInt(strTemp) * X(n)
        Next

        ' Example: seventeen 1s weigh 100 in total, and 100 Mod 11 = 1, so the 18th character must
        ' be '0'.
        intTemp = intTemp Mod 11

        Dim strCode As Char = strJYM(intTemp)
        Return strCode = Pin(17)

    End Function

    '--------------------------------
    '从身份证号码中获取性别
    '--------------------------------
    Public Function ReadSex(ByVal strNo As String) As String
        '前两位省属第一位自治区第二位直辖市第三四位市
        '第五六位区县代码第七八九十年第十一十二月第十三十四日
        '----------------------------
        '第15位为性别奇男偶女
        '第17位为性别奇男偶女
        '----------------------------------------
        If Len(strNo) = 15 Then
            If IsDate(Mid(strNo, 7, 2) & "-" & Mid(strNo, 9, 2) & "-" & Mid(strNo, 11, 2)) Then
                ' IIf returns Object, hence ToString. Int32.Parse throws if the chosen character
                ' is not a digit, though only after the date part has passed IsDate.
                Return IIf(Int32.Parse(Strings.Right(strNo, 1)) Mod 2 = 0, "女", "男").ToString
            End If
        ElseIf Len(strNo) = 18 Then
            If IsDate(Mid(strNo, 7, 4) & "-" & Mid(strNo, 11, 2) & "-" & Mid(strNo, 13, 2)) Then
                Return IIf(Int32.Parse(Mid(strNo, 17, 1)) Mod 2 = 0, "女", "男").ToString
            End If
        End If
        ' Any other length, or a date part that is not a valid date, yields an empty string.
        Return ""
    End Function

    Public Function CUDate(ByVal dt As Date) As String
        ' Index n of the table is the character for digit n, and index 10 is the character for
        ' ten; CDateVal indexes it the same way.
        Dim funt As String = "零壹贰叁肆伍陆柒捌玖拾"
        Return CDateVal(dt, funt)
    End Function

    Public Function CLDate(ByVal dt As Date) As String
        Dim funt As String = "○一二三四五六七八九十"
        Return CDateVal(dt, funt)
    End Function


    ''' <summary>
    ''' Unlike CDateVal, month and day always take at least two characters. Values below 10 get a
    ''' leading zero character, so month 3 gives "零叁", and 11 to 19 start with "壹拾", so day 15 gives
    ''' "壹拾伍". The result is typed Object but holds a String.
    ''' </summary>
    Public Function CCDate(ByVal dt As Date) As Object
        Dim funt As String = "零壹贰叁肆伍陆柒捌玖拾"
        Dim year As Int32 = dt.Year
        Dim month As Integer = dt.Month
        Dim day As Integer = dt.Day
        Dim y As String = year.ToString
        Dim my As String = ""
        Dim md As String = ""
        Dim rs As String = ""
        ' The year is spelled digit by digit with no place units, each digit indexing funt.
        For i As Integer = 0 To y.Length - 1
            rs = rs & funt(Int32.Parse(y(i)))
        Next
        If month < 10 Then
            my = "零" & funt(month)
        ElseIf month = 10 Then
            my = "壹拾"
        Else
            my = "壹拾" & funt(month Mod 10)
        End If
        If day < 10 Then
            md = "零" & funt(day)
        Else
            ' The tens digit is picked with 1-based Mid, so day 20 gives "贰拾" and day 31 gives
            ' "叁拾壹".
            md = Mid(funt, (day \ 10) + 1, 1) & "拾"
            If day Mod 10 > 0 Then
                md = md & Mid(funt, (day Mod 10) + 1, 1)
            End If

        End If
        CCDate = rs & "年" & my & "月" & md & "日"
    End Function

    Private Function CDateVal(ByVal dt As Date, ByVal Numbers As String) As String
        Dim year As Int32 = dt.Year
        Dim month As Integer = dt.Month
        Dim day As Integer = dt.Day
        Dim y As String = year.ToString
        Dim my As String = ""
        Dim md As String = ""
        Dim rs As String = ""
        For i As Integer = 0 To y.Length - 1
            rs = rs & Numbers(Int32.Parse(y(i)))
        Next
        ' Months below 10 use one character. Month 10 is the ten character alone, and 11 or 12
        ' become ten followed by the digit: 12 gives "拾贰" with CUDate's table or "十二" with
        ' CLDate's.
        If month < 10 Then
            my = Numbers(month)
        ElseIf month = 10 Then
            my = Numbers(10)
        Else
            my = Numbers(10) & Numbers(month Mod 10)
        End If
        If day < 10 Then
            md = Numbers(day)
        Else
            ' Days 10 to 19 start with the ten character alone, and days 20 and up put the tens
            ' digit before it. The units digit follows only when it is non-zero: with CLDate's
            ' table, day 10 gives "十", 15 gives "十五" and 21 gives "二十一".
            If (day \ 10) = 1 Then
                md = Numbers(10)
            Else
                md = Numbers((day \ 10)) & Numbers(10)
            End If

            If day Mod 10 > 0 Then
                md = md & Numbers(day Mod 10)
            End If

        End If
        CDateVal = rs & "年" & my & "月" & md & "日"
    End Function


    '5、获取指定数的小数之前或之后第几位的数位值。

    '参数说明：参数Str表示要取数位的数；Position表示取第几位数，为正数表示取小数点前的数位，
    '负数表示取小数点后的数位，0表示小数点不变；Symbol 表示在小数点前的数不够取时要取出的默
    '认字符，对小数点后的数无效。

    '使用方法：将要取位数的数放到参数Str中，如为小数会取Str中的小数点前的数为准，此数为
    '“,1234,5678.12345678”等带有逗号分隔的数亦可以；在Position参数中放入要获取第几位数的位
    '置；Symbol参数根据需要设定默认值，如省略设定则为符号“￥”，如果不需要此默认值，可以
    'Symbol:=ChrW(0)传入一个空值，如果取到不存在的小数位会返回一个0，不存在的整数位返回空字符；返回值为Char类型。

    '例如：Msgbox(GetDigit("1234.5678",0)等于4、>> GetDigit("1234.5678",-1)等于5。
    ''' <summary>
    ''' 获取数字之前或之后第几位的数位值。
    ''' </summary>
    ''' <param name="Str"></param>
    ''' <param name="Position">正数表示取小数点前的数位，负数表示取小数点后的数位,0表示小数点不变</param>
    ''' <param name="Symbol">设置取不到时默认返回的数，可以省略</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDigit(ByVal Str As String, _
        ByVal Position As Integer, _
        Optional ByVal Symbol As Char = "￥") As Char
        If Str = "" Then
            Return ""
        Else
            Dim separate() As Char = New Char(0) {}
            separate(0) = "."c
            Dim sArr() As String = Nothing
            sArr = Str.Split(separate)
            ' Reversing the integer part puts the units digit at index 0, so Position counts
            ' leftward from the point: "1234.5678" with Position 3 gives '1'. A leading point
            ' leaves an empty integer part, and this branch is then skipped.
            If sArr(0).Length > 0 And Position >= 0 Then
                sArr(0) = StrReverse(sArr(0))
                If sArr(0).Length > Position Then
                    Return sArr(0).Chars(Position)
                ElseIf sArr(0).Length = Position Then
                    ' One place beyond the last integer digit returns Symbol, so Position 4 on
                    ' "1234" gives '￥' by default. Places further out fall to the next branch.
                    Return Symbol
                Else
                    Return ""
                End If
            ElseIf sArr.Length > 1 And Position < 0 Then
                ' Fraction places count from 1, so Position -1 reads index 0 of the fraction.
                ' Places past its end read as '0'.
                If sArr(1).Length >= Math.Abs(Position) Then
                    Return sArr(1).Chars(Math.Abs(Position) - 1)
                Else
                    Return "0"c
                End If
            ElseIf Position < 0 Then
                ' A negative Position on a number with no fraction part also yields '0'.
                Return "0"c
            Else
                Return ""
            End If
        End If
    End Function
    ' 函数名：CCNumber
    ' 功能：将普通数字转换成中文小写
    ' 输入：要转换的数字
    ' 输出：转换后的中文小写数字
    '-----------------------------------------------------------
    Public Function CCNumber(ByVal ValStr As String) As String
        If IsNumeric(ValStr) Then
            ' CLng rounds for the range test and throws when the value does not fit a Long. The
            ' spelling comes from CUNumber, so the digits use its characters, and 1 to 9 get a
            ' leading zero character: "5" gives "零伍".
            Dim lValue As Long = CLng(ValStr)
            CCNumber = CUNumber(ValStr)
            If lValue > 0 And lValue < 10 Then CCNumber = "零" & CCNumber
        Else
            CCNumber = ValStr
        End If
    End Function

    '--------------------------------------------------
    ' 函数名：CUMoney
    ' 功能：将普通数字转换成中文大写金额
    ' 输入：要转换的数字
    ' 输出：转换后的中文大写金额
    '-------------------------------------------

    Public Function CUMoney(ByVal str As String) As String

        ' Nothing in gives Nothing out. Other input is split on '.', and the integer text goes
        ' through CUNumber.
        If (str Is Nothing) Then Return Nothing

        Dim separate(0) As Char
        separate(0) = "."c

        Dim vals As String()

        vals = str.Split(separate)

        ' A missing or all-zero fraction ends with the whole-yuan suffix, so "12" and "12.00" both
        ' give "壹拾贰元整".
        If (vals.Length = 1) OrElse Val(vals(1)) = 0 Then

            CUMoney = CUNumber(vals(0)) & "元整"

        Else

            Dim Res As String
            Res = CUNumber(vals(0)) & "元"

            ' Only the first two fraction digits count. "12.50" gives "壹拾贰元伍角", because
            ' ConvertXiaoShu drops a zero fen.
            Res = Res & ConvertXiaoShu(vals(1)) '转换小数
            CUMoney = Res
        End If


    End Function


    '---------------------------------------------------
    ' 函数名：CUNumber
    ' 功能：将普通数字转换成中文大写数字
    ' 输入：要转换的数字
    ' 输出：转换后的中文大写数字
    '-----------------------------------------------------------

    Public Function CUNumber(ByVal ValStr As String) As String

        Dim xiaoshu As String = ""

        Dim lngVal As Long
        Dim yu As String = ""
        Dim last As String = ""
        Dim ret As String = ""
        Dim sec As String = ""


        ' Suffixes for the second, third and fourth four-digit groups. With four loop passes, at
        ' most sixteen integer digits are spelled.
        Dim splitstr As String = "万亿兆"

        ' A trailing point is removed, so "12." is treated as "12".
        ValStr = ValStr.TrimEnd("."c)

        If Not IsNumeric(ValStr) Then
            Return ""
        Else
            ' Zero, including "0.00", gives the zero character. Negatives recurse on the text
            ' after the sign and get the minus prefix.
            If Val(ValStr) = 0 Then '0值
                Return "零"
            ElseIf ValStr.StartsWith("-") Then '负数
                Return "负" & CUNumber(ValStr.Substring(1))
            Else '不为0的数值
                ' Int floors the value. The fraction digits are kept as text in xiaoshu, so they
                ' are spelled exactly as typed rather than through a Double.
                lngVal = Int(Val(ValStr))


                If ValStr.IndexOf(".") >= 0 Then
                    xiaoshu = ValStr.Substring(ValStr.IndexOf("."c) + 1)
                End If

                If lngVal > 0 Then '说明是正整数
                    Dim i As Integer

                    ValStr = lngVal.ToString

                    For i = 1 To 4
                        ' Each pass takes the rightmost four digits, and Long.Parse followed by
                        ' ToString drops their leading zeros, so "0005" becomes "5". last then
                        ' records how many digits the lower group really had.
                        yu = Strings.Right(ValStr, 4)
                        lngVal = Long.Parse(yu)
                        yu = lngVal.ToString

                        If i = 1 Then '个位
                            ret = ConvertThousand(yu)
                        Else
                            If lngVal > 0 Then
                                sec = (ConvertThousand(yu)) & (splitstr.Chars(i - 2))
                            Else
                                sec = ""
                            End If


                            If ret > "" Then
                                ' A zero character goes between groups when this group is zero,
                                ' when the lower group had fewer than four digits, or when this
                                ' group ends in 0. Otherwise the groups join directly. 10001
                                ' becomes "壹万" + "零" + "壹", while 12345678 joins "壹仟贰佰叁拾肆万" and
                                ' "伍仟陆佰柒拾捌" directly.
                                If lngVal = 0 OrElse last.Length < 4 Then

                                ElseIf Not yu.EndsWith("0") Then
                                    ret = sec & ret
                                    GoTo CL
                                End If

                                ret = sec & ("零") & ret
CL:
                            Else
                                ret = sec
                            End If


                        End If
                        last = yu

                        ' Stops when no higher digits remain; otherwise the four digits just used
                        ' are dropped.
                        If ValStr.Length <= 4 Then Exit For
                        ValStr = ValStr.Substring(0, ValStr.Length - 4)
                    Next
                    ' Two passes collapse the runs of zero characters left by the joins above.
                    ret = ret.Replace("零零", "零")
                    ret = ret.Replace("零零", "零")

                End If

                If xiaoshu > "" Then
                    ' With no positive integer part ret is still empty, so "0.5" gives "零点伍".
                    If ret = "" Then
                        ret = "零点"
                    Else
                        ret = ret & "点"
                    End If
                    ' j counts the fraction's leading zeros. "零".PadLeft(j) yields max(1, j) zero
                    ' characters and is used only when j > 0, so "3.05" gives "叁点零伍". Trailing
                    ' fraction zeros are kept: "1.50" gives "壹点伍零".
                    Dim j As Integer = xiaoshu.Length - xiaoshu.TrimStart("0"c).Length

                    If j > 0 Then
                        ret = ret & "零".PadLeft(j, "零"c)
                    End If

                    For Each ch As Char In xiaoshu.Substring(j)
                        ret = ret & CUDigit(ch)
                    Next
                End If

                Return ret

            End If


        End If

    End Function

    ''' <summary>
    ''' 将数字字符转换为中文大写数字
    ''' </summary>
    Public Function CUDigit(ByVal x As Char) As String
        ' IsNumeric filters out non-digits, which return Nothing; each digit maps to its formal
        ' character.
        If Not IsNumeric(x) Then

            Return Nothing
        Else
            Dim NameStr As String = ""
            Select Case x
                Case "1"c : NameStr = "壹"
                Case "2"c : NameStr = "贰"
                Case "3"c : NameStr = "叁"
                Case "4"c : NameStr = "肆"
                Case "5"c : NameStr = "伍"
                Case "6"c : NameStr = "陆"
                Case "7"c : NameStr = "柒"
                Case "8"c : NameStr = "捌"
                Case "9"c : NameStr = "玖"
                Case "0"c : NameStr = "零"
            End Select
            CUDigit = NameStr
        End If
    End Function

    '将小于10000的数字字符串，转换为中文大写
    Private Function ConvertThousand(ByVal StrVal As String) As String

        ' The string is reversed so index i is the place: 0 units, 1 tens, 2 hundreds, 3
        ' thousands. CUNumber passes groups with leading zeros stripped, so a thousands digit,
        ' when present, is non-zero.
        StrVal = StrReverse(StrVal)

        Dim Len1 As Integer, i As Integer, cnum As Char
        Dim ret As String = ""

        Len1 = StrVal.Length

        For i = 0 To Len1 - 1

            cnum = StrVal.Chars(i)

            Select Case i

                Case 0
                    If Val(cnum) > 0 Then
                        ret = CUDigit(StrVal.Chars(i))
                    End If

                Case 1
                    If Val(cnum) > 0 Then
                        ret = CUDigit(StrVal.Chars(i)) & ("拾") & ret
                    Else
                        ' A zero tens or hundreds digit adds a zero character only when something
                        ' lower is already written, so trailing zeros vanish: 1200 gives "壹仟贰佰".
                        If ret > "" Then
                            ret = ("零") + ret
                        End If
                    End If

                Case 2
                    If Val(cnum) > 0 Then
                        ret = CUDigit(StrVal.Chars(i)) & ("佰") & ret
                    Else
                        If ret > "" Then
                            ret = "零" + ret
                        End If
                    End If


                Case 3
                    ret = CUDigit(StrVal.Chars(i)) & ("仟") & ret


            End Select

            ' Collapses the double zero from adjacent zero digits. For 1005, ret goes "伍", "零伍",
            ' "零零伍", which becomes "零伍", and then "壹仟零伍".
            ret = ret.Replace("零零", "零")

        Next

        Return ret


    End Function
    '将小数部分转换为中文金额：
    Private Function ConvertXiaoShu(ByVal str As String) As String
        Dim strLen As Integer
        Dim str1 As String

        strLen = str.Length
        ' A single fraction digit gives jiao plus the whole suffix.
        If strLen = 1 Then  '说明只有一位数  如：12.5
            str1 = CUDigit(str.Chars(0)) & ("角整")
            ConvertXiaoShu = str1
        Else
            ' With two or more digits, only the first two are read. A zero fen is dropped, and a
            ' zero jiao leaves just the zero character, so "05" gives "零伍分" and "50" gives "伍角".
            str1 = CUDigit(str.Chars(0)) & ("角")
            str1 = str1 & CUDigit(str.Chars(1)) & ("分")
            str1 = str1.Replace("零分", "")
            str1 = str1.Replace("零角", "零")
            ConvertXiaoShu = str1
        End If
    End Function

    Function EUNumber(ByVal MyNumber As String) As String
        Dim Place(9) As String, I As Integer, J As Integer, Temp As String
        '把数字转换为字符串。
        '英语里相同位阶是不需要“单位”的。
        Dim str As String
        ' Place(1) is left empty, so the lowest group has no scale word; each further group of
        ' three takes the next entry.
        EUNumber = ""
        ' 取得每个子演算的英语数字。
        Place(2) = " Thousand " : Place(3) = " Million " : Place(4) = " Billion "
        Place(5) = " Trillion "
        ' 只支持16位有效数字
        If MyNumber.Length > 16 Then
            ' The length limit is checked on the untrimmed text, and a message box is shown before
            ' returning an empty string.
            MessageBox.Show("EUNumber不能转换超过16个有效数字的整数！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return ""
        End If
        str = MyNumber.Trim()
        Dim temp1 As Long = 0
        ' Text that is not a Long returns empty. Reparsing strips leading zeros, so "007" is
        ' handled as "7".
        If Long.TryParse(str, temp1) Then
            MyNumber = Long.Parse(MyNumber.Trim()).ToString()
        Else
            Return ""
        End If

        J = 1
        ' Groups of three are peeled from the right and prepended with their scale word. A zero
        ' group converts to empty and adds nothing, so "1005000" yields One Million and then Five
        ' Thousand. Zero itself gives an empty string.
        Do Until MyNumber = ""
            Temp = ConvertHundreds(Right(MyNumber, 3))
            If Temp <> "" Then EUNumber = Temp & Place(J) & EUNumber

            If Len(MyNumber) > 3 Then
                MyNumber = Left(MyNumber, Len(MyNumber) - 3)
            Else
                MyNumber = ""
            End If
            J = J + 1
        Loop
    End Function

    Function EUMoney(ByVal MyNumber As String) As String
        Dim Temp As String, Dollars As String, Cents As String, DecimalPlace As Integer
        '转换为美元字符串并根据小数字符判断返还的十进制字符串。
        EUMoney = ""
        MyNumber = Trim(MyNumber)
        ' InStr is 1-based and returns 0 when there is no point. In that case Cents stays unset,
        ' and an unset string matches the empty case below.
        DecimalPlace = InStr(MyNumber, ".")
        ' 如果有效值含有小数点
        If DecimalPlace > 0 Then
            ' The fraction is padded with "00" and cut to two characters, so ".5" reads as 50
            ' cents ("Fifty") and ".123" as 12.
            Cents = ConvertTens(Left(Mid(MyNumber, DecimalPlace + 1) _
                    & "00", 2))
            MyNumber = Trim(Left(MyNumber, DecimalPlace - 1))
        End If

        Dollars = EUNumber(MyNumber)
        ' Exactly "One" gets the singular unit, and an empty amount stays empty, so "0.25" gives
        ' only "Twenty Five Cents".
        Select Case Dollars
            Case ""
                Dollars = ""
            Case "One"
                Dollars = "One Dollar"
            Case Else
                Dollars = Dollars & " Dollars"
        End Select

        Select Case Cents
            Case ""
                Cents = ""
            Case "One"
                Cents = "One Cent"
            Case Else
                Cents = Cents & " Cents"
        End Select

        ' "And" joins the parts only when both exist: "1.01" gives "One Dollar And One Cent".
        If Dollars > "" And Cents > "" Then
            EUMoney = Dollars & " And " & Cents
        Else
            EUMoney = Dollars & Cents
        End If


    End Function
    Private Function ConvertHundreds(ByVal MyNumber As String) As String
        Dim Result As String = ""
        ' 排出零（无任何情况）
        If Val(MyNumber) = 0 Then Return ""

        ' Left-padding to three digits lets the fixed positions below work for "5" or "42" as well
        ' as for full groups.
        MyNumber = Right("000" & MyNumber, 3)
        ' 转换百位数字。
        If Left(MyNumber, 1) <> "0" Then
            Result = ConvertDigit(Left(MyNumber, 1)) & " Hundred "
            ' "And" follows "Hundred" only when the tens or units digit is non-zero: "105" gives
            ' "One Hundred And Five", and "300" gives just "Three Hundred".
            If Mid(MyNumber, 2) <> "00" Then Result = Result & "And "
        End If

        ' 转换十位和个位。
        If Mid(MyNumber, 2, 1) <> "0" Then
            ' A non-zero tens digit sends both digits to ConvertTens; otherwise only the units
            ' digit is spelled.
            Result = Result & ConvertTens(Mid(MyNumber, 2))
        Else
            Result = Result & ConvertDigit(Mid(MyNumber, 3))
        End If

        ConvertHundreds = Trim(Result)

    End Function

    Private Function ConvertTens(ByVal MyTens As String) As String
        Dim Result As String = ""
        ' 排除十、十一以至十九的情况。
        If Val(Left(MyTens, 1)) = 1 Then
            ' A tens digit of 1 is spelled as one word from the whole pair, so "13" gives
            ' "Thirteen".
            Select Case Val(MyTens)
                Case 10 : Result = "Ten"
                Case 11 : Result = "Eleven"
                Case 12 : Result = "Twelve"
                Case 13 : Result = "Thirteen"
                Case 14 : Result = "Fourteen"
                Case 15 : Result = "Fifteen"
                Case 16 : Result = "Sixteen"
                Case 17 : Result = "Seventeen"
                Case 18 : Result = "Eighteen"
                Case 19 : Result = "Nineteen"
            End Select

        Else ' .转换二十以至九十。
            ' A tens digit of 0 matches no case and leaves only the units word, so "07" gives
            ' "Seven".
            Select Case Val(Left(MyTens, 1))
                Case 2 : Result = "Twenty "
                Case 3 : Result = "Thirty "
                Case 4 : Result = "Forty "
                Case 5 : Result = "Fifty "
                Case 6 : Result = "Sixty "
                Case 7 : Result = "Seventy "
                Case 8 : Result = "Eighty "
                Case 9 : Result = "Ninety "
            End Select
            Result = Result & ConvertDigit(Right(MyTens, 1))
        End If

        ConvertTens = Trim(Result)

    End Function

    Private Function ConvertDigit(ByVal MyDigit As String) As String

        ' Zero and anything outside 1 to 9 give an empty string, which is how zero digits
        ' disappear from the English spelling.
        Select Case Val(MyDigit)
            Case 1 : ConvertDigit = "One"
            Case 2 : ConvertDigit = "Two"
            Case 3 : ConvertDigit = "Three"
            Case 4 : ConvertDigit = "Four"
            Case 5 : ConvertDigit = "Five"
            Case 6 : ConvertDigit = "Six"
            Case 7 : ConvertDigit = "Seven"
            Case 8 : ConvertDigit = "Eight"
            Case 9 : ConvertDigit = "Nine"
            Case Else : ConvertDigit = ""
        End Select

    End Function


    Public Function StrToWide(ByVal Val As String) As String
        StrToWide = StrConv(Val, VbStrConv.Wide)
    End Function

    Public Function StrToNarrow(ByVal Val As String) As String
        StrToNarrow = StrConv(Val, VbStrConv.Narrow)
    End Function

    Public Function StrToSimplified(ByVal Val As String) As String
        StrToSimplified = StrConv(Val, VbStrConv.SimplifiedChinese)
    End Function

    Public Function StrToTraditional(ByVal Val As String) As String
        StrToTraditional = StrConv(Val, VbStrConv.TraditionalChinese)
    End Function


    Public Function StrToTitleCase(ByVal val As String) As String
        Dim myTI As TextInfo = Thread.CurrentThread.CurrentCulture.TextInfo
        ' Uses the current thread's culture; ToTitleCase leaves words that are entirely in
        ' capitals as they are.
        StrToTitleCase = myTI.ToTitleCase(val)
    End Function

    Public Function DecToBin(ByVal Dec As Long) As String
        Dim BinDec As String = ""
        ' Repeated division by 2 prepends the remainders, so 6 gives "110". Zero and negative
        ' inputs skip the loop and give an empty string.
        Do Until Dec <= 0
            BinDec = CStr(Dec Mod 2) & BinDec
            Dec = Dec \ 2
        Loop
        DecToBin = BinDec
    End Function

    Public Function DecToHex(ByVal Dec As Long) As String
        DecToHex = Hex(Dec)
    End Function

    Public Function DecToOct(ByVal Dec As Long) As String
        DecToOct = Oct(Dec)
    End Function

    Public Function HexToDec(ByVal Val As String) As Long
        HexToDec = Convert.ToInt64(Val, 16)
    End Function

    Public Function OctToDec(ByVal Val As String) As Long
        OctToDec = Convert.ToInt64(Val, 8)
    End Function

    Public Function BinToDec(ByVal Val As String) As Long
        BinToDec = Convert.ToInt64(Val, 2)
    End Function
    Public Function CUNUM(ByVal val As Int32) As String
        Dim valstr As String = val.ToString
        Dim remak As String = ""
        Dim y As Int32

        Dim funt As String = "零壹贰叁肆伍陆柒捌玖拾"
        Dim ch As Char
        ' Each digit is looked up on its own with no place units, so 105 gives "壹零伍". A minus sign
        ' cannot be parsed as a digit, so val must not be negative.
        For Each ch In valstr
            y = Int32.Parse(ch)
            remak = remak & funt(y)
        Next
        CUNUM = remak
    End Function

    Public Function CLNUM(ByVal val As Int32) As String
        Dim valstr As String = val.ToString()
        Dim remak As String = ""
        Dim y As Int32

        Dim funt As String = "零一二三四五六七八九十"
        Dim ch As Char
        ' Uses the same digit-by-digit lookup with the everyday numerals, so 105 gives "一零五".
        For Each ch In valstr
            y = Int32.Parse(ch)
            remak = remak & funt(y)
        Next
        Return remak
    End Function

    '计算两个日期的相隔年月日
    Public Sub DateYMD(ByVal dt1 As Date, ByVal dt2 As Date, ByRef y As Integer, ByRef m As Integer, ByRef d As Integer)
        Dim dt As Date

        ' Swapping puts the earlier date first, so the counts come out the same whichever order
        ' the arguments arrive in.
        If dt1 > dt2 Then
            dt = dt1
            dt1 = dt2
            dt2 = dt
        End If
        ' Raw year and month differences come first. They are pulled back when the anniversary or
        ' the same day of the month has not yet been reached, and AddMonths clamps to the end of
        ' shorter months.
        y = dt2.Year - dt1.Year
        m = dt2.Month - dt1.Month

        If dt1.AddMonths(y * 12) > dt2 Then
            y -= 1
            m += 12
        End If

        ' Example: from the 20th of one month to the 5th two months later, m starts at 2; the 20th
        ' of the final month is past the end date, so m drops to 1.
        If dt1.AddMonths(y * 12 + m) > dt2 Then
            m -= 1
        End If

        dt = dt1.AddMonths(y * 12 + m)
        ' The leftover days are counted from the last whole month. TotalDays is a Double, so any
        ' time-of-day part is rounded when it is stored in the Integer.
        d = (dt2 - dt).TotalDays
    End Sub

#End Region


#Region "其他定义空的事件代码实现空的示例代码"
    ''-----------------------------------------------------
    ''|此处的代码是辅助编写代码用的，不要删除！|
    ''---------------------------------------------------------
    '事件设置併发成功时执行
    Public Sub Method_1()
    End Sub

    '从云端下载数据时执行,在数据下载之前执行
    Public Sub Method_2()
    End Sub

    '从云端下载数据时执行,在数据下载之后执行
    Public Sub Method_3()
    End Sub

#End Region


#Region "无标题窗体拖动伸缩代码"

    ''' <summary>
    ''' Each value maps to a cursor shape in resizeDir and to a hit-test code in ResizeForm. None
    ''' means the pointer is inside the form and no resize starts.
    ''' </summary>
    Public Enum ResizeDirection
        None
        Left
        TopLeft
        Top
        TopRight
        Right
        BottomRight
        Bottom
        BottomLeft
    End Enum


    ''' <summary>
    ''' Setting the property also updates myform.Cursor, so the pointer shows which way a drag would
    ''' resize. myform must already be assigned.
    ''' </summary>
    Public Property resizeDir As ResizeDirection
        Set(value As ResizeDirection)
            _resizeDir = value
            Select Case value
                Case ResizeDirection.Left
                    myform.Cursor = Cursors.SizeWE
                Case ResizeDirection.Right
                    myform.Cursor = Cursors.SizeWE
                Case ResizeDirection.Top
                    myform.Cursor = Cursors.SizeNS
                Case ResizeDirection.Bottom
                    myform.Cursor = Cursors.SizeNS
                Case ResizeDirection.BottomLeft
                    myform.Cursor = Cursors.SizeNESW
                Case ResizeDirection.TopRight
                    myform.Cursor = Cursors.SizeNESW
                Case ResizeDirection.BottomRight
                    myform.Cursor = Cursors.SizeNWSE
                Case ResizeDirection.TopLeft
                    myform.Cursor = Cursors.SizeNWSE
                Case Else
                    myform.Cursor = Cursors.Default
            End Select
        End Set
        Get
            Return _resizeDir
        End Get
    End Property
    ''' <summary>
    ''' Writing this field directly changes the stored direction without updating the cursor.
    ''' </summary>
    Public _resizeDir As ResizeDirection = ResizeDirection.None
    ''' <summary>
    ''' Width in pixels of the band along each edge that myform_MouseMove treats as a resize border.
    ''' </summary>
    Public Const BorderWidth As Integer = 6


    '移动窗体
    Public Sub MoveForm()
        '通过函数模拟拖动标题栏,使窗体获得移动功能
        ReleaseCapture()
        ' Releasing the form's mouse capture lets the simulated caption press reach Windows, which
        ' then moves the window with the mouse until the button is released.
        SendMessage(myform.Handle, WM_NCLBUTTONDOWN, HTCAPTION, 0)
    End Sub
    '重新计算窗体大小
    Public Sub ResizeForm(ByVal direction As ResizeDirection)
        ' -1 stands for None, so no message is sent and a press inside the form does nothing here.
        Dim hitresult As Integer = -1
        Select Case direction
            Case ResizeDirection.Left
                hitresult = HTLEFT
            Case ResizeDirection.TopLeft
                hitresult = HTTOPLEFT
            Case ResizeDirection.Top
                hitresult = HTTOP
            Case ResizeDirection.TopRight
                hitresult = HTTOPRIGHT
            Case ResizeDirection.Right
                hitresult = HTRIGHT
            Case ResizeDirection.BottomRight
                hitresult = HTBOTTOMRIGHT
            Case ResizeDirection.Bottom
                hitresult = HTBOTTOM
            Case ResizeDirection.BottomLeft
                hitresult = HTBOTTOMLEFT
        End Select
        If hitresult <> -1 Then
            '通过函数模拟拖动边框,使窗体获得伸缩功能
            ReleaseCapture()
            SendMessage(myform.Handle, WM_NCLBUTTONDOWN, hitresult, 0)
        End If
    End Sub
    Public Sub myform_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' Uses the direction stored by the last MouseMove, and a maximized form is never resized.
        ' These handlers act on myform rather than on sender, so they only suit the form held
        ' there.
        If e.Button = MouseButtons.Left And myform.WindowState <> FormWindowState.Maximized Then
            '模拟拖动边框
            ResizeForm(resizeDir)
        End If

    End Sub

    '鼠标移动事件实现鼠标形状改变提示拖动框大小
    Public Sub myform_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Corners are tested first, so they win over the single-edge tests below. Example: on a
        ' form 400 wide, X = 397 and Y = 3 is past 400 − 6 and within 6 of the top, giving
        ' TopRight.
        If e.Location.X < BorderWidth And e.Location.Y < BorderWidth Then
            resizeDir = ResizeDirection.TopLeft
        ElseIf e.Location.X < BorderWidth And e.Location.Y > myform.Height - BorderWidth Then
            resizeDir = ResizeDirection.BottomLeft
        ElseIf e.Location.X > myform.Width - BorderWidth And e.Location.Y > myform.Height - BorderWidth Then
            resizeDir = ResizeDirection.BottomRight
        ElseIf e.Location.X > myform.Width - BorderWidth And e.Location.Y < BorderWidth Then
            resizeDir = ResizeDirection.TopRight
        ElseIf e.Location.X < BorderWidth Then
            resizeDir = ResizeDirection.Left
        ElseIf e.Location.X > myform.Width - BorderWidth Then
            resizeDir = ResizeDirection.Right
        ElseIf e.Location.Y < BorderWidth Then
            resizeDir = ResizeDirection.Top
        ElseIf e.Location.Y > myform.Height - BorderWidth Then
            resizeDir = ResizeDirection.Bottom
        Else
            resizeDir = ResizeDirection.None
        End If


    End Sub
#End Region

#Region "产品自定义变量"
    Public yfyj As String = " 星河网络提供技术支持 (www.xinghe.example)"


#End Region


End Module
