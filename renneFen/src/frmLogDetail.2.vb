' Builds a fixed-size, read-only dialog for one lorvitroMessage log entry, creating all its
' controls in code when it is constructed. The constructor passes the message to InitializeForm.
' InitializeForm copies the message's values into four stacked areas: a metadata summary, the full
' message text, the recorded call chain, and a panel with a Close button.
Imports ixdevio

Public Class frmLogDetail
    ''' <summary>
    ''' Renders the forensic detail card.
    ''' </summary>
    Sub New(ByVal msg As lorvitroMessage)
        InitializeForm(msg)
    End Sub

    Private Sub InitializeForm(ByVal msg As lorvitroMessage)
        Me.Text = "Log Entry"
        Me.Size = New Size(700, 540)
        ' Equal minimum and maximum sizes plus FixedDialog keep the window at 700 by 540, which
        ' the absolute positions below depend on.
        Me.MinimumSize = New Size(700, 540)
        Me.MaximumSize = New Size(700, 540)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        ' Without the control box there is no title-bar close button, so the dialog is normally
        ' dismissed through the Close button.
        Me.ControlBox = False
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent

        ' ==========================================
        ' GROUP 1: METADATA SUMMARY
        ' ==========================================
        Dim grpMeta As New GroupBox() With {
            .Text = "Metadata",
            .Location = New Point(8, 8),
            .Size = New Size(668, 100)
        }

        txtMeta = New TextBox() With {
            .Multiline = True,
            .ReadOnly = True,
            .Dock = DockStyle.Fill,
            .ScrollBars = ScrollBars.None,
            .BorderStyle = BorderStyle.None
        }

        ' The fff part adds milliseconds, so entries logged within the same second can still be
        ' told apart.
        txtMeta.Text = $"Application: {msg.Application}" & Environment.NewLine &
                       $"Timestamp:   {msg.TimeStamp:yyyy-MM-dd HH:mm:ss.fff}" & Environment.NewLine &
                       $"Severity:    {msg.Severity} ({msg.MessageAttr.mchar})" & Environment.NewLine &
                       $"Origin:      {msg.Source}.{msg.Procedure}"

        grpMeta.Controls.Add(txtMeta)

        ' ==========================================
        ' GROUP 2: PAYLOAD DISPLAY
        ' ==========================================
        Dim isXml As Boolean = msg.MessageText.Contains("<?xml")
        ' isXml is true only when the text holds an XML declaration, and it changes just this
        ' caption, not how the payload is shown. MessageText must not be Nothing, since Contains
        ' is called on it. Groups stack with small gaps: 8 + 100 ends at 108, so this starts at
        ' 114. Then 114 + 175 = 289 leads to 295, and 295 + 145 = 440 leads to 448.
        Dim grpPayload As New GroupBox() With {
            .Text = If(isXml, "XML Payload", "Full Message Text"),
            .Location = New Point(8, 114),
            .Size = New Size(668, 175)
        }

        ' A fixed-width font keeps the payload's indentation and columns aligned.
        txtMsg = New TextBox() With {
            .Dock = DockStyle.Fill,
            .Multiline = True,
            .ReadOnly = True,
            .ScrollBars = ScrollBars.Both,
            .Font = New Font("Consolas", 10),
            .BorderStyle = BorderStyle.None,
            .BackColor = SystemColors.Window,
            .ForeColor = SystemColors.WindowText
        }

        txtMsg.Text = msg.MessageText
        grpPayload.Controls.Add(txtMsg)

        ' ==========================================
        ' GROUP 3: CALL CHAIN TRACE LIST
        ' ==========================================
        Dim grpChain As New GroupBox() With {
            .Text = "Call Chain Trace (Chronological)",
            .Location = New Point(8, 295),
            .Size = New Size(668, 145)
        }

        lstChain = New ListView() With {
            .Dock = DockStyle.Fill,
            .View = View.Details,
            .FullRowSelect = True,
            .GridLines = True,
            .BorderStyle = BorderStyle.None
        }
        grpChain.Controls.Add(lstChain)

        ' The two 280 px columns together take 560 of the group's 668 px width.
        lstChain.Columns.Add("Source (Form / Class)", 280)
        lstChain.Columns.Add("Procedure (Calling Method)", 280)

        ' A chain of two entries gives three rows: the two traces in the order the collection
        ' yields them, then the logged event itself as the last row. A null or empty chain gives
        ' only the single direct-call row.
        If msg.Chain IsNot Nothing AndAlso msg.Chain.Count > 0 Then
            ' 1. LIST FULL HISTORY IN CHRONOLOGICAL ORDER (First ever caller at the very top)
            For Each trace As lorvitroMsgChain In msg.Chain
                Dim cItem As New ListViewItem(trace.Source)
                cItem.SubItems.Add(trace.Procedure)
                lstChain.Items.Add(cItem)
            Next

            ' 2. APPEND THE ACTUAL LOG ENTRY SOURCE AS THE FINAL ANCHOR AT THE BOTTOM
            Dim finalAnchor As New ListViewItem(msg.Source)
            finalAnchor.SubItems.Add(msg.Procedure & " (Logged Event)")
            lstChain.Items.Add(finalAnchor)
        Else
            ' Fallback node if the chain contains no tracked items (direct base calls)
            Dim fBase As New ListViewItem(msg.Source)
            fBase.SubItems.Add(msg.Procedure & " (Direct Call - No Chain)")
            lstChain.Items.Add(fBase)
        End If

        ' ==========================================
        ' CLOSE BUTTON PANEL
        ' ==========================================
        Dim panelBtn As New Panel() With {
            .Location = New Point(8, 448),
            .Size = New Size(668, 45)
        }

        ' DialogResult OK makes ShowDialog return OK when this button closes the form. The Click
        ' handler also calls Close, so the form closes when shown modelessly as well.
        btnClose = New Button() With {
            .Text = "Close",
            .DialogResult = DialogResult.OK,
            .Width = 100,
            .Height = 30,
            .Location = New Point(558, 7)
        }

        AddHandler btnClose.Click, Sub(s, e) Me.Close()
        panelBtn.Controls.Add(btnClose)

        ' ==========================================
        ' ASSEMBLE FORM
        ' ==========================================
        Me.Controls.Add(grpMeta)
        Me.Controls.Add(grpPayload)
        Me.Controls.Add(grpChain)
        Me.Controls.Add(panelBtn)

        AddHandler Me.Resize, Sub(s, e)
                                  ' The 110 is the 100 px button width plus a 10 px margin. A
                                  ' panel width of 668 gives 558, the starting x.
                                  btnClose.Location = New Point(panelBtn.ClientSize.Width - 110, 7)
                              End Sub

    End Sub

End Class
