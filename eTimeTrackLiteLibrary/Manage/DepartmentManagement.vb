Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Utilities
Imports eTimeTrackLiteLibrary.Data.Common

Namespace Manage
    Public Class DepartmentManagement
        Inherits DatabaseConnection


        ''' <summary>
        ''' Validation runs first, and on any message the method returns before the database is
        ''' opened. After the insert, the new key is read back as the largest DepartmentId whose
        ''' full name equals the trimmed name and is written into the caller's objDepartment.
        ''' Validation rejects a full name already held by another active department, and deleted
        ''' rows carry a del_ prefix, so the match is normally the row just inserted.
        ''' </summary>
        Public Shared Sub AddDepartment(ByRef objDepartment As Data.Master.Department, ByRef objError As ErrorObj)

            ' ValidateDepartment calls setupDB and UnloadDB itself, so it runs before this method
            ' calls setupDB rather than inside the Try.
            objError.Message = ValidateDepartment(objDepartment)
            If Not objError.Message = "" Then
                Exit Sub
            End If



            Try
                setupDB()

                ' Each value is trimmed and its single quotes are doubled so it stays inside its
                ' SQL literal. For example, O'Neil Ops becomes 'O''Neil Ops'.
                Dim objDepartmentAddCmd As New OleDbCommand("Insert into Departments(DepartmentFName,DepartmentSname,Description) values('" + Replace(Trim(objDepartment.DepartmentFullName), "'", "''") + "','" + Replace(Trim(objDepartment.DepartmentShortName), "'", "''") + "','" + Replace(Trim(objDepartment.Description), "'", "''") + "')")
                MyExecuteNonQuery(objDepartmentAddCmd)

                Dim IdentityCmd As New OleDbCommand("Select max(DepartmentId) From Departments where DepartmentFName=?")
                IdentityCmd.Parameters.AddWithValue("@DepartmentFName", Trim(objDepartment.DepartmentFullName))
                Dim IdentityDR As OleDbDataReader = MyExecuteReader(IdentityCmd)
                If IdentityDR.Read Then
                    objDepartment.DepartmentId = IdentityDR(0)
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' ValidateDepartment leaves the department's own DepartmentId out of the duplicate check,
        ''' so saving a department with unchanged names passes. Every text column is overwritten
        ''' with the trimmed value, and the row is chosen by DepartmentId.
        ''' </summary>
        Public Shared Sub UpdateDepartment(ByRef objDepartment As Data.Master.Department, ByRef objError As ErrorObj)
            objError.Message = ValidateDepartment(objDepartment)
            If Not objError.Message = "" Then
                Exit Sub
            End If

            Try
                setupDB()

                Dim objDepartmentUpdateCmd As New OleDbCommand("Update Departments set DepartmentFName='" & Replace(Trim(objDepartment.DepartmentFullName), "'", "''") & "',DepartmentSname='" & Replace(Trim(objDepartment.DepartmentShortName), "'", "''") & "',Description='" & Replace(Trim(objDepartment.Description), "'", "''") & "' where DepartmentId=  " & objDepartment.DepartmentId & "")
                MyExecuteNonQuery(objDepartmentUpdateCmd)

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' This is a soft delete. It is refused while any active employee (RecordStatus=1) still
        ''' references the department. Otherwise the row is marked RecordStatus=0 and both names get
        ''' a del_ prefix, so Sales becomes del_Sales. The active-only duplicate check and the name
        ''' lookup in AddDepartment then no longer match the deleted row.
        ''' </summary>
        Public Shared Sub DeleteDepartment(ByRef DepartmentId As Integer, ByRef objError As ErrorObj)

            Try
                setupDB()

                Dim objDepartmentDeleteValid As New OleDbCommand("select 1 as EmployeeStatus   From Employees where DepartmentId= " & DepartmentId & " and RecordStatus=1")
                Dim ObjDepartmentDeleteValidDR As OleDbDataReader = MyExecuteReader(objDepartmentDeleteValid)

                If ObjDepartmentDeleteValidDR.Read Then
                    objError.Message = "You Can't delete. Employee exists for selected Department."
                    ' Exit Sub inside the Try still runs the Finally block, so UnloadDB happens on
                    ' this path too.
                    Exit Sub
                End If

                Dim objDepartmentDelete As New OleDbCommand("Update Departments set RecordStatus=0 , DepartmentFName= 'del_'+ DepartmentFName, DepartmentSName= 'del_'+ DepartmentSName where DepartmentId= " & DepartmentId & "")
                MyExecuteNonQuery(objDepartmentDelete)

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Only active departments are returned, sorted by full name, as the default view of the
        ''' first filled table. If an error occurs, ObjDataview is not assigned.
        ''' </summary>
        Public Shared Sub GetDepartmentList(ByRef ObjDataview As DataView, ByRef objError As ErrorObj)
            Try
                setupDB()

                Dim Objcmd As New OleDbCommand
                Objcmd.CommandText = "select * from Departments where RecordStatus=1  order by DepartmentFName"

                Dim Objds As New DataSet
                MyFill(Objcmd, Objds)
                ObjDataview = Objds.Tables(0).DefaultView

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub


        ''' <summary>
        ''' The lookup uses ObjDepartment.DepartmentId. The three text fields are filled only when
        ''' an active row exists. When no row matches, the object is left unchanged and no error
        ''' message is set.
        ''' </summary>
        Public Shared Sub GetDepartmentDetailsById(ByRef ObjDepartment As Data.Master.Department, ByRef objError As ErrorObj)
            Try
                setupDB()

                Dim Objcmd As New OleDbCommand
                Objcmd.CommandText = "select * from Departments where DepartmentId= " & ObjDepartment.DepartmentId & " and RecordStatus=1 "

                Dim objdr As OleDbDataReader = MyExecuteReader(Objcmd)
                If objdr.Read Then
                    ObjDepartment.DepartmentFullName = objdr("DepartmentFName")
                    ObjDepartment.DepartmentShortName = objdr("DepartmentSName")
                    ObjDepartment.Description = objdr("Description")
                End If

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Adds one RecordList per active department to the caller's list, pairing DepartmentId
        ''' with the short name, in short-name order. The list is appended to and never cleared
        ''' here.
        ''' </summary>
        Public Shared Sub GetDepartmentNamesList(ByRef objDepartmentList As ArrayList, ByRef objError As ErrorObj)
            Try
                setupDB()

                Dim Objcmd As New OleDbCommand
                Objcmd.CommandText = "select * from Departments where RecordStatus=1   order by DepartmentSName"

                Dim objdr As OleDbDataReader = MyExecuteReader(Objcmd)

                Do While objdr.Read
                    Dim ObjDepartmentIdName As New Data.Common.RecordList
                    ObjDepartmentIdName.Id = objdr("DepartmentId")
                    ObjDepartmentIdName.Name = objdr("DepartmentSName")
                    objDepartmentList.Add(ObjDepartmentIdName)
                    ObjDepartmentIdName = Nothing
                Loop

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Returns an empty string when the department is valid, and otherwise the first failing
        ''' rule's message. The rules are checked in this order: blank names after trimming, special
        ''' characters, lengths, then duplicates in the database. Lengths are measured on the
        ''' untrimmed text, so a 250-character full name passes and 251 fails. The limits are 250
        ''' for the full name and 50 for the short name.
        ''' </summary>
        Public Shared Function ValidateDepartment(ByVal objDepartment As Data.Master.Department) As String

            If (Trim(objDepartment.DepartmentFullName) = "") Then
                Return "Please enter Department Name."
            ElseIf (Trim(objDepartment.DepartmentShortName) = "") Then
                Return "Please enter Short Name."
            ElseIf CommonFunctions.CheckSpecialCharacters(objDepartment.DepartmentFullName) Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            ElseIf CommonFunctions.CheckSpecialCharacters(objDepartment.DepartmentShortName) Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            ElseIf (Len(objDepartment.DepartmentFullName) > 250) Then
                Return "Please enter Department Name with less than 250 characters."
            ElseIf (Len(objDepartment.DepartmentShortName) > 50) Then
                Return "Please enter Short Name with less than 50 characters."
            End If

            Try
                setupDB()

                ' A clash on either name with another active department is enough to fail.
                ' Excluding the record's own DepartmentId is what allows an update to keep its
                ' current names.
                Dim Objcmd As New OleDbCommand("Select DepartmentId From Departments Where (DepartmentFName=  '" + Replace(Trim(objDepartment.DepartmentFullName), "'", "''") + "' or DepartmentSName=  '" + Replace(Trim(objDepartment.DepartmentShortName), "'", "''") + "') and DepartmentId <> " & objDepartment.DepartmentId & " and RecordStatus=1 ")
                Dim OBJDR As OleDbDataReader = MyExecuteReader(Objcmd)
                If OBJDR.Read Then
                    Return "Department Name or Short Name already exists."
                Else
                    Return ""
                End If
            Catch ex As Exception
                ' A database failure comes back as the validation message, so AddDepartment and
                ' UpdateDepartment stop without writing anything.
                Return ex.Message
            Finally
                UnloadDB()
            End Try


        End Function

    End Class

End Namespace
