Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    ''' <summary>
    ''' This class does not inherit DatabaseConnection, so every call goes through the
    ''' DatabaseConnection qualifier. Each method reports failures through objError.Message instead
    ''' of throwing.
    ''' </summary>
    Public Class DeviceGreetingManagement


        ''' <summary>
        ''' After validation, the greeting is inserted with ValidMinutes and DeviceId as unquoted
        ''' numbers and the text fields quote-escaped. The new key is then read back as the largest
        ''' DeviceGreetingId in the whole table, with no filter, and stored in
        ''' objGreeting.DeviceGreetingId.
        ''' </summary>
        Public Shared Sub AddDeviceGreeting(ByRef objGreeting As DeviceGreeting, ByRef objError As ErrorObj)

            objError.Message = ValidateDeviceGreeting(objGreeting)
            If Not objError.Message = "" Then
                Exit Sub
            End If

            Try
                DatabaseConnection.setupDB()

                Dim objAddGreetingCmd As New OleDbCommand("Insert into DeviceGreetings(GreetingType,StartTime,ValidMinutes,Content,DeviceId) values('" & Replace(objGreeting.GreetingType, "'", "''") & "','" & Replace(objGreeting.StartTime, "'", "''") & "'," & objGreeting.ValidMinutes & ",'" & Replace(objGreeting.Content, "'", "''") & "'," & objGreeting.DeviceId & ")")
                DatabaseConnection.MyExecuteNonQuery(objAddGreetingCmd)

                Dim IdentityCmd As New OleDbCommand("Select max(DeviceGreetingId) From DeviceGreetings")
                Dim IdentityDR As OleDbDataReader = DatabaseConnection.MyExecuteReader(IdentityCmd)
                If IdentityDR.Read Then
                    objGreeting.DeviceGreetingId = IdentityDR(0)
                End If
                IdentityDR.Close()
                IdentityCmd.Dispose()
                objAddGreetingCmd.Dispose()
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                DatabaseConnection.UnloadDB()
            End Try
        End Sub


        ''' <summary>
        ''' Inserts one EmployeesGreetings row per EmployeeList entry, each linking that employee
        ''' code to objEmployeeGreeting.DeviceGreetingId. That id therefore has to be set first, for
        ''' example by AddDeviceGreeting. No validation runs here. If an insert fails, the loop
        ''' stops, and rows already inserted are not removed by this method.
        ''' </summary>
        Public Shared Sub AddEmployeeGreeting(ByVal objEmployeeGreeting As Data.Master.EmployeeGreeting, ByRef objErrorObj As ErrorObj)

            Try
                Dim Count As Integer

                DatabaseConnection.setupDB()

                For Count = 0 To objEmployeeGreeting.EmployeeList.Count - 1 Step 1

                    ' Whenever Count is a multiple of 100, the connection is closed with
                    ' UnloadDB(True) and opened again. With 250 employees this happens at Count 0,
                    ' 100 and 200. At Count 0 it reopens the connection opened just above.
                    If Count Mod 100 = 0 Then
                        DatabaseConnection.UnloadDB(True)

                        DatabaseConnection.setupDB()
                    End If
                    ' ToString accepts entries of any type. The code is stored as quoted text with
                    ' its single quotes doubled.
                    Dim EmployeeCodeInDevice As String = objEmployeeGreeting.EmployeeList(Count).ToString
                    Dim CommandText As String = "Insert into EmployeesGreetings(EmployeeCodeInDevice,DeviceGreetingId) values('" & Replace(EmployeeCodeInDevice, "'", "''") & "'," & objEmployeeGreeting.DeviceGreetingId & ")"

                    Dim objmyCmd As New OleDbCommand(CommandText)
                    DatabaseConnection.MyExecuteNonQuery(objmyCmd)

                Next


            Catch ex As Exception
                objErrorObj.Message = ex.Message

            Finally
                DatabaseConnection.UnloadDB()
            End Try
        End Sub


        ''' <summary>
        ''' All greeting fields on the row with this DeviceGreetingId are overwritten after the same
        ''' validation as AddDeviceGreeting. Existing EmployeesGreetings links are not touched.
        ''' </summary>
        Public Shared Sub UpdateDeviceGreeting(ByRef objGreeting As DeviceGreeting, ByRef objError As ErrorObj)
            objError.Message = ValidateDeviceGreeting(objGreeting)
            If Not objError.Message = "" Then
                Exit Sub
            End If

            Try
                DatabaseConnection.setupDB()

                Dim objUpdateDeviceGreetingCmd As New OleDbCommand("Update  DeviceGreetings set GreetingType='" & Replace(objGreeting.GreetingType, "'", "''") & "',ValidMinutes='" & objGreeting.ValidMinutes & "', StartTime='" & Replace(objGreeting.StartTime, "'", "''") & "',Content= '" & Replace(objGreeting.Content, "'", "''") & "',DeviceId=" & objGreeting.DeviceId & " where DeviceGreetingId= " & objGreeting.DeviceGreetingId)
                DatabaseConnection.MyExecuteNonQuery(objUpdateDeviceGreetingCmd)
                objUpdateDeviceGreetingCmd.Dispose()
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                DatabaseConnection.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' This is a hard delete. The employee link rows are removed before the greeting itself, so
        ''' no EmployeesGreetings row is left pointing at a DeviceGreetingId that no longer exists.
        ''' </summary>
        Public Shared Sub DeleteDeviceGreeting(ByRef DeviceGreetingId As Integer, ByRef objError As ErrorObj)
            Try
                DatabaseConnection.setupDB()

                Dim objDeleteEmployeeGreetingCmd As New OleDbCommand("Delete  From EmployeesGreetings where DeviceGreetingId= " & DeviceGreetingId & "")
                DatabaseConnection.MyExecuteNonQuery(objDeleteEmployeeGreetingCmd)
                objDeleteEmployeeGreetingCmd.Dispose()

                Dim objDeleteGreetingCmd As New OleDbCommand("Delete  From DeviceGreetings where DeviceGreetingId= " & DeviceGreetingId & "")
                DatabaseConnection.MyExecuteNonQuery(objDeleteGreetingCmd)
                objDeleteGreetingCmd.Dispose()

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                DatabaseConnection.UnloadDB()

            End Try
        End Sub

        ''' <summary>
        ''' Fills objGreeting from the row matching its DeviceGreetingId. When nothing matches, the
        ''' object keeps its previous values and no error is set.
        ''' </summary>
        Public Shared Sub GetDeviceGreetingDetailsById(ByRef objGreeting As DeviceGreeting, ByRef objError As ErrorObj)
            Try
                DatabaseConnection.setupDB()
                Dim Objcmd As New OleDbCommand
                Objcmd.CommandText = "select * from DeviceGreetings where DeviceGreetingId= " & objGreeting.DeviceGreetingId & ""

                Dim objdr As OleDbDataReader = DatabaseConnection.MyExecuteReader(Objcmd)
                If objdr.Read Then
                    objGreeting.GreetingType = objdr("GreetingType")
                    objGreeting.StartTime = objdr("StartTime")
                    objGreeting.ValidMinutes = objdr("ValidMinutes")

                    objGreeting.Content = objdr("Content")
                    objGreeting.DeviceId = objdr("DeviceId")

                End If
                objdr.Close()
                Objcmd.Dispose()
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                DatabaseConnection.UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' The view's SQL is wrapped as subquery a. ObjCompanyIdList is placed inside IN (...) as a
        ''' comma-separated list, and FilterExperession is appended as a raw SQL condition, so it
        ''' must be a complete condition such as 1=1. When AccessI is False, CInt(False) is 0, which
        ''' keeps only rows whose CompanyIsVisible is not 0 and adds StringCode to the sort.
        ''' StartTime is always sorted descending; AscDesc applies only to the last key,
        ''' NumericCode.
        ''' </summary>
        Public Shared Sub GetEmployeeDeviceGreetingDetailsWithFilterExperession(ByRef objdataview As DataView, ByVal ObjCompanyIdList As String, ByVal AccessI As Boolean, ByVal FilterExperession As String, ByRef objError As ErrorObj, Optional ByVal AscDesc As String = " ASC")
            Try
                DatabaseConnection.setupDB()
                Dim Objcmd As New OleDbCommand

                If Not AccessI Then
                    Objcmd.CommandText = "select * from  ( " + DatabaseConnection.vw_EmployeeDeviceGreetings + " )  a  where CompanyId In(" + ObjCompanyIdList + ") and CompanyIsVisible<>" & CInt(AccessI) & " and " & FilterExperession & " order by  StartTime Desc,StringCode ,NumericCode " & AscDesc
                Else
                    Objcmd.CommandText = "select * from  ( " + DatabaseConnection.vw_EmployeeDeviceGreetings + " )  a  where CompanyId In(" + ObjCompanyIdList + ") and " & FilterExperession & " order by StartTime Desc  ,NumericCode " & AscDesc
                End If

                Dim objds As New DataSet

                DatabaseConnection.MyFill(Objcmd, objds)
                objdataview = objds.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' Appends one RecordList per link row of the greeting. Id holds EmployeesGreetingId, the
        ''' link row's own key, which is the value DeleteEmployeeGreetingById expects. Name holds
        ''' EmployeeCodeInDevice.
        ''' </summary>
        Public Shared Sub GetEmployeeDeviceGreetingDetailsByDeviceGreetingId(ByRef objArrayList As ArrayList, ByVal DeviceGreetingId As Integer, ByRef objError As ErrorObj)
            Try
                DatabaseConnection.setupDB()

                Dim Objcmd As New OleDbCommand
                Objcmd.CommandText = "select EmployeesGreetingId,EmployeeCodeInDevice from EmployeesGreetings where DeviceGreetingId= " & DeviceGreetingId & ""

                Dim objdr As OleDbDataReader = DatabaseConnection.MyExecuteReader(Objcmd)
                While (objdr.Read)
                    Dim ObjRecord As New Data.Common.RecordList
                    ObjRecord.Id = objdr("EmployeesGreetingId")
                    ObjRecord.Name = objdr("EmployeeCodeInDevice")
                    objArrayList.Add(ObjRecord)

                End While
                objdr.Close()
                Objcmd.Dispose()
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                DatabaseConnection.UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Deletes link rows one id at a time, stopping at the first failure.
        ''' </summary>
        Public Shared Sub DeleteEmployeeGreetingById(ByVal arrEmployeeGreetingId As ArrayList, ByRef objError As ErrorObj)
            Try
                DatabaseConnection.setupDB()
                For i = 0 To arrEmployeeGreetingId.Count - 1
                    Dim objdelEmpGreet As New OleDbCommand("Delete  From EmployeesGreetings where EmployeesGreetingId= " & arrEmployeeGreetingId.Item(i) & "")
                    DatabaseConnection.MyExecuteNonQuery(objdelEmpGreet)
                Next
            Catch ex As Exception
                ' Because objError is ByRef, the caller's variable is replaced with this new
                ' ErrorObj carrying the message.
                objError = New ErrorObj
                objError.Message = ex.Message
            Finally
                DatabaseConnection.UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' FilterExpression follows where directly, so it must be a complete SQL condition. 1=1,
        ''' for instance, returns every greeting in the view.
        ''' </summary>
        Public Shared Sub GetDeviceGreetingDetails(ByRef objdataView As DataView, ByVal FilterExpression As String, ByRef objError As ErrorObj)
            Try
                DatabaseConnection.setupDB()

                Dim Objcmd As New OleDbCommand
                Objcmd.CommandType = CommandType.Text
                Objcmd.CommandText = "select * from  ( " + DatabaseConnection.vw_DeviceGreetings + " )  a  where " & FilterExpression

                Dim Objds As New DataSet
                DatabaseConnection.MyFill(Objcmd, Objds)
                objdataView = Objds.Tables(0).DefaultView

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                DatabaseConnection.UnloadDB()
            End Try


        End Sub

        ''' <summary>
        ''' Checks only ValidMinutes and Content, without touching the database, and returns the
        ''' first failing message or an empty string. ValidMinutes of 0 fails and 1 passes. Content
        ''' that is blank after trimming fails, and its length is measured untrimmed, so 255
        ''' characters pass and 256 fail.
        ''' </summary>
        Public Shared Function ValidateDeviceGreeting(ByVal objGreeting As DeviceGreeting) As String

            If objGreeting.ValidMinutes <= 0 Then
                Return "Please enter Valid Mins with greater than 0."
            ElseIf (Trim(objGreeting.Content) = "") Then
                Return "Please enter greeting content."
            ElseIf (Len(objGreeting.Content) > 255) Then
                Return "Please enter greeting content with less than 255 characters."
            End If

            Return ""
        End Function


    End Class

End Namespace
