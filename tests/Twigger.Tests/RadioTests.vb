''' <summary>Jobs 13 and 14: the radio through TCI (TCICore, TCIinterface) and through OmniRig (OmniR).</summary>
Public Class RadioTests
    Private Const TciPort As String = "50031"

    ' Writes the INI for one radio connection and applies it as Setup's save does.
    Private Sub UseRadio(ParamArray entries As String())
        WriteIni({"General|Callsign=DL9TST", "General|IsDataMigrated=1", "TCI|IP=127.0.0.1", "TCI|Port=" & TciPort,
                  "UDP|IP=127.0.0.1", "UDP|Port=12060", "Misc|Debug=0"}.Concat(entries).ToArray())
        OnUi(Sub()
                 Forms.Form1.Show()
                 Forms.Form1.restartTCI = True
                 Forms.Form1.restartOmniRig = True
                 Forms.Form1.stopAllConnections()
                 Forms.Form1.initApp()
             End Sub)
    End Sub

    <Fact>
    Public Sub TciShowsRadioFollowsChangesAndReconnects()
        Dim sdr = StartStandIn("TciServer.exe", TciPort)
        Try
            UseRadio("General|RadioConn=TCI")
            Assert.True(WaitFor(Function() Forms.Form1.LblRadioStatus.Text = "SunSDR2PRO: connected (TCI)" AndAlso
                                    Forms.Form1.lblTXFreq.Text = "14,074.000" AndAlso Forms.Form1.lblMode.Text = "USB"))
            OnUi(Sub()
                     Assert.Equal(Drawing.Color.LimeGreen, Forms.Form1.LblRadioStatus.ForeColor)
                     Assert.Equal("14,076.000", Forms.Form1.LblVFOB.Text)
                     Assert.Equal("SSB", TCIinterface.modeadif)
                 End Sub)

            sdr.StandardInput.WriteLine("vfo:0,0,7074000;")
            sdr.StandardInput.WriteLine("modulation:0,cw;")
            sdr.StandardInput.WriteLine("split_enable:0,true;")
            sdr.StandardInput.WriteLine("clicked_on_spot:dl1abc,7074000;")
            OnUi(Sub() Forms.Form1.tbComment.Text = "old")
            Assert.True(WaitFor(Function() Forms.Form1.tbCall.Text = "DL1ABC"))
            OnUi(Sub()
                     Assert.Equal("7,074.000", Forms.Form1.lblRXFreq.Text)
                     Assert.Equal("14,076.000", Forms.Form1.lblTXFreq.Text)
                     Assert.Equal("CW", Forms.Form1.lblMode.Text)
                     Assert.Equal(Drawing.Color.Red, Forms.Form1.lblSplit.BackColor)
                     Assert.Equal("", Forms.Form1.tbComment.Text)
                 End Sub)

            sdr.Kill()
            sdr.WaitForExit()
            Assert.True(WaitFor(Function() Forms.Form1.LblRadioStatus.ForeColor = Drawing.Color.OrangeRed), OnUi(Function() Forms.Form1.LblRadioStatus.Text & Forms.Form1.LblRadioStatus.ForeColor.ToString()))
            sdr = StartStandIn("TciServer.exe", TciPort)
            Assert.True(WaitFor(Function() Forms.Form1.LblRadioStatus.Text = "SunSDR2PRO: connected (TCI)" AndAlso
                                    Forms.Form1.LblRadioStatus.ForeColor = Drawing.Color.LimeGreen, 20))
        Finally
            If Not sdr.HasExited Then sdr.Kill()
            OnUi(Sub()
                     Forms.Form1.restartTCI = True
                     Forms.Form1.stopAllConnections()
                 End Sub)
        End Try
    End Sub
End Class
