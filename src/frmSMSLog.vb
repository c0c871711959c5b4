' Browses a stored SMS log one message at a time, showing sender, date and text, and lets the user
' step or jump by day, delete ranges of messages, export, and play back the messages that carry a
' position. The field oCurrentSMS is the shared cursor: every navigation, deletion and playback
' step moves it and then calls SetMenu, which refills the fields and enables controls from that
' cursor and the playback flag. Holding Previous or Next repeats the step on tmrRepeat with a
' shrinking interval, while playback advances on tmrSimulatore and sends each position to
' Main.oVirtualPort. Both timer handlers repost themselves to the UI thread with BeginInvoke when
' needed. Most user actions call StopSimulatore first, and stopping returns the cursor to the SMS
' where playback began.
Imports System.ComponentModel

Public Class frmSMSLog

  ''' <summary>
  ''' Cursor on the SMS being shown; Nothing when the log is empty, in which case SetMenu blanks the
  ''' fields and disables the controls.
  ''' </summary>
  Private oCurrentSMS As SMSLog

#Region " Tools menu handling "

  Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExit.Click
    ' Chiusura della form
    Me.Close()
    ' Visualizza la form chiamante
    If (Me.Owner IsNot Nothing) Then
      Me.Owner.Show()
    End If
  End Sub

  ''' <summary>
  ''' The buttons are Panels drawn entirely by btn_Paint, so a change of Enabled does not alter
  ''' their look by itself; Refresh repaints at once to switch between the coloured and the grey
  ''' drawing.
  ''' </summary>
  Private Sub btn_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
      Handles btnPrevious.EnabledChanged, btnNext.EnabledChanged, _
              btnStop.EnabledChanged, btnPlay.EnabledChanged, btnShowPosition.EnabledChanged
    DirectCast(sender, Panel).Refresh()
  End Sub

  Private Sub btn_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) _
      Handles btnPrevious.Paint, btnNext.Paint, btnPlay.Paint, _
              btnShowPosition.Paint, btnStop.Paint
    Dim g As Graphics = e.Graphics
    ' Scales pixel sizes to the display: 1.0 at 96 dpi and 2.0 at 192 dpi, so the 10-pixel margin
    ' below becomes 20 pixels.
    Dim fAreaRatio As Double = g.DpiX / 96
    Dim oBtn As Panel
    Dim oRect As Rectangle
    Dim oBrush As SolidBrush
    Dim oBrush2 As Brush
    Dim oPen As Pen
    Dim oFormat As StringFormat
    Dim nSide As Integer
    Dim nWidth As Integer
    Dim aPt() As Point

    oBtn = DirectCast(sender, Panel)
    oRect = oBtn.ClientRectangle

    oFormat = New StringFormat
    If (oBtn.Enabled = True) Then
      oBrush = New SolidBrush(SystemColors.ControlText)
    Else
      oBrush = New SolidBrush(SystemColors.GrayText)
    End If
    oFormat.Alignment = StringAlignment.Center
    oFormat.LineAlignment = StringAlignment.Center

    If (oBtn Is btnPrevious) Then
      ' The arrow glyphs use btnGoToPreviousDay's font so the drawn panels match that real button.
      g.DrawString("<<", btnGoToPreviousDay.Font, oBrush, oRect, oFormat)
    ElseIf (oBtn Is btnNext) Then
      g.DrawString(">>", btnGoToPreviousDay.Font, oBrush, oRect, oFormat)
    ElseIf (oBtn Is btnPlay) Then
      ' Icon side is the shorter client side less a scaled margin; a 40x30 panel at 96 dpi gives
      ' 30 - 10 = 20.
      nSide = Math.Min(oRect.Width, oRect.Height) - Convert.ToInt32(10 * fAreaRatio)
      ReDim aPt(0 To 2)
      ' Triangle points right: top-left, bottom-left and right-middle of the centred square; for a
      ' 40x30 panel at the origin with side 20 the points are (10,5), (10,25) and (30,15).
      aPt(0) = New Point(oRect.Left + (oRect.Width - nSide) \ 2, oRect.Top + (oRect.Height - nSide) \ 2)
      aPt(1) = New Point(oRect.Left + (oRect.Width - nSide) \ 2, oRect.Top + (oRect.Height + nSide) \ 2)
      aPt(2) = New Point(oRect.Left + (oRect.Width + nSide) \ 2, oRect.Top + oRect.Height \ 2)
      oPen = New Pen(oBrush.Color, Convert.ToSingle(2 * fAreaRatio))
      If (oBtn.Enabled = True) Then
        oBrush2 = New SolidBrush(Color.Lime)
      Else
        oBrush2 = New SolidBrush(SystemColors.GrayText)
      End If
      ' Fill comes before the outline so the outline stays visible on top of it.
      g.FillPolygon(oBrush2, aPt)
      g.DrawPolygon(oPen, aPt)
      oPen.Dispose()
      oBrush2.Dispose()

    ElseIf (oBtn Is btnShowPosition) Then
      If (oBtn.Enabled = True) Then
        oPen = New Pen(Color.Green, Convert.ToSingle(fAreaRatio))
      Else
        oPen = New Pen(SystemColors.GrayText, Convert.ToSingle(fAreaRatio))
      End If
      ' nWidth is both the gap between the two circles and the inset of the crosshair lines from
      ' the panel edges; it is 3 pixels at 96 dpi.
      nWidth = Convert.ToInt32(3 * fAreaRatio)
      nSide = Math.Min(oRect.Width, oRect.Height) - Convert.ToInt32(10 * fAreaRatio)
      g.DrawEllipse(oPen, New Rectangle(oRect.Left + (oRect.Width - nSide) \ 2, oRect.Top + (oRect.Height - nSide) \ 2, nSide, nSide))
      ' Inner circle shrinks by nWidth on every side, so its diameter is nSide - 2 * nWidth.
      g.DrawEllipse(oPen, New Rectangle(oRect.Left + (oRect.Width - nSide) \ 2 + nWidth, oRect.Top + (oRect.Height - nSide) \ 2 + nWidth, nSide - nWidth * 2, nSide - nWidth * 2))
      g.DrawLine(oPen, oRect.Left + oRect.Width \ 2, oRect.Top + nWidth, oRect.Left + oRect.Width \ 2, oRect.Bottom - nWidth)
      g.DrawLine(oPen, oRect.Left + nWidth, oRect.Top + oRect.Height \ 2, oRect.Right - nWidth, oRect.Top + oRect.Height \ 2)
      oPen.Dispose()

    ElseIf (oBtn Is btnStop) Then
      If (oBtn.Enabled = True) Then
        oBrush2 = New SolidBrush(Color.Red)
      Else
        oBrush2 = New SolidBrush(SystemColors.GrayText)
      End If
      nSide = Math.Min(oRect.Width, oRect.Height) - Convert.ToInt32(10 * fAreaRatio)
      g.FillRectangle(oBrush2, oRect.Left + (oRect.Width - nSide) \ 2, oRect.Top + (oRect.Height - nSide) \ 2, nSide, nSide)
      oBrush2.Dispose()
    End If

    oBrush.Dispose()

    ' Frame drawn for every button: the rectangle is offset by half the pen width and shrunk by
    ' the full width so the stroke stays inside the client area; at 96 dpi that is offset 0 and
    ' size Width-1 by Height-1.
    oPen = New Pen(Color.Black, Convert.ToSingle(fAreaRatio))
    g.DrawRectangle(oPen, New Rectangle(Convert.ToInt32(Math.Floor(oPen.Width / 2)), Convert.ToInt32(Math.Floor(oPen.Width / 2)), _
                    oRect.Width - Convert.ToInt32(oPen.Width), _
                    oRect.Height - Convert.ToInt32(oPen.Width)))
    oPen.Dispose()

    ' The Graphics belongs to the paint event, so only the local reference is cleared and it is
    ' not disposed here.
    g = Nothing
  End Sub

  Private Sub btn_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles btnPrevious.MouseDown, btnNext.MouseDown
    ' True means step towards older messages (Previous), False towards newer ones.
    Me.blnRepeatUp = (DirectCast(sender, Panel) Is btnPrevious)
    ' Se è in corso una simulazione viene interrotta
    StopSimulatore()
    ' One step is taken at once on press; if the cursor cannot move, no repeat timer is started.
    If (Repeat() = False) Then Exit Sub

    ' Created on first use and kept for later presses, so the handler is attached only once.
    If (Me.tmrRepeat Is Nothing) Then
      Me.tmrRepeat = New AdTimer
      AddHandler Me.tmrRepeat.Elapsed, AddressOf tmrRepeat_Elapsed
    End If
    Me.nRepeatStep = 0
    Me.tmrRepeat.Interval = 500
    Me.tmrRepeat.Start()
  End Sub

  ''' <summary>
  ''' Moves the cursor one SMS in the direction given by blnRepeatUp and returns True only if it
  ''' moved. SetMenu runs in either case, so at the end of the log the pressed button becomes
  ''' disabled.
  ''' </summary>
  Private Function Repeat() As Boolean
    Dim blnChanged As Boolean = False

    If (Me.blnRepeatUp = True) Then
      If (oCurrentSMS.HasPrevious = True) Then
        Dim oTempSMS As SMSLog

        oTempSMS = oCurrentSMS.Previous
        If (oTempSMS IsNot Nothing) Then
          oCurrentSMS = oTempSMS
          blnChanged = True
        End If
      End If
    Else
      If (oCurrentSMS.HasNext = True) Then
        Dim oNext As SMSLog
        oNext = oCurrentSMS.Next
        If (oNext IsNot Nothing) Then
          Me.oCurrentSMS = oNext
          blnChanged = True
        End If
      End If
    End If

    SetMenu()
    Return blnChanged
  End Function

  ''' <summary>
  ''' Acceleration trace: MouseDown sets nRepeatStep to 0 and the interval to 500 ms; the first
  ''' successful tick leaves 500 ms, ticks two to five use 250 ms and from the sixth onward 100 ms.
  ''' The timer is stopped before each step and restarted only after a successful one, so ticks
  ''' never overlap and repetition ends at either end of the log. An exception in the step is
  ''' swallowed and leaves the timer stopped.
  ''' </summary>
  Private Sub tmrRepeat_Elapsed(ByVal sender As Object, ByVal e As EventArgs)
    If Not Me.blnFormLoaded Then Exit Sub

    Try
      If (Me.InvokeRequired = True) Then
        ' Off the UI thread the handler reposts itself, and the reposted call runs the step on the
        ' form's thread.
        Me.BeginInvoke(New System.EventHandler(AddressOf tmrRepeat_Elapsed), New Object() {sender, e})
      Else
        Me.tmrRepeat.Stop()
        If (Repeat() = True) Then
          Me.nRepeatStep += 1
          If (Me.nRepeatStep > 5) Then
            Me.tmrRepeat.Interval = 100
          ElseIf (Me.nRepeatStep > 1) Then
            Me.tmrRepeat.Interval = 250
          End If
          Me.tmrRepeat.Start()
        End If
      End If
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Releasing either button stops repetition; the timer is kept for the next press.
  ''' </summary>
  Private Sub btn_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles btnPrevious.MouseUp, btnNext.MouseUp
    If (Me.tmrRepeat IsNot Nothing) Then
      Me.tmrRepeat.Stop()
    End If
  End Sub

  ''' <summary>
  ''' Single place that turns the cursor and the playback flag into control state. While playback
  ''' runs, every command except Stop is disabled. Stepping back and deleting older messages need a
  ''' previous SMS, and Play and Show position need a position.
  ''' </summary>
  Private Sub SetMenu()
    If (Me.oCurrentSMS Is Nothing) Then
      Me.txtSender.Text = String.Empty
      Me.txtDateTime.Text = String.Empty
      Me.txtMessage.Text = String.Empty
      Me.mnuMenuDeleteOldSMS.Enabled = False
      Me.mnuMenuDeleteNewSMS.Enabled = False
      Me.mnuMenuDeleteSMSSameDay.Enabled = False
      Me.mnuMenuDeleteAllSMS.Enabled = False
      Me.mnuMenuDeleteSelectedSMS.Enabled = False
      Me.mnuMenuGoogle.Enabled = False
      Me.btnPrevious.Enabled = False
      Me.btnNext.Enabled = False
      Me.btnShowPosition.Enabled = False
      Me.btnStop.Enabled = False
      Me.btnPlay.Enabled = False
    Else
      Dim strMessage As String

      Me.txtSender.Text = Me.oCurrentSMS.Sender
      ' Both parts use the current culture's short date and long time formats.
      Me.txtDateTime.Text = Me.oCurrentSMS.DataOra.ToShortDateString & " " & Me.oCurrentSMS.DataOra.ToLongTimeString

      strMessage = Me.oCurrentSMS.Message
      ' Line breaks are unified to CRLF for the multiline TextBox.
      strMessage = Utility.UnifyCrLf(strMessage)
      Me.txtMessage.Text = strMessage

      Me.mnuMenuDeleteOldSMS.Enabled = (Me.oCurrentSMS.HasPrevious = True) AndAlso (Me.blnSimulazioneInCorso = False)
      Me.mnuMenuDeleteNewSMS.Enabled = Not Me.blnSimulazioneInCorso
      Me.mnuMenuDeleteSMSSameDay.Enabled = Not Me.blnSimulazioneInCorso
      Me.mnuMenuDeleteAllSMS.Enabled = Not Me.blnSimulazioneInCorso
      Me.mnuMenuGoogle.Enabled = Not Me.blnSimulazioneInCorso

      Me.mnuMenuDeleteSelectedSMS.Enabled = Not Me.blnSimulazioneInCorso
      Me.btnPrevious.Enabled = (Me.oCurrentSMS.HasPrevious = True) AndAlso (Me.blnSimulazioneInCorso = False)
      Me.btnNext.Enabled = (Me.oCurrentSMS.HasNext = True) AndAlso (Me.blnSimulazioneInCorso = False)
      Me.btnGoToPreviousDay.Enabled = (Me.oCurrentSMS.HasPrevious = True) AndAlso (Me.blnSimulazioneInCorso = False)
      Me.btnGoToNextDay.Enabled = (Me.oCurrentSMS.HasNext = True) AndAlso (Me.blnSimulazioneInCorso = False)
      Me.btnShowPosition.Enabled = (Me.oCurrentSMS.HasPosition = True) AndAlso (Me.blnSimulazioneInCorso = False)
      Me.btnPlay.Enabled = (Me.oCurrentSMS.HasPosition = True) AndAlso (Me.blnSimulazioneInCorso = False)
      Me.btnStop.Enabled = Me.blnSimulazioneInCorso
    End If
    Me.mnuMenuVelocitàSimulatore_2.Enabled = Me.blnSimulazioneInCorso = False
    ' Each speed entry is checked only on an exact millisecond match, so a stored value other than
    ' 2000, 5000 or 10000 leaves none checked.
    Me.mnuMenuVelocitàSimulatore_2.Checked = (Me.nVelocitaSimulatore = 2000)
    Me.mnuMenuVelocitàSimulatore_5.Enabled = Me.blnSimulazioneInCorso = False
    Me.mnuMenuVelocitàSimulatore_5.Checked = (Me.nVelocitaSimulatore = 5000)
    Me.mnuMenuVelocitàSimulatore_10.Enabled = Me.blnSimulazioneInCorso = False
    Me.mnuMenuVelocitàSimulatore_10.Checked = (Me.nVelocitaSimulatore = 10000)

  End Sub

#End Region

  Private Sub frmSMSLog_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
    ' Cleared first so that queued repeat ticks exit, then playback and the repeat timer are
    ' stopped.
    Me.blnFormLoaded = False
    StopSimulatore()
    If (Me.tmrRepeat IsNot Nothing) Then Me.tmrRepeat.Dispose()
  End Sub

  ''' <summary>
  ''' The three speed captions share text id 130 and differ only in their numeric prefix, which must
  ''' stay in step with the millisecond values set by the speed click handlers.
  ''' </summary>
  Private Sub SetLanguage()
    Me.Text = Language.LRS(104, "Storico SMS ricevuti")
    Me.lblSender.Text = Language.LRS(113, "Messaggio inviato da")
    Me.lblDateTime.Text = Language.LRS(21, "Data e ora")
    Me.mnuExit.Text = Language.LRS(61, "Esci")
    Me.mnuMenu.Text = Language.LRS(62, "Menu")
    Me.mnuMenuDeleteAllSMS.Text = Language.LRS(114, "Elimina tutti gli SMS")
    Me.mnuMenuDeleteOldSMS.Text = Language.LRS(115, "Elimina gli SMS più vecchi di questo")
    Me.mnuMenuDeleteNewSMS.Text = Language.LRS(140, "Elimina gli SMS da questo in poi")
    Me.mnuMenuDeleteSelectedSMS.Text = Language.LRS(116, "Elimina l'SMS visualizzato")
    Me.mnuMenuDeleteSMSSameDay.Text = Language.LRS(117, "Elimina gli SMS di questa data")
    Me.mnuMenuGotoEnd.Text = Language.LRS(118, "Vai all'ultimo SMS di posizione")
    Me.mnuMenuGotoStart.Text = Language.LRS(112, "Vai al primo SMS di posizione")
    Me.mnuMenuGoogle.Text = Language.LRS(120, "Esporta dati")
    Me.mnuMenuVelocitàSimulatore.Text = Language.LRS(160, "Velocità player")
    Me.mnuMenuVelocitàSimulatore_2.Text = "2 " + Language.LRS(130, "secondi")
    Me.mnuMenuVelocitàSimulatore_5.Text = "5 " + Language.LRS(130, "secondi")
    Me.mnuMenuVelocitàSimulatore_10.Text = "10 " + Language.LRS(130, "secondi")
  End Sub


  ''' <summary>
  ''' blnFormLoaded is set last so repeat ticks do nothing until the cursor and controls are ready.
  ''' </summary>
  Private Sub frmSMSLog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Traduzione della maschera nella lingua corrente
    Me.SetLanguage()
    ' Recupera l'ultimo SMS
    Me.oCurrentSMS = SMSLog.LastSMS
    ' Playback interval in milliseconds, read from the registry with 2000 when the value is
    ' absent; a non-numeric stored value makes Convert.ToInt32 throw.
    Me.nVelocitaSimulatore = Convert.ToInt32(Main.AppRegistryKey.GetValue("VelocitaSimulatore", 2000))
    ' Invia i dati al player virtuale
    If (Me.oCurrentSMS IsNot Nothing) AndAlso (Me.oCurrentSMS.HasPosition = True) Then
      Main.oVirtualPort.SendPosition(Me.oCurrentSMS.Position)
    End If
    ' Imposta i menu
    Me.SetMenu()
    Me.blnFormLoaded = True
  End Sub

#Region " Simulatore "

  ''' <summary>
  ''' True while playback runs. StartSimulatore and StopSimulatore act only on the matching state,
  ''' so calling either one twice has no further effect.
  ''' </summary>
  Private blnSimulazioneInCorso As Boolean = False

  Private tmrSimulatore As AdTimer
  ''' <summary>
  ''' First positioned SMS of the current playback; StopSimulatore puts the cursor back on it.
  ''' </summary>
  Private oFirstSMSSimulazione As SMSLog
  ''' <summary>
  ''' Playback interval in milliseconds, one of 2000, 5000 or 10000 when set from the menu.
  ''' </summary>
  Private nVelocitaSimulatore As Integer

  ''' <summary>
  ''' The flag is cleared first so a tick already queued exits at its own flag check. The timer is
  ''' detached, disposed and set to Nothing, so the next start builds a new one with the current
  ''' speed. Show undoes the minimize done by StartSimulatore.
  ''' </summary>
  Private Sub StopSimulatore()
    If (Me.blnSimulazioneInCorso = True) Then
      Me.blnSimulazioneInCorso = False
      If (Me.tmrSimulatore IsNot Nothing) Then
        RemoveHandler Me.tmrSimulatore.Elapsed, AddressOf tmrSimulatore_Elapsed
        If (Me.tmrSimulatore.Enabled = True) Then
          Me.tmrSimulatore.Stop()
        End If
        Me.tmrSimulatore.Dispose()
        Me.tmrSimulatore = Nothing
      End If
      If (Me.oFirstSMSSimulazione IsNot Nothing) Then
        Me.oCurrentSMS = Me.oFirstSMSSimulazione
      End If

      Me.Show()
      Me.SetMenu()
    End If
  End Sub

  Private Sub StartSimulatore()
    If (Me.blnSimulazioneInCorso = False) Then
      If (Me.tmrSimulatore Is Nothing) Then
        Me.tmrSimulatore = New AdTimer(Me.nVelocitaSimulatore)
        AddHandler Me.tmrSimulatore.Elapsed, AddressOf tmrSimulatore_Elapsed
      End If

      ' The flag is set before the first step because Simulatore's end-of-log path calls
      ' StopSimulatore, which acts only while the flag is set.
      Me.blnSimulazioneInCorso = True
      Simulatore(True)
      If (Me.tmrSimulatore.Enabled = False) Then
        Me.tmrSimulatore.Start()
      End If

      Me.SetMenu()
      Utility.MinimizeForm(Me)
    End If
  End Sub

  Private Sub tmrSimulatore_Elapsed(ByVal sender As Object, ByVal e As EventArgs)

    ' Stopped at once so ticks never overlap. The flag is checked again because playback may have
    ' stopped since the tick was queued; the timer is then already gone.
    If Me.tmrSimulatore IsNot Nothing AndAlso Me.tmrSimulatore.Enabled Then
      Me.tmrSimulatore.Stop()
    End If
    If (Me.blnSimulazioneInCorso = False) Then
      Exit Sub
    End If
    ' A reposted call finds the timer already stopped and the flag checked again, then performs
    ' one step on the UI thread.
    If (Me.InvokeRequired = True) Then
      Me.BeginInvoke(New System.EventHandler(AddressOf Me.tmrSimulatore_Elapsed), New Object() {sender, e})
    Else
      Me.Simulatore(False)
      ' When the step reached the end of the log, StopSimulatore has already disposed the timer
      ' and set it to Nothing, and this check keeps it from being restarted.
      If (Me.blnSimulazioneInCorso = True) Then
        Me.tmrSimulatore.Start()
      End If
    End If
  End Sub

  ''' <summary>
  ''' With First the current SMS is itself a candidate; otherwise the cursor first advances one
  ''' message. It then skips messages without a position. Example: for A (no position), B
  ''' (position), C (no position) with the cursor on A, the first call sends B. The next tick skips
  ''' C, reaches Nothing, sets LastSMS and stops, and StopSimulatore then restores B as the cursor.
  ''' </summary>
  Private Sub Simulatore(ByVal First As Boolean)

    If (Not First) AndAlso (Me.oCurrentSMS IsNot Nothing) Then
      Me.oCurrentSMS = Me.oCurrentSMS.Next
    End If

    While (Me.oCurrentSMS IsNot Nothing) AndAlso (Me.oCurrentSMS.HasPosition = False)
      Me.oCurrentSMS = Me.oCurrentSMS.Next
    End While

    If (Me.oCurrentSMS Is Nothing) Then
      Me.oCurrentSMS = SMSLog.LastSMS
      StopSimulatore()
    Else
      If (First = True) Then
        ' Remembered only on the first step, so stopping returns to where playback began and not
        ' to the last SMS played.
        Me.oFirstSMSSimulazione = Me.oCurrentSMS
      End If
      Main.oVirtualPort.SendPosition(Me.oCurrentSMS.Position)
      Me.SetMenu()
    End If
  End Sub

#End Region

#Region " Delete SMS "

  Private Sub mnuMenuDeleteOldSMS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMenuDeleteOldSMS.Click
    Dim oSMSLog As SMSLog

    ' Button2 makes No the default answer, so pressing Enter cancels the deletion.
    If (MessageBox.Show(Language.LRS(44, "Si conferma di voler eliminare tutti gli SMS%Cprecedenti a quello selezionato ?%CL'operazione è irreversibile."), Config.AppName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No) Then
      Exit Sub
    End If

    ' Se è in corso una simulazione viene interrotta
    StopSimulatore()

    ' Previous is read again after every Delete, so the loop ends only when no older SMS is linked
    ' to the current one any more.
    While (True)
      oSMSLog = Me.oCurrentSMS.Previous
      If (oSMSLog Is Nothing) Then Exit While
      oSMSLog.Delete()
    End While

    Me.SetMenu()
  End Sub

  Private Sub mnuMenuDeleteNewSMS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuDeleteNewSMS.Click
    Dim oSMSLog As SMSLog
    Dim oPrevious As SMSLog

    If (MessageBox.Show(Language.LRS(141, "Si conferma di voler eliminare questo SMS e%Ctutti quelli successivi ?%CL'operazione è irreversibile."), Config.AppName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No) Then
      Exit Sub
    End If

    ' Se è in corso una simulazione viene interrotta
    StopSimulatore()

    ' Newer messages go first, then the current one; its Previous is read before it is deleted and
    ' becomes the new cursor, or Nothing if none is left.
    While (True)
      oSMSLog = Me.oCurrentSMS.Next
      If (oSMSLog Is Nothing) Then Exit While
      oSMSLog.Delete()
    End While
    oPrevious = Me.oCurrentSMS.Previous
    Me.oCurrentSMS.Delete()
    Me.oCurrentSMS = oPrevious
    Me.SetMenu()
  End Sub

#End Region

#Region " Navigazione "

  Private Sub btnGoToPreviousDay_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGoToPreviousDay.Click
    StopSimulatore()
    Me.GoToPreviousDay()
    Me.SetMenu()
  End Sub

  Private Sub btnGoToNextDay_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGoToNextDay.Click
    StopSimulatore()
    Me.GoToNextDay()
    Me.SetMenu()
  End Sub

  Private Sub btnShowPosition_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnShowPosition.Click
    ' Se è in corso una simulazione viene interrotta
    StopSimulatore()
    ' Visualizza la posizione corrente
    If (Me.oCurrentSMS IsNot Nothing) AndAlso (Me.oCurrentSMS.HasPosition = True) Then
      Main.oVirtualPort.SendPosition(Me.oCurrentSMS.Position)
      Utility.MinimizeForm(Me)
    End If
  End Sub

  Private Sub btnPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlay.Click
    StartSimulatore()
  End Sub

  Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
    StopSimulatore()
  End Sub

  ''' <summary>
  ''' Works in two passes. With days A(1) B(1) C(2) D(2) E(3) and the cursor on E, the first pass
  ''' stops at D, the newest SMS of the earlier day. The second pass walks back to C, the oldest SMS
  ''' of that day. From D the result is A. On the oldest day the cursor ends on that day's oldest
  ''' SMS.
  ''' </summary>
  Private Sub GoToPreviousDay()
    Dim dtLast As DateTime
    Dim oCur As SMSLog
    Dim oTemp As SMSLog
    Dim dtPrev As DateTime

    If (Me.oCurrentSMS Is Nothing) Then Exit Sub

    ' Giorno dell'SMS visualizzato
    dtLast = Me.oCurrentSMS.DataOra.Date

    ' Ricerca dell'SMS precedente a quello visualizzato avente data diversa 
    ' da quella dell'SMS corrente
    oCur = Me.oCurrentSMS
    ' Vengono saltati gli SMS esistenti nello stesso giorno
    While (oCur.HasPrevious = True)
      oTemp = oCur.Previous
      If (oTemp Is Nothing) Then Exit While
      oCur = oTemp
      ' Oppure viene trovato un SMS con data diversa
      If (oCur.DataOra.Date.Equals(dtLast) = False) Then
        Exit While
      End If
    End While

    ' Giorno dell'SMS più recente trovato 
    dtPrev = oCur.DataOra.Date

    ' Ricerca dell'SMS più vecchio nello stesso giorno dell'SMS trovato al
    ' termine della ricerca precedente
    ' Ricerca a partire dal più recente
    While (oCur.HasPrevious = True)
      oTemp = oCur.Previous
      ' Fine lista
      If (oTemp Is Nothing) Then Exit While
      ' Fine giorno
      If (oTemp.DataOra.Date.Equals(dtPrev) = False) Then Exit While
      oCur = oTemp
    End While

    Me.oCurrentSMS = oCur
    Me.SetMenu()
  End Sub

  ''' <summary>
  ''' A single forward pass that stops on the first SMS whose date differs, which is the oldest SMS
  ''' of the next day; with A(1) B(1) C(2) and the cursor on A the result is C. With no later day
  ''' the cursor ends on the newest SMS.
  ''' </summary>
  Private Sub GoToNextDay()
    Dim dtLast As DateTime
    Dim oCur As SMSLog
    Dim oTemp As SMSLog

    If (Me.oCurrentSMS Is Nothing) Then Exit Sub

    ' Giorno dell'SMS visualizzato
    dtLast = Me.oCurrentSMS.DataOra.Date

    ' Ricerca dell'SMS successivo a quello visualizzato avente data diversa 
    ' da quella dell'SMS corrente
    oCur = Me.oCurrentSMS
    ' Vengono saltati gli SMS esistenti nello stesso giorno
    While (oCur.HasNext = True)
      oTemp = oCur.Next
      If (oTemp Is Nothing) Then Exit While
      oCur = oTemp
      ' Oppure viene trovato un SMS con data diversa
      If (oCur.DataOra.Date.Equals(dtLast) = False) Then
        Exit While
      End If
    End While

    Me.oCurrentSMS = oCur
    Me.SetMenu()
  End Sub

  ''' <summary>
  ''' Jumps to the oldest SMS; SetMenu handles a Nothing result when the log is empty.
  ''' </summary>
  Private Sub mnuMenuGotoStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuGotoStart.Click
    Me.oCurrentSMS = SMSLog.FirstSMS
    Me.SetMenu()
  End Sub

  Private Sub mnuMenuGotoEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuGotoEnd.Click
    Me.oCurrentSMS = SMSLog.LastSMS
    Me.SetMenu()
  End Sub

#End Region

#Region " Delete SMS "

  Private Sub mnuMenuDeleteSMSSameDay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuDeleteSMSSameDay.Click
    Dim dtLast As DateTime
    Dim oCur As SMSLog
    Dim oTemp As SMSLog
    Dim oNext As SMSLog

    If (Me.oCurrentSMS Is Nothing) Then Exit Sub
    ' The date of the shown SMS is passed as the text's substitution value; any answer other than
    ' Yes, including closing the dialog, cancels.
    If (MessageBox.Show(Language.LRS(45, "Eliminare tutti i messaggi SMS ricevuti in data %1 ?%CL'operazione è irreversibile.", New String() {Me.oCurrentSMS.DataOra.Date.ToShortDateString}), Config.AppName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes) Then
      Exit Sub
    End If

    dtLast = Me.oCurrentSMS.DataOra.Date

    ' First walk back to the oldest SMS of the same date so that the forward deletion below covers
    ' the whole day.
    oCur = Me.oCurrentSMS
    While (oCur.HasPrevious = True)
      oTemp = oCur.Previous
      If (oTemp Is Nothing) Then Exit While
      If (oTemp.DataOra.Date.Equals(dtLast) = False) Then Exit While
      oCur = oTemp
    End While

    ' Predecessor of the day's first SMS, read before anything is deleted; it becomes the cursor
    ' if no later SMS remains.
    oTemp = oCur.Previous
    While (True)
      ' Next is read before Delete: a deleted SMS has no place left in the log to read it from.
      oNext = oCur.Next
      oCur.Delete()
      If (oNext Is Nothing) Then Exit While
      If (oNext.DataOra.Date.Equals(dtLast) = False) Then Exit While
      oCur = oNext
    End While

    ' After deletion the SMS that follows that date is shown, the one before it if there is none,
    ' and Nothing if the log is now empty.
    oCur = oNext
    If (oCur Is Nothing) Then oCur = oTemp
    Me.oCurrentSMS = oCur
    Me.SetMenu()
  End Sub

  Private Sub mnuMenuDeleteSelectedSMS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuDeleteSelectedSMS.Click
    Dim oNeighbour As SMSLog

    If (Me.oCurrentSMS Is Nothing) Then Exit Sub
    If (MessageBox.Show(Language.LRS(46, "Eliminare il messaggio SMS attualmente visualizzato ?%CL'operazione è irreversibile."), Config.AppName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes) Then
      Exit Sub
    End If

    ' The next (newer) SMS is preferred as the new cursor and the previous one is the fallback;
    ' both are read before Delete.
    oNeighbour = Me.oCurrentSMS.Next
    If (oNeighbour Is Nothing) Then oNeighbour = Me.oCurrentSMS.Previous
    Me.oCurrentSMS.Delete()
    Me.oCurrentSMS = oNeighbour
    Me.SetMenu()
  End Sub

  Private Sub mnuMenuDeleteAllSMS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuDeleteAllSMS.Click
    Dim oCur As SMSLog
    Dim oNext As SMSLog

    If (MessageBox.Show(Language.LRS(47, "Eliminare tutti i messaggi SMS salvati sul dispositivo ?%CL'operazione è irreversibile e può durare parecchi minuti."), Config.AppName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes) Then
      Exit Sub
    End If

    ' Walks from the oldest SMS, reading Next before each Delete; afterwards the cursor is Nothing
    ' and SetMenu disables every command.
    oCur = SMSLog.FirstSMS
    While (oCur IsNot Nothing)
      oNext = oCur.Next
      oCur.Delete()
      oCur = oNext
    End While
    Me.oCurrentSMS = Nothing
    Me.SetMenu()
  End Sub

#End Region

  Private Sub mnuMenuGoogle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuGoogle.Click
    Dim oForm As frmExportSMSLog

    ' The export form is shown modally with this form as owner and disposed as soon as it closes.
    oForm = New frmExportSMSLog
    oForm.Owner = Me
    oForm.Icon = Me.Icon
    oForm.ShowDialog()
    oForm.Dispose()
    oForm = Nothing
  End Sub

  ''' <summary>
  ''' Set at the end of Load and cleared at the start of Closing; repeat ticks that arrive outside
  ''' that span exit at once.
  ''' </summary>
  Private blnFormLoaded As Boolean
  Private tmrRepeat As AdTimer
  Private blnRepeatUp As Boolean
  ''' <summary>
  ''' Number of successful repeat steps since the last press; tmrRepeat_Elapsed uses it to shorten
  ''' the interval.
  ''' </summary>
  Private nRepeatStep As Integer

  ''' <summary>
  ''' The speed is saved to the registry and used when the next playback timer is created; the menu
  ''' entries are disabled while playback runs, so a running timer never changes speed.
  ''' </summary>
  Private Sub mnuMenuVelocitàSimulatore_2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuVelocitàSimulatore_2.Click
    Me.nVelocitaSimulatore = 2000
    Main.AppRegistryKey.SetValue("VelocitaSimulatore", Me.nVelocitaSimulatore)
    Me.SetMenu()
  End Sub
  Private Sub mnuMenuVelocitàSimulatore_5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuVelocitàSimulatore_5.Click
    Me.nVelocitaSimulatore = 5000
    Main.AppRegistryKey.SetValue("VelocitaSimulatore", Me.nVelocitaSimulatore)
    Me.SetMenu()
  End Sub
  Private Sub mnuMenuVelocitàSimulatore_10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuVelocitàSimulatore_10.Click
    Me.nVelocitaSimulatore = 10000
    Main.AppRegistryKey.SetValue("VelocitaSimulatore", Me.nVelocitaSimulatore)
    Me.SetMenu()
  End Sub
End Class
