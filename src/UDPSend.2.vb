Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Remoting
Imports System.Text

Module UDPSend
    ''' <summary>
    ''' This shared client is bound to one remote endpoint by connect. sendTxt relies on that,
    ''' because Send is given no endpoint.
    ''' </summary>
    Dim bytCommand() As Byte = {}
    Dim udpClient As UdpClient = New UdpClient
    Dim pRet As Integer
    Public sendcount As Long

    Sub connect(ipaddress, port)
        If Form1.udpactivated Then
            Try
                udpClient.Connect(ipaddress, port)
                ' The UDP state shows only that Connect succeeded. UDP connect does not reach the
                ' peer.
                Form1.setUDPState(True)
            Catch ex As Exception
                Form1.setUDPState(False)
                Form1.myUDP.UDPComm = False
            End Try
        End If
    End Sub

    Sub sendTxt(txt)
        If Form1.udpactivated Then
            Try
                bytCommand = System.Text.Encoding.ASCII.GetBytes(txt)
                pRet = udpClient.Send(bytCommand, bytCommand.Length)

                ' UDPComm follows the TCI state after a send, not whether the datagram arrived.
                If Form1.commStateTCI Then
                    Form1.myUDP.UDPComm = True
                Else
                    Form1.myUDP.UDPComm = False
                End If

                sendcount += 1

            Catch ex As Exception
                If Form1.debugLog Then
                    Logger.WriteDebug("UDPSend: sendTxt - Exception! txt=" & txt, 0)
                    Logger.WriteDebug("UDPSend: sendTxt - Exception! ex=" & ex.Message, 0)
                End If
                Form1.myUDP.UDPComm = False
            End Try
        End If
    End Sub

#Region "PST-Rotor"

    Public Sub SendAzimuth(ByVal azimuth As Integer)
        ' A separate short-lived client is used here, so the shared connected client is not
        ' affected.
        Dim udp As New UdpClient()

        Try
            Dim iep As IPEndPoint = New IPEndPoint(IPAddress.Parse(Form1.pstip), CInt(Form1.pstport))
            ' Azimuth is padded to three digits, e.g. 5 becomes "005".
            Dim data As String = $"<PST><AZIMUTH>{azimuth:000}</AZIMUTH><TRACK>1</TRACK></PST>"
            Dim bytes As Byte() = Text.Encoding.ASCII.GetBytes(data)
            udp.Send(bytes, bytes.Length, iep)
        Finally
            ' Runs in Finally, so the socket is released even if parsing the address or port
            ' throws.
            udp.Close()
            udp.Dispose()
        End Try
    End Sub

#End Region

End Module
