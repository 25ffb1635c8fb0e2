Imports System.Data.OleDb
Imports System.Web
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Utilities

Namespace Manage
    ''' <summary>
    ''' Each method calls setupDB and unloads with UnloadDB(False) in Finally. Failures are reported
    ''' through objError.Message instead of being thrown, and ValidateHoliday returns them as text.
    ''' </summary>
    Public Class HolidayManagement
        Inherits DatabaseConnection
        Public Shared Sub AddHoliday(ByRef objHoliday As Holiday, ByRef objError As ErrorObj)
            Dim objRs As OleDbDataReader
            Dim objCmdSelect As OleDbCommand
            Dim objCmdInsert As OleDbCommand
            Dim objCmddelete As OleDbCommand
            Dim ex As Exception

            ' ValidateHoliday opens and unloads the database on its own, so it finishes before
            ' setupDB below. Any non-empty text stops the add before anything is written.
            objError.Message = ValidateHoliday(objHoliday)

            If objError.Message <> "" Then
                Exit Sub
            End If

            Try
                setupDB()

                ' A CompanyId of 0 marks a holiday for all companies, which the listings show as
                ' "All". Every existing holiday on that date, for any company, is removed first,
                ' and the new row replaces them.
                If objHoliday.CompanyId = 0 Then
                    objCmddelete = New OleDbCommand("delete From Holidays where HolidayDate = " & "#" & CDate(objHoliday.HolidayDate).ToString("yyyy-MM-dd") & "#")
                    MyExecuteNonQuery(objCmddelete)
                End If

                ' Text fields are trimmed and their single quotes are doubled so they fit inside
                ' the quoted literals. The date is written as yyyy-MM-dd.
                objCmdInsert = New OleDbCommand("Insert into Holidays(HolidayName,CompanyId,HolidayDate,Description,HolidayGroups) values('" & _
                                                 Replace(Trim(objHoliday.HolidayName), "'", "''") & "','" & objHoliday.CompanyId & "','" & CDate(objHoliday.HolidayDate).ToString("yyyy-MM-dd") & "','" & Replace(Trim(objHoliday.Description), "'", "''") & "','" & Replace(Trim(objHoliday.HolidayGroups), "'", "''") & "')")
                MyExecuteNonQuery(objCmdInsert)

                ' The new id is read back as the highest HolidayId for this company and date.
                ' OleDb binds the parameters by position, so CompanyId must be added before
                ' HolidayDate.
                objCmdSelect = New OleDbCommand("Select max(HolidayId) From Holidays where CompanyId=? and HolidayDate=?")
                objCmdSelect.Parameters.AddWithValue("@CompanyId", objHoliday.CompanyId)
                objCmdSelect.Parameters.AddWithValue("@HolidayDate", CDate(objHoliday.HolidayDate).Date)
                objRs = MyExecuteReader(objCmdSelect)
                ' If no row is found, HolidayId keeps the value the caller passed in.
                If objRs.Read Then objHoliday.HolidayId = CInt(objRs(0))

            Catch ex
                objError.Message = ex.Message

            Finally

                UnloadDB(False)

            End Try

        End Sub
        Public Shared Sub UpdateHoliday(ByRef objHoliday As Holiday, ByRef objError As ErrorObj)
            Dim objCmdUpdate As OleDbCommand
            Dim objCmddelete As OleDbCommand
            Dim ex As Exception

            objError.Message = ValidateHoliday(objHoliday)

            If objError.Message <> "" Then
                Exit Sub
            End If
            Try
                setupDB()

                ' This follows the same company-wide rule as AddHoliday, but the row being updated
                ' is excluded so it is not deleted. The date matched is the new date, so holidays
                ' on the old date stay.
                If objHoliday.CompanyId = 0 Then
                    objCmddelete = New OleDbCommand("delete From Holidays where HolidayDate = " & "#" & CDate(objHoliday.HolidayDate).ToString("yyyy-MM-dd") & "#" & " and HolidayId<>" & objHoliday.HolidayId)
                    MyExecuteNonQuery(objCmddelete)
                End If

                ' Every column is rewritten from objHoliday, including CompanyId and the date,
                ' with quotes doubled as in AddHoliday.
                objCmdUpdate = New OleDbCommand("Update  Holidays set HolidayName='" & _
                                                 Replace(Trim(objHoliday.HolidayName), "'", "''") & "',CompanyId='" & objHoliday.CompanyId & "', HolidayDate='" & CDate(objHoliday.HolidayDate).ToString("yyyy-MM-dd") & "',Description= '" & _
                                                 Replace(Trim(objHoliday.Description), "'", "''") & "' ,HolidayGroups= '" & Replace(Trim(objHoliday.HolidayGroups), "'", "''") & "' where HolidayId=  " & objHoliday.HolidayId & "")

                MyExecuteNonQuery(objCmdUpdate)

            Catch ex

                objError.Message = ex.Message

            Finally

                UnloadDB(False)

            End Try

        End Sub
        Public Shared Sub DeleteHoliday(ByRef HolidayId As Integer, ByRef objError As ErrorObj)
            Dim ex As Exception
            Dim objcommand As OleDbCommand

            Try
                setupDB()

                ' The row is removed outright, not marked inactive. An id with no row deletes
                ' nothing and reports no error.
                objcommand = New OleDbCommand("Delete  From Holidays where HolidayId= " & HolidayId & "")
                MyExecuteNonQuery(objcommand)


            Catch ex
                objError.Message = ex.Message

            Finally

                UnloadDB(False)

            End Try
        End Sub
        Public Shared Sub GetHolidayDetailsById(ByRef objHoliday As Holiday, ByRef objError As ErrorObj)
            Dim objRs As OleDbDataReader
            Dim objCommand As OleDbCommand
            Dim ex As Exception

            Try
                setupDB()

                objCommand = New OleDbCommand
                objCommand.CommandText = "select * from Holidays where HolidayId= " & objHoliday.HolidayId & ""
                objRs = MyExecuteReader(objCommand)
                ' When no row matches, objHoliday keeps its values and objError stays unset. The
                ' date is stored through CStr, so its text follows the current culture. A null
                ' column makes CStr throw, and that message lands in objError.
                If objRs.Read Then
                    objHoliday.HolidayName = CStr(objRs("HolidayName"))
                    objHoliday.CompanyId = CInt(objRs("CompanyId"))
                    objHoliday.HolidayDate = CStr(objRs("HolidayDate"))
                    objHoliday.Description = CStr(objRs("Description"))
                    objHoliday.HolidayGroups = CStr(objRs("HolidayGroups"))
                End If
            Catch ex
                objError.Message = ex.Message
            Finally

                UnloadDB(False)

            End Try

        End Sub
        Public Shared Sub GetHolidayDetails(ByRef objdataView As DataView, ByVal CompaniesAllowedList As String, ByRef objError As ErrorObj)
            Dim objCommand As OleDbCommand
            Dim objDS As DataSet
            Dim intCounter As Integer
            Dim ex As Exception
            Dim CompId As Integer
            Dim objcmd As OleDbCommand
            Dim objrders As OleDbDataReader

            Try
                setupDB()

                intCounter = 0
                objCommand = New OleDbCommand

                ' Company 0 is always added to the allowed list so that holidays for all companies
                ' appear. For example, "3,5" becomes "3,5,0".
                CompaniesAllowedList = CompaniesAllowedList & "," & 0

                objCommand.CommandType = CommandType.Text

                objCommand.CommandText = "select * from Holidays where CompanyId in(" & CompaniesAllowedList & ")" & _
                " order by HolidayDate"

                objDS = New DataSet

                MyFill(objCommand, objDS)

                ' CompanySName is not a column of Holidays, so an empty column is added here and
                ' filled row by row below.
                objDS.Tables(0).Columns.Add("CompanySName")

                objdataView = objDS.Tables(0).DefaultView
                ' Rows are reached through DefaultView.Table.Rows by the same index as the view
                ' count. This lines up because the default view is neither sorted nor filtered.
                While objdataView.Count <> intCounter

                    objcmd = New OleDbCommand
                    objCommand.CommandType = CommandType.Text

                    CompId = CInt(objdataView.Table.Rows(intCounter)("CompanyId"))

                    ' Each nonzero id is looked up with one query per row, and the reader is
                    ' closed before the next query. Company 0 is labelled "All". A company with no
                    ' match leaves the cell empty.
                    If CompId <> 0 Then
                        objCommand.CommandText = "select CompanySName from Companies where CompanyId= " & CompId

                        objrders = MyExecuteReader(objCommand)

                        If objrders.Read Then objdataView.Table.Rows(intCounter)("CompanySName") = CStr(objrders("CompanySName"))

                        objrders.Close()
                    Else
                        objdataView.Table.Rows(intCounter)("CompanySName") = "All"
                    End If

                    intCounter = intCounter + 1
                End While

            Catch ex
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try

        End Sub
        Public Shared Sub GetHolidayDetailsWithFilterExperession(ByRef objdataview As DataView, ByVal AccessI As Boolean, ByVal CompaniesAllowedList As String, ByVal FilterExperession As String, ByRef objError As ErrorObj)
            Dim objCommand As OleDbCommand
            Dim objDS As DataSet
            Dim intCounter As Integer
            Dim ex As Exception
            Dim objOleDbDataAdapter As OleDbDataAdapter

            Try
                setupDB()

                intCounter = 0
                objCommand = New OleDbCommand
                objOleDbDataAdapter = New OleDbDataAdapter

                ' Company 0 is added to the list, as in GetHolidayDetails.
                CompaniesAllowedList = CompaniesAllowedList & "," & 0

                objCommand.CommandType = CommandType.Text
                ' The default text uses IIF with one-argument IsNull to show "All" where the left
                ' join finds no company. FilterExperession is inserted as raw SQL after "and", so
                ' it must be a complete condition.
                objCommand.CommandText = "SELECT Holidays.HolidayName, Holidays.HolidayId, HolidayDate,Holidays.CompanyId,Holidays.HolidayGroups,Holidays.Description, " & _
                                         "IIF(IsNull( Companies.CompanySName),'All',Companies.CompanySName) AS CompanySName " & _
                                         "FROM Holidays LEFT JOIN Companies ON Holidays.CompanyId = Companies.CompanyId where Holidays.CompanyId in(" & CompaniesAllowedList & ")" & " and " & FilterExperession & _
                         "order by HolidayDate"

                ' SQL Server and Oracle get the same query with their own null functions,
                ' two-argument ISNULL and NVL. Any other provider keeps the default text.
                If DatabaseConnection.objOLEConnection.Provider = "sqloledb" Then
                    objCommand.CommandText = "SELECT Holidays.HolidayName, Holidays.HolidayId, HolidayDate,Holidays.CompanyId,Holidays.HolidayGroups,Holidays.Description, " & _
                                         "IsNull( Companies.CompanySName,'All') AS CompanySName " & _
                                         "FROM Holidays LEFT JOIN Companies ON Holidays.CompanyId = Companies.CompanyId where Holidays.CompanyId in(" & CompaniesAllowedList & ")" & " and " & FilterExperession & _
                                         "order by HolidayDate"
                ElseIf DatabaseConnection.objOLEConnection.Provider = "OraOLEDB.Oracle" Then
                    objCommand.CommandText = "SELECT Holidays.HolidayName, Holidays.HolidayId, HolidayDate,Holidays.CompanyId,Holidays.HolidayGroups,Holidays.Description, " & _
                                         "NVL( Companies.CompanySName,'All') AS CompanySName " & _
                                         "FROM Holidays LEFT JOIN Companies ON Holidays.CompanyId = Companies.CompanyId where Holidays.CompanyId in(" & CompaniesAllowedList & ")" & " and " & FilterExperession & _
                                          "order by HolidayDate"
                End If
                objOleDbDataAdapter.SelectCommand = objCommand

                objDS = New DataSet

                MyFill(objCommand, objDS)

                objdataview = objDS.Tables(0).DefaultView
            Catch ex
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try

        End Sub
        Public Shared Sub GetHolidayNamesList(ByRef objHolidayList As ArrayList, ByRef objError As ErrorObj)
            Dim objCommand As OleDbCommand
            Dim objRs As OleDbDataReader
            Dim objRecordList As RecordList
            Dim ex As Exception

            Try
                setupDB()

                objCommand = New OleDbCommand
                objCommand.CommandText = "select * from Holidays order by HolidayName"

                objRs = MyExecuteReader(objCommand)

                ' Items are appended to the caller's list, which is not cleared first. Each name
                ' is followed by its date in parentheses, in day-month-year order.
                Do While objRs.Read

                    objRecordList = New RecordList
                    objRecordList.Id = CInt(objRs("HolidayId"))
                    objRecordList.Name = CStr(objRs("HolidayName")) & " (" & CDate(objRs("HolidayDate")).ToString("dd-MM-yyy") & ")"
                    objHolidayList.Add(objRecordList)
                    objRecordList = Nothing
                Loop

            Catch ex
                objError.Message = ex.Message

            Finally

                UnloadDB(False)

            End Try

        End Sub
        Public Shared Function ValidateHoliday(ByVal objHoliday As Holiday) As String
            Dim objCmdSelect As OleDbCommand
            Dim objReader As OleDbDataReader
            Dim ex As Exception

            ' The checks run in order, and only the first failure is returned.
            If Trim(objHoliday.HolidayName) = "" Then
                Return "Please enter Holiday  Name."

            ElseIf Len(objHoliday.HolidayName) > 250 Then
                Return "Please enter Holiday Name with less than 250 characters."

            ElseIf CommonFunctions.CheckSpecialCharacters(objHoliday.HolidayName) = True Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            End If

            Try
                setupDB()

                ' A clash is another holiday with the same date and the same CompanyId. The
                ' record's own id is excluded, so updating a holiday does not match itself. A
                ' company-0 holiday and a company-specific holiday on the same date do not clash
                ' here, because AddHoliday and UpdateHoliday handle that case by deleting.
                objCmdSelect = New OleDbCommand("Select HolidayId From Holidays Where HolidayDate= " & " #" & CDate(objHoliday.HolidayDate).ToString("yyyy-MM-dd") & "# and CompanyId = " & objHoliday.CompanyId & " and HolidayId<> " & objHoliday.HolidayId & "")

                objReader = MyExecuteReader(objCmdSelect)

                If objReader.Read Then
                    Return "Holiday already exists on that date for that Company "
                End If

            Catch ex
                ' A database failure becomes the validation message, so Add and Update stop before
                ' writing.
                Return ex.Message

            Finally

                UnloadDB(False)

            End Try

            ' An empty string means the holiday is valid. Callers treat any other text as an
            ' error.
            Return ""

        End Function
    End Class
End Namespace
