' Options dialog for settings held in shared members of Main. On load it sets localized captions
' and copies each setting into its control; OK writes the controls back into Main and closes with
' DialogResult OK, while Cancel closes without writing, so edits live only in the controls until
' OK. The data folder box can also be filled from a folder-browsing dialog.
#Region " Imports "
Option Explicit On 
Option Strict On

Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.WindowsCE
Imports Microsoft.WindowsCE.Forms
Imports Microsoft.VisualBasic
Imports Microsoft.WindowsMobile.PocketOutlook


#End Region ' Imports

Public Class frmOptions

    ''' <summary>
    ''' Each caption comes from Language.LRS with a resource number and an Italian fallback text;
    ''' numbers 157 and 158 serve both alarm groups.
    ''' </summary>
    Private Sub SetLanguage()

        Me.Text = Language.LRS(155, "Opzioni")
        Me.mnuOK.Text = Language.LRS(82, "OK")
        Me.mnuCancel.Text = Language.LRS(105, "Annulla")
        Me.lblOverSpeedAlarm.Text = Language.LRS(156, "Considera allarme di velocità come") & ":"
        Me.optOverSpeedAsAlarm.Text = Language.LRS(157, "Allarme")
        Me.optOverSpeedAsPosition.Text = Language.LRS(158, "Posizione")
        Me.lblGeoFenceAlarm.Text = Language.LRS(167, "Considera allarme di geofence come") & ":"
        Me.optGeoFenceAsAlarm.Text = Language.LRS(157, "Allarme")
        Me.optGeoFenceAsPosition.Text = Language.LRS(158, "Posizione")
        Me.chkStartPosition.Text = Language.LRS(186, "Ignora messaggio START")
        Me.lblGMT.Text = Language.LRS(187, "Correggi data/ora (+/- h GMT)")
        Me.chkSaveSMSError.Text = Language.LRS(165, "Salva copia di SMS non gestiti")
        Me.lblDataFolder.Text = Language.LRS(177, "Cartella dati")

    End Sub

    Private Sub frmOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        SetLanguage()

        Me.txtDataFolder.Text = Main.DataFolder

        ' If OverSpeedAlarm matches neither case, neither button is checked, and OK then leaves
        ' the setting unchanged because both branches fail; the geofence group behaves the same
        ' way.
        Select Case Main.OverSpeedAlarm

            Case Main.enumSMSAlarm.AsAlarm
                Me.optOverSpeedAsAlarm.Checked = True

            Case Main.enumSMSAlarm.AsPosition
                Me.optOverSpeedAsPosition.Checked = True

        End Select

        Select Case Main.GeoFenceAlarm

            Case Main.enumSMSAlarm.AsAlarm
                Me.optGeoFenceAsAlarm.Checked = True

            Case Main.enumSMSAlarm.AsPosition
                Me.optGeoFenceAsPosition.Checked = True

        End Select

        ' Checked means START messages are treated as positions; OK maps unchecked back to
        ' AsStart.
        Me.chkStartPosition.Checked = Main.StartPosition = Main.enumSMSStart.AsPosition
        Me.chkStartPosition.Visible = True
        Me.pnlOverSpeedAlarm.Visible = True
        Me.pnlGeoFenceAlarm.Visible = True
        Me.chkSaveSMSError.Visible = True
        Me.chkSaveSMSError.Checked = Main.SaveSMSError
        Me.lblGMT.Visible = True
        Me.nudGMT.Visible = True
        ' NumericUpDown throws if the stored correction lies outside the control's Minimum and
        ' Maximum.
        Me.nudGMT.Value = Main.GMT_Correction

    End Sub

    Private Sub mnuOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOK.Click

        Me.DialogResult = System.Windows.Forms.DialogResult.OK

        If Me.optOverSpeedAsAlarm.Checked Then

            Main.OverSpeedAlarm = Main.enumSMSAlarm.AsAlarm

        ElseIf Me.optOverSpeedAsPosition.Checked Then

            Main.OverSpeedAlarm = Main.enumSMSAlarm.AsPosition

        End If

        If Me.optGeoFenceAsAlarm.Checked Then

            Main.GeoFenceAlarm = Main.enumSMSAlarm.AsAlarm

        ElseIf Me.optGeoFenceAsPosition.Checked Then

            Main.GeoFenceAlarm = Main.enumSMSAlarm.AsPosition

        End If

        If Me.chkStartPosition.Checked Then

            Main.StartPosition = Main.enumSMSStart.AsPosition

        Else

            Main.StartPosition = Main.enumSMSStart.AsStart

        End If

        Main.SaveSMSError = Me.chkSaveSMSError.Checked

        ' CInt rounds a fractional value half to even, so 2.5 gives 2 and 3.5 gives 4.
        Main.GMT_Correction = CInt(nudGMT.Value)

        ' The path is stored as typed, without checking that the folder exists.
        Main.DataFolder = Me.txtDataFolder.Text

        Me.Close()

    End Sub

    Private Sub mnuCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCancel.Click

        ' Nothing in Main is written, so every setting keeps its earlier value.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

        Me.Close()

    End Sub

    ''' <summary>
    ''' The browser opens at the current text, and only OK replaces it; a form shown with ShowDialog
    ''' is not disposed on close, hence the explicit Dispose.
    ''' </summary>
    Private Sub btnDataFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDataFolder.Click

        Dim objFrmBrowseForFolder As New frmBrowseForFolder

        objFrmBrowseForFolder.SelectedPath = Me.txtDataFolder.Text

        If objFrmBrowseForFolder.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Me.txtDataFolder.Text = objFrmBrowseForFolder.SelectedPath
        End If
        objFrmBrowseForFolder.Dispose()
        objFrmBrowseForFolder = Nothing

    End Sub

End Class
