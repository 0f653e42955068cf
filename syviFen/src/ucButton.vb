' Draws a round toggle button that keeps an on/off flag (_clicked) and a hover state (_state).
' Clicking flips the flag, and SetOn or SetOff force it without raising Clicked. Every paint clips
' the control to an ellipse, fills it, draws the border, then centres the caption. The on/off flag
' picks the fill color and Value, while hover picks the gradient direction and a text shadow. Each
' property setter except Power stores its field and calls Refresh, so the change shows at once.
Option Explicit On
Option Infer On

Imports System.ComponentModel
Imports ixdevio

Public Class ucButton

    ' declare events
    Public Event Clicked(ByVal sender As Object)
    Public Event MouseInsideButton(ByVal sender As Object)
    Public Event MouseOusideButton(ByVal sender As Object)

    ' internal storage
    Public Enum State
        Inactive
        Active
    End Enum
    Public Enum FillType
        Solid
        Gradient
    End Enum

    ''' <summary>
    ''' _clicked is the on/off flag; it feeds the fill color and Value. _state is set only by the
    ''' mouse enter and leave handlers.
    ''' </summary>
    Private _caption As String = Me.Name
    Private _clicked As Boolean = False
    Private _filloff As Color = Color.Black
    Private _fillon As Color = Color.LimeGreen
    Private _filltype As FillType = FillType.Solid
    Private _font As Font = New Font("Verdana", 12, FontStyle.Regular)
    Private _fontcolor As Color = Color.Yellow
    Private _power As Integer = 0
    Private _state As State = State.Inactive

    ' declare border items
    Private _borderWidth As Integer = 0
    Private _borderColor As Color = Color.White

    ''' <summary>
    ''' Setting MyBase.Font once keeps the base font in step at first. Because Font below Shadows
    ''' the base property, later sets change only _font, which is the one painting uses. UserPaint
    ''' with AllPaintingInWmPaint and DoubleBuffer lets all drawing happen in PaintControl without
    ''' flicker, and ResizeRedraw repaints the ellipse when the size changes.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        MyBase.Font = _font
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.DoubleBuffer Or ControlStyles.ResizeRedraw, True)
    End Sub

    ''' <summary>
    ''' Builds a new stack of label and value pairs on every read, so it reflects the fields at that
    ''' moment.
    ''' </summary>
    Public ReadOnly Property Status As lorvitroStack
        Get
            Dim data As New lorvitroStack

            data.PushStatus("Caption", _caption, 21)
            data.PushStatus("Clicked", _clicked.ToString, 21)
            data.PushStatus("Fill Off Color", _filloff.ToString, 21)
            data.PushStatus("Fill On Color", _fillon.ToString, 21)
            data.PushStatus("Fill Type", _filltype.ToString, 21)
            data.PushStatus("Font Color", _fontcolor.ToString, 21)
            data.PushStatus("Font", _font.ToString, 21)
            data.PushStatus("Power", _power.ToString, 21)
            data.PushStatus("Border Width", _borderWidth.ToString, 21)

            Return data
        End Get
    End Property

    Public Property BorderWidth As Integer
        Get
            Return _borderWidth
        End Get
        Set(value As Integer)
            _borderWidth = value
            Refresh()
        End Set
    End Property

    Public Property BorderColor As Color
        Get
            Return _borderColor
        End Get
        Set(value As Color)
            _borderColor = value
            Refresh()
        End Set
    End Property

    Public ReadOnly Property ButtonState As State
        Get
            Return _state
        End Get
    End Property

    Public Property Caption As String
        Get
            Return _caption
        End Get
        Set(ByVal value As String)
            _caption = value
            Refresh()
        End Set
    End Property

    Public Property FillOffColor As Color
        Get
            Return _filloff
        End Get
        Set(ByVal value As Color)
            _filloff = value
            Refresh()
        End Set
    End Property

    Public Property FillOnColor As Color
        Get
            Return _fillon
        End Get
        Set(ByVal value As Color)
            _fillon = value
            Refresh()
        End Set
    End Property

    Public Property FillTypeStyle As FillType
        Get
            Return _filltype
        End Get
        Set(ByVal value As FillType)
            _filltype = value
            Refresh()
        End Set
    End Property

    Public Property FontColor As Color
        Get
            Return _fontcolor
        End Get
        Set(ByVal value As Color)
            _fontcolor = value
            Refresh()
        End Set
    End Property

    Public Shadows Property Font As Font
        Get
            Return _font
        End Get
        Set(ByVal value As Font)
            _font = value
            Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Setting this changes the on/off flag directly and does not raise Clicked.
    ''' </summary>
    Public Property MouseClicked As Boolean
        Get
            Return _clicked
        End Get
        Set(ByVal value As Boolean)
            _clicked = value
            Refresh()
        End Set
    End Property

    Public Property Power As Integer
        Get
            Return _power
        End Get
        Set(ByVal value As Integer)
            _power = value
        End Set
    End Property

    ''' <summary>
    ''' When on, the result is 2 raised to Power, and when off it is 0. For example, Power 3 gives
    ''' 8. A negative Power gives a fraction that CInt rounds, so -1 gives 0.5 and then 0. A Power
    ''' of 31 or more is beyond Integer range, and CInt throws OverflowException.
    ''' </summary>
    Public ReadOnly Property Value As Integer
        Get
            If _clicked = True Then Return CInt(2 ^ _power)
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Order matters here: region, fill, border, then text. Each step draws over the one before it.
    ''' </summary>
    Protected Sub PaintControl(ByVal sender As Object, ByVal pe As PaintEventArgs) Handles Me.Paint

        ' Set smoothing modes to draw anti-aliased looking text
        pe.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        pe.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        ' Determine region of control (use entire client area)
        Dim r As New Rectangle(0, 0, Width, Height)

        ' Create path which makes up the interior of the rounded control
        Dim p As New Drawing2D.GraphicsPath

        ' Create an elliptical path
        p.AddEllipse(r)

        ' Set the region of the control to this ellipse (anything outside
        ' the ellipse will be clipped and thus invisible)
        Dim oldRegion As Region = Me.Region
        ' The region is rebuilt on every paint so it follows the current size. Everything outside
        ' the ellipse is clipped, and the replaced Region is disposed to release its handle.
        Me.Region = New Region(p)
        If oldRegion IsNot Nothing Then oldRegion.Dispose()

        ' Determine fill color of the control
        Dim c As Color
        If _clicked = True Then
            c = _fillon
        Else
            c = _filloff
        End If

        ' Fill the interior of the region which makes up the control
        If _filltype = FillType.Solid Then

            '  filling with solid color
            Using ConFillBrush As New SolidBrush(c)
                pe.Graphics.FillPath(ConFillBrush, p)
            End Using

        Else

            ' Create linear gradiant brush
            '   if control is not active use different orientation
            Dim gBrush As Drawing2D.LinearGradientBrush
            ' Gradient mode uses fixed DarkGray and White and ignores the on and off colors. While
            ' hovered, the gradient runs dark at the top left to white at the bottom right;
            ' otherwise the direction is reversed.
            If _state = State.Active Then
                gBrush = New Drawing2D.LinearGradientBrush(
                     New Point(0, 0), New Point(r.Width, r.Height),
                     Color.DarkGray, Color.White)
            Else
                gBrush = New Drawing2D.LinearGradientBrush(
                    New Point(r.Width, r.Height), New Point(0, 0),
                     Color.DarkGray, Color.White)
            End If
            Using gBrush
                pe.Graphics.FillPath(gBrush, p)
            End Using

        End If

        ' draw border
        Dim borderWidth = _borderWidth
        Dim borderColor = _borderColor
        ' When there is no border, the designer still gets a 1-pixel white dashed outline so the
        ' control's shape stays visible. At run time, no border is drawn.
        Dim isDesignMode As Boolean = (Me.DesignMode Or _
               LicenseManager.UsageMode = LicenseUsageMode.Designtime)
        Dim useDashedBorderStyle As Boolean = False
        If (borderWidth <= 0) Then
            If (isDesignMode = True) Then
                borderWidth = 1
                borderColor = Color.White
                useDashedBorderStyle = True
            End If
        End If
        If (borderWidth > 0) Then
            Using pen As New Pen(borderColor, borderWidth)
                If (useDashedBorderStyle = True) Then
                    pen.DashStyle = Drawing2D.DashStyle.Dash
                End If
                ' A pen is centred on its path, so inset by half the pen width keeps the whole
                ' stroke inside the clipped ellipse. For example, a 100x100 control with border 4
                ' draws at (2,2) with size 96x96.
                Dim x As Single = borderWidth / 2.0F

                Dim w As Single = Me.Width - borderWidth

                Dim h As Single = Me.Height - borderWidth

                pe.Graphics.DrawEllipse(pen, x, x, w, h)

            End Using

        End If

        ' Determine text drawing location
        Dim sz As SizeF = pe.Graphics.MeasureString(_caption, _font)
        ' Centres the measured caption. For example, control width 80 and text width 40 give x0 =
        ' 20.
        Dim x0 As Single = (Width - sz.Width) / 2
        Dim y0 As Single = (Height - sz.Height) / 2

        ' While hovered, a black copy is drawn first and the colored copy is drawn 1 pixel up and
        ' left over it, which gives a drop shadow.
        If _state = State.Active Then
            pe.Graphics.DrawString(_caption, _font, Brushes.Black, x0, y0)
            Using brush As New SolidBrush(_fontcolor)
                pe.Graphics.DrawString(_caption, _font, brush, x0 - 1, y0 - 1)
            End Using
        Else
            ' Draw string to screen
            Using brush As New SolidBrush(_fontcolor)
                pe.Graphics.DrawString(_caption, _font, brush, x0, y0)
            End Using
        End If

        p.Dispose()

    End Sub

    ''' <summary>
    ''' Entering marks the button Active, which changes the gradient direction and adds the text
    ''' shadow. It repaints before raising MouseInsideButton so handlers see the new look.
    ''' </summary>
    Private Sub RoundButton_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles Me.MouseEnter

        ' change state
        _state = State.Active

        ' redraw
        Me.Refresh()

        ' fire event
        RaiseEvent MouseInsideButton(Me)

    End Sub

    Private Sub RoundButton_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles Me.MouseLeave

        ' change state
        _state = State.Inactive

        ' redraw
        Me.Refresh()

        'fire event
        RaiseEvent MouseOusideButton(Me)

    End Sub

    ''' <summary>
    ''' Each click flips the on/off flag. The repaint comes before Clicked is raised, so a handler
    ''' that reads Value gets the new state.
    ''' </summary>
    Private Sub RoundControl_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseClick

        ' toggle selected state
        _clicked = Not _clicked

        ' Force redraw
        Me.Refresh()

        ' Raise the button click event
        RaiseEvent Clicked(Me)

    End Sub

    ''' <summary>
    ''' Sets the flag without raising Clicked, so a parent can update the button without starting
    ''' its own click handling.
    ''' </summary>
    Public Sub SetOff()

        ' Force the button to the off state
        _clicked = False

        ' Force redraw
        Me.Refresh()

    End Sub

    Public Sub SetOn()

        ' Force the button to the on state
        _clicked = True

        ' Force redraw
        Me.Refresh()

    End Sub

End Class
