' Acts as a simulated GPS receiver: it repeats the latest position as NMEA sentences over a serial
' link opened on a virtual COM port. The constructor clears earlier port entries in the machine
' registry, restores the saved port name and last position, sets up the virtual driver and opens
' the serial side. Start and Stop control a timer whose ticks format and write the latest
' position. SendPosition replaces that position and persists it, and both sides share one lock.
' Dispose stops the timer and releases the serial port, the driver and the registry key.
Imports System.IO.Ports

Public Class VirtualPort
    Implements IDisposable

    ''' <summary>
    ''' The tick period is in milliseconds. With the five-step cycle in oTimer_Elapsed, the
    ''' satellite sentences go out every 10 seconds.
    ''' </summary>
    Public Const TIMER_INTERVAL As Integer = 2000

    Private oTimer As AdTimer
    Private oLastPosition As Position
    ''' <summary>
    ''' Held by both the tick and SendPosition, so a tick never formats a position while it is being
    ''' replaced.
    ''' </summary>
    Private oSyncLastPosition As New Object
    Private blnRunning As Boolean = False
    Private nSendPositionStep As Integer
    Private oVirtual As VirtualCOMPort
    Private oSerial As SerialPort
    Private sPortName As String

    Private Const VIRTUAL_COMPORT_DLL As String = "VirtualComPort.dll"
    Private Shared sVirtualComPortFriendlyName As String
    Shared Sub New()
        sVirtualComPortFriendlyName = Config.AppName & " Port"
    End Sub

    Private oVirtualComPortRootKey As Microsoft.Win32.RegistryKey

    Public Sub New()
        'Elimina tutte le precedenti istanze della COM configurata
        oVirtualComPortRootKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Drivers\GPSVirtualCOMPorts")
        ' Every earlier subkey is removed. Any failure is swallowed, so a missing or undeletable
        ' entry does not stop construction.
        Try
            Dim asSubKey() As String = oVirtualComPortRootKey.GetSubKeyNames
            Dim sSubKey As String
            For Each sSubKey In asSubKey
                oVirtualComPortRootKey.DeleteSubKeyTree(sSubKey)
            Next
        Catch ex As Exception
            'NOP
        End Try

        'Recupera l'ultima posizione
        sPortName = Convert.ToString(Main.AppRegistryKey.GetValue("COMPort", String.Empty))
        SyncLock oSyncLastPosition
            Try
                ' Reads the value written by SendPosition. If parsing throws, no position is kept,
                ' and ticks send nothing until SendPosition supplies one.
                oLastPosition = Position.Parse(Convert.ToString(Main.AppRegistryKey.GetValue("LastPosition", String.Empty)))
            Catch ex As Exception
                oLastPosition = Nothing
            End Try
        End SyncLock

        'Recupera il driver virtuale dal Registry di sistema (si auto configura)
        If Utility.IsFullValue(sPortName) AndAlso sPortName.Trim.ToLower <> "unknown" Then
            'Prova a configurare l'ultima porta utilizzata
            Try
                ' The saved port is tried first unless it is empty or reads "unknown" in any case
                ' or spacing. A failure here falls through to the automatic choice below.
                oVirtual = New VirtualCOMPort(oVirtualComPortRootKey, VIRTUAL_COMPORT_DLL, sVirtualComPortFriendlyName, sPortName)
            Catch ex As Exception
                'NOP
            End Try
        End If
        If oVirtual Is Nothing OrElse Not oVirtual.DriverLoaded Then
            'Primo caricamento: fa scegliere automaticamente la prima COM disponobile
            If oVirtual IsNot Nothing Then oVirtual.Dispose()
            ' Called without a port name, so the driver picks the port itself.
            oVirtual = New VirtualCOMPort(oVirtualComPortRootKey, VIRTUAL_COMPORT_DLL, sVirtualComPortFriendlyName)
            ' Warns only when a port had been saved and the new one differs; a first run with no
            ' saved port stays silent.
            If oVirtual.DriverLoaded AndAlso Utility.IsFullValue(sPortName) AndAlso Not sPortName.Equals(oVirtual.PortName) Then
                MessageBox.Show(Language.LRS(1, "Impossibile inizializzare la connessione sulla porta virtuale %1%CLa porta è stata riconfigurata come %2 .", sPortName, oVirtual.PortName), Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            End If
            sPortName = oVirtual.PortName
            ' The chosen name is saved so that the next start tries it first.
            Main.AppRegistryKey.SetValue("COMPort", sPortName)
        End If

        If oVirtual.DriverLoaded AndAlso Utility.IsFullValue(sPortName) Then
            ' The colon is stripped, so "COM5:" becomes "COM5". The port is fixed at 4800 baud, 8
            ' data bits, no parity and one stop bit. If the driver did not load, oSerial stays
            ' Nothing, and IsOpen and SendData report false.
            oSerial = New SerialPort(sPortName.Replace(":", ""), 4800, Parity.None, 8, StopBits.One)
            oSerial.Open()
        End If

        nSendPositionStep = 0
        blnRunning = False
    End Sub

    Private Sub oTimer_Elapsed(ByVal sender As Object, ByVal e As System.EventArgs)
        SyncLock oSyncLastPosition
            If oLastPosition IsNot Nothing Then
                Dim sData As String = String.Empty
                ' The tick works on a clone, so the time stamp, satellite count and validity
                ' changes never reach the stored or persisted position.
                Dim oPosition As Position = oLastPosition.Clone
                oPosition.DataOra = DateTime.Now.ToUniversalTime
                ' Whatever the stored position says, it is sent as valid with at least four
                ' satellites.
                If oPosition.NumSatelliti < 4 Then oPosition.NumSatelliti = 4
                oPosition.IsValid = Position.enumPositionValid.Valid
                If nSendPositionStep = 0 Then
                    sData &= NMEA.GetNMEALine(NMEA.GetGSALine(oPosition)) & NMEA.GetNMEALine(NMEA.GetGSVLine(oPosition, 0)) & NMEA.GetNMEALine(NMEA.GetGSVLine(oPosition, 1)) & NMEA.GetNMEALine(NMEA.GetGSVLine(oPosition, 2))
                End If
                sData &= NMEA.GetNMEALine(NMEA.GetRMCLine(oPosition)) & NMEA.GetNMEALine(NMEA.GetGGALine(oPosition)) & NMEA.GetNMEALine(NMEA.GetGLLLine(oPosition)) & NMEA.GetNMEALine(NMEA.GetVTGLine(oPosition))
                nSendPositionStep += 1
                ' The step runs 0, 1, 2, 3, 4 and then back to 0. At 2000 ms per tick, GSA and GSV
                ' go out on every fifth tick, while RMC, GGA, GLL and VTG go out on every tick.
                If nSendPositionStep >= 5 Then nSendPositionStep = 0
                SendData(sData)
            End If
        End SyncLock
    End Sub

    Public ReadOnly Property IsOpen() As Boolean
        Get
            If oSerial Is Nothing OrElse Not oSerial.IsOpen Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property
    Public ReadOnly Property PortName() As String
        Get
            Return sPortName
        End Get
    End Property

    Public Sub Start()
        If Not blnRunning Then
            ' A new timer is created on each start because Stop disposes the old one. The
            ' blnRunning flag makes repeated calls do nothing.
            oTimer = New AdTimer(TIMER_INTERVAL)
            AddHandler oTimer.Elapsed, AddressOf oTimer_Elapsed
            oTimer.Start()
            blnRunning = True
        End If
    End Sub

    Public Sub [Stop]()
        If blnRunning Then
            RemoveHandler oTimer.Elapsed, AddressOf oTimer_Elapsed
            oTimer.Stop()
            oTimer.Dispose()
            blnRunning = False
        End If
    End Sub

    Public Sub SendPosition(ByVal Position As Position)
        SyncLock oSyncLastPosition
            ' Keeps the caller's reference. Each tick clones it, and passing Nothing also clears
            ' the saved value.
            oLastPosition = Position
            If oLastPosition Is Nothing Then
                Main.AppRegistryKey.SetValue("LastPosition", String.Empty)
            Else
                Main.AppRegistryKey.SetValue("LastPosition", oLastPosition.ToString)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns False when there is no open port or when Write throws, so a serial error never
    ''' escapes the timer tick.
    ''' </summary>
    Private Function SendData(ByVal Data As String) As Boolean
        If oSerial Is Nothing OrElse Not oSerial.IsOpen Then
            Return False
        Else
            Try
                oSerial.Write(Data)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End If
    End Function

#Region " IDisposable "

    Private disposedValue As Boolean = False        ' Per rilevare chiamate ridondanti

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' The timer is stopped first, so no tick writes into a port that is closing.
                Me.Stop()
                If oSerial IsNot Nothing Then
                    oSerial.Close()
                    oSerial.Dispose()
                End If
                If oVirtual IsNot Nothing Then oVirtual.Dispose()
                oVirtualComPortRootKey.Close()
            End If
        End If
        ' Set on both paths, so a second Dispose does nothing.
        Me.disposedValue = True
    End Sub

    ' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Non modificare questo codice. Inserire il codice di pulitura in Dispose(ByVal disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
