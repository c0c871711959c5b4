Public Class TaskTests

    Public Sub New()
        TestEnv.Init()
        If Main.aMRContacts Is Nothing Then Main.aMRContacts = New MRContacts()
        If Main.aSMSTasks Is Nothing Then Main.aSMSTasks = New SMSTasks()
    End Sub

    Private Shared Function NewTask(ByVal sDescription As String, ByVal nType As SMSTask.enumTaskType) As SMSTask
        Dim oTask As New SMSTask
        oTask.Description = sDescription
        oTask.Recipient = New MRContacts.Contact("Auto", "+393331112222")
        oTask.SMS = New SMS("Posizione", "G123456#", "nota")
        oTask.TaskType = nType
        Return oTask
    End Function

    Private Shared Function Find(ByVal aTasks As SMSTasks, ByVal sDescription As String) As SMSTask
        For Each oTask As SMSTask In aTasks
            If oTask.Description = sDescription Then Return oTask
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub ATaskIsSavedAndReadBack()
        Dim oWeekly As SMSTask = NewTask("Settimanale", SMSTask.enumTaskType.EveryMonth)
        oWeekly.WeekDayEnabled(DayOfWeek.Monday) = True
        oWeekly.WeekDayEnabled(DayOfWeek.Friday) = True
        oWeekly.TaskType = SMSTask.enumTaskType.EveryWeek
        oWeekly.Time = New TimeSpan(8, 30, 0)
        oWeekly.Step = 2
        oWeekly.MaxIterations = 3
        Main.aSMSTasks.Add(oWeekly)
        Dim oMonthly As SMSTask = NewTask("Mensile", SMSTask.enumTaskType.EveryMonth)
        oMonthly.DayOfMonth = 15
        Main.aSMSTasks.Add(oMonthly)

        Dim aTasks As New SMSTasks()
        Dim oTask As SMSTask = Find(aTasks, "Settimanale")
        Assert.False(oTask.Active)
        Assert.Equal(SMSTask.enumTaskType.EveryWeek, oTask.TaskType)
        Assert.Equal(New TimeSpan(8, 30, 0), oTask.Time)
        Assert.Equal(2, oTask.Step)
        Assert.Equal(3, oTask.MaxIterations)
        Assert.True(oTask.WeekDayEnabled(DayOfWeek.Monday) AndAlso oTask.WeekDayEnabled(DayOfWeek.Friday))
        Assert.False(oTask.WeekDayEnabled(DayOfWeek.Sunday))
        Assert.Equal(oWeekly.Recipient, oTask.Recipient)
        Assert.Equal("G123456#", oTask.SMS.Message)
        Assert.Equal("nota", oTask.SMS.Note)
        Assert.Equal(15, Find(aTasks, "Mensile").DayOfMonth)
    End Sub

    <Fact>
    Public Sub AWeeklyTaskWithoutDaysRunsOnSunday()
        Dim oTask As SMSTask = NewTask("Domenica", SMSTask.enumTaskType.EveryWeek)
        Assert.True(oTask.WeekDayEnabled(DayOfWeek.Sunday))
        Assert.False(oTask.WeekDayEnabled(DayOfWeek.Monday))
    End Sub

    <Fact>
    Public Sub AnActiveTaskStartsAgainWhenLoadedAndSendsItsSMSAtItsTime()
        Dim oTask As SMSTask = NewTask("Giornaliero", SMSTask.enumTaskType.EveryDay)
        Dim dtAt As DateTime = DateTime.Now.AddSeconds(3)
        oTask.Time = New TimeSpan(dtAt.Hour, dtAt.Minute, dtAt.Second)
        oTask.Start()
        Main.aSMSTasks.Add(oTask)
        oTask.Stop()
        Dim nSent As Integer = TestEnv.Outbox().Length

        Dim oLoaded As SMSTask = Find(New SMSTasks(), "Giornaliero")
        Assert.True(oLoaded.Active)
        Threading.Thread.Sleep(1000)
        Assert.Equal(nSent, TestEnv.Outbox().Length)
        Assert.True(TestEnv.WaitFor(Function() TestEnv.Outbox().Length > nSent))
        ' Sent once: the next time is tomorrow's.
        Threading.Thread.Sleep(1500)
        oLoaded.Stop()
        Assert.Equal(nSent + 1, TestEnv.Outbox().Length)
        Assert.Equal("+393331112222" & Environment.NewLine & "G123456#", File.ReadAllText(TestEnv.Outbox().Last))
    End Sub

    <Fact>
    Public Sub ATaskRunToItsMaximumIsSavedStoppedAndIsNotStartedAgain()
        Dim oTask As SMSTask = NewTask("Una volta", SMSTask.enumTaskType.EveryMinute)
        oTask.MaxIterations = 1
        Main.aSMSTasks.Add(oTask)
        oTask.Start()
        Main.aSMSTasks.Save()
        Dim nSent As Integer = TestEnv.Outbox().Length

        ' Sent at the first minute, stopped and saved at the second.
        Threading.Thread.Sleep(122000)
        Assert.False(oTask.Active)
        Assert.Equal(nSent + 1, TestEnv.Outbox().Length)
        Assert.False(Find(New SMSTasks(), "Una volta").Active)
    End Sub

    <Fact>
    Public Sub ATaskResumesItsStepWhenLoadedAndRetriesASendThatFailed()
        ' Saved active, every 2 days, one day into its cycle, with no recipient yet.
        Dim dtAt As DateTime = DateTime.Now.AddSeconds(3)
        Dim oINI As New AdINISettings
        oINI("Main")("TasksCount") = "1"
        With oINI("Task0")
            .Item("Active") = "1"
            .Item("Time") = New TimeSpan(dtAt.Hour, dtAt.Minute, dtAt.Second).Ticks.ToString
            .Item("Description") = "Riprova"
            .Item("Message") = New SMS("Posizione", "G123456#", "").ToString
            .Item("TaskType") = "0"
            .Item("Step") = "2"
            .Item("LastStep") = "1"
        End With
        oINI.Save(Path.Combine(Config.GetApplicationDataFolder(), "tasks.txt"))
        Dim nSent As Integer = TestEnv.Outbox().Length

        ' Its day comes, it cannot send and tries again a minute later, once it has a recipient.
        Dim oLoaded As SMSTask = Find(New SMSTasks(), "Riprova")
        Threading.Thread.Sleep(5000)
        Assert.Equal(nSent, TestEnv.Outbox().Length)
        oLoaded.Recipient = New MRContacts.Contact("Auto", "+393331112222")
        Threading.Thread.Sleep(62000)
        oLoaded.Stop()
        Assert.Equal(nSent + 1, TestEnv.Outbox().Length)
    End Sub

    <Fact>
    Public Sub AFullListOfSavedMessagesKeepsTheNewOne()
        Dim oINI As New AdINISettings
        oINI("Data")("SMSsCount") = "500"
        For i As Integer = 0 To 499
            oINI("Data")("SMS" & i.ToString) = New SMS("M" & i.ToString("000"), "x", "").ToString
        Next
        Directory.CreateDirectory(SMSs.DataFolder("PIENO"))
        oINI.Save(Path.Combine(SMSs.DataFolder("PIENO"), "sms.txt"))

        Dim aSMSs As New SMSs("PIENO")
        aSMSs.Add(New SMS("Nuovo", "y", ""))
        aSMSs = New SMSs("PIENO")
        Assert.Equal(500, aSMSs.Count)
        Assert.Equal("y", aSMSs("Nuovo").Message)
        aSMSs.Delete()
    End Sub

    <Fact>
    Public Sub TheSavedMessagesOfADeviceAreKeptSortedOneADescription()
        Dim aSMSs As New SMSs("TK102")
        aSMSs.Add(New SMS("Posizione", "G123456#", "una" & vbLf & "nota"))
        aSMSs.Add(New SMS("Arresto", "nofix123456", ""))
        aSMSs.Add(New SMS("posizione", "G999#", "una" & vbLf & "nota"))

        aSMSs = New SMSs("TK102")
        Assert.Equal(New String() {"Arresto", "posizione"}, aSMSs.Select(Function(o) o.Description).ToArray)
        Assert.Equal("G999#", aSMSs("POSIZIONE").Message)
        Assert.Contains("TK102", Directory.GetDirectories(SMSs.SMSsFolder).Select(Function(s) Path.GetFileName(s)))

        Assert.Equal("una" & vbLf & "nota", aSMSs("Posizione").Note)

        ' A backslash before n stays as typed, and the separator stays inside its field.
        aSMSs.Add(New SMS("Percorso|file", "C:
ewoute", "a|b"))
        aSMSs = New SMSs("TK102")
        Assert.Equal("C:
ewoute", aSMSs("Percorso|file").Message)
        Assert.Equal("a|b", aSMSs("Percorso|file").Note)

        aSMSs.Delete()
        Assert.False(Directory.Exists(SMSs.DataFolder("TK102")))
    End Sub

End Class
