' Schedules SMS sends for contacts and keeps the schedule list in an INI-style file. Each SMSTask
' owns a timer: Start sets the first interval, and every Elapsed event decides whether this fire
' sends, then re-arms the timer for the next one. Step counting, weekday bits and day-of-month
' pick which fires send. MaxIterations caps the number of fires. SMSTasks loads its sections at
' construction, starts the tasks saved as active, and rewrites the whole file after each change.
Imports Microsoft.WindowsMobile.PocketOutlook
Imports MRContacts

Partial Public Class SMSTask
    ''' <summary>
    ''' Milliseconds in 24 hours (86,400,000). It is added when a time of day is already past, to
    ''' wrap to the next day.
    ''' </summary>
    Private Const MILLISEC_DAY As Integer = 1000 * 60 * 60 * 24
#Region "Private Declarations"
    ''' <summary>
    ''' Time of day for daily, weekly and monthly tasks, measured from midnight. Hourly and minutely
    ''' tasks ignore it.
    ''' </summary>
    Private tsTime As TimeSpan
    Private tmrTask As AdTimer
    Private blnActive As Boolean
    Private sDescription As String
    Private oRecipient As Contact
    Private oSMS As SMS
    ''' <summary>
    ''' One bit per DayOfWeek value, with bit 0 for Sunday. For example, Monday alone gives 2, and
    ''' Sunday plus Monday give 3.
    ''' </summary>
    Private bEnabledWeekDays As Byte
    Private nDayOfMonth As Integer
    ''' <summary>
    ''' Number of eligible fires per send. With 3, a daily task sends every third day.
    ''' </summary>
    Private nStep As Integer = 1
    ''' <summary>
    ''' Position in the step cycle. A task sends only on a fire that finds or leaves this at 0.
    ''' </summary>
    Private nLastStep As Integer
    ''' <summary>
    ''' 0 means unlimited. Otherwise it is the number of timer fires handled before the task stops
    ''' itself.
    ''' </summary>
    Private nMaxIterations As Integer
    ''' <summary>
    ''' Counts every timer fire, including fires that don't send and one-minute retries.
    ''' </summary>
    Private nCurrentIteration As Integer
#End Region
#Region "Default Properties"
    Public ReadOnly Property Active() As Boolean
        Get
            Return blnActive
        End Get
    End Property
    ' TimeSpan Time.
    Public Property Time() As TimeSpan
        Get
            Return tsTime
        End Get
        Set(ByVal Value As TimeSpan)
            tsTime = Value
        End Set
    End Property
    ' SMS SMS.
    Public Property SMS() As SMS
        Get
            Return oSMS
        End Get
        Set(ByVal Value As SMS)
            oSMS = Value
        End Set
    End Property
    ' Recipient Recipient.
    Public Property Recipient() As Contact
        Get
            Return oRecipient
        End Get
        Set(ByVal Value As Contact)
            oRecipient = Value
        End Set
    End Property
    ' String Description.
    Public Property Description() As String
        Get
            Return sDescription
        End Get
        Set(ByVal Value As String)
            sDescription = Value
        End Set
    End Property
    Public Enum enumTaskType
        EveryDay = 0
        EveryWeek = 1
        EveryMonth = 2
        EveryHour = 3
        EveryMinute = 4
    End Enum
    Private nTaskType As enumTaskType
    ' enumTaskType TaskType.
    Public Property TaskType() As enumTaskType
        Get
            Return nTaskType
        End Get
        Set(ByVal Value As enumTaskType)
            nTaskType = Value
            ' A weekly task with no days chosen would never send, so Sunday (bit 0) is enabled by
            ' default. Fields loaded by FromINISection bypass this setter.
            If nTaskType = enumTaskType.EveryWeek AndAlso bEnabledWeekDays = 0 Then bEnabledWeekDays = &H1
        End Set
    End Property
    ' Integer Step.
    Public Property [Step]() As Integer
        Get
            Return nStep
        End Get
        Set(ByVal Value As Integer)
            nStep = Value
        End Set
    End Property
    ' Boolean WeekDayEnabled().
    Default Public Property WeekDayEnabled(ByVal Day As DayOfWeek) As Boolean
        Get
            ' Shifts the chosen day's bit down to position 0. For example, Tuesday (2) with mask 4
            ' gives 1, which is True.
            Return CType((bEnabledWeekDays >> Day) And 1, Boolean)
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then
                ' Math.Pow(2, Day) builds the bit mask. For example, Wednesday (3) gives 8.
                bEnabledWeekDays = bEnabledWeekDays Or Convert.ToByte(Math.Pow(2, Day))
            Else
                bEnabledWeekDays = bEnabledWeekDays And Not Convert.ToByte(Math.Pow(2, Day))
            End If
        End Set
    End Property
    ' Integer DayOfMonth.
    Public Property DayOfMonth() As Integer
        Get
            Return nDayOfMonth
        End Get
        Set(ByVal Value As Integer)
            nDayOfMonth = Value
        End Set
    End Property
#End Region
#Region "Public Methods"
    ''' <summary>
    ''' Arms the timer for the first fire. Calling it again on a running task stops the timer and
    ''' re-arms it from now.
    ''' </summary>
    Public Sub Start()
        Dim dtNow As DateTime = DateTime.Now
        Dim tsNow As TimeSpan = New TimeSpan(dtNow.Hour, dtNow.Minute, dtNow.Second)
        Dim nTimeToStart As Integer
        If tmrTask Is Nothing Then
            tmrTask = New AdTimer
            AddHandler tmrTask.Elapsed, AddressOf tmrTask_Elapsed
        Else
            tmrTask.Stop()
        End If
        ' The iteration count restarts from zero on every Start, including the Start made for
        ' active tasks when the list is loaded. The step position restarts only for a task that
        ' was stopped, so an active task loaded from the list resumes its cycle.
        nCurrentIteration = 0
        Select Case nTaskType
            Case enumTaskType.EveryHour
                nTimeToStart = 1000 * 60 * 60
            Case enumTaskType.EveryMinute
                nTimeToStart = 1000 * 60
            Case Else
                ' Time until the next occurrence of tsTime today. For example, with Time 08:00 and
                ' now 20:00, this gives -12 h, which wraps to 12 h (43,200,000 ms).
                nTimeToStart = Convert.ToInt32(tsTime.TotalMilliseconds - tsNow.TotalMilliseconds)
                If nTimeToStart < 0 Then nTimeToStart += MILLISEC_DAY
        End Select
        tmrTask.Interval = nTimeToStart
        If Not blnActive Then nLastStep = 0
        blnActive = True
        tmrTask.Start()
    End Sub
    ' Integer MaxIterations.
    Public Property MaxIterations() As Integer
        Get
            Return nMaxIterations
        End Get
        Set(ByVal Value As Integer)
            nMaxIterations = Value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Handles one fire. It counts it against MaxIterations, advances the step cycle, sends when
    ''' due, and re-arms the timer. A failed or impossible send re-arms after one minute.
    ''' </summary>
    Private Sub tmrTask_Elapsed(ByVal sender As Object, ByVal e As System.EventArgs)
        tmrTask.Stop()
        nCurrentIteration += 1
        ' With MaxIterations 3, fires 1 to 3 are processed, and the fourth fire stops the task
        ' without sending.
        If nMaxIterations > 0 AndAlso nCurrentIteration > nMaxIterations Then
            [Stop]()
            aSMSTasks.Save()
            Return
        End If
        Dim bToBeSent As Boolean = False
        Dim bSaveToFile As Boolean = False
        Dim bSent As Boolean = False
        Dim nStepBefore As Integer = nLastStep
        Select Case nTaskType
            Case enumTaskType.EveryDay, enumTaskType.EveryHour, enumTaskType.EveryMinute
                ' Increments first, then wraps. With Step 3 and a start at 0, fires give 1, 2, 0,
                ' so the third fire sends. A Step of 0 or 1 sends on every fire.
                nLastStep += 1
                If nLastStep >= nStep Then nLastStep = 0
                bToBeSent = (nLastStep = 0)
                bSaveToFile = (nStep > 1)
            Case enumTaskType.EveryWeek
                ' Weekly tasks still fire once a day at tsTime. The weekday is checked only at the
                ' start of a step cycle, so Step counts daily fires, not weeks.
                If nLastStep = 0 Then bToBeSent = WeekDayEnabled(DateTime.Now.DayOfWeek)
                nLastStep += 1
                If nLastStep >= nStep Then nLastStep = 0
                bSaveToFile = (nStep > 1)
            Case enumTaskType.EveryMonth
                ' Like the weekly case, this fires daily and sends only when today's day number
                ' equals DayOfMonth and the cycle is at 0.
                If nLastStep = 0 Then bToBeSent = (DateTime.Now.Day = nDayOfMonth)
                nLastStep += 1
                If nLastStep >= nStep Then nLastStep = 0
                bSaveToFile = (nStep > 1)
        End Select
        If bToBeSent Then
            ' If the recipient or message is missing, bSent stays False, so the task retries every
            ' minute.
            If Not oRecipient Is Nothing AndAlso Not oSMS Is Nothing Then
                Dim oSmsMessage As Microsoft.WindowsMobile.PocketOutlook.SmsMessage = Nothing

                Try
                    oSmsMessage = New Microsoft.WindowsMobile.PocketOutlook.SmsMessage(oRecipient.PhoneNumber, oSMS.Message)
                    oSmsMessage.Send()
                    bSent = True
                    Sound.Beep()
                Catch ex As Exception
                    MessageBox.Show(LRS(166, "Impossibile inviare SMS pianificato a %1 !", _
                                        oRecipient.Name & " (" & oRecipient.PhoneNumber & ")") & CRLF() & _
                                    CRLF() & ex.Message, _
                                    Config.AppName, _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Information, _
                                    MessageBoxDefaultButton.Button1)
                End Try
            End If
        Else
            ' A fire that isn't due counts as handled, so the normal schedule continues.
            bSent = True
        End If
        ' A send that failed is retried from the same step position, so the retry sends it.
        If Not bSent Then nLastStep = nStepBefore
        ' Saving keeps the step position across restarts when Step is greater than 1, because a
        ' send depends on that count.
        If bSaveToFile Then aSMSTasks.Save()
        Dim dtNow As DateTime = DateTime.Now
        Dim nTimeToStart As Integer
        If bSent Then
            Select Case nTaskType
                Case enumTaskType.EveryHour
                    nTimeToStart = 1000 * 60 * 60
                Case enumTaskType.EveryMinute
                    nTimeToStart = 1000 * 60
                Case Else
                    Dim tsNow As TimeSpan = New TimeSpan(dtNow.Hour, dtNow.Minute, dtNow.Second)
                    nTimeToStart = Convert.ToInt32(tsTime.TotalMilliseconds - tsNow.TotalMilliseconds)
                    ' Uses <= rather than the < in Start. A fire that lands on the scheduled
                    ' second then waits a full day instead of getting a zero interval.
                    If nTimeToStart <= 0 Then nTimeToStart += MILLISEC_DAY
            End Select
        Else
            ' Dovendo ancora inviare l'SMS, ritento in seguito.
            Dim tsDelta As New TimeSpan(0, 1, 0)
            nTimeToStart = Convert.ToInt32(tsDelta.TotalMilliseconds)
        End If
        tmrTask.Start(nTimeToStart)
    End Sub
    Public Sub [Stop]()
        blnActive = False
        tmrTask.Stop()
    End Sub
    ''' <summary>
    ''' Writes every setting as text. LastStep is written only for an active task, so a stopped task
    ''' reloads at position 0. Weekday bits are written only for weekly tasks, and DayOfMonth only
    ''' for monthly tasks. Other types reload them as 0.
    ''' </summary>
    Public Sub SaveToINISection(ByVal oINISection As AdINISettings.INISection)
        With oINISection
            .Item("Active") = IIF(blnActive, "1", "0")
            .Item("Time") = tsTime.Ticks.ToString
            .Item("Description") = sDescription
            If oRecipient Is Nothing Then
                .Item("Recipient") = String.Empty
            Else
                .Item("Recipient") = oRecipient.ToString
            End If
            If oSMS Is Nothing Then
                .Item("Message") = String.Empty
            Else
                .Item("Message") = oSMS.ToString
            End If
            ' The "d" format stores the enum's number, not its name, which FromINISection parses
            ' back with Convert.ToInt32.
            .Item("TaskType") = nTaskType.ToString("d")
            .Item("MaxIterations") = nMaxIterations.ToString
            .Item("CurrentIteration") = nCurrentIteration.ToString
            If blnActive Then .Item("LastStep") = nLastStep.ToString
            Select Case nTaskType
                Case enumTaskType.EveryDay
                Case enumTaskType.EveryWeek
                    .Item("EnabledWeekDays") = bEnabledWeekDays.ToString
                Case enumTaskType.EveryMonth
                    .Item("DayOfMonth") = nDayOfMonth.ToString
            End Select
            .Item("Step") = nStep.ToString
        End With
    End Sub
    ''' <summary>
    ''' Reads back what SaveToINISection writes. A section without keys gives Nothing.
    ''' </summary>
    Public Shared Function FromINISection(ByVal oINISection As AdINISettings.INISection) As SMSTask
        ' Fills private fields directly. No timer is created and the TaskType default isn't
        ' applied. SMSTasks calls Start afterward for tasks saved as active.
        If oINISection.Count = 0 Then Return Nothing
        Dim oTask As New SMSTask
        With oINISection
            oTask.blnActive = (.Item("Active", "0") = "1")
            ' Time is stored as ticks, so it restores exactly.
            oTask.tsTime = New TimeSpan(Convert.ToInt64(.Item("Time", "0")))
            oTask.sDescription = .Item("Description")
            oTask.oRecipient = Contact.FromString(.Item("Recipient"))
            oTask.oSMS = SMS.FromString(.Item("Message"))
            oTask.nTaskType = CType(Convert.ToInt32(.Item("TaskType", "0")), enumTaskType)
            oTask.nMaxIterations = Convert.ToInt32(.Item("MaxIterations", "0"))
            oTask.nCurrentIteration = Convert.ToInt32(.Item("CurrentIteration", "0"))
            oTask.nLastStep = Convert.ToInt32(.Item("LastStep", "0"))
            oTask.bEnabledWeekDays = Convert.ToByte(.Item("EnabledWeekDays", "0"))
            oTask.nDayOfMonth = Convert.ToInt32(.Item("DayOfMonth", "0"))
            ' A missing Step defaults to 1, which means every eligible fire sends.
            oTask.nStep = Convert.ToInt32(.Item("Step", "1"))
        End With
        Return oTask
    End Function
End Class

Public Class SMSTasks
    Implements IEnumerable(Of SMSTask)

#Region "Private Declarations"
    Private aList As List(Of SMSTask)
#End Region
#Region "Constructor"
    ''' <summary>
    ''' Reads TasksCount from the Main section, then the sections Task0 to Task(n-1). Sections that
    ''' come back empty are skipped, so the next Save renumbers the remaining tasks without gaps.
    ''' </summary>
    Public Sub New()
        aList = New List(Of SMSTask)
        If System.IO.File.Exists(DataFile()) Then
            Dim oINIFile As AdINISettings = New AdINISettings(DataFile)
            Dim nTasksCount As Integer = Convert.ToInt32(oINIFile("Main").Item("TasksCount", "0"))
            For nTaskNum As Integer = 0 To nTasksCount - 1
                Dim oSMSTask As SMSTask = SMSTask.FromINISection(oINIFile("Task" & nTaskNum.ToString))
                If Not oSMSTask Is Nothing Then
                    aList.Add(oSMSTask)
                    ' Restarting here keeps a task's schedule running across program restarts.
                    ' Stopped tasks stay idle until started.
                    If oSMSTask.Active Then oSMSTask.Start()
                End If
            Next
            oINIFile = Nothing
        End If
    End Sub
    Private Shared Function DataFile() As String
        Return System.IO.Path.Combine(Config.GetApplicationDataFolder(), "tasks.txt")
    End Function
#End Region
#Region "Public Properties"
    ' Integer Count.
    Public ReadOnly Property Count() As Integer
        Get
            Return aList.Count
        End Get
    End Property
    ' SMSTask Item(ByVal Integer index).
    Default Public ReadOnly Property Item(ByVal index As Integer) As SMSTask
        Get
            Return aList(index)
        End Get
    End Property
#End Region
#Region "Public Methods"
    ''' <summary>
    ''' Each list change writes the file immediately. A task's section number always matches its
    ''' index after the change.
    ''' </summary>
    Public Sub Add(ByVal Task As SMSTask)
        aList.Add(Task)
        Save()
    End Sub
    Public Sub RemoveAt(ByVal index As Integer)
        aList.RemoveAt(index)
        Save()
    End Sub
    Public Sub Sort()
        ' Uses List.Sort with SMSTask's default comparer. Saving afterward renumbers the sections
        ' in the new order.
        aList.Sort()
        Save()
    End Sub
    Public Sub Save()
        ' Only one Save at a time can build and write the file.
        SyncLock Me
            ' Builds a fresh settings object instead of editing the loaded one. Sections for
            ' removed tasks disappear because the file is fully rewritten.
            Dim oINIFile As AdINISettings = New AdINISettings
            oINIFile("Main").Item("TasksCount") = aList.Count.ToString
            For nTaskNum As Integer = 0 To aList.Count - 1
                aList(nTaskNum).SaveToINISection(oINIFile("Task" & nTaskNum.ToString))
            Next
            oINIFile.Save(DataFile)
            oINIFile = Nothing
        End SyncLock
    End Sub
    Public Function IndexOf(ByVal Item As SMSTask) As Integer
        Return aList.IndexOf(Item)
    End Function
#End Region
    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of SMSTask) Implements System.Collections.Generic.IEnumerable(Of SMSTask).GetEnumerator
        Return aList.GetEnumerator
    End Function
    ''' <summary>
    ''' The non-generic enumerator returns the same list enumerator, so both For Each forms see the
    ''' same order.
    ''' </summary>
    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return aList.GetEnumerator
    End Function
End Class
