Imports eTimeTrackLiteLibrary

Public Class getrequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared across every instance of this page, so the SyncLock below lets only one device poll
    ''' run at a time in the application domain.
    ''' </summary>
    Private Shared Lock As New Object()

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        SyncLock Lock
            Response.ContentType = "text/plain"
            Dim err As New Data.Common.ErrorObj
            Dim ArrList As ArrayList = New ArrayList
            Dim SN As String = Request.QueryString("SN")
            ' Minute precision, e.g. "2024-03-05 14:07"; seconds are dropped.
            Dim LastSeenDate As String = Now.ToString("yyyy-MM-dd HH:mm")
            Manage.DeviceManagement.UpdateDeviceLastPingBySerialNumber(SN, LastSeenDate, err)
            ' A non-empty error message sends a redirect, which by default ends the response
            ' before any commands are read.
            If err.Message <> "" Then
                Response.Redirect("aaaaaaaaaaa.aspx")
            End If
            Manage.DeviceManagement.GetDeviceCommandsBySerialNumber(SN, ArrList, err)
            Dim i As Integer = 0
            For Each _Cmd As Data.Master.DeviceCommand In ArrList
                ' Only the first 50 commands are written; the rest are iterated but skipped.
                If i < 50 Then
                    ' Every literal "UniqueId" in the command text becomes that command's id
                    ' before it is sent.
                    _Cmd.DeviceCommand = _Cmd.DeviceCommand.ToString.Replace("UniqueId", _Cmd.DeviceCommandId)
                    Response.Write(_Cmd.DeviceCommand)
                    i += 1
                End If
            Next
            ' "ok" plus a line feed always closes the reply, even when no commands were written.
            Response.Write("ok" & vbLf)
            Response.Flush()
            Response.End()
        End SyncLock

    End Sub

End Class
