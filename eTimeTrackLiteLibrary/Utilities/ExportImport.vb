Imports System.IO
Imports System.Data
Imports System.Web.HttpUtility

Namespace Utilities

''' <summary>
''' Builds comma-separated text lines from DataTable rows for employee, personal and salary records,
''' and writes such lines to a file one call at a time.
''' </summary>
Public Class ExportImport

    ''' <summary>
    ''' Writes DisplayFormat as one line to FilePath, opening and closing the file on every call;
    ''' callers build a file by calling it once per line, passing a non-empty Command only on the
    ''' first call to start over.
    ''' </summary>
    Public Shared Sub ExportToExcel(ByVal DisplayFormat As String, ByVal FilePath As String, Optional ByVal Command As String = "")
        Dim varStrmOut As FileStream
        Dim varInc As Integer = 0
        Dim varFilename As Object
        varFilename = FilePath
        ' An empty Command means append: FileMode.Append creates the file if it is missing and
        ' keeps any existing content.
        If Command = "" Then
            varStrmOut = New FileStream(varFilename, FileMode.Append, FileAccess.Write)
        Else
            Try
                ' Truncate empties an existing file but throws when the file does not exist.
                varStrmOut = New FileStream(varFilename, FileMode.Truncate, FileAccess.Write)
            Catch varEx As Exception
                ' Falling back to Append creates the missing file, so the first call of a fresh
                ' export still succeeds and starts from an empty file.
                varStrmOut = New FileStream(varFilename, FileMode.Append, FileAccess.Write)
            End Try
        End If

        Dim varStmWriter As New StreamWriter(varStrmOut)
        ' Moves to the end of the stream before writing; after a truncate the end is position
        ' zero.
        varStmWriter.BaseStream.Seek(0, SeekOrigin.End)
        ' Both branches write the same text, so Command only decides how the file was opened
        ' above.
        If Command = "" Then
            varStmWriter.WriteLine(DisplayFormat)
        Else
            varStmWriter.WriteLine(DisplayFormat)
        End If
        ' Closing the writer flushes the line to disk and also closes the FileStream it wraps.
        varStmWriter.Close()
        varStrmOut.Close()
    End Sub

    ''' <summary>
    ''' Wraps a value in double quotes when it holds a comma, quote or line break, so it stays one
    ''' field in the line.
    ''' </summary>
    Private Shared Function QuoteField(ByVal value As String) As String
        If value.Contains(",") OrElse value.Contains("""") OrElse value.Contains(vbCr) OrElse value.Contains(vbLf) Then
            ' Inner quotes are doubled: He said "hi" becomes "He said ""hi""", and Pune, MH
            ' becomes "Pune, MH".
            Return """" & value.Replace("""", """""") & """"
        End If
        ' Values with none of those characters are returned unchanged, with no quotes added.
        Return value
    End Function

    ''' <summary>
    ''' Returns one line for row rowIndex built from the recognised employee columns; rowIndex must
    ''' be a valid row index, or Rows(rowIndex) throws.
    ''' </summary>
    Public Shared Function FormatEmployeeRecord(ByRef myDataTable As DataTable, ByVal rowIndex As Integer, ByVal DateFormat As String) As String
        Dim varDefault As String
        Dim varFormatedString As String
        Dim varInc As Integer

        varInc = 0
        varDefault = ""
        varFormatedString = ""

        ' Walks the columns in the table's own order, so fields appear in that order, not in the
        ' order of the tests below; unrecognised columns are skipped.
        Do While varInc < myDataTable.Columns.Count
            ' Column names are compared case-insensitively by lowering both sides, so employeecode
            ' also matches.
            If myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "EmployeeCode".ToLower Then
                ' A DBNull cell turns into an empty string through ToString, leaving an empty
                ' field between commas.
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                ' Every matched field is followed by a comma; these values are written without
                ' QuoteField, so a comma inside one adds a field to the line.
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "EmployeeName".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "EmployeeCodeInDevice".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "CompanySName".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "DepartmentSName".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "Location".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "Designation".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "Grade".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "Team".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "CategorySName".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "EmployementType".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "Gender".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "DOJ".ToLower Then
                ' The join date is read as text and parsed back with CDate under the current
                ' culture, then reformatted with the caller's DateFormat.
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                ' No empty check here, so a DBNull or empty DOJ makes CDate throw and the whole
                ' record fails.
                Dim varDate As Date = CDate(varDefault)
                varDefault = varDate.ToString(DateFormat)
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "DOC".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                ' DOC may be empty: an empty value is written as an empty field, and only a
                ' present value is parsed and reformatted.
                If varDefault <> "" Then
                    Dim varDate As Date = CDate(varDefault)
                    varDefault = varDate.ToString(DateFormat)
                End If
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "EmployeeRFIDNumber".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault
            End If
            varInc = varInc + 1
        Loop
        ' Without an EmployeeRFIDNumber column the line ends in a comma, and a table with none of
        ' these columns yields an empty string.
        Return varFormatedString
    End Function
    ''' <summary>
    ''' Builds the line of personal details for one row in the same way as FormatEmployeeRecord;
    ''' DateFormat is not read, because DOB always uses yyyy-MM-dd.
    ''' </summary>
    Public Shared Function FormatEmployeeRecordOther(ByRef myDataTable As DataTable, ByVal rowIndex As Integer, ByVal DateFormat As String) As String
        Dim varDefault As String
        Dim varFormatedString As String
        Dim varInc As Integer

        varInc = 0
        varDefault = ""
        varFormatedString = ""

        Do While varInc < myDataTable.Columns.Count
            If myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "EmployeeCode".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                ' EmployeeCode leads the line only when it is the table's first matching column,
                ' since output follows column order.
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "FatherName".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                ' Names are passed through QuoteField because they may contain commas; a father's
                ' name Rao, K is written as "Rao, K".
                varFormatedString = varFormatedString & QuoteField(varDefault) + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "MotherName".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & QuoteField(varDefault) + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "ContactNo".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                ' Contact number, email, place of birth, blood group and login name are written
                ' raw, without quoting.
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "Email".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "DOB".ToLower Then
                ' DBNull is tested on the cell itself, so a missing birth date gives an empty
                ' field instead of a parse error.
                If IsDBNull(myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc)) Then
                    varDefault = ""
                Else
                    ' The cell value goes straight to CDate, so a date column converts without a
                    ' text round trip.
                    Dim varDate As Date = CDate(myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc))
                    ' A fixed format gives the DOB column the same layout whatever DateFormat the
                    ' caller passes.
                    varDefault = varDate.ToString("yyyy-MM-dd")
                End If
                varFormatedString = varFormatedString & varDefault + ","


            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "PlaceOfBirth".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","

            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "Nomenee1".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                ' Nominees, both addresses and Remarks are free text that may hold commas, quotes
                ' or line breaks, so each goes through QuoteField.
                varFormatedString = varFormatedString & QuoteField(varDefault) + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "Nomenee2".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & QuoteField(varDefault) + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "ResidentialAddress".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                ' An address with a line break is quoted as well, so the break stays inside one
                ' field instead of ending the line.
                varFormatedString = varFormatedString & QuoteField(varDefault) + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "PermanentAddress".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & QuoteField(varDefault) + ","


            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "BloodGroup".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "Remarks".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & QuoteField(varDefault) + ","

            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "LoginName".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","

            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "LoginPassword".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                ' LoginPassword is written last with no trailing comma, so it closes the line when
                ' it is the table's last matching column.
                varFormatedString = varFormatedString & varDefault
                End If
                varInc = varInc + 1
        Loop
        Return varFormatedString
    End Function
    ''' <summary>
    ''' Reads the file at FilePath line by line and splits each line on commas.
    ''' </summary>
    Public Shared Sub GetEmployeeDetailsForImport(ByVal FilePath As String, ByVal values() As String)


        Dim loc As String = ""
        Dim varLines() As String

        'Set the connection string using the file path to specify the directory
        Dim connectionstring As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _
        Path.GetDirectoryName(FilePath) & ";Extended Properties=""text;HDR=YES;FMT=Delimited(;)"""

        ' ReadAllLines loads the whole file at once and throws if FilePath does not exist.
        varLines = File.ReadAllLines(FilePath)
        Dim varValues() As String
        For Each textLine As String In varLines
            ' Split takes no account of quotes, so a field QuoteField wrapped around a comma comes
            ' back as two elements; each line's result replaces the previous one.
            varValues = textLine.Split(",")
        Next
    End Sub
    ''' <summary>
    ''' Builds the salary-structure line for one row; DateFormat applies only to EffectiveDate, and
    ''' the other fields are written as their ToString text.
    ''' </summary>
    Public Shared Function FormatEmployeeSalaryStructureRecord(ByRef myDataTable As DataTable, ByVal rowIndex As Integer, ByVal DateFormat As String) As String
        Dim varDefault As String
        Dim varFormatedString As String
        Dim varInc As Integer

        varInc = 0
        varDefault = ""
        varFormatedString = ""

        Do While varInc < myDataTable.Columns.Count
            ' Matching works as in the other formatters: case-insensitive names, table column
            ' order, unrecognised columns skipped.
            If myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "EmployeeCode".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "EffectiveDate".ToLower Then
                ' EffectiveDate is parsed from its text with CDate, so a DBNull or empty value
                ' throws before the line is built.
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                Dim varDate As Date = CDate(varDefault)
                ' With DateFormat dd-MM-yyyy the date comes out as two-digit day, two-digit month
                ' and four-digit year, separated by hyphens.
                varDefault = varDate.ToString(DateFormat)
                varFormatedString = varFormatedString & varDefault + ","

            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "Basic".ToLower Then
                ' Amounts use the current culture's ToString, so the decimal separator in the line
                ' depends on the server's culture settings.
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "HRA".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "DA".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "Conveyance".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "TDS".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "PF".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "PFEmployerContribution".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "ESIC".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "ESICEmployerContribution".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "PT".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "OTPerHour".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                varFormatedString = varFormatedString & varDefault + ","
            ElseIf myDataTable.Columns(varInc).ColumnName.ToString.ToLower = "LOP".ToLower Then
                varDefault = myDataTable.Rows(rowIndex).ItemArray.GetValue(varInc).ToString
                ' LOP also gets a trailing comma, unlike the last field of the other formatters.
                varFormatedString = varFormatedString & varDefault + ","
            End If
            varInc = varInc + 1
        Loop
        ' Because every matched field ends in a comma, a non-empty result always ends with one,
        ' for example E1,5000,2000, for three matched columns.
        Return varFormatedString
    End Function

End Class
End Namespace
