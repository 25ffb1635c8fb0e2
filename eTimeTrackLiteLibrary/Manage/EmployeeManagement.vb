Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Utilities
Imports eTimeTrackLiteLibrary.Utilities.CommonFunctions


Namespace Manage
    ''' <summary>
    ''' Shared methods that read and write employee rows, plus the related pay details, department
    ''' links and biometric data, through the inherited connection helpers. Most methods follow one
    ''' pattern: call setupDB, build an OleDbCommand, run it with MyExecuteReader, MyExecuteNonQuery
    ''' or MyFill, copy results into the ByRef arguments, put any exception message into the
    ''' ErrorObj, and call UnloadDB(False) in Finally. Nested calls each open and close the
    ''' connection in turn, for example ValidateEmployee from AddEmployee and AddEmployee from
    ''' ImportEmployee.
    ''' </summary>
    Public Class EmployeeManagement
        Inherits DatabaseConnection

        ''' <summary>
        ''' Looks up an active employee (RecordStatus = 1) whose login name and password both match,
        ''' copies the row into ObjEmployee, then loads that employee's department links. objError
        ''' is replaced with a fresh ErrorObj on entry, so any message the caller already held is
        ''' dropped. If no row matches, ObjEmployee keeps the values it came in with, including
        ''' EmployeeId.
        ''' </summary>
        Public Shared Sub GetEmployeeLoginDetails(ByRef ObjEmployee As Employee, ByRef objError As ErrorObj)
            Try
                Dim ObjOLECmd As OleDb.OleDbCommand
                Dim ObjOLEReader As OleDb.OleDbDataReader
                objError = New ErrorObj
                setupDB()

                ObjOLECmd = New OleDb.OleDbCommand
                ' OleDb binds ? markers by position and ignores the @ names. The two AddWithValue
                ' calls must therefore stay in the same order as LoginName and LoginPassword in
                ' the text. Appending "" turns a Nothing property into an empty string, so each
                ' parameter always gets a string value.
                ObjOLECmd.CommandText = "select * from Employees where LoginName= ? and LoginPassword= ? and RecordStatus = 1 "
                ObjOLECmd.Parameters.AddWithValue("@LoginName", ObjEmployee.LoginName & "")
                ObjOLECmd.Parameters.AddWithValue("@LoginPassword", ObjEmployee.LoginPassword & "")
                ObjOLEReader = MyExecuteReader(ObjOLECmd)

                ' Only the first matching row is read. Any further row with the same login pair is
                ' ignored.
                If ObjOLEReader.Read = True Then
                    ObjEmployee.EmployeeId = ObjOLEReader.Item("EmployeeId")
                    ObjEmployee.EmployeeName = ObjOLEReader.Item("EmployeeName")
                    ObjEmployee.EmployeeCode = ObjOLEReader.Item("EmployeeCode")
                    ObjEmployee.CompanyId = ObjOLEReader.Item("CompanyId")
                    ObjEmployee.Designation = ObjOLEReader.Item("Designation")
                    ObjEmployee.Email = ObjOLEReader.Item("Email")
                    ObjEmployee.DepartmentId = ObjOLEReader.Item("DepartmentId")
                    ' DOJ, DOR and DOB pass through CStr and then CDate. A null in any of them
                    ' makes the conversion throw, which ends the copy with earlier fields already
                    ' assigned and puts the message in objError.
                    ObjEmployee.DOJ = CDate(CStr(ObjOLEReader.Item("DOJ")))
                    ObjEmployee.DOR = CDate(CStr(ObjOLEReader.Item("DOR")))
                    ObjEmployee.DOB = CDate(CStr(ObjOLEReader.Item("DOB")))
                    ObjEmployee.DeviceCode = ObjOLEReader.Item("EmployeeCodeInDevice")
                    ObjEmployee.EmployementType = ObjOLEReader.Item("EmployementType")
                    ObjEmployee.Status = ObjOLEReader.Item("Status")
                    ObjEmployee.LoginName = ObjOLEReader.Item("LoginName")
                    ObjEmployee.LoginPassword = ObjOLEReader.Item("LoginPassword")
                    ' A null HolidayGroup becomes -1 and a null IsRecieveNotification becomes 0,
                    ' so later code sees a number rather than DBNull. The And operator evaluates
                    ' both tests, but neither has side effects.
                    If IsDBNull(ObjOLEReader.Item("HolidayGroup")) = False And Not ObjOLEReader.Item("HolidayGroup") Is Nothing Then
                        ObjEmployee.HolidayGroup = ObjOLEReader.Item("HolidayGroup")
                    Else
                        ObjEmployee.HolidayGroup = -1
                    End If
                    If IsDBNull(ObjOLEReader.Item("IsRecieveNotification")) = False And Not ObjOLEReader.Item("IsRecieveNotification") Is Nothing Then
                        ObjEmployee.IsRecieveNotification = ObjOLEReader.Item("IsRecieveNotification")
                    Else
                        ObjEmployee.IsRecieveNotification = 0
                    End If
                End If
                ' The reader is closed before GetEmployeeDepartmentsList runs its own query on the
                ' shared connection. That helper calls setupDB and UnloadDB itself, and the
                ' Finally here then calls UnloadDB again. It runs even when no login matched,
                ' using whatever EmployeeId the caller supplied.
                ObjOLEReader.Close()
                GetEmployeeDepartmentsList(ObjEmployee, objError)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Maps a device code to the employee code. EmployeeCode is left unchanged when nothing
        ''' matches. The query has no RecordStatus test, so rows of any status are searched, and
        ''' with several matches the first row read wins.
        ''' </summary>
        Public Shared Sub GetEmployeeCodeByEmployeeDeviceCode(ByVal EmployeeDeviceCode As String, ByRef EmployeeCode As String, ByRef objError As ErrorObj)
            Try
                objError = New ErrorObj
                setupDB()
                Dim ObjOLECmd As OleDb.OleDbCommand
                Dim ObjOLEReader As OleDb.OleDbDataReader
                ObjOLECmd = New OleDb.OleDbCommand
                ObjOLECmd.CommandText = "select EmployeeCode from Employees where EmployeeCodeInDevice= ?"
                ObjOLECmd.Parameters.AddWithValue("@EmployeeCodeInDevice", EmployeeDeviceCode & "")
                ObjOLEReader = MyExecuteReader(ObjOLECmd)
                If ObjOLEReader.Read = True Then
                    EmployeeCode = ObjOLEReader.Item("EmployeeCode")
                End If
                ObjOLEReader.Close()
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Sets a new login password for one employee. The Integer id is written into the SQL text,
        ''' while the password is the only bound parameter. objError must already exist, because it
        ''' is written only on failure and is never created here.
        ''' </summary>
        Public Shared Sub ChangePassword(ByVal EmployeeId As Integer, ByVal Password As String, ByRef objError As ErrorObj)
            Try
                Dim ObjOLECmd As OleDb.OleDbCommand
                setupDB()
                ObjOLECmd = New OleDb.OleDbCommand("Update Employees set LoginPassword=? where EmployeeId=  " & EmployeeId & "")
                ObjOLECmd.Parameters.AddWithValue("@LoginPassword", Password & "")
                MyExecuteNonQuery(ObjOLECmd)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Inserts a new employee after validation and hands back the new id in
        ''' objEmployee.EmployeeId. Validation runs before setupDB because ValidateEmployee opens
        ''' and closes the connection itself. objErrorObj must be non-Nothing on entry, since its
        ''' Message is assigned straight away.
        ''' </summary>
        Public Shared Sub AddEmployee(ByRef objEmployee As Employee, ByRef objErrorObj As ErrorObj)
            Try
                Dim cmdAdd As OleDb.OleDbCommand
                Dim cmdSelectMaxCompanyId As OleDb.OleDbCommand
                Dim dtrMaxEmployeeId As OleDb.OleDbDataReader
                ' ValidateEmployee returns "" on success; any other text is both the error shown
                ' to the caller and the signal to stop. Exit Sub inside Try still runs the Finally
                ' block, so UnloadDB is called either way.
                objErrorObj.Message = ValidateEmployee(objEmployee)
                If objErrorObj.Message <> "" Then Exit Sub
                ' StringCode and NumericCode are filled from EmployeeCode here and stored with the
                ' row. The list queries below sort on StringCode and then NumericCode, so this
                ' call has to come before any insert or update that writes EmployeeCode.
                CommonFunctions.BreakStringIntoStringandNumber(objEmployee.EmployeeCode, objEmployee.StringCode, objEmployee.NumericCode)
                setupDB()
                ' Eleven ? markers are bound in order by the calls below: name, code, gender,
                ' designation, employment type, status, device code, string code, location, grade
                ' and team. The ids, the three dates formatted as yyyy-MM-dd, NumericCode,
                ' HolidayGroup and ShiftGroupId go into the text directly. Adding or moving a ?
                ' means moving its AddWithValue call to the same position.
                cmdAdd = New OleDb.OleDbCommand("Insert into torrania_Employees(EmployeeName,EmployeeCode,Gender,CompanyId,DepartmentId,Designation,CategoryId,EmployementType,Status,DOJ,DOR,DOC,EmployeeCodeInDevice,StringCode,NumericCode,Location,Grade,Team,HolidayGroup,ShiftGroupId) values(?,?,?,'" & CStr(objEmployee.CompanyId) & "','" & CStr(objEmployee.DepartmentId) & "',?,'" & CStr(objEmployee.CategoryId) & "',?,?,'" & objEmployee.DOJ.ToString("yyyy-MM-dd") & "','" & objEmployee.DOR.ToString("yyyy-MM-dd") & "','" & objEmployee.DOC.ToString("yyyy-MM-dd") & "',?,?," & objEmployee.NumericCode & " ,?,?,?," & objEmployee.HolidayGroup & "," & objEmployee.ShiftGroupId & ")")
                cmdAdd.Parameters.AddWithValue("@EmployeeName", Trim(objEmployee.EmployeeName))
                cmdAdd.Parameters.AddWithValue("@EmployeeCode", Trim(objEmployee.EmployeeCode))
                cmdAdd.Parameters.AddWithValue("@Gender", Trim(objEmployee.Gender))
                cmdAdd.Parameters.AddWithValue("@Designation", objEmployee.Designation & "")
                cmdAdd.Parameters.AddWithValue("@EmployementType", objEmployee.EmployementType & "")
                cmdAdd.Parameters.AddWithValue("@Status", objEmployee.Status & "")
                cmdAdd.Parameters.AddWithValue("@EmployeeCodeInDevice", Trim(objEmployee.DeviceCode))
                cmdAdd.Parameters.AddWithValue("@StringCode", objEmployee.StringCode & "")
                cmdAdd.Parameters.AddWithValue("@Location", objEmployee.Location & "")
                cmdAdd.Parameters.AddWithValue("@Grade", objEmployee.Grade & "")
                cmdAdd.Parameters.AddWithValue("@Team", objEmployee.Team & "")
                MyExecuteNonQuery(cmdAdd)
                ' The new id is taken as the largest EmployeeId once the insert has completed. If
                ' the reader returns no row, EmployeeId keeps the value it had before the call.
                cmdSelectMaxCompanyId = New OleDb.OleDbCommand("Select max(EmployeeId) From torrania_Employees")
                dtrMaxEmployeeId = MyExecuteReader(cmdSelectMaxCompanyId)

                If dtrMaxEmployeeId.Read Then
                    objEmployee.EmployeeId = dtrMaxEmployeeId.Item(0)
                End If
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Rewrites an existing employee's main fields, keyed by objEmployee.EmployeeId, after the
        ''' same validation AddEmployee uses. ValidateEmployee leaves this EmployeeId out of its
        ''' duplicate check, so keeping one's own code or device code passes.
        ''' </summary>
        Public Shared Sub UpdateEmployeeById(ByVal objEmployee As Employee, ByRef objErrorObj As ErrorObj)
            Try
                Dim cmdUpdate As OleDb.OleDbCommand
                objErrorObj.Message = ValidateEmployee(objEmployee)
                If objErrorObj.Message <> "" Then Exit Sub
                ' Recomputes StringCode and NumericCode so the stored sort keys follow any change
                ' to EmployeeCode.
                CommonFunctions.BreakStringIntoStringandNumber(objEmployee.EmployeeCode, objEmployee.StringCode, objEmployee.NumericCode)
                setupDB()
                ' The placeholders here run StringCode, name, code, gender, designation, status,
                ' employment type, device code, location, grade, team. Status and employment type
                ' are in the reverse of their AddEmployee order, and the parameter list below
                ' follows this text, not the insert.
                cmdUpdate = New OleDb.OleDbCommand("Update torrania_Employees set StringCode=?, NumericCode=" & objEmployee.NumericCode & ",   EmployeeName=?,EmployeeCode=?,Gender=?,CompanyId='" & CStr(objEmployee.CompanyId) & "',DepartmentId='" & CStr(objEmployee.DepartmentId) & "', Designation=?,CategoryId='" & CStr(objEmployee.CategoryId) & "',Status=?,EmployementType=?,DOJ='" & objEmployee.DOJ.ToString("yyyy-MM-dd") & "',DOR='" & objEmployee.DOR.ToString("yyyy-MM-dd") & "',DOC='" & objEmployee.DOC.ToString("yyyy-MM-dd") & "',EmployeeCodeInDevice=?,Location=? ,Grade=? ,Team=?,HolidayGroup=" & objEmployee.HolidayGroup & " ,ShiftGroupId=" & objEmployee.ShiftGroupId & " where EmployeeId=" & objEmployee.EmployeeId & "")
                cmdUpdate.Parameters.AddWithValue("@StringCode", objEmployee.StringCode & "")
                cmdUpdate.Parameters.AddWithValue("@EmployeeName", Trim(objEmployee.EmployeeName))
                cmdUpdate.Parameters.AddWithValue("@EmployeeCode", Trim(objEmployee.EmployeeCode))
                cmdUpdate.Parameters.AddWithValue("@Gender", objEmployee.Gender & "")
                cmdUpdate.Parameters.AddWithValue("@Designation", objEmployee.Designation & "")
                cmdUpdate.Parameters.AddWithValue("@Status", objEmployee.Status & "")
                cmdUpdate.Parameters.AddWithValue("@EmployementType", objEmployee.EmployementType & "")
                cmdUpdate.Parameters.AddWithValue("@EmployeeCodeInDevice", Trim(objEmployee.DeviceCode))
                cmdUpdate.Parameters.AddWithValue("@Location", objEmployee.Location & "")
                cmdUpdate.Parameters.AddWithValue("@Grade", objEmployee.Grade & "")
                cmdUpdate.Parameters.AddWithValue("@Team", objEmployee.Team & "")
                MyExecuteNonQuery(cmdUpdate)
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Writes the personal-detail columns for one employee with no validation. Every text value
        ''' is bound in the order of the ? markers. DOB goes in as a yyyy-MM-dd literal, so it is
        ''' always overwritten, whatever the caller left in it.
        ''' </summary>
        Public Shared Sub UpdateEmployeeotherDetailsById(ByVal objEmployee As Employee, ByRef objErrorObj As ErrorObj)
            Try
                Dim cmdUpdate As OleDb.OleDbCommand
                setupDB()
                cmdUpdate = New OleDb.OleDbCommand("Update torrania_Employees set FatherName=?, MotherName=?,ResidentialAddress=?,PermanentAddress=?,ContactNo=?,Email=?,DOB='" & objEmployee.DOB.ToString("yyyy-MM-dd") & "',PlaceOfBirth=?,Nomenee1=?,Nomenee2=?,Remarks=?,BloodGroup=? where EmployeeId=" & objEmployee.EmployeeId)
                cmdUpdate.Parameters.AddWithValue("@FatherName", objEmployee.FatherName & "")
                cmdUpdate.Parameters.AddWithValue("@MotherName", objEmployee.MotherName & "")
                cmdUpdate.Parameters.AddWithValue("@ResidentialAddress", objEmployee.ResidentialAddress & "")
                cmdUpdate.Parameters.AddWithValue("@PermanentAddress", objEmployee.PermanentAddress & "")
                cmdUpdate.Parameters.AddWithValue("@ContactNo", objEmployee.ContactNo & "")
                cmdUpdate.Parameters.AddWithValue("@Email", objEmployee.Email & "")
                cmdUpdate.Parameters.AddWithValue("@PlaceOfBirth", objEmployee.PlaceOfBirth & "")
                cmdUpdate.Parameters.AddWithValue("@Nomenee1", objEmployee.Nomenee1 & "")
                cmdUpdate.Parameters.AddWithValue("@Nomenee2", objEmployee.Nomenee2 & "")
                cmdUpdate.Parameters.AddWithValue("@Remarks", objEmployee.Remarks & "")
                cmdUpdate.Parameters.AddWithValue("@BloodGroup", objEmployee.BloodGroup & "")
                MyExecuteNonQuery(cmdUpdate)
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Reads the personal-detail columns back into objEmployee, with no RecordStatus test. If
        ''' several rows matched, the last one read would win. Only HolidayGroup (null becomes -1)
        ''' and BloodGroup (null becomes "") are null-guarded. A null in any other column raises a
        ''' cast error, reported in objErrorObj, with earlier fields already set.
        ''' </summary>
        Public Shared Sub GetEmployeeotherDetailsById(ByRef objEmployee As Employee, ByRef objErrorObj As ErrorObj)
            Try
                Dim cmdSelect As OleDb.OleDbCommand
                Dim dtrdata As OleDb.OleDbDataReader
                setupDB()

                cmdSelect = New OleDb.OleDbCommand("Select * From torrania_Employees where EmployeeId=" & objEmployee.EmployeeId)
                dtrdata = MyExecuteReader(cmdSelect)
                While dtrdata.Read
                    objEmployee.FatherName = dtrdata.Item("FatherName")
                    objEmployee.MotherName = dtrdata.Item("MotherName")
                    objEmployee.ResidentialAddress = dtrdata.Item("ResidentialAddress")
                    objEmployee.PermanentAddress = dtrdata.Item("PermanentAddress")
                    objEmployee.ContactNo = dtrdata.Item("ContactNo")
                    objEmployee.Email = dtrdata.Item("Email")
                    objEmployee.PlaceOfBirth = dtrdata.Item("PlaceOfBirth")
                    objEmployee.Nomenee1 = dtrdata.Item("Nomenee1")
                    objEmployee.Nomenee2 = dtrdata.Item("Nomenee2")
                    objEmployee.DOB = dtrdata.Item("DOB")
                    objEmployee.Remarks = dtrdata.Item("Remarks")
                    objEmployee.Location = dtrdata.Item("Location")
                    objEmployee.Grade = dtrdata.Item("Grade")
                    objEmployee.Team = dtrdata.Item("Team")
                    If IsDBNull(dtrdata.Item("HolidayGroup")) Then
                        objEmployee.HolidayGroup = -1
                    Else
                        objEmployee.HolidayGroup = dtrdata.Item("HolidayGroup")
                    End If
                    If IsDBNull(dtrdata.Item("BloodGroup")) Then
                        objEmployee.BloodGroup = ""
                    Else
                        objEmployee.BloodGroup = dtrdata.Item("BloodGroup")
                    End If
                End While

            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Sets one column to one value for each employee id in EmployeeList. UpdateName goes into
        ''' the SQL as the column name and each element as the id; only UpdateValue is bound. Each
        ''' id gets its own UPDATE, so if one fails, the ids before it stay updated and the rest are
        ''' skipped. The catch stores ex.ToString(), the full exception text rather than just the
        ''' message.
        ''' </summary>
        Public Shared Sub UpdateMultipleEmployee(ByVal EmployeeList As ArrayList, ByVal UpdateName As String, ByVal UpdateValue As String, ByRef objError As ErrorObj)
            Try
                Dim ObjOLECmd As OleDb.OleDbCommand
                setupDB()
                Dim i As Integer = 0
                ' An empty list runs no statement and leaves objError untouched.
                While EmployeeList.Count <> i
                    ObjOLECmd = New OleDb.OleDbCommand("Update torrania_Employees set " & UpdateName & "=? where EmployeeId=" & EmployeeList(i) & "")
                    ObjOLECmd.Parameters.AddWithValue("@UpdateValue", UpdateValue & "")
                    MyExecuteNonQuery(ObjOLECmd)
                    i = i + 1
                End While

            Catch ex As Exception
                objError.Message = ex.ToString()
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Soft-deletes an employee: RecordStatus becomes 0, the name gains a del_ prefix (for
        ''' example "Worker" becomes "del_Worker"), and both codes are set to 0. ValidateEmployee
        ''' rejects "0" as a code, so no live employee can share the zeroed values. A new ErrorObj
        ''' is created only on failure.
        ''' </summary>
        Public Shared Sub DeleteEmployeeById(ByVal EmployeeId As Integer, ByRef objError As ErrorObj)
            Try
                Dim ObjOLECmd As OleDb.OleDbCommand
                setupDB()
                ObjOLECmd = New OleDb.OleDbCommand("Update torrania_Employees set RecordStatus=0, EmployeeName= 'del_'+ EmployeeName , EmployeeCode=0 ,EmployeeCodeInDevice=0 where EmployeeId= " & EmployeeId & "")
                MyExecuteNonQuery(ObjOLECmd)
            Catch ex As Exception
                objError = New ErrorObj
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Same soft delete as DeleteEmployeeById, but selected by device code instead of id. Every
        ''' row holding that device code is changed, whatever its RecordStatus.
        ''' </summary>
        Public Shared Sub DeleteEmployeeByEmployeeDeviceCode(ByVal EmployeeDeviceCode As String, ByRef objError As ErrorObj)
            Try
                Dim ObjOLECmd As OleDb.OleDbCommand
                setupDB()
                ObjOLECmd = New OleDb.OleDbCommand("Update torrania_Employees set RecordStatus=0, EmployeeName= 'del_'+ EmployeeName , EmployeeCode=0 ,EmployeeCodeInDevice=0 where EmployeeCodeInDevice= ?")
                ObjOLECmd.Parameters.AddWithValue("@EmployeeCodeInDevice", EmployeeDeviceCode & "")
                MyExecuteNonQuery(ObjOLECmd)
            Catch ex As Exception
                objError = New ErrorObj
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Appends RecordList entries (Id = EmployeeId, Name = EmployeeName) for active employees
        ''' of the listed companies, sorted by name. ObjCompanyIdList is inserted as-is into
        ''' IN(...), so it must be comma-separated ids such as "1,3". The list is not cleared first
        ''' and must exist before the call.
        ''' </summary>
        Public Shared Sub GetEmployeeNamesList(ByRef objEmployeeList As ArrayList, ByVal ObjCompanyIdList As String, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim ObjOLECmd As OleDb.OleDbCommand
                Dim ObjOLEReader As OleDb.OleDbDataReader
                ObjOLECmd = New OleDb.OleDbCommand
                ObjOLECmd.CommandText = "select * from torrania_Employees where RecordStatus=1 and CompanyId In(" & ObjCompanyIdList & ") order by EmployeeName"
                ObjOLEReader = MyExecuteReader(ObjOLECmd)
                While ObjOLEReader.Read
                    ' A fresh RecordList is made for each row so every list entry is a separate
                    ' object. Setting the variable to Nothing afterwards does not affect the entry
                    ' already added.
                    Dim objRecordList As New RecordList
                    objRecordList.Id = ObjOLEReader.Item("EmployeeId")
                    objRecordList.Name = ObjOLEReader.Item("EmployeeName")
                    objEmployeeList.Add(objRecordList)
                    objRecordList = Nothing
                End While

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Loads the main fields of an active employee by id into objEmployee. A missing or
        ''' soft-deleted id copies nothing and sets no error. Null values are mapped as follows:
        ''' HolidayGroup becomes -1, login name and password become "", and IsRecieveNotification
        ''' becomes 0. Any other null column throws, and the message goes to objError.
        ''' </summary>
        Public Shared Sub GetEmployeeDetailsById(ByRef objEmployee As Employee, ByRef objError As ErrorObj)
            Try
                Dim ObjOLECmd As OleDb.OleDbCommand
                Dim ObjOLEReader As OleDb.OleDbDataReader
                setupDB()
                ObjOLECmd = New OleDb.OleDbCommand
                ObjOLECmd.CommandText = "select * from torrania_Employees where EmployeeId= " & objEmployee.EmployeeId & " and RecordStatus=1 "
                ObjOLEReader = MyExecuteReader(ObjOLECmd)
                If ObjOLEReader.Read = True Then
                    objEmployee.EmployeeName = ObjOLEReader.Item("EmployeeName")
                    objEmployee.EmployeeCode = ObjOLEReader.Item("EmployeeCode")
                    objEmployee.CompanyId = ObjOLEReader.Item("CompanyId")
                    objEmployee.DepartmentId = ObjOLEReader.Item("DepartmentId")
                    objEmployee.CategoryId = ObjOLEReader.Item("CategoryId")
                    objEmployee.DOJ = CDate(ObjOLEReader.Item("DOJ"))
                    objEmployee.DOR = CDate(ObjOLEReader.Item("DOR"))
                    objEmployee.DOC = CDate(ObjOLEReader.Item("DOC"))
                    objEmployee.Designation = ObjOLEReader.Item("Designation")
                    objEmployee.Status = ObjOLEReader.Item("Status")
                    objEmployee.DeviceCode = ObjOLEReader.Item("EmployeeCodeInDevice")
                    objEmployee.EmployementType = ObjOLEReader.Item("EmployementType")
                    objEmployee.Gender = ObjOLEReader.Item("Gender")
                    objEmployee.Remarks = ObjOLEReader.Item("Remarks")
                    objEmployee.Location = ObjOLEReader.Item("Location")
                    objEmployee.Grade = ObjOLEReader.Item("Grade")
                    objEmployee.Team = ObjOLEReader.Item("Team")
                    objEmployee.Email = ObjOLEReader.Item("Email")
                    objEmployee.ShiftGroupId = ObjOLEReader.Item("ShiftGroupId")
                    If IsDBNull(ObjOLEReader.Item("HolidayGroup")) Then
                        objEmployee.HolidayGroup = -1
                    Else
                        objEmployee.HolidayGroup = CInt(ObjOLEReader.Item("HolidayGroup"))
                    End If
                    If IsDBNull(ObjOLEReader.Item("LoginName")) = False Then
                        objEmployee.LoginName = ObjOLEReader.Item("LoginName")
                    Else
                        objEmployee.LoginName = ""
                    End If
                    If IsDBNull(ObjOLEReader.Item("LoginPassword")) = False Then
                        objEmployee.LoginPassword = ObjOLEReader.Item("LoginPassword")
                    Else
                        objEmployee.LoginPassword = ""
                    End If

                    If IsDBNull(ObjOLEReader.Item("IsRecieveNotification")) = False And Not ObjOLEReader.Item("IsRecieveNotification") Is Nothing Then
                        objEmployee.IsRecieveNotification = ObjOLEReader.Item("IsRecieveNotification")
                    Else
                        objEmployee.IsRecieveNotification = 0
                    End If
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the default view of all active employees in the listed companies, sorted by
        ''' name, using the SQL text in vw_EmployeeDetails wrapped as derived table a. When AccessI
        ''' is False, a CompanyIsVisible&lt;&gt;CInt(False) test is added; CInt(False) is 0, so the
        ''' clause reads CompanyIsVisible&lt;&gt;0. When AccessI is True, employees of all listed
        ''' companies are returned.
        ''' </summary>
        Public Shared Sub GetEmployeeDetails(ByRef objdataview As DataView, ByVal ObjCompanyIdList As String, ByVal AccessI As Boolean, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim ObjOLECmd As OleDb.OleDbCommand
                Dim ObjDataSet As DataSet
                ObjOLECmd = New OleDb.OleDbCommand
                If Not AccessI Then
                    ObjOLECmd.CommandText = "select * from  ( " & vw_EmployeeDetails & " )  a  where RecordStatus=1 and CompanyId In(" & ObjCompanyIdList & ")and CompanyIsVisible<>" & CInt(AccessI) & " order by EmployeeName"
                Else
                    ObjOLECmd.CommandText = "select * from  ( " & vw_EmployeeDetails & " )  a  where RecordStatus=1 and CompanyId In(" & ObjCompanyIdList & ") order by EmployeeName"
                End If
                ObjDataSet = New DataSet
                MyFill(ObjOLECmd, ObjDataSet)
                ' Tables(0) is the only table of the new DataSet. Its DefaultView is returned with
                ' no extra sort or row filter beyond the SQL ORDER BY.
                objdataview = ObjDataSet.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Like GetEmployeeNamesList, but reads through vw_EmployeeDetails with the AccessI
        ''' visibility rule and orders by EmployeeCode. Each entry's Name is "code : name", so code
        ''' E7 and name Worker give "E7 : Worker".
        ''' </summary>
        Public Shared Sub GetEmployeeCodeList(ByRef objEmployeeList As ArrayList, ByVal ObjCompanyIdList As String, ByVal AccessI As Boolean, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim ObjOLECmd As OleDb.OleDbCommand
                Dim ObjOLEReader As OleDb.OleDbDataReader
                ObjOLECmd = New OleDb.OleDbCommand
                If AccessI = False Then
                    ObjOLECmd.CommandText = "select * from ( " & vw_EmployeeDetails & " )  a  where  RecordStatus=1 and CompanyId In(" & ObjCompanyIdList & ") and CompanyIsVisible<>" & CInt(AccessI) & " order by EmployeeCode"
                Else
                    ObjOLECmd.CommandText = "select * from ( " & vw_EmployeeDetails & " )  a  where RecordStatus=1 and CompanyId In(" & ObjCompanyIdList & ") order by EmployeeCode"
                End If
                ObjOLEReader = MyExecuteReader(ObjOLECmd)
                While ObjOLEReader.Read
                    Dim objRecordList As New RecordList
                    objRecordList.Id = ObjOLEReader.Item("EmployeeId")
                    objRecordList.Name = ObjOLEReader.Item("EmployeeCode") & " : " & ObjOLEReader.Item("EmployeeName")
                    objEmployeeList.Add(objRecordList)
                    objRecordList = Nothing
                End While
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Lists department heads from the SQL text in vw_DepartmentHeadDetails. FilterExpression
        ''' is the whole WHERE condition, so it must be a complete predicate such as
        ''' "DepartmentId=4". An empty string leaves "where  order by", which the database cannot
        ''' parse, and the error goes to objError.
        ''' </summary>
        Public Shared Sub GetDepartmentHeadListByDepartmentId(ByRef objEmployeeList As ArrayList, ByVal FilterExpression As String, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim ObjOLECmd As OleDb.OleDbCommand
                Dim ObjOLEReader As OleDb.OleDbDataReader
                ObjOLECmd = New OleDb.OleDbCommand
                ObjOLECmd.CommandText = "select * from ( " & vw_DepartmentHeadDetails & " )  a   where " & FilterExpression & " order by EmployeeCode"
                ObjOLEReader = MyExecuteReader(ObjOLECmd)
                While ObjOLEReader.Read
                    Dim objRecordList As New RecordList
                    objRecordList.Id = ObjOLEReader.Item("EmployeeId")
                    objRecordList.Name = ObjOLEReader.Item("EmployeeCode") & " : " & ObjOLEReader.Item("EmployeeName")
                    objEmployeeList.Add(objRecordList)
                    objRecordList = Nothing
                End While
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Same output as GetEmployeeCodeList, narrowed by FilterExpression. The filter is joined
        ''' with " and " after the company and visibility tests, so it must be a complete predicate;
        ''' "1=1" applies no extra filter.
        ''' </summary>
        Public Shared Sub GetEmployeeCodeListWithFilterExpression(ByRef objEmployeeList As ArrayList, ByVal ObjCompanyIdList As String, ByVal AccessI As Boolean, ByRef objError As ErrorObj, ByVal FilterExpression As String)
            Try
                setupDB()
                Dim ObjOLECmd As OleDb.OleDbCommand
                Dim ObjOLEReader As OleDb.OleDbDataReader
                ObjOLECmd = New OleDb.OleDbCommand
                If AccessI = False Then
                    ObjOLECmd.CommandText = "select * from ( " & vw_EmployeeDetails & " )  a  where  RecordStatus=1 and CompanyId In(" & ObjCompanyIdList & ") and CompanyIsVisible<>" & CInt(AccessI) & " and " & FilterExpression & " order by EmployeeCode"
                Else
                    ObjOLECmd.CommandText = "select * from ( " & vw_EmployeeDetails & " )  a  where RecordStatus=1 and CompanyId In(" & ObjCompanyIdList & ") and " & FilterExpression & " order by EmployeeCode"
                End If
                ObjOLEReader = MyExecuteReader(ObjOLECmd)
                While ObjOLEReader.Read
                    Dim objRecordList As New RecordList
                    objRecordList.Id = ObjOLEReader.Item("EmployeeId")
                    objRecordList.Name = ObjOLEReader.Item("EmployeeCode") & " : " & ObjOLEReader.Item("EmployeeName")
                    objEmployeeList.Add(objRecordList)
                    objRecordList = Nothing
                End While
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Fills the caller's DataSet dsSet directly instead of a new one. Rows come from
        ''' vw_EmployeeDetails, filtered by company list, the AccessI visibility rule and
        ''' FilterExperession, and ordered by EmployeeCode.
        ''' </summary>
        Public Shared Sub GetEmployeeDetailsInDataset(ByRef dsSet As DataSet, ByVal ObjCompanyIdList As String, ByVal AccessI As Boolean, ByVal FilterExperession As String, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim ObjOLECmd As OleDb.OleDbCommand
                ObjOLECmd = New OleDb.OleDbCommand
                If Not AccessI Then
                    ObjOLECmd.CommandText = "select * from ( " & vw_EmployeeDetails & " )  a  where RecordStatus=1 and CompanyId In(" & ObjCompanyIdList & ")and CompanyIsVisible<>" & CInt(AccessI) & " and " & FilterExperession & " order by EmployeeCode "
                Else
                    ObjOLECmd.CommandText = "select * from ( " & vw_EmployeeDetails & " )  a  where RecordStatus=1 and CompanyId In(" & ObjCompanyIdList & ")and " & FilterExperession & " order by EmployeeCode "
                End If
                MyFill(ObjOLECmd, dsSet)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns a view of filtered active employees ordered by StringCode and then NumericCode,
        ''' both in the direction AscDesc gives. AscDesc needs its leading space because it is glued
        ''' onto the column name: the default " asc" yields "order by StringCode asc ,NumericCode
        ''' asc", and " desc" reverses both keys. The Object result is always ""; data comes back
        ''' only through objdataview and objError.
        ''' </summary>
        Public Shared Function GetEmployeeDetailsWithFilterExperession(ByRef objdataview As DataView, ByVal ObjCompanyIdList As String, ByVal AccessI As Boolean, ByVal FilterExperession As String, ByRef objError As ErrorObj, Optional ByVal AscDesc As String = " asc") As Object
            Try
                setupDB()
                Dim ObjOLECmd As OleDb.OleDbCommand
                Dim ObjDataSet As DataSet
                ObjOLECmd = New OleDb.OleDbCommand
                If Not AccessI Then
                    ObjOLECmd.CommandText = "select * from  ( " & vw_EmployeeDetails & " )  a  where RecordStatus=1 and CompanyId In(" & ObjCompanyIdList & ")and CompanyIsVisible<>" & CInt(AccessI) & " and " & FilterExperession & " order by StringCode" & AscDesc & " ,NumericCode " & AscDesc
                Else
                    ObjOLECmd.CommandText = "select * from  ( " & vw_EmployeeDetails & " )  a  where RecordStatus=1 and CompanyId In(" & ObjCompanyIdList & ")and " & FilterExperession & " order by StringCode" & AscDesc & " ,NumericCode " & AscDesc
                End If
                ObjDataSet = New DataSet
                MyFill(ObjOLECmd, ObjDataSet)
                objdataview = ObjDataSet.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
            Return ""
        End Function



        ''' <summary>
        ''' Builds one Employee per active, filtered row, ordered by StringCode and then
        ''' NumericCode, and appends it to arrObjList, which must already exist. Status is read from
        ''' the view's EmployeesStatus column. No null checks are made, so a null in any mapped
        ''' column throws, leaving the employees built so far in the list and the message in
        ''' objError.
        ''' </summary>
        Public Shared Sub GetEmployeeDetailsInArraylist(ByVal ObjCompanyIdList As String, ByVal AccessI As Boolean, ByVal FilterExpression As String, ByRef arrObjList As ArrayList, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim ObjOLECmd As OleDb.OleDbCommand
                Dim ObjDataSet As DataSet
                ObjOLECmd = New OleDb.OleDbCommand

                If Not AccessI Then
                    ObjOLECmd.CommandText = "select * from ( " & vw_EmployeeDetails & " )  a  where RecordStatus=1 and CompanyId In(" & ObjCompanyIdList & ") and CompanyIsVisible<>" & CInt(AccessI) & " and " & FilterExpression & " order by StringCode,NumericCode "
                Else
                    ObjOLECmd.CommandText = "select * from ( " & vw_EmployeeDetails & " )  a  where RecordStatus=1 and CompanyId In(" & ObjCompanyIdList & ") and " & FilterExpression & " order by StringCode,NumericCode "
                End If

                ObjDataSet = New DataSet
                MyFill(ObjOLECmd, ObjDataSet)
                Dim i = 0
                ' Rows are walked by index. Each pass creates a fresh Employee, so the list
                ' entries are independent objects.
                While i < ObjDataSet.Tables(0).Rows.Count

                    Dim objEmployee1 As New Employee
                    objEmployee1.EmployeeCode = ObjDataSet.Tables(0).Rows(i)("EmployeeCode")
                    objEmployee1.EmployeeName = ObjDataSet.Tables(0).Rows(i)("EmployeeName")
                    objEmployee1.EmployementType = ObjDataSet.Tables(0).Rows(i)("EmployementType")
                    objEmployee1.Designation = ObjDataSet.Tables(0).Rows(i)("Designation")
                    objEmployee1.Location = ObjDataSet.Tables(0).Rows(i)("Location")
                    objEmployee1.Grade = ObjDataSet.Tables(0).Rows(i)("Grade")
                    objEmployee1.Team = ObjDataSet.Tables(0).Rows(i)("Team")
                    objEmployee1.Status = ObjDataSet.Tables(0).Rows(i)("EmployeesStatus")
                    objEmployee1.DepartmentSName = ObjDataSet.Tables(0).Rows(i)("DepartmentSName")
                    objEmployee1.CategorySName = ObjDataSet.Tables(0).Rows(i)("CategorySName")
                    objEmployee1.CompanySName = ObjDataSet.Tables(0).Rows(i)("CompanySName")
                    objEmployee1.CompanyAddress = ObjDataSet.Tables(0).Rows(i)("CompanyAddress")
                    objEmployee1.EmployeeId = ObjDataSet.Tables(0).Rows(i)("EmployeeId")
                    objEmployee1.DepartmentId = ObjDataSet.Tables(0).Rows(i)("DepartmentId")
                    objEmployee1.CompanyId = ObjDataSet.Tables(0).Rows(i)("CompanyId")
                    objEmployee1.DOJ = CDate(ObjDataSet.Tables(0).Rows(i)("DOJ"))
                    objEmployee1.DOC = CDate(ObjDataSet.Tables(0).Rows(i)("DOC"))
                    objEmployee1.DOR = CDate(ObjDataSet.Tables(0).Rows(i)("DOR"))
                    objEmployee1.DeviceCode = ObjDataSet.Tables(0).Rows(i)("EmployeeCodeInDevice")
                    objEmployee1.DOB = CDate(ObjDataSet.Tables(0).Rows(i)("DOB"))
                    objEmployee1.Email = ObjDataSet.Tables(0).Rows(i)("Email")
                    objEmployee1.ContactNo = ObjDataSet.Tables(0).Rows(i)("ContactNo")
                    objEmployee1.FatherName = ObjDataSet.Tables(0).Rows(i)("FatherName")
                    objEmployee1.Gender = ObjDataSet.Tables(0).Rows(i)("Gender")
                    objEmployee1.MotherName = ObjDataSet.Tables(0).Rows(i)("MotherName")
                    objEmployee1.Nomenee1 = ObjDataSet.Tables(0).Rows(i)("Nomenee1")
                    objEmployee1.Nomenee2 = ObjDataSet.Tables(0).Rows(i)("Nomenee2")
                    objEmployee1.PermanentAddress = ObjDataSet.Tables(0).Rows(i)("PermanentAddress")
                    objEmployee1.PlaceOfBirth = ObjDataSet.Tables(0).Rows(i)("PlaceOfBirth")
                    objEmployee1.ResidentialAddress = ObjDataSet.Tables(0).Rows(i)("ResidentialAddress")
                    objEmployee1.Remarks = ObjDataSet.Tables(0).Rows(i)("Remarks")
                    arrObjList.Add(objEmployee1)
                    objEmployee1 = Nothing
                    i = i + 1
                End While
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Appends each distinct Designation, sorted, to DesignationList; an empty designation is
        ''' kept if one is stored. objError.Message is cleared first, so objError must exist. On
        ''' failure it holds ex.ToString().
        ''' </summary>
        Public Shared Sub GetDesignationFromEmployee(ByVal DesignationList As ArrayList, ByRef objError As ErrorObj)
            objError.Message = ""
            Try
                setupDB()
                Dim ObjOLECmd As OleDb.OleDbCommand
                Dim ObjOLEReader As OleDb.OleDbDataReader
                ObjOLECmd = New OleDb.OleDbCommand("Select distinct Designation from Employees order by Designation")
                ObjOLEReader = MyExecuteReader(ObjOLECmd)
                While ObjOLEReader.Read()
                    DesignationList.Add(CStr(ObjOLEReader.Item("Designation")))
                End While
            Catch ex As Exception
                objError.Message = ex.ToString()
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Same as GetDesignationFromEmployee but for Location, with empty locations excluded by
        ''' the Location&lt;&gt;'' test.
        ''' </summary>
        Public Shared Sub GetLocationFromEmployee(ByVal LocationList As ArrayList, ByRef objError As ErrorObj)
            objError.Message = ""
            Try
                setupDB()
                Dim ObjOLECmd As OleDb.OleDbCommand
                Dim ObjOLEReader As OleDb.OleDbDataReader
                ObjOLECmd = New OleDb.OleDbCommand("Select distinct Location from Employees where Location<>'' order by Location")
                ObjOLEReader = MyExecuteReader(ObjOLECmd)
                While ObjOLEReader.Read()
                    LocationList.Add(CStr(ObjOLEReader.Item("Location")))
                End While
            Catch ex As Exception
                objError.Message = ex.ToString()
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Appends distinct non-empty Grade values, sorted, to GradeList.
        ''' </summary>
        Public Shared Sub GetGradeFromEmployee(ByVal GradeList As ArrayList, ByRef objError As ErrorObj)
            objError.Message = ""
            Try
                setupDB()
                Dim ObjOLECmd As OleDb.OleDbCommand
                Dim ObjOLEReader As OleDb.OleDbDataReader
                ObjOLECmd = New OleDb.OleDbCommand("Select distinct Grade from Employees where Grade<>'' order by Grade")
                ObjOLEReader = MyExecuteReader(ObjOLECmd)
                While ObjOLEReader.Read()
                    GradeList.Add(CStr(ObjOLEReader.Item("Grade")))
                End While
            Catch ex As Exception
                objError.Message = ex.ToString()
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Appends distinct non-empty Team values. The missing space before order by in the SQL
        ''' text still parses, because the closing quote ends the literal.
        ''' </summary>
        Public Shared Sub GetTeamFromEmployee(ByVal TeamList As ArrayList, ByRef objError As ErrorObj)
            objError.Message = ""
            Try
                setupDB()
                Dim ObjOLECmd As OleDb.OleDbCommand
                Dim ObjOLEReader As OleDb.OleDbDataReader
                ObjOLECmd = New OleDb.OleDbCommand("Select distinct Team from Employees where Team<>''order by Team")
                ObjOLEReader = MyExecuteReader(ObjOLECmd)
                While ObjOLEReader.Read()
                    TeamList.Add(CStr(ObjOLEReader.Item("Team")))
                End While
            Catch ex As Exception
                objError.Message = ex.ToString()
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Appends distinct employment types in sorted order. Unlike the three lists above, empty
        ''' values are kept and objError.Message is not cleared first.
        ''' </summary>
        Public Shared Sub GetEmployeementTypeFromEmployee(ByVal EmployeementTypeList As ArrayList, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim ObjOLECmd As OleDb.OleDbCommand
                Dim ObjOLEReader As OleDb.OleDbDataReader
                ObjOLECmd = New OleDb.OleDbCommand("Select distinct EmployementType from Employees order by EmployementType ")
                ObjOLEReader = MyExecuteReader(ObjOLECmd)
                While ObjOLEReader.Read()
                    EmployeementTypeList.Add(CStr(ObjOLEReader.Item("EmployementType")))
                End While
            Catch ex As Exception
                objError.Message = ex.ToString()
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Checks an Employee before insert or update, returning "" when it passes or else the
        ''' first failing message. Checks run in order, so a name of "  " stops at the first test
        ''' before any code is examined. Length limits compare the untrimmed text with &gt;, so 250
        ''' name characters and 50 code characters still pass.
        ''' </summary>
        Public Shared Function ValidateEmployee(ByVal objEmployee As Employee) As String
            If Trim(objEmployee.EmployeeName) = "" Then
                Return "Please enter Employee Full Name."
            ElseIf Len(objEmployee.EmployeeName) > 250 Then
                Return "Please enter Employee Full Name with less than 250 characters."
            ElseIf Trim(objEmployee.EmployeeCode) = "" Then
                Return "Please enter Employee Code ."
            ElseIf Len(objEmployee.EmployeeCode) > 50 Then
                Return "Please enter Employee Code with less than 50 characters."
            ElseIf Trim(objEmployee.EmployeeCode) = "0" Then
                Return "Employee Code Can't be '0'."
            ElseIf Trim(objEmployee.DeviceCode) = "" Then
                Return "Please enter Device Code ."
            ElseIf Trim(objEmployee.DeviceCode) = "0" Then
                Return "Device Code Can't be '0'."
            ElseIf CommonFunctions.ValidateNumeric(objEmployee.DeviceCode) = "0" Then
                Return "Please enter Device Code Numeric only."
            ElseIf Trim(objEmployee.EmployementType) = "" Then
                Return "Please enter Employment Type ."
            ElseIf CheckSpecialCharacters(objEmployee.EmployeeName) Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            ElseIf CheckSpecialCharacters(objEmployee.EmployeeCode) Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            Else
                ' Once the field checks pass, the database is consulted. Any other active employee
                ' (different EmployeeId) with the same trimmed code or device code counts as a
                ' duplicate. An EmployeeId of 0 excludes no row with a positive id.
                Try
                    setupDB()
                    Dim cmdTest As OleDb.OleDbCommand
                    Dim dtrEmployee As OleDb.OleDbDataReader
                    cmdTest = New OleDb.OleDbCommand("Select EmployeeId From torrania_Employees Where ( EmployeeCode=  '" & Trim(objEmployee.EmployeeCode) & "' or EmployeeCodeInDevice='" & Trim(objEmployee.DeviceCode) & "' ) and EmployeeId <> " & objEmployee.EmployeeId & " and RecordStatus=1 ")
                    dtrEmployee = MyExecuteReader(cmdTest)
                    If dtrEmployee.Read Then
                        Return "Employee Code or Device Code already exists."
                    Else
                        ' With no clash found, inactive rows (RecordStatus = 0) of other employees
                        ' that still hold this device code are deleted outright, so a successful
                        ' validation also changes data. This runs on every successful call,
                        ' including those from UpdateEmployeeById.
                        cmdTest = New OleDb.OleDbCommand("Delete  From torrania_Employees where EmployeeCodeInDevice='" & Trim(objEmployee.DeviceCode) & "'  and EmployeeId <> " & objEmployee.EmployeeId & " and RecordStatus=0 ")
                        MyExecuteNonQuery(cmdTest)
                    End If
                Catch ex As Exception
                    ' Database errors come back as the returned message, so callers treat them
                    ' like a failed check. Finally closes the connection before AddEmployee or
                    ' UpdateEmployeeById reopens it.
                    Return ex.Message
                Finally
                    UnloadDB(False)
                End Try
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Builds a name list like GetEmployeeNamesList, but with no company restriction.
        ''' FilterExpression must be a complete predicate, joined after RecordStatus=1.
        ''' </summary>
        Public Shared Sub GetEmployeeNamesListByFilterExpression(ByRef objEmployeeList As ArrayList, ByVal FilterExpression As String, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim ObjOLECmd As OleDb.OleDbCommand
                Dim ObjOLEReader As OleDb.OleDbDataReader
                ObjOLECmd = New OleDb.OleDbCommand
                ObjOLECmd.CommandText = "select * from Employees where RecordStatus=1 and " & FilterExpression & " order by EmployeeName"
                ObjOLEReader = MyExecuteReader(ObjOLECmd)
                While ObjOLEReader.Read
                    Dim objRecordList As New RecordList
                    objRecordList.Id = ObjOLEReader.Item("EmployeeId")
                    objRecordList.Name = ObjOLEReader.Item("EmployeeName")
                    objEmployeeList.Add(objRecordList)
                    objRecordList = Nothing
                End While

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Resolves a device code to an active employee's id, and optionally the name and company;
        ''' when none exists, one is created through ImportEmployee. EmployeeId is reset to 0 and
        ''' objError replaced on entry, so 0 after the call means neither the lookup nor the
        ''' creation produced an id.
        ''' </summary>
        Public Shared Sub getEmployeeIdbyDeviceCode(ByVal DeviceCode As String, ByVal LoginUserId As Integer, ByRef EmployeeId As Integer, ByRef objError As ErrorObj, Optional ByRef EmployeeName As String = "", Optional ByRef CompanyId As Integer = 0)
            EmployeeId = 0
            objError = New ErrorObj
            objError.Message = ""
            Try
                setupDB()
                Dim cmdTest As OleDb.OleDbCommand
                Dim dtrEmployee As OleDb.OleDbDataReader
                cmdTest = New OleDb.OleDbCommand("Select EmployeeId,CompanyId, EmployeeName From Employees Where EmployeeCodeInDevice=?  and RecordStatus=1 ")
                cmdTest.Parameters.AddWithValue("@EmployeeCodeInDevice", Trim(DeviceCode))
                dtrEmployee = MyExecuteReader(cmdTest)
                If dtrEmployee.Read Then
                    EmployeeId = dtrEmployee.Item("EmployeeId")
                    EmployeeName = dtrEmployee.Item("EmployeeName")
                    CompanyId = dtrEmployee.Item("CompanyId")
                End If
                ' The new employee uses the device code as code, name and device code. Company,
                ' department and category are all "Default", type "Permanent", gender "Male",
                ' status "Working" and HolidayGroup -1. ImportEmployee finds or creates the three
                ' "Default" masters and then calls AddEmployee, which sets EmployeeId.
                If EmployeeId = 0 Then
                    Dim objEmployee1 As New Employee
                    objEmployee1.EmployeeCode = Trim(DeviceCode)
                    objEmployee1.EmployeeName = Trim(DeviceCode)
                    objEmployee1.DeviceCode = Trim(DeviceCode)
                    objEmployee1.CompanySName = "Default"
                    objEmployee1.DepartmentSName = "Default"
                    objEmployee1.CategorySName = "Default"
                    objEmployee1.EmployementType = "Permanent"
                    objEmployee1.Gender = "Male"
                    objEmployee1.Status = "Working"
                    objEmployee1.Designation = ""
                    objEmployee1.HolidayGroup = -1
                    ' ImportEmployee's returned text is stored as the error message; "" means
                    ' success.
                    objError.Message = ImportEmployee(objEmployee1, LoginUserId)
                    EmployeeId = objEmployee1.EmployeeId
                End If
                dtrEmployee.Close()
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>
        ''' Returns biometric rows (EmployeeId, BioType, BioVersion, BioId, Bio) matching
        ''' FilterExperession, which forms the whole WHERE clause; for example, "EmployeeId=12"
        ''' returns that employee's rows. The return value is always "".
        ''' </summary>
        Public Shared Function GetEmployeeBioWithFilterExperession(ByRef objdataview As DataView, ByVal FilterExperession As String, ByRef objError As ErrorObj) As Object
            Try
                setupDB()
                Dim ObjOLECmd As New OleDb.OleDbCommand
                ObjOLECmd.CommandText = "SELECT torrania_EmployeesBio.EmployeeId, torrania_EmployeesBio.BioType, torrania_EmployeesBio.BioVersion, torrania_EmployeesBio.BioId, torrania_EmployeesBio.Bio FROM torrania_EmployeesBio where " & FilterExperession
                Dim ObjDataSet As New DataSet
                MyFill(ObjOLECmd, ObjDataSet)
                objdataview = ObjDataSet.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Returns a view of active employees with their device enrolment data: RFID number, device
        ''' password, device group, and subquery counts of Fingerprint and Face rows. Companies come
        ''' from ObjCompanyIdList with the AccessI visibility rule. FilterExperession narrows the
        ''' rows further, and they sort by StringCode and then NumericCode in the AscDesc direction.
        ''' </summary>
        Public Shared Function GetEmployeeBioDetailsWithFilterExperession(ByRef objdataview As DataView, ByVal ObjCompanyIdList As String, ByVal AccessI As Boolean, ByVal FilterExperession As String, ByRef objError As ErrorObj, ByVal IsListAllEmployeesWithBioDetails As Boolean, Optional ByVal AscDesc As String = " asc") As Object
            Try
                setupDB()
                ' Appends a test excluding device codes T1, T2 and T3 to the caller's filter.
                ' FilterExperession must therefore already be a complete predicate ("1=1" works).
                ' Column names in it must be table-qualified wherever the joined tables share a
                ' name.
                FilterExperession = FilterExperession & " and torrania_Employees.EmployeeCodeInDevice not in('T1','T2','T3')"
                Dim ObjOLECmd As OleDb.OleDbCommand
                Dim ObjDataSet As DataSet
                ObjOLECmd = New OleDb.OleDbCommand

                Dim FilterSQL As String
                FilterSQL = ""
                If Not AccessI Then
                    ' For the two provider names compared here, the SELECT has no TOP; for any
                    ' other provider it begins with TOP 9999999. The SELECT later sits inside a
                    ' derived table with its own ORDER BY, which some SQL engines reject unless
                    ' TOP is given. Rows past the 9,999,999th would be dropped.
                    If DatabaseConnection.objOLEConnection.Provider = "OraOLEDB.Oracle" Or DatabaseConnection.objOLEConnection.Provider = "PGNP.1" Then
                        FilterSQL = " SELECT  torrania_Employees.EmployeeId, torrania_Employees.EmployeeName, torrania_Employees.EmployeeCode, torrania_Employees.StringCode, torrania_Employees.NumericCode, torrania_Companies.CompanySName, torrania_Departments.DepartmentSName, torrania_Categories.CategorySName, torrania_Employees.EmployeeCodeInDevice, torrania_Employees.EmployeeRFIDNumber, torrania_Employees.EmployeeDevicePassword, torrania_Employees.EmployeeDevicePassword AS DevicePassword, torrania_Employees.EmployeeDeviceGroup, (Select Count(1) from torrania_EmployeesBio where torrania_EmployeesBio.EmployeeId=torrania_Employees.EmployeeId and BioType='Fingerprint') AS FPCount, (Select Count(1) from torrania_EmployeesBio where torrania_EmployeesBio.EmployeeId=torrania_Employees.EmployeeId and BioType='Face') AS FaceCount, torrania_Categories.CategoryId,  torrania_Departments.DepartmentId, torrania_Employees.RecordStatus, torrania_Employees.EmployementType, torrania_Employees.Status FROM ((torrania_Employees INNER JOIN torrania_Companies ON torrania_Employees.CompanyId = torrania_Companies.CompanyId) INNER JOIN torrania_Departments ON torrania_Employees.DepartmentId = torrania_Departments.DepartmentId) INNER JOIN torrania_Categories ON torrania_Employees.CategoryId = torrania_Categories.CategoryId where torrania_Employees.RecordStatus=1 and torrania_Companies.CompanyId In(" & ObjCompanyIdList & ") and CompanyIsVisible<>" & CInt(AccessI) & " and " & FilterExperession
                    Else
                        FilterSQL = " SELECT top 9999999 torrania_Employees.EmployeeId, torrania_Employees.EmployeeName, torrania_Employees.EmployeeCode, torrania_Employees.StringCode, torrania_Employees.NumericCode, torrania_Companies.CompanySName, torrania_Departments.DepartmentSName, torrania_Categories.CategorySName, torrania_Employees.EmployeeCodeInDevice, torrania_Employees.EmployeeRFIDNumber, torrania_Employees.EmployeeDevicePassword, torrania_Employees.EmployeeDevicePassword AS DevicePassword, torrania_Employees.EmployeeDeviceGroup, (Select Count(1) from torrania_EmployeesBio where torrania_EmployeesBio.EmployeeId=torrania_Employees.EmployeeId and BioType='Fingerprint') AS FPCount, (Select Count(1) from torrania_EmployeesBio where torrania_EmployeesBio.EmployeeId=torrania_Employees.EmployeeId and BioType='Face') AS FaceCount, torrania_Categories.CategoryId,  torrania_Departments.DepartmentId, torrania_Employees.RecordStatus, torrania_Employees.EmployementType, torrania_Employees.Status FROM ((torrania_Employees INNER JOIN torrania_Companies ON torrania_Employees.CompanyId = torrania_Companies.CompanyId) INNER JOIN torrania_Departments ON torrania_Employees.DepartmentId = torrania_Departments.DepartmentId) INNER JOIN torrania_Categories ON torrania_Employees.CategoryId = torrania_Categories.CategoryId where torrania_Employees.RecordStatus=1 and torrania_Companies.CompanyId In(" & ObjCompanyIdList & ") and CompanyIsVisible<>" & CInt(AccessI) & " and " & FilterExperession
                    End If
                Else
                    ' With AccessI True, the same two SELECT forms are used without the
                    ' CompanyIsVisible test.
                    If DatabaseConnection.objOLEConnection.Provider = "OraOLEDB.Oracle" Or DatabaseConnection.objOLEConnection.Provider = "PGNP.1" Then
                        FilterSQL = " SELECT   torrania_Employees.EmployeeId, torrania_Employees.EmployeeName, torrania_Employees.EmployeeCode, torrania_Employees.StringCode, torrania_Employees.NumericCode, torrania_Companies.CompanySName, torrania_Departments.DepartmentSName, torrania_Categories.CategorySName, torrania_Employees.EmployeeCodeInDevice, torrania_Employees.EmployeeRFIDNumber,  torrania_Employees.EmployeeDevicePassword, torrania_Employees.EmployeeDevicePassword AS DevicePassword, torrania_Employees.EmployeeDeviceGroup, (Select Count(1) from torrania_EmployeesBio where torrania_EmployeesBio.EmployeeId=torrania_Employees.EmployeeId and BioType='Fingerprint') AS FPCount, (Select Count(1) from torrania_EmployeesBio where torrania_EmployeesBio.EmployeeId=torrania_Employees.EmployeeId and BioType='Face') AS FaceCount, torrania_Categories.CategoryId, torrania_Departments.DepartmentId, torrania_Employees.RecordStatus, torrania_Employees.EmployementType, torrania_Employees.Status FROM ((torrania_Employees INNER JOIN torrania_Companies ON torrania_Employees.CompanyId = torrania_Companies.CompanyId) INNER JOIN torrania_Departments ON torrania_Employees.DepartmentId = torrania_Departments.DepartmentId) INNER JOIN torrania_Categories ON torrania_Employees.CategoryId = torrania_Categories.CategoryId where torrania_Employees.RecordStatus=1 and torrania_Companies.CompanyId In (" & ObjCompanyIdList & ") and " & FilterExperession
                    Else
                        FilterSQL = " SELECT  top 9999999 torrania_Employees.EmployeeId, torrania_Employees.EmployeeName, torrania_Employees.EmployeeCode, torrania_Employees.StringCode, torrania_Employees.NumericCode, torrania_Companies.CompanySName, torrania_Departments.DepartmentSName, torrania_Categories.CategorySName, torrania_Employees.EmployeeCodeInDevice, torrania_Employees.EmployeeRFIDNumber,  torrania_Employees.EmployeeDevicePassword, torrania_Employees.EmployeeDevicePassword AS DevicePassword, torrania_Employees.EmployeeDeviceGroup, (Select Count(1) from torrania_EmployeesBio where torrania_EmployeesBio.EmployeeId=torrania_Employees.EmployeeId and BioType='Fingerprint') AS FPCount, (Select Count(1) from torrania_EmployeesBio where torrania_EmployeesBio.EmployeeId=torrania_Employees.EmployeeId and BioType='Face') AS FaceCount, torrania_Categories.CategoryId, torrania_Departments.DepartmentId, torrania_Employees.RecordStatus, torrania_Employees.EmployementType, torrania_Employees.Status FROM ((torrania_Employees INNER JOIN torrania_Companies ON torrania_Employees.CompanyId = torrania_Companies.CompanyId) INNER JOIN torrania_Departments ON torrania_Employees.DepartmentId = torrania_Departments.DepartmentId) INNER JOIN torrania_Categories ON torrania_Employees.CategoryId = torrania_Categories.CategoryId where torrania_Employees.RecordStatus=1 and torrania_Companies.CompanyId In (" & ObjCompanyIdList & ") and " & FilterExperession
                    End If
                End If

                ' When IsListAllEmployeesWithBioDetails is True, only employees with some
                ' enrolment are kept. That means at least one Fingerprint or Face row, an RFID
                ' number other than '0' and '', or a non-empty device password. An employee with
                ' FPCount 0, FaceCount 0, RFID '0' and an empty password is dropped. When it is
                ' False, every row is kept.
                If IsListAllEmployeesWithBioDetails Then
                    ObjOLECmd.CommandText = "select * from (" & FilterSQL & "  order by StringCode" & AscDesc & " ,NumericCode " & AscDesc & " )  a where ( FPCount > 0 or FaceCount > 0 or ( EmployeeRFIDNumber <> '0' and EmployeeRFIDNumber <> '') or  EmployeeDevicePassword<>'' )  "
                Else
                    ObjOLECmd.CommandText = "select * from (" & FilterSQL & "  order by StringCode" & AscDesc & " ,NumericCode " & AscDesc & " ) a"
                End If
                ObjDataSet = New DataSet
                MyFill(ObjOLECmd, ObjDataSet)
                objdataview = ObjDataSet.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Counts active employees whose Status is 'Working', and devices whose DeviceId is neither
        ''' 1 nor 2, returning both through the ByRef integers. Either count stays unchanged if its
        ''' query returns no row.
        ''' </summary>
        Public Shared Sub getEmployeeAndDeviceCount(ByRef EmployeeCount As Integer, ByRef DeviceCount As Integer, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim ObjOLECmd As OleDb.OleDbCommand
                Dim ObjOLEReader As OleDb.OleDbDataReader, ObjOLEReaderDevice As OleDb.OleDbDataReader
                ObjOLECmd = New OleDb.OleDbCommand
                ObjOLECmd.CommandText = "select count(1) from Employees where RecordStatus=1 and Status='Working'"
                ObjOLEReader = MyExecuteReader(ObjOLECmd)
                If ObjOLEReader.Read = True Then
                    EmployeeCount = ObjOLEReader.Item(0)
                End If
                ' The first reader is closed before the same command object is reused with new
                ' text on the shared connection.
                ObjOLEReader.Close()

                ObjOLECmd.CommandText = "select count(1) from Devices where DeviceId Not in(1,2)"
                ObjOLEReaderDevice = MyExecuteReader(ObjOLECmd)
                If ObjOLEReaderDevice.Read = True Then
                    DeviceCount = ObjOLEReaderDevice.Item(0)
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Fills dsSet with every active employee of the listed companies from vw_EmployeeDetails,
        ''' ordered by StringCode and then NumericCode, with the AccessI visibility rule.
        ''' </summary>
        Public Shared Sub GetEmployeeDetailsForExport(ByRef dsSet As DataSet, ByVal ObjCompanyIdList As String, ByVal AccessI As Boolean, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim ObjOLECmd As OleDb.OleDbCommand
                ObjOLECmd = New OleDb.OleDbCommand
                If AccessI = False Then
                    ObjOLECmd.CommandText = "select * from ( " & vw_EmployeeDetails & " )  a  where RecordStatus=1 and CompanyId In(" & ObjCompanyIdList & ")and CompanyIsVisible<>" & CInt(AccessI) & " order by StringCode, NumericCode "
                Else
                    ObjOLECmd.CommandText = "select * from ( " & vw_EmployeeDetails & " )  a  where RecordStatus=1 and CompanyId In(" & ObjCompanyIdList & ")order by StringCode, NumericCode"
                End If
                MyFill(ObjOLECmd, dsSet)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Exports the personal and login columns keyed by EmployeeCode, using the same company
        ''' filter and sort as GetEmployeeDetailsForExport.
        ''' </summary>
        Public Shared Sub GetEmployeeDetailsForExportOther(ByRef dsSet As DataSet, ByVal ObjCompanyIdList As String, ByVal AccessI As Boolean, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim ObjOLECmd As OleDb.OleDbCommand
                ObjOLECmd = New OleDb.OleDbCommand
                If AccessI = False Then
                    ObjOLECmd.CommandText = "select EmployeeCode, FatherName, MotherName, ContactNo, Email, DOB, PlaceOfBirth, Nomenee1, Nomenee2, ResidentialAddress, PermanentAddress, BloodGroup, Remarks, LoginName, LoginPassword   From Employees  where RecordStatus=1 and CompanyId In(" & ObjCompanyIdList & ")and CompanyIsVisible<>" & CInt(AccessI) & " order by StringCode, NumericCode "
                Else
                    ObjOLECmd.CommandText = "select EmployeeCode, FatherName, MotherName, ContactNo, Email, DOB, PlaceOfBirth, Nomenee1, Nomenee2, ResidentialAddress, PermanentAddress, BloodGroup , Remarks , LoginName, LoginPassword   From Employees  where RecordStatus=1 and CompanyId In(" & ObjCompanyIdList & ")order by StringCode, NumericCode "
                End If
                MyFill(ObjOLECmd, dsSet)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Imports one employee record in stages. It resolves or creates the company, department
        ''' and category by name, then inserts a new employee or merges into the active one with the
        ''' same code, and finally stores any RFID number. It returns "" on success or the first
        ''' error message; an error ends the import there, and masters already created stay.
        ''' </summary>
        Public Shared Function ImportEmployee(ByRef objEmployee As Employee, ByVal LoginUserId As Integer) As String
            Try
                setupDB()
                Dim DTR As OleDb.OleDbDataReader
                Dim Age As Integer
                Dim objError As ErrorObj = New ErrorObj
                Dim cmdSelect As OleDb.OleDbCommand
                Dim cmdSelectCompany As OleDb.OleDbCommand
                Dim cmdSelectDepartment As OleDb.OleDbCommand
                Dim cmdSelectCategory As OleDb.OleDbCommand

                ' EmployeeId, CompanyId, DepartmentId and CategoryId are each reset to 0 before
                ' their lookup. A 0 afterwards therefore means not found and triggers creation or
                ' insertion.
                objEmployee.EmployeeId = 0
                cmdSelect = New OleDb.OleDbCommand("Select EmployeeId From torrania_Employees Where  EmployeeCode=  ? and RecordStatus=1 ")
                cmdSelect.Parameters.AddWithValue("@EmployeeCode", Trim(objEmployee.EmployeeCode))
                DTR = MyExecuteReader(cmdSelect)
                If DTR.Read = True Then
                    objEmployee.EmployeeId = CInt(DTR.Item("EmployeeId"))
                Else
                    Age = 0
                End If
                DTR.Close()

                objEmployee.CompanyId = 0
                ' Both placeholders receive CompanySName, so the given text matches either the
                ' full or the short name of an active company.
                cmdSelectCompany = New OleDb.OleDbCommand("Select CompanyId From torrania_Companies Where ( CompanyFName=? or CompanySName=?) and  RecordStatus=1")
                cmdSelectCompany.Parameters.AddWithValue("@CompanyFName", objEmployee.CompanySName & "")
                cmdSelectCompany.Parameters.AddWithValue("@CompanySName", objEmployee.CompanySName & "")
                ' The shared connection is reopened only when closed, so each lookup still works
                ' if an earlier step in this method left it closed.
                If objOLEConnection.State = ConnectionState.Closed Then
                    setupDB()
                End If
                DTR = MyExecuteReader(cmdSelectCompany)
                If DTR.Read = True Then
                    objEmployee.CompanyId = CInt(DTR.Item("CompanyId"))
                End If
                DTR.Close()
                If objEmployee.CompanyId = 0 Then
                    ' A missing company is created visible, with an empty address and a
                    ' placeholder e-mail, using CompanySName as both names. Its new CompanyId is
                    ' read from the object after AddCompany returns.
                    Dim objCompany As New Company
                    objCompany.CompanyFName = objEmployee.CompanySName
                    objCompany.CompanySName = objEmployee.CompanySName
                    objCompany.IsVisible = True
                    objCompany.Address = ""
                    objCompany.CompanyeMail = "noemail@noemail.com"
                    objError.Message = ""
                    CompanyManagement.AddCompany(objCompany, LoginUserId, objError)
                    If objError.Message <> "" Then
                        Return objError.Message
                    Else
                        objEmployee.CompanyId = objCompany.CompanyId
                    End If
                End If

                objEmployee.DepartmentId = 0

                cmdSelectDepartment = New OleDb.OleDbCommand("Select DepartmentId From torrania_Departments Where (DepartmentFName=  ? or DepartmentSName=  ?) and RecordStatus=1 ")
                cmdSelectDepartment.Parameters.AddWithValue("@DepartmentFName", objEmployee.DepartmentSName & "")
                cmdSelectDepartment.Parameters.AddWithValue("@DepartmentSName", objEmployee.DepartmentSName & "")
                If objOLEConnection.State = ConnectionState.Closed Then
                    setupDB()
                End If
                DTR = MyExecuteReader(cmdSelectDepartment)
                If DTR.Read = True Then
                    objEmployee.DepartmentId = CInt(DTR.Item("DepartmentId"))
                End If
                DTR.Close()
                ' A missing department is created the same way, with DepartmentSName as both full
                ' and short name and an empty description.
                If objEmployee.DepartmentId = 0 Then
                    Dim objDepartment As New Department
                    objDepartment.DepartmentFullName = objEmployee.DepartmentSName
                    objDepartment.DepartmentShortName = objEmployee.DepartmentSName
                    objDepartment.Description = ""
                    objError.Message = ""
                    DepartmentManagement.AddDepartment(objDepartment, objError)
                    If objError.Message <> "" Then
                        Return objError.Message
                    Else
                        objEmployee.DepartmentId = objDepartment.DepartmentId
                    End If
                End If

                objEmployee.CategoryId = 0

                cmdSelectCategory = New OleDb.OleDbCommand("Select CategoryId From torrania_Categories  Where (CategoryFName=  ? or CategorySName=  ?)  and RecordStatus=1 ")
                cmdSelectCategory.Parameters.AddWithValue("@CategoryFName", objEmployee.CategorySName & "")
                cmdSelectCategory.Parameters.AddWithValue("@CategorySName", objEmployee.CategorySName & "")
                If objOLEConnection.State = ConnectionState.Closed Then
                    setupDB()
                End If
                DTR = MyExecuteReader(cmdSelectCategory)
                If DTR.Read = True Then
                    objEmployee.CategoryId = CInt(DTR.Item("CategoryId"))
                End If
                DTR.Close()
                ' A missing category is created with fixed attendance settings, such as
                ' HalfDayMins 240, AbsentDayMins 120, MinOT 30 and OvertimeFormula "OT Not
                ' Applicable", with CategorySName as both names.
                If objEmployee.CategoryId = 0 Then
                    Dim objCategory As New Category
                    objCategory.CategoryFName = objEmployee.CategorySName
                    objCategory.CategorySName = objEmployee.CategorySName
                    objCategory.OvertimeFormula = "OT Not Applicable"
                    objCategory.MinOT = "30"
                    objCategory.GraceTime = "15"
                    objCategory.ConsiderFirstLastPunch = "-1"
                    objCategory.ConsiderEarlyPunch = "-1"
                    objCategory.ConsiderLatePunch = "-1"
                    objCategory.SundayWeeklyOff = "-1"
                    objCategory.SaturdayWeeklyOff = "0"
                    objCategory.WhichSaturday = ""
                    objCategory.CalculateHalfDay = "-1"
                    objCategory.HalfDayMins = "240"
                    objCategory.CalculateAbsentDay = "-1"
                    objCategory.AbsentDayMins = "120"
                    objCategory.DeductBreakHours = "0"
                    objCategory.TransferHPintoCompOff = "-1"
                    objCategory.TransferWOPintoCompOff = "-1"
                    objCategory.ForMissedPunch = "0"
                    objCategory.WeeklyOff1 = "0"
                    objCategory.WeeklyOff2 = "6"
                    objCategory.PAbsentDayMins = 0
                    objCategory.PCalculateHalfDay = 0
                    objCategory.PCalculateAbsentDay = 0
                    objCategory.PCalculateHalfDay = 0

                    objError.Message = ""
                    CategoryManagement.AddCategory(objCategory, objError)
                    If objError.Message <> "" Then
                        Return objError.Message
                    Else
                        objEmployee.CategoryId = objCategory.CategoryId
                    End If
                End If

                ' New employees go through AddEmployee, which validates and inserts. Any message
                ' it returns ends the import.
                If objEmployee.EmployeeId = 0 Then
                    objError.Message = ""
                    AddEmployee(objEmployee, objError)
                    If objError.Message <> "" Then
                        Return objError.Message
                    End If
                ElseIf objEmployee.EmployeeId <> 0 Then
                    Dim objEmployee2 As Employee
                    objEmployee2 = New Employee
                    objEmployee2.EmployeeId = objEmployee.EmployeeId
                    GetEmployeeDetailsById(objEmployee2, objError)
                    objEmployee.Status = objEmployee2.Status
                    ' A DOJ or DOC equal to the placeholder date compared here counts as not
                    ' supplied and keeps its stored value.
                    If objEmployee.DOJ = CDate("1900-01-01") Then
                        objEmployee.DOJ = objEmployee2.DOJ
                    End If
                    If objEmployee.DOC = CDate("1900-01-01") Then
                        objEmployee.DOC = objEmployee2.DOC
                    End If
                    If objEmployee.Gender = "Male" Then
                        objEmployee.Gender = objEmployee2.Gender
                    End If
                    If objEmployee.Designation = "" Then
                        objEmployee.Designation = objEmployee2.Designation
                    End If
                    If objEmployee.Location = "" Then
                        objEmployee.Location = objEmployee2.Location
                    End If
                    If objEmployee.Team = "" Then
                        objEmployee.Team = objEmployee2.Team
                    End If
                    If objEmployee.Grade = "" Then
                        objEmployee.Grade = objEmployee2.Grade
                    End If
                    If objEmployee.EmployementType = "Permanent" Then
                        objEmployee.EmployementType = objEmployee2.EmployementType
                    End If
                    If objEmployee.EmployeeName = "" Then
                        objEmployee.EmployeeName = objEmployee2.EmployeeName
                    End If
                    If objEmployee.CategorySName = "Default" Then
                        objEmployee.CategoryId = objEmployee2.CategoryId
                    End If
                    If objEmployee.DepartmentSName = "Default" Then
                        objEmployee.DepartmentId = objEmployee2.DepartmentId
                    End If
                    If objEmployee.CompanySName = "Default" Then
                        objEmployee.CompanyId = objEmployee2.CompanyId
                    End If
                    objError.Message = ""
                    ' UpdateEmployeeById validates again and recomputes the sort keys before
                    ' writing.
                    UpdateEmployeeById(objEmployee, objError)
                    If objError.Message <> "" Then
                        Return objError.Message
                    End If
                End If
                ' An RFID number is stored only when it is non-empty, using the id set by the add
                ' or lookup above. Any message from that call is returned just below.
                If objEmployee.EmployeeRFIDNumber <> "" Then
                    DeviceManagement.UpdateEmployeeRFIDById(objEmployee.EmployeeId, objEmployee.EmployeeRFIDNumber, objError)
                End If
                If objError.Message <> "" Then
                    Return objError.Message
                End If
            Catch ex As Exception
                Return ex.Message
            Finally
                UnloadDB(False)
            End Try
            Return ""
        End Function
        ''' <summary>
        ''' Imports the personal and login columns for the active employee with the given
        ''' EmployeeCode. Each non-empty field gets its own UPDATE, so empty fields in the import
        ''' leave stored values alone. An unknown code writes nothing and still returns "".
        ''' </summary>
        Public Shared Function ImportEmployeeOther(ByRef objEmployee As Employee, ByVal LoginUserId As Integer) As String
            Try
                setupDB()
                Dim DTR As OleDb.OleDbDataReader
                Dim objError As ErrorObj = New ErrorObj
                Dim cmdSelect As OleDb.OleDbCommand
                Dim cmdupdate As OleDb.OleDbCommand

                ' The id is reset first, so an unmatched code leaves 0 and the whole update block
                ' is skipped.
                objEmployee.EmployeeId = 0
                cmdSelect = New OleDb.OleDbCommand("Select EmployeeId From torrania_Employees Where  EmployeeCode=  ? and RecordStatus=1 ")
                cmdSelect.Parameters.AddWithValue("@EmployeeCode", objEmployee.EmployeeCode & "")
                DTR = MyExecuteReader(cmdSelect)
                If DTR.Read = True Then
                    objEmployee.EmployeeId = CInt(DTR.Item("EmployeeId"))
                End If
                DTR.Close()
                If objEmployee.EmployeeId <> 0 Then
                    objError.Message = ""
                    If objEmployee.FatherName <> "" Then
                        cmdupdate = New OleDb.OleDbCommand("Update torrania_Employees set FatherName=? where EmployeeId=" & objEmployee.EmployeeId & "")
                        cmdupdate.Parameters.AddWithValue("@FatherName", objEmployee.FatherName)
                        MyExecuteNonQuery(cmdupdate)
                    End If
                    If objEmployee.MotherName <> "" Then
                        cmdupdate = New OleDb.OleDbCommand("Update torrania_Employees set MotherName=? where EmployeeId=" & objEmployee.EmployeeId & "")
                        cmdupdate.Parameters.AddWithValue("@MotherName", objEmployee.MotherName)
                        MyExecuteNonQuery(cmdupdate)
                    End If
                    If objEmployee.Email <> "" Then
                        cmdupdate = New OleDb.OleDbCommand("Update torrania_Employees set Email=? where EmployeeId=" & objEmployee.EmployeeId & "")
                        cmdupdate.Parameters.AddWithValue("@Email", objEmployee.Email)
                        MyExecuteNonQuery(cmdupdate)
                    End If
                    If objEmployee.ContactNo <> "" Then
                        cmdupdate = New OleDb.OleDbCommand("Update torrania_Employees set ContactNo=? where EmployeeId=" & objEmployee.EmployeeId & "")
                        cmdupdate.Parameters.AddWithValue("@ContactNo", objEmployee.ContactNo)
                        MyExecuteNonQuery(cmdupdate)
                    End If
                    ' DOB is compared as yyyy-MM-dd text against the placeholder date and, when
                    ' different, written as that same text inside quotes.
                    If objEmployee.DOB.ToString("yyyy-MM-dd") <> "1900-01-01" Then
                        cmdupdate = New OleDb.OleDbCommand("Update torrania_Employees set DOB='" & objEmployee.DOB.ToString("yyyy-MM-dd") & "' where EmployeeId=" & objEmployee.EmployeeId & "")
                        MyExecuteNonQuery(cmdupdate)
                    End If
                    If objEmployee.PlaceOfBirth <> "" Then
                        cmdupdate = New OleDb.OleDbCommand("Update torrania_Employees set PlaceOfBirth=? where EmployeeId=" & objEmployee.EmployeeId & "")
                        cmdupdate.Parameters.AddWithValue("@PlaceOfBirth", objEmployee.PlaceOfBirth)
                        MyExecuteNonQuery(cmdupdate)
                    End If
                    If objEmployee.Nomenee1 <> "" Then
                        cmdupdate = New OleDb.OleDbCommand("Update Employees set Nomenee1=? where EmployeeId=" & objEmployee.EmployeeId & "")
                        cmdupdate.Parameters.AddWithValue("@Nomenee1", objEmployee.Nomenee1)
                        MyExecuteNonQuery(cmdupdate)
                    End If
                    If objEmployee.Nomenee2 <> "" Then
                        cmdupdate = New OleDb.OleDbCommand("Update torrania_Employees set Nomenee2=? where EmployeeId=" & objEmployee.EmployeeId & "")
                        cmdupdate.Parameters.AddWithValue("@Nomenee2", objEmployee.Nomenee2)
                        MyExecuteNonQuery(cmdupdate)
                    End If
                    If objEmployee.ResidentialAddress <> "" Then
                        cmdupdate = New OleDb.OleDbCommand("Update torrania_Employees set ResidentialAddress=? where EmployeeId=" & objEmployee.EmployeeId & "")
                        cmdupdate.Parameters.AddWithValue("@ResidentialAddress", objEmployee.ResidentialAddress)
                        MyExecuteNonQuery(cmdupdate)
                    End If
                    If objEmployee.PermanentAddress <> "" Then
                        cmdupdate = New OleDb.OleDbCommand("Update torrania_Employees set PermanentAddress=? where EmployeeId=" & objEmployee.EmployeeId & "")
                        cmdupdate.Parameters.AddWithValue("@PermanentAddress", objEmployee.PermanentAddress)
                        MyExecuteNonQuery(cmdupdate)
                    End If
                    If objEmployee.Remarks <> "" Then
                        cmdupdate = New OleDb.OleDbCommand("Update torrania_Employees set Remarks=? where EmployeeId=" & objEmployee.EmployeeId & "")
                        cmdupdate.Parameters.AddWithValue("@Remarks", objEmployee.Remarks)
                        MyExecuteNonQuery(cmdupdate)
                    End If
                    If objEmployee.BloodGroup <> "" Then
                        cmdupdate = New OleDb.OleDbCommand("Update torrania_Employees set BloodGroup=? where EmployeeId=" & objEmployee.EmployeeId & "")
                        cmdupdate.Parameters.AddWithValue("@BloodGroup", objEmployee.BloodGroup)
                        MyExecuteNonQuery(cmdupdate)
                    End If
                    If objEmployee.LoginName <> "" Then
                        cmdupdate = New OleDb.OleDbCommand("Update torrania_Employees set LoginName=? where EmployeeId=" & objEmployee.EmployeeId & "")
                        cmdupdate.Parameters.AddWithValue("@LoginName", objEmployee.LoginName)
                        MyExecuteNonQuery(cmdupdate)
                    End If
                    If objEmployee.LoginPassword <> "" Then
                        cmdupdate = New OleDb.OleDbCommand("Update torrania_Employees set LoginPassword=? where EmployeeId=" & objEmployee.EmployeeId & "")
                        cmdupdate.Parameters.AddWithValue("@LoginPassword", objEmployee.LoginPassword)
                        MyExecuteNonQuery(cmdupdate)
                    End If
                End If
            Catch ex As Exception
                Return ex.Message
            Finally
                UnloadDB(False)
            End Try
            Return ""
        End Function
        ''' <summary>
        ''' Looks up EmployeeId by the code in objSalaryStructure.Employee together with
        ''' EffectiveDate, leaving 0 when nothing matches. The date is concatenated between #
        ''' delimiters, while the code is bound. Only the id is set; nothing is written to the
        ''' database.
        ''' </summary>
        Public Shared Function ImportEmployeeSalarySturuture(ByRef objSalaryStructure As SalaryStructure) As String
            Try
                setupDB()
                Dim DTR As OleDb.OleDbDataReader
                Dim objError As ErrorObj = New ErrorObj
                Dim cmdSelect As OleDb.OleDbCommand

                objSalaryStructure.EmployeeId = 0
                cmdSelect = New OleDb.OleDbCommand("Select EmployeeId From Employees Where  EmployeeCode=  ? and EffectiveDate=#" & objSalaryStructure.EffectiveDate & "# ")
                cmdSelect.Parameters.AddWithValue("@EmployeeCode", objSalaryStructure.Employee & "")
                DTR = MyExecuteReader(cmdSelect)
                If DTR.Read = True Then
                    objSalaryStructure.EmployeeId = CInt(DTR.Item("EmployeeId"))
                End If
                DTR.Close()
                objError.Message = ""
            Catch ex As Exception
                Return ex.Message
            Finally
                UnloadDB(False)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Appends the EmployeeId of each active employee in the listed companies that satisfies
        ''' FilterExperession. The list is created only when the first row arrives, so a list passed
        ''' as Nothing stays Nothing when nothing matches. There is no Try block, so exceptions pass
        ''' straight to the caller.
        ''' </summary>
        Public Shared Sub GetEmployeeIdList(ByRef arrEmployees As ArrayList, ByVal ObjCompanyIdList As String, ByVal FilterExperession As String, Optional ByVal AscDesc As String = " asc")

            setupDB()
            Dim ObjOLECmd As OleDb.OleDbCommand
            Dim ObjOLEReader As OleDb.OleDbDataReader
            ObjOLECmd = New OleDb.OleDbCommand
            ObjOLECmd.CommandText = "select EmployeeId from Employees  where RecordStatus=1 and CompanyId In (" & ObjCompanyIdList & ") and " & FilterExperession
            ObjOLEReader = MyExecuteReader(ObjOLECmd)
            While ObjOLEReader.Read
                If arrEmployees Is Nothing Then
                    arrEmployees = New ArrayList
                End If
                arrEmployees.Add(ObjOLEReader.Item("EmployeeId"))
            End While
            UnloadDB(False)

        End Sub

        ''' <summary>
        ''' Sets objEmployee.EmployeeId to the id of the active employee with the trimmed code, or
        ''' leaves it at 0. objError is always replaced by a new ErrorObj.
        ''' </summary>
        Public Shared Sub getEmployeeIdbyEmployeeCode(ByVal objEmployee As Employee, ByRef objError As ErrorObj)
            objEmployee.EmployeeId = 0
            objError = New ErrorObj
            objError.Message = ""
            Try
                setupDB()
                Dim cmdTest As OleDb.OleDbCommand
                Dim dtrEmployee As OleDb.OleDbDataReader
                cmdTest = New OleDb.OleDbCommand("Select EmployeeId From Employees Where EmployeeCode=?  and RecordStatus=1 ")
                cmdTest.Parameters.AddWithValue("@EmployeeCode", Trim(objEmployee.EmployeeCode))
                dtrEmployee = MyExecuteReader(cmdTest)
                If dtrEmployee.Read Then
                    objEmployee.EmployeeId = dtrEmployee.Item("EmployeeId")
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>
        ''' Returns the e-mail of the active employee with the trimmed code. It returns "" when no
        ''' row matches or on error, and in the error case the message is in objError.
        ''' </summary>
        Public Shared Function getEmployeeEmailbyEmployeeCode(ByVal EmployeeCode As String, ByRef objError As ErrorObj) As String
            objError = New ErrorObj
            Dim Email As String = ""
            Try
                setupDB()
                Dim cmdTest As OleDb.OleDbCommand
                Dim dtrEmployee As OleDb.OleDbDataReader
                cmdTest = New OleDb.OleDbCommand("Select Email From Employees Where EmployeeCode=?  and RecordStatus=1 ")
                cmdTest.Parameters.AddWithValue("@EmployeeCode", Trim(EmployeeCode))
                dtrEmployee = MyExecuteReader(cmdTest)
                If dtrEmployee.Read Then
                    Email = dtrEmployee.Item("Email")
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
            Return Email
        End Function
        ''' <summary>
        ''' Validates and then inserts one pay-detail row. EmployeeId goes into the text, while the
        ''' eight ? markers are bound in the order of the column list. Validation runs before
        ''' setupDB and does not touch the database. objErrorObj must exist, as in AddEmployee.
        ''' </summary>
        Public Shared Sub AddEmployeePayDetails(ByRef objEmployeePayDetails As EmployeePayDetails, ByRef objErrorObj As ErrorObj)
            Try
                objErrorObj.Message = ValidateEmployeePayDetails(objEmployeePayDetails)
                If objErrorObj.Message <> "" Then Exit Sub
                setupDB()
                Dim cmdAdd As OleDb.OleDbCommand
                cmdAdd = New OleDb.OleDbCommand("Insert into EmployeePayDetails(EmployeeId,PaymentType,PANCardNumber,BankName,BankAccountNumber,ISCECode,PFNumber,ESICNumber,PFScheme) values(" & CStr(objEmployeePayDetails.EmployeeId) & ",?,?,?,?,?,?,?,?)")
                cmdAdd.Parameters.AddWithValue("@PaymentType", Trim(objEmployeePayDetails.PaymentType))
                cmdAdd.Parameters.AddWithValue("@PANCardNumber", Trim(objEmployeePayDetails.PANCardNumber))
                cmdAdd.Parameters.AddWithValue("@BankName", objEmployeePayDetails.BankName & "")
                cmdAdd.Parameters.AddWithValue("@BankAccountNumber", objEmployeePayDetails.BankAccountNumber & "")
                cmdAdd.Parameters.AddWithValue("@ISCECode", objEmployeePayDetails.ISCECode & "")
                cmdAdd.Parameters.AddWithValue("@PFNumber", objEmployeePayDetails.PFNumber & "")
                cmdAdd.Parameters.AddWithValue("@ESICNumber", objEmployeePayDetails.ESICNumber & "")
                cmdAdd.Parameters.AddWithValue("@PFScheme", objEmployeePayDetails.PFScheme & "")
                MyExecuteNonQuery(cmdAdd)
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Validates and rewrites the pay-detail row for objEmployeePayDetails.EmployeeId. If the
        ''' employee has no row yet, the UPDATE matches nothing, so a first entry has to go through
        ''' AddEmployeePayDetails.
        ''' </summary>
        Public Shared Sub UpdateEmployeePayDetailsByEmployeeId(ByVal objEmployeePayDetails As EmployeePayDetails, ByRef objErrorObj As ErrorObj)
            Try
                objErrorObj.Message = ValidateEmployeePayDetails(objEmployeePayDetails)
                If objErrorObj.Message <> "" Then Exit Sub

                Dim cmdUpdate As OleDb.OleDbCommand
                setupDB()
                cmdUpdate = New OleDb.OleDbCommand("Update EmployeePayDetails set  PaymentType=?,   PANCardNumber=?,BankName=?,BankAccountNumber=?,ISCECode=?, PFNumber=?,ESICNumber=?,PFScheme=? where EmployeeId=" & objEmployeePayDetails.EmployeeId & "")
                cmdUpdate.Parameters.AddWithValue("@PaymentType", objEmployeePayDetails.PaymentType & "")
                cmdUpdate.Parameters.AddWithValue("@PANCardNumber", objEmployeePayDetails.PANCardNumber & "")
                cmdUpdate.Parameters.AddWithValue("@BankName", objEmployeePayDetails.BankName & "")
                cmdUpdate.Parameters.AddWithValue("@BankAccountNumber", objEmployeePayDetails.BankAccountNumber & "")
                cmdUpdate.Parameters.AddWithValue("@ISCECode", objEmployeePayDetails.ISCECode & "")
                cmdUpdate.Parameters.AddWithValue("@PFNumber", objEmployeePayDetails.PFNumber & "")
                cmdUpdate.Parameters.AddWithValue("@ESICNumber", objEmployeePayDetails.ESICNumber & "")
                cmdUpdate.Parameters.AddWithValue("@PFScheme", objEmployeePayDetails.PFScheme & "")
                MyExecuteNonQuery(cmdUpdate)
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Reads the first pay-detail row for the employee; the fields stay unchanged when none
        ''' exists. A null in any mapped column throws and is reported in objErrorObj.
        ''' </summary>
        Public Shared Sub GetEmployeePayDetailsByEmployeeId(ByRef objEmployeePayDetails As EmployeePayDetails, ByRef objErrorObj As ErrorObj)
            Try
                setupDB()
                Dim cmdSelect As OleDb.OleDbCommand
                Dim dtrdata As OleDb.OleDbDataReader
                cmdSelect = New OleDb.OleDbCommand("Select * From EmployeePayDetails where EmployeeId =" & CStr(objEmployeePayDetails.EmployeeId))
                dtrdata = MyExecuteReader(cmdSelect)
                If dtrdata.Read Then
                    objEmployeePayDetails.EmployeePayDetailId = dtrdata.Item("EmployeePayDetailId")
                    objEmployeePayDetails.PaymentType = dtrdata.Item("PaymentType")
                    objEmployeePayDetails.BankName = dtrdata.Item("BankName")
                    objEmployeePayDetails.BankAccountNumber = dtrdata.Item("BankAccountNumber")
                    objEmployeePayDetails.ISCECode = dtrdata.Item("ISCECode")
                    objEmployeePayDetails.PFNumber = dtrdata.Item("PFNumber")
                    objEmployeePayDetails.PANCardNumber = dtrdata.Item("PANCardNumber")
                    objEmployeePayDetails.ESICNumber = dtrdata.Item("ESICNumber")
                    objEmployeePayDetails.PFScheme = dtrdata.Item("PFScheme")
                End If
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Returns a view of pay details from vw_EmployeePayDetails for active employees of the
        ''' listed companies that match FilterExpression, ordered by StringCode and then
        ''' NumericCode.
        ''' </summary>
        Public Shared Sub GetEmployeePayDetailsListwithFilterExpression(ByRef ObjDataview As DataView, ByVal FilterExpression As String, ByVal ObjCompanyIdList As String, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim ObjOLECmd As OleDb.OleDbCommand
                Dim ObjDataSet As DataSet
                ObjOLECmd = New OleDb.OleDbCommand
                ObjOLECmd.CommandText = "select * from  ( " & vw_EmployeePayDetails & " )  a where  CompanyId In(" & ObjCompanyIdList & ") and " & FilterExpression & " and RecordStatus=1 order by StringCode,NumericCode"
                ObjDataSet = New DataSet
                MyFill(ObjOLECmd, ObjDataSet)
                ObjDataview = ObjDataSet.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Appends distinct non-empty bank names, sorted, to BankNameList.
        ''' </summary>
        Public Shared Sub GetBankNameList(ByVal BankNameList As ArrayList, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim ObjOLECmd As OleDb.OleDbCommand
                Dim ObjOLEReader As OleDb.OleDbDataReader
                ObjOLECmd = New OleDb.OleDbCommand("Select distinct BankName from EmployeePayDetails where BankName <> '' order by BankName ")
                ObjOLEReader = MyExecuteReader(ObjOLECmd)
                While ObjOLEReader.Read()
                    BankNameList.Add(CStr(ObjOLEReader.Item("BankName")))
                End While
            Catch ex As Exception
                objError.Message = ex.ToString()
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' A PAN card number is always required; bank name and account number are required only
        ''' when the trimmed PaymentType is exactly "Bank Transfer". So "Cash" with no bank data
        ''' passes, while "Bank Transfer" with a bank name but no account number returns the account
        ''' message.
        ''' </summary>
        Public Shared Function ValidateEmployeePayDetails(ByVal objEmployeePayDetails As EmployeePayDetails) As String
            If Trim(objEmployeePayDetails.PANCardNumber) = "" Then
                Return "Please enter Employee PAN Card Number."
            End If
            If Trim(objEmployeePayDetails.PaymentType) = "Bank Transfer" Then
                If Trim(objEmployeePayDetails.BankName) = "" Then
                    Return "Please enter Bank Name."
                End If
                If Trim(objEmployeePayDetails.BankAccountNumber) = "" Then
                    Return "Please enter Bank Account Number."
                End If
            End If
            Return ""
        End Function
        ''' <summary>
        ''' Sets the login name, password and notification flag for one employee, then replaces its
        ''' department links. The early checks only set a message, so objErrorObj must arrive with
        ''' an empty Message, or the Sub exits even when the fields are valid.
        ''' </summary>
        Public Shared Sub UpdateEmployeeLoginDetailsByEmployeeId(ByVal objEmployee As Employee, ByRef objErrorObj As ErrorObj)
            Try
                If Trim(objEmployee.LoginName) = "" Then
                    objErrorObj.Message = "Please Enter Login Name"
                ElseIf Trim(objEmployee.LoginPassword) = "" Then
                    objErrorObj.Message = "Please Enter Login password"
                End If
                If objErrorObj.Message <> "" Then Exit Sub
                Dim cmdUpdate As OleDb.OleDbCommand

                setupDB()
                Dim cmdTest As OleDb.OleDbCommand
                Dim dtrEmployee As OleDb.OleDbDataReader
                ' A login name is rejected if another active employee already uses it, compared
                ' after trimming. This employee is excluded from the check, so keeping the same
                ' name passes. Exiting from this check still runs Finally.
                cmdTest = New OleDb.OleDbCommand("Select LoginName From Employees Where (LoginName=  ?) and EmployeeId <> " & objEmployee.EmployeeId & " and RecordStatus=1 ")
                cmdTest.Parameters.AddWithValue("@LoginName", Trim(objEmployee.LoginName))
                dtrEmployee = MyExecuteReader(cmdTest)
                If dtrEmployee.Read Then
                    objErrorObj.Message = "Login Name already exists."
                    Exit Sub
                End If
                ' IsRecieveNotification is written into the text through CInt. The login name and
                ' password are bound in that order.
                cmdUpdate = New OleDb.OleDbCommand("Update Employees set  LoginName=?,   LoginPassword=? ,IsRecieveNotification=" & CInt(objEmployee.IsRecieveNotification) & " where EmployeeId=" & objEmployee.EmployeeId & "")
                cmdUpdate.Parameters.AddWithValue("@LoginName", objEmployee.LoginName & "")
                cmdUpdate.Parameters.AddWithValue("@LoginPassword", objEmployee.LoginPassword & "")
                MyExecuteNonQuery(cmdUpdate)

                ' Department links are replaced, not merged: every EmployeeDepartments row for the
                ' employee is deleted, then one row is inserted per id in EmployeeDepartmentList.
                ' An empty list leaves the employee with no links. A failure partway leaves only
                ' the links inserted so far.
                cmdUpdate = New OleDb.OleDbCommand("Delete from EmployeeDepartments  where EmployeeId=" & objEmployee.EmployeeId & "")
                MyExecuteNonQuery(cmdUpdate)
                For I = 0 To objEmployee.EmployeeDepartmentList.Count - 1
                    cmdUpdate = New OleDb.OleDbCommand("insert into EmployeeDepartments(EmployeeId,DepartmentId) values(" & objEmployee.EmployeeId & "," & CInt(objEmployee.EmployeeDepartmentList(I)) & ")")
                    MyExecuteNonQuery(cmdUpdate)
                Next
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Loads the department ids linked to objEmployee.EmployeeId into a new
        ''' EmployeeDepartmentList. The list is replaced before the query, so on failure the caller
        ''' sees an empty list rather than old ids.
        ''' </summary>
        Public Shared Sub GetEmployeeDepartmentsList(ByRef objEmployee As Employee, ByRef objErrorObj As ErrorObj)
            Try
                objEmployee.EmployeeDepartmentList = New ArrayList
                setupDB()
                Dim cmdSelect As OleDb.OleDbCommand
                Dim dtrdata As OleDb.OleDbDataReader
                cmdSelect = New OleDb.OleDbCommand("Select DepartmentId From EmployeeDepartments where EmployeeId =" & objEmployee.EmployeeId)
                dtrdata = MyExecuteReader(cmdSelect)
                While dtrdata.Read
                    objEmployee.EmployeeDepartmentList.Add(CInt(dtrdata.Item(0)))
                End While
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the device group, RFID number and device password of the active employee with
        ''' the given device code. The ByRef outputs stay unchanged when no row matches. A null in
        ''' any of the three columns throws and is reported in objError.
        ''' </summary>
        Public Shared Sub GetEmployeeBioInfoByEmployeeDeviceCode(ByVal EmployeeDeviceCode As String, ByRef EmployeeDeviceGroup As String, ByRef EmployeeRFIDNumber As String, ByRef EmployeeDevicePassword As String, ByRef objError As ErrorObj)
            Try
                objError = New ErrorObj
                setupDB()
                Dim ObjOLECmd As OleDb.OleDbCommand
                Dim ObjOLEReader As OleDb.OleDbDataReader
                ObjOLECmd = New OleDb.OleDbCommand
                ObjOLECmd.CommandText = "select * from Employees where EmployeeCodeInDevice= ? and RecordStatus = 1 "
                ObjOLECmd.Parameters.AddWithValue("@EmployeeCodeInDevice", EmployeeDeviceCode & "")
                ObjOLEReader = MyExecuteReader(ObjOLECmd)
                If ObjOLEReader.Read = True Then
                    EmployeeDeviceGroup = ObjOLEReader.Item("EmployeeDeviceGroup")
                    EmployeeRFIDNumber = ObjOLEReader.Item("EmployeeRFIDNumber")
                    EmployeeDevicePassword = ObjOLEReader.Item("EmployeeDevicePassword")
                End If
                ObjOLEReader.Close()
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Builds a DataSet covering a date range for one employee: the employee's own shift
        ''' assignments, the shifts of its company and department, and the shift-calendar days. The
        ''' method has no setupDB, Try or UnloadDB, so it runs on whatever connection state the
        ''' caller left, and any exception passes to the caller.
        ''' </summary>
        Public Shared Sub GetEmployeeShifts(ByRef GlobalDataSet As DataSet, ByVal FromDate As String, ByVal ToDate As String, ByVal EmployeeId As Integer, ByVal DepartmentId As Integer, ByVal CompanyId As Integer, ByRef objError As ErrorObj)
            ' The three tables are created up front with fixed names, so each fill below can
            ' target one by name, and the caller gets all three even when a query returns no rows.
            GlobalDataSet = New DataSet
            GlobalDataSet.Tables.Add("EmployeeShift")
            GlobalDataSet.Tables.Add("Departmentshift")
            GlobalDataSet.Tables.Add("ShiftCalendershift")
            Dim FilterQuery As String = ""
            ' The filter keeps any record whose FromDate to ToDate span overlaps the requested
            ' range, by starting inside it, ending inside it, or covering it completely. For a
            ' request of day 10 to day 15, a span from day 5 to day 20 passes only through the
            ' third test, and a span from day 12 to day 30 through the first.
            FilterQuery = FilterQuery & " and ((FromDate >= #" & FromDate & "# and "
            FilterQuery = FilterQuery & " FromDate <= #" & ToDate & "#) or "
            FilterQuery = FilterQuery & " (ToDate >= #" & FromDate & "# and "
            FilterQuery = FilterQuery & " ToDate <= #" & ToDate & "# ) or "
            FilterQuery = FilterQuery & " (FromDate <= #" & FromDate & "# and "
            FilterQuery = FilterQuery & " ToDate >= #" & ToDate & "# ))"
            Dim ObjOLECmd As OleDb.OleDbCommand
            ObjOLECmd = New OleDb.OleDbCommand
            ' FromDate and ToDate are placed between # delimiters exactly as given, so they must
            ' be in a form the database accepts as a date literal.
            ObjOLECmd.CommandText = "select * from  ( " & vw_EmployeeShiftDetails & " )  a  where EmployeeId = " & EmployeeId & FilterQuery & " order By FromDate,ToDate,EmployeeCode"
            MyTableFill(ObjOLECmd, GlobalDataSet.Tables("EmployeeShift"))
            ObjOLECmd.CommandText = "select * from  ( " & vw_CompanyDepartmentShifts & " )  a  where CompanyId =" & CompanyId & " and DepartmentId =" & DepartmentId & FilterQuery & "  order by FromDate,ToDate "
            MyTableFill(ObjOLECmd, GlobalDataSet.Tables("Departmentshift"))
            ' The shift-calendar query widens the range by one day on each side, parsing FromDate
            ' and ToDate with CDate and formatting them as yyyy-MM-dd. A request of day 10 to day
            ' 15 therefore loads calendar days 9 through 16.
            ObjOLECmd.CommandText = "Select * from  (SELECT ShiftCalendarShifts.ShiftCalendarId, ShiftCalendarShifts.ShiftId, ShiftCalendarShifts.ShiftDate, Shifts.ShiftSName FROM ShiftCalendarShifts INNER JOIN Shifts ON ShiftCalendarShifts.ShiftId = Shifts.ShiftId)  a where ShiftDate  >= #" & DateAdd(DateInterval.Day, -1, CDate(FromDate)).ToString("yyyy-MM-dd") & " # and ShiftDate <= #" & DateAdd(DateInterval.Day, 1, CDate(ToDate)).ToString("yyyy-MM-dd") & "#"
            MyTableFill(ObjOLECmd, GlobalDataSet.Tables("ShiftCalendershift"))
        End Sub

    End Class
End Namespace
