Option Explicit On
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.DatabaseLayer
Imports eTimeTrackLiteLibrary.Data
Namespace Manage
''' <summary>
''' Stores and reads visitors, their visit logs and their fingerprint templates through OleDb
''' commands that run on the inherited database helpers. Most public methods follow one pattern:
''' optional validation that returns a message, then setupDB, then SQL text built by concatenating
''' values (quotes doubled by SqlText), then MyExecuteNonQuery, MyExecuteReader or MyFill, with
''' UnloadDB(False) in Finally. Exceptions raised inside the Try blocks are caught and their
''' messages are copied into objError.Message, so callers must test that message for "" to detect
''' success. The add methods write the new key back into the ByRef object through a follow-up max()
''' query. Visitors are flagged inactive through RecordStatus, while visit logs are removed
''' outright.
''' </summary>
Public Class VisitorManagement : Inherits DatabaseConnection

    ''' <summary>
    ''' Doubles every single quote so a value can sit inside a '...' SQL literal, for example it's
    ''' becomes it''s. Values that never pass through here, such as numeric ids and formatted dates,
    ''' are concatenated as they are.
    ''' </summary>
    Private Shared Function SqlText(ByVal Value As String) As String
        Return Replace(Value, "'", "''")
    End Function

#Region "VisitorLog"
    ''' <summary>
    ''' Validation runs before the Try, so a failing check returns its message without opening the
    ''' database. On success the generated VisitorLogId is copied back into objVisitorLogs, which is
    ''' why the parameter is ByRef.
    ''' </summary>
    Public Shared Sub AddVisitorLogs(ByRef objVisitorLogs As Data.Master.VisitorLogs, ByRef objError As Data.Common.ErrorObj)
        objError.Message = ValidateVisitorLogs(objVisitorLogs)
        If Not objError.Message = "" Then Exit Sub

        Try
            Dim dr As OleDbDataReader
            Dim objCmd, objCmd2 As OleDbCommand
            setupDB()
            ' Dates are written as text in yyyy-MM-dd HH:mm:ss form, so 2:05:09 pm appears as
            ' 14:05:09 after the date part. CInt(True) is -1 in VB, so IsAlone is stored as -1 or
            ' 0. Only Purpose and GateNo are trimmed here; the other text fields are stored as
            ' given.
            objCmd = New OleDbCommand("Insert into VisitorLogs(VisitorId,EmployeeId,Purpose,VisitorIntime,VisitorOutTime,GateNo,IsAlone,VehicleType,VechileRegNo,VisitorLogRemarks,VisitorStatus,IdCard,NoofPeople,BadgeValidity,MaterialCarried) values(" & objVisitorLogs.VisitorId & "," & objVisitorLogs.EmployeeId & ",'" & SqlText(Trim(objVisitorLogs.Purpose)) & "','" & objVisitorLogs.VisitorIntime.ToString("yyyy-MM-dd HH:mm:ss") & "','" & objVisitorLogs.VisitorOutTime.ToString("yyyy-MM-dd HH:mm:ss") & "','" & SqlText(Trim(objVisitorLogs.GateNo)) & "'," & CInt(objVisitorLogs.IsAlone) & ",'" & SqlText(objVisitorLogs.VehicleType) & "','" & SqlText(objVisitorLogs.VechileRegNo) & "','" & SqlText(objVisitorLogs.VisitorLogRemarks) & "','" & SqlText(objVisitorLogs.VisitorStatus) & "','" & SqlText(objVisitorLogs.IdCard) & "','" & SqlText(objVisitorLogs.NoofPeople) & "','" & SqlText(objVisitorLogs.BadgeValidity) & "','" & SqlText(objVisitorLogs.MaterialCarried) & "')")
            MyExecuteNonQuery(objCmd)
            ' The new key is read back as the largest VisitorLogId for this visitor. This depends
            ' on ids growing with insertion order, so that the row just added carries the highest
            ' id for that VisitorId.
            objCmd2 = New OleDbCommand("Select max(VisitorLogId) From VisitorLogs where VisitorId=?")
            ' OleDb binds "?" placeholders by position, so the "@VisitorId" name only labels the
            ' parameter.
            objCmd2.Parameters.AddWithValue("@VisitorId", objVisitorLogs.VisitorId)
            dr = MyExecuteReader(objCmd2)
            ' If no row comes back, VisitorLogId keeps whatever value the caller passed in.
            If dr.Read Then objVisitorLogs.VisitorLogId = dr(0)

        Catch ex As Exception
            ' The insert may already be committed when the later read fails, so an error message
            ' here does not prove that no row was written.
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Rewrites every editable column of the row chosen by VisitorLogId, and unlike the insert it
    ''' trims every text field. FPtemplate is not touched. An id that matches no row updates nothing
    ''' and sets no error.
    ''' </summary>
    Public Shared Sub UpdateVisitorLogs(ByRef objVisitorLogs As Data.Master.VisitorLogs, ByRef objError As Data.Common.ErrorObj)
        objError.Message = ValidateVisitorLogs(objVisitorLogs)
        If Not objError.Message = "" Then Exit Sub

        Try
            Dim objCmd As OleDbCommand
            setupDB()
            objCmd = New OleDbCommand("update VisitorLogs set VisitorId=" & objVisitorLogs.VisitorId & ",EmployeeId=" & objVisitorLogs.EmployeeId & " ,Purpose='" & SqlText(Trim(objVisitorLogs.Purpose)) & "',GateNo='" & SqlText(Trim(objVisitorLogs.GateNo)) & "',IsAlone=" & CInt(objVisitorLogs.IsAlone) & ",VehicleType='" & SqlText(Trim(objVisitorLogs.VehicleType)) & "',VechileRegNo='" & SqlText(Trim(objVisitorLogs.VechileRegNo)) & "',VisitorLogRemarks='" & SqlText(Trim(objVisitorLogs.VisitorLogRemarks)) & "', VisitorStatus='" & SqlText(Trim(objVisitorLogs.VisitorStatus)) & "',VisitorIntime='" & objVisitorLogs.VisitorIntime.ToString("yyyy-MM-dd HH:mm:ss") & "',VisitorOutTime='" & objVisitorLogs.VisitorOutTime.ToString("yyyy-MM-dd HH:mm:ss") & "',IdCard= '" & SqlText(Trim(objVisitorLogs.IdCard)) & "', NoofPeople='" & SqlText(Trim(objVisitorLogs.NoofPeople)) & "', MaterialCarried='" & SqlText(Trim(objVisitorLogs.MaterialCarried)) & "', BadgeValidity='" & SqlText(Trim(objVisitorLogs.BadgeValidity)) & "' where VisitorLogId= " & objVisitorLogs.VisitorLogId & "")
            MyExecuteNonQuery(objCmd)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Runs the full ValidateVisitorLogs even though only BadgeValidity is written. Callers must
    ''' therefore pass a populated object with VisitorId, EmployeeId and Purpose set, not just the
    ''' id and the badge value.
    ''' </summary>
    Public Shared Sub UpdateVisitorLogBadgeValidity(ByRef objVisitorLogs As Data.Master.VisitorLogs, ByRef objError As Data.Common.ErrorObj)
        objError.Message = ValidateVisitorLogs(objVisitorLogs)
        If Not objError.Message = "" Then Exit Sub

        Try
            Dim objCmd As OleDbCommand
            setupDB()
            ' BadgeValidity goes in untrimmed here, whereas UpdateVisitorLogs trims it.
            objCmd = New OleDbCommand("update VisitorLogs set BadgeValidity='" & SqlText(objVisitorLogs.BadgeValidity) & "' where VisitorLogId= " & objVisitorLogs.VisitorLogId & "")
            MyExecuteNonQuery(objCmd)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the row physically, unlike DeleteVisitors, which only flags the visitor.
    ''' VisitorLogId is passed ByRef but is never changed.
    ''' </summary>
    Public Shared Sub DeleteVisitorLogs(ByRef VisitorLogId As Integer, ByRef objError As Data.Common.ErrorObj)
        Try
            Dim objCmd As OleDbCommand
            setupDB()
            objCmd = New OleDbCommand("Delete From VisitorLogs  where VisitorLogId= " & VisitorLogId & "")
            MyExecuteNonQuery(objCmd)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Fills objVisitorLogs in two steps: first the log fields with the joined visitor and employee
    ''' names from the vw_VisitorLogs query text, then WorkPlace and ExtensionNo from Employees.
    ''' Only rows with RecordStatus=1 are found. When none matches, the object is left unchanged and
    ''' no error is set.
    ''' </summary>
    Public Shared Sub GetVistorLogsDetailsById(ByRef objVisitorLogs As Data.Master.VisitorLogs, ByRef objError As Data.Common.ErrorObj)
        Try
            Dim dr, dr2 As OleDbDataReader
            Dim objCmd As OleDbCommand
            setupDB()
            objCmd = New OleDbCommand
            ' The view text is wrapped as a subquery aliased a, so its output columns such as
            ' RecordStatus can be filtered by name.
            objCmd.CommandText = "select * from (" & vw_VisitorLogs & " ) a where " & _
            " RecordStatus=1 and VisitorLogId= " & objVisitorLogs.VisitorLogId
            dr = MyExecuteReader(objCmd)
            If dr.Read Then
                objVisitorLogs.VisitorId = dr("VisitorId")
                objVisitorLogs.EmployeeId = CStr(dr("EmployeeId"))
                objVisitorLogs.Purpose = dr("Purpose")
                objVisitorLogs.VisitorName = dr("VisitorName")
                objVisitorLogs.VisitorCompany = dr("VisitorCompany")
                objVisitorLogs.EmployeeCompany = dr("CompanySName")
                objVisitorLogs.EmployeeDepartment = dr("DepartmentSName")
                objVisitorLogs.EmployeeDesignation = dr("Designation")
                objVisitorLogs.BadgeValidity = dr("BadgeValidity")
                ' These fields are assigned straight from the reader with no DBNull check. A NULL
                ' in any of them throws, and the exception ends up in objError with the object
                ' only partly filled.
                objVisitorLogs.VisitorIntime = dr("VisitorIntime")
                objVisitorLogs.VisitorOutTime = dr("VisitorOutTime")
                objVisitorLogs.GateNo = dr("GateNo")
                objVisitorLogs.IsAlone = dr("IsAlone")
                objVisitorLogs.VehicleType = dr("VehicleType")
                objVisitorLogs.VechileRegNo = dr("VechileRegNo")
                objVisitorLogs.IdCard = dr("IdCard")
                objVisitorLogs.NoofPeople = dr("NoofPeople")
                objVisitorLogs.VisitorLogRemarks = dr("VisitorLogRemarks")
                objVisitorLogs.VisitorStatus = dr("VisitorStatus")
                objVisitorLogs.MaterialCarried = dr("MaterialCarried")
                ' The display name joins the employee code and name with a colon, so code A12 and
                ' name X give "A12:X".
                objVisitorLogs.EmployeeName = dr("EmployeeCode") & ":" & dr("EmployeeName")
                ' To get WorkPlace and ExtensionNo from Employees table and place in respective properties
                objCmd.CommandText = "select WorkPlace,ExtensionNO from Employees a where " & _
                " RecordStatus=1 and EmployeeId= " & objVisitorLogs.EmployeeId
                ' The first reader is closed before the reused command runs again. The command
                ' text was changed above while dr was still open, but it is executed only after
                ' this Close.
                dr.Close()
                dr2 = MyExecuteReader(objCmd)
                If dr2.Read Then
                    ' These two columns may be NULL, so they are mapped to "" rather than assigned
                    ' directly as the view fields above are.
                    If IsDBNull(dr2("WorkPlace")) Then
                        objVisitorLogs.EmployeeWorkPlace = ""
                    Else
                        objVisitorLogs.EmployeeWorkPlace = dr2("WorkPlace")
                    End If
                    If IsDBNull(dr2("ExtensionNo")) Then
                        objVisitorLogs.EmployeeExtensionNo = ""
                    Else
                        objVisitorLogs.EmployeeExtensionNo = dr2("ExtensionNo")
                    End If
                End If
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' FilterExperession is inserted verbatim after WHERE, so it must be a complete boolean SQL
    ''' condition, such as "1=1" for every row. Unlike the by-id lookup, no RecordStatus=1 term is
    ''' added here. Rows come newest first, by in-time and then by out-time.
    ''' </summary>
    Public Shared Sub GetVisitorLogsWithFilterExperession(ByRef objdataview As DataView, ByVal FilterExperession As String, ByRef objError As Data.Common.ErrorObj)
        Try
            Dim objCmd As OleDbCommand
            Dim ds As DataSet
            setupDB()
            objCmd = New OleDbCommand
            objCmd.CommandText = "select * from (" & vw_VisitorLogs & " ) a where " & FilterExperession & " order by VisitorInTime desc , VisitorOutTime Desc"

            ds = New DataSet
            MyFill(objCmd, ds)
            ' If MyFill throws, this line is skipped and objdataview keeps whatever the caller
            ' passed.
            objdataview = ds.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Counts distinct combinations of VisitorName, VisitorCompany, VisitorPhoneNo and VisitorEmail
    ''' across all VisitorLogs rows, regardless of RecordStatus. Three rows with identical values
    ''' for those four columns count as 1. On failure VisitorCount keeps its prior value and
    ''' objError is set.
    ''' </summary>
    Public Shared Sub getVisitorCount(ByRef VisitorCount As Integer, ByRef objError As Data.Common.ErrorObj)
        Try
            setupDB()
            Dim dr As OleDbDataReader
            Dim objCmd As OleDbCommand

            objCmd = New OleDbCommand
            objCmd.CommandText = "select count(1) from (select distinct Visitorname ,VisitorCompany ,VisitorPhoneNo,VisitorEmail from  VisitorLogs) " & " a "
            dr = MyExecuteReader(objCmd)
            If dr.Read Then VisitorCount = dr(0)
            dr.Close()
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Performs no database access and returns the first failing message, or "" when the object is
    ''' valid. An id of 0 means nothing was selected, and a Purpose made only of spaces fails
    ''' because it is trimmed first.
    ''' </summary>
    Public Shared Function ValidateVisitorLogs(ByVal objVisitorLogs As Data.Master.VisitorLogs) As String
        If objVisitorLogs.VisitorId = 0 Then Return "Please Select Visitor."
        If objVisitorLogs.EmployeeId = 0 Then Return "Please select To meet Employee Name."
        If Trim(objVisitorLogs.Purpose) = "" Then Return "Please enter Purpose."
        Return ""
    End Function

    ''' <summary>
    ''' ObjCompanyIdList is placed inside IN(...), so it must be a comma-separated list such as
    ''' "1,4,7". An empty string produces IN(), which makes the query fail and the error land in
    ''' objError. FilterExperession is joined with "and", so it must be a full condition.
    ''' </summary>
    Public Shared Sub GetToMeetEmployees(ByRef objdataview As DataView, ByVal ObjCompanyIdList As String, ByVal FilterExperession As String, ByRef objError As Data.Common.ErrorObj, ByVal AscDesc As String)
        Try
            Dim objCmd As OleDbCommand
            Dim ds As DataSet
            setupDB()
            objCmd = New OleDbCommand
            ' AscDesc follows "StringCode" with no space, so it must begin with one. For example,
            ' " desc" yields "StringCode desc ,NumericCode  desc", while "" sorts both keys
            ' ascending.
            objCmd.CommandText = "select  EmployeeId, EmployeeName ,EmployeeCode ,CompanySName,Designation,DepartmentSName,WorkPlace,ExtensionNo from  ( " & vw_EmployeeDetails & " )  a  where RecordStatus=1 and CompanyId In(" & ObjCompanyIdList & ") and " & FilterExperession & " order by StringCode" & AscDesc & " ,NumericCode " & AscDesc
            ds = New DataSet
            MyFill(objCmd, ds)
            objdataview = ds.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same view query as GetVisitorLogsWithFilterExperession but keeps only
    ''' RecordStatus=1 rows. MyFill loads into the DataSet the caller supplies, so that DataSet must
    ''' already exist.
    ''' </summary>
    Public Shared Sub GetVisitorDetailsInDataSetWithFilterExperession(ByRef dsSet As DataSet, ByVal ObjCompanyIdList As String, ByVal FilterExperession As String, ByRef objError As Data.Common.ErrorObj)
        Try
            Dim objCmd As OleDbCommand
            setupDB()
            objCmd = New OleDbCommand
            objCmd.CommandText = "select * from ( " & vw_VisitorLogs & " ) a where " & " RecordStatus=1 and " & FilterExperession & " order by VisitorInTime desc , VisitorOutTime Desc"
            MyFill(objCmd, dsSet)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads only the first row, which is the most recent match by VisitorInTime and then
    ''' VisitorOutTime. The query targets the VisitorLogs table directly, so the filter can only
    ''' name that table's columns. When nothing matches, VisitorLogId is left untouched.
    ''' </summary>
    Public Shared Sub GetVisitorLogIdWithFilterExperession(ByRef VisitorLogId As Integer, ByVal ObjCompanyIdList As String, ByVal FilterExperession As String, ByRef objError As Data.Common.ErrorObj)
        Try
            setupDB()
            Dim dr As OleDbDataReader
            Dim objCmd As OleDbCommand

            objCmd = New OleDbCommand
            objCmd.CommandText = "select VisitorLogId from  VisitorLogs where  " & FilterExperession & " order by VisitorInTime desc , VisitorOutTime Desc"
            dr = MyExecuteReader(objCmd)
            If dr.Read Then VisitorLogId = dr("VisitorLogId")
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Stores one fingerprint template as quoted text on the log row. An id that matches nothing
    ''' updates no row and reports no error.
    ''' </summary>
    Public Shared Sub SaveVisitorLogFPtemplate(ByVal VisitorLogId As Integer, ByVal FPtemplate As String, ByRef objError As Data.Common.ErrorObj)
        Try
            Dim objCmd As OleDbCommand
            setupDB()
            objCmd = New OleDbCommand("update VisitorLogs set FPtemplate='" & SqlText(FPtemplate) & "' where VisitorLogId= " & VisitorLogId & "")
            MyExecuteNonQuery(objCmd)

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
#End Region

#Region "Visitor"
    ''' <summary>
    ''' Replaces the caller's list with a new ArrayList that holds one Visitors object per
    ''' VisitorFingerprints row. VisitorId and each template are set only when that template is
    ''' non-null and non-empty, so a row with both templates blank adds an object whose VisitorId is
    ''' the default. No RecordStatus filter is needed here, because DeleteVisitors deletes a
    ''' visitor's fingerprint rows.
    ''' </summary>
    Public Shared Sub GetFingerprint(ByRef ArrVisitorFP As ArrayList, ByRef objError As Data.Common.ErrorObj)
        Try
            setupDB()
            Dim dr As OleDbDataReader
            Dim objCmd As OleDbCommand
            Dim objVisitorFP As Data.Master.Visitors
            objCmd = New OleDbCommand("select VisitorId,FPTemplate1,FPTemplate2 from VisitorFingerprints ")
            dr = MyExecuteReader(objCmd)
            ArrVisitorFP = New ArrayList
            Do While dr.Read
                objVisitorFP = New Data.Master.Visitors()
                ' AndAlso short-circuits, so the <> "" comparison never runs against DBNull, which
                ' would throw.
                If Not IsDBNull(dr("FPTemplate1")) AndAlso dr("FPTemplate1") <> "" Then
                    objVisitorFP.FpTemplate1 = dr("FPTemplate1")
                    objVisitorFP.VisitorId = CStr(dr("VisitorId"))
                End If
                If Not IsDBNull(dr("FPTemplate2")) AndAlso dr("FPTemplate2") <> "" Then
                    objVisitorFP.FpTemplate2 = dr("FPTemplate2")
                    objVisitorFP.VisitorId = CStr(dr("VisitorId"))
                End If
                ArrVisitorFP.Add(objVisitorFP)
            Loop
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' ValidateVisitors queries the database for duplicates before this method calls setupDB. New
    ''' rows always get RecordStatus=1, and the two flags are stored through CInt as -1 or 0.
    ''' </summary>
    Public Shared Sub AddVisitors(ByRef objVisitors As Data.Master.Visitors, ByRef objError As Data.Common.ErrorObj)
        objError.Message = ValidateVisitors(objVisitors)
        If Not objError.Message = "" Then Exit Sub

        Try
            Dim dr As OleDbDataReader
            Dim objCmd, objCmd2 As OleDbCommand
            setupDB()
            objCmd = New OleDbCommand("Insert into Visitors(VisitorName,VisitorCompany,VisitorLocation,VisitorAddress,VisitorPhoneNo,VisitorMobileNo,VisitorEmail,VisitorType,VisitorRemarks,IsRegularVisitor,IsVIPVisitor,VisitorDesignation,RecordStatus) values('" & SqlText(Trim(objVisitors.VisitorName)) & "','" & SqlText(Trim(objVisitors.VisitorCompany)) & "','" & SqlText(Trim(objVisitors.VisitorLocation)) & "','" & SqlText(Trim(objVisitors.VisitorAddress)) & "','" & SqlText(Trim(objVisitors.VisitorPhoneNo)) & "','" & SqlText(Trim(objVisitors.VisitorMobileNo)) & "','" & SqlText(Trim(objVisitors.VisitorEmail)) & "','" & SqlText(Trim(objVisitors.VisitorType)) & "','" & SqlText(Trim(objVisitors.VisitorRemarks)) & "'," & CInt(objVisitors.IsRegularVisitor) & "," & CInt(objVisitors.IsVIPVisitor) & ",'" & SqlText(Trim(objVisitors.VisitorDesignation)) & "',1)")
            MyExecuteNonQuery(objCmd)
            ' The key is recovered by the trimmed name, matching the trimmed value just inserted.
            ' Visitors may share a name when their companies differ, so this relies on the newest
            ' row having the highest VisitorId.
            objCmd2 = New OleDbCommand("Select max(VisitorId) From Visitors where VisitorName=?")
            objCmd2.Parameters.AddWithValue("@VisitorName", Trim(objVisitors.VisitorName))
            dr = MyExecuteReader(objCmd2)
            If dr.Read Then objVisitors.VisitorId = dr(0)

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites all editable columns for VisitorId and leaves RecordStatus and the fingerprint
    ''' rows as they are. Because ValidateVisitors excludes this VisitorId from its duplicate
    ''' search, saving a record without changes still passes.
    ''' </summary>
    Public Shared Sub UpdateVisitors(ByRef objVisitors As Data.Master.Visitors, ByRef objError As Data.Common.ErrorObj)
        objError.Message = ValidateVisitors(objVisitors)
        If Not objError.Message = "" Then Exit Sub

        Try
            Dim objCmd As OleDbCommand
            setupDB()
            objCmd = New OleDbCommand("update Visitors set VisitorName='" & SqlText(Trim(objVisitors.VisitorName)) & "',VisitorCompany='" & SqlText(Trim(objVisitors.VisitorCompany)) & "',VisitorLocation='" & SqlText(Trim(objVisitors.VisitorLocation)) & "',VisitorAddress='" & SqlText(Trim(objVisitors.VisitorAddress)) & "',VisitorPhoneNo='" & SqlText(Trim(objVisitors.VisitorPhoneNo)) & "',VisitorMobileNo='" & SqlText(Trim(objVisitors.VisitorMobileNo)) & "',VisitorEmail='" & SqlText(Trim(objVisitors.VisitorEmail)) & "',VisitorType='" & SqlText(Trim(objVisitors.VisitorType)) & "',VisitorRemarks= '" & SqlText(Trim(objVisitors.VisitorRemarks)) & "',IsRegularVisitor=" & CInt(objVisitors.IsRegularVisitor) & ",IsVIPVisitor=" & CInt(objVisitors.IsVIPVisitor) & ",VisitorDesignation ='" & SqlText(Trim(objVisitors.VisitorDesignation)) & "' where VisitorId= " & objVisitors.VisitorId & "")
            MyExecuteNonQuery(objCmd)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' The visitor row is kept with RecordStatus=0, while its fingerprint rows are deleted for
    ''' good. The two statements run separately, so a failure in the second one leaves the first
    ''' applied.
    ''' </summary>
    Public Shared Sub DeleteVisitors(ByRef VisitorId As Integer, ByRef objError As Data.Common.ErrorObj)
        Try
            Dim objCmd, objcmd2 As OleDbCommand
            setupDB()
            ' Prefixing the name changes the name-and-company pair that ValidateVisitors checks,
            ' so the same visitor can be added again. "Guest" becomes "del_Guest", and a second
            ' call would give "del_del_Guest".
            objCmd = New OleDbCommand("Update Visitors set RecordStatus=0, VisitorName= 'del_'+ VisitorName where VisitorId= " & VisitorId & "")
            MyExecuteNonQuery(objCmd)
            objcmd2 = New OleDbCommand("delete from VisitorFingerPrints  where VisitorId= " & VisitorId)
            MyExecuteNonQuery(objcmd2)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the two required fields without touching the database, then looks for another row
    ''' with the same trimmed name and company. The VisitorId &lt;&gt; term excludes the record
    ''' itself, so a new visitor with id 0 is compared against every row, including inactive ones. A
    ''' database error is returned as the message, so it blocks the save like a validation failure.
    ''' </summary>
    Public Shared Function ValidateVisitors(ByVal objVisitors As Data.Master.Visitors) As String
        If Trim(objVisitors.VisitorName) = "" Then Return "Please enter Visitor Name."
        If Trim(objVisitors.VisitorCompany) = "" Then Return "Please enter Vistor Company."
        Try
            setupDB()
            Dim objCmd As OleDbCommand
            Dim dr As OleDbDataReader

            objCmd = New OleDbCommand("Select VisitorId From Visitors Where ( VisitorName=  '" & SqlText(Trim(objVisitors.VisitorName)) & "' and VisitorCompany=  '" & SqlText(Trim(objVisitors.VisitorCompany)) & "') and VisitorId <> " & objVisitors.VisitorId)

            dr = MyExecuteReader(objCmd)
            If dr.Read Then Return "Visitor already exists."

        Catch ex As Exception
            ' Return inside Try still runs the Finally block, so UnloadDB is called on every exit
            ' path.
            Return ex.Message
        Finally
            UnloadDB(False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Loads the visitor columns and then the fingerprint templates with the same command object,
    ''' opening the second reader only after the first is closed. RecordStatus is not checked, so
    ''' inactive visitors load too. Without a fingerprint row the templates keep their prior values,
    ''' while a NULL template throws into objError.
    ''' </summary>
    Public Shared Sub GetVisitorsDetailsById(ByRef objVisitors As Data.Master.Visitors, ByRef objError As Data.Common.ErrorObj)
        Try
            Dim dr, drFP As OleDbDataReader
            Dim objCmd As OleDbCommand
            setupDB()
            objCmd = New OleDbCommand
            objCmd.CommandText = "select * from Visitors where VisitorId= " & objVisitors.VisitorId
            dr = MyExecuteReader(objCmd)
            If dr.Read Then
                objVisitors.VisitorName = dr("VisitorName")
                objVisitors.VisitorCompany = dr("VisitorCompany")
                objVisitors.VisitorLocation = dr("VisitorLocation")
                objVisitors.VisitorAddress = dr("VisitorAddress")
                objVisitors.VisitorPhoneNo = dr("VisitorPhoneNo")
                objVisitors.VisitorMobileNo = dr("VisitorMobileNo")
                objVisitors.VisitorEmail = dr("VisitorEmail")
                objVisitors.VisitorType = dr("VisitorType")
                objVisitors.VisitorRemarks = dr("VisitorRemarks")
                objVisitors.VisitorDesignation = dr("VisitorDesignation")
                objVisitors.IsRegularVisitor = dr("IsRegularVisitor")
                objVisitors.IsVIPVisitor = dr("IsVIPVisitor")
            End If
            dr.Close()
            objCmd.CommandText = "select * from VisitorFingerPrints where VisitorId= " & objVisitors.VisitorId
            drFP = MyExecuteReader(objCmd)
            If drFP.Read Then
                objVisitors.FpTemplate1 = drFP("FPTemplate1")
                objVisitors.FpTemplate2 = drFP("FPTemplate2")
            End If
            drFP.Close()

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns only active visitors sorted by name. The filter is joined with "and", so it must be
    ''' a complete condition.
    ''' </summary>
    Public Shared Sub GetVisitorsDetailWithFilterExperession(ByRef objdataview As DataView, ByVal FilterExperession As String, ByRef objError As Data.Common.ErrorObj)
        Try
            setupDB()
            Dim objCmd As OleDbCommand
            objCmd = New OleDbCommand
            objCmd.CommandText = "select * from  Visitors where  RecordStatus=1 and " & FilterExperession & " order by VisitorName"
            Dim ds As New DataSet
            MyFill(objCmd, ds)
            objdataview = ds.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Appends to the caller's list rather than creating one, so the list must already exist and
    ''' its earlier items remain. Fields are assigned without DBNull checks, so a NULL column stops
    ''' the loop with an error after the earlier rows were added.
    ''' </summary>
    Public Shared Sub GetarrVisitorIdWithFilterExperession(ByRef arrVisitors As ArrayList, ByVal FilterExperession As String, ByRef objError As Data.Common.ErrorObj)
        Try
            setupDB()
            Dim dr As OleDbDataReader
            Dim objCmd As OleDbCommand

            objCmd = New OleDbCommand
            Dim objVisitors As Data.Master.Visitors
            objCmd.CommandText = "select VisitorId,VisitorName,VisitorCompany,VisitorDesignation,VisitorLocation,VisitorPhoneNo,VisitorMobileNo,VisitorEMail,VisitorType,VisitorRemarks from  Visitors where  Recordstatus=1 and " & FilterExperession & " order by VisitorName"
            dr = MyExecuteReader(objCmd)
            Do While dr.Read
                objVisitors = New Data.Master.Visitors
                objVisitors.VisitorId = dr("VisitorId")
                objVisitors.VisitorName = dr("VisitorName")
                objVisitors.VisitorCompany = dr("VisitorCompany")
                objVisitors.VisitorLocation = dr("VisitorLocation")
                objVisitors.VisitorDesignation = dr("VisitorDesignation")
                objVisitors.VisitorType = dr("VisitorType")
                objVisitors.VisitorRemarks = dr("VisitorRemarks")
                objVisitors.VisitorMobileNo = dr("VisitorMobileNo")
                objVisitors.VisitorPhoneNo = dr("VisitorPhoneNo")
                objVisitors.VisitorEmail = dr("VisitorEmail")
                arrVisitors.Add(objVisitors)
            Loop
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps one fingerprint row per visitor: it updates the row found by VisitorId, or inserts a
    ''' new one when none exists. Both templates are trimmed and always written together, so passing
    ''' "" for one of them blanks that stored template.
    ''' </summary>
    Public Shared Sub SaveVisitorsFPtemplate(ByVal VisitorId As Integer, ByVal FPtemplate1 As String, ByVal FPtemplate2 As String, ByRef objError As Data.Common.ErrorObj)
        Try
            Dim dr As OleDbDataReader
            Dim objCmd, objCmd2, objcmd4 As OleDbCommand
            setupDB()
            objCmd = New OleDbCommand("select VisitorFingerPrintId from VisitorFingerPrints  where VisitorId= " & VisitorId)
            dr = MyExecuteReader(objCmd)
            If dr.Read Then
                objCmd2 = New OleDbCommand("update VisitorFingerPrints set FPTemplate1='" & SqlText(Trim(FPtemplate1)) & "',FPTemplate2='" & SqlText(Trim(FPtemplate2)) & "' where VisitorFingerPrintId=" & dr(0))
                MyExecuteNonQuery(objCmd2)
            Else
                objcmd4 = New OleDbCommand("Insert into VisitorFingerPrints (VisitorId,FPTemplate1,FPTemplate2)  values(" & VisitorId & ",'" & SqlText(Trim(FPtemplate1)) & "','" & SqlText(Trim(FPtemplate2)) & "')")
                MyExecuteNonQuery(objcmd4)
            End If
        Catch ex As Exception

            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Appends the distinct non-empty types of active visitors in sorted order to a list that must
    ''' already exist. A NULL fails the &lt;&gt; '' test in SQL, so NULL rows are excluded as well.
    ''' </summary>
    Public Shared Sub GetDistinctVisitorType(ByRef VisitorTypeList As ArrayList, ByRef objError As Data.Common.ErrorObj)
        Try
            setupDB()
            Dim dr As OleDbDataReader
            Dim objCmd As OleDbCommand

            objCmd = New OleDbCommand
            objCmd.CommandText = "select Distinct VisitorType from  Visitors where RecordStatus=1 and VisitorType <> '' order by VisitorType"
            dr = MyExecuteReader(objCmd)
            Do While dr.Read
                VisitorTypeList.Add(CStr(dr("VisitorType")))
            Loop
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the given list with distinct non-empty Purpose values from every log row, with no
    ''' RecordStatus filter, sorted alphabetically.
    ''' </summary>
    Public Shared Sub GetDistinctPurpose(ByRef ToMeetDepartmentList As ArrayList, ByRef objError As Data.Common.ErrorObj)
        Try
            setupDB()
            Dim dr As OleDbDataReader
            Dim objCmd As OleDbCommand

            objCmd = New OleDbCommand
            objCmd.CommandText = "select Distinct Purpose from  VisitorLogs where Purpose <> '' order by Purpose"
            dr = MyExecuteReader(objCmd)
            Do While dr.Read
                ToMeetDepartmentList.Add(CStr(dr("Purpose")))
            Loop
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Appends distinct non-empty locations of active visitors, sorted, to the caller's existing
    ''' list.
    ''' </summary>
    Public Shared Sub GetDistinctLocation(ByRef LocationList As ArrayList, ByRef objError As Data.Common.ErrorObj)
        Try
            setupDB()
            Dim dr As OleDbDataReader
            Dim objCmd As OleDbCommand

            objCmd = New OleDbCommand
            objCmd.CommandText = "select Distinct VisitorLocation from  Visitors  where  RecordStatus=1 and VisitorLocation <>'' order by VisitorLocation"
            dr = MyExecuteReader(objCmd)
            Do While dr.Read
                LocationList.Add(CStr(dr("VisitorLocation")))
            Loop

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Appends distinct non-empty vehicle types taken from all visit logs, sorted, to the caller's
    ''' existing list.
    ''' </summary>
    Public Shared Sub GetDistinctVehicleType(ByRef VehicleTypeList As ArrayList, ByRef objError As Data.Common.ErrorObj)
        Try
            setupDB()
            Dim dr As OleDbDataReader
            Dim objCmd As OleDbCommand

            objCmd = New OleDbCommand
            objCmd.CommandText = "select Distinct VehicleType from  VisitorLogs where VehicleType <> '' order by VehicleType"
            dr = MyExecuteReader(objCmd)
            Do While dr.Read
                VehicleTypeList.Add(CStr(dr("VehicleType")))
            Loop
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' GateNo is text, so the ordering is alphabetical: "10" sorts before "2".
    ''' </summary>
    Public Shared Sub GetDistinctGateNo(ByRef GateNoList As ArrayList, ByRef objError As Data.Common.ErrorObj)
        Try
            setupDB()
            Dim dr As OleDbDataReader
            Dim objCmd As OleDbCommand

            objCmd = New OleDbCommand
            objCmd.CommandText = "select Distinct GateNo from  VisitorLogs  where GateNo <>'' order by GateNo"
            dr = MyExecuteReader(objCmd)
            Do While dr.Read
                GateNoList.Add(CStr(dr("GateNo")))
            Loop

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Appends distinct non-empty companies of active visitors, sorted, to the caller's existing
    ''' list.
    ''' </summary>
    Public Shared Sub GetDistinctVisitorCompany(ByRef VisitorCompanyList As ArrayList, ByRef objError As Data.Common.ErrorObj)
        Try
            setupDB()
            Dim dr As OleDbDataReader
            Dim objCmd As OleDbCommand

            objCmd = New OleDbCommand
            objCmd.CommandText = "select Distinct VisitorCompany from  Visitors  where RecordStatus=1 and VisitorCompany <>'' order by VisitorCompany"
            dr = MyExecuteReader(objCmd)
            Do While dr.Read
                VisitorCompanyList.Add(CStr(dr("VisitorCompany")))
            Loop

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
#End Region
End Class
End Namespace
