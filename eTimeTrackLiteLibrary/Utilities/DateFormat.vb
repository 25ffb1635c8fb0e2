Namespace Utilities

Public Class DateFormat
    ''' <summary>
    ''' Builds "yyyy-MM-dd", or "yyyy-MM-ddTHH:mm:ss" when IncludeTime is True, by padding each part
    ''' by hand. For example, 5 March 2021 09:07:03 with time gives "2021-03-05T09:07:03".
    ''' </summary>
    Public Function ConverDateToString(ByVal varDate As Date, ByVal IncludeTime As Boolean) As String
        Dim varReturn As String = ""
        ' Year 1 is the year of an unset Date, and it is written as 1900 while the month and day
        ' are kept, so a default Date gives "1900-01-01". Other years are not padded, so year 999
        ' gives "999".
        If varDate.Year = 1 Then
            varReturn = "1900"
        Else
            varReturn = varDate.Year
        End If

        ' Checking the length of the text pads only single-digit parts: month 3 becomes "-03" and
        ' month 11 stays "-11". The day, hour, minute and second below follow the same rule.
        If varDate.Month.ToString.Length = 1 Then
            varReturn = varReturn & "-0" & varDate.Month
        Else
            varReturn = varReturn & "-" & varDate.Month
        End If

        If varDate.Day.ToString.Length = 1 Then
            varReturn = varReturn & "-0" & varDate.Day
        Else
            varReturn = varReturn & "-" & varDate.Day
        End If

        If IncludeTime = True Then
            varReturn = varReturn + "T"
            ' Hour is the 24-hour value from 0 to 23, so 3 PM gives "15".
            If varDate.Hour.ToString.Length = 1 Then
                varReturn = varReturn & "0" & varDate.Hour
            Else
                varReturn = varReturn & varDate.Hour
            End If
            varReturn = varReturn + ":"

            If varDate.Minute.ToString.Length = 1 Then
                varReturn = varReturn & "0" & varDate.Minute
            Else
                varReturn = varReturn & varDate.Minute
            End If
            varReturn = varReturn + ":"

            If varDate.Second.ToString.Length = 1 Then
                varReturn = varReturn & "0" & varDate.Second
            Else
                varReturn = varReturn & varDate.Second
            End If
        End If
        Return varReturn
    End Function
    ''' <summary>
    ''' The twelve abbreviations are appended rather than replacing the list, so calling this twice
    ''' on the same box lists each month twice. The current month is then selected through
    ''' GetMonthName.
    ''' </summary>
    Sub LoadMonths(ByRef drpMonth As System.Windows.Forms.ComboBox)
        drpMonth.Items.Add("Jan")
        drpMonth.Items.Add("Feb")
        drpMonth.Items.Add("Mar")
        drpMonth.Items.Add("Apr")
        drpMonth.Items.Add("May")
        drpMonth.Items.Add("Jun")
        drpMonth.Items.Add("Jul")
        drpMonth.Items.Add("Aug")
        drpMonth.Items.Add("Sep")
        drpMonth.Items.Add("Oct")
        drpMonth.Items.Add("Nov")
        drpMonth.Items.Add("Dec")

        drpMonth.SelectedItem = GetMonthName(Now.Month)
    End Sub

    ''' <summary>
    ''' Reverses GetMonthName. Any string that is not one of the twelve abbreviations leaves
    ''' varReturn at its default and returns 0.
    ''' </summary>
    Public Function GetMonthIndex(ByVal Month As String) As Integer
        Dim varReturn As Integer
        If Month = "Jan" Then
            varReturn = 1
        ElseIf Month = "Feb" Then
            varReturn = 2
        ElseIf Month = "Mar" Then
            varReturn = 3
        ElseIf Month = "Apr" Then
            varReturn = 4
        ElseIf Month = "May" Then
            varReturn = 5
        ElseIf Month = "Jun" Then
            varReturn = 6
        ElseIf Month = "Jul" Then
            varReturn = 7
        ElseIf Month = "Aug" Then
            varReturn = 8
        ElseIf Month = "Sep" Then
            varReturn = 9
        ElseIf Month = "Oct" Then
            varReturn = 10
        ElseIf Month = "Nov" Then
            varReturn = 11
        ElseIf Month = "Dec" Then
            varReturn = 12
        End If

        Return varReturn
    End Function
    ''' <summary>
    ''' Any index outside 1 to 12 returns "".
    ''' </summary>
    Function GetMonthName(ByVal MonthIndex As Integer) As String

        Dim varReturn As String = ""

        If MonthIndex = 1 Then
            varReturn = "Jan"
        ElseIf MonthIndex = 2 Then
            varReturn = "Feb"
        ElseIf MonthIndex = 3 Then
            varReturn = "Mar"
        ElseIf MonthIndex = 4 Then
            varReturn = "Apr"
        ElseIf MonthIndex = 5 Then
            varReturn = "May"
        ElseIf MonthIndex = 6 Then
            varReturn = "Jun"
        ElseIf MonthIndex = 7 Then
            varReturn = "Jul"
        ElseIf MonthIndex = 8 Then
            varReturn = "Aug"
        ElseIf MonthIndex = 9 Then
            varReturn = "Sep"
        ElseIf MonthIndex = 10 Then
            varReturn = "Oct"
        ElseIf MonthIndex = 11 Then
            varReturn = "Nov"
        ElseIf MonthIndex = 12 Then
            varReturn = "Dec"
        End If

        Return varReturn
    End Function

    ''' <summary>
    ''' Turns a count of minutes into hours and minutes. For example, 135 gives 135 \ 60 = 2 and 135
    ''' - 120 = 15, so the result is "2:15". Below 60 the hour part is a fixed "00" (5 gives
    ''' "00:05", 45 gives "00:45"), but from 60 upward it is unpadded (65 gives "1:05").
    ''' </summary>
    Function ConvertMinuteToProperFormat(ByVal minute As Integer) As String
        Dim varRetunr As String

        If minute >= 60 Then
            varRetunr = minute \ 60 & ":" & Format(minute - minute \ 60 * 60, "00")
        ElseIf minute < 10 Then
            varRetunr = "00" & ":" & "0" & minute.ToString
        Else
            varRetunr = "00" & ":" & minute.ToString
        End If
        Return varRetunr
    End Function

End Class
End Namespace
