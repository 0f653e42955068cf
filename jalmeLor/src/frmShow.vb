' Declares the designer half of the frmShow window: a disposal override, the hosted controls
' (three labels, two group boxes, eight numbered scene buttons, a splash control and several
' command buttons), and private fields covering scenes, sets, songs, elapsed timing and a saved
' form size.
Imports ixdevio
Imports ixdevio.ProgramSettings

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmShow
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form is still disposed even if releasing the
        ' component container throws.
        Try
            ' Components are released only on an explicit Dispose call, not during finalization,
            ' and the Nothing check covers a container that was never created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' WithEvents lets handlers elsewhere in the class attach to these controls' events through
    ''' Handles clauses.
    ''' </summary>
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents gbscenes As GroupBox
    Friend WithEvents Buttonconfigload As Button
    Friend WithEvents Buttonscene8 As Button
    Friend WithEvents Buttonscene7 As Button
    Friend WithEvents Buttonscene6 As Button
    Friend WithEvents Buttonscene5 As Button
    Friend WithEvents Buttonscene4 As Button
    Friend WithEvents Buttonscene3 As Button
    Friend WithEvents Buttonscene2 As Button
    Friend WithEvents Buttonscene1 As Button
    Friend WithEvents UcSplash1 As syviFen.ucSplash
    Friend WithEvents gbc As GroupBox
    Friend WithEvents Buttonhelp As Button
    Friend WithEvents ButtonEnd As Button
    Friend WithEvents btnupdates As Button
    Friend WithEvents Buttonsupport As Button
    Friend WithEvents btntest As Button

#Region "internal members"

    Private showconfig As ShowConfig
    Private stack As lorvitroMessages

    Private _active As eActive

    Private _lorvitroData As clsMusicShow

    ''' <summary>
    ''' Elapsed values are held as Decimal rather than a floating type, so they carry no binary
    ''' rounding.
    ''' </summary>
    Private _elapsedcurrent As Decimal
    Private _elapsedtarget As Decimal
    Private _listdelay As Decimal
    Private _listdelaytype As eListDelayType
    Private _scene As Scene
    Private _sceneindex As Decimal
    Private _SceneList As SceneList
    Private _scenes As Scenes
    Private _ScenesEntry As Scenes.ScenesEntry
    Private _setindex As Integer
    Private _SetList As SetList
    Private _Song As Song
    Private _src As Boolean

    Private _savedFormSize As Size

#End Region

End Class
