Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' A text box holding a number. NumericValue is kept clamped to MinValue..MaxValue (and rounded
''' to RoundingStep when that is above 0) and shown with Decimals digits in the current culture.
''' Typing changes it as soon as the text reads as a number; text that does not read keeps the
''' last good value, and leaving the box (or Enter) writes that value back. Up / Down step by
''' ArrowsIncrement, the mouse wheel by Increment a notch; a step finer than the shown digits is
''' kept in the value and still raises TextChanged. The back colour turns to
''' BackColor_Over while the mouse is over; a disabled box shows its back colour moved by
''' DimFactorGray. The parent draws a frame of RectangleColor / RectangleStyle around the box and
''' a ShadowColor shadow below and to the right.
''' </summary>
Public Class MyTextBox
    Inherits TextBox

    Private m_Value As Double
    ' True while the code writes Text itself, so the write does not parse back over m_Value: a
    ' value finer than Decimals keeps its precision (the wheel can step by less than one digit).
    Private m_Writing As Boolean

    Public Sub New()
        WriteText()
    End Sub

#Region "Value"
    Public Property NumericValue() As Double
        Get
            Return Clamp(m_Value)
        End Get
        Set(ByVal value As Double)
            If Double.IsNaN(value) Then Return
            Dim old As Double = m_Value
            m_Value = Sanitize(value)
            WriteText(m_Value <> old)
        End Set
    End Property

    ''' <summary>The value rounded as the text shows it with no decimals (half away from zero).</summary>
    Public Property NumericValueInteger() As Integer
        Get
            Return CInt(Math.Max(Integer.MinValue, Math.Min(Integer.MaxValue, Math.Round(NumericValue, MidpointRounding.AwayFromZero))))
        End Get
        Set(ByVal value As Integer)
            NumericValue = value
        End Set
    End Property

    Public Property MinValue() As Double = 0
    Public Property MaxValue() As Double = 100
    ''' <summary>Step of one mouse wheel notch.</summary>
    Public Property Increment() As Double = 1
    ''' <summary>Step of the Up and Down keys.</summary>
    Public Property ArrowsIncrement() As Double = 1
    ''' <summary>Values are rounded to a multiple of this when it is above 0.</summary>
    Public Property RoundingStep() As Double

    Private m_Decimals As Integer
    Public Property Decimals() As Integer
        Get
            Return m_Decimals
        End Get
        Set(ByVal value As Integer)
            m_Decimals = Math.Max(0, Math.Min(15, value))
            WriteText()
        End Set
    End Property

    Private Function Clamp(ByVal v As Double) As Double
        If v > MaxValue Then v = MaxValue
        If v < MinValue Then v = MinValue
        Return v
    End Function

    Private Function Sanitize(ByVal v As Double) As Double
        v = Clamp(v)
        If RoundingStep > 0 Then v = Clamp(Math.Round(v / RoundingStep) * RoundingStep)
        ' Drops the binary noise of repeated steps (0.1 + 0.2), far below any shown digit.
        Return Math.Round(v, 10)
    End Function

    Private Function FormatValue(ByVal v As Double) As String
        ' A value that shows as zero is written without a minus sign.
        If Math.Round(v, m_Decimals, MidpointRounding.AwayFromZero) = 0 Then v = 0
        Return v.ToString("F" & m_Decimals.ToString(CultureInfo.InvariantCulture), CultureInfo.CurrentCulture)
    End Function

    ''' <summary>
    ''' Reads s in the current culture, then invariant ("0.85" as the designer writes it). No
    ''' thousands separators, so "1,5" is never read as 15.
    ''' </summary>
    Private Shared Function TryParseText(ByVal s As String, ByRef v As Double) As Boolean
        s = s.Trim()
        If Not (Double.TryParse(s, NumberStyles.Float, CultureInfo.CurrentCulture, v) OrElse _
                Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, v)) Then Return False
        Return Not Double.IsNaN(v)
    End Function

    ''' <summary>
    ''' Shows the value. With notify, a change finer than the shown digits (a wheel notch of 0.001
    ''' with 2 decimals) still raises TextChanged, the event the owner reads the value on.
    ''' </summary>
    Private Sub WriteText(Optional ByVal notify As Boolean = False)
        Dim s As String = FormatValue(NumericValue)
        m_Writing = True
        Try
            If Text <> s Then
                Text = s
            ElseIf notify Then
                OnTextChanged(EventArgs.Empty)
            End If
        Finally
            m_Writing = False
        End Try
    End Sub

    ''' <summary>Adds delta to the value and puts the caret at the end.</summary>
    Private Sub StepValue(ByVal delta As Double)
        If [ReadOnly] OrElse Not Enabled Then Return
        NumericValue = NumericValue + delta
        SelectionStart = TextLength
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        Dim v As Double
        If Not m_Writing AndAlso TryParseText(Text, v) Then m_Value = Sanitize(v)
        MyBase.OnTextChanged(e)
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
        ' The text shows the value again before the handlers read and save it.
        WriteText()
        MyBase.OnLostFocus(e)
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Up
                StepValue(ArrowsIncrement) : e.Handled = True : e.SuppressKeyPress = True
            Case Keys.Down
                StepValue(-ArrowsIncrement) : e.Handled = True : e.SuppressKeyPress = True
            Case Keys.Enter
                WriteText() : SelectAll() : e.Handled = True : e.SuppressKeyPress = True
        End Select
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
        StepValue(Increment * e.Delta / 120.0)
        Dim he As HandledMouseEventArgs = TryCast(e, HandledMouseEventArgs)
        If he IsNot Nothing Then he.Handled = True
        MyBase.OnMouseWheel(e)
    End Sub
#End Region

#Region "Colours and frame"
    Private m_BackColor_Over As Color = SystemColors.Window
    Public Property BackColor_Over() As Color
        Get
            Return m_BackColor_Over
        End Get
        Set(ByVal value As Color)
            m_BackColor_Over = value : ApplyBackColor()
        End Set
    End Property

    ''' <summary>Added to each RGB channel of the back colour while disabled (negative darkens).</summary>
    Private m_DimFactorGray As Integer
    Public Property DimFactorGray() As Integer
        Get
            Return m_DimFactorGray
        End Get
        Set(ByVal value As Integer)
            m_DimFactorGray = value : ApplyBackColor()
        End Set
    End Property

    Private m_RectangleColor As Color = Color.Transparent
    Public Property RectangleColor() As Color
        Get
            Return m_RectangleColor
        End Get
        Set(ByVal value As Color)
            m_RectangleColor = value : InvalidateFrame()
        End Set
    End Property

    Private m_RectangleStyle As ButtonBorderStyle = ButtonBorderStyle.Solid
    Public Property RectangleStyle() As ButtonBorderStyle
        Get
            Return m_RectangleStyle
        End Get
        Set(ByVal value As ButtonBorderStyle)
            m_RectangleStyle = value : InvalidateFrame()
        End Set
    End Property

    Private m_ShadowColor As Color = Color.Transparent
    Public Property ShadowColor() As Color
        Get
            Return m_ShadowColor
        End Get
        Set(ByVal value As Color)
            m_ShadowColor = value : InvalidateFrame()
        End Set
    End Property

    ' BackColor as set from outside; the control shows it, the hover colour or the dimmed one.
    Private m_NormalBack As Color = SystemColors.Window
    Private m_Over, m_SettingBack As Boolean

    Private Sub ApplyBackColor()
        Dim c As Color = m_NormalBack
        If Not Enabled Then
            c = MyButton.DimColor(m_NormalBack, m_DimFactorGray)
        ElseIf m_Over Then
            c = m_BackColor_Over
        End If
        If MyBase.BackColor = c Then Return
        m_SettingBack = True
        Try
            MyBase.BackColor = c
        Finally
            m_SettingBack = False
        End Try
    End Sub

    Protected Overrides Sub OnBackColorChanged(ByVal e As EventArgs)
        If Not m_SettingBack Then
            m_NormalBack = MyBase.BackColor
            ApplyBackColor()
        End If
        MyBase.OnBackColorChanged(e)
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        m_Over = True : ApplyBackColor()
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        m_Over = False : ApplyBackColor()
        MyBase.OnMouseLeave(e)
    End Sub

    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        ApplyBackColor()
        MyBase.OnEnabledChanged(e)
    End Sub

    ' The frame lies outside the box, so the parent draws it in its own Paint.
    Private m_FrameParent As Control

    Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
        If m_FrameParent IsNot Nothing Then
            RemoveHandler m_FrameParent.Paint, AddressOf Parent_Paint
            m_FrameParent.Invalidate(FrameBounds())
        End If
        m_FrameParent = Parent
        If m_FrameParent IsNot Nothing Then
            AddHandler m_FrameParent.Paint, AddressOf Parent_Paint
            InvalidateFrame()
        End If
        MyBase.OnParentChanged(e)
    End Sub

    Private Function FrameBounds() As Rectangle
        Return New Rectangle(Left - 2, Top - 2, Width + 6, Height + 6)
    End Function

    Private Sub InvalidateFrame()
        If m_FrameParent IsNot Nothing Then m_FrameParent.Invalidate(FrameBounds())
    End Sub

    Protected Overrides Sub OnMove(ByVal e As EventArgs)
        ' The old place is cleared by the parent invalidating the whole area it had.
        If m_FrameParent IsNot Nothing Then m_FrameParent.Invalidate()
        MyBase.OnMove(e)
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        If m_FrameParent IsNot Nothing Then m_FrameParent.Invalidate()
        MyBase.OnResize(e)
    End Sub

    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        InvalidateFrame()
        MyBase.OnVisibleChanged(e)
    End Sub

    Private Sub Parent_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        If Not Visible Then Return
        Dim r As Rectangle = Rectangle.Inflate(Bounds, 1, 1)
        If m_ShadowColor.A > 0 Then
            Using b As New SolidBrush(m_ShadowColor)
                e.Graphics.FillRectangle(b, r.Left + 2, r.Bottom, r.Width, 2)
                e.Graphics.FillRectangle(b, r.Right, r.Top + 2, 2, r.Height)
            End Using
        End If
        If m_RectangleColor.A > 0 AndAlso m_RectangleStyle <> ButtonBorderStyle.None Then
            ControlPaint.DrawBorder(e.Graphics, r, m_RectangleColor, m_RectangleStyle)
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso m_FrameParent IsNot Nothing Then
            RemoveHandler m_FrameParent.Paint, AddressOf Parent_Paint
            m_FrameParent = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region

End Class
