' A message dialog that closes itself after a set number of milliseconds, or when the OK menu item
' is clicked. Load creates the timer, hooks its Elapsed handler and sets the loaded flag. Setting
' TimeOut before Load only stores the value for Load to use; setting it afterwards restarts or
' stops the same timer. Closing clears the flag, stops the timer and unhooks the handler.
Imports System.ComponentModel

Public Class frmMessageBox

#Region "Private Member Variables"
    Private nTimeOut As Integer     ' Timeout in millisecondi
    ''' <summary>
    ''' Tells the TimeOut setter whether to drive the timer now, and tells the Elapsed handler
    ''' whether closing is still wanted.
    ''' </summary>
    Private blnFormLoaded As Boolean = False
    Private oTimer As AdTimer
#End Region


#Region "Public Properties"
    Public Property Title() As String
        Get
            Return Me.Text
        End Get
        Set(ByVal value As String)
            Me.Text = value
        End Set
    End Property

    Public Property Message() As String
        Get
            Return Me.lblMessage.Text
        End Get
        Set(ByVal value As String)
            Me.lblMessage.Text = value
        End Set
    End Property

    ' Timeout in millisecondi
    Public Property TimeOut() As Integer
        Get
            Return Me.nTimeOut
        End Get
        Set(ByVal value As Integer)
            Me.nTimeOut = value
            If blnFormLoaded Then
                If oTimer Is Nothing Then
                    oTimer = New AdTimer()
                    AddHandler oTimer.Elapsed, AddressOf oTimer_Elapsed
                End If
                ' Zero or less means no timeout, as at Load.
                If Me.nTimeOut > 0 Then
                    ' For example, TimeOut = 3000 after Load gives the running timer a
                    ' three-second interval and starts it.
                    oTimer.Interval = Me.nTimeOut
                    oTimer.Start()
                Else
                    oTimer.Stop()
                End If
            End If
        End Set
    End Property


#End Region


#Region "Private and Protected Member Methods"

    Private Sub oTimer_Elapsed(ByVal sender As Object, ByVal e As EventArgs)
        ' A tick that arrives after Closing has run is ignored, so Close is not called again on a
        ' closing form.
        If Not blnFormLoaded Then
            Return
        End If
        If Me.InvokeRequired Then
            ' The handler is queued again on the form's own thread, where this check passes and
            ' Close runs. BeginInvoke returns without waiting.
            Me.BeginInvoke(New EventHandler(AddressOf Me.oTimer_Elapsed), New Object() {sender, e})
            Return
        End If

        ' Chiude il form se e' scaduto il timeout
        Me.Close()
    End Sub


    Private Sub frmMessageBox_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        blnFormLoaded = False

        If oTimer IsNot Nothing Then
            If oTimer.Enabled Then
                oTimer.Stop()
            End If

            RemoveHandler oTimer.Elapsed, AddressOf oTimer_Elapsed
        End If
    End Sub

    Private Sub frmMessageBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        oTimer = New AdTimer()
        AddHandler oTimer.Elapsed, AddressOf oTimer_Elapsed
        ' The flag is set only after the timer exists, so a later TimeOut change reuses this
        ' timer.
        blnFormLoaded = True

        If nTimeOut > 0 Then
            oTimer.Interval = nTimeOut
            oTimer.Start()
        End If
    End Sub

    Private Sub mnuMenuOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuOK.Click
        Me.Close()
    End Sub

#End Region

End Class
