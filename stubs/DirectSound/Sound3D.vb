' Stand-in for Managed DirectX's DirectSound (Microsoft.DirectX.DirectSound), written for this
' project: the 3D buffer and the listener keep what is set; nothing is heard.
Option Strict On
Imports System
Imports Microsoft.DirectX

Namespace Microsoft.DirectX.DirectSound

    Public Enum Mode3D
        Normal = 0
    End Enum

    ''' <summary>The 3D parameters of a secondary buffer made with Control3D.</summary>
    Public Class Buffer3D

        Public Sub New(ByVal buffer As SecondaryBuffer)
            If buffer Is Nothing Then Throw New ArgumentNullException(NameOf(buffer))
            If Not buffer.Description.Control3D Then
                Throw New ArgumentException("The buffer was made without Control3D.", NameOf(buffer))
            End If
            MinDistance = 1.0F
        End Sub

        Public Property Mode As Mode3D
        ''' <summary>Distance within which the sound is not attenuated (default 1).</summary>
        Public Property MinDistance As Single
        Public Property Position As Vector3
        Public Property Deferred As Boolean

    End Class

    ''' <summary>Which way the listener looks (Front) and which way is up (Top).</summary>
    Public Structure Listener3DOrientation
        Public Property Front As Vector3
        Public Property Top As Vector3
    End Structure

    ''' <summary>The listener, taken from the primary buffer made with Control3D.</summary>
    Public Class Listener3D

        Public Sub New(ByVal buffer As Buffer)
            If buffer Is Nothing Then Throw New ArgumentNullException(NameOf(buffer))
            If Not buffer.Description.Control3D Then
                Throw New ArgumentException("The primary buffer was made without Control3D.", NameOf(buffer))
            End If
            Orientation = New Listener3DOrientation With {.Front = New Vector3(0, 0, 1), .Top = New Vector3(0, 1, 0)}
        End Sub

        Public Property Deferred As Boolean
        Public Property Position As Vector3
        Public Property Orientation As Listener3DOrientation

        ''' <summary>Applies the deferred settings; the stand-in has nothing to apply.</summary>
        Public Sub CommitDeferredSettings()
        End Sub

    End Class

End Namespace
