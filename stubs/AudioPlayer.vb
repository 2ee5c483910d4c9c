' Stand-in for the sound card (microphone recording and speaker playback). There is no sound
' device here: the microphone is a generated tone, 16-bit mono PCM at 8000 samples a second,
' raised as AudioDataAvailable in chunks of 100 ms (1600 bytes) from a background thread; the
' speaker keeps what it was given to play, in AudioPlayer.Played.
Imports System.IO
Imports System.Threading

Public Class AudioPlayer

    Public Const SampleRate As Integer = 8000
    Private Const ChunkMilliseconds As Integer = 100
    Private Const ToneHz As Double = 440.0

    ' The one speaker of this machine, shared by every AudioPlayer in the process.
    Private Shared ReadOnly _speaker As New MemoryStream()

    Private ReadOnly _sync As New Object()
    Private _stopRecording As ManualResetEvent

    Public Event AudioDataAvailable(ByVal buffer As Byte())

    ' Everything the speaker has played so far (a copy); its Length is the number of bytes played.
    Public Shared ReadOnly Property Played As Byte()
        Get
            SyncLock _speaker
                Return _speaker.ToArray()
            End SyncLock
        End Get
    End Property

    ' Starts the microphone; does nothing while it is already recording.
    Public Sub RecordMonoSound()
        SyncLock _sync
            If _stopRecording IsNot Nothing Then Return
            Dim stopSignal As New ManualResetEvent(False)
            _stopRecording = stopSignal
            Dim recorder As New Thread(Sub() Record(stopSignal))
            recorder.IsBackground = True
            recorder.Name = "AudioPlayer microphone"
            recorder.Start()
        End SyncLock
    End Sub

    ' Stops the microphone at once, without waiting for the recording thread.
    Public Sub StopRecordMono()
        SyncLock _sync
            If _stopRecording Is Nothing Then Return
            _stopRecording.Set()
            _stopRecording = Nothing
        End SyncLock
    End Sub

    Public Sub WriteData(ByVal buffer As Byte())
        If buffer Is Nothing Then Return
        SyncLock _speaker
            _speaker.Write(buffer, 0, buffer.Length)
        End SyncLock
    End Sub

    Private Sub Record(ByVal stopSignal As ManualResetEvent)
        Dim samplesPerChunk As Integer = SampleRate * ChunkMilliseconds \ 1000
        Dim sampleIndex As Long = 0
        Dim clock As Stopwatch = Stopwatch.StartNew()
        Dim chunks As Long = 0
        Do
            Dim chunk(samplesPerChunk * 2 - 1) As Byte
            For i As Integer = 0 To samplesPerChunk - 1
                Dim value As Short = CShort(Math.Round(8000.0 * Math.Sin(2.0 * Math.PI * ToneHz * sampleIndex / SampleRate)))
                chunk(2 * i) = CByte(value And &HFF)
                chunk(2 * i + 1) = CByte((value >> 8) And &HFF)
                sampleIndex += 1
            Next
            chunks += 1
            ' A chunk is ready once its 100 ms have been recorded.
            Dim wait As Long = chunks * ChunkMilliseconds - clock.ElapsedMilliseconds
            If stopSignal.WaitOne(CInt(Math.Max(0, wait))) Then Exit Do
            Try
                RaiseEvent AudioDataAvailable(chunk)
            Catch ex As Exception
                Trace.WriteLine("AudioPlayer: AudioDataAvailable handler failed: " & ex.Message)
            End Try
        Loop
        stopSignal.Close()
    End Sub

End Class
