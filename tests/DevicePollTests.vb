Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Manage

''' <summary>Device poll: /iclock/getrequest hands a device its pending commands.</summary>
Public Class DevicePollTests

    ''' <summary>Adds a device through the library, as the devices page does; returns its serial number.</summary>
    Friend Shared Function AddDevice() As String
        ' Runs before the library call below; the other test classes also add their devices
        ' through this method.
        Site.UseDatabase()
        Dim serial As String = Site.NewName("SN")
        Dim device As New Device
        device.DeviceFName = "Test device " & serial
        device.DeviceSName = serial
        device.SerialNumber = serial
        device.DeviceDirection = "inout"
        device.ConnectionType = "Tcp/IP"
        device.IpAddress = "127.0.0.1"
        device.BaudRate = ""
        device.ComPort = ""
        device.CommKey = "0"
        device.DeviceType = "Attendance"
        device.TimeZone = "330"
        Dim err As New ErrorObj
        Dim id As Integer
        ' AddDevice reports a failure through err.Message instead of throwing, so an empty message
        ' is asserted.
        DeviceManagement.AddDevice(id, device, err)
        Assert.Equal("", err.Message)
        Return serial
    End Function

    Friend Shared Function DeviceId(serial As String) As Integer
        Return CInt(Site.Scalar("select DeviceId from torrania_Devices where SerialNumber=@p1", serial))
    End Function

    <Fact>
    Public Sub Poll_ReturnsQueuedCommandWithItsIdAndOk_AndUpdatesLastPing()
        Dim serial As String = AddDevice()
        Dim command As New DeviceCommand
        command.Title = "Restart"
        ' The command holds a literal UniqueId token; the poll answer must show it replaced by the
        ' command's DeviceCommandId.
        command.DeviceCommand = "C:UniqueId:REBOOT" & vbLf
        command.Type = "Restart"
        Dim err As New ErrorObj
        DeviceManagement.AddDeviceCommand(serial, command, Now.ToString("yyyy-MM-dd HH:mm"), "1900-01-01", err)
        Assert.Equal("", err.Message)
        Dim id = Site.Scalar("select DeviceCommandId from torrania_DeviceCommands where SerialNumber=@p1", serial)

        Dim answer As String = New Browser().Get("/iclock/getrequest?SN=" & serial)

        ' The answer is the command line followed by ok, each line ended with LF.
        Assert.Equal("C:" & id & ":REBOOT" & vbLf & "ok" & vbLf, answer)
        Dim lastPing As Date = Site.Scalar("select LastPing from torrania_Devices where SerialNumber=@p1", serial)
        ' LastPing is compared with the test machine's clock, allowing two minutes either way.
        Assert.True(Math.Abs((Now - lastPing).TotalMinutes) < 2, "LastPing " & lastPing)
    End Sub

    <Fact>
    Public Sub Poll_WithoutCommands_ReturnsOk()
        ' With nothing queued, the answer is only ok and LF.
        Assert.Equal("ok" & vbLf, New Browser().Get("/iclock/getrequest?SN=" & AddDevice()))
    End Sub
End Class
