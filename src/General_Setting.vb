' Helper routines for a web application. They turn nullable database values into plain strings and
' numbers, map month names to numbers and back, convert and round "hh:mm" clock text and minute
' counts, build month boundaries and fixed-layout date strings, and tidy person names and
' postcodes. The class has no fields, so its methods share no state and can be called in any
' order. Some routines build on others: RoundTime15 goes through TimeToMinutes, SQLSafe finishes
' with NullToStr, and the catch blocks in NullToDouble and EstablishState write through Error_Log,
' which needs a live HTTP request. Several time routines read hours and minutes by character
' position, so they expect two-digit fields.
Imports System.Data.SqlClient
Imports System.Configuration.ConfigurationManager
Imports System.Web.HttpContext
Imports System.IO
Imports System.Net.Mail
Imports Microsoft.VisualBasic
Public Class General_Setting


    ''' <summary>
    ''' Returns 0 for DBNull and for anything IsNumeric rejects. Otherwise the value is converted
    ''' implicitly to Double. If the conversion throws, the error is logged and the function returns
    ''' its default of 0; if the logging itself fails, that exception escapes.
    ''' </summary>
    Function NullToDouble(ByVal vvVariant As Object) As Double
        Try
            If IsDBNull(vvVariant) = True Then
                NullToDouble = 0
            Else
                If IsNumeric(vvVariant) = False Then
                    NullToDouble = 0
                Else
                    NullToDouble = vvVariant
                End If
            End If
        Catch ex As Exception
            Call Error_Log("TRACCS", "General_Setting", "NullToDouble", ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Only full English month names as written match. Abbreviations or any other text leave the
    ''' initial 0, so callers can test for 0 to find an unrecognised name.
    ''' </summary>
    Function EvaluateMonthNo(MonthName As String) As Integer
        EvaluateMonthNo = 0
        Select Case MonthName
            Case "January"
                EvaluateMonthNo = 1
            Case "February"
                EvaluateMonthNo = 2
            Case "March"
                EvaluateMonthNo = 3
            Case "April"
                EvaluateMonthNo = 4
            Case "May"
                EvaluateMonthNo = 5
            Case "June"
                EvaluateMonthNo = 6
            Case "July"
                EvaluateMonthNo = 7
            Case "August"
                EvaluateMonthNo = 8
            Case "September"
                EvaluateMonthNo = 9
            Case "October"
                EvaluateMonthNo = 10
            Case "November"
                EvaluateMonthNo = 11
            Case "December"
                EvaluateMonthNo = 12
        End Select

    End Function

    ''' <summary>
    ''' The reverse of EvaluateMonthNo. Any number outside 1 to 12 returns an empty string rather
    ''' than raising an error.
    ''' </summary>
    Function EvaluateMonthName(ByVal MonthNumber As Integer) As String
        EvaluateMonthName = ""
        Select Case MonthNumber
            Case 1
                EvaluateMonthName = "January"
            Case 2
                EvaluateMonthName = "February"
            Case 3
                EvaluateMonthName = "March"
            Case 4
                EvaluateMonthName = "April"
            Case 5
                EvaluateMonthName = "May"
            Case 6
                EvaluateMonthName = "June"
            Case 7
                EvaluateMonthName = "July"
            Case 8
                EvaluateMonthName = "August"
            Case 9
                EvaluateMonthName = "September"
            Case 10
                EvaluateMonthName = "October"
            Case 11
                EvaluateMonthName = "November"
            Case 12
                EvaluateMonthName = "December"
        End Select

    End Function

    Function GetTime(ByVal l_Minutes As Long) As String
        '-----------------------------------------------------------------------------------------------------
        '   FUNCTION:   GetTime()
        '
        '   DESCRIPTION:        Convert minutes to time.
        '
        '   PARAMETERS:     l_Minutes     - (I) Minutes
        '
        '   RETURNS:            GetTime       - String (Returns H:MM Format)
        '
        '-----------------------------------------------------------------------------------------------------

        Dim s_HoursHH As String
        Dim s_MinutesMM As String

        GetTime = ("")
        ' The division is floating-point and Int then floors it. Str puts a leading space before
        ' non-negative numbers, and Trim removes it so that the comparison with "0" below works.
        ' Example: 135 gives 2.25, then 2, then "2".
        s_HoursHH = Trim(Str(Int(l_Minutes / 60)))
        ' The minutes left after whole hours are stored as text, for example 135 - 2*60 = 15
        ' becomes "15". Format pads the value back to two digits when it is printed.
        s_MinutesMM = l_Minutes - (Val(s_HoursHH) * 60)
        ' When both parts are zero, none of the branches assigns a value, so an input of 0 minutes
        ' returns an empty string, not "0:00". Other examples: 45 gives "0:45", 120 gives "2:00",
        ' 135 gives "2:15".
        If s_HoursHH = "0" Then
            If s_MinutesMM <> "0" Then
                GetTime = "0:" & Format(Val(s_MinutesMM), "00")
            End If
        Else
            If s_MinutesMM = "0" Then
                GetTime = s_HoursHH & ":00"
            Else
                GetTime = s_HoursHH & ":" & Format(Val(s_MinutesMM), "00")
            End If
        End If

    End Function

    Function GetHoursAndMinutes(ByVal l_Minutes As Long, ByVal b_IncludeDecimal As Boolean, ByRef s_DecimalEquivalent As String) As String
        '-----------------------------------------------------------------------------------------------------
        '   FUNCTION:   GetHoursAndMinutes()
        '
        '   DESCRIPTION:        Convert minutes to hours and minutes.
        '
        '   PARAMETERS:     l_Minutes     - (I) Minutes
        '
        '   RETURNS:            GetHoursAndMinutes       - String (Returns Hh MMm Format)
        '
        '-----------------------------------------------------------------------------------------------------

        Dim s_HoursHH As String
        Dim s_MinutesMM As String

        GetHoursAndMinutes = ("")
        ' Splits the minutes into hours and remainder in the same way as GetTime, for example 135
        ' becomes "2" and "15".
        s_HoursHH = Trim(Str(Int(l_Minutes / 60)))
        s_MinutesMM = l_Minutes - (Val(s_HoursHH) * 60)
        ' Unlike GetTime, the minutes are not zero-padded, and the "m" is followed by a space. So
        ' 135 gives "2h 15m ", 45 gives "45m ", 120 gives "2h", and 0 gives an empty string.
        If s_HoursHH = "0" Then
            If s_MinutesMM <> "0" Then
                GetHoursAndMinutes = s_MinutesMM & "m "
            End If
        Else
            If s_MinutesMM = "0" Then
                GetHoursAndMinutes = s_HoursHH & "h"
            Else
                GetHoursAndMinutes = s_HoursHH & "h " & s_MinutesMM & "m "
            End If
        End If
        ' The ByRef output holds the plain fractional hours. Str keeps its leading space for
        ' non-negative values, so 135 minutes gives " 2.25h".
        s_DecimalEquivalent = Str(l_Minutes / 60) & "h"
    End Function

    Function RoundTime(ByVal s_Time As String, ByVal s_RoundDirection As String, ByVal s_RoundTo As Integer) As String
        ' Standardise time input to hh:mm
        '
        s_Time = Format(s_Time, "hh:mm")
        ' Find hours (first two characters) and tens of minutes
        ' (first character of minute part). Also first & 2nd digits of minute part.
        '
        Dim i_Hours As Integer
        Dim i_Tens As Integer
        Dim i_Minutes As Integer
        Dim i_Units As Integer
        Dim s_Minutes As String

        ' After normalising, the hours are read from the first two characters and the minutes from
        ' the last two. The tens and units digits of the minutes are then split out, because the
        ' 5- and 10-minute cases round on the units digit alone.
        i_Hours = Val(Left(s_Time, 2))
        s_Minutes = Right(s_Time, 2)
        i_Minutes = Val(s_Minutes)
        i_Tens = Val(Left(s_Minutes, 1))
        i_Units = Val(Right(s_Minutes, 1))
        ' Only the "+" branch changes the time. A step size other than 5, 10, 15 or 30 matches no
        ' case and returns the normalised input.
        Select Case s_RoundDirection
            Case "+"
                Select Case s_RoundTo
                    Case 5
                        ' Rounds to the nearest 5 using the units digit: 0-2 goes down to the ten,
                        ' 3-7 goes to the ten plus 5, and 8-9 goes up to the next ten. Example:
                        ' "09:47" gives "09:45" and "09:48" gives "09:50".
                        Select Case i_Units
                            Case 0 To 2
                                ' The tens digit is joined with "0" as text and converted back to
                                ' an Integer, so a tens digit of 4 gives "40", which becomes 40.
                                i_Minutes = Val(Trim(Str(i_Tens))) & "0"
                                s_Time = Format(i_Hours, "00") & ":" & Format(i_Minutes, "00")
                            Case 3 To 7
                                i_Minutes = Val(Trim(Str(i_Tens))) & "5"
                                s_Time = Format(i_Hours, "00") & ":" & Format(i_Minutes, "00")
                            Case 8 To 9
                                ' Rounding up from 58 or 59 minutes carries into the next hour.
                                ' From hour 23 the result is the literal "24:00" rather than
                                ' wrapping to "00:00", so "23:58" gives "24:00".
                                Select Case i_Tens
                                    Case 0 To 4
                                        i_Minutes = (i_Tens + 1) * 10
                                        s_Time = Format(i_Hours, "00") & ":" & Format(i_Minutes, "00")
                                    Case 5
                                        Select Case i_Hours
                                            Case 0 To 22
                                                i_Hours = i_Hours + 1
                                                i_Minutes = 0
                                                s_Time = Format(i_Hours, "00") & ":" & Format(i_Minutes, "00")
                                            Case 23
                                                s_Time = "24:00"
                                        End Select
                                End Select
                        End Select
                    Case 10
                        ' Rounds to the nearest 10, with a units digit of 5 or more rounding up.
                        ' Example: "09:45" gives "09:50", and "09:55" carries to "10:00".
                        Select Case i_Units
                            Case 0 To 4
                                i_Minutes = Val(Trim(Str(i_Tens))) & "0"
                                s_Time = Format(i_Hours, "00") & ":" & Format(i_Minutes, "00")
                            Case 5 To 9
                                Select Case i_Tens
                                    Case 0 To 4
                                        i_Minutes = (i_Tens + 1) * 10
                                        s_Time = Format(i_Hours, "00") & ":" & Format(i_Minutes, "00")
                                    Case 5
                                        Select Case i_Hours
                                            Case 0 To 22
                                                i_Hours = i_Hours + 1
                                                i_Minutes = 0
                                                s_Time = Format(i_Hours, "00") & ":" & Format(i_Minutes, "00")
                                            Case 23
                                                s_Time = "24:00"
                                        End Select

                                End Select
                        End Select

                    Case 15
                        ' The 15- and 30-minute cases use the whole minute value. Each band is
                        ' centred on its target, so minute 22 goes to :15 and minute 23 goes to
                        ' :30.
                        Select Case i_Minutes
                            Case 0 To 7
                                i_Minutes = 0
                                s_Time = Format(i_Hours, "00") & ":" & Format(i_Minutes, "00")
                            Case 8 To 22
                                i_Minutes = 15
                                s_Time = Format(i_Hours, "00") & ":" & Format(i_Minutes, "00")
                            Case 23 To 37
                                i_Minutes = 30
                                s_Time = Format(i_Hours, "00") & ":" & Format(i_Minutes, "00")
                            Case 38 To 52
                                i_Minutes = 45
                                s_Time = Format(i_Hours, "00") & ":" & Format(i_Minutes, "00")
                            Case 53 To 59
                                Select Case i_Hours
                                    Case 0 To 22
                                        i_Hours = i_Hours + 1
                                        i_Minutes = 0
                                        s_Time = Format(i_Hours, "00") & ":" & Format(i_Minutes, "00")
                                    Case 23
                                        s_Time = "24:00"
                                End Select
                        End Select

                    Case 30
                        ' Minutes 45 and above move to the next hour, or to "24:00" from hour 23.
                        ' Example: "14:44" gives "14:30" and "14:45" gives "15:00".
                        Select Case i_Minutes
                            Case 0 To 14
                                i_Minutes = 0
                                s_Time = Format(i_Hours, "00") & ":" & Format(i_Minutes, "00")
                            Case 15 To 44
                                i_Minutes = 30
                                s_Time = Format(i_Hours, "00") & ":" & Format(i_Minutes, "00")
                            Case 45 To 60
                                Select Case i_Hours
                                    Case 0 To 22
                                        i_Hours = i_Hours + 1
                                        i_Minutes = 0
                                        s_Time = Format(i_Hours, "00") & ":" & Format(i_Minutes, "00")
                                    Case 23
                                        s_Time = "24:00"
                                End Select
                        End Select
                End Select

            Case "-"
                Select Case s_RoundTo
                    Case 5

                    Case 10

                    Case 15


                End Select
        End Select
        RoundTime = s_Time

    End Function


    Function RoundTime15(ByVal s_Timehhmm As String) As String
        Dim sHour As String
        Dim sMin As Double
        Dim sRound As String
        '
        ' Round in 15 min increments
        sRound = Left(Format((TimeToMinutes(s_Timehhmm) / 60), "0.00"), 5)
        sHour = Format(Left(sRound, 2), "00")
        sMin = Val(Right(sRound, 2))

        ' The bands are in hundredths of an hour: 0-12 is up to about 7 minutes and goes to :00,
        ' 13-37 goes to :15, 38-62 goes to :30, 63-87 goes to :45, and 88-99 goes to the next
        ' hour. So "10:20" (33) gives "10:15".
        Select Case sMin
            Case 0 To 12
                sRound = sHour & ":00"
            Case 13 To 37
                sRound = sHour & ":15"
            Case 38 To 62
                sRound = sHour & ":30"
            Case 63 To 87
                sRound = sHour & ":45"
            Case 88 To 99
                ' Carrying to the next hour is done only while the fractional hour is below 23.
                ' For "10:55" (10.92) the hour text becomes 11 & ":00", which is not re-padded, so
                ' single-digit results come out as "9:00". For "23:55" (23.92) the result stays
                ' "23:00".
                If Val(sRound) < 23 Then
                    sRound = (Val(sHour) + 1) & ":00"
                Else
                    sRound = sHour & ":00"
                End If
        End Select

        RoundTime15 = sRound

    End Function

    Function TimeToMinutes(ByVal s_Time As String) As String
        '-----------------------------------------------------------------------------------------------------
        '   FUNCTION:   TimeToMinutes()
        '
        '   DESCRIPTION:        Convert time to minutes.
        '
        '   PARAMETERS:     s_Time        - (I) Time
        '
        '   RETURNS:            TimeToMinutes - String (Minutes)
        '
        '-----------------------------------------------------------------------------------------------------
        Dim s_HoursHH As Integer
        Dim s_MinutesMM As Integer

        ' Val stops at the first non-digit, so a one-digit hour such as "8:30" still gives 8 from
        ' "8:". The result is 8*60 + 30 = 510, returned as a String because of the declared return
        ' type.
        s_HoursHH = Val(Left(s_Time, 2))              ' Hours (first two characters)
        s_MinutesMM = Val(Right(s_Time, 2))           ' Minutes (last two characters)
        TimeToMinutes = s_MinutesMM + (s_HoursHH * 60)
    End Function

    Function TimeToDecimal(ByVal s_Time As Object) As String
        Dim s_HoursHH As Integer
        Dim s_MinutesMM As String

        s_Time = Format(s_Time, "hh:mm")
        ' Converting to Integer drops the leading zero, so the hours for "08:30" become 8.
        s_HoursHH = Trim(Str(CInt(Val(Left(s_Time, 2)))))        ' Hours (first two characters)
        ' The minutes become a fraction of an hour. Str omits the leading zero of fractions below
        ' 1, so 30 minutes gives ".5", which can be appended directly after the hours.
        s_MinutesMM = Trim(Str(Val((Right(s_Time, 2) / 60))))     ' Minutes (last two characters)

        ' A zero fraction is written as "0" after an explicit dot. "08:00" gives "8.0", "08:30"
        ' gives "8.5", and "08:20" gives 8 followed by many digits of .3333.
        If s_MinutesMM = 0 Then
            TimeToDecimal = s_HoursHH & "." & s_MinutesMM
        Else
            TimeToDecimal = s_HoursHH & s_MinutesMM
        End If

    End Function

    Function CalculateEndTime(ByVal StartTime As String, ByVal DurationInMinutes As Double, Optional s_Format As String = "") As String
        '
        ' Check start time is valid. If so, complete the date & add duration. Convert back to time. 
        ' Format as secified.
        '
        Dim EndDateTime As Date
        ' Invalid input returns an empty string instead of throwing. A valid time is joined to a
        ' fixed date so that CDate yields a full Date that DateAdd can shift by minutes.
        If IsDate(StartTime) = True Then
            StartTime = "01/01/1900 " & StartTime
            If s_Format <> "" Then
                EndDateTime = DateAdd(DateInterval.Minute, DurationInMinutes, CDate(StartTime))
            Else
                EndDateTime = DateAdd(DateInterval.Minute, DurationInMinutes, CDate(StartTime))
            End If
            ' Only the time of day is kept, so durations that cross midnight wrap around. The
            ' result is in TimeSpan text form with seconds, for example "08:00" plus 90 gives
            ' "09:30:00".
            CalculateEndTime = EndDateTime.TimeOfDay.ToString
            ' An end of exactly midnight is reported as "24:00", without seconds, so that a shift
            ' ending at midnight sorts after its start. For example, "22:00" plus 120 gives
            ' "24:00".
            If CalculateEndTime = "00:00:00" Then
                CalculateEndTime = "24:00"
            End If
        Else
            CalculateEndTime = ""
        End If

    End Function

    ''' <summary>
    ''' Unlike CalculateEndTime, there is no validity check: Convert.ToDateTime throws on text it
    ''' cannot parse. Also, midnight is returned as "00:00:00" instead of being mapped to "24:00".
    ''' </summary>
    Function Calculate_EndTime_with_Duration(ByVal Start_time As String, ByVal dur As Double) As String
        Dim Stime As DateTime = Convert.ToDateTime(Start_time)
        Stime = DateAdd(DateInterval.Minute, dur, Stime)
        Return Convert.ToString(Stime.TimeOfDay)
    End Function


    ''' <summary>
    ''' Blank or whitespace-only text becomes Nothing, and anything else is returned trimmed. VB's
    ''' Trim treats Nothing as an empty string, so a Nothing input also returns Nothing.
    ''' </summary>
    Function StrToNull(ByVal vsString As String) As Object
        '-----------------------------------------------------------------------------------------------------
        '   FUNCTION:   StrToNull()
        '
        '   DESCRIPTION:    Convert a string into Null value for database commands
        '
        '   PARAMETERS:     vsString            - (I) String to convert
        '
        '   RETURNS:            StrToNull           - (O) Null value or Original String
        '
        '-----------------------------------------------------------------------------------------------------

        If Trim(vsString) = "" Then
            StrToNull = Nothing
        Else
            StrToNull = Trim(vsString)
        End If

    End Function

    Function NullToStr(ByVal vvVariant As Object, Optional ByVal vbNoTrim As Boolean = False, Optional ByVal vbUcase As Boolean = False, Optional ByVal vlPos As Long = 0, Optional ByVal s_Default As String = "") As String
        '-----------------------------------------------------------------------------------------------------
        '   FUNCTION:   NullToStr()
        '
        '   DESCRIPTION:    Convert a null value to a string
        '
        '   PARAMETERS:     vvVariant           - (I) Expression to convert to text
        '                        vbNoTrim                - (I) (optional) True -don't trim output
        '                        vbUcase                 - (I) (optional) True-convert Uppercase output
        '                        vlPos                       - (I) (optional) If set, specifies the position in vvVariant to begin conversion
        '
        '   RETURNS:            NullToStr            - (O) output string
        '
        '-----------------------------------------------------------------------------------------------------
        If IsNothing(vvVariant) = True Or IsDBNull(vvVariant) = True Then
            If s_Default <> "" Then
                NullToStr = s_Default
            Else
                NullToStr = ""
            End If
        Else
            If vbNoTrim = True Then
                If vbUcase = True Then
                    NullToStr = UCase(vvVariant)
                Else
                    NullToStr = vvVariant
                End If
            Else
                If vbUcase = True Then
                    NullToStr = Trim(UCase(vvVariant))
                Else
                    NullToStr = Trim(vvVariant)
                End If
            End If

            ' vlPos keeps the leftmost vlPos characters after trimming and upper-casing. For
            ' example, "  abc  " with vbUcase and vlPos 2 gives "AB".
            If vlPos > 0 Then
                NullToStr = Left(NullToStr, vlPos)
            End If

        End If


        ' A value that is present but becomes empty after trimming, such as "   ", also falls back
        ' to s_Default.
        If NullToStr = "" And s_Default <> "" Then
            NullToStr = s_Default
        End If


    End Function

    Function NullToCurrency(ByVal vvVariant As Object) As String
        Dim s_Val As String
        ' DBNull or an empty string is treated as zero before the text is passed through Format
        ' with the two-decimal pattern.
        If IsDBNull(vvVariant) = True Or vvVariant = ("") Then
            s_Val = "0"
        Else
            s_Val = vvVariant
        End If
        s_Val = Format(s_Val, "0.00")
        NullToCurrency = s_Val
    End Function


    Function GetBlocks(ByVal StrTime As String) As Integer
        'Gets number of 5 min blocks from midnight (00:00)
        Dim ar() As String
        ' The input needs a colon. Without one, ar(1) does not exist and an exception is thrown.
        ar = Split(StrTime, ":")
        Dim hr As Integer = Val(ar(0))
        Dim min As Integer = Val(ar(1))
        Dim RndedHrs As Integer = hr * 12
        ' Assigning the Double quotient to an Integer rounds to the nearest block. Minutes divided
        ' by 5 never end in exactly .5, so the result is always the nearest block: "08:37" gives
        ' 96 + 7 = 103, and "08:38" gives 96 + 8 = 104.
        Dim RndedMin As Integer = min / 5
        Return RndedHrs + RndedMin
    End Function

    Function EndOfMonth(Optional TheDate As String = "") As Date
        Dim dtDate As Date
        ' An empty argument means the current month. Text that is not a date is rejected through
        ' Err.Raise, so the Return after it is never reached.
        If TheDate = "" Then
            dtDate = Now
        Else
            If IsDate(TheDate) = True Then
                dtDate = TheDate
            Else
                Err.Raise(20000, , "Date required")
                Return Nothing
            End If
        End If
        ' DateSerial with month + 1 rolls month 13 into January of the next year. One day before
        ' that first of the month is the last day of the month, including the 29th in a leap-year
        ' February.
        dtDate = DateAdd("d", -1, DateSerial(Year(dtDate), Month(dtDate) + 1, 1))

        ' Rebuilding the date as day/month/year text and passing it through CDate drops any time
        ' of day taken from Now. That parse follows the current culture's date order.
        EndOfMonth = CDate(CStr(dtDate.Day) & "/" & CStr(dtDate.Month) & "/" & CStr(dtDate.Year))
    End Function

    Function StartOfMonth(Optional TheDate As String = "") As Date
        Dim dtDate As Date
        If TheDate = "" Then
            dtDate = Now
        Else
            If IsDate(TheDate) = True Then
                dtDate = TheDate
            Else
                Err.Raise(20000, , "Date required")
                Return Nothing
            End If
        End If

        ' Builds the first day of the month from day/month/year text. As in EndOfMonth, CDate
        ' interprets it using the current culture, and the time of day is dropped.
        StartOfMonth = CDate("01/" & CStr(dtDate.Month) & "/" & CStr(dtDate.Year))
    End Function

    Function MinutesToTime(ByVal i_Minutes As Long, Optional ByVal s_Format As String = "00:00") As String
        '-----------------------------------------------------------------------------------------------------
        '   FUNCTION:   MinutesToTime()
        '
        '   DESCRIPTION:        Convert minutes to time.
        '
        '   PARAMETERS:     i_Minutes     - (I) Minutes
        '
        '   RETURNS:            MinutesToTime - String (Returns H:MM Format)
        '
        '-----------------------------------------------------------------------------------------------------
        Dim i_Hours As Long
        Dim s_Minutes As String

        ' Splits a minute count into whole hours and two-digit minutes, for example 510 gives
        ' "8:30" before any formatting is applied.
        i_Hours = Int(i_Minutes / 60)
        s_Minutes = Format(i_Minutes - (Val(i_Hours) * 60), "00")
        If s_Format <> "" Then
            MinutesToTime = Format(CStr(i_Hours) & ":" & s_Minutes, s_Format)
        Else
            ' An empty s_Format selects a 12-hour layout with a meridiem marker. A result of
            ' "24:00" is replaced with the "12:00 mn" label.
            MinutesToTime = Format(CStr(i_Hours) & ":" & s_Minutes, "hh:mm am/pm")
            If MinutesToTime = "24:00" Then
                MinutesToTime = "12:00 mn"
            End If
        End If
    End Function

    Function set_Leading_Zeros(ByVal total_Length As Integer, ByVal value As String) As String
        '-----------------------------------------------------------------------------
        'Sets the leading zero of a given string to the given length/size
        'Returns the leading zero string
        '-----------------------------------------------------------------------------

        If total_Length = Len(value) Then
            Return value
        End If

        Dim leading_zero_Str As String = ""

        ' Adds total_Length - Len(value) zeros, for example (5, "42") runs x = 2 to 4 and gives
        ' "00042". A value longer than the target skips the loop and comes back unchanged, not
        ' truncated.
        For x = Len(value) To total_Length - 1

            leading_zero_Str += "0"
        Next

        Return leading_zero_Str + value

    End Function

    ''' <summary>
    ''' Builds a year/month/day string with slashes, a four-digit year and two-digit month and day,
    ''' from the numeric parts. The layout therefore does not depend on the server's culture
    ''' settings.
    ''' </summary>
    Public Function GetSqlDate(ByVal dat As DateTime) As String
        Dim sqldat As String

        'year format
        sqldat = Format(dat.Date.Year, "0000")
        sqldat = sqldat & "/"

        'month format
        sqldat = sqldat & Format(dat.Date.Month, "00")
        sqldat = sqldat & "/"

        'day format
        sqldat = sqldat & Format(dat.Date.Day, "00")

        Return sqldat

    End Function

    ''' <summary>
    ''' The date part matches GetSqlDate.
    ''' </summary>
    Public Function GetSqlDate_Time(ByVal dat As DateTime) As String
        Dim sqldat As String

        'year format
        sqldat = Format(dat.Date.Year, "0000")
        sqldat = sqldat & "/"

        'month format
        sqldat = sqldat & Format(dat.Date.Month, "00")
        sqldat = sqldat & "/"

        'day format
        sqldat = sqldat & Format(dat.Date.Day, "00")
        ' The time part goes through TimeValue and is then turned into text by concatenation. Its
        ' layout therefore follows the current culture's time format rather than a fixed pattern.
        sqldat = sqldat & " " & TimeValue(dat.TimeOfDay.ToString)
        Return sqldat

    End Function

    ''' <summary>
    ''' Needs HttpContext.Current, so it works only during a web request. MapPath with a relative
    ''' name resolves against the folder of the page being served, so logs from pages in different
    ''' folders land in different files. Each entry is a separator line followed by the timestamped
    ''' details.
    ''' </summary>
    Public Function Error_Log(ByVal App_Name As String, ByVal Module_Name As String, ByVal Function_Name As String, ByVal Error_Desc As String) As Boolean
        Try
            Dim sep As String = "===================================================================================================================================================================================================="

            Dim data As String = vbNewLine & "Date Time :" & Now & vbNewLine &
            "Application Name : " & App_Name & vbNewLine &
            "Module Name:" & Module_Name & vbNewLine &
            "Function Name : " & Function_Name & vbNewLine &
            "Error Desc : " & Error_Desc
            Dim sw As StreamWriter
            ' If the file exists, the entry is appended; otherwise the file is created. In both
            ' cases the writer is closed at the end, which flushes the text to disk.
            If File.Exists(Current.Server.MapPath("Traccs_Error_Log.txt")) Then
                sw = File.AppendText(Current.Server.MapPath("Traccs_Error_Log.txt"))
                sw.WriteLine(sep)
                sw.WriteLine(data)
            Else
                sw = File.CreateText(Current.Server.MapPath("Traccs_Error_Log.txt"))
                sw.WriteLine(sep)
                sw.WriteLine(data)
            End If

            sw.Close()
        Catch ex As Exception
            ' Logging failures are re-thrown, so a caller that logs from its own Catch block
            ' receives this exception instead of its original error.
            Throw ex
        End Try
        ' The return value is always True when the method returns. Failures arrive as exceptions,
        ' not as False.
        Return True
    End Function

    Function SQLSafe(ByVal sValue As String) As String
        ' Each apostrophe is doubled so the value can sit inside a single-quoted SQL literal, for
        ' example O'Brien becomes O''Brien. Double quotes are replaced by two apostrophes.
        SQLSafe = Replace(sValue, "'", "''")
        SQLSafe = Replace(SQLSafe, """", "''")
        ' The final pass through NullToStr trims the result and turns a missing value into an
        ' empty string.
        SQLSafe = NullToStr(SQLSafe)
    End Function

    Function GetMasterDates(ByRef s_Cycle As String,
                            ByRef s_PayStart As String,
                            ByRef s_PayPeriod As String,
                            ByRef s_StartDate As String,
                            ByRef s_EndDate As String,
                            ByRef s_Status As String) As Boolean
        ' Returns the start / end dates for given cycle / pay start day / pay period length combination.
        '
        Dim sDay As String = ""
        Dim sEndDay As String = ""

        ' Maps the weekday name to a two-digit day number from "01" for Monday to "07" for Sunday.
        ' An unrecognised name leaves sDay empty, which Val reads as 0.
        Select Case s_PayStart
            Case "Monday"
                sDay = "01"
            Case "Tuesday"
                sDay = "02"
            Case "Wednesday"
                sDay = "03"
            Case "Thursday"
                sDay = "04"
            Case "Friday"
                sDay = "05"
            Case "Saturday"
                sDay = "06"
            Case "Sunday"
                sDay = "07"
        End Select
        ' The end day is the start day plus the period length minus one, padded to two digits. For
        ' example, Wednesday with a period of 14 gives start day "03" and end day 3 + 14 - 1 =
        ' "16".
        sEndDay = Format((Val(sDay) + Val(s_PayPeriod) - 1), "00")
        ' The cycle name chooses a fixed year/month prefix, and the day numbers are appended to
        ' give year/month/day strings in the ByRef outputs. An unmatched cycle leaves both outputs
        ' as they were, and the function still returns True.
        Select Case s_Cycle
            Case "CYCLE 1"
                s_StartDate = "1900/01/" & sDay
                s_EndDate = "1900/01/" & sEndDay
            Case "CYCLE 2"
                s_StartDate = "1900/10/" & sDay
                s_EndDate = "1900/10/" & sEndDay
            Case "CYCLE 3"
                s_StartDate = "1901/04/" & sDay
                s_EndDate = "1901/04/" & sEndDay
            Case "CYCLE 4"
                s_StartDate = "1901/07/" & sDay
                s_EndDate = "1901/07/" & sEndDay
            Case "CYCLE 5"
                s_StartDate = "1902/09/" & sDay
                s_EndDate = "1902/09/" & sEndDay
            Case "CYCLE 6"
                s_StartDate = "1902/12/" & sDay
                s_EndDate = "1902/12/" & sEndDay
            Case "CYCLE 7"
                s_StartDate = "1903/06/" & sDay
                s_EndDate = "1903/06/" & sEndDay
            Case "CYCLE 8"
                s_StartDate = "1904/02/" & sDay
                s_EndDate = "1904/02/" & sEndDay
            Case "CYCLE 9"
                s_StartDate = "1904/08/" & sDay
                s_EndDate = "1904/08/" & sEndDay
            Case "CYCLE 10"
                s_StartDate = "1905/05/" & sDay
                s_EndDate = "1905/05/" & sEndDay
        End Select
        Return True

    End Function

    Function EstablishState(ByVal s_Postcode As String) As String
        Try
            EstablishState = ""
            ' The first character of the postcode picks the state. Only a leading "2" needs a
            ' second check: "26" prefixes give ACT, and other "2" prefixes give NSW.
            Select Case Mid(s_Postcode, 1, 1)
                Case 0      'NT
                    EstablishState = "NT"
                Case 2      'NSW & ACT
                    If Left(s_Postcode, 2) = "26" Then
                        EstablishState = "ACT"
                    Else
                        EstablishState = "NSW"
                    End If
                Case 3      'VIC
                    EstablishState = "VIC"
                Case 4      'QLD
                    EstablishState = "QLD"
                Case 5      'SA
                    EstablishState = "SA"
                Case 6      'WA
                    EstablishState = "WA"
                Case 7      'TAS
                    EstablishState = "TAS"
                ' Leading digits that are not listed, such as 1, 8 or 9, return an empty string
                ' rather than Nothing.
                Case Else   'Unknown state
                    EstablishState = ""
            End Select
            Return EstablishState
        Catch ex As Exception
            ' If an exception occurs, it is logged and the function returns Nothing, so callers
            ' must handle both "" and Nothing.
            Error_Log("Main Menu", "General_Setting", "EstablishState", ex.ToString)
            Return Nothing
        End Try

    End Function

    Function Capitalisation(ByVal sString As String) As String
        Dim s As String


        ' Starts with proper case, then repairs common surname patterns. InStr finds only the
        ' first occurrence of each pattern, so only that one is adjusted.
        s = StrConv(sString, vbProperCase)
        ' Capitalises the letter after "Mc": "mcdonald" becomes "Mcdonald" after proper case and
        ' then "McDonald".
        If InStr(s, "Mc") > 0 Then
            Mid(s, InStr(s, "Mc") + 2, 1) = UCase(Mid(s, InStr(s, "Mc") + 2, 1))
        End If

        ' Proper case leaves the letter after an apostrophe in lower case, so "o'brien" becomes
        ' "O'brien" and then "O'Brien".
        If InStr(s, "O'") > 0 Then
            Mid(s, InStr(s, "O'") + 2, 1) = UCase(Mid(s, InStr(s, "O'") + 2, 1))
        End If
        If InStr(s, "D'") > 0 Then
            Mid(s, InStr(s, "D'") + 2, 1) = UCase(Mid(s, InStr(s, "D'") + 2, 1))
        End If
        ' Capitalises the letter after the first hyphen, so "smith-jones" becomes "Smith-Jones".
        If InStr(s, "-") > 0 Then
            Mid(s, InStr(s, "-") + 1, 1) = UCase(Mid(s, InStr(s, "-") + 1, 1))
        End If
        ' Lowercases the first "Van ", "Den " and "De " particles, matched with their trailing
        ' space. The "De " check runs after the "Den " check, but it cannot match inside "Den "
        ' because of the space.
        If InStr(s, "Van ") > 0 Then
            Mid(s, InStr(s, "Van "), 4) = "van "
        End If
        If InStr(s, "Den ") > 0 Then
            Mid(s, InStr(s, "Den "), 4) = "den "
        End If
        If InStr(s, "De ") > 0 Then
            Mid(s, InStr(s, "De "), 3) = "de "
        End If

        Return s
    End Function
End Class
