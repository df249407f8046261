''' <summary>
''' Holds a single-precision position, a color and a current flag, each set by the constructor.
''' </summary>
Friend Class cblPointer
    Public Property pPos() As Single
    Public Property pColor() As Color
    Public Property pIsCurr() As Boolean
    Public Sub New(ByVal pt As Single, ByVal c As Color, ByVal IsCurr As Boolean)
        Me.pPos = pt
        Me.pColor = c
        Me.pIsCurr = IsCurr
    End Sub
End Class
