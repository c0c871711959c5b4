Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Drives the program's forms, contact and SMS lists and parser in demo mode; each test builds a
''' new instance, whose constructor runs TestEnv.Init so the registry key, data folder, SMS folders
''' and virtual port exist first. Form handlers and controls are not public, so two helpers reach
''' them by reflection. Tests that change shared settings put them back in Finally blocks, and the
''' group test deletes its list, so later tests see the defaults. Tests run one at a time, as
''' TestEnv disables parallel runs.
''' </summary>
Public Class WindowTests

    ''' <summary>
    ''' Its date 15/12/26 10:20 is read day first, as 15 Dec 2026 10:20.
    ''' </summary>
    Private Const TEXT_REPORT As String = "lat: 45.464211 long: 9.191383 speed: 036.0 15/12/26 10:20 bat:F signal:F imei:359586015829802"

    Public Sub New()
        ' Init returns at once after the first call, so all tests share one environment.
        TestEnv.Init()
    End Sub

    ''' <summary>
    ''' Calls a private handler as the form would, with the form as sender; a misspelt name makes
    ''' GetMethod return Nothing and the call fails.
    ''' </summary>
    Private Shared Sub Invoke(ByVal oForm As Form, ByVal sMethod As String)
        oForm.GetType().GetMethod(sMethod, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(oForm, New Object() {oForm, EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Looks controls up as non-public instance properties by name; an unknown name fails the same
    ''' way.
    ''' </summary>
    Private Shared Function Control(ByVal oForm As Form, ByVal sName As String) As Control
        Return DirectCast(oForm.GetType().GetProperty(sName, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(oForm), Control)
    End Function

    <Fact>
    Public Sub TheLicenceRequestSMSGoesToThePhoneNumberAndTheProgramGoesOnInDemoMode()
        Dim oLicense As New frmLicense
        oLicense.Show()
        Control(oLicense, "txtSerialNumber").Text = "0123-4567-89ab-cdef-0123-4567-89AB-CDEF"
        Invoke(oLicense, "btnInviaSMS_Click")
        Assert.Equal(DialogResult.OK, oLicense.DialogResult)
        Assert.True(Main.DemoMode)
        Dim aLines() As String = File.ReadAllLines(TestEnv.Outbox().Last)
        Assert.Equal(File.ReadAllText(Path.Combine(Utility.ApplicationPath(), "PhoneNumber.txt")), aLines(0))
        ' The serial loses its dashes and is upper-cased: "0123-4567-89ab-cdef-…" becomes
        ' "0123456789ABCDEF…".
        Assert.Matches("^LICENSE " & Config.AppKey & " [0-9A-F]{40} 0123456789ABCDEF0123456789ABCDEF$", aLines(1))
        ' The device id stays the same from one request to the next.
        Assert.Contains(BitConverter.ToString(ConvalidaLicenza.GetDeviceID()).Replace("-", ""), aLines(1))
    End Sub

    <Fact>
    Public Sub ContactsAreKeptInTheirFileWithTheirConnection()
        Dim aContacts As New MRContacts()
        Dim oContact As New MRContacts.Contact("Furgone", "+393339998888")
        aContacts.Add(oContact)
        oContact.Name = "Furgone 2"
        oContact.Connected = True
        aContacts.Save()

        aContacts = New MRContacts()
        ' Reloading from file proves the save; the lower-case lookup shows names match ignoring
        ' case.
        Assert.Equal("+393339998888", aContacts("furgone 2").PhoneNumber)
        Assert.Contains(aContacts("Furgone 2"), aContacts.ConnectedContacts())
        Assert.Contains(aContacts, Function(o) o.PhoneNumber = "")
        ' The removal is gone after the next reload with no Save call.
        aContacts.RemoveAt(aContacts.Count - 1)
        aContacts = New MRContacts()
        Assert.Null(aContacts("Furgone 2"))
    End Sub

    <Fact>
    Public Sub TheTaskWindowOpensOnTheGroupChosenLastWithItsMessages()
        ' The shared contact list is created only if absent.
        If Main.aMRContacts Is Nothing Then Main.aMRContacts = New MRContacts()
        Dim aSMSs As New SMSs("GRUPPO")
        aSMSs.Add(New SMS("Solo gruppo", "G1#", ""))
        Dim oTask As New frmSMSTask
        oTask.Show()
        DirectCast(Control(oTask, "cmbGroup"), ComboBox).SelectedItem = "GRUPPO"
        oTask.Close()

        oTask = New frmSMSTask
        oTask.Show()
        ' Closing kept the group chosen, and reopening selects it again.
        Assert.Equal("GRUPPO", DirectCast(Control(oTask, "cmbGroup"), ComboBox).SelectedItem)
        Assert.Equal(New Object() {"Solo gruppo"}, DirectCast(Control(oTask, "cmbMessage"), ComboBox).Items.Cast(Of Object).ToArray)
        ' Index 0 is chosen before closing, so a later run does not reopen on GRUPPO, which is
        ' deleted next.
        DirectCast(Control(oTask, "cmbGroup"), ComboBox).SelectedIndex = 0
        oTask.Close()
        aSMSs.Delete()
    End Sub

    <Fact>
    Public Sub TheOptionsChangeHowTheParserTakesAMessage()
        ' Receiver resets the demo counter so earlier messages do not count here.
        Dim oSMS2GPS As SMS2GPS = TestEnv.Receiver()
        Try
            oSMS2GPS.AnalyzeSMS("over speed! " & TEXT_REPORT, "+393331112222")
            Assert.Equal("OVER SPEED", SMSLog.LastSMS.Key)
            oSMS2GPS.AnalyzeSMS("move " & TEXT_REPORT, "+393331112222")
            Assert.Equal("START", SMSLog.LastSMS.Key)

            Main.OverSpeedAlarm = Main.enumSMSAlarm.AsPosition
            Main.StartPosition = Main.enumSMSStart.AsPosition
            Main.GMT_Correction = -1
            oSMS2GPS.AnalyzeSMS("over speed! " & TEXT_REPORT, "+393331112222")
            Assert.Equal("POSIZIONE", SMSLog.LastSMS.Key)
            ' GMT_Correction -1 moves 10:20 to 9:20.
            Assert.Equal(New DateTime(2026, 12, 15, 9, 20, 0), SMSLog.LastSMS.Position.DataOra)
            oSMS2GPS.AnalyzeSMS("move " & TEXT_REPORT, "+393331112222")
            Assert.Equal("POSIZIONE", SMSLog.LastSMS.Key)
            ' Setting the option also wrote it to the registry as "2".
            Assert.Equal("2", Main.AppRegistryKey.GetValue("OverSpeedAlarm"))
        Finally
            Main.OverSpeedAlarm = Main.enumSMSAlarm.AsAlarm
            Main.StartPosition = Main.enumSMSStart.AsStart
            Main.GMT_Correction = 0
        End Try
    End Sub

    <Fact>
    Public Sub EnglishRelabelsTheTextsAndItalianBringsThemBack()
        Dim oSMS2GPS As SMS2GPS = TestEnv.Receiver()
        Try
            Language.Lingua = "ENG"
            oSMS2GPS.AnalyzeSMS(TEXT_REPORT, "+393331112222")
            Assert.Contains("POSITION from +393331112222", oSMS2GPS.Log)
            ' Message 41 comes in English, with %1 replaced by "COM1:".
            Assert.Equal("VIRTUAL PORT:COM1:", Language.LRS(41, "PORTA VIRTUALE:%1", "COM1:"))
        Finally
            Language.Lingua = "ITA"
        End Try
        ' Back in Italian, the given Italian text is used.
        Assert.Equal("PORTA VIRTUALE:COM1:", Language.LRS(41, "PORTA VIRTUALE:%1", "COM1:"))
    End Sub

End Class
