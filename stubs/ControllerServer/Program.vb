' The stand-in controller on LAN: serves ControllerModel at 127.0.0.1, port Def.SERVER_PORT,
' until the process is ended. What it is sent goes to ControllerModel.Folder
' (LEDCONTROLLER_STUB_DIR).
Module Program
    Sub Main()
        Dim listener As New System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, Def.SERVER_PORT)
        listener.Start()
        Console.WriteLine("Controller stand-in on 127.0.0.1:" & Def.SERVER_PORT & ", folder " & ControllerModel.Folder)
        Call New ControllerModel().Serve(listener)
    End Sub
End Module
