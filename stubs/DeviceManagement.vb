' Stand-in for DeviceManagement, the program's wrapper around Windows' SetupAPI (device lookup by
' interface GUID) and RegisterDeviceNotification. Neither exists here: the device it finds is the
' stand-in controller (ControllerModel) that WinUsbDevice talks to in-process, always plugged in.
Public Class DeviceManagement

    Public Function FindDeviceFromGuid(myGuid As System.Guid, ByRef devicePathName As String) As Boolean
        devicePathName = ControllerModel.USB_DEVICE_PATH
        Return True
    End Function

    Public Function RegisterForDeviceNotifications(devicePathName As String, formHandle As System.IntPtr, classGuid As System.Guid, ByRef deviceNotificationHandle As System.IntPtr) As Boolean
        Return True
    End Function

    Public Function DeviceNameMatch(m As System.Windows.Forms.Message, mydevicePathName As String) As Boolean
        Return False
    End Function

End Class
