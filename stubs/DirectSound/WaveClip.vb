' Stand-in for Managed DirectX's DirectSound (Microsoft.DirectX.DirectSound), written for this
' project: reads the header of a RIFF/WAVE file (fmt and data chunks) for SecondaryBuffer.
Option Strict On
Imports System
Imports System.IO
Imports System.Text

Namespace Microsoft.DirectX.DirectSound

    ''' <summary>The format and length of a WAV file.</summary>
    Friend NotInheritable Class WaveClip

        Private Const FormatPcm As Integer = 1
        Private Const FormatFloat As Integer = 3
        Private Const FormatExtensible As Integer = &HFFFE

        Friend SampleRate As Integer
        Friend Channels As Integer
        Friend BitsPerSample As Integer
        Friend BlockAlign As Integer
        Friend DataBytes As Long

        ''' <summary>Length in seconds at the file's own sample rate.</summary>
        Friend ReadOnly Property Seconds As Double
            Get
                Return CDbl(DataBytes \ BlockAlign) / SampleRate
            End Get
        End Property

        Private Sub New()
        End Sub

        ''' <summary>Reads fileName; throws FileNotFoundException (or another IOException) when it
        ''' cannot be opened and InvalidDataException when it is not a PCM WAV file.</summary>
        Friend Shared Function Load(ByVal fileName As String) As WaveClip
            Using fs As New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read)
                Return Read(fs, fileName)
            End Using
        End Function

        Private Shared Function Read(ByVal s As Stream, ByVal name As String) As WaveClip
            Dim r As New BinaryReader(s, Encoding.ASCII)
            Dim length As Long = s.Length
            If length < 12 OrElse Tag(r) <> "RIFF" Then Throw Bad(name, "no RIFF header")
            r.ReadUInt32()
            If Tag(r) <> "WAVE" Then Throw Bad(name, "not a WAVE file")

            Dim clip As New WaveClip()
            Dim haveFmt As Boolean = False
            Dim haveData As Boolean = False
            While s.Position + 8 <= length
                Dim id As String = Tag(r)
                Dim size As Long = r.ReadUInt32()
                Dim start As Long = s.Position
                Dim remaining As Long = length - start
                Select Case id
                    Case "fmt "
                        If size < 16 OrElse size > remaining Then Throw Bad(name, "short fmt chunk")
                        Dim formatTag As Integer = r.ReadUInt16()
                        clip.Channels = r.ReadUInt16()
                        clip.SampleRate = CInt(Math.Min(r.ReadUInt32(), Integer.MaxValue))
                        r.ReadUInt32() ' average bytes per second
                        clip.BlockAlign = r.ReadUInt16()
                        clip.BitsPerSample = r.ReadUInt16()
                        If formatTag <> FormatPcm AndAlso formatTag <> FormatFloat AndAlso formatTag <> FormatExtensible Then
                            Throw Bad(name, "unsupported format tag " & formatTag.ToString())
                        End If
                        If clip.Channels < 1 OrElse clip.SampleRate < 1 OrElse clip.BlockAlign < 1 OrElse clip.BitsPerSample < 1 Then
                            Throw Bad(name, "invalid fmt chunk")
                        End If
                        haveFmt = True
                    Case "data"
                        ' A data chunk cut short by the end of the file counts as far as it goes.
                        clip.DataBytes = Math.Min(size, remaining)
                        haveData = True
                    Case Else
                        If size > remaining Then Throw Bad(name, "chunk '" & id & "' runs past the end")
                End Select
                Dim [next] As Long = start + size + (size And 1L)
                If [next] > length Then Exit While
                s.Position = [next]
            End While

            If Not haveFmt Then Throw Bad(name, "no fmt chunk")
            If Not haveData Then Throw Bad(name, "no data chunk")
            If clip.DataBytes < clip.BlockAlign Then Throw Bad(name, "no samples")
            Return clip
        End Function

        Private Shared Function Tag(ByVal r As BinaryReader) As String
            Return Encoding.ASCII.GetString(r.ReadBytes(4))
        End Function

        Private Shared Function Bad(ByVal name As String, ByVal why As String) As Exception
            Return New InvalidDataException("Not a usable WAV file (" & why & "): " & name)
        End Function

    End Class

End Namespace
