' Exports the positions stored in SMS log entries to a Google Earth .kmz file, keeping only those
' within a chosen date-time range and detecting stops longer than one of three preset durations.
' Load localizes the captions, sets up the date pickers and preselects the last used stop option.
' OK asks for a file name, walks the log from its first entry to its last while collecting
' in-range positions, then sorts them, computes stops and writes the file. The chosen option is
' saved in Main.CurrentSostaMinTime for the next export.
Option Explicit On 
Option Strict On

Public Class frmExportSMSLog

	Private Sub SetLanguage()
		Me.Text = Language.LRS(120, "Esporta percorso")
		Me.mnuExit.Text = Language.LRS(61, "Esci")
		Me.mnuOK.Text = Language.LRS(82, "OK")

		Me.lblFrom.Text = Language.LRS(123, "Data e ora inizio")
		Me.lblTo.Text = Language.LRS(124, "Data e ora fine")
		Me.lblSostaMinTime.Text = Language.LRS(122, "Rileva esclusivamente soste superiori a")

		' Each option shows one of the first three Main.SostaMinTime durations as text, in the
		' same order as its index.
		Me.optSostaMinTime1.Text = TimeSpanToText(Main.SostaMinTime(0))
		Me.optSostaMinTime2.Text = TimeSpanToText(Main.SostaMinTime(1))
		Me.optSostaMinTime3.Text = TimeSpanToText(Main.SostaMinTime(2))
	End Sub

	Private Sub frmExportSMSLog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim dtfi As System.Globalization.DateTimeFormatInfo

		SetLanguage()

		prgExport.Visible = False

		dtpFrom.Format = DateTimePickerFormat.Custom
		dtpTo.Format = DateTimePickerFormat.Custom

		dtfi = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat
		' Keeps the culture's date order but always shows the time as 24-hour with dots.
		dtpFrom.CustomFormat = dtfi.ShortDatePattern & " " & "HH.mm.ss"
		dtpTo.CustomFormat = dtfi.ShortDatePattern & " " & "HH.mm.ss"

		' The default range runs from midnight today to now.
		dtpFrom.Value = DateTime.Now.Date
		dtpTo.Value = DateTime.Now

		' Preselects the stop length of the last export; any other value checks the first option.
		Select Case Main.CurrentSostaMinTime
			Case 1
				optSostaMinTime2.Checked = True
			Case 2
				optSostaMinTime3.Checked = True
			Case Else
				optSostaMinTime1.Checked = True
		End Select
	End Sub

	''' <summary>
	''' This handler and the next keep From no later than To. Assigning the other picker fires its
	''' handler, but the two values are then equal, so the update does not bounce back.
	''' </summary>
	Private Sub dtFrom_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFrom.ValueChanged
		If dtpTo.Value < dtpFrom.Value Then
			dtpTo.Value = dtpFrom.Value
		End If
	End Sub
	Private Sub dtTo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpTo.ValueChanged
		If dtpFrom.Value > dtpTo.Value Then
			dtpFrom.Value = dtpTo.Value
		End If
	End Sub

	Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExit.Click
		Me.Close()
		If Not Me.Owner Is Nothing Then
			Me.Owner.Show()
		End If
	End Sub

	Private Sub mnuOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOK.Click
		Dim sfd As SaveFileDialog
		Dim tmFrom, tmTo As DateTime
		Dim pcPositions As PositionCollection
		Dim nPosition As Integer

		Dim oSMSLog As SMSLog
		Dim tmData As DateTime

		Dim strFileName As String = Nothing

		sfd = New SaveFileDialog
		With sfd
			.FileName = Config.AppName & ".kmz"
			.Filter = Language.LRS(133, "File Google Earth") & " (*.kmz)|*.kmz|" & Language.LRS(134, "Tutti i files") & "|*.*"

			If (.ShowDialog() <> DialogResult.OK) Then
				.Dispose()
				Exit Sub
			End If

			strFileName = .FileName
			.Dispose()
		End With
		sfd = Nothing

		prgExport.Minimum = 0
		' Math.Min below keeps the bar within range if the walk meets more entries than SMSCount
		' reported.
		prgExport.Maximum = SMSLog.SMSCount()
		prgExport.Value = 0
		prgExport.Visible = True
		Refresh()

		tmFrom = dtpFrom.Value
		tmTo = dtpTo.Value

		pcPositions = New PositionCollection

		nPosition = 0
		oSMSLog = SMSLog.FirstSMS()
		Do While (oSMSLog IsNot Nothing)
			If oSMSLog.HasPosition Then
				' Converted to local time to match the picker values; both ends of the range are
				' inclusive.
				tmData = oSMSLog.Position.DataOra.ToLocalTime
				If (tmData >= tmFrom) AndAlso (tmData <= tmTo) Then
					pcPositions.Add(oSMSLog.Position)
				End If
			End If

			oSMSLog = oSMSLog.Next()
			nPosition += 1
			' True only for multiples of 10, because / gives a Double and \ truncates: 20 gives 2
			' = 2, while 25 gives 2.5 against 2.
			If (nPosition / 10 = (nPosition \ 10)) Then
				prgExport.Value = Math.Min(prgExport.Maximum, nPosition)
				prgExport.Refresh()
			End If
		Loop

		' When nothing falls in the range, no file dialog result is used and no file is written.
		If (pcPositions.Count <= 0) Then
			MessageBox.Show(Language.LRS(132, "Nessuna posizione disponibile nell'intervallo specificato."), Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
			prgExport.Visible = False
			Exit Sub
		End If

		If optSostaMinTime1.Checked Then
			Main.CurrentSostaMinTime = 0
		ElseIf optSostaMinTime2.Checked Then
			Main.CurrentSostaMinTime = 1
		ElseIf optSostaMinTime3.Checked Then
			Main.CurrentSostaMinTime = 2
		Else
			Exit Sub
		End If

		pcPositions.Sort()
		pcPositions.CalcSoste(Main.SostaMinTime(Main.CurrentSostaMinTime))

		' The file name without its extension is passed as the second argument, and the Boolean
		' result picks the message.
		If Google.GeneraFilePercorso(strFileName, IO.Path.GetFileNameWithoutExtension(strFileName), pcPositions, Nothing) Then
			MessageBox.Show(Language.LRS(135, "File correttamente generato"), Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
		Else
			MessageBox.Show(Language.LRS(136, "Impossibile generare il file"), Config.AppName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
		End If

		prgExport.Visible = False
	End Sub

	''' <summary>
	''' Uses only the Hours, Minutes and Seconds components, so whole days are dropped. "e" goes
	''' before the minutes only when there are no seconds. For example, 5 minutes gives "5 minuti",
	''' and a zero span gives "0 secondi".
	''' </summary>
	Private Function TimeSpanToText(ByVal ts As TimeSpan) As String
		Dim strText As String = String.Empty

		If ts.Hours = 1 Then
			strText = strText & Language.LRS(125, "Un'ora") & " "
		ElseIf ts.Hours > 1 Then
			strText = strText & ts.Hours.ToString() & " " & Language.LRS(128, "ore") & " "
		End If

		If ts.Minutes > 0 Then
			If strText.Length > 0 And ts.Seconds = 0 Then
				strText = strText & " " & Language.LRS(131, "e") & " "
			End If
			If ts.Minutes = 1 Then
				strText = strText & Language.LRS(126, "un minuto") & " "
			ElseIf ts.Minutes > 1 Then
				strText = strText & ts.Minutes.ToString() & " " & Language.LRS(129, "minuti") & " "
			End If
		End If

		If ts.Seconds > 0 Then
			If strText.Length > 0 Then
				strText = strText & " " & Language.LRS(131, "e") & " "
			End If
			If ts.Seconds = 1 Then
				strText &= Language.LRS(127, "un secondo")
			ElseIf ts.Seconds > 1 Then
				strText = strText & ts.Seconds.ToString() & " " & Language.LRS(130, "secondi")
			End If
		End If

		If strText.Length = 0 Then
			strText = "0 " & Language.LRS(130, "secondi")
		End If

		Return strText.Trim()
	End Function
End Class
