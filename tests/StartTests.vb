''' <summary>
''' Checks the state that TestEnv.Init leaves in Main: settings read from the registry, the virtual
''' port opened on COM1:, and demo mode staying on after a licence-key message.
''' </summary>
Public Class StartTests

    Public Sub New()
        TestEnv.Init()
    End Sub

    <Fact>
    Public Sub SettingsAreReadFromTheRegistryOnFirstUse()
        Assert.True(Main.SaveSMSError)
        Assert.Equal(1, Main.CurrentSostaMinTime)
        Assert.Equal(0, Main.GMT_Correction)
    End Sub

    <Fact>
    Public Sub ALicenceKeyThatNoVendorKeyVerifiesLeavesDemoMode()
        Dim oSMS2GPS As SMS2GPS = TestEnv.Receiver()
        Dim nReceived As Integer = oSMS2GPS.NumSMSReceived
        ' A 400-character key is stored under License_Key5, yet demo mode stays on and the
        ' received counter does not change.
        oSMS2GPS.AnalyzeSMS("#KEY " & New String("A"c, 400), "+390000000000")
        Assert.True(Main.DemoMode)
        Assert.Equal(400, Convert.ToString(Main.AppRegistryKey.GetValue("License_Key5")).Length)
        Assert.Equal(nReceived, oSMS2GPS.NumSMSReceived)
    End Sub

    <Fact>
    Public Sub TheVirtualPortOpensOnTheFirstComPortThatExists()
        Assert.True(Main.oVirtualPort.IsOpen)
        Assert.Equal("COM1:", Main.oVirtualPort.PortName)
        Assert.Equal("COM1:", Main.AppRegistryKey.GetValue("COMPort"))
    End Sub

End Class
