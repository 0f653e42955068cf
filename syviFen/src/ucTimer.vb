''' <summary>
''' Declares a timer control with an elapsed or countdown mode, whose write-only StartTime is kept
''' in _starttime and whose Start method is browsable.
''' </summary>
Public Class ucTimer
    Public Enum TimerType
        eElapsed
        eCountdown
    End Enum
    ' user props
    <System.ComponentModel.Browsable(True)>
    WriteOnly Property StartTime As Int16
        Set(value As Int16)
            _starttime = value
        End Set
    End Property

    Private _starttime As Int16
    ' internal
    Private _current As Int16
    Private _type As TimerType
    ' methods
    <System.ComponentModel.Browsable(True)>
    Public Sub Start()

    End Sub

End Class
