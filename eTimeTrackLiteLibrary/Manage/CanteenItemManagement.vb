' Stores and reads canteen item records (name, code, short name, employee and employer
' contribution) in the CanteenItems table for callers that pass a CanteenItem object and an
' ErrorObj. Add and Update first run ValidateCanteenItem and stop with its message when it is not
' empty. Every method that touches the database calls the inherited setupDB first and
' UnloadDB(False) in its Finally block. Failures are never thrown to the caller: the exception
' text is put in objError.Message, so an empty message is the caller's sign of success. Add writes
' the new id back into the object it was given.
Imports System.Data.OleDb

Namespace Manage
Public Class CanteenItemManagement
    Inherits DatabaseConnection

#Region "Public Methods"

    ''' <summary>
    ''' Adds the Canteen Item.
    ''' </summary>
    ''' <param name="objCanteenItem">The obj Canteen item.</param>
    ''' <param name="objError">The obj error.</param>
    ''' <remarks></remarks>
    Public Shared Sub AddCanteenItem(ByRef objCanteenItem As Data.Master.CanteenItem, ByRef objError As Data.Common.ErrorObj)
        Dim objcommand As OleDbCommand
        Dim objdatareader As OleDbDataReader
        Dim objcommand1 As OleDbCommand
        Dim ex As Exception
        ' ValidateCanteenItem opens and closes its own database round (its Finally calls
        ' UnloadDB), so that check is finished before the insert calls setupDB again.
        objError.Message = ValidateCanteenItem(objCanteenItem)
        If objError.Message <> "" Then
            Exit Sub
        End If
        Try
            setupDB()

            ' OleDb binds ? markers by position, so the AddWithValue calls must stay in the same
            ' order as the column list; the @ names are only labels.
            objcommand = New OleDbCommand("Insert into CanteenItems(CanteenItemName,CanteenItemCode,CanteenItemSName,EmployeeContribution,EmployerContribution) values(?,?,?,?,?)")
            objcommand.Parameters.AddWithValue("@CanteenItemName", Trim(objCanteenItem.CanteenItemName))
            objcommand.Parameters.AddWithValue("@CanteenItemCode", Trim(objCanteenItem.CanteenItemCode))
            objcommand.Parameters.AddWithValue("@CanteenItemSName", Trim(objCanteenItem.CanteenItemSName))
            ' Trim returns a String, so both contributions are sent as text; ValidateCanteenItem
            ' has already required them to pass ValidateNumeric.
            objcommand.Parameters.AddWithValue("@EmployeeContribution", Trim(objCanteenItem.EmployeeContribution))
            objcommand.Parameters.AddWithValue("@EmployerContribution", Trim(objCanteenItem.EmployerContribution))
            MyExecuteNonQuery(objcommand)

            ' The new id is taken as the largest CanteenItemId in the table right after the
            ' insert; if no row comes back, the object's id keeps its old value.
            objcommand1 = New OleDbCommand("Select max(CanteenItemId) From CanteenItems")
            objdatareader = MyExecuteReader(objcommand1)

            If objdatareader.Read() Then
                objCanteenItem.CanteenItemId = objdatareader(0)
            End If
            objdatareader.Close()

        Catch ex
            objError.Message = ex.Message

        Finally
            UnloadDB(False)
        End Try

    End Sub

    ''' <summary>
    ''' Updates the Canteen Item.
    ''' </summary>
    ''' <param name="objCanteenItem">The obj Canteen item.</param>
    ''' <param name="objError">The obj error.</param>
    ''' <remarks></remarks>
    Public Shared Sub UpdateCanteenItem(ByRef objCanteenItem As Data.Master.CanteenItem, ByRef objError As Data.Common.ErrorObj)
        Dim objcommand As OleDbCommand
        Dim ex As Exception
        objError.Message = ValidateCanteenItem(objCanteenItem)
        If objError.Message <> "" Then
            Exit Sub
        End If
        Try
            setupDB()

            ' Only the id is joined into the SQL text; the five ? values are bound in the order of
            ' the SET list. The number of rows changed is not checked, so an id that matches no
            ' row is not reported here.
            objcommand = New OleDbCommand("Update  CanteenItems set CanteenItemName=?, CanteenItemCode=?,CanteenItemSName= ?,EmployeeContribution= ? ,EmployerContribution= ? where CanteenItemId=  " & objCanteenItem.CanteenItemId & "")
            objcommand.Parameters.AddWithValue("@CanteenItemName", Trim(objCanteenItem.CanteenItemName))
            objcommand.Parameters.AddWithValue("@CanteenItemCode", Trim(objCanteenItem.CanteenItemCode))
            objcommand.Parameters.AddWithValue("@CanteenItemSName", Trim(objCanteenItem.CanteenItemSName))
            objcommand.Parameters.AddWithValue("@EmployeeContribution", Trim(objCanteenItem.EmployeeContribution))
            objcommand.Parameters.AddWithValue("@EmployerContribution", Trim(objCanteenItem.EmployerContribution))
            MyExecuteNonQuery(objcommand)

        Catch ex
            objError.Message = ex.Message

        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the Canteen item.
    ''' </summary>
    ''' <param name="CanteenItemId">The Canteen item id.</param>
    ''' <param name="objError">The obj error.</param>
    ''' <remarks></remarks>
    Public Shared Sub DeleteCanteenItem(ByRef CanteenItemId As Integer, ByRef objError As Data.Common.ErrorObj)
        Dim objcommand As OleDbCommand
        Dim ex As Exception
        Try
            setupDB()
            ' No validation runs before the delete, and objError.Message is only set when an
            ' exception is caught.
            objcommand = New OleDbCommand("Delete From CanteenItems where CanteenItemId= " & CanteenItemId & "")
            MyExecuteNonQuery(objcommand)

        Catch ex
            objError.Message = ex.Message

        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Gets the Canteen Item names list.
    ''' </summary>
    ''' <param name="objCanteenItemList">The obj Canteen item list.</param>
    ''' <param name="objError">The obj error.</param>
    ''' <remarks></remarks>
    Public Shared Sub GetCanteenItemNamesList(ByRef objCanteenItemList As ArrayList, ByRef objError As Data.Common.ErrorObj)
        Dim objrecord As Data.Common.RecordList
        Dim objdatareader As OleDbDataReader
        Dim objcommand As OleDbCommand
        Dim ex As Exception
        Try
            setupDB()

            objcommand = New OleDbCommand
            objcommand.CommandText = "select * from CanteenItems "

            objdatareader = MyExecuteReader(objcommand)
            ' Rows are appended to the list the caller passes in, which is never cleared, so
            ' calling twice on the same list gives each item twice. Id holds the item code rather
            ' than CanteenItemId, and Name holds the short name; there is no ORDER BY, so order is
            ' whatever the database returns.
            While objdatareader.Read()
                objrecord = New Data.Common.RecordList
                objrecord.Id = objdatareader("CanteenItemCode")
                objrecord.Name = objdatareader("CanteenItemSName")
                objCanteenItemList.Add(objrecord)
                objrecord = Nothing
            End While

        Catch ex
            objError.Message = ex.Message

        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Gets the Canteen Item details by id.
    ''' </summary>
    ''' <param name="objCanteenItem">The Canteen item.</param>
    ''' <param name="objError">The obj error.</param>
    ''' <remarks></remarks>
    Public Shared Sub GetCanteenItemDetailsById(ByRef objCanteenItem As Data.Master.CanteenItem, ByRef objError As Data.Common.ErrorObj)
        Dim objdatareader As OleDbDataReader
        Dim objcommand As OleDbCommand
        Dim ex As Exception
        Try
            setupDB()

            objcommand = New OleDbCommand
            ' Fills the passed object in place using its CanteenItemId. When no row matches, its
            ' fields keep their old values and objError is not set, so a missing id looks the same
            ' as success.
            objcommand.CommandText = "select * from CanteenItems where CanteenItemId= " & objCanteenItem.CanteenItemId

            objdatareader = MyExecuteReader(objcommand)
            If objdatareader.Read() Then
                objCanteenItem.CanteenItemName = objdatareader("CanteenItemName")
                objCanteenItem.CanteenItemCode = objdatareader("CanteenItemCode")
                objCanteenItem.CanteenItemSName = objdatareader("CanteenItemSName")
                objCanteenItem.EmployeeContribution = objdatareader("EmployeeContribution")
                objCanteenItem.EmployerContribution = objdatareader("EmployerContribution")
            End If

        Catch ex
            objError.Message = ex.Message

        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Gets the Canteen Item details.
    ''' </summary>
    ''' <param name="objdataView">The objdata view.</param>
    ''' <param name="objError">The obj error.</param>
    ''' <remarks></remarks>
    Public Shared Sub GetCanteenItemDetails(ByRef objdataView As DataView, ByRef objError As Data.Common.ErrorObj)
        Dim objDataSet As DataSet
        Dim objcommand As OleDbCommand
        Dim ex As Exception
        Try
            setupDB()

            objcommand = New OleDbCommand
            ' The whole table is read, sorted by short name, and the first table's DefaultView is
            ' handed back; on an exception the caller's view is left as it was.
            objcommand.CommandText = "select * from CanteenItems order By CanteenItemSName"
            objDataSet = New DataSet
            MyFill(objcommand, objDataSet)
            objdataView = objDataSet.Tables(0).DefaultView

        Catch ex
            objError.Message = ex.Message

        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the Canteen Item.
    ''' </summary>
    ''' <param name="objCanteenItem">The Canteen item.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ValidateCanteenItem(ByVal objCanteenItem As Data.Master.CanteenItem) As String
        Dim objdatareader As OleDbDataReader
        Dim objcommand As OleDbCommand
        Dim ex As Exception
        ' Checks run in a fixed order and only the first failure is returned; for example, an
        ' empty name together with an empty code reports only the name.
        If Trim(objCanteenItem.CanteenItemName) = "" Then
            Return "Please enter Canteen Item Name."
        End If
        ' Len is taken on the untrimmed name, so trailing spaces count toward the limit; a name of
        ' exactly 250 characters passes.
        If Len(objCanteenItem.CanteenItemName) > 250 Then
            Return "Please enter Canteen Item Name with less than 250 characters."
        End If
        If Trim(objCanteenItem.CanteenItemCode) = "" Then
            Return "Please enter Item code."
        End If
        If Trim(objCanteenItem.CanteenItemSName) = "" Then
            Return "Please enter Item Short Name."
        End If
        If Len(objCanteenItem.CanteenItemCode) > 50 Then
            Return "Please enter Item code with less than 50 characters."
        End If

        ' The code, employee contribution and employer contribution must each pass
        ' CommonFunctions.ValidateNumeric; the short name has no length or format check.
        If Not Utilities.CommonFunctions.ValidateNumeric(objCanteenItem.CanteenItemCode) Then
            Return "Please Enter Employee Canteen Item Code is Numeric only."
        End If
        If Not Utilities.CommonFunctions.ValidateNumeric(objCanteenItem.EmployeeContribution) Then
            Return "Please Enter Employee Contirbution is Numeric only."
        End If
        If Not Utilities.CommonFunctions.ValidateNumeric(objCanteenItem.EmployerContribution) Then
            Return "Please Enter Employer Contribution  is Numeric only."
        End If
        Try
            setupDB()
            ' Any other row sharing the trimmed name, code or short name blocks the save. The
            ' object's own id is excluded, so updating item 7 with its name unchanged skips row 7
            ' and passes, while giving it the code already used by item 3 returns the clash
            ' message.
            objcommand = New OleDbCommand("Select CanteenItemId From CanteenItems Where ( CanteenItemName=  ? or CanteenItemCode=  ? or CanteenItemSName=  ?) and CanteenItemId <> " & objCanteenItem.CanteenItemId)
            objcommand.Parameters.AddWithValue("@CanteenItemName", Trim(objCanteenItem.CanteenItemName))
            objcommand.Parameters.AddWithValue("@CanteenItemCode", Trim(objCanteenItem.CanteenItemCode))
            objcommand.Parameters.AddWithValue("@CanteenItemSName", Trim(objCanteenItem.CanteenItemSName))
            objdatareader = MyExecuteReader(objcommand)
            If objdatareader.Read() Then
                Return "Canteen Item Name or Code already exists."
            End If
            ' An empty string means the item may be saved; Add and Update treat any other text as
            ' the error. A database exception is also returned as text, so it blocks the save the
            ' same way.
            Return ""


        Catch ex
            Return ex.Message

        Finally
            UnloadDB(False)
        End Try
    End Function

#End Region

End Class
End Namespace
