' Holds where an item sits on screen: a position and size in percent, plus drift and z-order, with
' allowed ranges, defaults and prompt texts as constants. The array constructor and CommandString
' use the same field order, x,y,width,height,drift,zorder. Splitting CommandString's output on
' commas and reading it back with startIndex 0 therefore gives the same layout. Validate checks
' each value against its range and reports every violation in one pass; CameraCue calls it from
' its own validation.
Imports System.Drawing
Imports System.Xml.Serialization

<XmlRoot("Layout")>
Public Class clsLayout
    Inherits lorvitroXMLBase


    ''' <summary>
    ''' Position and size share this range in percent, and both ends are allowed.
    ''' </summary>
    Public Const MIN_PERCENT As Integer = 1
    Public Const MAX_PERCENT As Integer = 100

    Public Const DEFAULT_POS As Integer = 1
    Public Const DEFAULT_SIZE As Integer = 100

    ''' <summary>
    ''' Drift may be 0, unlike position and size.
    ''' </summary>
    Public Const MIN_DRIFT As Integer = 0
    Public Const MAX_DRIFT As Integer = 100
    Public Const DEFAULT_DRIFT As Integer = 0

    ''' <summary>
    ''' Z-order runs from 1 to 10, both ends included.
    ''' </summary>
    Public Const MIN_ZORDER As Integer = 1
    Public Const MAX_ZORDER As Integer = 10
    Public Const DEFAULT_ZORDER As Integer = 1

    Public Const PROMPT_X As String = "Layout X Position (%)"
    Public Const PROMPT_Y As String = "Layout Y Position (%)"
    Public Const PROMPT_WIDTH As String = "Layout Width (%)"
    Public Const PROMPT_HEIGHT As String = "Layout Height (%)"
    Public Const PROMPT_DRIFT As String = "Layout Drift"
    Public Const PROMPT_ZORDER As String = "Layout Z-Order"

    Public Const XMLHEADER As String = "Layout"
    Public Const XMLSUFFIX As String = ".Layout.xml"

    '  Point is a percentage from top left of current zone 1%-100%
    '  Size is the percentage of screen to use as maximum size 1%-100%
    '    the contents of a camera is scaled to fit within the percentage size

    Public Overrides Function Validate(validatetype As eValidateType) As Boolean
        ' Errors gather in msgs. On failure lorvitroMessages is cleared and refilled from msgs, so
        ' anything not stored here is not reported. On success lorvitroMessages is left as it was.
        Dim msgs As lorvitroMessages = ValidationMessages(Me.GetType.Name)

        Dim valid As Boolean = False
        Select Case validatetype
            Case eValidateType.Shallow
                valid = True
                If Not MyBase.Validate(eValidateType.Shallow) Then
                    valid = False
                    msgs.Store(lorvitroMessages)
                End If
                ' Each range check adds its own message. For example, a size of 0x50 and a
                ' position of (101, 5) produce two errors from one call.
                If Size.Width < MIN_PERCENT OrElse Size.Width > MAX_PERCENT OrElse
                    Size.Height < MIN_PERCENT OrElse Size.Height > MAX_PERCENT Then

                    valid = False
                    msgs.Store(String.Format("Invalid layout size ({0}x{1}). Width and Height must be between {2}% and {3}%.", Size.Width, Size.Height, MIN_PERCENT, MAX_PERCENT), lorvitroMessages.lorvitroMessage.eSeverity.msError)
                End If
                If Point.X < MIN_PERCENT OrElse Point.X > MAX_PERCENT OrElse
                    Point.Y < MIN_PERCENT OrElse Point.Y > MAX_PERCENT Then

                    valid = False
                    msgs.Store(String.Format("Layout position ({0}, {1}) must be between {2}% and {3}%.", Point.X, Point.Y, MIN_PERCENT, MAX_PERCENT), lorvitroMessages.lorvitroMessage.eSeverity.msError)
                End If
                If Drift < MIN_DRIFT OrElse Drift > MAX_DRIFT Then
                    valid = False
                    msgs.Store(String.Format("Drift ({0}) must be between {1} and {2}.", Drift, MIN_DRIFT, MAX_DRIFT), lorvitroMessages.lorvitroMessage.eSeverity.msError)
                End If
                If ZOrder < MIN_ZORDER OrElse ZOrder > MAX_ZORDER Then
                    valid = False
                    msgs.Store(String.Format("ZOrder ({0}) must be between {1} and {2}.", ZOrder, MIN_ZORDER, MAX_ZORDER), lorvitroMessages.lorvitroMessage.eSeverity.msError)
                End If

            ' Deep validation runs only the base class check; the ranges are not checked again.
            Case eValidateType.Deep
                valid = True
                If Not MyBase.Validate(eValidateType.Deep) Then
                    valid = False
                    msgs.Store(lorvitroMessages)
                End If
        End Select
        If Not valid Then
            lorvitroMessages.Clear()
            lorvitroMessages.Store(msgs)
        End If
        Return valid
    End Function

    <XmlElement("Point", Order:=1)>
    Public Property Point As Point

    <XmlElement("Size", Order:=2)>
    Public Property Size As Size

    <XmlElement("Drift", Order:=3)>
    Public Property Drift As Integer

    <XmlElement("ZOrder", Order:=4)>
    Public Property ZOrder As Integer

    ''' <summary>
    ''' The defaults are position (1,1), size 100x100, drift 0 and z-order 1. All of them lie inside
    ''' the ranges Validate checks.
    ''' </summary>
    Public Sub New()
        Point = New Point(DEFAULT_POS, DEFAULT_POS)
        Size = New Size(DEFAULT_SIZE, DEFAULT_SIZE)
        Drift = DEFAULT_DRIFT
        ZOrder = DEFAULT_ZORDER
    End Sub

    ''' <summary>
    ''' Values are stored as given, not clamped; out-of-range values are caught only by Validate.
    ''' </summary>
    Public Sub New(point As Point, size As Size, drift As Integer, zOrder As Integer)
        Me.New()
        Me.Point = point
        Me.Size = size
        Me.Drift = drift
        Me.ZOrder = zOrder
    End Sub

    ''' <summary>
    ''' Reads six fields from startIndex onward and ignores any after them. CameraCue passes
    ''' startIndex 1, so ["Stage","10","20","50","40","0","2"] gives position (10,20), size 50x40,
    ''' drift 0 and z-order 2. With a null array or too few fields the defaults stay, and a field
    ''' that is not numeric makes CInt throw.
    ''' </summary>
    Public Sub New(parts() As String, startIndex As Integer)
        Me.New()
        If parts IsNot Nothing AndAlso parts.Length >= startIndex + 6 Then
            Me.Point = New Point(CInt(parts(startIndex)), CInt(parts(startIndex + 1)))
            Me.Size = New Size(CInt(parts(startIndex + 2)), CInt(parts(startIndex + 3)))
            Me.Drift = CInt(parts(startIndex + 4))
            Me.ZOrder = CInt(parts(startIndex + 5))
        End If
    End Sub

    Public Function CommandString() As String
        ' The default layout gives "1,1,100,100,0,1".
        Return $"{Point.X},{Point.Y},{Size.Width},{Size.Height},{Drift},{ZOrder}"
    End Function

    <XmlIgnore()>
    Public Overrides ReadOnly Property Status As lorvitroMessages
        Get
            Dim msgs As lorvitroMessages = StatusMessages(Me.GetType.Name)
            ' All four fields go on one status line titled "Layout".
            msgs.StoreTitled(XMLHEADER, $"Point=({Point.X}, {Point.Y}), Size=({Size.Width}, {Size.Height}), Drift={Drift}, ZOrder={ZOrder}")
            Return msgs
        End Get
    End Property

End Class
