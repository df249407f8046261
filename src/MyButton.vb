Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

''' <summary>
''' A drawn button: a shape (rounded by Corners) filled with a solid colour or a vertical blend,
''' a border, an image, a side image and the text with an optional shadow. While the mouse is over
''' it the fill is lightened by DimFactorOver; while it is pressed it takes the "Checked" fill.
''' ClickButtonArea is raised when a press and its release both fall inside the shape, or on
''' Space / Enter while it has the focus.
''' </summary>
Public Class MyButton
    Inherits Control

    ''' <summary>
    ''' Solid fills the shape with ColorFillSolid (or ColorFillSolidChecked while pressed).
    ''' LinearVertical uses the blend items instead, but FillBrush falls back to the solid colour
    ''' when the blend gives Nothing.
    ''' </summary>
    Public Enum eFillType
        Solid
        LinearVertical
    End Enum

    Public Enum eShape
        Rectangle
    End Enum

    ''' <summary>Corner radii in pixels. All sets the four corners at once.</summary>
    Public Class cCorners
        ''' <summary>
        ''' Set by MyButton's constructor so that Changed can repaint the button as soon as any
        ''' radius is edited. While it is Nothing, a change is stored but only shows at the next
        ''' repaint.
        ''' </summary>
        Friend Owner As Control
        Private m_UL, m_UR, m_LL, m_LR As Short
        Public Property All() As Short
            Get
                ' All reports a radius only when the four corners agree. For example, radii
                ' 4,4,4,6 read as -1. Setting All to -1 is harmless when drawing, because
                ' ShapePath clamps each radius to 0 or more.
                If m_UL = m_UR AndAlso m_UL = m_LL AndAlso m_UL = m_LR Then Return m_UL
                Return -1
            End Get
            Set(ByVal value As Short)
                m_UL = value : m_UR = value : m_LL = value : m_LR = value : Changed()
            End Set
        End Property
        Public Property UpperLeft() As Short
            Get
                Return m_UL
            End Get
            Set(ByVal value As Short)
                m_UL = value : Changed()
            End Set
        End Property
        Public Property UpperRight() As Short
            Get
                Return m_UR
            End Get
            Set(ByVal value As Short)
                m_UR = value : Changed()
            End Set
        End Property
        Public Property LowerLeft() As Short
            Get
                Return m_LL
            End Get
            Set(ByVal value As Short)
                m_LL = value : Changed()
            End Set
        End Property
        Public Property LowerRight() As Short
            Get
                Return m_LR
            End Get
            Set(ByVal value As Short)
                m_LR = value : Changed()
            End Set
        End Property
        ''' <summary>
        ''' Every radius setter ends here, so any edit repaints the owner.
        ''' </summary>
        Private Sub Changed()
            If Owner IsNot Nothing Then Owner.Invalidate()
        End Sub
    End Class

    ''' <summary>
    ''' Centre and focus of a path gradient, as fractions of the size. Kept for the designer: the
    ''' two fill types drawn here do not use them.
    ''' </summary>
    Public Class cFocalPoints
        ''' <summary>
        ''' Both centre coordinates default to 0.5, the middle of the size. The focus coordinates
        ''' default to 0.
        ''' </summary>
        Public Property CenterPtX() As Single = 0.5F
        Public Property CenterPtY() As Single = 0.5F
        Public Property FocusPtX() As Single
        Public Property FocusPtY() As Single
    End Class

    Public Event ClickButtonArea As EventHandler

    ''' <summary>
    ''' The field is read-only and exposed with Content serialization. The designer therefore writes
    ''' into this same object instead of replacing it, which keeps its Owner link intact.
    ''' </summary>
    Private ReadOnly m_Corners As New cCorners
    Private ReadOnly m_FocalPoints As New cFocalPoints
    Private ReadOnly m_FocalPointsChecked As New cFocalPoints
    ''' <summary>
    ''' m_Over follows mouse enter and leave. m_Pressed is true only while a left press is held
    ''' inside the shape. FillBrush and OnPaint read both flags to choose the fill, the hover
    ''' dimming and the text offset.
    ''' </summary>
    Private m_Over, m_Pressed As Boolean

    Public Sub New()
        ' OnPaint draws every pixel itself, so user painting plus double buffering avoid flicker.
        ' ResizeRedraw is needed because the shape depends on the size. Selectable lets the button
        ' take focus, so the key handlers and the focus rectangle can work.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or _
                 ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
        ' Links the corners back to this control so their setters can invalidate it.
        m_Corners.Owner = Me
        Size = New Size(96, 24)
    End Sub

#Region "Designer properties"
    ' Each setter repaints; the values are only read in OnPaint.
    Private m_BorderColor As Color = Color.DimGray
    Public Property BorderColor() As Color
        Get
            Return m_BorderColor
        End Get
        Set(ByVal value As Color)
            m_BorderColor = value : Invalidate()
        End Set
    End Property

    Private m_FillType As eFillType = eFillType.LinearVertical
    Public Property FillType() As eFillType
        Get
            Return m_FillType
        End Get
        Set(ByVal value As eFillType)
            m_FillType = value : Invalidate()
        End Set
    End Property

    Private m_FillTypeChecked As eFillType = eFillType.LinearVertical
    Public Property FillTypeChecked() As eFillType
        Get
            Return m_FillTypeChecked
        End Get
        Set(ByVal value As eFillType)
            m_FillTypeChecked = value : Invalidate()
        End Set
    End Property

    Private m_ColorFillBlend As New cBlendItems
    Public Property ColorFillBlend() As cBlendItems
        Get
            Return m_ColorFillBlend
        End Get
        Set(ByVal value As cBlendItems)
            m_ColorFillBlend = value : Invalidate()
        End Set
    End Property

    Private m_ColorFillBlendChecked As New cBlendItems
    Public Property ColorFillBlendChecked() As cBlendItems
        Get
            Return m_ColorFillBlendChecked
        End Get
        Set(ByVal value As cBlendItems)
            m_ColorFillBlendChecked = value : Invalidate()
        End Set
    End Property

    Private m_ColorFillSolid As Color = SystemColors.Control
    Public Property ColorFillSolid() As Color
        Get
            Return m_ColorFillSolid
        End Get
        Set(ByVal value As Color)
            m_ColorFillSolid = value : Invalidate()
        End Set
    End Property

    Private m_ColorFillSolidChecked As Color = SystemColors.Control
    Public Property ColorFillSolidChecked() As Color
        Get
            Return m_ColorFillSolidChecked
        End Get
        Set(ByVal value As Color)
            m_ColorFillSolidChecked = value : Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Content visibility makes the designer serialize the four radii of this read-only object,
    ''' instead of trying to assign a new one.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property Corners() As cCorners
        Get
            Return m_Corners
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property FocalPoints() As cFocalPoints
        Get
            Return m_FocalPoints
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property FocalPointsChecked() As cFocalPoints
        Get
            Return m_FocalPointsChecked
        End Get
    End Property

    ''' <summary>Designer handles for the focal points; kept, not drawn.</summary>
    Public Property CenterPtTracker() As New DesignerRectTracker
    Public Property FocusPtTracker() As New DesignerRectTracker

    ''' <summary>Added to each RGB channel of the fill while the mouse is over (negative darkens).</summary>
    Public Property DimFactorOver() As Integer

    Private m_Shape As eShape = eShape.Rectangle
    Public Property Shape() As eShape
        Get
            Return m_Shape
        End Get
        Set(ByVal value As eShape)
            m_Shape = value : Invalidate()
        End Set
    End Property

    Private m_TextShadow As Color = Color.Transparent
    Public Property TextShadow() As Color
        Get
            Return m_TextShadow
        End Get
        Set(ByVal value As Color)
            m_TextShadow = value : Invalidate()
        End Set
    End Property

    Private m_TextAlign As ContentAlignment = ContentAlignment.MiddleCenter
    Public Property TextAlign() As ContentAlignment
        Get
            Return m_TextAlign
        End Get
        Set(ByVal value As ContentAlignment)
            m_TextAlign = value : Invalidate()
        End Set
    End Property

    Private m_TextMargin As Padding
    Public Property TextMargin() As Padding
        Get
            Return m_TextMargin
        End Get
        Set(ByVal value As Padding)
            m_TextMargin = value : Invalidate()
        End Set
    End Property

    Private m_Image As Image
    Public Property Image() As Image
        Get
            Return m_Image
        End Get
        Set(ByVal value As Image)
            m_Image = value : Invalidate()
        End Set
    End Property

    Private m_ImageAlign As ContentAlignment = ContentAlignment.MiddleCenter
    Public Property ImageAlign() As ContentAlignment
        Get
            Return m_ImageAlign
        End Get
        Set(ByVal value As ContentAlignment)
            m_ImageAlign = value : Invalidate()
        End Set
    End Property

    Private m_ImageSize As New Size(16, 16)
    Public Property ImageSize() As Size
        Get
            Return m_ImageSize
        End Get
        Set(ByVal value As Size)
            m_ImageSize = value : Invalidate()
        End Set
    End Property

    Private m_SideImage As Image
    Public Property SideImage() As Image
        Get
            Return m_SideImage
        End Get
        Set(ByVal value As Image)
            m_SideImage = value : Invalidate()
        End Set
    End Property

    Private m_SideImageAlign As ContentAlignment = ContentAlignment.MiddleLeft
    Public Property SideImageAlign() As ContentAlignment
        Get
            Return m_SideImageAlign
        End Get
        Set(ByVal value As ContentAlignment)
            m_SideImageAlign = value : Invalidate()
        End Set
    End Property

    Private m_SideImageSize As New Size(32, 32)
    Public Property SideImageSize() As Size
        Get
            Return m_SideImageSize
        End Get
        Set(ByVal value As Size)
            m_SideImageSize = value : Invalidate()
        End Set
    End Property

    ''' <summary>Index into an image list; there is none here, so it is only kept.</summary>
    Public Property ImageIndex() As Integer = -1

    ''' <summary>Kept for the designer: Image and SideImage are drawn at their own alignments.</summary>
    Public Property TextImageRelation() As TextImageRelation = TextImageRelation.ImageAboveText
#End Region

#Region "Painting"
    ''' <summary>Adds f to each RGB channel, clamped to 0..255; alpha is kept.</summary>
    Friend Shared Function DimColor(ByVal c As Color, ByVal f As Integer) As Color
        ' A colour with alpha 0 is returned untouched, since dimming it would show nothing.
        ' Example: (200,250,10) with f = 20 gives (220,255,30), because the green channel is
        ' clamped at 255.
        If f = 0 OrElse c.A = 0 Then Return c
        Return Color.FromArgb(c.A, Math.Max(0, Math.Min(255, c.R + f)), Math.Max(0, Math.Min(255, c.G + f)), Math.Max(0, Math.Min(255, c.B + f)))
    End Function

    ''' <summary>The outline of the shape inside r, with each corner rounded by its radius.</summary>
    Private Function ShapePath(ByVal r As Rectangle) As GraphicsPath
        Dim p As New GraphicsPath
        ' Each radius is limited to half the shorter side, so arcs on the same side never overlap.
        ' For a 96×24 button, r is 95×23, lim is 11, and a radius of 15 draws as 11.
        Dim lim As Integer = Math.Min(r.Width, r.Height) \ 2
        Dim ul As Integer = Math.Max(0, Math.Min(lim, m_Corners.UpperLeft))
        Dim ur As Integer = Math.Max(0, Math.Min(lim, m_Corners.UpperRight))
        Dim lr As Integer = Math.Max(0, Math.Min(lim, m_Corners.LowerRight))
        Dim ll As Integer = Math.Max(0, Math.Min(lim, m_Corners.LowerLeft))
        ' The corners are added clockwise from the upper left, with arcs at 180°, 270°, 0° and
        ' 90°. GraphicsPath joins consecutive segments with straight edges. A zero radius adds a
        ' zero-length line, which gives a square corner at that exact point.
        If ul > 0 Then p.AddArc(r.Left, r.Top, ul * 2, ul * 2, 180, 90) Else p.AddLine(r.Left, r.Top, r.Left, r.Top)
        If ur > 0 Then p.AddArc(r.Right - ur * 2, r.Top, ur * 2, ur * 2, 270, 90) Else p.AddLine(r.Right, r.Top, r.Right, r.Top)
        If lr > 0 Then p.AddArc(r.Right - lr * 2, r.Bottom - lr * 2, lr * 2, lr * 2, 0, 90) Else p.AddLine(r.Right, r.Bottom, r.Right, r.Bottom)
        If ll > 0 Then p.AddArc(r.Left, r.Bottom - ll * 2, ll * 2, ll * 2, 90, 90) Else p.AddLine(r.Left, r.Bottom, r.Left, r.Bottom)
        ' Closing the figure draws the left edge from the lower-left corner back to the start.
        p.CloseFigure()
        Return p
    End Function

    Private Function FillBrush(ByVal r As Rectangle) As Brush
        ' While pressed, the Checked fill type, blend and solid colour are used. Hover dimming
        ' applies only when the button is enabled, so a disabled button never lightens under the
        ' mouse.
        Dim ft As eFillType = If(m_Pressed, m_FillTypeChecked, m_FillType)
        Dim dimf As Integer = If(m_Over AndAlso Enabled, DimFactorOver, 0)
        Dim cb As ColorBlend = Nothing
        ' A solid fill type leaves cb as Nothing. So does a blend whose items have no colours. In
        ' both cases the fill comes out as a solid brush.
        If ft = eFillType.LinearVertical Then
            Dim items As cBlendItems = If(m_Pressed, m_ColorFillBlendChecked, m_ColorFillBlend)
            If items IsNot Nothing Then cb = items.ToColorBlend()
        End If
        If cb Is Nothing Then
            Return New SolidBrush(DimColor(If(m_Pressed, m_ColorFillSolidChecked, m_ColorFillSolid), dimf))
        End If
        ' ToColorBlend builds a new ColorBlend on each call, so dimming these colours leaves the
        ' stored blend items unchanged.
        For i As Integer = 0 To cb.Colors.Length - 1
            cb.Colors(i) = DimColor(cb.Colors(i), dimf)
        Next
        ' One pixel larger than the shape, so the first and last rows do not wrap around.
        Dim br As New LinearGradientBrush(New Rectangle(r.X, r.Y - 1, Math.Max(1, r.Width), r.Height + 2), Color.Black, Color.White, LinearGradientMode.Vertical)
        ' The interpolation colours replace the black and white given to the constructor. GDI+
        ' requires their positions to start at 0 and end at 1, which ToColorBlend ensures.
        br.InterpolationColors = cb
        Return br
    End Function

    ''' <summary>
    ''' Places a rectangle of size sz inside area. Left and top are the defaults, and the Select
    ''' blocks move it for centre, right, middle and bottom. Example: a 96×24 area with a 16×16
    ''' image centred in the middle gives x = 40, y = 4.
    ''' </summary>
    Private Shared Function AlignedRect(ByVal area As Rectangle, ByVal sz As Size, ByVal al As ContentAlignment) As Rectangle
        Dim x As Integer = area.Left, y As Integer = area.Top
        Select Case al
            Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                x = area.Left + (area.Width - sz.Width) \ 2
            Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight
                x = area.Right - sz.Width
        End Select
        Select Case al
            Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                y = area.Top + (area.Height - sz.Height) \ 2
            Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                y = area.Bottom - sz.Height
        End Select
        Return New Rectangle(New Point(x, y), sz)
    End Function

    ''' <summary>
    ''' Maps a ContentAlignment to horizontal and vertical string alignment. The caller disposes the
    ''' returned StringFormat.
    ''' </summary>
    Private Shared Function TextFormat(ByVal al As ContentAlignment) As StringFormat
        Dim sf As New StringFormat
        Select Case al
            Case ContentAlignment.TopLeft, ContentAlignment.MiddleLeft, ContentAlignment.BottomLeft : sf.Alignment = StringAlignment.Near
            Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight : sf.Alignment = StringAlignment.Far
            Case Else : sf.Alignment = StringAlignment.Center
        End Select
        Select Case al
            Case ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight : sf.LineAlignment = StringAlignment.Near
            Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight : sf.LineAlignment = StringAlignment.Far
            Case Else : sf.LineAlignment = StringAlignment.Center
        End Select
        Return sf
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        ' The rectangle is one pixel smaller than the client area, so the right and bottom edges
        ' of the border pen stay visible. A control 1 pixel wide or high draws nothing at all, not
        ' even text.
        Dim r As New Rectangle(0, 0, Width - 1, Height - 1)
        If r.Width < 1 OrElse r.Height < 1 Then Return
        g.SmoothingMode = SmoothingMode.AntiAlias
        ' The path and brush are both created per paint and disposed at the end of this block.
        Using path As GraphicsPath = ShapePath(r), br As Brush = FillBrush(r)
            g.FillPath(br, path)
            ' A fully transparent border colour skips drawing the border.
            If m_BorderColor.A > 0 Then
                Using pn As New Pen(m_BorderColor)
                    g.DrawPath(pn, path)
                End Using
            End If
        End Using
        ' Antialiasing is turned back off, so it applies only to the fill and border, not to the
        ' images or text.
        g.SmoothingMode = SmoothingMode.Default
        ' The side image is drawn before the main image and the text, so both can overlap it. Both
        ' images are aligned in the whole client area and ignore TextMargin.
        If m_SideImage IsNot Nothing Then g.DrawImage(m_SideImage, AlignedRect(ClientRectangle, m_SideImageSize, m_SideImageAlign))
        If m_Image IsNot Nothing Then g.DrawImage(m_Image, AlignedRect(ClientRectangle, m_ImageSize, m_ImageAlign))
        If Text <> "" Then
            ' The text area is the client size minus TextMargin. Moving it 1 pixel right and down
            ' while pressed gives a sunken look.
            Dim tr As New Rectangle(m_TextMargin.Left, m_TextMargin.Top, Width - m_TextMargin.Horizontal, Height - m_TextMargin.Vertical)
            If m_Pressed Then tr.Offset(1, 1)
            Using sf As StringFormat = TextFormat(m_TextAlign)
                If m_TextShadow.A > 0 Then
                    Using sb As New SolidBrush(m_TextShadow)
                        ' The shadow is the same text, drawn 1 pixel right and down, underneath
                        ' the real text.
                        g.DrawString(Text, Font, sb, New Rectangle(tr.X + 1, tr.Y + 1, tr.Width, tr.Height), sf)
                    End Using
                End If
                Using tb As New SolidBrush(If(Enabled, ForeColor, SystemColors.GrayText))
                    g.DrawString(Text, Font, tb, tr, sf)
                End Using
            End Using
        End If
        ' The focus rectangle sits 3 pixels inside the edge. It shows only when Windows asks for
        ' focus cues.
        If Focused AndAlso ShowFocusCues Then ControlPaint.DrawFocusRectangle(g, Rectangle.Inflate(ClientRectangle, -3, -3))
        MyBase.OnPaint(e)
    End Sub

    ''' <summary>
    ''' The text is drawn only in OnPaint, so a new text needs a repaint to show.
    ''' </summary>
    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        Invalidate()
        MyBase.OnTextChanged(e)
    End Sub
#End Region

#Region "Mouse and keys"
    ''' <summary>
    ''' Hit-testing uses the same rectangle and path as OnPaint. A click in a rounded-off corner
    ''' therefore misses, exactly as it looks.
    ''' </summary>
    Private Function InShape(ByVal pt As Point) As Boolean
        Using path As GraphicsPath = ShapePath(New Rectangle(0, 0, Width - 1, Height - 1))
            Return path.IsVisible(pt)
        End Using
    End Function

    Private Sub OnClickButtonArea()
        RaiseEvent ClickButtonArea(Me, EventArgs.Empty)
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        m_Over = True : Invalidate()
        MyBase.OnMouseEnter(e)
    End Sub

    ''' <summary>
    ''' Leaving the control also drops a pending press, so releasing the mouse afterwards raises no
    ''' click.
    ''' </summary>
    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        m_Over = False : m_Pressed = False : Invalidate()
        MyBase.OnMouseLeave(e)
    End Sub

    ''' <summary>
    ''' Only a left press inside the shape starts a press. Taking focus here makes Space and Enter,
    ''' and the focus rectangle, follow the last clicked button.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Left AndAlso InShape(e.Location) Then
            If CanFocus Then Focus()
            m_Pressed = True : Invalidate()
        End If
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        ' A press dragged out of the shape no longer counts, and counts again when it comes back.
        If e.Button = MouseButtons.Left AndAlso Capture Then
            ' While the mouse is captured, this toggles m_Pressed as the pointer crosses the shape
            ' edge. It repaints only when the state actually changes.
            Dim inside As Boolean = InShape(e.Location)
            If inside <> m_Pressed Then m_Pressed = inside : Invalidate()
        End If
        MyBase.OnMouseMove(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        ' The press state is saved before being cleared. A click then needs the press to still
        ' count and the release to fall inside the shape.
        Dim wasPressed As Boolean = m_Pressed
        m_Pressed = False : Invalidate()
        If e.Button = MouseButtons.Left AndAlso wasPressed AndAlso InShape(e.Location) Then OnClickButtonArea()
        MyBase.OnMouseUp(e)
    End Sub

    ''' <summary>
    ''' The click is raised on key release. It fires for every Space or Enter released while the
    ''' button has focus, with no matching key-down required.
    ''' </summary>
    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Space OrElse e.KeyCode = Keys.Enter Then
            e.Handled = True : OnClickButtonArea()
        End If
        MyBase.OnKeyUp(e)
    End Sub

    ''' <summary>
    ''' Gaining or losing focus repaints so the focus rectangle appears or disappears.
    ''' </summary>
    Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
        Invalidate() : MyBase.OnGotFocus(e)
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
        Invalidate() : MyBase.OnLostFocus(e)
    End Sub

    ''' <summary>
    ''' Enabled controls the text colour (grey when disabled) and whether hover dimming applies, so
    ''' a change needs a repaint.
    ''' </summary>
    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        Invalidate() : MyBase.OnEnabledChanged(e)
    End Sub
#End Region

End Class

''' <summary>
''' A designer handle: a rectangle and whether it is being dragged. The designer stores the
''' rectangle in Form2.resx.
''' </summary>
Public Class DesignerRectTracker
    Public Property IsActive() As Boolean
    Public Property TrackerRectangle() As RectangleF
End Class

''' <summary>
''' The colours of a blend and their positions from 0 (top) to 1 (bottom), as the designer writes
''' them.
''' </summary>
Public Class cBlendItems
    ''' <summary>
    ''' The default blend runs from white at the top to silver at the bottom.
    ''' </summary>
    Public Property iColor() As Color() = New Color() {Color.White, Color.Silver}
    Public Property iPoint() As Single() = New Single() {0.0F, 1.0F}

    ''' <summary>
    ''' The blend as GDI+ wants it: pairs sorted by position, clamped to 0..1, starting at 0 and
    ''' ending at 1. Nothing when there are no colours.
    ''' </summary>
    Friend Function ToColorBlend() As ColorBlend
        ' Returning Nothing here makes FillBrush use the solid colour instead.
        If iColor Is Nothing OrElse iColor.Length = 0 Then Return Nothing
        Dim ptrs As New List(Of cblPointer)
        For i As Integer = 0 To iColor.Length - 1
            ' Missing positions spread the colours evenly.
            Dim pos As Single = If(iPoint IsNot Nothing AndAlso i < iPoint.Length, iPoint(i), If(iColor.Length = 1, 0.0F, CSng(i / (iColor.Length - 1))))
            ' A NaN position must be replaced first, because Math.Max and Math.Min would pass NaN
            ' through unclamped.
            If Single.IsNaN(pos) Then pos = 0.0F
            ptrs.Add(New cblPointer(Math.Max(0.0F, Math.Min(1.0F, pos)), iColor(i), False))
        Next
        ' The pairs are ordered by position, because GDI+ needs positions in ascending order.
        ptrs.Sort(Function(a, b) a.pPos.CompareTo(b.pPos))
        ' Missing end stops copy the nearest colour. Example: red at 0.2 and blue at 0.7 become
        ' four stops, red at 0, red at 0.2, blue at 0.7 and blue at 1. So the band above 0.2 is
        ' solid red and the band below 0.7 is solid blue.
        If ptrs(0).pPos > 0.0F Then ptrs.Insert(0, New cblPointer(0.0F, ptrs(0).pColor, False))
        If ptrs(ptrs.Count - 1).pPos < 1.0F Then ptrs.Add(New cblPointer(1.0F, ptrs(ptrs.Count - 1).pColor, False))
        ' The ColorBlend's Colors and Positions arrays are sized to the final stop count,
        ' including any inserted end stops.
        Dim cb As New ColorBlend(ptrs.Count)
        For i As Integer = 0 To ptrs.Count - 1
            cb.Colors(i) = ptrs(i).pColor
            cb.Positions(i) = ptrs(i).pPos
        Next
        Return cb
    End Function
End Class
