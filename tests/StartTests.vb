Public Class StartTests

    Public Sub New()
        TestEnv.Init()
    End Sub

    <Fact>
    Public Sub SettingsAreReadFromTheRegistryOnFirstUse()
        Assert.Equal(2, Main.GMT_Correction)
        Assert.Equal(1, Main.CurrentSostaMinTime)
    End Sub

    <Fact>
    Public Sub ALicenceKeyThatNoVendorKeyVerifiesLeavesDemoMode()
        Dim oSMS2GPS As New SMS2GPS(Nothing)
        oSMS2GPS.AnalyzeSMS("#KEY " & New String("A"c, 400), "+390000000000")
        Assert.True(Main.DemoMode)
        Assert.Equal(400, Convert.ToString(Main.AppRegistryKey.GetValue("License_Key5")).Length)
    End Sub

End Class
