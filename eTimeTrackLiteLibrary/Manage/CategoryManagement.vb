' Adds, updates, reads, lists and soft-deletes rows of the Categories table through OleDb
' commands, using the connection helpers inherited from DatabaseConnection. AddCategory and
' UpdateCategoryById both call ValidateCategory first. ValidateCategory checks the fields and then
' queries for name clashes among active rows, so each write calls setupDB and UnloadDB twice. Each
' public Sub runs its queries after setupDB, calls UnloadDB(False) in Finally, and puts any caught
' exception's message on the caller's ErrorObj. Reads and lists see only rows with RecordStatus=1.
' Deletion sets RecordStatus to 0 and prefixes both names with del_.
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Utilities

Namespace Manage
    ''' <summary>
    ''' Every member is Shared and the class declares no fields of its own. State passes only
    ''' through the ByRef arguments and the inherited helpers.
    ''' </summary>
    Public Class CategoryManagement
        Inherits DatabaseConnection

#Region "Parameters"
        ''' <summary>
        ''' OleDb binds ? placeholders by position, not by name, so the order of calls to this
        ''' helper must match the order of ? marks in the SQL text. A Nothing value is sent as an
        ''' empty string rather than left unset. Because the parameter is typed String, every
        ''' property passed here reaches the database as text.
        ''' </summary>
        Private Shared Sub AddTextParameter(ByVal command As OleDbCommand, ByVal value As String)
            command.Parameters.AddWithValue("?", If(value Is Nothing, "", value))
        End Sub
#End Region

#Region "Add Category"
        ''' <summary>
        ''' On any failure the message lands on objError.Message and the Sub returns normally, so
        ''' callers must test that message to know whether the row was stored.
        ''' </summary>
        Public Shared Sub AddCategory(ByVal objCategory As Data.Master.Category, ByRef objError As Data.Common.ErrorObj)

            Try
                ' Validation runs before this method's setupDB, and ValidateCategory makes its own
                ' setupDB/UnloadDB pair. On a validation failure the Exit Sub still passes through
                ' Finally, so UnloadDB(False) runs here too.
                objError.Message = ValidateCategory(objCategory)
                If Not objError.Message = "" Then
                    Exit Sub
                End If
                setupDB()

                ' The column list names 33 columns. Values are 27 ? marks, then three numbers
                ' written straight into the text with CInt, then one ? for AbsentDayType, then two
                ' more CInt numbers. That makes 28 parameters below, so adding or moving a column
                ' means changing the text and the parameter calls together.
                Dim myCommand As New OleDbCommand("Insert into Categories " & _
                                "(CategoryFName,CategorySName,OTFormula,MinOT,MaxOT,GraceTime,EarlyGoingGraceTime," & _
                                "ConsiderFirstLastPunch,ConsiderEarlyPunch,ConsiderLatePunch,SundayWeeklyOff,SaturdayWeeklyOff,WhichSaturday," & _
                                "CalculateHalfDay,HalfDayMins,CalculateAbsentDay,AbsentDayMins," & _
                                "PCalculateHalfDay,PHalfDayMins,PCalculateAbsentDay,PAbsentDayMins,DeductBreakHours," & _
                                "TransferHPintoCompOff,TransferWOPintoCompOff,ForMissedPunch,WeeklyOff1,WeeklyOff2,MarkWOandHAsAbsent," & _
                                "MarkAsAbsentForLate,ContiousLateDay,AbsentDayType,MarkWOandHAsPreDayAbsent,MarkWOandHAsBothDayAbsent)" & _
                                " values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?" & _
                                 ", " & CInt(objCategory.MarkWOandHAsAbsent) & _
                                 ", " & CInt(objCategory.MarkAsAbsentForLate) & _
                                 " , " & CInt(objCategory.ContiousLateDay) & _
                                 ", ?" & _
                                 ", " & CInt(objCategory.MarkWOandHAsPreDayAbsent) & _
                                 ", " & CInt(objCategory.MarkWOandHAsBothDayAbsent) & _
                                 ")")
                AddTextParameter(myCommand, Trim(objCategory.CategoryFName))
                AddTextParameter(myCommand, Trim(objCategory.CategorySName))
                AddTextParameter(myCommand, objCategory.OvertimeFormula)
                AddTextParameter(myCommand, objCategory.MinOT)
                AddTextParameter(myCommand, objCategory.MaxOT)
                AddTextParameter(myCommand, objCategory.GraceTime)
                AddTextParameter(myCommand, objCategory.EarlyGoingGraceTime)
                AddTextParameter(myCommand, objCategory.ConsiderFirstLastPunch)
                AddTextParameter(myCommand, objCategory.ConsiderEarlyPunch)
                AddTextParameter(myCommand, objCategory.ConsiderLatePunch)
                AddTextParameter(myCommand, objCategory.SundayWeeklyOff)
                AddTextParameter(myCommand, objCategory.SaturdayWeeklyOff)
                AddTextParameter(myCommand, objCategory.WhichSaturday)
                AddTextParameter(myCommand, objCategory.CalculateHalfDay)
                AddTextParameter(myCommand, objCategory.HalfDayMins)
                AddTextParameter(myCommand, objCategory.CalculateAbsentDay)
                AddTextParameter(myCommand, objCategory.AbsentDayMins)
                AddTextParameter(myCommand, objCategory.PCalculateHalfDay)
                AddTextParameter(myCommand, objCategory.PHalfDayMins)
                AddTextParameter(myCommand, objCategory.PCalculateAbsentDay)
                AddTextParameter(myCommand, objCategory.PAbsentDayMins)
                AddTextParameter(myCommand, objCategory.DeductBreakHours)
                AddTextParameter(myCommand, objCategory.TransferHPintoCompOff)
                AddTextParameter(myCommand, objCategory.TransferWOPintoCompOff)
                AddTextParameter(myCommand, objCategory.ForMissedPunch)
                AddTextParameter(myCommand, objCategory.WeeklyOff1)
                AddTextParameter(myCommand, objCategory.WeeklyOff2)
                ' This 28th parameter fills the lone ? that follows the inlined ContiousLateDay
                ' value, which is the 31st column, not the 28th.
                AddTextParameter(myCommand, objCategory.AbsentDayType)
                MyExecuteNonQuery(myCommand)

                ' This reads back the highest CategoryId among the rows with the full name just
                ' stored and stores it on objCategory. If no row is read, CategoryId keeps its
                ' previous value.
                Dim myCommand2 As New OleDbCommand("Select max(CategoryId) From Categories where CategoryFName=?")
                ' The lookup ignores RecordStatus, but deleted rows carry a del_ prefix on their
                ' names, so an old deleted "Staff" cannot match a newly added "Staff".
                AddTextParameter(myCommand2, Trim(objCategory.CategoryFName))
                Dim dr As OleDbDataReader
                dr = MyExecuteReader(myCommand2)

                If dr.Read() = True Then
                    objCategory.CategoryId = CType(dr(0), Integer)
                End If
            Catch ex As Exception
                ' If the insert succeeded and only the readback failed, the row is already stored
                ' while the message reports an error and CategoryId is left unchanged.
                objError.Message = ex.Message
                Exit Sub
            Finally
                UnloadDB(False)
            End Try
        End Sub
#End Region

#Region "update Category"

        ''' <summary>
        ''' The row is chosen by objCategory.CategoryId, written into the SQL text as a number. An
        ''' id with no matching row changes nothing, and this method does not check the affected
        ''' count.
        ''' </summary>
        Public Shared Sub UpdateCategoryById(ByVal objCategory As Data.Master.Category, ByRef objErrorObj As Data.Common.ErrorObj)

            Try
                objErrorObj.Message = ValidateCategory(objCategory)
                If objErrorObj.Message <> "" Then
                    Exit Sub
                End If

                setupDB()
                ' Here the SET list has 27 ? marks up to WeeklyOff2, then two inlined CInt
                ' numbers, a ? for AbsentDayType, ContiousLateDay inlined inside quotes as a text
                ' literal, and ? marks for the last two columns. That gives 30 parameters, unlike
                ' the insert, where the last two columns are inlined.
                Dim myCommand As New OleDbCommand("Update Categories set CategoryFName=?" & _
                                ",CategorySName=?" & _
                                    ",OTFormula=?" & _
                                    ",MinOT=?" & _
                                     ",MaxOT=?" & _
                                    ",GraceTime=?" & _
                                    ",EarlyGoingGraceTime=?" & _
                                    ",ConsiderFirstLastPunch=?" & _
                                    ",ConsiderEarlyPunch=?" & _
                                    ",ConsiderLatePunch=?" & _
                                    ",SundayWeeklyOff=?" & _
                                    ",SaturdayWeeklyOff=?" & _
                                    ",WhichSaturday=?" & _
                                    ",CalculateHalfDay=?" & _
                                    ",HalfDayMins=?" & _
                                   ",CalculateAbsentDay=?" & _
                                   ",AbsentDayMins=?" & _
                                   ",PCalculateHalfDay=?" & _
                                   ",PHalfDayMins=?" & _
                                   ",PCalculateAbsentDay=?" & _
                                   ",PAbsentDayMins=?" & _
                                   ",DeductBreakHours=?" & _
                                   " , TransferHPintoCompOff=?" & _
                                   ", TransferWOPintoCompOff =?" & _
                                   ", ForMissedPunch=?" & _
                                   ", WeeklyOff1=?" & _
                                   ", WeeklyOff2=?" & _
                                   ", MarkWOandHAsAbsent=" & CInt(objCategory.MarkWOandHAsAbsent) & _
                                   ", MarkAsAbsentForLate=" & CInt(objCategory.MarkAsAbsentForLate) & _
                                   " , AbsentDayType=?" & _
                                   " , ContiousLateDay='" & CInt(objCategory.ContiousLateDay) & _
                                   "' ,MarkWOandHAsPreDayAbsent=?" & _
                                   " ,MarkWOandHAsBothDayAbsent=?" & _
                                   " where CategoryId=" & objCategory.CategoryId & "")
                AddTextParameter(myCommand, Trim(objCategory.CategoryFName))
                AddTextParameter(myCommand, Trim(objCategory.CategorySName))
                AddTextParameter(myCommand, objCategory.OvertimeFormula)
                AddTextParameter(myCommand, objCategory.MinOT)
                AddTextParameter(myCommand, objCategory.MaxOT)
                AddTextParameter(myCommand, objCategory.GraceTime)
                AddTextParameter(myCommand, objCategory.EarlyGoingGraceTime)
                AddTextParameter(myCommand, objCategory.ConsiderFirstLastPunch)
                AddTextParameter(myCommand, objCategory.ConsiderEarlyPunch)
                AddTextParameter(myCommand, objCategory.ConsiderLatePunch)
                AddTextParameter(myCommand, objCategory.SundayWeeklyOff)
                AddTextParameter(myCommand, objCategory.SaturdayWeeklyOff)
                AddTextParameter(myCommand, objCategory.WhichSaturday)
                AddTextParameter(myCommand, objCategory.CalculateHalfDay)
                AddTextParameter(myCommand, objCategory.HalfDayMins)
                AddTextParameter(myCommand, objCategory.CalculateAbsentDay)
                AddTextParameter(myCommand, objCategory.AbsentDayMins)
                AddTextParameter(myCommand, objCategory.PCalculateHalfDay)
                AddTextParameter(myCommand, objCategory.PHalfDayMins)
                AddTextParameter(myCommand, objCategory.PCalculateAbsentDay)
                AddTextParameter(myCommand, objCategory.PAbsentDayMins)
                AddTextParameter(myCommand, objCategory.DeductBreakHours)
                AddTextParameter(myCommand, objCategory.TransferHPintoCompOff)
                AddTextParameter(myCommand, objCategory.TransferWOPintoCompOff)
                AddTextParameter(myCommand, objCategory.ForMissedPunch)
                AddTextParameter(myCommand, objCategory.WeeklyOff1)
                AddTextParameter(myCommand, objCategory.WeeklyOff2)
                ' AbsentDayType is the 28th parameter and the two calls after it are the 29th and
                ' 30th. They must stay in the order the SET clause lists them.
                AddTextParameter(myCommand, objCategory.AbsentDayType)
                AddTextParameter(myCommand, objCategory.MarkWOandHAsPreDayAbsent)
                AddTextParameter(myCommand, objCategory.MarkWOandHAsBothDayAbsent)

                MyExecuteNonQuery(myCommand)
            Catch ex As Exception
                objErrorObj.Message = ex.Message
                Exit Sub
            Finally
                UnloadDB(False)
            End Try
        End Sub
#End Region

#Region "Destroy/Delete Methods"
        ''' <summary>
        ''' The delete is soft: the row stays in Categories and only its status and names change. A
        ''' blocking employee is reported through objError.Message, not as an exception.
        ''' </summary>
        Public Shared Sub DeleteCategoryById(ByVal CategoryId As Integer, ByRef objError As Data.Common.ErrorObj)
            Dim myReader As OleDbDataReader
            Try
                setupDB()
                ' Only employees with RecordStatus=1 block the delete, so a category used only by
                ' inactive employees can still be removed.
                Dim myCommandEmp As New OleDbCommand("select 1 as EmployeeStatus From Employees where CategoryId= " & CategoryId & " and RecordStatus=1 ")
                myReader = MyExecuteReader(myCommandEmp)
                If myReader.Read = True Then
                    objError.Message = "You Can't delete. Employee exists for selected Category."
                    Exit Sub
                End If

                ' Renaming "Staff"/"STF" to "del_Staff"/"del_STF" frees both names for
                ' ValidateCategory and for AddCategory's max(CategoryId) lookup. The update runs
                ' whatever the row's current RecordStatus is.
                Dim myCommand As New OleDbCommand("Update Categories set RecordStatus=0, CategoryFName= 'del_'+ CategoryFName, CategorySName= 'del_'+ CategorySName where CategoryId= " & CategoryId & "")
                MyExecuteNonQuery(myCommand)

            Catch ex As Exception
                ' A fresh ErrorObj is assigned to the caller's ByRef variable, so the message
                ' arrives even if Nothing was passed. Any other reference the caller holds to the
                ' old object does not see it.
                objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                objError.Message = ex.Message
                Exit Sub
            Finally
                UnloadDB(False)
            End Try
        End Sub
#End Region

#Region "Get Category Method"
        ''' <summary>
        ''' Only CategoryId is read from objCategory as input. If no active row has that id, the
        ''' object is left unchanged and objError is not touched, so the caller cannot tell "not
        ''' found" from success by the message alone.
        ''' </summary>
        Public Shared Sub GetCategoryDetailsById(ByRef objCategory As Data.Master.Category, ByRef objError As Data.Common.ErrorObj)
            Dim myReader As OleDbDataReader
            Try
                setupDB()
                Dim myCommand As New OleDbCommand

                myCommand.CommandText = "select * from Categories where CategoryId= " & objCategory.CategoryId & " and RecordStatus=1 "

                myReader = MyExecuteReader(myCommand)

                If myReader.Read = True Then
                    ' CType of a DBNull column to String throws, which lands in the Catch. Fields
                    ' assigned before the failing one keep their new values. AbsentDayMins and
                    ' PAbsentDayMins use ToString instead, so a null there becomes "".
                    objCategory.CategoryFName = CType(myReader("CategoryFName"), String)
                    objCategory.CategorySName = CType(myReader("CategorySName"), String)
                    objCategory.ConsiderEarlyPunch = CType(myReader("ConsiderEarlyPunch"), String)
                    objCategory.ConsiderFirstLastPunch = CType(myReader("ConsiderFirstLastPunch"), String)
                    objCategory.ConsiderLatePunch = CType(myReader("ConsiderLatePunch"), String)
                    objCategory.DeductBreakHours = CType(myReader("DeductBreakHours"), String)
                    objCategory.GraceTime = CType(myReader("GraceTime"), String)
                    objCategory.EarlyGoingGraceTime = CType(myReader("EarlyGoingGraceTime"), String)
                    objCategory.HalfDayMins = CType(myReader("HalfDayMins"), String)
                    objCategory.AbsentDayMins = myReader("AbsentDayMins").ToString
                    objCategory.PHalfDayMins = CType(myReader("PHalfDayMins"), String)
                    objCategory.PAbsentDayMins = myReader("PAbsentDayMins").ToString
                    objCategory.MinOT = CType(myReader("MinOT"), String)
                    objCategory.MaxOT = CType(myReader("MaxOT"), String)
                    objCategory.SaturdayWeeklyOff = CType(myReader("SaturdayWeeklyOff"), String)
                    ' The column is named OTFormula while the property is OvertimeFormula,
                    ' matching the names used in the insert and update.
                    objCategory.OvertimeFormula = CType(myReader("OTFormula"), String)
                    objCategory.SundayWeeklyOff = CType(myReader("SundayWeeklyOff"), String)
                    objCategory.WhichSaturday = CType(myReader("WhichSaturday"), String)
                    objCategory.CalculateHalfDay = CType(myReader("CalculateHalfDay"), String)
                    objCategory.CalculateAbsentDay = CType(myReader("CalculateAbsentDay"), String)
                    objCategory.PCalculateHalfDay = CType(myReader("PCalculateHalfDay"), String)
                    objCategory.PCalculateAbsentDay = CType(myReader("PCalculateAbsentDay"), String)
                    objCategory.TransferHPintoCompOff = CType(myReader("TransferHPintoCompOff"), String)
                    objCategory.TransferWOPintoCompOff = CType(myReader("TransferWOPintoCompOff"), String)
                    objCategory.ForMissedPunch = CType(myReader("ForMissedPunch"), String)
                    objCategory.WeeklyOff1 = CType(myReader("WeeklyOff1"), String)
                    objCategory.WeeklyOff2 = CType(myReader("WeeklyOff2"), String)
                    objCategory.MarkWOandHAsAbsent = CType(myReader("MarkWOandHAsAbsent"), String)
                    objCategory.MarkAsAbsentForLate = CType(myReader("MarkAsAbsentForLate"), String)
                    objCategory.ContiousLateDay = CType(myReader("ContiousLateDay"), String)
                    objCategory.AbsentDayType = CType(myReader("AbsentDayType"), String)
                    objCategory.MarkWOandHAsPreDayAbsent = CType(myReader("MarkWOandHAsPreDayAbsent"), String)
                    objCategory.MarkWOandHAsBothDayAbsent = CType(myReader("MarkWOandHAsBothDayAbsent"), String)
                End If
            Catch ex As Exception
                objError.Message = ex.Message
                Exit Sub
            Finally
                UnloadDB(False)
            End Try
        End Sub
#End Region

#Region "Get Category Details"
        ''' <summary>
        ''' The rows come back ordered by short name in SQL, and the caller gets the first table's
        ''' DefaultView. On an exception objdataview keeps whatever it referred to before the call.
        ''' </summary>
        Public Shared Sub GetCategoryDetails(ByRef objdataview As DataView, ByRef objError As Data.Common.ErrorObj)
            Dim myDataSet As DataSet

            Try
                setupDB()
                Dim myCommand As OleDbCommand

                myCommand = New OleDbCommand()
                myCommand.CommandText = "select * from Categories where RecordStatus=1 order by CategorySName"

                myDataSet = New DataSet

                MyFill(myCommand, myDataSet)

                objdataview = myDataSet.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
                Exit Sub
            Finally
                UnloadDB(False)
            End Try
        End Sub
#End Region

#Region "Get CategoryNameList objects"

        ''' <summary>
        ''' Items are appended to the caller's list, which is never cleared, so calling twice with
        ''' the same list repeats every category. The list must already exist. If an exception
        ''' occurs partway, the items read so far stay in it.
        ''' </summary>
        Public Shared Sub GetCategoryNamesList(ByRef objCategoryList As ArrayList, ByRef objError As Data.Common.ErrorObj)
            Dim objBranch As eTimeTrackLiteLibrary.Data.Common.RecordList
            Dim myDataReader As OleDbDataReader

            Try
                setupDB()
                Dim myCommand As OleDbCommand

                myCommand = New OleDbCommand()
                myCommand.CommandText = "select * from Categories where RecordStatus=1  order by CategorySname"

                myDataReader = MyExecuteReader(myCommand)

                Do While myDataReader.Read()
                    objBranch = New Data.Common.RecordList
                    ' Each entry pairs CategoryId with the short name, not the full name, and
                    ' entries follow the ORDER BY on CategorySname.
                    objBranch.Id = CType(myDataReader("CategoryId"), Integer)
                    objBranch.Name = CType(myDataReader("CategorySName"), String)
                    objCategoryList.Add(objBranch)
                    ' This only clears the local variable; the object already added to the list is
                    ' unaffected.
                    objBranch = Nothing
                Loop
            Catch ex As Exception
                objError.Message = ex.Message
                Exit Sub
            Finally
                UnloadDB(False)
            End Try
        End Sub
#End Region

#Region "Validate Records"
        ''' <summary>
        ''' Checks run in a fixed order, and the first failing check's message is returned. The
        ''' empty string means the category passed every check, which is what AddCategory and
        ''' UpdateCategoryById test for.
        ''' </summary>
        Public Shared Function ValidateCategory(ByVal objCategory As Data.Master.Category) As String
            If Trim(objCategory.CategoryFName) = "" Then
                Return "Please enter Category Name."
            ElseIf Len(objCategory.CategoryFName) > 250 Then
                Return "Please enter Category Name with less than 250 characters."
            ElseIf Trim(objCategory.CategorySName) = "" Then
                Return "Please enter Short Name."
            ElseIf CommonFunctions.CheckSpecialCharacters(objCategory.CategoryFName) Then
                Return ("Special characters are not allowed. [  ] ' ! @ % #")
            ElseIf CommonFunctions.CheckSpecialCharacters(objCategory.CategorySName) Then
                Return ("Special characters are not allowed. [  ] ' ! @ % #")
            ElseIf Len(objCategory.CategorySName) > 50 Then
                Return "Please enter Short Name with less than 50 characters."
            ElseIf Not CommonFunctions.ValidateNumeric(objCategory.MinOT) Then
                Return "Please enter Minimum Over Time Minutes as a Numeric value."
            ElseIf Not CommonFunctions.ValidateNumeric(objCategory.MaxOT) Then
                Return "Please enter Minimum Over Time Minutes as a Numeric value."
            ElseIf Not CommonFunctions.ValidateNumeric(objCategory.GraceTime) Then
                Return "Please enter Grace Time as a Numeric value."
            ElseIf Not CommonFunctions.ValidateNumeric(objCategory.EarlyGoingGraceTime) Then
                Return "Please enter Grace Time as a Numeric value."
            ElseIf Not CommonFunctions.ValidateNumeric(objCategory.HalfDayMins) Then
                Return "Please enter Half Day Work Duration in Numeric value."
            ElseIf Not CommonFunctions.ValidateNumeric(objCategory.AbsentDayMins) Then
                Return "Please enter Absent Day Work Duration in Numeric value."
            ElseIf Not CommonFunctions.ValidateNumeric(objCategory.PHalfDayMins) Then
                Return "Please enter On Partial Day Half Day Work Duration in Numeric value."
            ElseIf Not CommonFunctions.ValidateNumeric(objCategory.PAbsentDayMins) Then
                Return "Please enter On Partial Day Absent Day Work Duration in Numeric value."
            Else
                Dim dr As OleDbDataReader
                Try
                    setupDB()
                    ' Full name is compared with full names and short name with short names, never
                    ' crosswise. Excluding the row's own CategoryId lets an update keep its
                    ' current names. Example: an active "Staff"/"STF" row blocks a new "Staff
                    ' Two"/"STF" because the short name matches.
                    Dim mycommand2 As New OleDbCommand("Select CategoryId From Categories  Where " & _
                                "(CategoryFName=  ?" & _
                                " or CategorySName=  ?" & _
                                ") and CategoryId <> " & objCategory.CategoryId & " and RecordStatus=1 ")
                    AddTextParameter(mycommand2, Trim(objCategory.CategoryFName))
                    AddTextParameter(mycommand2, Trim(objCategory.CategorySName))

                    dr = MyExecuteReader(mycommand2)

                    ' Any single active row is enough to report a clash; the id read is not used.
                    If dr.Read() = True Then
                        Return "Category Full Name or Category Short Name already exists"
                    End If
                Catch ex As Exception
                    ' A database failure during the clash check is returned as the validation
                    ' message, so it stops the add or update just like a field error. The Return
                    ' still runs UnloadDB(False) in Finally.
                    Return ex.Message
                Finally
                    UnloadDB(False)
                End Try

                ' Reached only when every field check passed and no clashing row was read.
                Return ""
            End If
        End Function
#End Region

    End Class
End Namespace
