Imports System.IO
Imports System.Net
Imports System.Net.Sockets

' Les tests changent les variables de module du programme : ils passent un par un.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Démarre le programme stubs/HostsStandIn sur un port libre de 127.0.0.1, avec les fichiers
''' d'amorçage de Donnees/, le temps d'une classe de tests (IClassFixture).
''' </summary>
Public Class HotesStandIn
    Implements IDisposable

    Public ReadOnly Port As Integer = PortLibre()
    Private ReadOnly processus As Process

    Public Sub New()
        Dim info As New ProcessStartInfo("mono", "HostsStandIn.exe " & Port & " Donnees") With {
            .UseShellExecute = False, .RedirectStandardOutput = True,
            .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory}
        processus = Process.Start(info)
        processus.StandardOutput.ReadLine()
    End Sub

    Public ReadOnly Property Url As String
        Get
            Return "http://127.0.0.1:" & Port
        End Get
    End Property

    Public Shared Function PortLibre() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        PortLibre = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    ''' <summary>Attend qu'un serveur écoute sur le port de 127.0.0.1, dix secondes au plus.</summary>
    Public Shared Sub AttendrePort(port As Integer)
        Dim limite = Date.Now.AddSeconds(10)
        Do
            Try
                Using c As New TcpClient("127.0.0.1", port)
                End Using
                Exit Do
            Catch ex As SocketException
                If Date.Now > limite Then Throw
                Threading.Thread.Sleep(100)
            End Try
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not processus.HasExited Then processus.Kill()
    End Sub
End Class
