' Stores and reads company records in an OleDb database: it validates, inserts, updates and
' soft-deletes companies, and lists them filtered by a comma-separated string of company ids. Each
' public routine opens the connection with setupDB and runs its commands through the inherited
' MyExecuteNonQuery, MyExecuteReader or MyFill helpers. Each one closes the connection with
' UnloadDB in a Finally block and reports exceptions through objError.Message instead of
' rethrowing them. AddCompany and UpdateCompany call ValidateCompany first, and it opens and
' closes its own connection for the duplicate-name lookup before the caller's setupDB runs. A new
' company is linked to each user with RecordStatus=1 through UserCompanies rows, and deleting the
' company removes those rows.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.DatabaseConnection
Imports eTimeTrackLiteLibrary.Utilities.CommonFunctions

Namespace Manage


    ''' <summary>
    ''' All shown members are Shared and reach the database only through the connection helpers
    ''' inherited from DatabaseConnection.
    ''' </summary>
    Public Class CompanyManagement
        Inherits DatabaseConnection

        ''' <summary>
        ''' A non-empty validation message ends the call before setupDB, so nothing is written.
        ''' After the insert, one UserCompanies row is added for each active user; for example,
        ''' three active users give three rows, all carrying the new CompanyId.
        ''' </summary>
        Shared Sub AddCompany(ByRef objCompany As Data.Master.Company, ByVal LoginUserId As Integer, ByRef objError As Data.Common.ErrorObj)
            Dim cmd As OleDbCommand
            Dim cmd1 As OleDbCommand
            Dim cmd2 As OleDbCommand
            Dim cmd3 As OleDbCommand
            Dim dataRdr As OleDbDataReader
            Dim UserCnt As Integer
            Dim UserId As Integer
            Dim UsersList As ArrayList
            objError.Message = ValidateCompany(objCompany)
            If objError.Message <> "" Then Exit Sub
            Try
                setupDB()
                ' CInt of a VB Boolean is -1 for True and 0 for False, and that number is embedded
                ' quoted in the SQL text. OleDb binds ? placeholders by position, not by name, so
                ' the AddWithValue calls below must stay in column order: FName, SName, Address,
                ' eMail, Website.
                cmd = New OleDbCommand("Insert into Companies(CompanyFName,CompanySName,CompanyAddress,CompanyIsVisible,CompanyeMail,CompanyWebsite) values(?,?,?,'" & CInt(objCompany.IsVisible) & "',?,?)")
                cmd.Parameters.AddWithValue("@CompanyFName", Trim(objCompany.CompanyFName))
                cmd.Parameters.AddWithValue("@CompanySName", Trim(objCompany.CompanySName))
                cmd.Parameters.AddWithValue("@CompanyAddress", Trim(objCompany.Address))
                cmd.Parameters.AddWithValue("@CompanyeMail", If(objCompany.CompanyeMail, ""))
                ' If(x, "") stores an empty string when the website is Nothing.
                cmd.Parameters.AddWithValue("@CompanyWebsite", If(objCompany.CompanyWebsite, ""))
                MyExecuteNonQuery(cmd)
                ' The new id is read back as the highest CompanyId with the full name just stored
                ' and written into the ByRef objCompany for the caller.
                cmd3 = New OleDbCommand("Select max(CompanyId) From Companies where CompanyFName=?")
                cmd3.Parameters.AddWithValue("@CompanyFName", Trim(objCompany.CompanyFName))
                dataRdr = MyExecuteReader(cmd3)
                If dataRdr.Read Then
                    objCompany.CompanyId = dataRdr.Item(0)
                End If
                dataRdr.Close()

                ' User ids are first buffered into UsersList, so the insert loop works from the
                ' list rather than while stepping through this reader.
                cmd1 = New OleDbCommand("Select UserId From Users Where  RecordStatus=1")
                dataRdr = MyExecuteReader(cmd1)
                UsersList = New ArrayList
                Do While dataRdr.Read
                    UsersList.Add(CInt(dataRdr("UserId")))
                Loop
                ' With no active users, Count is 0 and the loop runs no times, so the company is
                ' created with no user links.
                For UserCnt = 0 To UsersList.Count - 1
                    UserId = UsersList(UserCnt)
                    cmd2 = New OleDbCommand("Insert into UserCompanies(UserId,CompanyId)values(" & UserId & "," & objCompany.CompanyId & ")")
                    MyExecuteNonQuery(cmd2)
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try

        End Sub
        ''' <summary>
        ''' Rewrites every editable column of the row whose CompanyId equals objCompany.CompanyId.
        ''' The duplicate check in ValidateCompany excludes that id, so saving a company with its
        ''' own unchanged names passes. If no row matches, nothing changes and no message is set.
        ''' </summary>
        Shared Sub UpdateCompany(ByRef objCompany As Data.Master.Company, ByRef objError As Data.Common.ErrorObj)
            Dim cmd As OleDbCommand
            objError.Message = ValidateCompany(objCompany)
            If objError.Message <> "" Then Exit Sub
            Try
                setupDB()
                cmd = New OleDbCommand("Update  Companies set CompanyFName=?, CompanySName=?," & _
                                       "CompanyAddress= ? ,CompanyIsVisible= '" & CInt(objCompany.IsVisible) & "',CompanyeMail= ? ,CompanyWebsite= ? where CompanyId=  " & objCompany.CompanyId & "")
                cmd.Parameters.AddWithValue("@CompanyFName", Trim(objCompany.CompanyFName))
                cmd.Parameters.AddWithValue("@CompanySName", Trim(objCompany.CompanySName))
                cmd.Parameters.AddWithValue("@CompanyAddress", Trim(objCompany.Address))
                cmd.Parameters.AddWithValue("@CompanyeMail", If(objCompany.CompanyeMail, ""))
                cmd.Parameters.AddWithValue("@CompanyWebsite", If(objCompany.CompanyWebsite, ""))
                MyExecuteNonQuery(cmd)

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try

        End Sub
        ''' <summary>
        ''' Refuses to delete while any active employee references the company. Otherwise it removes
        ''' the company's user links and holidays, then soft-deletes the row: RecordStatus becomes 0
        ''' and both names get a "del_" prefix, so "Acme" becomes "del_Acme".
        ''' </summary>
        Shared Sub DeleteCompany(ByRef CompanyId As Integer, ByRef objError As Data.Common.ErrorObj)
            Dim cmd As OleDbCommand
            Dim cmd1, cmd2 As OleDbCommand
            Dim dataRdr1 As OleDbDataReader

            Try
                setupDB()
                ' Only the existence of a row matters; the constant 2 is never read.
                cmd2 = New OleDbCommand("select 2 as EmployeeStatus   From Employees where CompanyId= " & CompanyId & " and RecordStatus=1")
                dataRdr1 = MyExecuteReader(cmd2)
                If dataRdr1.Read Then
                    objError.Message = "Can't delete Company as Employee exists in selected Company."
                    ' Exit Sub inside the Try still runs the Finally block, so UnloadDB closes the
                    ' connection on this early return.
                    Exit Sub
                End If
                cmd1 = New OleDbCommand("Delete From UserCompanies where CompanyId= " & CompanyId & "")
                MyExecuteNonQuery(cmd1)
                Dim cmd4 As New OleDbCommand("Delete From Holidays where CompanyId= " & CompanyId & "")
                MyExecuteNonQuery(cmd4)
                cmd = New OleDbCommand("Update Companies set RecordStatus=0, CompanyFName= 'del_'+ CompanyFName, CompanySName = 'del_'+ CompanySName  where CompanyId= " & CompanyId & "")
                MyExecuteNonQuery(cmd)


            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Appends to objCompanyList without clearing it, so the caller's existing entries stay.
        ''' When AccessI is False, CInt(False) is 0 and the filter CompanyIsVisible&lt;&gt;0 drops
        ''' invisible companies. When AccessI is True, invisible companies are kept and labelled
        ''' with an " (Invisible)" suffix. Results are sorted by short name.
        ''' </summary>
        Shared Sub GetCompanyNamesList(ByRef objCompanyList As ArrayList, ByVal AccessI As Boolean, ByVal ObjCompanyIdList As String, ByRef objError As Data.Common.ErrorObj)
            Dim cmd As OleDbCommand
            Dim dataRdr As OleDbDataReader
            Dim Company As Data.Common.RecordList
            Try
                setupDB()
                cmd = New OleDbCommand
                ' The IN-list parameters are added before CommandText is set, and they are the
                ' only ? placeholders in the query, so their positions line up. For example, "3,
                ' 7" yields "?,?" bound to 3 and 7.
                Dim companyIdPlaceholders As String = AddCompanyIdParameters(cmd, ObjCompanyIdList)
                If Not AccessI Then
                    cmd.CommandText = "select * from Companies where  RecordStatus=1 " & _
                                      "and CompanyId In(" & companyIdPlaceholders & ")" & _
                                      " and  CompanyIsVisible<>" & CInt(AccessI) & " order by CompanySName"
                Else
                    cmd.CommandText = "select * from Companies where RecordStatus=1 " & _
                                      "and CompanyId In(" & companyIdPlaceholders & ") order by CompanySName"
                End If
                dataRdr = MyExecuteReader(cmd)
                Do While dataRdr.Read
                    Company = New Data.Common.RecordList
                    Company.Id = dataRdr.Item("CompanyId")
                    ' The stored CompanyIsVisible value, read as a Boolean, decides whether the
                    ' plain short name or the suffixed one is shown.
                    If dataRdr("CompanyIsVisible") Then
                        Company.Name = dataRdr.Item("CompanySName")
                    Else
                        Company.Name = CStr(dataRdr.Item("CompanySName")) & " (Invisible)"
                    End If
                    objCompanyList.Add(Company)
                    Company = Nothing
                Loop
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Loads the active row with objcompany.CompanyId into the same object. When no active row
        ''' matches, the fields keep their previous values and objError is left untouched.
        ''' </summary>
        Shared Sub GetCompanyDetailsById(ByRef objcompany As Data.Master.Company, ByRef objError As Data.Common.ErrorObj)
            Dim cmd As OleDbCommand
            Dim dataRdr As OleDbDataReader
            Try
                setupDB()
                cmd = New OleDbCommand
                cmd.CommandText = "select * from Companies where CompanyId= " & objcompany.CompanyId & " and RecordStatus=1 "
                dataRdr = MyExecuteReader(cmd)
                If dataRdr.Read Then
                    objcompany.CompanyFName = dataRdr.Item("CompanyFName")
                    objcompany.CompanySName = dataRdr.Item("CompanySName")
                    objcompany.Address = dataRdr.Item("CompanyAddress")
                    objcompany.IsVisible = CStr(dataRdr.Item("CompanyIsVisible"))
                    objcompany.CompanyeMail = dataRdr.Item("CompanyeMail")
                    objcompany.CompanyWebsite = dataRdr.Item("CompanyWebsite")
                End If

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try

        End Sub
        ''' <summary>
        ''' Uses the same id and visibility filtering as GetCompanyNamesList but returns every
        ''' column, sorted by full name, as the default view of the first filled table. On failure,
        ''' objdataView keeps whatever the caller passed in.
        ''' </summary>
        Shared Sub GetCompanyDetails(ByRef objdataView As System.Data.DataView, ByVal AccessI As Boolean, ByVal ObjCompanyIdList As String, ByRef objError As Data.Common.ErrorObj)
            Dim cmd As OleDbCommand
            Dim objComapanyDs As DataSet
            Try
                setupDB()
                cmd = New OleDbCommand
                Dim companyIdPlaceholders As String = AddCompanyIdParameters(cmd, ObjCompanyIdList)
                If Not AccessI Then
                    cmd.CommandText = "select * from Companies where RecordStatus=1 and CompanyId In (" & companyIdPlaceholders & ") and CompanyIsVisible<>" & CInt(AccessI) & " order by CompanyFName "
                Else
                    cmd.CommandText = "select * from Companies where RecordStatus=1 and CompanyId In (" & companyIdPlaceholders & ") order by CompanyFName"
                End If
                objComapanyDs = New DataSet
                MyFill(cmd, objComapanyDs)
                objdataView = objComapanyDs.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Splits the list on commas, trims each piece, and turns each piece into one integer
        ''' parameter. It returns the matching "?" placeholders joined by commas. An empty string or
        ''' a trailing comma produces an empty piece that fails TryParse. The resulting
        ''' ArgumentException is caught by the calling routine and ends up in objError.Message.
        ''' Duplicate ids are kept, each with its own parameter.
        ''' </summary>
        Private Shared Function AddCompanyIdParameters(ByVal cmd As OleDbCommand, ByVal companyIdList As String) As String
            Dim placeholders As New List(Of String)
            For Each item As String In companyIdList.Split(","c)
                Dim id As Integer
                If Not Integer.TryParse(Trim(item), id) Then
                    Throw New ArgumentException("Invalid company id list.")
                End If
                ' Names run @CompanyId0, @CompanyId1 and so on; they only need to be distinct
                ' because OleDb matches parameters by position.
                cmd.Parameters.AddWithValue("@CompanyId" & placeholders.Count, id)
                placeholders.Add("?")
            Next
            Return String.Join(",", placeholders)
        End Function
        ''' <summary>
        ''' The result is untyped: a Boolean when the company is found, "" when it is not or on
        ''' failure, with the exception text in objError.Message. There is no RecordStatus
        ''' filter, so soft-deleted companies are answered too.
        ''' </summary>
        Shared Function CheckCompanyIsVisibleOrNot(ByVal companyId As Integer, ByRef objError As Data.Common.ErrorObj)
            Dim objcmd As OleDbCommand
            Dim objds As OleDbDataReader
            Try
                setupDB()
                objcmd = New OleDbCommand("Select CompanyIsVisible From Companies Where CompanyId = " & companyId & "")
                objds = MyExecuteReader(objcmd)
                If objds.Read Then
                    ' The Finally block runs after this Return as well, so the connection is
                    ' closed on the success path too.
                    Return CBool(objds("CompanyIsVisible"))
                End If
            Catch ex As Exception
                objError.Message = ex.Message
                ' Not-found and failure both return ""; callers can only tell them apart by
                ' whether objError.Message was set.
                Return ""
            Finally
                UnloadDB()
            End Try
            Return ""
        End Function
        ''' <summary>
        ''' Runs the checks in a fixed order and returns the first failing message, or "" when all
        ''' pass. The length limits use Len on the untrimmed value, so a full name of exactly 250
        ''' characters passes while 251 fails. The duplicate lookup runs only after every field
        ''' check succeeds.
        ''' </summary>
        Shared Function ValidateCompany(ByVal objCompany As Data.Master.Company) As String

            If Trim(objCompany.CompanyFName) = "" Then
                Return "Please enter Company Name."
            ElseIf Len(objCompany.CompanyFName) > 250 Then
                Return "Please enter Company Name with less than 250 characters."
            ElseIf Trim(objCompany.CompanySName) = "" Then
                Return "Please enter Short Name."
            ElseIf Len(objCompany.CompanySName) > 50 Then
                Return "Please enter Short Name with less than 50 characters."
            ElseIf CheckSpecialCharacters(objCompany.CompanyFName) Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            ElseIf CheckSpecialCharacters(objCompany.CompanySName) Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            ElseIf Trim(objCompany.CompanyeMail) = "" Then
                Return "Please enter eMail."
            ElseIf Not IsValidEMailAddress(objCompany.CompanyeMail) Then
                Return "Please enter Valid eMail."
            Else
                Dim objCmd As OleDbCommand
                Dim objDs As OleDbDataReader
                ' Any database error is returned as the validation message, so AddCompany and
                ' UpdateCompany stop without writing and show that text.
                Try
                    setupDB()
                    objCmd = New OleDbCommand("Select CompanyId From Companies " & _
                                              "Where ( CompanyFName=  ? or CompanySName=  ?) and CompanyId <> " & objCompany.CompanyId & " and RecordStatus=1")
                    objCmd.Parameters.AddWithValue("@CompanyFName", Trim(objCompany.CompanyFName))
                    objCmd.Parameters.AddWithValue("@CompanySName", Trim(objCompany.CompanySName))
                    objDs = MyExecuteReader(objCmd)

                    ' Any returned row counts as a duplicate; how many rows match does not matter.
                    If objDs.Read Then
                        Return "Company Name or Short Name already exists."
                    End If

                Catch ex As Exception
                    Return ex.Message
                Finally
                    UnloadDB()
                End Try
            End If
            Return ""
        End Function
    End Class
End Namespace
