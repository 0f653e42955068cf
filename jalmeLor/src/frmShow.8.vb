Imports syviFen
Imports ixdevio

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmShow
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Managed components are touched only when disposing is True, since on the finalizer
            ' path they may already have been collected. components stays Nothing when the
            ' designer created no container-owned components, hence the check.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The Finally makes sure base disposal always runs, even if disposing the component
            ' list throws, so the form's window handle and base resources are still released.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer

    Private showcontrol As clsShowControl

End Class
