' Shows an integer as eight toggle buttons, one per bit from 1 to 128. Setting Value switches each
' button with SetOn or SetOff, which raise no events. A user click on any button recomputes the
' value from the buttons and raises Clicked with it.
Option Explicit On
Option Infer On


Public Class ucEffect

    Private _value As Integer

    Event Clicked(ByVal value As Integer)

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Each mask test is nonzero when its bit is set. For example, 5 turns on buttons 1 and 3 and
    ''' turns the rest off. Bits above 128 light no button but are still kept in _value.
    ''' </summary>
    Public Property Value As Integer
        Get
            Return _value
        End Get
        Set(ByVal value As Integer)

            ' check value and set buttons as needed
            ' without generating events
            ' calculate button values
            If (value And 1) Then
                ucButton1.SetOn()
            Else
                ucButton1.SetOff()
            End If
            If (value And 2) Then
                ucButton2.SetOn()
            Else
                ucButton2.SetOff()
            End If
            If (value And 4) Then
                ucButton3.SetOn()
            Else
                ucButton3.SetOff()
            End If
            If (value And 8) Then
                ucButton4.SetOn()
            Else
                ucButton4.SetOff()
            End If
            If (value And 16) Then
                ucButton5.SetOn()
            Else
                ucButton5.SetOff()
            End If
            If (value And 32) Then
                ucButton6.SetOn()
            Else
                ucButton6.SetOff()
            End If
            If (value And 64) Then
                ucButton7.SetOn()
            Else
                ucButton7.SetOff()
            End If
            If (value And 128) Then
                ucButton8.SetOn()
            Else
                ucButton8.SetOff()
            End If


            ' set value
            _value = value

        End Set
    End Property

    ''' <summary>
    ''' Sums each button's Value, which is 2 raised to that button's Power when it is on. So the
    ''' total matches the setter's bits only if the buttons' powers are 0 through 7 in order.
    ''' </summary>
    Private Sub CalcValue()

        _value = ucButton1.Value + ucButton2.Value + ucButton3.Value + ucButton4.Value +
            ucButton5.Value + ucButton6.Value + ucButton7.Value + ucButton8.Value
        RaiseEvent Clicked(_value)
    End Sub

    Private Sub Button_Clicked(ByVal sender As Object) Handles ucButton1.Clicked,
    ucButton2.Clicked, ucButton3.Clicked, ucButton4.Clicked, ucButton5.Clicked,
    ucButton6.Clicked, ucButton7.Clicked, ucButton8.Clicked

        CalcValue()

    End Sub

    Private Sub lorvitroSceneLEDH_Resize(sender As Object, e As EventArgs) Handles Me.Resize

    End Sub

End Class
