' Defines the support-level enum for frmShow, where 0 means no support and values 1 to 44 run
' without gaps in blocks for log, audio/video, countdown, switch, show, sheet, chord, DMX and
' Helios.
Imports System.IO.Compression
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Menu
Imports djsGlobal
Imports djsGlobal.global_proc
Imports djsUC
Imports DMX
Imports Invert7
Imports Microsoft.VisualBasic.Logging
Imports Velopack
Imports Velopack.Locators

Partial Public Class frmShow
    Inherits System.Windows.Forms.Form

#Region "Definições do forms"
    'Enum para verificar qual nível de suporte está selecionado
    Public Enum eSupportType
        'NONE SUPPORT
        stNone = 0

        'LogFile
        stcLog = 1
        ''' <summary>
        ''' The log block fills 1 to 4 and has no ste member, so audio/video starts at 5.
        ''' </summary>
        stsLog = 2
        stpLog = 3
        strLog = 4

        'AudioVideo
        stcAV = 5
        stsAV = 6
        stpAV = 7
        strAV = 8
        steAV = 9

        'Countdown
        stcCountDown = 10
        stsCountDown = 11
        stpCountDown = 12
        strCountDown = 13
        steCountDown = 14

        'Switch
        stcSwitch = 15
        stsSwitch = 16
        stpSwitch = 17
        strSwitch = 18
        steSwitch = 19

        'Show
        stcShow = 20
        stsShow = 21
        stpShow = 22
        ''' <summary>
        ''' The show block also stops at four members, ending at 23.
        ''' </summary>
        strShow = 23

        'Sheet
        stcSheet = 24
        stsSheet = 25
        stpSheet = 26
        strSheet = 27
        steSheet = 28

        'Chord
        stcChord = 29
        stsChord = 30
        stpChord = 31
        strChord = 32
        steChord = 33

        'DMX
        stcDMX = 34
        stsDMX = 35
        stpDMX = 36
        strDMX = 37
        steDMX = 38

        ''' <summary>
        ''' Helios (39 to 44) is the only block with six members, adding stmHelios.
        ''' </summary>
        stcHelios = 39
        stsHelios = 40
        stpHelios = 41
        strHelios = 42
        stmHelios = 43
        ''' <summary>
        ''' At 44, steHelios is the highest value in the enum.
        ''' </summary>
        steHelios = 44

    End Enum


#End Region

End Class
