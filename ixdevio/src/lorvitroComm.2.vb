Partial Public MustInherit Class lorvitroComm
    Inherits lorvitroBase


    ''' <summary>
    ''' The values are compared numerically with message severities and with each other, so they
    ''' must stay ascending from Normal to Trace.
    ''' </summary>
    Public Enum eDiagMode
        ' server mode constant for lorvitro_comm
        dmNormal = 4            'critical or error severity information only
        dmVerbose = 8           'verbose information about the status of the server
        dmTrace = 16            'trace information including internal tasks (like pipe eventing)
    End Enum

    Public Enum eDiagType
        dtLogClient = 0         'diagnostic route for the log client
        dtClient = 1            'diagnostic route for a client that routes only to events
        dtServer = 2            'diagnostic route for the server that only routes to events
    End Enum

    ''' <summary>
    ''' XmlSerializer writes enum members by name, so renaming a member breaks exchange with the
    ''' other processes.
    ''' </summary>
    Public Enum eMediaState
        Undefined = 0
        Stopped = 1
        Paused = 2
        Playing = 3
        ScanForward = 4
        ScanReverse = 5
        Buffering = 6
        Waiting = 7
        MediaEnded = 8
        Transitioning = 9
        Ready = 10
        Reconnecting = 11
    End Enum

    ''' <summary>
    ''' Sent by name in Command, so names must match on both sides of the pipe; the numbers are not
    ''' sent.
    ''' </summary>
    Public Enum eStdCommand
        cStatus = 0
        cControlMode = 1
        cReposition = 2         'xeq move xeq window to specified position
        cReady = 3
        cActivate = 4
        cExit = 5
        cMinimize = 6
        cUser = 7

    End Enum

    Public Enum eStdReqType
        rqCommand = 0
        rqDeviceCues = 1
        rqScene = 2

    End Enum
    Public Enum eStdRspType
        rsCommand = 0
        rsMedia = 1
        rsMessage = 2

    End Enum
End Class
