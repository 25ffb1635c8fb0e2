' Validates, creates, edits, soft-deletes and reads rows of the MultiCardCombinations table, where
' each combination holds a controller, a door and five group columns. Add and Update both run
' ValidateMultiCardCombination first and stop if it returns any text, so its rules gate every
' write. Each database method opens the shared connection with setupDB and releases it with
' UnloadDB in a Finally block. Failures are reported by putting the exception text in
' objError.Message instead of throwing. Reads only return rows with RecordStatus 1, which a delete
' sets to 0.
Imports System.Linq
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Common
Imports eTimeTrackLiteLibrary.Data
Namespace Manage
Public Class MultiCardCombinationManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Returns an empty string when the combination may be saved, otherwise the message of the
    ''' first rule it breaks. The checks run in this order: name present, name at most 50
    ''' characters, at least one group, person count from 2 to 5, then name unique. For example, a
    ''' PersonCount of 1 or 6 is rejected before the database is touched, while 3 passes on to the
    ''' duplicate check.
    ''' </summary>
    Public Shared Function ValidateMultiCardCombination(ByVal objMultiCardCombination As MultiCardCombination) As String
        ValidateMultiCardCombination = ""

        If Trim(objMultiCardCombination.MultiCardCombinationName) = "" Then
            ValidateMultiCardCombination = "Please enter Multi Card Group Name."
            Exit Function
        End If

        ' Length is measured on the untrimmed name, so trailing spaces count against the limit
        ' even though the save methods trim them.
        If Len(objMultiCardCombination.MultiCardCombinationName) > 50 Then
            ValidateMultiCardCombination = "Please enter  Multi Card Combination Name with less than 50 characters."
            Exit Function
        End If

        If objMultiCardCombination.TotalGroupCount = 0 Then
            ValidateMultiCardCombination = "No group exists."
            Exit Function
        End If
        If objMultiCardCombination.PersonCount < 2 Then
            ValidateMultiCardCombination = "Atleast 2 Persons can open the door at the same time."
            Exit Function
        End If
        If objMultiCardCombination.PersonCount > 5 Then
            ValidateMultiCardCombination = "Atmost 5 Persons can open the door at the same time."
            Exit Function
        End If

        Try
            setupDB()
            Dim rdr As OleDbDataReader
            ' Looks for another active row with the same trimmed name. The record's own id is
            ' excluded, so saving an unchanged name on update is not reported as a duplicate.
            ' Single quotes are doubled so a name such as A'B stays inside the SQL literal.
            Dim mycmd As New OleDbCommand("Select MultiCardCombinationId From MultiCardCombinations where MultiCardCombinationName='" & Replace(Trim(objMultiCardCombination.MultiCardCombinationName), "'", "''") & "' and MultiCardCombinationId <>" & objMultiCardCombination.MultiCardCombinationId & " and  RecordStatus = 1")
            rdr = MyExecuteReader(mycmd)

            If rdr.Read() Then
                ValidateMultiCardCombination = "Multi Card Combination already exists."
                Exit Function
            End If
        Catch ex As Exception

            ' A database failure is returned as the validation message, so Add and Update treat it
            ' like a rule violation and skip the write.
            ValidateMultiCardCombination = ex.Message
            Exit Function
        Finally
            ' Finally also runs on the Exit Function paths above, so the connection is released on
            ' every route out of the Try.
            UnloadDB(False)

        End Try

        ValidateMultiCardCombination = ""
    End Function


    ''' <summary>
    ''' After validation, inserts the row as active and then reads the largest id back into the
    ''' ByRef object, so the caller receives the new key. When validation passes and nothing throws,
    ''' objError.Message stays the empty string set by the validator.
    ''' </summary>
    Public Shared Sub AddMultiCardCombination(ByRef objMultiCardCombination As MultiCardCombination, ByRef objError As ErrorObj)
        objError.Message = ValidateMultiCardCombination(objMultiCardCombination)

        If objError.Message <> "" Then
            Exit Sub
        End If
        Try
            setupDB()
            Dim rdr As OleDbDataReader

            Dim myenrollcmd As New OleDbCommand("Insert into MultiCardCombinations(MultiCardCombinationName,ControllerId,DoorId,Group1,Group2,Group3,Group4,Group5,RecordStatus) values('" & Replace(Trim(objMultiCardCombination.MultiCardCombinationName), "'", "''") & "','" & objMultiCardCombination.ControllerId & "','" & objMultiCardCombination.DoorId & "','" & objMultiCardCombination.Group1 & "','" & objMultiCardCombination.Group2 & "','" & objMultiCardCombination.Group3 & "','" & objMultiCardCombination.Group4 & "','" & objMultiCardCombination.Group5 & "',1)")
            MyExecuteNonQuery(myenrollcmd)

            Dim mycmd As New OleDbCommand("Select max(MultiCardCombinationId) From MultiCardCombinations")
            rdr = MyExecuteReader(mycmd)

            If rdr.Read() Then
                objMultiCardCombination.MultiCardCombinationId = rdr(0)
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same validation gate as Add, then overwrites the name, controller, door and all
    ''' five group columns of the row with this id. RecordStatus is not changed or filtered here.
    ''' </summary>
    Public Shared Sub UpdateMultiCardCombination(ByRef objMultiCardCombination As MultiCardCombination, ByRef objError As ErrorObj)
        objError.Message = ValidateMultiCardCombination(objMultiCardCombination)

        If objError.Message <> "" Then
            Exit Sub
        End If
        Try
            setupDB()
            Dim MyCmd As OleDbCommand

            MyCmd = New OleDbCommand("Update MultiCardCombinations set MultiCardCombinationName='" & Replace(Trim(objMultiCardCombination.MultiCardCombinationName), "'", "''") & "',ControllerId='" & objMultiCardCombination.ControllerId & _
             "',DoorId='" & Trim(objMultiCardCombination.DoorId) & "',Group1='" & objMultiCardCombination.Group1 & "',Group2= " & objMultiCardCombination.Group2 & _
          ",Group3='" & objMultiCardCombination.Group3 & "',Group4='" & objMultiCardCombination.Group4 & "',Group5='" & objMultiCardCombination.Group5 & "' where MultiCardCombinationId=  " & objMultiCardCombination.MultiCardCombinationId & "")

            MyExecuteNonQuery(MyCmd)


        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub


    ''' <summary>
    ''' Soft delete: setting RecordStatus to 0 hides the row from both Get methods and from the
    ''' duplicate-name check, and the stored name gets a del_ prefix. An id that matches no row
    ''' updates nothing and leaves objError untouched.
    ''' </summary>
    Public Shared Sub DeleteMultiCardCombination(ByVal MultiCardCombinationId As Integer, ByRef objError As ErrorObj)
        Try

            setupDB()
            Dim mycmd As OleDbCommand
            mycmd = New OleDbCommand("Update MultiCardCombinations set RecordStatus=0, MultiCardCombinationName= 'del_'+ MultiCardCombinationName   where MultiCardCombinationId= " & MultiCardCombinationId & "")
            MyExecuteNonQuery(mycmd)


        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the columns of the active row with this id into the passed object. If no active row
    ''' matches, the object keeps its incoming values and objError is not set, so the caller cannot
    ''' tell a missing row from a found one by the error alone.
    ''' </summary>
    Public Shared Sub GetMultiCardCombinationDetailsById(ByRef objMultiCardCombination As MultiCardCombination, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim myCmd As New OleDbCommand
            myCmd.CommandText = "select * from MultiCardCombinations where MultiCardCombinationId= " & objMultiCardCombination.MultiCardCombinationId & " and RecordStatus=1 "
            Dim rdr As OleDbDataReader
            rdr = MyExecuteReader(myCmd)
            If (rdr.Read) Then
                objMultiCardCombination.MultiCardCombinationName = rdr("MultiCardCombinationName")
                objMultiCardCombination.ControllerId = rdr("ControllerId")
                objMultiCardCombination.DoorId = rdr("DoorId")
                objMultiCardCombination.Group1 = rdr("Group1")
                objMultiCardCombination.Group2 = rdr("Group2")
                objMultiCardCombination.Group3 = rdr("Group3")
                objMultiCardCombination.Group4 = rdr("Group4")
                objMultiCardCombination.Group5 = rdr("Group5")

            End If

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Lists the active combinations for one door on one active controller, adding ControllerName
    ''' through an inner join, so combinations whose controller row is absent or inactive are left
    ''' out. The inner Try records query errors while the outer Finally always unloads the
    ''' connection. On failure, objdataView keeps the caller's value.
    ''' </summary>
    Public Shared Sub GetMultiCardCombinations(ByRef objdataView As DataView, ByVal DoorId As Integer, ByVal ControllerId As Integer, ByRef objError As ErrorObj)
        Try
            Dim objDataSet As DataSet
            Dim mycmd As OleDbCommand

            Try
                setupDB()
                mycmd = New OleDbCommand
                mycmd.CommandText = "SELECT MultiCardCombinations.MultiCardCombinationId, MultiCardCombinations.MultiCardCombinationName, MultiCardCombinations.ControllerId, MultiCardCombinations.Group1, MultiCardCombinations.Group2, MultiCardCombinations.Group3, MultiCardCombinations.Group4, MultiCardCombinations.Group5, MultiCardCombinations.RecordStatus, Controllers.ControllerName, MultiCardCombinations.DoorId FROM MultiCardCombinations INNER JOIN Controllers ON MultiCardCombinations.ControllerId = Controllers.ControllerId WHERE (((MultiCardCombinations.RecordStatus)=1) AND ((Controllers.RecordStatus)=1)  and MultiCardCombinations.DoorId=" & DoorId & " and  Controllers.ControllerId =" & ControllerId & ")"
                objDataSet = New DataSet
                MyFill(mycmd, objDataSet)
                objdataView = objDataSet.Tables(0).DefaultView

            Catch ex As Exception
                objError.Message = ex.Message
            End Try

        Finally
            UnloadDB(False)
        End Try
    End Sub

End Class
End Namespace
