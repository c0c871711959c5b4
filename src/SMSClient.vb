' Watches incoming SMS messages through the Windows Mobile MessageInterceptor and re-raises those
' from one contact's number as the SMSReceived event. The caller sets Contact and then calls
' Start, which builds the interceptor with a sender-address condition and hooks MessageReceived.
' Each message is unpacked into an SMSReceivedArgs with its body and sender address. Stop unhooks
' and disposes the interceptor, Dispose calls Stop, and blnCapturingSMS keeps repeated Start or
' Stop calls from acting twice.
Imports CalneLio

Public Class SMSClient

  Implements IDisposable


  ''' <summary>
  ''' Event data set once in the constructor and exposed read-only.
  ''' </summary>
  Class SMSReceivedArgs
    Inherits EventArgs

    Sub New(ByVal Message As String, ByVal PhoneNumber As String)
      sMessage = Message
      sPhoneNumber = PhoneNumber
    End Sub

    Public ReadOnly Property Message() As String
      Get
        Return sMessage
      End Get
    End Property
    Private sMessage As String

    Public ReadOnly Property PhoneNumber() As String
      Get
        Return sPhoneNumber
      End Get
    End Property
    Private sPhoneNumber As String

  End Class

  Public Delegate Sub SMSReceivedHandler(ByVal sender As Object, ByVal e As SMSReceivedArgs)
  Public Event SMSReceived As SMSReceivedHandler

  Private blnCapturingSMS As Boolean = False
  Private oInterceptor As Microsoft.WindowsMobile.PocketOutlook.MessageInterception.MessageInterceptor
  Private oContact As Contact = Nothing
  Private Const ENABLE_APP_LAUNCHER As Boolean = False

  Sub New()
  End Sub

  ''' <summary>
  ''' Contact must be set first, since its PhoneNumber becomes the condition's comparison value.
  ''' </summary>
  Sub Start()
    If Not blnCapturingSMS Then
      ' Notify leaves the message in the normal inbox while still raising MessageReceived.
      Me.oInterceptor = New Microsoft.WindowsMobile.PocketOutlook.MessageInterception.MessageInterceptor(Microsoft.WindowsMobile.PocketOutlook.MessageInterception.InterceptionAction.Notify)
      If Me.oInterceptor.MessageCondition Is Nothing Then
        Me.oInterceptor.MessageCondition = New Microsoft.WindowsMobile.PocketOutlook.MessageInterception.MessageCondition
      End If
      CType(Me.oInterceptor.MessageCondition, Microsoft.WindowsMobile.PocketOutlook.MessageInterception.MessagingCondition).CaseSensitive = False
      ' NumericEndsWith compares only the trailing digits of the sender address, so a number
      ' received with an international prefix still matches the contact's local form.
      CType(Me.oInterceptor.MessageCondition, Microsoft.WindowsMobile.PocketOutlook.MessageInterception.MessagingCondition).ComparisonType = Microsoft.WindowsMobile.PocketOutlook.MessageInterception.MessagePropertyComparisonType.NumericEndsWith
      Me.oInterceptor.MessageCondition.Property = Microsoft.WindowsMobile.PocketOutlook.MessageInterception.MessageProperty.SenderAddress
      CType(Me.oInterceptor.MessageCondition, Microsoft.WindowsMobile.PocketOutlook.MessageInterception.MessagingCondition).ComparisonValue = Me.oContact.PhoneNumber

      AddHandler Me.oInterceptor.MessageReceived, AddressOf oInterceptor_MessageReceived

      blnCapturingSMS = True
    End If
  End Sub

  Private Sub oInterceptor_MessageReceived(ByVal sender As Object, ByVal e As Microsoft.WindowsMobile.PocketOutlook.MessageInterception.MessageInterceptorEventArgs)
    Dim oSMS As Microsoft.WindowsMobile.PocketOutlook.SmsMessage

    oSMS = CType(e.Message, Microsoft.WindowsMobile.PocketOutlook.SmsMessage)
    ' The body and the sender address become the event's Message and PhoneNumber.
    OnSMSReceived(New SMSReceivedArgs(oSMS.Body, oSMS.From.Address))
  End Sub

  ''' <summary>
  ''' A subclass can override this to act before, or instead of, raising SMSReceived.
  ''' </summary>
  Protected Overridable Sub OnSMSReceived(ByVal e As SMSReceivedArgs)
    RaiseEvent SMSReceived(Me, e)
  End Sub

  Property Contact() As Contact
    Get
      Return Me.oContact
    End Get
    Set(ByVal value As Contact)
      Me.oContact = value
    End Set
  End Property

  Sub [Stop]()
    If Me.blnCapturingSMS Then
      ' The flag is cleared first, so a repeated Stop returns at once.
      Me.blnCapturingSMS = False
      RemoveHandler Me.oInterceptor.MessageReceived, AddressOf oInterceptor_MessageReceived
      Me.oInterceptor.Dispose()
      Me.oInterceptor = Nothing
    End If
  End Sub

#Region " IDisposable Support "
  Protected disposedValue As Boolean = False        ' Per rilevare chiamate ridondanti
  ''' <summary>
  ''' Only managed cleanup exists here: Stop runs when disposing is True, and disposedValue is set
  ''' in every case so later calls do nothing.
  ''' </summary>
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposedValue Then
      If disposing Then
        Me.Stop()
      End If
    End If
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
