Imports System.Threading

Namespace BackgroundTask

    ''' <summary>
    ''' Runs a long job on its own thread and hands every message the job fires back to the
    ''' thread that created this object (the window's UI thread), so GralCallBack handlers may
    ''' touch the window directly.
    ''' </summary>
    Public Class CLS_BackgroundCallBack

        Public Event GralCallBack(sender As Object, e As CLS_BackgroundResponse)

        Private ReadOnly _context As SynchronizationContext
        Private ReadOnly _ownerThreadId As Integer
        Private _cancellationPending As Boolean

        Public Sub New()
            _context = SynchronizationContext.Current
            _ownerThreadId = Thread.CurrentThread.ManagedThreadId
        End Sub

        ''' <summary>The thread started by the last RunMethod.</summary>
        Public ReadOnly Property ThreadToRun As Thread

        ''' <summary>True once CancelTask was called for the running job.</summary>
        Public ReadOnly Property CancellationPending As Boolean
            Get
                Return _cancellationPending
            End Get
        End Property

        ''' <summary>Starts the job's thread; the caller's thread returns at once.</summary>
        Public Sub RunMethod(threadToRun As Thread)
            If threadToRun Is Nothing Then Throw New ArgumentNullException(NameOf(threadToRun))
            _cancellationPending = False
            _ThreadToRun = threadToRun
            threadToRun.IsBackground = True
            threadToRun.Start()
        End Sub

        ''' <summary>Asks the running job to stop; the job reads CancellationPending.</summary>
        Public Sub CancelTask()
            _cancellationPending = True
        End Sub

        ''' <summary>
        ''' Raises GralCallBack with the message. From another thread the handlers run on the
        ''' creating thread's context and this call waits for them, so the job sees the effect
        ''' of each message before it goes on.
        ''' </summary>
        Public Sub FireEvent(info As CLS_BackgroundResponseInfo)
            Dim args As New CLS_BackgroundResponse(info)
            If _context Is Nothing OrElse Thread.CurrentThread.ManagedThreadId = _ownerThreadId Then
                OnGralCallBack(args)
            Else
                _context.Send(Sub(state) OnGralCallBack(args), Nothing)
            End If
        End Sub

        Private Sub OnGralCallBack(args As CLS_BackgroundResponse)
            RaiseEvent GralCallBack(Me, args)
        End Sub

    End Class

End Namespace
