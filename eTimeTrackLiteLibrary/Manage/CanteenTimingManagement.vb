' Stores and reads canteen meal periods (name, code, begin and end time of day, and a default item
' code) in the CanteenTimings table. Add and Update call ValidateCanteenTiming first and stop if
' it returns text; each database use is bracketed by setupDB and UnloadDB(False), and failures
' land in objError.Message instead of being thrown. Validation parses both times, rejects a
' duplicate name or code, and tests the new period for overlap against every other stored timing.
' GetCanteenTimingDetails links a timing to an item by matching DefaultItem against
' CanteenItemCode, not against the item id.
Imports System.Data.OleDb

Namespace Manage
Public Class CanteenTimingManagement
    Inherits DatabaseConnection

#Region "Public Methods"

    ''' <summary>
    ''' Adds the Canteen Timing.
    ''' </summary>
    ''' <param name="objCanteenTiming">The obj Canteen timing.</param>
    ''' <param name="objError">The obj error.</param>
    ''' <remarks></remarks>
    Public Shared Sub AddCanteenTiming(ByRef objCanteenTiming As Data.Master.CanteenTiming, ByRef objError As Data.Common.ErrorObj)
        Dim objcommand As OleDbCommand
        Dim objdatareader As OleDbDataReader
        Dim objcommand1 As OleDbCommand
        Dim ex As Exception
        objError.Message = ValidateCanteenTiming(objCanteenTiming)
        If objError.Message <> "" Then
            Exit Sub
        End If
        Try
            setupDB()

            ' The ? values bind by position in the column order. BeginTime is trimmed, while
            ' EndTime and DefaultItem are concatenated with "" instead, which turns Nothing into
            ' an empty string.
            objcommand = New OleDbCommand("Insert into CanteenTimings(CanteenTimingName,CanteenTimingCode,BeginTime,EndTime,DefaultItem) values(?,?,?,?,?)")
            objcommand.Parameters.AddWithValue("@CanteenTimingName", Trim(objCanteenTiming.CanteenTimingName))
            objcommand.Parameters.AddWithValue("@CanteenTimingCode", Trim(objCanteenTiming.CanteenTimingCode))
            objcommand.Parameters.AddWithValue("@BeginTime", Trim(objCanteenTiming.BeginTime))
            objcommand.Parameters.AddWithValue("@EndTime", objCanteenTiming.EndTime & "")
            objcommand.Parameters.AddWithValue("@DefaultItem", objCanteenTiming.DefaultItem & "")
            MyExecuteNonQuery(objcommand)

            ' The new id is taken as the largest CanteenTimingId right after the insert; if no row
            ' comes back, the object's id is left unchanged.
            objcommand1 = New OleDbCommand("Select max(CanteenTimingId) From CanteenTimings")
            objdatareader = MyExecuteReader(objcommand1)

            If objdatareader.Read() Then
                objCanteenTiming.CanteenTimingId = objdatareader(0)
            End If
            objdatareader.Close()

        Catch ex
            objError.Message = ex.Message

        Finally
            UnloadDB(False)
        End Try

    End Sub

    ''' <summary>
    ''' Updates the Canteen Timing.
    ''' </summary>
    ''' <param name="objCanteenTiming">The obj Canteen timing.</param>
    ''' <param name="objError">The obj error.</param>
    ''' <remarks></remarks>
    Public Shared Sub UpdateCanteenTiming(ByRef objCanteenTiming As Data.Master.CanteenTiming, ByRef objError As Data.Common.ErrorObj)
        Dim objcommand As OleDbCommand
        Dim ex As Exception
        objError.Message = ValidateCanteenTiming(objCanteenTiming)
        If objError.Message <> "" Then
            Exit Sub
        End If
        Try
            setupDB()

            ' Only the id is joined into the SQL text; the rows-changed count is not checked, so
            ' an unknown id is not reported. Here BeginTime is sent with & "" rather than trimmed.
            objcommand = New OleDbCommand("Update  CanteenTimings set CanteenTimingName=?, CanteenTimingCode=?,BeginTime= ? ,EndTime= ?,DefaultItem = ? where CanteenTimingId=  " & objCanteenTiming.CanteenTimingId & "")
            objcommand.Parameters.AddWithValue("@CanteenTimingName", Trim(objCanteenTiming.CanteenTimingName))
            objcommand.Parameters.AddWithValue("@CanteenTimingCode", Trim(objCanteenTiming.CanteenTimingCode))
            objcommand.Parameters.AddWithValue("@BeginTime", objCanteenTiming.BeginTime & "")
            objcommand.Parameters.AddWithValue("@EndTime", objCanteenTiming.EndTime & "")
            objcommand.Parameters.AddWithValue("@DefaultItem", objCanteenTiming.DefaultItem & "")
            MyExecuteNonQuery(objcommand)

        Catch ex
            objError.Message = ex.Message

        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the Canteen timing.
    ''' </summary>
    ''' <param name="CanteenTimingId">The Canteen timing id.</param>
    ''' <param name="objError">The obj error.</param>
    ''' <remarks></remarks>
    Public Shared Sub DeleteCanteenTiming(ByRef CanteenTimingId As Integer, ByRef objError As Data.Common.ErrorObj)
        Dim objcommand As OleDbCommand
        Dim ex As Exception
        Try
            setupDB()
            ' No validation runs before the delete; objError.Message is only set when an exception
            ' is caught.
            objcommand = New OleDbCommand("Delete From CanteenTimings where CanteenTimingId= " & CanteenTimingId & "")
            MyExecuteNonQuery(objcommand)

        Catch ex
            objError.Message = ex.Message

        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Gets the Canteen Timing names list.
    ''' </summary>
    ''' <param name="objCanteenTimingList">The obj Canteen timing list.</param>
    ''' <param name="objError">The obj error.</param>
    ''' <remarks></remarks>
    Public Shared Sub GetCanteenTimingNamesList(ByRef objCanteenTimingList As ArrayList, ByRef objError As Data.Common.ErrorObj)
        Dim objrecord As Data.Common.RecordList
        Dim objdatareader As OleDbDataReader
        Dim objcommand As OleDbCommand
        Dim ex As Exception
        Try
            setupDB()

            objcommand = New OleDbCommand
            ' Sorted by code. Each entry's Id is the CanteenTimingId and its Name is the timing
            ' code; entries are appended to the caller's list, which is not cleared first.
            objcommand.CommandText = "select * from CanteenTimings order by CanteenTimingCode"

            objdatareader = MyExecuteReader(objcommand)
            While objdatareader.Read()
                objrecord = New Data.Common.RecordList
                objrecord.Id = objdatareader("CanteenTimingId")
                objrecord.Name = objdatareader("CanteenTimingCode")
                objCanteenTimingList.Add(objrecord)
                objrecord = Nothing
            End While

        Catch ex
            objError.Message = ex.Message

        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Gets the Canteen Timing details by id.
    ''' </summary>
    ''' <param name="objCanteenTiming">The Canteen timing.</param>
    ''' <param name="objError">The obj error.</param>
    ''' <remarks></remarks>
    Public Shared Sub GetCanteenTimingDetailsById(ByRef objCanteenTiming As Data.Master.CanteenTiming, ByRef objError As Data.Common.ErrorObj)
        Dim objdatareader As OleDbDataReader
        Dim objcommand As OleDbCommand
        Dim ex As Exception
        Try
            setupDB()

            objcommand = New OleDbCommand
            ' Fills the passed object in place from its CanteenTimingId; when no row matches, its
            ' fields keep their old values and no error is set.
            objcommand.CommandText = "select * from CanteenTimings where CanteenTimingId= " & objCanteenTiming.CanteenTimingId

            objdatareader = MyExecuteReader(objcommand)
            If objdatareader.Read() Then
                objCanteenTiming.CanteenTimingName = objdatareader("CanteenTimingName")
                objCanteenTiming.CanteenTimingCode = objdatareader("CanteenTimingCode")
                ' DefaultItem holds an item code, the value GetCanteenTimingDetails matches
                ' against CanteenItemCode.
                objCanteenTiming.DefaultItem = objdatareader("DefaultItem")
                objCanteenTiming.BeginTime = objdatareader("BeginTime")
                objCanteenTiming.EndTime = objdatareader("EndTime")
            End If

        Catch ex
            objError.Message = ex.Message

        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Gets the Canteen Timing details.
    ''' </summary>
    ''' <param name="objdataView">The objdata view.</param>
    ''' <param name="objError">The obj error.</param>
    ''' <remarks></remarks>
    Public Shared Sub GetCanteenTimingDetails(ByRef objdataView As DataView, ByRef objError As Data.Common.ErrorObj)
        Dim objDataSet As DataSet
        Dim objcommand As OleDbCommand
        Dim ex As Exception
        Try
            setupDB()

            objcommand = New OleDbCommand
            ' The INNER JOIN leaves out any timing whose DefaultItem matches no CanteenItemCode,
            ' so such a timing is absent from this view. Item codes are kept unique by
            ' ValidateCanteenItem, so each listed timing matches at most one item.
            objcommand.CommandText = "SELECT CanteenItems.CanteenItemSName,CanteenTimings.CanteenTimingId, CanteenTimings.CanteenTimingName,CanteenItems.EmployeeContribution, CanteenItems.EmployerContribution, CanteenTimings.CanteenTimingCode, CanteenTimings.BeginTime, CanteenTimings.EndTime, CanteenTimings.DefaultItem FROM CanteenItems INNER JOIN CanteenTimings ON CanteenItems.CanteenItemCode = CanteenTimings.DefaultItem  order by CanteenTimingName "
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
    ''' Returns the message of the first rule that fails, or an empty string when the timing may be
    ''' saved; Add and Update rely on that empty string.
    ''' </summary>
    Public Shared Function ValidateCanteenTiming(ByVal objCanteenTiming As Data.Master.CanteenTiming) As String
        Dim d1 As Date
        Dim objdatareader As OleDbDataReader
        Dim objdatareader1 As OleDbDataReader
        Dim objcommand As OleDbCommand
        Dim objcommand1 As OleDbCommand
        Dim ex As Exception
        If Trim(objCanteenTiming.CanteenTimingName) = "" Then
            Return "Please enter Canteen Timing Name."
        End If
        If Len(objCanteenTiming.CanteenTimingName) > 250 Then
            Return "Please enter Canteen Timing Name with less than 250 characters."
        End If

        If Trim(objCanteenTiming.CanteenTimingCode) = "" Then
            Return "Please enter Timing code."
        End If
        If Len(objCanteenTiming.CanteenTimingCode) > 50 Then
            Return "Please enter Timing code with less than 50 characters."
        End If

        ' A time counts as missing only when removing every " :" leaves exactly one space; for
        ' example, " : " becomes " ". Other blank shapes, including an empty string, pass this
        ' test and are caught by the Date conversion below.
        If objCanteenTiming.BeginTime.Replace(" :", "") = " " Then
            Return "Please enter Begin Time. "
        End If
        If objCanteenTiming.EndTime.Replace(" :", "") = " " Then
            Return "Please enter End Time. "
        End If

        Try

            ' Assigning a String to a Date relies on implicit conversion (Option Strict Off). Text
            ' that cannot be read as a date or time throws and is reported as invalid; d1 is used
            ' only for this test.
            d1 = objCanteenTiming.BeginTime
        Catch ex
            Return "Please enter valid Begin Time."
        End Try
        Try

            d1 = objCanteenTiming.EndTime
        Catch ex
            Return "Please enter valid End Time. "
        End Try
        Try
            setupDB()
            ' Another row with the same trimmed name or code blocks the save. The object's own id
            ' is excluded, so an update that keeps its name and code passes.
            objcommand = New OleDbCommand("Select CanteenTimingId From CanteenTimings Where ( CanteenTimingName=  ? or CanteenTimingCode=  ?) and CanteenTimingId <> " & objCanteenTiming.CanteenTimingId)
            objcommand.Parameters.AddWithValue("@CanteenTimingName", Trim(objCanteenTiming.CanteenTimingName))
            objcommand.Parameters.AddWithValue("@CanteenTimingCode", Trim(objCanteenTiming.CanteenTimingCode))
            objdatareader = MyExecuteReader(objcommand)
            If objdatareader.Read() Then
                Return "Canteen Timing Name or Code already exists."
            End If

            objdatareader.Close()

            'chk validation

            objcommand1 = New OleDbCommand("Select BeginTime,EndTime From CanteenTimings where  CanteenTimingId <> " & objCanteenTiming.CanteenTimingId)
            ' Loads the begin and end times of every other timing; excluding the current id stops
            ' an update from clashing with its own stored row.
            objdatareader1 = MyExecuteReader(objcommand1)

            Dim dtofBt As Date
            Dim dtofET As Date
            ' The new and stored times are both put on today's date, so only time of day is
            ' compared; for example, 08:00 becomes today at 08:00. A period that runs past
            ' midnight therefore has an end earlier than its begin in these comparisons.
            dtofBt = (Now.ToString("yyyy-MM-dd") & " " & objCanteenTiming.BeginTime)
            dtofET = (Now.ToString("yyyy-MM-dd") & " " & objCanteenTiming.EndTime)

            Dim dtofB As Date
            Dim dtofE As Date
            While objdatareader1.Read()
                dtofB = (Now.ToString("yyyy-MM-dd") & " " & objdatareader1("BeginTime"))
                dtofE = (Now.ToString("yyyy-MM-dd") & " " & objdatareader1("EndTime"))

                ' Bounds are inclusive. A new begin of 09:00 against a stored 08:00–10:00 returns
                ' the begin clash, and a new begin of exactly 10:00 also clashes. The second test
                ' catches a new period that starts earlier but reaches into a stored one:
                ' 07:00–08:30 and 07:00–11:00 against 08:00–10:00 both return the end clash.
                If dtofBt >= dtofB And dtofBt <= dtofE Then
                    Return "Begin Time is Clashing."
                Else
                    If dtofET >= dtofB And dtofBt <= dtofE Then
                        Return "End Time is Clashing."
                    End If
                End If

            End While
            objdatareader1.Close()



        Catch ex
            ' Any database or conversion error, including a stored time that cannot be read as a
            ' date, is returned as the message and so blocks the save.
            Return ex.Message

        Finally
            UnloadDB(False)
        End Try
        ' Reached only after the duplicate and overlap checks have found nothing, so an empty
        ' string here means valid.
        Return ""
    End Function


#End Region

End Class
End Namespace
