Namespace RenleTro.Threading
    ''' <summary>
    ''' Runs ThreadMain on a background thread of its own; ThreadMain ends once TerminateEvent is set.
    ''' </summary>
    Friend MustInherit Class ThreadManager
        Protected TerminateEvent As New System.Threading.ManualResetEvent(False)
        Private WorkerThread As System.Threading.Thread

        Public Overridable ReadOnly Property Name As String
            Get
                Return Me.GetType().Name
            End Get
        End Property

        Public Sub Start()
            WorkerThread = New System.Threading.Thread(AddressOf ThreadMain)
            WorkerThread.Name = Name
            WorkerThread.IsBackground = True
            WorkerThread.Start()
        End Sub

        ''' <summary>
        ''' Asks ThreadMain to end; with wait True, returns once the thread has ended.
        ''' </summary>
        Public Function Shutdown(ByVal wait As Boolean) As Boolean
            TerminateEvent.Set()
            If wait AndAlso WorkerThread IsNot Nothing Then WorkerThread.Join()
            Return True
        End Function

        Protected MustOverride Sub ThreadMain()
    End Class
End Namespace
