' Stores and reads "first cards" and their member employees through OLE DB, with each card tied to
' one door and one time zone. Every public routine opens the shared connection with setupDB, runs
' its SQL through the inherited MyFill, MyExecuteReader or MyExecuteNonQuery helpers, and releases
' it with UnloadDB(False) in a Finally block. Failures come back to the caller in objError.Message
' rather than as exceptions. AddFirstCard and UpdateFirstCard first call ValidateFirstCard, which
' opens and releases its own connection before the caller opens a new one. Deletes set
' RecordStatus to 0 instead of removing rows, and reads return only rows whose RecordStatus is 1.
Imports eTimeTrackLiteLibrary.DatabaseConnection
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports System.Data.OleDb

Namespace Manage
    Public Class FirstCardManagement
        Inherits DatabaseConnection
        Public Shared Sub GetFirstCards(ByVal DoorId As Integer, ByRef objdataView As DataView, ByRef objError As ErrorObj)
            Try
                Call setupDB()
                Dim objcmd As New OleDbCommand
                ' Cards whose time zone has been soft-deleted are also left out, because the join
                ' filters on both RecordStatus columns.
                objcmd.CommandText = "SELECT FirstCards.FirstCardId, FirstCards.FirstCardName, FirstCards.TimeZoneId, TimeZones.TimeZoneName FROM FirstCards INNER JOIN TimeZones ON FirstCards.TimeZoneId = TimeZones.TimeZoneId where FirstCards.RecordStatus=1 and TimeZones.RecordStatus=1 and FirstCards.Doorid=" & DoorId
                Dim objdataSet As New DataSet
                Call MyFill(objcmd, objdataSet)
                objdataView = objdataSet.Tables(0).DefaultView
            Catch objException As Exception
                objError.Message = objException.Message
            Finally
                Call UnloadDB(False)
            End Try
        End Sub
        Public Shared Sub AddFirstCard(ByRef objFirstCard As FirstCard, ByRef objError As ErrorObj)
            ' Validation runs outside the Try, so a rejected card returns before any connection is
            ' opened here.
            objError.Message = ValidateFirstCard(objFirstCard)
            If objError.Message <> "" Then Exit Sub
            Try
                Call setupDB()
                Dim objcmd As OleDbCommand
                ' Only the trimmed name is bound as a parameter. TimeZoneId and DoorId are written
                ' into the SQL as quoted literals.
                objcmd = New OleDbCommand("Insert into FirstCards(FirstCardName,TimeZoneId,DoorId,RecordStatus) values(?,'" & objFirstCard.TimeZoneId & "','" & objFirstCard.DoorId & "',1)")
                objcmd.Parameters.AddWithValue("@FirstCardName", Trim(objFirstCard.FirstCardName))
                Call MyExecuteNonQuery(objcmd)
                Dim objdataReader As OleDbDataReader
                ' The highest FirstCardId is taken as the id of the row just inserted and written
                ' back through the ByRef argument. Callers such as AddFirstCardMembers need that
                ' id.
                objcmd = New OleDbCommand("Select max(FirstCardId) From FirstCards")
                objdataReader = MyExecuteReader(objcmd)
                If objdataReader.Read Then
                    objFirstCard.FirstCardId = objdataReader(0)
                End If
            Catch objException As Exception
                objError.Message = objException.Message
            Finally
                Call UnloadDB(False)
            End Try
        End Sub
        Public Shared Sub UpdateFirstCard(ByRef objFirstCard As FirstCard, ByRef objError As ErrorObj)
            objError.Message = ValidateFirstCard(objFirstCard)
            If objError.Message <> "" Then Exit Sub
            Try
                Dim objcmd As OleDbCommand
                ' The inner Try records the error, and the outer Finally still releases the
                ' connection.
                Try
                    Call setupDB()
                    objcmd = New OleDbCommand("Update FirstCards set FirstCardName=?,TimeZoneId='" & objFirstCard.TimeZoneId & "',DoorId='" & objFirstCard.DoorId & "' where FirstCardId= " & objFirstCard.FirstCardId & "")
                    objcmd.Parameters.AddWithValue("@FirstCardName", Trim(objFirstCard.FirstCardName))
                    Call MyExecuteNonQuery(objcmd)
                Catch objException As Exception
                    objError.Message = objException.Message
                End Try
            Finally
                Call UnloadDB(False)
            End Try
        End Sub
        Public Shared Sub DeleteFirstCard(ByRef FirstCardId As Integer, ByRef objError As ErrorObj)
            Try
                Call setupDB()
                Dim objcmd As OleDbCommand
                ' Soft delete that also prefixes the name, so a card named Main is stored as
                ' del_Main. The two updates run as separate statements, so an error in the second
                ' leaves the first in place.
                objcmd = New OleDbCommand("Update FirstCards set RecordStatus=0, FirstCardName= 'del_'+ FirstCardName   where FirstCardId= " & FirstCardId & "")
                Call MyExecuteNonQuery(objcmd)
                Dim objcmd1 As OleDbCommand
                ' All member rows of the card are made inactive, whichever employees they hold.
                objcmd1 = New OleDbCommand("Update FirstCardMembers set RecordStatus=0   where FirstCardId= " & FirstCardId & "")
                Call MyExecuteNonQuery(objcmd1)
            Catch objException As Exception
                objError.Message = objException.Message
            Finally
                Call UnloadDB(False)
            End Try
        End Sub
        Public Shared Sub GetFirstCardDetailsById(ByRef objFirstCard As FirstCard, ByRef objError As ErrorObj)
            Try
                Call setupDB()
                Dim objcmd As New OleDbCommand
                objcmd.CommandText = "select * from FirstCards where FirstCardId= " & objFirstCard.FirstCardId & " and RecordStatus=1 "

                Dim objdataReader As OleDbDataReader
                objdataReader = MyExecuteReader(objcmd)
                ' If no active card has this id, the fields keep their incoming values and no
                ' error is set.
                If objdataReader.Read Then
                    objFirstCard.FirstCardName = objdataReader("FirstCardName")
                    objFirstCard.TimeZoneId = objdataReader("TimeZoneId")
                    objFirstCard.DoorId = objdataReader("DoorId")
                End If


            Catch objException As Exception
                objError.Message = objException.Message
            Finally
                Call UnloadDB(False)
            End Try
        End Sub
        Public Shared Function ValidateFirstCard(ByVal objFirstCard As FirstCard) As String
            ' Checks run in order and the first failure wins. Blank name, then length, then time
            ' zone, then duplicates.
            If Trim(objFirstCard.FirstCardName) = "" Then
                Return "Please enter FirstCard Name."
            ElseIf Len(objFirstCard.FirstCardName) > 50 Then
                Return "Please enter FirstCard Name with less than 50 characters."

            ElseIf objFirstCard.TimeZoneId = 0 Then
                Return "Please select any Timezone."

            Else
                Try
                    Call setupDB()
                    Dim objcmd As OleDbCommand
                    Dim objdataReader As OleDbDataReader
                    ' A clash is any other active card on the same door with the same name or the
                    ' same time zone. A door can therefore hold at most one active card per time
                    ' zone. The FirstCardId exclusion stops an update from matching its own row.
                    objcmd = New OleDbCommand("Select FirstCardId From FirstCards where (FirstCardName=? or (TimeZoneId=" & objFirstCard.TimeZoneId & "))  and FirstCardId <>" & objFirstCard.FirstCardId & " and DoorId=" & objFirstCard.DoorId & " and  RecordStatus = 1")
                    objcmd.Parameters.AddWithValue("@FirstCardName", objFirstCard.FirstCardName)
                    objdataReader = MyExecuteReader(objcmd)
                    If objdataReader.Read Then
                        ' Returning inside the Try still runs the Finally, so the connection is
                        ' released on every path.
                        Return "First Card already exists."
                    End If
                Catch objException As Exception
                    Return objException.Message
                Finally
                    Call UnloadDB(False)
                End Try
                ' An empty string means the card is valid. Callers test for exactly that.
                Return ""
            End If
        End Function
        Public Shared Sub AddFirstCardMembers(ByRef objFirstCard As FirstCard, ByRef Message As String, ByRef objError As ErrorObj)

            Try
                Call setupDB()
                Dim i As Integer
                i = 0
                ' The loop runs once per entry in EmplyeeIdList, and each entry is cast to
                ' Employee. An empty list does nothing and sets no error.
                While i < objFirstCard.EmplyeeIdList.Count
                    Dim objcmd As OleDbCommand
                    Dim objdataReader As OleDbDataReader
                    ' Finds an active membership of this employee in a different active card on
                    ' the same door and time zone. For example, if employee 7 already belongs to
                    ' card 3 for door 2 and time zone 5, adding employee 7 to card 4 with that
                    ' door and time zone is skipped.
                    objcmd = New OleDbCommand("SELECT FirstCardMembers.EmployeeId FROM FirstCardMembers INNER JOIN FirstCards ON FirstCardMembers.FirstCardId = FirstCards.FirstCardId where (FirstCardMembers.FirstCardId <> " & objFirstCard.FirstCardId & " And FirstCardMembers.EmployeeId = " & CType(objFirstCard.EmplyeeIdList(i), Employee).EmployeeId & " And FirstCardMembers.RecordStatus = 1 And FirstCards.TimeZoneId = " & objFirstCard.TimeZoneId & " And FirstCards.RecordStatus = 1   and  FirstCards.DoorId=" & objFirstCard.DoorId & ")")
                    objdataReader = MyExecuteReader(objcmd)
                    ' Employees that fail the check are skipped silently. The caller gets no error
                    ' or count for them, and the Message argument is never assigned.
                    If Not objdataReader.Read Then
                        Dim objcmd1 As OleDbCommand
                        objcmd1 = New OleDbCommand("Insert into FirstCardMembers(FirstCardId,EmployeeId,RecordStatus) values('" & objFirstCard.FirstCardId & "','" & CType(objFirstCard.EmplyeeIdList(i), Employee).EmployeeId & "',1)")
                        Call MyExecuteNonQuery(objcmd1)
                    End If
                    ' An exception stops the loop, but the rows already inserted remain.
                    i = i + 1
                End While
            Catch objException As Exception
                objError.Message = objException.Message
            Finally
                Call UnloadDB(False)
            End Try
        End Sub
        Public Shared Sub GetFirstCardMembers(ByVal FirstCardId As Integer, ByRef objdataView As DataView, ByRef objError As ErrorObj)
            Try
                Call setupDB()
                Dim objcmd As New OleDbCommand
                ' Every join is an inner join, so a member whose employee, department, category or
                ' company row is missing does not appear. Only FirstCardMembers.RecordStatus is
                ' filtered, not the card's own status.
                objcmd.CommandText = "SELECT Employees.EmployeeName, Employees.EmployeeCode, Employees.StringCode, Employees.NumericCode, Employees.EmployeeRFIDNumber, Employees.EmployeeCodeInDevice,Employees.DOJ, Employees.DOR, Employees.DepartmentId, Employees.CompanyId, Employees.CategoryId, Departments.DepartmentSName, Categories.CategorySName, Companies.CompanySName, FirstCardMembers.FirstCardMemberId, FirstCards.FirstCardId, FirstCardMembers.EmployeeId FROM (FirstCards INNER JOIN FirstCardMembers ON FirstCards.FirstCardId = FirstCardMembers.FirstCardId) INNER JOIN (((Departments INNER JOIN Employees ON Departments.DepartmentId = Employees.DepartmentId) INNER JOIN Categories ON Employees.CategoryId = Categories.CategoryId) INNER JOIN Companies ON Employees.CompanyId = Companies.CompanyId) ON FirstCardMembers.EmployeeId = Employees.EmployeeId where FirstCardMembers.RecordStatus=1 and FirstCardMembers.FirstCardId = " & FirstCardId & ""

                Dim objdataSet As New DataSet
                Call MyFill(objcmd, objdataSet)
                objdataView = objdataSet.Tables(0).DefaultView
            Catch objException As Exception
                objError.Message = objException.Message
            Finally
                Call UnloadDB(False)
            End Try
        End Sub

        Public Shared Sub DeleteFirstCardMembers(ByVal ObjFirstCard As FirstCard, ByRef objError As ErrorObj)
            Try
                Call setupDB()
                Dim i As Integer
                i = 0
                While i < ObjFirstCard.EmplyeeIdList.Count
                    Dim objcmd As OleDbCommand
                    ' Only membership rows of this card for the listed employees are made
                    ' inactive. Memberships of the same employee in other cards are untouched.
                    objcmd = New OleDbCommand("Update FirstCardMembers set RecordStatus=0   where EmployeeId =" & CType(ObjFirstCard.EmplyeeIdList(i), Employee).EmployeeId & " and FirstCardId= " & ObjFirstCard.FirstCardId & "")
                    Call MyExecuteNonQuery(objcmd)
                    i = i + 1
                End While
            Catch objException As Exception
                objError.Message = objException.Message
            Finally
                Call UnloadDB(False)
            End Try
        End Sub
    End Class
End Namespace
