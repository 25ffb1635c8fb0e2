Namespace Utilities
''' <summary>
''' Shared checks and helpers for the Management classes and the pages: input validation,
''' employee-code splitting, and filling the date and time drop-down lists.
''' </summary>
Public Class CommonFunctions

    ''' <summary>
    ''' True when the text is a number (decimals allowed), False for blank text.
    ''' </summary>
    Public Shared Function ValidateNumeric(ByVal Value As String) As Boolean
        If Trim(Value) = "" Then Return False
        Return IsNumeric(Value)
    End Function

    ''' <summary>
    ''' True when the text holds digits only, False for blank text.
    ''' </summary>
    Public Shared Function ValidateInteger(ByVal Value As String) As Boolean
        If Trim(Value) = "" Then Return False
        For Each ch As Char In Trim(Value)
            If Not Char.IsDigit(ch) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' True when the text is a valid date or date and time, such as "2024-02-29 10:05".
    ''' </summary>
    Public Shared Function ValidateTime(ByVal Value As String) As Boolean
        Return IsDate(Value)
    End Function

    ''' <summary>
    ''' True when the text holds any of the characters the pages refuse: [ ] ' ! @ % #
    ''' </summary>
    Public Shared Function CheckSpecialCharacters(ByVal Value As String) As Boolean
        If Value Is Nothing Then Return False
        Return Value.IndexOfAny(New Char() {"["c, "]"c, "'"c, "!"c, "@"c, "%"c, "#"c}) >= 0
    End Function

    Public Shared Function IsValidEMailAddress(ByVal Value As String) As Boolean
        If Value Is Nothing Then Return False
        Return System.Text.RegularExpressions.Regex.IsMatch(Value, "^[\w\.\-]+@[\w\-]+(\.[\w\-]+)+$")
    End Function

    ''' <summary>
    ''' True for a dotted IPv4 address: four parts, each 0-255.
    ''' </summary>
    Public Shared Function IsValidIPAddress(ByVal Value As String) As Boolean
        If Value Is Nothing Then Return False
        Dim Parts() As String = Trim(Value).Split("."c)
        If Parts.Length <> 4 Then Return False
        For Each Part As String In Parts
            If Not ValidateInteger(Part) OrElse Part.Length > 3 OrElse CInt(Part) > 255 Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Pads the value with leading zeros to the given length: PrefixZero(7, 3) gives "007".
    ''' </summary>
    Public Shared Function PrefixZero(ByVal Value As Object, ByVal Length As Integer) As String
        Return CStr(Value).PadLeft(Length, "0"c)
    End Function

    ''' <summary>
    ''' Which occurrence of its weekday in the month the date is: "1st" to "5th", as the
    ''' category's WhichSaturday setting names them.
    ''' </summary>
    Public Shared Function CalculateWeekNumber(ByVal AttendanceDate As Date) As String
        Select Case (AttendanceDate.Day - 1) \ 7 + 1
            Case 1
                Return "1st"
            Case 2
                Return "2nd"
            Case 3
                Return "3rd"
            Case 4
                Return "4th"
            Case Else
                Return "5th"
        End Select
    End Function

    ''' <summary>
    ''' Splits an employee code into its text and its trailing number: "EMP012" gives "EMP" and
    ''' "012". A code without trailing digits gives NumericCode "0".
    ''' </summary>
    Public Shared Sub BreakStringIntoStringandNumber(ByVal EmployeeCode As String, ByRef StringCode As String, ByRef NumericCode As String)
        Dim Code As String = Trim(EmployeeCode)
        Dim SplitAt As Integer = Code.Length
        While SplitAt > 0 AndAlso Char.IsDigit(Code.Chars(SplitAt - 1))
            SplitAt = SplitAt - 1
        End While
        StringCode = Code.Substring(0, SplitAt)
        NumericCode = Code.Substring(SplitAt)
        If NumericCode = "" Then NumericCode = "0"
    End Sub

    ''' <summary>
    ''' Fills the year, month and day lists with two-digit values ("01"), years from 2000 to
    ''' next year.
    ''' </summary>
    Public Shared Sub LoadCalender(ByVal drpYear As System.Web.UI.HtmlControls.HtmlSelect, ByVal drpMonth As System.Web.UI.HtmlControls.HtmlSelect, ByVal drpDay As System.Web.UI.HtmlControls.HtmlSelect)
        drpYear.Items.Clear()
        For Year As Integer = 2000 To Now.Year + 1
            drpYear.Items.Add(CStr(Year))
        Next
        drpMonth.Items.Clear()
        For Month As Integer = 1 To 12
            drpMonth.Items.Add(PrefixZero(Month, 2))
        Next
        drpDay.Items.Clear()
        For Day As Integer = 1 To 31
            drpDay.Items.Add(PrefixZero(Day, 2))
        Next
    End Sub

    ''' <summary>
    ''' Fills the hour list with "00"-"23" and the minute list with "00"-"59".
    ''' </summary>
    Public Shared Sub LoadTime(ByVal drpHour As System.Web.UI.WebControls.DropDownList, ByVal drpMinute As System.Web.UI.WebControls.DropDownList)
        drpHour.Items.Clear()
        For Hour As Integer = 0 To 23
            drpHour.Items.Add(PrefixZero(Hour, 2))
        Next
        drpMinute.Items.Clear()
        For Minute As Integer = 0 To 59
            drpMinute.Items.Add(PrefixZero(Minute, 2))
        Next
    End Sub

End Class
End Namespace
