Imports System.Net
Imports System.Net.Sockets
Imports Xunit

''' <summary>
''' The floating licence the program asks of the licence service (stubs/Factuur2KingService, which
''' always refuses) on this machine.
''' </summary>
Public Class LicensingTests

    <Fact>
    Public Sub ARefusedFloatingLicenseGivesNoLicenseAndSaysWhy()
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        Dim Port = CType(Listener.LocalEndpoint, IPEndPoint).Port
        Listener.Stop()
        Factuur2KingService.LicenseServer.Start(Port)

        Dim Result = Licensing.GetFloatingLicense("127.0.0.1", Port)

        Assert.Null(Result.FloatingLicense)
        Assert.StartsWith("Het maximum aantal gelijktijdige Factuur2King licenties (0)", Result.errormessage)
    End Sub

End Class
