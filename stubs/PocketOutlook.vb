' Stand-in for Microsoft.WindowsMobile.PocketOutlook, the phone's SMS radio on Windows Mobile.
' The radio is a folder: the SMS_FOLDER environment setting, or sms/ under the working folder.
' SmsMessage.Send writes one file per message into outbox/ (first line the recipient, then the
' body). A file dropped into inbox/ (first line the sender's number, then the body) is delivered
' once to every live MessageInterceptor whose condition it meets, then removed.
Imports System.IO

Namespace Global.Microsoft.WindowsMobile.PocketOutlook

    Public Class Recipient
        Private sAddress As String

        Public Sub New(ByVal Address As String)
            sAddress = Address
        End Sub

        Public ReadOnly Property Address() As String
            Get
                Return sAddress
            End Get
        End Property
    End Class

    Public Class SmsMessage
        Private Shared nSent As Integer
        Private sTo As String
        Private sBody As String
        Private oFrom As Recipient

        Public Sub New(ByVal [To] As String, ByVal Body As String)
            sTo = [To]
            sBody = Body
        End Sub

        Friend Sub New(ByVal From As Recipient, ByVal Body As String)
            oFrom = From
            sBody = Body
        End Sub

        Public ReadOnly Property Body() As String
            Get
                Return sBody
            End Get
        End Property

        Public ReadOnly Property From() As Recipient
            Get
                Return oFrom
            End Get
        End Property

        Public Sub Send()
            If sTo Is Nothing OrElse sTo.Trim.Length = 0 Then Throw New InvalidOperationException("No recipient")
            Dim sName As String = DateTime.Now.ToString("yyyyMMddHHmmssfff") & "_" & Threading.Interlocked.Increment(nSent).ToString & ".txt"
            File.WriteAllText(Path.Combine(Folder("outbox"), sName), sTo.Trim & Environment.NewLine & sBody)
        End Sub

        Friend Shared Function Folder(ByVal Name As String) As String
            Dim sRoot As String = Environment.GetEnvironmentVariable("SMS_FOLDER")
            If String.IsNullOrEmpty(sRoot) Then sRoot = Path.Combine(Environment.CurrentDirectory, "sms")
            Return Directory.CreateDirectory(Path.Combine(sRoot, Name)).FullName
        End Function
    End Class

End Namespace

Namespace Global.Microsoft.WindowsMobile.PocketOutlook.MessageInterception

    Public Enum InterceptionAction
        Notify
        NotifyAndDelete
    End Enum

    Public Enum MessageProperty
        SenderAddress
    End Enum

    Public Enum MessagePropertyComparisonType
        NumericEndsWith
    End Enum

    Public Class MessagingCondition
        Public [Property] As MessageProperty
        Public ComparisonType As MessagePropertyComparisonType
        Public ComparisonValue As String
        Public CaseSensitive As Boolean

        ''' <summary>
        ''' NumericEndsWith: the sender's digits end with the value's digits; no digits take all.
        ''' </summary>
        Friend Function Matches(ByVal Sender As String) As Boolean
            Return Digits(Sender).EndsWith(Digits(ComparisonValue))
        End Function

        Private Shared Function Digits(ByVal s As String) As String
            Dim sb As New System.Text.StringBuilder
            For Each c As Char In If(s, String.Empty)
                If Char.IsDigit(c) Then sb.Append(c)
            Next
            Return sb.ToString
        End Function
    End Class

    Public Class MessageCondition
        Inherits MessagingCondition
    End Class

    Public Class MessageInterceptorEventArgs
        Inherits EventArgs
        Private oMessage As SmsMessage

        Friend Sub New(ByVal Message As SmsMessage)
            oMessage = Message
        End Sub

        Public ReadOnly Property Message() As SmsMessage
            Get
                Return oMessage
            End Get
        End Property
    End Class

    Public Class MessageInterceptor
        Implements IDisposable

        Private Shared aLive As New List(Of MessageInterceptor)
        Private Shared oPoll As Threading.Timer

        Public MessageCondition As MessageCondition
        Public Event MessageReceived(ByVal sender As Object, ByVal e As MessageInterceptorEventArgs)

        ''' <summary>
        ''' The Action argument is not kept. Every inbox file that is read is deleted before
        ''' delivery, while on Windows Mobile only NotifyAndDelete removes the message and Notify
        ''' leaves it in the inbox.
        ''' </summary>
        Public Sub New(ByVal Action As InterceptionAction)
            SyncLock aLive
                aLive.Add(Me)
                If oPoll Is Nothing Then oPoll = New Threading.Timer(AddressOf ReadInbox, Nothing, 500, 500)
            End SyncLock
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            SyncLock aLive
                aLive.Remove(Me)
            End SyncLock
        End Sub

        Private Sub Deliver(ByVal oSMS As SmsMessage)
            If MessageCondition Is Nothing OrElse MessageCondition.Matches(oSMS.From.Address) Then
                RaiseEvent MessageReceived(Me, New MessageInterceptorEventArgs(oSMS))
            End If
        End Sub

        ''' <summary>
        ''' Files are taken in name order; while no interceptor lives they wait in inbox/.
        ''' </summary>
        Private Shared Sub ReadInbox(ByVal State As Object)
            If Not Threading.Monitor.TryEnter(oPoll) Then Return
            Try
                Dim aFiles() As String = Directory.GetFiles(SmsMessage.Folder("inbox"))
                Array.Sort(aFiles)
                For Each sFile As String In aFiles
                    Dim aInterceptors() As MessageInterceptor
                    SyncLock aLive
                        aInterceptors = aLive.ToArray
                    End SyncLock
                    If aInterceptors.Length = 0 Then Return
                    Dim sText As String = File.ReadAllText(sFile).Replace(vbCrLf, vbLf)
                    File.Delete(sFile)
                    Dim nAt As Integer = sText.IndexOf(vbLf)
                    If nAt < 0 Then nAt = sText.Length
                    Dim oSMS As New SmsMessage(New Recipient(sText.Substring(0, nAt).Trim), sText.Substring(Math.Min(nAt + 1, sText.Length)).TrimEnd(ControlChars.Lf))
                    For Each oInterceptor As MessageInterceptor In aInterceptors
                        oInterceptor.Deliver(oSMS)
                    Next
                Next
            Catch ex As IOException
                'ritenta al prossimo giro
            Finally
                Threading.Monitor.Exit(oPoll)
            End Try
        End Sub
    End Class

End Namespace
