Option Strict On
Option Explicit On

Imports System.IO
Imports System.IO.MemoryMappedFiles

Namespace Pribevel

    ''' <summary>
    ''' Input slots: another program writes one Single per slot (slot N at byte N * 4) into the
    ''' shared file Pribevel_Slots in the temporary folder; the camera and the master car read them
    ''' here.
    ''' </summary>
    Friend Module Slots

        Friend Const SlotCount As Integer = 1000
        Private View As MemoryMappedViewAccessor

        Friend Function SlotsFileName() As String
            Return Path.Combine(Path.GetTempPath(), "Pribevel_Slots")
        End Function

        ''' <summary>
        ''' The value of slot 0..999 clamped to 0..1000; NaN, or a slot that nobody writes, reads 0.
        ''' </summary>
        Friend Function ReadSlot_NoNan_0_1000(ByVal slot As Integer) As Single
            If slot < 0 Or slot >= SlotCount Then Return 0
            If View Is Nothing Then
                Dim mmf As MemoryMappedFile = MemoryMappedFile.CreateFromFile(SlotsFileName(), FileMode.OpenOrCreate, Nothing, SlotCount * 4)
                View = mmf.CreateViewAccessor(0, SlotCount * 4)
            End If
            Dim v As Single = View.ReadSingle(slot * 4)
            If Single.IsNaN(v) Then Return 0
            Return Math.Max(0, Math.Min(1000, v))
        End Function

    End Module

End Namespace
