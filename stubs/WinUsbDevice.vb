' Stand-in for WinUsbDevice, the program's wrapper around Windows' WinUSB (WinUsb_ControlTransfer,
' WinUsb_WritePipe, WinUsb_ReadPipe). The device behind it is the stand-in controller,
' ControllerModel, called in-process: control and bulk transfers go to its Usb* members.
Public Class WinUsbDevice
    Private ReadOnly model As New ControllerModel

    Public Function GetDeviceHandle(devicePathName As String) As Boolean
        Return devicePathName = ControllerModel.USB_DEVICE_PATH
    End Function

    Public Sub InitializeDevice()
    End Sub

    Public Sub CloseDeviceHandle()
    End Sub

    ' Control OUT with no data stage.
    Public Sub Do_Control_VendorRequest(bRequest As Byte, wValue As UShort, Optional wIndex As UShort = 0, Optional wLength As UShort = 0)
        model.UsbVendorRequest(bRequest, wValue, wIndex)
    End Sub

    ' Control IN into the caller's buffer.
    Public Sub Do_Control_Read_Transfer(ByRef dataStage As Byte(), bRequest As Byte, wValue As UShort, wIndex As UShort, wLength As UShort)
        model.UsbControlIn(dataStage, bRequest, wValue)
    End Sub

    Public Sub SendViaBulkTransfer(buffer As Byte(), bytesToWrite As Integer)
        model.UsbBulkOut(buffer, bytesToWrite)
    End Sub

    ' Bulk IN into the caller's buffer.
    Public Sub ReadViaBulkTransfer(buffer As Byte())
        model.UsbBulkIn(buffer)
    End Sub

End Class
