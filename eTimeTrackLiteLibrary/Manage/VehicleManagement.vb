Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Namespace Manage
''' <summary>
''' Vehicles live in one table and are never removed. DeleteVehicle marks a row RecordStatus=0, and
''' most lookups here read only RecordStatus=1 rows. Every database method calls setupDB, then
''' UnloadDB(False) in Finally, and reports failures through objError.Message.
''' </summary>
Public Class VehicleManagement
    Inherits DatabaseConnection
    ''' <summary>
    ''' The filter is raw SQL placed after where and adds no RecordStatus condition, so it alone
    ''' decides whether deleted vehicles are included. The Return in Catch still lets Finally run.
    ''' </summary>
    Public Shared Sub GetVehicleDetailsWithFilterExperession(ByRef objdataview As DataView, ByVal FilterExperession As String, ByRef objError As ErrorObj)

        Try
            setupDB()
            Dim objCommand As OleDbCommand = New OleDbCommand
            objCommand.CommandText = "select * from  Vehicles where  " & FilterExperession & " order by VehicleNumber asc"
            Dim ds As DataSet = New DataSet
            MyFill(objCommand, ds)
            objdataview = ds.Tables(0).DefaultView

        Catch ex As Exception
            objError.Message = ex.Message
            Return
        Finally
            UnloadDB(False)
        End Try

    End Sub
#Region "Add Vehicle"
    ''' <summary>
    ''' Validation runs first, and the method returns before touching the database if it fails. On
    ''' success the new VehicleId is written back into objVehicle.
    ''' </summary>
    Public Shared Sub AddVehicle(ByRef objVehicle As Data.Master.Vehicle, ByRef objError As ErrorObj)
        objError.Message = ValidateVehicle(objVehicle)
        If objError.Message <> "" Then
            Exit Sub
        End If
        Try
            setupDB()

            ' RecordStatus is fixed at 1 in the statement itself. OleDb binds ? placeholders by
            ' position and ignores the @ names, so the seven AddWithValue calls must follow the
            ' column order.
            Dim objcommand As OleDbCommand = New OleDbCommand("Insert into Vehicles(VehicleNumber,VehicleBrand,VehicleModel,VehicleEdition,VehicleOwnerName,VehicleOwnerPhoneNumber,VehicleType,RecordStatus) values(?,?,?,?,?,?,?,1)")
            objcommand.Parameters.AddWithValue("@VehicleNumber", Trim(objVehicle.VehicleNumber))
            objcommand.Parameters.AddWithValue("@VehicleBrand", Trim(objVehicle.VehicleBrand))
            objcommand.Parameters.AddWithValue("@VehicleModel", Trim(objVehicle.VehicleModel))
            objcommand.Parameters.AddWithValue("@VehicleEdition", Trim(objVehicle.VehicleEdition))
            objcommand.Parameters.AddWithValue("@VehicleOwnerName", Trim(objVehicle.VehicleOwnerName))
            objcommand.Parameters.AddWithValue("@VehicleOwnerPhoneNumber", Trim(objVehicle.VehicleOwnerPhoneNumber))
            objcommand.Parameters.AddWithValue("@VehicleType", Trim(objVehicle.VehicleType))
            MyExecuteNonQuery(objcommand)

            ' ValidateVehicle refuses a number held by another active vehicle, so the highest
            ' active VehicleId with this number is the row just inserted.
            Dim objCommand1 As OleDbCommand = New OleDbCommand("Select max(VehicleId) From Vehicles Where VehicleNumber=? and RecordStatus=1")
            objCommand1.Parameters.AddWithValue("@VehicleNumber", Trim(objVehicle.VehicleNumber))
            Dim objdatareader As OleDbDataReader = MyExecuteReader(objCommand1)
            If objdatareader.Read Then
                objVehicle.VehicleId = objdatareader(0)
            End If

        Catch ex As Exception
            objError.Message = ex.Message

        Finally
            UnloadDB(False)
        End Try

    End Sub
#End Region
#Region "Update Vehicle"

    ''' <summary>
    ''' Only an active row is updated. An inactive or unknown id changes nothing and leaves objError
    ''' empty. Validation gates the update exactly as in AddVehicle.
    ''' </summary>
    Public Shared Sub UpdateVehicle(ByRef objVehicle As Data.Master.Vehicle, ByRef objError As ErrorObj)
        objError.Message = ValidateVehicle(objVehicle)
        If objError.Message <> "" Then
            Exit Sub
        End If

        Try
            setupDB()
            Dim objcommand As OleDbCommand = New OleDbCommand("update Vehicles set VehicleNumber=?,VehicleBrand=?,VehicleModel=?,VehicleEdition=?,VehicleOwnerName=?,VehicleOwnerPhoneNumber=?,VehicleType=?  where Vehicleid=" & objVehicle.VehicleId & " and RecordStatus=1")
            objcommand.Parameters.AddWithValue("@VehicleNumber", Trim(objVehicle.VehicleNumber))
            objcommand.Parameters.AddWithValue("@VehicleBrand", Trim(objVehicle.VehicleBrand))
            objcommand.Parameters.AddWithValue("@VehicleModel", Trim(objVehicle.VehicleModel))
            objcommand.Parameters.AddWithValue("@VehicleEdition", Trim(objVehicle.VehicleEdition))
            objcommand.Parameters.AddWithValue("@VehicleOwnerName", Trim(objVehicle.VehicleOwnerName))
            objcommand.Parameters.AddWithValue("@VehicleOwnerPhoneNumber", Trim(objVehicle.VehicleOwnerPhoneNumber))
            objcommand.Parameters.AddWithValue("@VehicleType", Trim(objVehicle.VehicleType))
            MyExecuteNonQuery(objcommand)

        Catch ex As Exception
            objError.Message = ex.Message

        Finally
            UnloadDB(False)
        End Try
    End Sub
#End Region
#Region "Delete Vehicle"

    ''' <summary>
    ''' The row stays in the table with RecordStatus=0 and a del_ prefix on its number. For example,
    ''' "AB12" becomes "del_AB12", so it no longer equals the number in lookups that do not filter
    ''' on RecordStatus. Deleting the same id twice gives "del_del_AB12".
    ''' </summary>
    Public Shared Sub DeleteVehicle(ByRef VehicleId As Integer, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objcommand As OleDbCommand = New OleDbCommand(" Update Vehicles  Set  RecordStatus=0,VehicleNumber='del_'+VehicleNumber where VehicleId= " & VehicleId)
            MyExecuteNonQuery(objcommand)

        Catch ex As Exception
            objError.Message = ex.Message

        Finally
            UnloadDB(False)
        End Try
    End Sub
#End Region
#Region "Get Vehicle Details"

    ''' <summary>
    ''' The seven fields are copied only when an active row exists. Otherwise the object keeps its
    ''' values and no message is set.
    ''' </summary>
    Public Shared Sub GetVehicleDetailsById(ByRef objVehicle As Data.Master.Vehicle, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objCommand As OleDbCommand = New OleDbCommand()
            objCommand.CommandText = "select * from Vehicles where RecordStatus=1 and VehicleId= " & objVehicle.VehicleId
            Dim objDataReader As OleDbDataReader = MyExecuteReader(objCommand)
            If objDataReader.Read Then
                objVehicle.VehicleNumber = objDataReader("VehicleNumber")
                objVehicle.VehicleBrand = objDataReader("VehicleBrand")
                objVehicle.VehicleModel = objDataReader("VehicleModel")
                objVehicle.VehicleEdition = objDataReader("VehicleEdition")
                objVehicle.VehicleOwnerName = objDataReader("VehicleOwnerName")
                objVehicle.VehicleOwnerPhoneNumber = objDataReader("VehicleOwnerPhoneNumber")
                objVehicle.VehicleType = objDataReader("VehicleType")
            End If
        Catch ex As Exception
            objError.Message = ex.Message

        Finally

            UnloadDB(False)
        End Try
    End Sub
#End Region
#Region "ValidateVehicle"

    ''' <summary>
    ''' The function returns "" when the vehicle may be saved; otherwise it returns the first
    ''' failing rule's message. Number, owner name and owner phone must be non-blank after trimming
    ''' and at most 250 characters measured untrimmed. No other active vehicle may have the same
    ''' trimmed number.
    ''' </summary>
    Public Shared Function ValidateVehicle(ByVal objVehicle As Data.Master.Vehicle) As String

        If Trim(objVehicle.VehicleNumber) = "" Then
            Return "Please enter Vehicle Number."
        ElseIf Trim(objVehicle.VehicleOwnerName) = "" Then
            Return "Please enter Vehicle Owner Name."
        ElseIf Trim(objVehicle.VehicleOwnerPhoneNumber) = "" Then
            Return "Please enter Vehicle Owner PhoneNumber."
        End If
        If Len(objVehicle.VehicleNumber) > 250 Then
            Return "Please enter Vehicle Number within 250 characters."
        End If
        If Len(objVehicle.VehicleOwnerName) > 250 Then
            Return "Please enter Vehicle Owner Name within 250 characters."
        End If
        If Len(objVehicle.VehicleOwnerPhoneNumber) > 250 Then
            Return "Please enter Vehicle Owner PhoneNumber within 250 characters."
        End If

        Try
            setupDB()
            ' The vehicle's own id is excluded, so an update that keeps its number is not reported
            ' as a duplicate.
            Dim objcommand As OleDbCommand = New OleDbCommand("Select VehicleId From Vehicles Where (VehicleNumber=  ? ) and VehicleId <> " & objVehicle.VehicleId & " and RecordStatus=1")
            objcommand.Parameters.AddWithValue("@VehicleNumber", Trim(objVehicle.VehicleNumber))

            Dim objDataReader As OleDbDataReader = MyExecuteReader(objcommand)
            If objDataReader.Read Then
                Return "Vehicle already exists."
            End If
            Return ""
        Catch ex As Exception
            ' A database error is returned as the validation message, which makes Add and Update
            ' stop with it. Finally still runs after each Return in this Try.
            Return ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Function
#End Region
#Region "Get Distinct Vehicle Types"
    ''' <summary>
    ''' The list is passed ByVal, but as a reference type the added types reach the caller. It must
    ''' not be Nothing and is not cleared first, so repeated calls append duplicates. Unlike the
    ''' other methods, failures report ex.ToString, the full exception text.
    ''' </summary>
    Public Shared Sub GetVehicleTypeList(ByVal VehicleTypeList As ArrayList, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objcommand As OleDbCommand = New OleDbCommand("Select distinct VehicleType from Vehicles where RecordStatus=1 order by VehicleType ")
            Dim objdatareader As OleDbDataReader = MyExecuteReader(objcommand)
            While objdatareader.Read
                VehicleTypeList.Add(CStr(objdatareader("VehicleType")))
            End While

        Catch ex As Exception
            objError.Message = ex.ToString
        Finally
            UnloadDB(False)
        End Try
    End Sub
#End Region
#Region "Get Selected Vehicles"
    ''' <summary>
    ''' AscDesc is appended directly after VehicleNumber with no space, so it must start with one.
    ''' For example, " desc" sorts descending, while "" keeps the default ascending order. The
    ''' filter is raw SQL, as in GetVehicleDetailsWithFilterExperession.
    ''' </summary>
    Public Shared Sub GetSelectedVehicles(ByRef objdataview As DataView, ByVal FilterExperession As String, ByRef objError As ErrorObj, ByVal AscDesc As String)

        Try
            setupDB()
            Dim objCommand As OleDbCommand = New OleDbCommand
            objCommand.CommandText = "select * from  Vehicles where  " & FilterExperession & " order by VehicleNumber" & AscDesc
            Dim ds As DataSet = New DataSet
            MyFill(objCommand, ds)
            objdataview = ds.Tables(0).DefaultView

        Catch ex As Exception
            objError.Message = ex.Message
            Return
        Finally
            UnloadDB(False)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' One Vehicle is appended per active row matching FilterExpression, in VehicleNumber order.
    ''' Because the filter follows "and", it must be a non-empty condition. arrObjList must already
    ''' exist, and after a failure partway it keeps the vehicles added before the error.
    ''' </summary>
    Public Shared Sub GetVehicleDetailsInArraylist(ByVal FilterExpression As String, ByRef arrObjList As ArrayList, ByRef objError As ErrorObj)
        Try
            setupDB()

            Dim objCommand As OleDbCommand = New OleDbCommand()
            objCommand.CommandText = "select * from vehicles  where RecordStatus=1  and " & FilterExpression & " order by VehicleNumber "
            Dim objDataSet As DataSet = New DataSet
            MyFill(objCommand, objDataSet)
            Dim ind As Integer = 0
            ' Rows are read by index from the filled table, and each Vehicle gets a fresh
            ' instance, so the list never holds the same object twice.
            While ind < objDataSet.Tables(0).Rows.Count
                Dim objVehicle As New Data.Master.Vehicle
                objVehicle.VehicleId = CInt(CStr(objDataSet.Tables(0).Rows(ind).Item("VehicleId")))
                objVehicle.VehicleNumber = objDataSet.Tables(0).Rows(ind).Item("VehicleNumber")
                objVehicle.VehicleModel = objDataSet.Tables(0).Rows(ind).Item("VehicleModel")
                objVehicle.VehicleBrand = objDataSet.Tables(0).Rows(ind).Item("VehicleBrand")
                objVehicle.VehicleEdition = objDataSet.Tables(0).Rows(ind).Item("VehicleEdition")
                objVehicle.VehicleOwnerName = objDataSet.Tables(0).Rows(ind).Item("VehicleOwnerName")

                objVehicle.VehicleOwnerPhoneNumber = objDataSet.Tables(0).Rows(ind).Item("VehicleOwnerPhoneNumber")
                objVehicle.VehicleType = objDataSet.Tables(0).Rows(ind).Item("VehicleType")
                arrObjList.Add(objVehicle)
                objVehicle = Nothing
                ind = ind + 1
            End While
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
End Class
End Namespace
