' Stand-in for NAudio.WinMM's WaveOutEvent: the Windows sound output (winmm.dll), and there is no
' sound device here. Like a device it pulls the audio at its own rate, 100 ms at a time, on its
' own thread, and it keeps what it was sent (the first 60 seconds after each Init) in the file
' Record (<temp folder>/WaveOutEvent.wav), where a run can read it.

Namespace NAudio.Wave
    Public Class WaveOutEvent
        Implements IDisposable

        Public Shared ReadOnly Record As String = IO.Path.Combine(IO.Path.GetTempPath(), "WaveOutEvent.wav")
        Public Event PlaybackStopped As EventHandler(Of StoppedEventArgs)
        Private ReadOnly context As Threading.SynchronizationContext = Threading.SynchronizationContext.Current
        Private source As IWaveProvider
        Private writer As WaveFileWriter
        Private worker As Threading.Thread
        Private _state As PlaybackState = PlaybackState.Stopped

        Public ReadOnly Property PlaybackState As PlaybackState
            Get
                Return _state
            End Get
        End Property

        Public Sub Init(waveProvider As IWaveProvider)
            source = waveProvider
            writer?.Dispose()
            writer = New WaveFileWriter(Record, source.WaveFormat)
        End Sub

        Public Sub Play()
            If _state = PlaybackState.Playing Then Return
            _state = PlaybackState.Playing
            worker = New Threading.Thread(AddressOf Pump) With {.IsBackground = True}
            worker.Start()
        End Sub

        Private Sub Pump()
            Dim buffer(source.WaveFormat.AverageBytesPerSecond \ 10 - 1) As Byte
            Dim failure As Exception = Nothing
            Try
                Do While _state = PlaybackState.Playing
                    Dim n As Integer = source.Read(buffer, 0, buffer.Length)
                    If n = 0 Then Exit Do
                    SyncLock Me
                        If writer IsNot Nothing AndAlso writer.TotalTime.TotalSeconds < 60 Then
                            writer.Write(buffer, 0, n)
                            writer.Flush()
                        End If
                    End SyncLock
                    Threading.Thread.Sleep(CInt(1000L * n \ source.WaveFormat.AverageBytesPerSecond))
                Loop
            Catch ex As Exception
                failure = ex
            End Try
            _state = PlaybackState.Stopped
            Dim args As New StoppedEventArgs(failure)
            If context Is Nothing Then
                RaiseEvent PlaybackStopped(Me, args)
            Else
                context.Post(Sub() RaiseEvent PlaybackStopped(Me, args), Nothing)
            End If
        End Sub

        Public Sub [Stop]()
            _state = PlaybackState.Stopped
            If worker IsNot Nothing AndAlso worker IsNot Threading.Thread.CurrentThread Then worker.Join()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            [Stop]()
            SyncLock Me
                writer?.Dispose()
                writer = Nothing
            End SyncLock
        End Sub
    End Class
End Namespace
