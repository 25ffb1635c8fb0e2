Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Common
Namespace Manage


    Public Class EmployeeShiftManagement
        Inherits DatabaseConnection

#Region "Add/Update EmployeeShift"

        ''' <summary>
        ''' Validates the date range once, then inserts one EmployeeShift row per entry in
        ''' EmployeeList, all sharing the same ShiftId, dates and ShiftType. Before each insert,
        ''' CheckEmployeeShift trims or removes that employee's other rows that overlap the new
        ''' range. Success leaves objErrorObj.Message empty, and any failure leaves text there.
        ''' </summary>
        Public Shared Sub AddEmployeeShift(ByVal objEmployeeShift As EmployeeShift, ByRef objErrorObj As ErrorObj)
            Try
                objErrorObj.Message = ValidateEmployeeShift(objEmployeeShift)

                ' A reversed range stops here before setupDB is called. The Finally block still
                ' runs UnloadDB(False).
                If objErrorObj.Message <> "" Then

                    Exit Sub
                End If

                Dim objDa As OleDbCommand
                Dim objdr As OleDbDataReader

                setupDB()
                Dim i As Integer = 0
                ' An empty EmployeeList skips the loop. The method then goes straight to reading
                ' the highest EmployeeShiftId.
                While objEmployeeShift.EmployeeList.Count <> i
                    ' The check is true at i = 0 too, so the connection set up just above is
                    ' unloaded and set up again at once. With 250 employees, UnloadDB(True)
                    ' followed by setupDB runs at i = 0, 100 and 200.
                    If i Mod 100 = 0 Then
                        UnloadDB(True)
                        setupDB()
                    End If
                    ' EmployeeId is overwritten for every employee because CheckEmployeeShift
                    ' reads it from the object. After the loop, the object holds the last
                    ' employee's id.
                    objEmployeeShift.EmployeeId = objEmployeeShift.EmployeeList.Item(i)
                    ' This must run before the insert. Otherwise the new row would be trimmed or
                    ' deleted along with the overlapping rows it is meant to replace.
                    objErrorObj.Message = CheckEmployeeShift(objEmployeeShift)
                    If objErrorObj.Message = "" Then

                        Dim Command As OleDbCommand = New OleDbCommand("Insert into EmployeeShift(ShiftId,EmployeeId,FromDate,ToDate,ShiftType) " & _
                            "values('" & _
                             objEmployeeShift.ShiftId & "','" & _
                             objEmployeeShift.EmployeeList.Item(i) & "','" & _
                             objEmployeeShift.FromDate.ToString("yyyy-MM-dd") & "','" & _
                             objEmployeeShift.ToDate.ToString("yyyy-MM-dd") & "',?)")
                        ' ShiftType is the only value passed as an OleDb parameter. OleDb binds
                        ' parameters by position, so it fills the single "?" in the statement.
                        Command.Parameters.AddWithValue("@ShiftType", objEmployeeShift.ShiftType)
                        MyExecuteNonQuery(Command)
                    Else

                        ' Stops at the first employee whose overlap handling failed. Rows already
                        ' inserted for earlier employees stay, later employees are skipped, and
                        ' the error text remains in objErrorObj.
                        Exit Sub
                    End If
                    i += 1
                End While

                ' The returned EmployeeShiftId is taken as the highest id in the whole table, not
                ' one read back from the insert itself.
                objDa = New OleDbCommand("Select max(EmployeeShiftId)" & _
                    " From EmployeeShift")
                objdr = MyExecuteReader(objDa)

                If objdr.Read() Then
                    objEmployeeShift.EmployeeShiftId = objdr(0)
                End If
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Validates the range and reshapes the employee's overlapping rows, then rewrites every
        ''' column of the row identified by EmployeeShiftId.
        ''' </summary>
        Public Shared Sub UpdateEmployeeShiftById(ByVal objEmployeeShift As EmployeeShift, ByRef objErrorObj As ErrorObj)
            Try
                objErrorObj.Message = ValidateEmployeeShift(objEmployeeShift)

                If objErrorObj.Message <> "" Then

                    Exit Sub
                End If

                setupDB()
                ' CheckEmployeeShift excludes EmployeeShiftId from every query. As a result, only
                ' the employee's other rows are trimmed, split or deleted, never the row being
                ' edited.
                objErrorObj.Message = CheckEmployeeShift(objEmployeeShift)
                If objErrorObj.Message <> "" Then

                    Exit Sub
                End If

                Dim Command As OleDbCommand = New OleDbCommand("Update EmployeeShift set " & _
                    "ShiftId='" & objEmployeeShift.ShiftId & "'," & _
                    "EmployeeId='" & objEmployeeShift.EmployeeId & "'," & _
                    "FromDate='" & objEmployeeShift.FromDate.ToString("yyyy-MM-dd") & "'," & _
                    "ToDate='" & objEmployeeShift.ToDate.ToString("yyyy-MM-dd") & "'," & _
                    "ShiftType=? where EmployeeShiftId=" & _
                    objEmployeeShift.EmployeeShiftId & "")
                Command.Parameters.AddWithValue("@ShiftType", objEmployeeShift.ShiftType)
                MyExecuteNonQuery(Command)
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try

        End Sub
#End Region

#Region "Delete EmployeeShift"
        ''' <summary>
        ''' Deletes each id in its own statement, in list order. An exception stops the loop, so the
        ''' ids before the failing one stay deleted.
        ''' </summary>
        Public Shared Sub DeleteEmployeeShiftById(ByVal arrEmployeeShiftId As ArrayList, ByRef objError As ErrorObj)
            Try
                setupDB()

                For i As Integer = 0 To arrEmployeeShiftId.Count - 1
                    Dim Command As OleDbCommand = New OleDbCommand("Delete " & _
                                 " From EmployeeShift" & _
                                 " where EmployeeShiftId= " & arrEmployeeShiftId.Item(i) & "")
                    MyExecuteNonQuery(Command)
                Next
            Catch ex As Exception
                ' objError is replaced with a fresh ErrorObj before the message is set. Because of
                ' this, a caller may pass Nothing and still receive the error.
                objError = New ErrorObj
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

#End Region

#Region "Get EmployeeShift"
        ''' <summary>
        ''' Fills the passed object from the row matching its EmployeeShiftId. If no row matches,
        ''' the object is left unchanged and no error is reported.
        ''' </summary>
        Public Shared Sub GetEmployeeShiftDetailsById(ByRef objEmployeeShift As EmployeeShift, ByRef objError As ErrorObj)
            Try
                setupDB()

                Dim objDa As OleDbCommand
                Dim objdr As OleDbDataReader

                objDa = New OleDbCommand
                objDa.CommandText = "select * from EmployeeShift where EmployeeShiftId= " & objEmployeeShift.EmployeeShiftId & ""
                objdr = MyExecuteReader(objDa)
                If objdr.Read Then
                    objEmployeeShift.EmployeeId = objdr("EmployeeId")
                    objEmployeeShift.FromDate = objdr("FromDate")
                    objEmployeeShift.ToDate = objdr("ToDate")
                    objEmployeeShift.ShiftId = objdr("ShiftId")
                    objEmployeeShift.ShiftType = objdr("ShiftType")

                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns a view over the shift-details query, limited to the given companies and sorted
        ''' by FromDate, ToDate and EmployeeCode.
        ''' </summary>
        Public Shared Sub GetEmployeeShiftDetails(ByRef objdataview As DataView, ByVal ObjCompanyIdList As String, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim objDa As OleDbCommand
                Dim ds As DataSet
                objDa = New OleDbCommand
                ' ObjCompanyIdList is inserted verbatim inside IN(...), so it must already be a
                ' comma-separated list of ids, such as "1,2,3".
                objDa.CommandText = "select * from  ( " & _
                                   vw_EmployeeShiftDetails & _
                                    " )  a  where CompanyId In(" & ObjCompanyIdList & ") " & _
                               "order By FromDate,ToDate,EmployeeCode"
                ds = New DataSet
                MyFill(objDa, ds)
                objdataview = ds.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the same shift details, newest first by FromDate and ToDate, with StringCode and
        ''' NumericCode sorted in the direction given by AscDesc.
        ''' </summary>
        Public Shared Sub GetEmployeeShiftDetailsWithFilterExperession(ByRef objdataview As DataView, ByVal ObjCompanyIdList As String, ByVal AccessI As Boolean, ByVal FilterExperession As String, ByRef objError As ErrorObj, Optional ByVal AscDesc As String = " ASC")
            Try
                setupDB()
                Dim objDa As OleDbCommand
                Dim ds As DataSet
                objDa = New OleDbCommand
                ' With AccessI False, CInt(False) is 0, so the extra condition keeps only rows
                ' whose CompanyIsVisible is non-zero. With AccessI True, that condition is left
                ' out.
                If AccessI = False Then
                    ' FilterExperession follows "and", so it must be a complete non-empty
                    ' condition. AscDesc is appended directly after StringCode and NumericCode,
                    ' which is why the default " ASC" starts with a space.
                    objDa.CommandText = "select * from  ( " & vw_EmployeeShiftDetails & _
                    " )  a  where CompanyId In(" & ObjCompanyIdList & ") and CompanyIsVisible<>" & CInt(AccessI) & " and " & _
                                FilterExperession & " order by  FromDate Desc, Todate Desc,StringCode" & AscDesc & " ,NumericCode " & AscDesc
                Else
                    objDa.CommandText = "select * from  ( " & vw_EmployeeShiftDetails & _
                     " )  a  where CompanyId In(" & ObjCompanyIdList & ") and " & _
                                 FilterExperession & " order by FromDate Desc, Todate Desc,StringCode" & AscDesc & " ,NumericCode " & AscDesc
                End If

                ds = New DataSet
                MyFill(objDa, ds)
                objdataview = ds.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
            End Try
        End Sub

#End Region

#Region "Validate EmployeeShift"
        ''' <summary>
        ''' Equal dates are accepted, so a single-day shift is a valid range. An empty string means
        ''' the range is acceptable.
        ''' </summary>
        Public Shared Function ValidateEmployeeShift(ByVal objEmployeeShift As EmployeeShift) As String
            If objEmployeeShift.ToDate < objEmployeeShift.FromDate Then
                Return "ToDate Should be greater than FromDate."
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Makes room for the range From..To for one employee. It changes that employee's other
        ''' rows in four passes and returns an exception message, or "" on success. It opens no
        ''' connection itself, and both callers call setupDB before it.
        ''' </summary>
        Public Shared Function CheckEmployeeShift(ByVal objEmployeeShift As EmployeeShift) As String
            Try

                Dim objda As OleDbCommand
                Dim objdr As OleDbDataReader

                Dim i As Integer = 0
                ' Pass 1: rows lying wholly inside From..To are deleted. For a new range of the
                ' 5th to the 20th, a row for the 8th to the 12th is removed.
                objda = New OleDbCommand("Select EmployeeShiftId" & _
                                                " From EmployeeShift" & _
                                                " Where FromDate  >= #" & _
                                                  objEmployeeShift.FromDate.ToString("yyyy-MM-dd") & "# and ToDate  <=#" & objEmployeeShift.ToDate.ToString("yyyy-MM-dd") & "# and EmployeeId=" & objEmployeeShift.EmployeeId & " and EmployeeShiftId<>" & objEmployeeShift.EmployeeShiftId & "")
                objdr = MyExecuteReader(objda)
                While objdr.Read()
                    Dim Command As OleDbCommand = New OleDbCommand("Delete" & _
                                 " From EmployeeShift" & _
                                 " Where EmployeeShiftId=" & CInt(objdr("EmployeeShiftId")))
                    MyExecuteNonQuery(Command)
                End While
                ' Pass 2: rows that start on or before From and end inside the range are cut back
                ' to end the day before From. A row for the 1st to the 10th becomes the 1st to the
                ' 4th.
                objda = New OleDbCommand("Select EmployeeShiftId" & _
                                                " From EmployeeShift" & _
                                                " Where ToDate  >= #" & _
                                                  objEmployeeShift.FromDate.ToString("yyyy-MM-dd") & "# and FromDate  <=#" & objEmployeeShift.FromDate.ToString("yyyy-MM-dd") & "# and ToDate  <= #" & objEmployeeShift.ToDate.ToString("yyyy-MM-dd") & "# and EmployeeId=" & objEmployeeShift.EmployeeId & " and EmployeeShiftId<>" & objEmployeeShift.EmployeeShiftId & "")
                objdr = MyExecuteReader(objda)

                While objdr.Read()
                    Dim Command As OleDbCommand = New OleDbCommand("Update EmployeeShift set " & _
                                    "ToDate= '" & DateAdd(DateInterval.Day, -1, objEmployeeShift.FromDate).ToString("yyyy-MM-dd") & "'" & _
                                    " Where EmployeeShiftId=" & CInt(objdr("EmployeeShiftId")))
                    MyExecuteNonQuery(Command)
                End While
                ' Pass 3: rows that start inside the range are moved to start the day after To. A
                ' row for the 15th to the 31st becomes the 21st to the 31st. Pass 1 has already
                ' removed rows ending by To, so only rows reaching past To remain here.
                objda = New OleDbCommand("Select EmployeeShiftId" & _
                                               " From EmployeeShift" & _
                                               " Where FromDate  >= #" & _
                                                 objEmployeeShift.FromDate.ToString("yyyy-MM-dd") & "# and FromDate  <=#" & objEmployeeShift.ToDate.ToString("yyyy-MM-dd") & "#  and EmployeeId=" & objEmployeeShift.EmployeeId & " and EmployeeShiftId<>" & objEmployeeShift.EmployeeShiftId & "")
                objdr = MyExecuteReader(objda)

                While objdr.Read()
                    Dim Command As OleDbCommand = New OleDbCommand("Update EmployeeShift set " & _
                                    "FromDate= '" & DateAdd(DateInterval.Day, 1, objEmployeeShift.ToDate).ToString("yyyy-MM-dd") & "'" & _
                                    " Where EmployeeShiftId=" & CInt(objdr("EmployeeShiftId")))
                    MyExecuteNonQuery(Command)
                End While
                Dim savetoDate As String
                ' Pass 4: a row enclosing the whole range is split. This query only finds rows
                ' that passes 2 and 3 left untouched, which are rows starting before From and
                ' ending after To.
                objda = New OleDbCommand("Select EmployeeShiftId,ToDate,ShiftId,ShiftType" & _
                            " From EmployeeShift" & _
                            " Where FromDate  <= #" & _
                              objEmployeeShift.FromDate.ToString("yyyy-MM-dd") & "# and ToDate  >=#" & objEmployeeShift.ToDate.ToString("yyyy-MM-dd") & "#  and EmployeeId=" & objEmployeeShift.EmployeeId & " and EmployeeShiftId<>" & objEmployeeShift.EmployeeShiftId & "")
                objdr = MyExecuteReader(objda)

                While objdr.Read()
                    savetoDate = CDate(objdr("ToDate")).ToString("yyyy-MM-dd")
                    ' Inserts the tail half, keeping the old ShiftId, ShiftType and end date. A
                    ' row for the 1st to the 31st with a new range of the 10th to the 15th yields
                    ' a new row for the 16th to the 31st.
                    Dim Command As OleDbCommand = New OleDbCommand("Insert into EmployeeShift(ShiftId,EmployeeId,FromDate,ToDate,ShiftType) " & _
                         "values('" & _
                         objdr("ShiftId") & "','" & _
                         objEmployeeShift.EmployeeId & "','" & _
                         DateAdd(DateInterval.Day, 1, objEmployeeShift.ToDate).ToString("yyyy-MM-dd") & "','" & _
                         savetoDate & "','" & _
                         objdr("ShiftType") & "')")
                    MyExecuteNonQuery(Command)
                    ' Then the original row is cut to end the day before From, giving the 1st to
                    ' the 9th in that example.
                    Command = New OleDbCommand("Update EmployeeShift set " & _
                                   "ToDate= '" & DateAdd(DateInterval.Day, -1, objEmployeeShift.FromDate).ToString("yyyy-MM-dd") & "'" & _
                                   " Where EmployeeShiftId=" & CInt(objdr("EmployeeShiftId")))
                    MyExecuteNonQuery(Command)

                End While
            Catch ex As Exception
                Return ex.Message
            End Try
            Return ""
        End Function
#End Region

        ''' <summary>
        ''' Removes a single day, ShiftDate, from the shift that covers it for the employee. Only
        ''' the first matching row is handled.
        ''' </summary>
        Public Shared Sub DeleteEmployeeShiftByEmployeeIdandDate(ByVal EmployeeId As Integer, ByVal ShiftDate As Date, ByRef objError As ErrorObj)
            Dim objdr As OleDbDataReader
            Dim objda As New OleDbCommand
            Dim objEmployeeShift As EmployeeShift
            Dim cmd As OleDbCommand

            objda.CommandText = "select * from EmployeeShift where EmployeeId= " & EmployeeId & " and FromDate <= #" & ShiftDate.ToString("yyyy-MM-dd") & "# and ToDate >= # " & ShiftDate.ToString("yyyy-MM-dd") & "#"
            objdr = MyExecuteReader(objda)

            objEmployeeShift = New EmployeeShift
            If objdr.Read Then

                objEmployeeShift.EmployeeShiftId = objdr("EmployeeShiftId")
                objEmployeeShift.FromDate = objdr("FromDate")
                objEmployeeShift.ToDate = objdr("ToDate")
                objEmployeeShift.ShiftId = objdr("ShiftId")
                objEmployeeShift.ShiftType = objdr("ShiftType")
                objEmployeeShift.EmployeeId = EmployeeId
                ' The dates are formatted and parsed back with CDate so that only the day is
                ' compared and any time part is dropped. A shift of exactly one day equal to
                ' ShiftDate is deleted outright.
                If CDate(objEmployeeShift.ToDate.ToString("yyyy-MM-dd")) = CDate(ShiftDate.ToString("yyyy-MM-dd")) And CDate(objEmployeeShift.FromDate.ToString("yyyy-MM-dd")) = CDate(ShiftDate.ToString("yyyy-MM-dd")) Then
                    cmd = New OleDbCommand("Delete " & _
                                    " From EmployeeShift" & _
                                    " where EmployeeShiftId= " & objEmployeeShift.EmployeeShiftId & "")
                    MyExecuteNonQuery(cmd)
                ElseIf CDate(objEmployeeShift.FromDate.ToString("yyyy-MM-dd")) = CDate(ShiftDate.ToString("yyyy-MM-dd")) Then
                    cmd = New OleDbCommand("Update EmployeeShift set " & _
                                   "FromDate= '" & DateAdd(DateInterval.Day, 1, ShiftDate).ToString("yyyy-MM-dd") & "'" & _
                                   " Where EmployeeShiftId=" & objEmployeeShift.EmployeeShiftId & "")
                    MyExecuteNonQuery(cmd)
                ElseIf CDate(objEmployeeShift.ToDate.ToString("yyyy-MM-dd")) = CDate(ShiftDate.ToString("yyyy-MM-dd")) Then
                    cmd = New OleDbCommand("Update EmployeeShift set " & _
                                   "ToDate= '" & DateAdd(DateInterval.Day, -1, ShiftDate).ToString("yyyy-MM-dd") & "'" & _
                                   " Where EmployeeShiftId=" & objEmployeeShift.EmployeeShiftId & "")
                    MyExecuteNonQuery(cmd)

                ElseIf CDate(objEmployeeShift.FromDate.ToString("yyyy-MM-dd")) < CDate(ShiftDate.ToString("yyyy-MM-dd")) Then
                    cmd = New OleDbCommand("Update EmployeeShift set " & _
                                   "FromDate= '" & DateAdd(DateInterval.Day, 1, ShiftDate).ToString("yyyy-MM-dd") & "'" & _
                                   " Where EmployeeShiftId=" & objEmployeeShift.EmployeeShiftId & "")
                    MyExecuteNonQuery(cmd)

                    ' The inserted row covers the original start up to the day before ShiftDate,
                    ' giving the 1st to the 9th in that example.
                    cmd = New OleDbCommand("Insert into EmployeeShift(ShiftId,EmployeeId,FromDate,ToDate,ShiftType) " & _
                            "values('" & _
                            objEmployeeShift.ShiftId & "','" & _
                            objEmployeeShift.EmployeeId & "','" & _
                            objEmployeeShift.FromDate.ToString("yyyy-MM-dd") & "','" & _
                            DateAdd(DateInterval.Day, -1, ShiftDate).ToString("yyyy-MM-dd") & "','" & _
                            objEmployeeShift.ShiftType & "')")
                    MyExecuteNonQuery(cmd)
                End If
            Else
                ' No row covers ShiftDate for this employee, so nothing is changed and only this
                ' message is returned.
                objError.Message = "You can't Delete this Shift because either it's belong to department or shift Calendar."
            End If

        End Sub

    End Class

End Namespace
