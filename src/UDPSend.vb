''' <summary>
''' Sends ASCII text as UDP datagrams on a shared client, and separately sends an antenna azimuth
''' message to the host and port in Form1.pstip and Form1.pstport. connect must succeed before
''' sendTxt, because sendTxt sends without naming an endpoint. Both connect and sendTxt do nothing
''' unless Form1.udpactivated is set, and their failures only clear Form1.myUDP.UDPComm. SendAzimuth
''' makes its own client on each call and closes it afterwards.
''' </summary>
Module UDPSend

    Public udpClient As New System.Net.Sockets.UdpClient
    Dim bytCommand() As Byte = {}
    Dim pRet As Integer

    Public sendcount As Long

    Sub connect(ipaddress, port)

        If Form1.udpactivated Then
            Try
                udpClient.Connect(ipaddress, port)
                Form1.setUDPState(True)
            Catch ex As Exception
                Form1.setUDPState(False)
                Form1.myUDP.UDPComm = False
            End Try
        End If
    End Sub

    Public Sub sendTxt(txt)

        If Form1.udpactivated Then

            Try
                bytCommand = System.Text.Encoding.ASCII.GetBytes(txt)
                ' If connect has not succeeded yet, this throws and the catch clears UDPComm, so
                ' sendcount counts only completed sends.
                pRet = udpClient.Send(bytCommand, bytCommand.Length)
                If Form1.commStateTCI Then
                    Form1.myUDP.UDPComm = True
                Else
                    Form1.myUDP.UDPComm = False
                End If
                sendcount = sendcount + 1

            Catch ex As Exception
                If Form1.debugLog Then
                    Logger.WriteDebug("UDPSend: sendTxt - Exception! txt=" & txt, 0)
                    Logger.WriteDebug("UDPSend: sendTxt - Exception! ex=" & ex.Message, 0)
                End If
                Form1.myUDP.UDPComm = False

            End Try

        End If

    End Sub

    Public Sub SendAzimuth(azimuth As Integer)
        Dim pstClient As New Net.Sockets.UdpClient()
        Try
            ' A bad pstip throws here, and the exception reaches the caller. The Finally block
            ' still closes the client.
            Dim remoteEP As New Net.IPEndPoint(Net.IPAddress.Parse(Form1.pstip), Form1.pstport)
            ' The azimuth is padded to three digits, so 5 is sent as 005 and 270 as 270.
            Dim payload As String = $"<PST><AZIMUTH>{azimuth:000}</AZIMUTH><TRACK>1</TRACK></PST>"
            Dim data() As Byte = System.Text.Encoding.ASCII.GetBytes(payload)
            pstClient.Send(data, data.Length, remoteEP)
        Finally
            pstClient.Close()
            pstClient.Dispose()
        End Try
    End Sub

End Module
