Namespace Manage
''' <summary>
''' Work codes, read from the WorkCodes table (WorkCode, WorKCodeName). Failures are reported
''' through the ErrorObj message.
''' </summary>
Public Class WorkCodeManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Adds one RecordList per work code to the list: Id is the WorkCode, Name the WorKCodeName.
    ''' </summary>
    Public Shared Sub GetWorkCodeNamesList(ByRef objWorkCodeList As ArrayList, ByRef objError As Data.Common.ErrorObj)
        Try
            setupDB()
            Dim mysqlcmd As New OleDb.OleDbCommand
            mysqlcmd.CommandText = "select WorkCode, WorKCodeName from WorkCodes order By WorkCode"
            Dim dataelementreader As OleDb.OleDbDataReader
            dataelementreader = MyExecuteReader(mysqlcmd)
            While dataelementreader.Read
                Dim obj As New Data.Common.RecordList
                obj.Id = dataelementreader("WorkCode")
                obj.Name = dataelementreader("WorKCodeName")
                objWorkCodeList.Add(obj)
            End While
            dataelementreader.Close()
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

End Class
End Namespace
