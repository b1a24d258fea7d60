Imports System

Namespace Web.UI.Ftp

    '// 
    '// This utility class provides a way to convert date and time
    '// text received from the FTP server into a DateTime structure.
    '//
    Class DateHelper


        '// A list of the months for sorting purposes
        Private Shared ReadOnly months() As String = New String() {"JAN", "FEB", "MAR", _
            "APR", "MAY", "JUN", "JUL", "AUG", "SEP", "OCT", "NOV", "DEC"}


        '// Converts a two or four digit year into the full four digit year.
        Private Shared Function ConvertToFourDigitYear(ByVal year As Integer) As Integer
            ' Values of 100 or more pass through unchanged. 51 to 99 map to the 1900s and 0 to 50
            ' to the 2000s, so 98 becomes 1998 and 04 becomes 2004.
            If year >= 100 Then
                Return year
            Else
                If year > 50 Then
                    Return 1900 + year
                Else
                    Return 2000 + year
                End If
            End If
        End Function

        '// Converts a twelve hour clock hour to a twenty four hour clock hour based on AM or PM
        Private Shared Function ConvertToTwentyFourHour(ByVal hour As Integer, ByVal amPm As String) As Integer

            ' 12 AM becomes 0, 12 PM stays 12 and 3 PM becomes 15. With no suffix (Nothing) the
            ' hour is kept as given.
            Select Case amPm
                Case "AM"
                    If hour = 12 Then
                        Return 0
                    Else
                        Return hour
                    End If
                Case "PM"
                    If hour = 12 Then
                        Return hour
                    Else
                        Return hour + 12
                    End If
                Case Else
                    Return hour
            End Select

        End Function


        '// Returns true if the specified date is in a format like this: May 5 9:15.
        Private Shared Function IsDateFormat1(ByVal [date] As String) As Boolean
            ' Only the number of space-separated parts is checked. A dashed date such as
            ' 2004-07-31 yields one part and falls through to format 2.
            Dim parts() As String = [date].Split(" ")

            Return parts.Length = 2 OrElse parts.Length = 3

        End Function

        '// Returns true if the specified date is in a format like this: 2004-07-31
        Private Shared Function IsDateFormat2(ByVal [date] As String) As Boolean
            Dim parts() As String = [date].Split("-")

            Return parts.Length = 3

        End Function

        '// 
        '// Determines if the specified text is a month constant such as JAN or
        '// FEB.
        '//
        Public Shared Function IsMonth(ByVal text As String) As Boolean
            Dim index As Integer

            For index = 0 To months.Length - 1
                ' The text is upper-cased before comparing, so "may" and "May" both match. A
                ' Nothing argument throws.
                If text.ToUpper.Equals(months(index)) Then
                    Return True
                End If
            Next

            Return False

        End Function

        '//
        '// Retrives the index for the specified month string such as JAN or FEB.
        '//
        Public Shared Function MonthToIndex(ByVal month As String) As Integer
            Dim index As Integer

            For index = 0 To months.Length - 1
                ' The returned index is zero-based, so callers add one to get the calendar month:
                ' "FEB" gives 1, which is month 2.
                If month.ToUpper.Equals(months(index)) Then
                    Return index
                End If
            Next

            Dim message As String = "The month " & month & " is unrecognized."
            Ftp.Trace(message)

            Throw New FtpException(message)

        End Function

        '//
        '// Determines the format of the date string and calls the appropriate
        '// parsing method.
        '//
        Private Shared Sub ParseDate(ByVal [date] As String, ByRef year As Integer, _
            ByRef month As Integer, ByRef day As Integer)

            ' Format 1 is tested first, so text with two or three space-separated parts is never
            ' tried as a dashed date.
            If IsDateFormat1([date]) Then
                ParseDateFormat1([date], year, month, day)
            ElseIf IsDateFormat2([date]) Then
                ParseDateFormat2([date], year, month, day)
            Else
                Dim message As String = "The date format is unrecognized: " & [date]
                Ftp.Trace(message)
                Throw New FtpException(message)
            End If

        End Sub

        '// 
        '// Parses a date with the format of:
        '// 
        '// May 5 2004
        '// or
        '// May 5 9:15
        '//
        Private Shared Sub ParseDateFormat1(ByVal [date] As String, ByRef year As Integer, _
            ByRef month As Integer, ByRef day As Integer)

            Dim parts() As String = [date].Split(" ")

            If parts.Length < 2 OrElse parts.Length > 3 Then
                Dim message As String = "The date format is unrecognized: " & [date]
                Ftp.Trace(message)
                Throw New FtpException(message)
            End If

            '// Parse the month 
            month = MonthToIndex(parts(0)) + 1

            '// Parse the day
            Try
                ' Parse failures are traced and rethrown as FtpException, with the whole date text
                ' in the message.
                day = Integer.Parse(parts(1))
            Catch
                Dim message As String = "The day is not a number: " & [date]
                Ftp.Trace(message)
                Throw New FtpException(message)
            End Try

            '// Parse the year
            If parts.Length > 2 Then
                Try
                    year = ConvertToFourDigitYear(Integer.Parse(parts(2)))
                Catch
                    Dim message As String = "The year is not a number: " & [date]
                    Ftp.Trace(message)
                    Throw New FtpException(message)
                End Try
            Else
                ' With no year part the current year is assumed. ToDateTime later moves a result
                ' that lands in the future back by one year.
                year = DateTime.Now.Year

            End If

        End Sub

        '//
        '// Parses a date with the format of:
        '// 
        '// 2004-07-18
        '//
        Private Shared Sub ParseDateFormat2(ByVal [date] As String, ByRef year As Integer, _
            ByRef month As Integer, ByRef day As Integer)

            Dim parts() As String = [date].Split("-")

            If parts.Length <> 3 Then
                Dim message As String = "The date format is unrecognized: " & [date]
                Ftp.Trace(message)
                Throw New FtpException(message)
            End If

            '// Parse the month 
            Try
                ' The parts are read in month, day, year order, and each is trimmed before
                ' parsing.
                month = Integer.Parse(parts(0).Trim())
            Catch
                Dim message As String = "The month is not a number: " & [date]
                Ftp.Trace(message)
                Throw New FtpException(message)
            End Try

            '// Parse the day
            Try
                day = Integer.Parse(parts(1).Trim())
            Catch
                Dim message As String = "The day is not a number: " & [date]
                Ftp.Trace(message)
                Throw New FtpException(message)
            End Try

            '// Parse the year
            Try
                year = ConvertToFourDigitYear(Integer.Parse(parts(2).Trim()))
            Catch
                Dim message As String = "The year is not a number: " & [date]
                Ftp.Trace(message)
                Throw New FtpException(message)
            End Try

        End Sub

        '//
        '// Parses the specified time string.  The time should be in the format
        '// of 11:54 or you can add AM or PM to convert 12 hour time to 
        '// 24 military time.
        '//
        Private Shared Sub ParseTime(ByVal time As String, ByRef hour As Integer, _
            ByRef minute As Integer)

            ' An empty or missing time gives 00:00.
            If time Is Nothing OrElse time.Length = 0 Then
                hour = 0
                minute = 0
                Exit Sub
            End If

            Dim amPm As String = Nothing
            Dim basicTime As String = time

            '// Determine if the time is AM or PM and trip it off the
            '// time to prepare for the hour and minute specific parsing.
            If time.EndsWith("AM") OrElse time.EndsWith("am") Then
                ' Only all-upper or all-lower suffixes are recognized. "9:15pm" becomes "9:15"
                ' with PM, while "9:15 pm" keeps a trailing space that Integer.Parse tolerates.
                basicTime = time.Substring(0, time.Length - 2)
                amPm = "AM"
            ElseIf time.EndsWith("PM") OrElse time.EndsWith("pm") Then
                basicTime = time.Substring(0, time.Length - 2)
                amPm = "PM"
            End If

            Dim parts() As String = basicTime.Split(":")

            ' Exactly one colon is required, so a value with seconds such as 9:15:30 is rejected.
            If parts.Length <> 2 Then
                Dim message As String = "The time format is unrecognized: " & time
                Ftp.Trace(message)
                Throw New FtpException(message)
            End If

            '// Parse the hour 
            Try
                hour = ConvertToTwentyFourHour(Integer.Parse(parts(0)), amPm)
            Catch
                Dim message As String = "The hour is not a number: " & time
                Ftp.Trace(message)
                Throw New FtpException(message)
            End Try

            '// Parse the minute
            Try
                minute = Integer.Parse(parts(1))
            Catch
                Dim message As String = "The minute is not a number: " & time
                Ftp.Trace(message)
                Throw New FtpException(message)
            End Try

        End Sub

        '// 
        '// Converts a specified date (string) and time (string) to a DateTime
        '// structure.  This method is capable of parsing different formats that
        '// may be returned from FTP servers.
        '//
        Public Shared Function ToDateTime(ByVal [date] As String, ByVal time As String) As DateTime
            ' Out-of-range values such as month 13 or April 31 are rejected by the DateTime
            ' constructor, not by these parsers.
            Dim year, month, day, hour, minute As Integer

            '// Parse the date
            ParseDate([date], year, month, day)

            '// Parse the time
            ParseTime(time, hour, minute)

            '// Build the final date and return the converted listing back to the
            '// caller
            Dim modified As DateTime = New DateTime(year, month, day, hour, minute, 0)

            ' A date without a year that lands after the current moment is taken to be from the
            ' previous year. For example,
            ' "Dec 31" with "10:00" read in January becomes December 31 of last year. AddYears
            ' turns February 29 into February 28.
            If modified > DateTime.Now AndAlso IsDateFormat1([date]) AndAlso [date].Split(" ").Length = 2 Then
                Return modified.AddYears(-1)
            Else
                Return modified
            End If

        End Function

    End Class

End Namespace
