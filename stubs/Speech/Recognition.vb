' Stand-in for System.Speech.Recognition: the "microphone" is a text file (GotAKinect_Voice.txt in the working
' directory, or the file named by env SPEECH_INPUT_FILE). While recognizing, every line appended to it is split
' into words and each word found in a loaded grammar raises SpeechRecognized, in order, on the thread that
' called RecognizeAsync. Lines already in the file when recognition starts are not replayed.
Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Speech.Recognition.SrgsGrammar

Namespace System.Speech.Recognition

    Public Enum RecognizeMode
        [Single] = 0
        Multiple = 1
    End Enum

    Public Class Grammar
        Friend ReadOnly Words As New List(Of String)
        Public Sub New(srgsDocument As SrgsDocument)
            If srgsDocument.Root IsNot Nothing Then
                srgsDocument.Root.CollectWords(Words)
            Else
                For Each r As SrgsRule In srgsDocument.Rules
                    r.CollectWords(Words)
                Next
            End If
        End Sub
    End Class

    Public Class RecognitionResult
        Public ReadOnly Property Text As String
        ''' <summary>
        ''' Every result has confidence 1 here, while the library reports a measured confidence
        ''' between 0 and 1 for each recognition.
        ''' </summary>
        Public ReadOnly Property Confidence As Single = 1.0F
        Friend Sub New(text As String)
            Me.Text = text
        End Sub
    End Class

    Public Class RecognitionEventArgs
        Inherits EventArgs
        Public ReadOnly Property Result As RecognitionResult
        Friend Sub New(result As RecognitionResult)
            Me.Result = result
        End Sub
    End Class

    Public Class SpeechRecognizedEventArgs
        Inherits RecognitionEventArgs
        Friend Sub New(result As RecognitionResult)
            MyBase.New(result)
        End Sub
    End Class

    Public Class SpeechRecognitionEngine
        Implements IDisposable

        Public Const DefaultInputFile As String = "GotAKinect_Voice.txt"
        Private Const PollMs As Integer = 200

        Public Event SpeechRecognized As EventHandler(Of SpeechRecognizedEventArgs)

        Private ReadOnly _words As New HashSet(Of String)(StringComparer.Ordinal)
        Private ReadOnly _lock As New Object()
        Private _inputPath As String
        Private _generation As Integer
        Private _running As Boolean

        Public Sub LoadGrammar(grammar As Grammar)
            SyncLock _lock
                For Each w As String In grammar.Words
                    _words.Add(w)
                Next
            End SyncLock
        End Sub

        ''' <summary>Listens to the voice file: env SPEECH_INPUT_FILE, else GotAKinect_Voice.txt in the working directory.</summary>
        Public Sub SetInputToDefaultAudioDevice()
            Dim p As String = Environment.GetEnvironmentVariable("SPEECH_INPUT_FILE")
            If String.IsNullOrEmpty(p) Then p = DefaultInputFile
            _inputPath = Path.GetFullPath(p)
        End Sub

        Public Sub RecognizeAsync(mode As RecognizeMode)
            SyncLock _lock
                If _running Then Return
                ' Without an input set, this stub falls back to the voice file, whereas the
                ' library's RecognizeAsync throws InvalidOperationException.
                If _inputPath Is Nothing Then SetInputToDefaultAudioDevice()
                _running = True
                _generation += 1
                Dim gen As Integer = _generation
                Dim context As SynchronizationContext = SynchronizationContext.Current
                Dim start As Long = If(File.Exists(_inputPath), New FileInfo(_inputPath).Length, 0L)
                Dim t As New Thread(Sub() Listen(gen, mode, context, _inputPath, start))
                t.IsBackground = True
                t.Start()
            End SyncLock
        End Sub

        Public Sub RecognizeAsyncStop()
            SyncLock _lock
                _running = False
                _generation += 1
            End SyncLock
        End Sub

        Private Function IsCurrent(gen As Integer) As Boolean
            SyncLock _lock
                Return _running AndAlso gen = _generation
            End SyncLock
        End Function

        ' Polls the file; whole new lines (ending in a newline) are turned into words.
        Private Sub Listen(gen As Integer, mode As RecognizeMode, context As SynchronizationContext, inputPath As String, position As Long)
            While IsCurrent(gen)
                Thread.Sleep(PollMs)
                Dim text As String = Nothing
                Try
                    If Not File.Exists(inputPath) Then
                        position = 0
                    Else
                        Using fs As New FileStream(inputPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete)
                            If fs.Length < position Then position = 0 ' truncated or replaced: read it from the top
                            If fs.Length > position Then
                                fs.Seek(position, SeekOrigin.Begin)
                                Dim buffer(CInt(fs.Length - position) - 1) As Byte
                                Dim n As Integer = fs.Read(buffer, 0, buffer.Length)
                                Dim lastNewline As Integer = Array.LastIndexOf(buffer, CByte(10), n - 1)
                                If lastNewline >= 0 Then
                                    text = Encoding.UTF8.GetString(buffer, 0, lastNewline + 1)
                                    position += lastNewline + 1
                                End If
                            End If
                        End Using
                    End If
                Catch ex As IOException
                End Try
                If text Is Nothing Then Continue While

                For Each word As String In text.Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
                    Dim known As Boolean
                    SyncLock _lock
                        known = _words.Contains(word)
                    End SyncLock
                    If Not known Then Continue For
                    Dim args As New SpeechRecognizedEventArgs(New RecognitionResult(word))
                    If context Is Nothing Then
                        Raise(gen, args)
                    Else
                        context.Post(Sub(s) Raise(gen, args), Nothing)
                    End If
                    If mode = RecognizeMode.Single Then
                        SyncLock _lock
                            If gen = _generation Then _running = False
                        End SyncLock
                        Return
                    End If
                Next
            End While
        End Sub

        Private Sub Raise(gen As Integer, args As SpeechRecognizedEventArgs)
            ' a word posted just before RecognizeAsyncStop is dropped; the one word of a Single recognition still arrives
            SyncLock _lock
                If gen <> _generation Then Return
            End SyncLock
            RaiseEvent SpeechRecognized(Me, args)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            RecognizeAsyncStop()
        End Sub
    End Class

End Namespace
