''' <summary>
''' Entry point: runs Velopack's startup hook first, limits HTTPS to TLS 1.2 or 1.3, then runs
''' frmShow as the main window.
''' </summary>
Module modMain
    Public DeviceCue As ixdevio.clsDeviceCue

    <STAThread>
    Sub Main()
        Velopack.VelopackApp.Build().Run()

        Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12 Or Net.SecurityProtocolType.Tls13

        Windows.Forms.Application.EnableVisualStyles()
        Windows.Forms.Application.SetCompatibleTextRenderingDefault(False)
        Windows.Forms.Application.Run(New frmShow)
    End Sub

End Module
