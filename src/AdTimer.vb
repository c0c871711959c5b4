Imports System.Threading

''' <summary>
''' Simula un timer. In realtà non è un timer vero e proprio, ma un TimerCallBack di Threading.
''' </summary>
Public Class AdTimer
    Implements IDisposable

    Public Event Elapsed As EventHandler

	''' <summary>
    ''' Costruttore semplice
    ''' </summary>
    ''' <param name="interval">Intervallo dopo il quale generare un evento di tipo tick</param>
    Public Sub New(ByVal interval As Integer)
        Me.New()
        Me.nInterval = interval
    End Sub

	''' <summary>
    ''' Istanzia un nuovo timer
	''' </summary>
    Public Sub New()
        ' Created with due time and period -1, so it stays dormant until Start.
        Me.oTimer = New Threading.Timer(New Threading.TimerCallback(AddressOf Me.TimerCallBack), Nothing, -1, -1)
    End Sub

	''' <summary>
    ''' Avvia il timer. Se il timer è già attivo, lo stoppa e poi lo riavvia.
    ''' </summary>
    ''' <param name="Interval">Intervallo del timer in millisecondi</param>
    Public Sub Start(ByVal Interval As Integer)
        ' After Dispose, Start and Stop do nothing.
        If Me.blnIsDisposed Then Exit Sub

        SyncLock Me.oTimer
            ' Restarting recomputes the due time, so calling Start on a running timer pushes the
            ' next tick a full interval away.
            If Me.blnEnabled Then Me.Stop()
            Me.nInterval = Interval
            If Me.blnAutoReset Then
                Me.oTimer.Change(Interval, Interval)
            Else
                ' A period of -1 makes it fire once, and TimerCallBack then clears blnEnabled.
                Me.oTimer.Change(Interval, -1)
            End If
            Me.blnEnabled = True
        End SyncLock
    End Sub

    ''' <summary>
    ''' Avvia il timer con l'intervallo correntemente impostato.
    ''' Se il timer è già attivo, lo stoppa e poi lo riavvia.
    ''' </summary>
    Public Sub Start()
        Start(Me.nInterval)
    End Sub

	''' <summary>
    ''' Blocca il timer
	''' </summary>
    Public Sub [Stop]()
        If Me.blnIsDisposed Then Exit Sub

        SyncLock Me.oTimer
            If Me.blnEnabled Then
                Me.blnEnabled = False
                Me.oTimer.Change(-1, -1)
            End If
        End SyncLock
    End Sub

	''' <summary>
    ''' Property interval
	''' </summary>
    Public Property Interval() As Integer
        Get
            Return Me.nInterval
        End Get
        Set(ByVal value As Integer)
            If Me.nInterval <> value Then
                Me.nInterval = value
                ' A running timer is rescheduled at once, with the next tick a full new interval
                ' away.
                If Me.blnEnabled Then
                    SyncLock Me.oTimer
                        If Me.blnAutoReset Then
                            Me.oTimer.Change(Me.nInterval, Me.nInterval)
                        Else
                            Me.oTimer.Change(Me.nInterval, -1)
                        End If
                    End SyncLock
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Property enabled
    ''' </summary>
    Public Property Enabled() As Boolean
        Get
            Return Me.blnEnabled
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Me.Start()
            Else
                Me.Stop()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Property autoreset
    ''' </summary>
    Public Property AutoReset() As Boolean
        Get
            Return Me.blnAutoReset
        End Get
        Set(ByVal value As Boolean)
            ' Takes effect only at the next Start or Interval change.
            Me.blnAutoReset = value
        End Set
    End Property


	''' <summary>
    ''' Metodo principale del ciclo del timer
	''' </summary>
    Private Sub TimerCallBack(ByVal state As Object)
        ' Runs on a thread-pool thread, so Elapsed handlers must marshal to the UI thread
        ' themselves. A tick already queued when Stop ran is dropped here.
        If Not Me.blnEnabled Then Exit Sub

        If Not Me.blnAutoReset Then
            Me.blnEnabled = False
        End If
        Me.OnElapsed(EventArgs.Empty)
    End Sub

	''' <summary>
    ''' Lancia l'evento Elapsed
	''' </summary>
	Protected Sub OnElapsed(ByVal e As EventArgs)
        RaiseEvent Elapsed(Me, EventArgs.Empty)
	End Sub

	''' <summary>
	''' Metodo di disposizione della memoria usata
	''' </summary>
    Protected Sub Dispose(ByVal disposing As Boolean)
        If Not Me.blnIsDisposed Then
            Me.oTimer.Dispose()
            Me.blnEnabled = False
            Me.blnIsDisposed = True
        End If
    End Sub


	''' <summary>
    ''' Funzione di disposizione della memoria usata
	''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
		System.GC.SuppressFinalize(Me)
    End Sub


	''' <summary>
    ''' Timer di sistema che scandisce l'intervallo
	''' </summary>
	Private oTimer As Threading.Timer
    Private nInterval As Integer = 100
    Private blnAutoReset As Boolean = True
    Private blnEnabled As Boolean = False
    Private blnIsDisposed As Boolean = False
End Class
