' Shows one logged message as a fixed-size dialog, building every control in code from that
' message. The dialog has three stacked group boxes and a button panel: metadata, the full message
' text, and the call chain. Everything is filled once in the constructor, and nothing updates the
' display afterwards.
Imports ixdevio.lorvitroMessages

Public Class frmLogDetail

    Public Sub New(msg As lorvitroMessage)
        MyBase.New()
        ' The whole layout depends on the message passed here, so the form is built for a single
        ' entry and is not reused.
        InitializeForm(msg)
    End Sub

    Private Sub InitializeForm(message As lorvitroMessage)
        ' Configure Form Window
        Text = "Log Entry"
        Size = New Size(700, 540)
        ' Setting the minimum and maximum size equal to the size pins the window at 700 by 540.
        MinimumSize = New Size(700, 540)
        MaximumSize = New Size(700, 540)
        FormBorderStyle = FormBorderStyle.FixedDialog
        ' With no control box there is no title-bar close button, so the Close button is the exit
        ' the form offers.
        ControlBox = False
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent

        ' Metadata Section
        Dim gbMeta As New GroupBox With {
            .Text = "Metadata",
            .Location = New Point(8, 8),
            .Size = New Size(668, 100)
        }

        txtMeta = New TextBox With {
            .Multiline = True,
            .ReadOnly = True,
            .Dock = DockStyle.Fill,
            .ScrollBars = ScrollBars.None,
            .BorderStyle = BorderStyle.None,
            .Text = $"Source: {If(message.Origin.Source, "")}" & Environment.NewLine &
            $"Timestamp:   {message.Content.TimeStamp:yyyy-MM-dd HH:mm:ss.fff}" & Environment.NewLine &
            $"Severity:    {message.Route.Severity} ({message.MessageAttr.mchar})" & Environment.NewLine &
            $"Origin:      {message.Origin.Procedure}"
        }
        gbMeta.Controls.Add(txtMeta)

        ' XML Payload Section
        Dim isXml As Boolean = message.Content.Text.Contains("<?xml")
        Dim gbMsg As New GroupBox With {
            .Text = If(isXml, "XML Payload", "Full Message Text"),
            .Location = New Point(8, 114),
            .Size = New Size(668, 175)
        }
        txtMsg = New TextBox With {
            .Dock = DockStyle.Fill,
            .Multiline = True,
            .ReadOnly = True,
            .ScrollBars = ScrollBars.Both,
            .Font = New Font("Consolas", 10),
            .BorderStyle = BorderStyle.None,
            .BackColor = SystemColors.Window,
            .ForeColor = SystemColors.WindowText,
            .Text = message.Content.Text
        }
        gbMsg.Controls.Add(txtMsg)

        ' Call Chain List View
        Dim gbChain As New GroupBox With {
            .Text = "Call Chain Trace (Chronological)",
            .Location = New Point(8, 295),
            .Size = New Size(668, 145)
        }
        lstChain = New ListView With {
            .Dock = DockStyle.Fill,
            .View = View.Details,
            .FullRowSelect = True,
            .GridLines = True,
            .BorderStyle = BorderStyle.None
        }

        gbChain.Controls.Add(lstChain)
        lstChain.Columns.Add("Source (Form / Class)", 280)
        lstChain.Columns.Add("Procedure (Calling Method)", 280)

        ' Populate Call Chain
        If message.Origin.Chain IsNot Nothing AndAlso message.Origin.Chain.Count > 0 Then
            ' Chain links are listed in their stored order. The logging point is then added as the
            ' last row, so a chain of two links gives three rows, ending with the logged event.
            For Each link In message.Origin.Chain
                Dim item As New ListViewItem(link.Source)
                item.SubItems.Add(link.Procedure)
                lstChain.Items.Add(item)
            Next

            Dim itemTop As New ListViewItem(message.Origin.Source)
            itemTop.SubItems.Add(message.Origin.Procedure & " (Logged Event)")
            lstChain.Items.Add(itemTop)
        Else
            ' With no chain or an empty chain, the list holds only the logging point.
            Dim item As New ListViewItem(message.Origin.Source)
            item.SubItems.Add(message.Origin.Procedure & " (Direct Call - No Chain)")
            lstChain.Items.Add(item)
        End If

        ' Close Button Container
        Dim pnlButtons As New Panel With {
            .Location = New Point(8, 448),
            .Size = New Size(668, 45)
        }
        ' When the form is shown with ShowDialog, this button's OK result is what the caller
        ' receives.
        btnClose = New Button With {
            .Text = "Close",
            .DialogResult = DialogResult.OK,
            .Width = 100,
            .Height = 30,
            .Location = New Point(558, 7)
        }
        AddHandler btnClose.Click, Sub(s, e) Me.Close()
        pnlButtons.Controls.Add(btnClose)

        ' Add controls to Form
        Controls.Add(gbMeta)
        Controls.Add(gbMsg)
        Controls.Add(gbChain)
        Controls.Add(pnlButtons)

        ' Ensure close button stays right-aligned if form resizes (even if resize disabled, good safety)
        AddHandler Me.Resize, Sub(s, e) btnClose.Location = New Point(pnlButtons.ClientSize.Width - 110, 7)
    End Sub
End Class
