Imports NAudio.Wave

''' <summary>
''' Plays one audio file at a time on the default sound output (NAudio's WaveOutEvent). NAudio
''' reads .wav files and NLayer decodes .mp3. Volume runs from 0.0 to 1.0; with loop set the file
''' starts again each time it ends, until StopPlayback.
''' </summary>
Public Class AudioPlayer
    Implements IDisposable

    Private output As WaveOutEvent
    Private reader As IDisposable
    Private _loop As Boolean

    Public Sub PlayFile(path As String, volume As Single, [loop] As Boolean)
        StopPlayback()
        Close()
        _loop = [loop]
        Dim source As ISampleProvider
        If IO.Path.GetExtension(path).ToLowerInvariant() = ".mp3" Then
            Dim mp3 As New Mp3Samples(path)
            reader = mp3.File
            source = mp3
        Else
            Dim wav As New WaveFileReader(path)
            reader = wav
            source = wav.ToSampleProvider()
        End If
        output = New WaveOutEvent()
        AddHandler output.PlaybackStopped, AddressOf Output_PlaybackStopped
        Dim scaled As New SampleProviders.VolumeSampleProvider(source) With {.Volume = volume}
        output.Init(scaled.ToWaveProvider())
        output.Play()
    End Sub

    ''' <summary>
    ''' Raised when the file ends or StopPlayback stops it. A loop rewinds the file (both readers
    ''' have a Position) and plays on; only the current output loops.
    ''' </summary>
    Private Sub Output_PlaybackStopped(sender As Object, e As StoppedEventArgs)
        If _loop AndAlso sender Is output Then
            Dim file As Object = reader
            file.Position = 0
            output.Play()
        End If
    End Sub

    Public Sub StopPlayback()
        _loop = False
        output?.Stop()
    End Sub

    Private Sub Close()
        output?.Dispose()
        output = Nothing
        reader?.Dispose()
        reader = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        StopPlayback()
        Close()
    End Sub

    Private Class Mp3Samples
        Implements ISampleProvider
        Public ReadOnly File As NLayer.MpegFile
        Public Sub New(path As String)
            File = New NLayer.MpegFile(path)
            WaveFormat = WaveFormat.CreateIeeeFloatWaveFormat(File.SampleRate, File.Channels)
        End Sub
        Public ReadOnly Property WaveFormat As WaveFormat Implements ISampleProvider.WaveFormat
        Public Function Read(buffer() As Single, offset As Integer, count As Integer) As Integer Implements ISampleProvider.Read
            Return File.ReadSamples(buffer, offset, count)
        End Function
    End Class

End Class
