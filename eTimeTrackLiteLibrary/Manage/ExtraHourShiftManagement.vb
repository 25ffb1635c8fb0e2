Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Common
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Admin

Namespace Manage
''' <summary>
''' Adds, updates, deletes and reads extra-hour shift records in the ExtraHourshift table through
''' the inherited connection helpers, and lists them from the vw_MultiShiftDetails query filtered by
''' company. Each database method calls setupDB, runs a command built from concatenated SQL text
''' through MyExecuteNonQuery, MyExecuteReader or MyFill, and then calls UnloadDB(False) in a
''' Finally block. Errors are not thrown to callers: they come back as text in objError.Message, and
''' an empty message means success. Adding checks first for a same-day duplicate and then for both
''' names, while updating checks the names and the compensation rules taken from the master
''' settings.
''' </summary>
Public Class ExtraHourShiftManagement
    Inherits DatabaseConnection
   
    ''' <summary>
    ''' Inserts a new record and writes its new id back into the caller's object through ByRef;
    ''' objMasterSettings is not read.
    ''' </summary>
    Public Shared Sub AddExtraHourshiftManagement(ByRef objExtraHourshift As ExtraHourshift, ByVal objMasterSettings As MasterSettings, ByRef objError As ErrorObj)

        ' The duplicate check opens and unloads its own connection, so it has to finish before
        ' setupDB runs below.
        objError.Message = ValidateExtraHourShift(objExtraHourshift)

        If objError.Message <> "" Then

            Exit Sub

        End If

        objError.Message = ""
        ' Name validation runs only once the duplicate check has returned an empty message.
        objError.Message = ValidateExtraHourShift1(objExtraHourshift)

        If objError.Message <> "" Then
            Exit Sub
        End If

        Try

            setupDB()

            ' Ids pass through CInt and are written as quoted text, and the date is formatted
            ' yyyy-MM-dd. Single quotes in Remarks are doubled so the value stays inside its
            ' string literal. A non-numeric EmployeeId makes CInt throw, and that message ends up
            ' in objError.
            Dim command As OleDbCommand = New OleDbCommand("Insert into ExtraHourshift(EmployeeId,MultiShiftdate,OnBehalfEmployeeId,Remarks) values('" _
                                                           & CInt(objExtraHourshift.EmployeeId) & "','" + CDate(objExtraHourshift.MultiShiftdate).ToString("yyyy-MM-dd") + "','" & CInt(objExtraHourshift.OnBehalfEmployeeId) & "','" + Replace(objExtraHourshift.Remarks, "'", "''") + "')")


            MyExecuteNonQuery(command)


            ' The new id is taken as the highest ExtraHourshiftId in the table after the insert,
            ' so no other row may be inserted between these two commands.
            Dim command1 As OleDbCommand = New OleDbCommand("Select max(ExtraHourshiftId) From ExtraHourshift")


            Dim dataReader As OleDbDataReader = MyExecuteReader(command1)
            If dataReader.Read() Then

                objExtraHourshift.ExtraHourshiftId = CInt(dataReader(0))

            End If


        Catch ex As Exception
            objError.Message = ex.Message

        Finally

            UnloadDB(False)

        End Try

    End Sub

    ''' <summary>
    ''' Only the names are validated here; no same-day duplicate check runs on update.
    ''' </summary>
    Public Shared Sub UpdateExtraHourShift(ByRef objExtraHourShift As ExtraHourshift, ByVal objMasterSettings As MasterSettings, ByRef objError As ErrorObj)

        objError.Message = ValidateExtraHourShift1(objExtraHourShift)
        If objError.Message <> "" Then

            Exit Sub

        End If

        Try

            setupDB()
            ' For a compensated record, the compensated date must come strictly after the shift
            ' date and fall within ExtraHourShiftExpires days of it. For example, a shift on day 1
            ' compensated on day 10 gives a gap of 9, which passes when the setting is 9 or more.
            If objExtraHourShift.IsCompensated <> 0 Then
                If CDate(objExtraHourShift.MultiShiftdate) >= CDate(objExtraHourShift.CompensatedDate) Then
                    objError.Message = " On date Should not be greater than CompensatedDate"
                    ' Exit Sub inside the Try still runs the Finally block, so the connection is
                    ' unloaded.
                    Exit Sub
                End If
                ' Because of the check above, the day difference is already positive, so Math.Abs
                ' does not change the result.
                If Math.Abs(DateDiff(DateInterval.Day, CDate(objExtraHourShift.MultiShiftdate), CDate(objExtraHourShift.CompensatedDate))) <= CInt(objMasterSettings.ExtraHourShiftExpires) Then

                    Dim command As OleDbCommand = New OleDbCommand("Update  ExtraHourshift set MultiShiftdate='" + CDate(objExtraHourShift.MultiShiftdate).ToString("yyyy-MM-dd") + "',EmployeeId='" _
                                                & CInt(objExtraHourShift.EmployeeId) & "',OnBehalfEmployeeId='" & CInt(objExtraHourShift.OnBehalfEmployeeId) & "',Remarks='" _
                                                + Replace(objExtraHourShift.Remarks, "'", "''") + "',IsCompensated=" & objExtraHourShift.IsCompensated & " , CompensatedDate='" + CDate(objExtraHourShift.CompensatedDate).ToString("yyyy-MM-dd") + "' where ExtraHourshiftId=" & objExtraHourShift.ExtraHourshiftId & " ")
                    MyExecuteNonQuery(command)
                Else
                    objError.Message = " Compensated Date is not valid"
                    Exit Sub
                End If
            Else


                ' When the record is not compensated, the CompensatedDate column is left as it is.
                Dim command As OleDbCommand = New OleDbCommand("Update  ExtraHourshift set MultiShiftdate='" + CDate(objExtraHourShift.MultiShiftdate).ToString("yyyy-MM-dd") + "',EmployeeId='" _
                               & CInt(objExtraHourShift.EmployeeId) & "',OnBehalfEmployeeId='" & CInt(objExtraHourShift.OnBehalfEmployeeId) & "',Remarks='" _
                               + Replace(objExtraHourShift.Remarks, "'", "''") + "',IsCompensated=" & objExtraHourShift.IsCompensated & " where ExtraHourshiftId=" & objExtraHourShift.ExtraHourshiftId & " ")
                MyExecuteNonQuery(command)
            End If


        Catch ex As Exception
            objError.Message = ex.Message

        Finally

            UnloadDB(False)

        End Try

    End Sub
    ''' <summary>
    ''' Deletes by id; deleting an id that does not exist sets no error.
    ''' </summary>
    Public Shared Sub DeleteExtraHourShift(ByRef ExtraHourshiftId As Integer, ByRef objError As ErrorObj)

        Try

            setupDB()

            Dim command As OleDbCommand = New OleDbCommand("Delete From ExtraHourshift where ExtraHourShiftId= " & ExtraHourshiftId & "")
            MyExecuteNonQuery(command)

        Catch ex As Exception
            objError.Message = ex.Message

        Finally

            UnloadDB(False)

        End Try

    End Sub

    ''' <summary>
    ''' Fills the object from the row matching its ExtraHourshiftId. If no row matches, the object
    ''' is left unchanged and no error is set. A DBNull in any column that is read throws, and the
    ''' exception is caught into objError.
    ''' </summary>
    Public Shared Sub GetExtraHouShiftDetailsById(ByRef objExtraHourshift As ExtraHourshift, ByRef objError As ErrorObj)
        Try
            Dim dataReader As OleDbDataReader
            Try
                setupDB()

                Dim command As OleDbCommand = New OleDbCommand

                command.CommandText = "select * from ExtraHourshift where ExtraHourshiftId= " & objExtraHourshift.ExtraHourshiftId & ""
                dataReader = MyExecuteReader(command)

                If (dataReader.Read) Then

                    objExtraHourshift.EmployeeId = CType(dataReader("EmployeeId"), String)
                    objExtraHourshift.MultiShiftdate = CType(dataReader("MultiShiftdate"), String)
                    objExtraHourshift.OnBehalfEmployeeId = CType(dataReader("OnBehalfEmployeeId"), String)
                    objExtraHourshift.Remarks = CType(dataReader("Remarks"), String)
                    objExtraHourshift.IsCompensated = CInt(dataReader("IsCompensated"))
                    ' IsCompensated is an Integer used as a Boolean, so any nonzero value loads
                    ' CompensatedDate, formatted as a string in the current culture.
                    If objExtraHourshift.IsCompensated Then
                        objExtraHourshift.CompensatedDate = CStr(CType(dataReader("CompensatedDate"), Date))
                    End If
                End If
            Catch ex As Exception

                objError.Message = ex.Message

            End Try

        Finally

            ' The outer Try/Finally makes UnloadDB run whether or not the inner Catch handled an
            ' error.
            UnloadDB(False)

        End Try

    End Sub

    ''' <summary>
    ''' ObjCompanyIdList is placed directly inside IN(...), so it must be a comma-separated list of
    ''' ids; it restricts both the Companies and the Companies_1 columns of the view. On success,
    ''' objdataView is replaced by the default view of the first table.
    ''' </summary>
    Public Shared Sub GetExtraHourShiftDetails(ByRef objdataView As DataView, ByVal ObjCompanyIdList As String, ByRef objError As ErrorObj)



        Try
            setupDB()


            Dim command As OleDbCommand = New OleDbCommand
            command.CommandText = "select * from  ( " + vw_MultiShiftDetails + " )  a " _
                                  + " where Companies_1.CompanyId In(" + ObjCompanyIdList _
                                  + ") and Companies.CompanyId In(" + ObjCompanyIdList + ")"
            Dim dataSet As New DataSet
            MyFill(command, dataSet)
            objdataView = dataSet.Tables(0).DefaultView

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try


    End Sub

    Public Shared Sub GetExtraHourShiftDetailsWithFilterExperession(ByRef objdataview As DataView, ByVal ObjCompanyIdList As String, ByVal AccessI As Boolean, ByVal FilterExperession As String, ByRef objError As ErrorObj)

        Try

            setupDB()

            Dim command As OleDbCommand = New OleDbCommand
            ' When AccessI is False, CInt(False) is 0, so rows where either company has
            ' CompanyIsVisible equal to 0 are left out; when it is True, no visibility filter is
            ' applied. FilterExperession is appended after "and" as raw SQL, so it must be a
            ' complete condition.
            If Not AccessI Then
                command.CommandText = "select * from  ( " + vw_MultiShiftDetails + " )  a " _
                                           + " where Companies_1.CompanyId In(" + ObjCompanyIdList _
                                           + ") and Companies.CompanyId In(" + ObjCompanyIdList + ") and Companies.CompanyIsVisible<>" _
                                           & CInt(AccessI) & " And Companies_1.CompanyIsVisible<>" & CInt(AccessI) & " and " + FilterExperession + ""
            Else
                command.CommandText = "select * from  ( " + vw_MultiShiftDetails + " )  a " _
                                  + " where Companies_1.CompanyId In(" + ObjCompanyIdList _
                                  + ") and Companies.CompanyId In(" + ObjCompanyIdList + ") and " + FilterExperession + ""
            End If


            Dim dataSet As New DataSet
            MyFill(command, dataSet)

            objdataview = dataSet.Tables(0).DefaultView


        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub
    ''' <summary>
    ''' Returns the message for the first missing name, checking the employee first, or "" when both
    ''' names are present.
    ''' </summary>
    Public Shared Function ValidateExtraHourShift1(ByVal objExtraHourShift As ExtraHourshift) As String

        If objExtraHourShift.EmployeeName = "" Then

            Return "Please enter employee name."

        End If

        If objExtraHourShift.OnBehalfEmployeeName = "" Then

            Return "Please enter on behalf employee name."

        End If
        Return ""

    End Function
    ''' <summary>
    ''' Looks for a different record for the same employee on the same date; excluding the record's
    ''' own id lets a record match itself without being counted. The date is written as MM/dd/yyyy
    ''' between # delimiters.
    ''' </summary>
    Public Shared Function ValidateExtraHourShift(ByVal objExtraHourShift As ExtraHourshift) As String

        Dim dataReader As OleDbDataReader

        Try

            setupDB()

            Dim command1 As OleDbCommand = New OleDbCommand("Select ExtraHourShiftId From ExtraHourShift Where MultiShiftdate  =#" + CDate(objExtraHourShift.MultiShiftdate).ToString("MM/dd/yyyy") + "# and EmployeeId=" & CInt(objExtraHourShift.EmployeeId) & " and ExtraHourShiftId<>" & objExtraHourShift.ExtraHourshiftId & "")
            dataReader = MyExecuteReader(command1)
            If dataReader.Read Then
                Return "Multi shift already exists on that date for Employee"
            End If


        Catch ex As Exception

            ' A database error is returned as the message, so it also stops the add. A Return
            ' inside the Try still runs the Finally block.
            Return ex.Message

        Finally

            UnloadDB(False)

        End Try

        Return ""

    End Function
End Class
End Namespace
