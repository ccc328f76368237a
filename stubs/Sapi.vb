' Stand-in for the Speech API (SAPI.SpVoice, SAPI.SpFileStream), outside code that VB reaches
' through CreateObject and this machine lacks. The voice hands its text on to Debian's espeak-ng
' (Mandarin voice): aloud through the sound device, or as a WAV into the file stream set as its
' AudioOutputStream. Aloud speech is queued and spoken one text after another on a worker thread,
' so an asynchronous Speak returns at once; a purge drops the queue and kills the running espeak-ng.
' Without a sound device espeak-ng gives up at once and nothing is heard.
Imports System.Diagnostics
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading

Namespace SAPI

    <ProgId("SAPI.SpVoice")>
    Public Class SpVoice
        Private Const SVSFlagsAsync As Integer = 1
        Private Const SVSFPurgeBeforeSpeak As Integer = 2

        ''' <summary>The texts the voice was asked to speak, in order (a stand-in's own member).</summary>
        Public ReadOnly Property Spoken As New List(Of String)
        ''' <summary>Whether the last thing asked was a stop: a purge with no new text (a stand-in's own member).</summary>
        Public Property Stopped As Boolean

        ''' <summary>Nothing for the sound device, or an SpFileStream to speak into.</summary>
        Public Property AudioOutputStream As Object

        Private ReadOnly _lock As New Object()
        Private ReadOnly _queue As New Queue(Of String)
        Private _running As Process
        Private _worker As Thread

        Public Function Speak(ByVal Text As String, Optional ByVal Flags As Integer = 0) As Integer
            If (Flags And SVSFPurgeBeforeSpeak) <> 0 Then
                Purge()
                Stopped = True
            End If
            If Text = "" Then Return 0
            Stopped = False
            Spoken.Add(Text)
            Dim file As SpFileStream = TryCast(AudioOutputStream, SpFileStream)
            If file IsNot Nothing Then
                ' Into a file the speech is written whole before Speak returns. espeak-ng writes it
                ' to a temporary WAV first, so that the header states the speech's true length.
                Dim wav As String = Path.GetTempFileName()
                Try
                    Using p As Process = StartEspeak(Text, wav)
                        p.StandardError.ReadToEnd()
                        p.WaitForExit()
                    End Using
                    Using written As FileStream = IO.File.OpenRead(wav)
                        written.CopyTo(file.Stream)
                    End Using
                Finally
                    IO.File.Delete(wav)
                End Try
                Return 1
            End If
            Dim worker As Thread
            SyncLock _lock
                _queue.Enqueue(Text)
                If _worker Is Nothing Then
                    _worker = New Thread(AddressOf SpeakQueue) With {.IsBackground = True}
                    _worker.Start()
                End If
                worker = _worker
            End SyncLock
            If (Flags And SVSFlagsAsync) = 0 Then worker.Join()
            Return 1
        End Function

        ''' <summary>The worker: speaks the queued texts one after another until the queue is empty.</summary>
        Private Sub SpeakQueue()
            Do
                Dim p As Process
                SyncLock _lock
                    If _queue.Count = 0 Then
                        _worker = Nothing
                        Exit Do
                    End If
                    p = StartEspeak(_queue.Dequeue(), Nothing)
                    _running = p
                End SyncLock
                ' Ends when espeak-ng has spoken, failed for want of a sound device, or was killed.
                p.StandardError.ReadToEnd()
                p.WaitForExit()
                SyncLock _lock
                    _running = Nothing
                End SyncLock
                p.Dispose()
            Loop
        End Sub

        Private Sub Purge()
            SyncLock _lock
                _queue.Clear()
                If _running IsNot Nothing AndAlso Not _running.HasExited Then _running.Kill()
            End SyncLock
        End Sub

        ''' <summary>
        ''' espeak-ng given the text on its input: speaking aloud, or with wavFile writing a WAV there.
        ''' What it says on its error output (a missing sound device) is for the caller to drop.
        ''' </summary>
        Private Shared Function StartEspeak(ByVal text As String, ByVal wavFile As String) As Process
            Dim info As New ProcessStartInfo("espeak-ng", "-v cmn" & If(wavFile Is Nothing, "", " -w " & Chr(34) & wavFile & Chr(34))) With {
                .UseShellExecute = False, .CreateNoWindow = True, .RedirectStandardInput = True,
                .RedirectStandardError = True}
            Dim p As Process = Process.Start(info)
            Dim bytes As Byte() = New System.Text.UTF8Encoding(False).GetBytes(text)
            p.StandardInput.BaseStream.Write(bytes, 0, bytes.Length)
            p.StandardInput.Close()
            Return p
        End Function
    End Class

    <ProgId("SAPI.SpFileStream")>
    Public Class SpFileStream
        Private Const SSFMCreateForWrite As Integer = 3

        Friend Stream As FileStream

        ''' <summary>Opens the file: SSFMCreateForWrite (3) makes it anew, other modes open it as it is.</summary>
        Public Sub Open(ByVal FileName As String, Optional ByVal FileMode As Integer = 0, Optional ByVal DoEvents As Boolean = False)
            Stream = New FileStream(FileName, If(FileMode = SSFMCreateForWrite, IO.FileMode.Create, IO.FileMode.Open))
        End Sub

        Public Sub Close()
            Stream.Close()
        End Sub
    End Class
End Namespace
