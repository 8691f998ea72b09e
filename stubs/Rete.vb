' Stand-in for one member of Visual Basic's run-time library, compiled into the program only when
' it is built off Windows (there the real member serves): under Mono,
' My.Computer.Network.IsAvailable answers True even with no network. The program's My.Computer
' gets a Network, the real one but for IsAvailable, which answers from the machine's interfaces.
Imports System.Net.NetworkInformation

Namespace My
    Partial Friend Class MyComputer
        Private ReadOnly ReteDelComputer As New Rete()

        Public Shadows ReadOnly Property Network As Rete
            Get
                Return ReteDelComputer
            End Get
        End Property
    End Class

    Friend Class Rete
        Inherits Global.Microsoft.VisualBasic.Devices.Network

        ''' <summary>True when an interface other than the loopback is up.</summary>
        Public Shadows ReadOnly Property IsAvailable As Boolean
            Get
                Return Array.Exists(NetworkInterface.GetAllNetworkInterfaces(), Function(Scheda) Scheda.OperationalStatus = OperationalStatus.Up AndAlso Scheda.NetworkInterfaceType <> NetworkInterfaceType.Loopback)
            End Get
        End Property
    End Class
End Namespace
