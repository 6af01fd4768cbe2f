' Shared conversion helpers that never throw to the caller. The Object converters turn DBNull,
' Nothing or any conversion failure into a fixed default: 0, False, today's date or "". The date
' and time routines write fixed-width text and read it back by character position, adding 543 to
' the year for the Thai form. The reverse parsers also add 543 when LANRERO.UseCalendar is
' ThaiBuddhistCalendar. The money and quantity routines spell amounts out in Thai words, and
' StringThaiBaht does this through NumberToText. Option Compare Text makes every string comparison
' here, including Select Case on digit characters, ignore case.
Option Compare Text

Public Class CV

    ''' <summary>
    ''' Any value that converts to a nonzero Int16 gives 1 and zero gives 0. Convert.ToInt16 rejects
    ''' text such as "1.5" and values outside the Int16 range, and each such failure returns 0, the
    ''' same as Nothing or DBNull.
    ''' </summary>
    Public Shared Function Bit(ByVal value As Object) As Int16
        Try
            If IsDBNull(value) OrElse value Is Nothing Then Return (0)
            Return (CType(IIf(Math.Abs(Convert.ToInt16(value)) > 0, 1, 0), Int16))
        Catch ex As Exception
            Return (0)
        End Try
    End Function

    ''' <summary>
    ''' Convert.ToBoolean reads "True" or "False" in any case and treats nonzero numbers as True.
    ''' Text such as "1" or "yes" raises FormatException, so it returns False.
    ''' </summary>
    Public Shared Function [Boolean](ByVal value As Object) As Boolean
        Try
            If IsDBNull(value) OrElse value Is Nothing Then Return (False)
            Return (Convert.ToBoolean(value))
        Catch ex As Exception
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Convert.ToDateTime parses text with the current culture. Nothing, DBNull and unparsable
    ''' input all give midnight of the current day, so the caller cannot tell a failure from a real
    ''' value of today.
    ''' </summary>
    Public Shared Function [Date](ByVal value As Object) As Date
        Try
            If IsDBNull(value) OrElse value Is Nothing Then Return (CDate(Today))
            Return (Convert.ToDateTime(value))
        Catch ex As Exception
            Return (CDate(Today))
        End Try
    End Function

    ''' <summary>
    ''' This and the other numeric converters below round fractional numbers to the nearest even
    ''' integer through Convert, so 2.5 gives 2. Text with a decimal point, such as "2.5", fails for
    ''' the integer types, and so does any overflow; both return 0.
    ''' </summary>
    Public Shared Function [Short](ByVal value As Object) As Int16
        Try
            If IsDBNull(value) OrElse value Is Nothing Then Return (0)
            Return (Convert.ToInt16(value))
        Catch ex As Exception
            Return (0)
        End Try
    End Function

    Public Shared Function [Integer](ByVal value As Object) As Integer
        Try
            If IsDBNull(value) OrElse value Is Nothing Then Return (0)
            Return (Convert.ToInt32(value))
        Catch ex As Exception
            Return (0)
        End Try
    End Function

    Public Shared Function [Single](ByVal value As Object) As Single
        Try
            If IsDBNull(value) OrElse value Is Nothing Then Return (0)
            Return (Convert.ToSingle(value))
        Catch ex As Exception
            Return (0)
        End Try
    End Function

    Public Shared Function [Double](ByVal value As Object) As Double
        Try
            If IsDBNull(value) OrElse value Is Nothing Then Return (0)
            Return (Convert.ToDouble(value))
        Catch ex As Exception
            Return (0)
        End Try
    End Function

    Public Shared Function [Long](ByVal value As Object) As Long
        Try
            If IsDBNull(value) OrElse value Is Nothing Then Return (0)
            Return (Convert.ToInt64(value))
        Catch ex As Exception
            Return (0)
        End Try
    End Function

    ''' <summary>
    ''' The result is always trimmed, so a value of only spaces comes back as "".
    ''' </summary>
    Public Shared Function [String](ByVal value As Object) As String
        Try
            If IsDBNull(value) OrElse value Is Nothing Then Return ("")
            Return (Convert.ToString(value).Trim)
        Catch ex As Exception
            Return ("")
        End Try
    End Function

#Region " Date "

    'คืนค่าวันที่ในรูปแบบ "YYYY/MM/DD"
    Public Shared Function StringDateEN(ByVal value As Date) As String
        ' For a Date, IsDBNull is always False, and "= Nothing" compares with the default Date
        ' value, so only that exact value yields "". Month 3 and day 7 are padded to "03" and
        ' "07".
        Dim __Result As String = ""
        Try
            If IsDBNull(value) OrElse value = Nothing Then Return ("")

            Dim __YYYY As String = value.Year.ToString("0000")
            Dim __MM As String = value.Month.ToString("00")
            Dim __DD As String = value.Day.ToString("00")

            __Result = __YYYY + "/" + __MM + "/" + __DD
        Catch ex As Exception
            __Result = ""
        End Try

        Return (__Result)
    End Function

    'คืนค่าวันที่ในรูปแบบ "YYYY/MM/DD"
    Public Shared Function StringDateEN(ByVal value As Date, ByVal Split As String) As String
        ' Split can be any text; an empty Split gives the compact YYYYMMDD form.
        Dim __Result As String = ""
        Try
            If IsDBNull(value) OrElse value = Nothing Then Return ("")

            Dim __YYYY As String = value.Year.ToString("0000")
            Dim __MM As String = value.Month.ToString("00")
            Dim __DD As String = value.Day.ToString("00")

            __Result = __YYYY & Split & __MM & Split & __DD
        Catch ex As Exception
            __Result = ""
        End Try

        Return (__Result)
    End Function

    'คืนค่าวันที่ในรูปแบบ "YY/MM/DD"
    Public Shared Function StringDateEN_YYMMDD(ByVal value As Date, ByVal Split As String) As String
        Dim __Result As String = ""
        Try
            If IsDBNull(value) OrElse value = Nothing Then Return ("")

            ' The century is dropped, so a year ending in 05 gives "05".
            Dim __YY As String = (value.Year Mod 100).ToString("00")
            Dim __MM As String = value.Month.ToString("00")
            Dim __DD As String = value.Day.ToString("00")

            __Result = __YY & Split & __MM & Split & __DD
        Catch ex As Exception
            __Result = ""
        End Try

        Return (__Result)
    End Function

    'คืนค่าวันที่ในรูปแบบ "DD/MM/YYYY"
    Public Shared Function StringDateTH(ByVal value As Date) As String
        Dim __Result As String = ""
        Try
            If IsDBNull(value) OrElse value = Nothing Then Return ("")

            ' Adding 543 gives the Buddhist Era year, and the day comes first.
            Dim __YYYY As String = (value.Year + 543).ToString("0000")
            Dim __MM As String = value.Month.ToString("00")
            Dim __DD As String = value.Day.ToString("00")

            __Result = __DD + "/" + __MM + "/" + __YYYY
        Catch ex As Exception
            __Result = ""
        End Try

        Return (__Result)
    End Function

    'รับค่าวันที่รูปแบบ "YYYY/MM/DD" ส่งค่าคืนเป็น Date
    Public Shared Function DateStringEN(ByVal value As String) As Date
        Try
            ' A String parameter is never DBNull, so only Nothing takes this branch.
            If IsDBNull(value) OrElse value Is Nothing Then Return (CDate(Today))

            Dim _Date As Date
            ' The text is read by position: year from characters 1–4, month from 6–7, day from the
            ' last two. The separators at 5 and 8 are never checked. When LANRERO.UseCalendar is
            ' ThaiBuddhistCalendar, 543 is added to the year that was read.
            If LANRERO.UseCalendar = LANRERO.CalendarType.ThaiBuddhistCalendar Then
                _Date = DateSerial(CInt(CDbl(Left(value, 4)) + 543), CInt(Mid(value, 6, 2)), CInt(Right(value, 2)))
            Else
                ' DateSerial rolls an out-of-range month or day into the next period instead of
                ' failing, so month 13 becomes January of the following year. Non-numeric parts
                ' make CInt throw, and the Catch then returns today.
                _Date = DateSerial(CInt(Left(value, 4)), CInt(Mid(value, 6, 2)), CInt(Right(value, 2)))
            End If

            Return (_Date)

        Catch ex As Exception
            Return (CDate(Today))
        End Try
    End Function

    'รับค่าวันที่รูปแบบ "DD/MM/YYYY" ส่งค่าคืนเป็น Date
    Public Shared Function DateStringTH(ByVal value As String) As Date
        Try
            If IsDBNull(value) OrElse value Is Nothing Then Return (CDate(Today))

            Dim _Date As Date
            ' Here the day is the first two characters, the month is characters 4–5 and the year
            ' is the last four. The same 543 adjustment is applied under ThaiBuddhistCalendar.
            If LANRERO.UseCalendar = LANRERO.CalendarType.ThaiBuddhistCalendar Then
                _Date = DateSerial(CInt(CDbl(Right(value, 4)) + 543), CInt(Mid(value, 4, 2)), CInt(Left(value, 2)))
            Else
                _Date = DateSerial(CInt(Right(value, 4)), CInt(Mid(value, 4, 2)), CInt(Left(value, 2)))
            End If
            Return (_Date)
        Catch ex As Exception
            Return (CDate(Today))
        End Try
    End Function

#End Region

#Region " Time "

    'คืนค่าเวลาในรูปแบบ "HH:mm:ss"
    Public Shared Function StringTime(ByVal value As Date, ByVal Split As String) As String
        Dim __Result As String = ""
        Try
            ' A time-only Date at 00:00:00 equals the default Date value, so midnight comes back
            ' as "" here. Hours are 0–23.
            If IsDBNull(value) OrElse value = Nothing Then Return ("")

            Dim __HH As String = value.Hour.ToString("00")
            Dim __mm As String = value.Minute.ToString("00")
            Dim __ss As String = value.Second.ToString("00")

            __Result = __HH & Split & __mm & Split & __ss
        Catch ex As Exception
            __Result = ""
        End Try

        Return (__Result)
    End Function

    'คืนค่าเวลาในรูปแบบ "HH:mm"
    Public Shared Function StringTimeHHMM(ByVal value As Date, ByVal Split As String) As String
        Dim __Result As String = ""
        Try
            ' The seconds are dropped, and the same midnight case gives "".
            If IsDBNull(value) OrElse value = Nothing Then Return ("")
            Dim __HH As String = value.Hour.ToString("00")
            Dim __mm As String = value.Minute.ToString("00")
            __Result = __HH & Split & __mm
        Catch ex As Exception
            __Result = ""
        End Try

        Return (__Result)
    End Function

#End Region

#Region " Convert "

    'คืนค่าวันที่ในรูปแบบ "DD/MM/YYYY"
    Public Shared Function StringDDMMYYYY(ByVal valueYYYYMMDD As String) As String
        Try
            Dim strDD, strMM, strYYYY As String
            ' The input must have the YYYY?MM?DD layout and be at least 10 characters long. A
            ' shorter string throws ArgumentOutOfRangeException and is returned unchanged. Nothing
            ' is returned as Nothing.
            strDD = valueYYYYMMDD.Substring(8, 2)
            strMM = valueYYYYMMDD.Substring(5, 2)
            strYYYY = valueYYYYMMDD.Substring(0, 4)
            StringDDMMYYYY = strDD + "/" + strMM + "/" + strYYYY
            Return StringDDMMYYYY
        Catch ex As Exception
            StringDDMMYYYY = valueYYYYMMDD
        End Try
        Return StringDDMMYYYY
    End Function

    'คืนค่าวันที่ในรูปแบบ "DD/MM/YY"
    Public Shared Function StringDDMMYY(ByVal valueYYYYMMDD As String, ByVal Split As String) As String
        Dim __Result As String = ""
        Try
            Dim strDD, strMM, strYYYY As String
            ' Blank or space-only input comes back untrimmed. Nothing makes Trim throw, and the
            ' Catch then returns Nothing.
            If valueYYYYMMDD.Trim = "" Then
                __Result = valueYYYYMMDD
                Return (__Result)
            End If

            strDD = valueYYYYMMDD.Substring(8, 2)
            strMM = valueYYYYMMDD.Substring(5, 2)
            ' The two-digit year is taken from characters 2–3, the last two digits of the
            ' four-digit year.
            strYYYY = valueYYYYMMDD.Substring(2, 2)
            __Result = strDD + Split + strMM + Split + strYYYY

        Catch ex As Exception
            __Result = valueYYYYMMDD
        End Try
        Return (__Result)
    End Function

    Public Shared Function StringYYYYMMDD(ByVal valueDDMMYYYY As String) As String
        Try
            Dim strDD, strMM, strYYYY As String

            ' The separators in the input are ignored, and the output always uses "/".
            strDD = valueDDMMYYYY.Substring(0, 2)
            strMM = valueDDMMYYYY.Substring(3, 2)
            strYYYY = valueDDMMYYYY.Substring(6, 4)

            ' The result is returned through the function name, and on failure the input comes
            ' back unchanged.
            StringYYYYMMDD = strYYYY + "/" + strMM + "/" + strDD
        Catch ex As Exception
            StringYYYYMMDD = valueDDMMYYYY
        End Try
    End Function

    'คืนค่าวันที่ในรูปแบบ "YYMMDD"
    Public Shared Function StringYYMMDD(ByVal valueYYYY_MM_DD As String) As String
        Try
            Dim strDD, strMM, strYY As String
            ' The output has no separators, so a YYYY/MM/DD text with month 3 and day 7 ends in
            ' "0307".
            strYY = valueYYYY_MM_DD.Substring(2, 2)
            strMM = valueYYYY_MM_DD.Substring(5, 2)
            strDD = valueYYYY_MM_DD.Substring(8, 2)
            StringYYMMDD = strYY + strMM + strDD
        Catch ex As Exception
            StringYYMMDD = valueYYYY_MM_DD
        End Try
    End Function

    Public Shared Function StringYYYYMM(ByVal valueYYYYMMDD As String) As String
        Try
            ' Input shorter than seven characters comes back whole, and Nothing gives "".
            StringYYYYMM = Left(valueYYYYMMDD, 7)
        Catch ex As Exception
            StringYYYYMM = Left(valueYYYYMMDD, 7)
        End Try
    End Function

#End Region

#Region " Money "
    '//คืนค่าจำนวนเงินเป็นภาษาไทย
    Public Shared Function StringMoney_(ByVal Money As Single) As String
        Dim Mystr, MyDigit, MyStrTemp, MyCh As String
        Dim I, L, Lhalf As Integer
        Dim MyNumber As Double
        Dim Check As Boolean
        Try
            Mystr = ""
            ' "##0.00" has no group separators, always has at least one integer digit and always
            ' has a ".", so the loop below always ends at the decimal point. Money is a Single, so
            ' the formatted value is the nearest Single to the amount.
            MyStrTemp = Format(Money, "##0.00")
            MyDigit = MyStrTemp
            L = Len(MyStrTemp)
            ' At each step MyStrTemp holds the text from the current digit to the end, so MyNumber
            ' is that digit's place value plus everything after it. For 121.50 the values are
            ' 121.5, 21.5 and 1.5, which read as หนึ่งร้อย, ยี่สิบ, เอ็ด and then บาท at the ".".
            For I = 1 To L
                MyCh = Mid(Trim(MyDigit), I, 1)
                MyNumber = CDbl(MyStrTemp)
                ' From ten million up, the digits at and above the millions are read as their own
                ' number (12,000,000 as 12) and "ล้าน" follows the millions digit, even a 0.
                If Money >= 10000000 AndAlso Len(MyStrTemp) >= 10 Then MyNumber = Fix(MyNumber / 1000000)
                ' Zero digits add no word and no unit, so 105 reads หนึ่งร้อยห้า.
                If MyCh <> "0" Then
                    Select Case MyCh
                        Case "."
                            Mystr += "บาท"
                            Exit For
                        Case 9
                            Mystr &= "เก้า"
                        Case 8
                            Mystr &= "แปด"
                        Case 7
                            Mystr &= "เจ็ด"
                        Case 6
                            Mystr &= "หก"
                        Case 5
                            Mystr &= "ห้า"
                        Case 4
                            Mystr &= "สี่"
                        Case 3
                            Mystr &= "สาม"
                        Case 2
                            If MyNumber >= 20 And MyNumber <= 29.99 Then
                                Mystr &= "ยี่"
                            Else
                                Mystr &= "สอง"
                            End If
                        Case 1
                            If MyNumber >= 100 Then 'ถ้าเป็นหลักร้อยขึ้นไป แต่ก็ต้อยเป็นหลักเดียวด้วย
                                Mystr &= "หนึ่ง"
                            ElseIf MyNumber >= 10 Then '(10-99.99) ไม่ ต้อง ทำ อะไร
                                Mystr &= ""
                            Else                        'ถ้าเป็นเลขหลักเดียวที่เป็นหน่วย
                                Mystr &= "เอ็ด"
                            End If
                    End Select

                    ' The unit word comes from the size of the remaining number, not from the
                    ' digit's position. The units digit is below 10 and gets no unit word.
                    Select Case MyNumber
                        Case Is >= 1000000
                            Mystr += "ล้าน"
                        Case Is >= 100000
                            Mystr &= "แสน"
                        Case Is >= 10000
                            Mystr &= "หมื่น"
                        Case Is >= 1000
                            Mystr &= "พัน"
                        Case Is >= 100
                            Mystr &= "ร้อย"
                        Case Is >= 10
                            Mystr &= "สิบ"
                    End Select
                End If
                If Money >= 10000000 AndAlso Len(MyStrTemp) = 10 Then Mystr &= "ล้าน"
                ' This drops the digit just read, so MyStrTemp starts at the next one.
                MyStrTemp = Microsoft.VisualBasic.Right(MyDigit, L - I)
            Next I

            Check = False
            MyStrTemp = Microsoft.VisualBasic.Right(MyStrTemp, 2)
            If Val(MyStrTemp) > 0 Then
                For Lhalf = I + 1 To L
                    MyCh = Mid(Trim(MyDigit), Lhalf, 1)
                    MyNumber = Val(MyStrTemp)
                    ' Check records a leading zero in the satang. So .01 reads หนึ่งสตางค์, while
                    ' the 1 in .21 has no leading zero and reads เอ็ด, giving ยี่สิบเอ็ดสตางค์.
                    If MyCh = "0" Then Check = True
                    If MyCh <> "0" Then
                        Select Case MyCh '                                 ลงเลข 0 ทุก หลัก
                            Case 9
                                Mystr &= "เก้า"
                            Case 8
                                Mystr &= "แปด"
                            Case 7
                                Mystr &= "เจ็ด"
                            Case 6
                                Mystr &= "หก"
                            Case 5
                                Mystr &= "ห้า"
                            Case 4
                                Mystr &= "สี่"
                            Case 3
                                Mystr &= "สาม"
                            Case 2
                                If MyNumber >= 20 And MyNumber <= 29.99 Then
                                    Mystr &= "ยี่"
                                Else
                                    Mystr &= "สอง"
                                End If
                            Case 1
                                If MyNumber >= 100 Then 'ถ้าเป็นหลักร้อยขึ้นไป แต่ก็ ตอ้ยเป็นหลักเดียวด้วย
                                    Mystr &= "หนึ่ง"
                                ElseIf MyNumber >= 10 Then '(10-99.99) ไม่ ต้อง ทำ อะไร
                                    Mystr &= ""
                                ElseIf Check Then
                                    Mystr &= "หนึ่ง"
                                Else
                                    Mystr &= "เอ็ด"
                                End If
                            Case 0
                                Check = True
                        End Select
                        ' สิบ is added only while the remaining satang is 10 or more, which is the
                        ' first satang digit.
                        Select Case MyNumber
                            Case Is >= 10 '                          ลง สิบ ทุก หลัก
                                Mystr += "สิบ"
                        End Select
                    End If
                    MyStrTemp = Microsoft.VisualBasic.Right(MyDigit, L - Lhalf)
                    ' Once no digits are left, สตางค์ is added after the last satang digit, even
                    ' when that digit is 0.
                    If MyStrTemp = "" Then
                        Mystr += "สตางค์"
                    End If
                Next Lhalf
            Else
                Mystr += "ถ้วน"
            End If
        Catch ex As Exception
            ' On any error the caller gets "" after a message box, so this must run on the UI
            ' thread.
            Mystr = ""
            MessageBox.Show(ex.Message, "StringMoney")
        End Try
        Return (Mystr)
    End Function

#End Region

#Region " Thai Baht "

    Public Shared Function StringQty(ByVal Qty As Integer) As String
        Dim Mystr, MyDigit, MyStrTemp, MyCh As String
        Dim I, L, MyNumber As Integer
        Try
            Mystr = ""
            ' "###0" gives plain digits with no grouping, and the same left-to-right walk as in
            ' StringMoney_ follows.
            MyStrTemp = Format(Qty, "###0")
            MyDigit = MyStrTemp
            L = Len(MyStrTemp)
            For I = 1 To L
                MyCh = Mid(Trim(MyDigit), I, 1)
                ' MyNumber is the value of the digits from the current one to the end, and it
                ' picks the unit word below.
                MyNumber = CType(MyStrTemp, Integer)
                If MyCh <> "0" Then
                    ' The cases compare digit strings. A leading minus sign matches none of them
                    ' and its MyNumber is negative, so it adds nothing and a negative quantity
                    ' reads like its absolute value.
                    Select Case MyCh
                        Case CStr(9)
                            Mystr += "เก้า"
                        Case CStr(8)
                            Mystr += "แปด"
                        Case CStr(7)
                            Mystr += "เจ็ด"
                        Case CStr(6)
                            Mystr += "หก"
                        Case CStr(5)
                            Mystr += "ห้า"
                        Case CStr(4)
                            Mystr += "สี่"
                        Case CStr(3)
                            Mystr += "สาม"
                        Case CStr(2)
                            If MyNumber >= 20 And MyNumber <= 29 Then
                                Mystr += "ยี่"
                            Else
                                Mystr += "สอง"
                            End If
                        Case CStr(1)
                            If MyNumber >= 100 Then 'ถ้าเป็นหลักร้อยขึ้นไป แต่ก็ตอ้ยเป็นหลักเดียวด้วย
                                Mystr += "หนึ่ง"
                            ElseIf MyNumber >= 10 Then '2-9 ไม่ ต้อง ทำ อะไร
                                Mystr += ""
                            Else                        'ถ้าเป็นเลขหลักเดียวที่เป็นหน่วย
                                Mystr += "เอ็ด"
                            End If
                    End Select

                    ' There is no ten-millions step as in StringMoney_, so each digit at or above
                    ' the millions place is followed by ล้าน.
                    Select Case MyNumber
                        Case Is >= 1000000
                            Mystr &= "ล้าน"
                        Case Is >= 100000
                            Mystr &= "แสน"
                        Case Is >= 10000
                            Mystr &= "หมื่น"
                        Case Is >= 1000
                            Mystr &= "พัน"
                        Case Is >= 100
                            Mystr &= "ร้อย"
                        Case Is >= 10
                            Mystr &= "สิบ"
                    End Select
                End If
                MyStrTemp = Microsoft.VisualBasic.Right(MyDigit, L - I)
                ' DoEvents lets the window message loop run between digits.
                Application.DoEvents()
            Next I
        Catch ex As Exception
            Mystr = ""
            MessageBox.Show(ex.Message, "StringQty")
        End Try
        Return Mystr
    End Function

    Public Shared Function StringThaiBaht(ByVal pAmount As Double) As String
        ' Zero is handled before formatting because "####.00" would give ".00" for it.
        If pAmount = 0 Then StringThaiBaht = "ศูนย์บาทถ้วน" : Exit Function
        Try
            ' Formatting rounds to two decimals. For amounts below 1 it leaves no integer digits,
            ' as in ".50".
            Dim mAmount As String = Format(pAmount, "####.00")
            ' mDecimal is the last two characters, the satang, and mAmount keeps everything before
            ' the ".DD".
            Dim mDecimal As String = Mid(mAmount, Len(mAmount) - 1, 2)
            mAmount = Mid(mAmount, 1, Len(mAmount) - 3)
            ' Below one baht the format leaves no baht digits (0.5 → ".50"), so only the satang
            ' are read: "ห้าสิบสตางค์".
            If mAmount = "" Then StringThaiBaht = NumberToText(CDbl(mDecimal)) & "สตางค์" : Exit Function
            ' For 1234.50 the baht part is NumberToText(1234), หนึ่งพันสองร้อยสามสิบสี่, and the
            ' satang part is NumberToText(50), ห้าสิบ. Together they give
            ' หนึ่งพันสองร้อยสามสิบสี่บาทห้าสิบสตางค์.
            StringThaiBaht = NumberToText(CType(mAmount, Double))
            ' If NumberToText returned "", nothing is appended and the result stays "".
            If CStr(StringThaiBaht) <> "" Then
                Dim __Decimal As String = ""
                If CType(mDecimal, Double) <> 0 Then
                    __Decimal = NumberToText(CDbl(mDecimal))
                Else
                    __Decimal = ""
                End If
                If __Decimal.Trim = "" Then
                    StringThaiBaht = StringThaiBaht & "บาทถ้วน"
                Else
                    StringThaiBaht = StringThaiBaht & "บาท" & __Decimal & "สตางค์"
                End If
            End If
        Catch ex As Exception
            ' On error the caller gets the amount as grouped digits instead of words, after a
            ' message box.
            StringThaiBaht = pAmount.ToString("#,##0.00")
            MessageBox.Show(ex.Message, "StringThaiBaht")
        End Try
    End Function

    Private Shared Function NumberToText(ByVal pAmount As Double) As String
        ' mNumber is indexed by a digit's value, and mDigit by its place within a group of six.
        Dim mNumber() As String = New String() {"", "หนึ่ง", "สอง", "สาม", "สี่", "ห้า", "หก", "เจ็ด", "แปด", "เก้า", "สิบ"}
        Dim mDigit() As String = New String() {"", "สิบ", "ร้อย", "พัน", "หมื่น", "แสน", "ล้าน"}
        Dim mAmount As String
        Dim mTmpNumber As String = ""
        Dim mTmpText As String = ""

        Try
            ' Callers pass whole numbers: the baht part or the satang 0–99. ToString then gives
            ' plain digits.
            mAmount = pAmount.ToString
            ' Digits are read right to left from the units up, and each piece is put in front of
            ' the text already built.
            For mCount As Integer = 0 To Len(mAmount) - 1
                ' Places after the units cycle through 1–6. With mCount 7, the ten-millions place,
                ' (7−1)\6 is 1, so mDigitPos is 1 and it reads as สิบ. With mCount 0, integer
                ' division of −1 by 6 gives 0, so the units place is 0.
                Dim mDigitPos As Integer = mCount - (6 * ((mCount - 1) \ 6))
                Dim mTmpNumber_Number As String = Mid(mAmount, Len(mAmount) - mCount, 1)
                Dim mTmpNumber_NumberText As String = ""

                Select Case mDigitPos
                    Case 0
                        ' A units 1 reads เอ็ด only when higher digits exist, as in 21,
                        ' ยี่สิบเอ็ด. A lone 1 reads หนึ่ง, and a units 0 adds nothing.
                        If mTmpNumber_Number = "1" And Len(mAmount) > 1 Then
                            mTmpNumber_NumberText = "เอ็ด"
                        Else
                            If mTmpNumber_Number <> "0" Then
                                mTmpNumber_NumberText = mNumber(CInt(mTmpNumber_Number))
                            End If
                        End If
                        ' The units digit is kept for the zero-tens rule below.
                        mTmpNumber = mTmpNumber_Number
                    Case 1
                        ' A tens 1 is just สิบ and a tens 2 is ยี่สิบ. Other nonzero digits get
                        ' their own word before สิบ.
                        If mTmpNumber_Number = "1" Then
                            mTmpNumber_NumberText = mDigit(mDigitPos)
                        ElseIf mTmpNumber_Number = "2" Then
                            mTmpNumber_NumberText = "ยี่" & mDigit(mDigitPos)
                        Else
                            If mTmpNumber_Number <> "0" Then
                                mTmpNumber_NumberText = mNumber(CInt(mTmpNumber_Number)) & mDigit(mDigitPos)
                            End If
                        End If
                        ' If this is the tens digit and 0, the number has three or more digits
                        ' and the units digit (kept in mTmpNumber) is 1, the text built so far is
                        ' replaced with "หนึ่ง". So 101 reads "หนึ่งร้อยหนึ่ง" while 111 keeps
                        ' "หนึ่งร้อยสิบเอ็ด". A 0 in the ten millions keeps the lower text.
                        If mTmpNumber_Number = "0" And Len(mAmount) > 2 And mCount = 1 Then
                            If mTmpNumber = "1" Then
                                mTmpText = ""
                                mTmpNumber_NumberText = "หนึ่ง"
                            End If
                        End If
                    Case 2, 3, 4, 5
                        ' Hundreds through hundred-thousands read digit word plus place word, so a
                        ' 1 here reads หนึ่ง, as in หนึ่งร้อย.
                        If mTmpNumber_Number <> "0" Then
                            mTmpNumber_NumberText = mNumber(CInt(mTmpNumber_Number)) & mDigit(mDigitPos)
                        End If
                    Case 6
                        ' A millions 0 still adds ล้าน, so 10,000,000 reads สิบล้าน. A millions 1
                        ' with higher digits reads เอ็ดล้าน, so 11,000,000 reads สิบเอ็ดล้าน,
                        ' while 1,000,000 reads หนึ่งล้าน.
                        If mTmpNumber_Number = "0" Then
                            mTmpNumber_NumberText = "ล้าน"
                        ElseIf mTmpNumber_Number = "1" And (Len(mAmount) - 1) > mCount Then
                            mTmpNumber_NumberText = "เอ็ดล้าน"
                        Else
                            mTmpNumber_NumberText = mNumber(CInt(mTmpNumber_Number)) & mDigit(mDigitPos)
                        End If
                End Select

                ' Prepending builds the text from the units toward the highest place.
                mTmpText = mTmpNumber_NumberText & mTmpText
            Next
        Catch ex As Exception
            ' Any error shows a message box and returns "", and StringThaiBaht then returns "" for
            ' that part.
            mTmpText = ""
            MessageBox.Show(ex.Message, "NumberToText")
        End Try
        Return mTmpText
    End Function

#End Region

End Class
