' Stand-in for Managed DirectX's DirectSound (Microsoft.DirectX.DirectSound), written for this
' project: buffers read their WAV file and keep volume, frequency and a play state that follows
' the clip's length at the set frequency; nothing is heard.
Option Strict On
Imports System
Imports System.Diagnostics

Namespace Microsoft.DirectX.DirectSound

    ''' <summary>What a buffer is asked to be and to control.</summary>
    Public Class BufferDescription
        Public Property PrimaryBuffer As Boolean
        Public Property Control3D As Boolean
        Public Property ControlVolume As Boolean
        Public Property ControlFrequency As Boolean
        Public Property Guid3DAlgorithm As Guid
    End Class

    Public NotInheritable Class DSoundHelper
        ''' <summary>The default 3D algorithm (DS3DALG_DEFAULT, the empty Guid).</summary>
        Public Shared ReadOnly Guid3DAlgorithmDefault As Guid = Guid.Empty
        Private Sub New()
        End Sub
    End Class

    Public Enum BufferPlayFlags
        [Default] = 0
        Looping = 1
    End Enum

    ''' <summary>A buffer's state as Status reads it.</summary>
    Public Structure BufferStatus
        Private ReadOnly _playing As Boolean
        Friend Sub New(ByVal playing As Boolean)
            _playing = playing
        End Sub
        Public ReadOnly Property Playing As Boolean
            Get
                Return _playing
            End Get
        End Property
    End Structure

    ''' <summary>The primary buffer: made from a description with PrimaryBuffer set; the
    ''' listener is taken from it.</summary>
    Public Class Buffer

        Friend ReadOnly Description As BufferDescription

        Public Sub New(ByVal desc As BufferDescription, ByVal parent As Device)
            If desc Is Nothing Then Throw New ArgumentNullException(NameOf(desc))
            If parent Is Nothing Then Throw New ArgumentNullException(NameOf(parent))
            If Not desc.PrimaryBuffer Then
                Throw New ArgumentException("Only the primary buffer is made from a description alone.", NameOf(desc))
            End If
            Description = CopyOf(desc)
        End Sub

        Friend Shared Function CopyOf(ByVal d As BufferDescription) As BufferDescription
            Return New BufferDescription With {.PrimaryBuffer = d.PrimaryBuffer, .Control3D = d.Control3D,
                .ControlVolume = d.ControlVolume, .ControlFrequency = d.ControlFrequency,
                .Guid3DAlgorithm = d.Guid3DAlgorithm}
        End Function

    End Class

    ''' <summary>A sound loaded from a WAV file. It plays silently: Status.Playing is True from
    ''' Play until the clip's length, at the set frequency, has passed (or until Stop when
    ''' looping).</summary>
    Public Class SecondaryBuffer
        Implements IDisposable

        ' Limits DirectSound enforces: volume in hundredths of a decibel, frequency in Hz
        ' (0 restores the file's rate).
        Private Const VolumeMin As Integer = -10000
        Private Const VolumeMax As Integer = 0
        Private Const FrequencyMin As Integer = 100
        Private Const FrequencyMax As Integer = 200000

        Friend ReadOnly Description As BufferDescription
        Private ReadOnly _originalRate As Integer
        Private ReadOnly _clipSeconds As Double

        Private _volume As Integer = VolumeMax
        Private _frequency As Integer
        Private _playing As Boolean
        Private _looping As Boolean
        ' Seconds of the clip (at its own rate) played before _clock last started.
        Private _playedAtMark As Double
        Private ReadOnly _clock As New Stopwatch()
        Private _disposed As Boolean

        ''' <summary>Loads a RIFF/WAVE file; a missing or malformed file throws.</summary>
        Public Sub New(ByVal fileName As String, ByVal desc As BufferDescription, ByVal parent As Device)
            If fileName Is Nothing Then Throw New ArgumentNullException(NameOf(fileName))
            If desc Is Nothing Then Throw New ArgumentNullException(NameOf(desc))
            If parent Is Nothing Then Throw New ArgumentNullException(NameOf(parent))
            If desc.PrimaryBuffer Then
                Throw New ArgumentException("A secondary buffer cannot be the primary buffer.", NameOf(desc))
            End If
            Dim clip As WaveClip = WaveClip.Load(fileName)
            Description = Buffer.CopyOf(desc)
            _originalRate = clip.SampleRate
            _frequency = clip.SampleRate
            _clipSeconds = clip.Seconds
        End Sub

        ''' <summary>Attenuation in hundredths of a decibel, -10000 (silent) to 0 (full).</summary>
        Public Property Volume As Integer
            Get
                Return _volume
            End Get
            Set(ByVal value As Integer)
                If Not Description.ControlVolume Then
                    Throw New InvalidOperationException("The buffer was made without ControlVolume.")
                End If
                If value < VolumeMin OrElse value > VolumeMax Then
                    Throw New ArgumentOutOfRangeException(NameOf(value), value, "Volume must be -10000 to 0.")
                End If
                _volume = value
            End Set
        End Property

        ''' <summary>Playback rate in Hz; starts at the file's sample rate, 0 restores it.</summary>
        Public Property Frequency As Integer
            Get
                Return _frequency
            End Get
            Set(ByVal value As Integer)
                If Not Description.ControlFrequency Then
                    Throw New InvalidOperationException("The buffer was made without ControlFrequency.")
                End If
                If value = 0 Then value = _originalRate
                If value < FrequencyMin OrElse value > FrequencyMax Then
                    Throw New ArgumentOutOfRangeException(NameOf(value), value, "Frequency must be 0 or 100 to 200000.")
                End If
                ' What has played so far counts at the old rate, the rest at the new one.
                If _playing Then
                    _playedAtMark = Played()
                    _clock.Restart()
                End If
                _frequency = value
            End Set
        End Property

        Public ReadOnly Property Status As BufferStatus
            Get
                Update()
                Return New BufferStatus(_playing)
            End Get
        End Property

        ''' <summary>Starts the clip from its beginning, or, when it is already playing, lets it go
        ''' on and only takes the new looping flag.</summary>
        Public Sub Play(ByVal priority As Integer, ByVal flags As BufferPlayFlags)
            If _disposed Then Throw New ObjectDisposedException(NameOf(SecondaryBuffer))
            Update()
            If Not _playing Then
                _playedAtMark = 0
                _clock.Restart()
                _playing = True
            End If
            _looping = (flags And BufferPlayFlags.Looping) <> 0
        End Sub

        Public Sub [Stop]()
            _playing = False
            _clock.Reset()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            [Stop]()
            _disposed = True
        End Sub

        ' Seconds of the clip, at its own rate, played since Play.
        Private Function Played() As Double
            Return _playedAtMark + _clock.Elapsed.TotalSeconds * _frequency / _originalRate
        End Function

        Private Sub Update()
            If Not _playing Then Return
            Dim p As Double = Played()
            If _looping Then
                ' Keep the count within one clip so it does not grow without end.
                If p >= _clipSeconds AndAlso _clipSeconds > 0 Then
                    _playedAtMark = p Mod _clipSeconds
                    _clock.Restart()
                End If
            ElseIf p >= _clipSeconds Then
                [Stop]()
            End If
        End Sub

    End Class

End Namespace
