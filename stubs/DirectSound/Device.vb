' Stand-in for Managed DirectX's DirectSound (Microsoft.DirectX.DirectSound), written for this
' project: the sound device accepts the program's calls and keeps nothing that is heard.
Option Strict On
Imports System

Namespace Microsoft.DirectX.DirectSound

    ''' <summary>How the program shares the sound device with other applications.</summary>
    Public Enum CooperativeLevel
        Priority = 2
    End Enum

    ''' <summary>The default sound device. Nothing is played.</summary>
    Public Class Device

        Private _level As CooperativeLevel
        Private _window As IntPtr

        Public Sub New()
        End Sub

        ''' <summary>Ties the device to a window (its Handle) with a cooperative level.</summary>
        Public Sub SetCooperativeLevel(ByVal owner As IntPtr, ByVal level As CooperativeLevel)
            _window = owner
            _level = level
        End Sub

    End Class

End Namespace
