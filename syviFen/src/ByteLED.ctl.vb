Imports System.ComponentModel


Public Class ByteLED
    '***************************************************
    '| ByteLED                                         |
    '| An 8 bit control for setting bytes              |
    '| created 02/25/2004                              |
    '| modified 03/12/2004                             |
    '| modified 03/19/2007 converted to vb.net.  We   |
    '|   could add a check to see if the user control  |
    '|   value (nValue) is gt 255 and roll over to 0.  |
    '|   This is not done now.                         |
    '***************************************************

    '***************************************************
    '| Member Variables                                |
    '***************************************************
    Dim visualControls() As String = New String() _
        {"components", "ToolTipMain", "lblValue", "_shpLED_7", "_shpLED_6", _
        "_shpLED_5", "_shpLED_4", "_shpLED_3", "_shpLED_2", "_shpLED_1", _
        "_shpLED_0", "shpLED"}
    Private cintValue As Integer
    Private clngLEDON As Integer, clngLEDOff As System.Drawing.Color

    '***************************************************
    '| Default Property Values
    '***************************************************
    Const m_def_ActiveLED = 0
    Const m_def_DisplayOnly = False
    Const m_def_ShowNumeric = True

    '***************************************************
    '| Property Variables
    '***************************************************
    Dim m_ActiveLED As Integer


    Dim m_DisplayOnly As Boolean
    Dim m_ShowNumeric As Boolean

    '***************************************************
    '| Events
    '***************************************************
    Public Event ShowNumericChange()
    Public Event DisplayOnlyChange()
    Public Event Switch(ByVal Sender As Object, ByVal e As SwitchEventArgs)
    Public NotInheritable Class SwitchEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Holds the sum computed by Read_Values at the moment the event is raised.
        ''' </summary>
        Public nValue As Integer
        Public Sub New(ByVal nValue As Integer)
            Me.nValue = nValue
        End Sub
    End Class

    '***************************************************
    '| Dimensions
    '***************************************************
    Const m_def_Height = 143
    Const m_def_Width = 43

    Public Shared Function CreateInstance() As ByteLED
        Return New ByteLED()
    End Function

    Public Sub New()
        ReDim shpLED(0 To 7)
        ' This 8 does not last: ReLoadForm calls UserControl_InitProperties, which sets
        ' m_ActiveLED back to 0, so every new control starts with ActiveLED = 0.
        m_ActiveLED = 8
        InitializeComponent()
        ' Pass False here because MouseDown and Resize are already wired through the Handles
        ' clauses; passing True would attach each handler a second time, so it would run twice per
        ' event.
        ReLoadForm(False)

    End Sub

    Public Sub ReLoadForm(ByVal addEvents As Boolean)
        ' This must run after InitializeComponent. It copies the _shpled fields into the array,
        ' and those fields are Nothing until the designer code creates them.
        Call InitializeshpLED()
        Call UserControl_InitProperties()
        Call UserControl_Initialize()

        ' Only callers that have not wired the handlers elsewhere should pass True.
        If addEvents Then
            AddHandler MouseDown, AddressOf Me.ByteLED_MouseDown
            AddHandler Resize, AddressOf Me.ByteLED_Resize
        End If
    End Sub

    Public Sub InitializeshpLED()
        ReDim shpLED(0 To 7)

        shpLED(7) = _shpled7
        shpLED(6) = _shpled6
        shpLED(5) = _shpled5
        shpLED(4) = _shpled4
        shpLED(3) = _shpled3
        shpLED(2) = _shpled2
        shpLED(1) = _shpled1
        shpLED(0) = _shpled0
    End Sub

    <Browsable(True)>
    Property ActiveLED() As Integer
        '*************************************************************
        '| Name..: ActiveLED                                        |
        '| Desc..: Property to identify LEDs user controls can turn |
        '|         on.                                              |
        '| Param.: (none)                                           |
        '| Return:                                                  |
        '| Created Wednesday, March 13, 2002 at 6:25:17 PM          |
        '*************************************************************
        Get
            ActiveLED = m_ActiveLED
        End Get
        Set(ByVal sNewValue As Integer)
            ' No range check is made; the number is used only as a bit mask over LED tags 0 to 7.
            m_ActiveLED = sNewValue
        End Set
    End Property

    <Browsable(True)>
    Property DisplayOnly() As Boolean
        '*************************************************************
        '| Name..: DisplayOnly                                      |
        '| Desc..: Set or Get if the control is for display only    |
        '| Param.: (none)                                           |
        '| Return:                                                  |
        '| Created Wednesday, March 13, 2002 at 6:35:35 PM          |
        '*************************************************************
        Get
            DisplayOnly = m_DisplayOnly
        End Get
        Set(ByVal sNewValue As Boolean)
            m_DisplayOnly = sNewValue
            ' Raised on every assignment, even when the value is unchanged.
            RaiseEvent DisplayOnlyChange()
        End Set
    End Property

    <Browsable(True)>
    Property ShowNumeric() As Boolean
        '*************************************************************
        '| Name..: ShowNumeric                                      |
        '| Desc..: Gets or sets if the numeric value is shown       |
        '| Param.: (none)                                           |
        '| Return:                                                  |
        '| Created Wednesday, March 13, 2002 at 6:43:28 PM          |
        '*************************************************************
        Get
            ShowNumeric = m_ShowNumeric
        End Get
        Set(ByVal sNewValue As Boolean)
            m_ShowNumeric = sNewValue
            ' The label is hidden or shown directly, so the readout follows this property at once.
            lblValue.Visible = m_ShowNumeric
            RaiseEvent ShowNumericChange()
        End Set
    End Property

    <Browsable(True)>
    Property Value() As Integer
        '*************************************************************
        '| Name..: Value                                            |
        '| Desc..: Get or Set value for the control                 |
        '| Param.: (none)                                           |
        '| Return:                                                  |
        '| Created Wednesday, March 13, 2002 at 7:06:17 PM          |
        '| Modified Thursday, March 21, 2002 at  1:30:13 PM         |
        '|   Enable ability to set value from a Val                 |
        '*************************************************************

        Get
            'Return the control's value
            Value = cintValue
        End Get
        Set(ByVal nValue As Integer)
            'When setting the value, write it to the controls
            cintValue = nValue
            ' Setting Value only rewrites the label and never raises Switch. A later Read_Values
            ' that yields the same number raises nothing either.
            Call Set_Values()
        End Set
    End Property

    Private Sub Read_Values()
        '*************************************************************
        '| Name..: Read_Values                                      |
        '| Desc..: Read the values of the control                   |
        '| Param.: (none)                                           |
        '| Return:                                                  |
        '| Created Monday, March 11, 2002 at 11:10:25 PM           |
        '| Modified Wednesday, March 13, 2002 at 3:01:34 PM        |
        '| Bug Fix:  Value properly defaults to 0.                 |
        '| Modified Tuesday, March 19, 2002 at 6:23:35 PM          |
        '|   Change lblValue to use CStr() rather than nValue$     |
        '|   which is compiler specific.                           |
        '| Modified Sunday, March 24, 2002 at 5:31 PM              |
        '|   Changed code to fire event if necessary.              |
        '*************************************************************
        Dim i As Integer
        ' The value is rebuilt from the eight LEDs every time; nothing from the previous value is
        ' carried over.
        cintValue = 0
        For i = 7 To 0 Step -1
            'Add the value
            cintValue = cintValue + CInt(shpLED(i).Value)
        Next

        'Set the value of the label
        If lblValue.Text <> cintValue.ToString Then
            'Set the value and fire the event
            lblValue.Text = cintValue.ToString()
            ' Switch is raised only when the label text differs from the new sum, so reading the
            ' same total again stays silent.
            RaiseEvent Switch(Me, New SwitchEventArgs(cintValue))
        End If
    End Sub

    Private Sub Set_Values()
        '*************************************************************
        '| Name..: Set_Values                                       |
        '| Desc..: Sets the value of the control on the form        |
        '| Param.: (none)                                           |
        '| Return:                                                  |
        '| Created Tuesday, March 12, 2002 at 5:33:53 PM           |
        '| Modified Tuesday, March 19, 2002 at 11:52:15 AM         |
        '|   Manage potential problem w/pwr of 2 with integers     |
        '| Modified Wednesday, March 20, 2002 at 4:56:33 PM        |
        '|   Tie into register                                     |
        '| Modified Sunday, March 24, 2002 at 5:31 PM              |
        '|   Changed code to fire event if necessary.              |
        '| Modified Tuesday, March 26, 2002 at 2:49:24 PM          |
        '|   Roll back to just value.  cstr() rather than nValue$. |
        '*************************************************************
        Dim i As Integer
        Dim iPower As Integer
        Dim nTemp As Integer

        nTemp = cintValue

        iPower = 7
        For i = iPower To 0 Step -1
            nTemp = CInt(2 ^ i)
            If (cintValue And nTemp) Then shpLED(i).SetOn() Else shpLED(i).SetOff()
        Next i

        'Update the numeric value
        lblValue.Text = CStr(cintValue)


    End Sub

    Private Sub UserControl_Initialize()
        '*************************************************************
        '| Name..: Usercontrol_Initialize                           |
        '| Desc..: Sets all of the controls to off and the value    |
        '|         to 0.                                            |
        '| Param.: (none)                                           |
        '| Return:                                                  |
        '| Created Tuesday, March 12, 2002 at 3:23:25 PM            |
        '*************************************************************

        'Always define generic values are defined here.

        clngLEDON = System.Drawing.ColorTranslator.ToOle(Color.Red)
        clngLEDOff = System.Drawing.Color.Black

        'Set all values to 0
        cintValue = 0
        ' Clears the readout to 0 without raising Switch.
        Call Set_Values()
    End Sub


    Private Sub UserControl_InitProperties()
        m_ActiveLED = 0
        m_DisplayOnly = False
        m_ShowNumeric = True
    End Sub


    Private Sub ByteLED_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        '***************************************************
        '| Name..: ByteLED_MouseDown                       |
        '| Desc..: Turns the LED on/off if not in         |
        '|         DisplayOnly mode                       |
        '| Mod:   Wednesday, March 20, 2002 at 4:55:37 PM |
        '***************************************************
        Dim s As Integer
        Dim iShift As Integer
        Dim nC As Control
        Dim uc As ucButton
        s = eventArgs.Button
        iShift = Control.ModifierKeys And Keys.Shift
        ' A right-button press (MouseButtons.Right is &H200000) is ignored, and so is any click in
        ' DisplayOnly mode.
        If Not m_DisplayOnly And s <> &H200000 Then
            For Each nC In Me.Controls
                If TypeOf nC Is ucButton And _
                  Microsoft.VisualBasic.Left(nC.Name, 7) = "_shpLED" Then
                    ' Each LED answers a click only if its bit is set in ActiveLED. For example,
                    ' ActiveLED = 5 (binary 101) lets the LEDs tagged 0 and 2 through. With the
                    ' default of 0, no LED passes.
                    If (m_ActiveLED And 2 ^ nC.Tag) Then
                        uc = CType(nC, ucButton)
                        If eventArgs.X >= uc.Left And _
                          eventArgs.X <= uc.Left + uc.Width And _
                          eventArgs.Y >= uc.Top And _
                          eventArgs.Y <= uc.Top + uc.Height Then
                            If uc.Value = 0 Then
                                uc.SetOn()
                            Else
                                uc.SetOff()
                            End If
                            ' Leaving the loop here keeps uc pointing at the LED under the cursor.
                            ' Otherwise uc is cleared before the next control is checked.
                            Exit For

                        End If
                        uc = Nothing
                    End If
                End If
            Next nC
            ' This runs after the scan whether or not the click landed on an LED. If the sum has
            ' not changed, no Switch event is raised.
            Call Read_Values()

        End If

    End Sub


    Private Sub ByteLED_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize
        'set the default size
        Me.Height = m_def_Height
        Me.Width = m_def_Width

    End Sub


    ''' <summary>
    ''' The designer writes ActiveLED only when it differs from m_def_ActiveLED. The three default
    ''' constants must stay equal to the values set in UserControl_InitProperties, or defaults will
    ''' be written out or lost.
    ''' </summary>
    Public Function ShouldSerializeActiveLED() As Boolean
        Return (m_ActiveLED <> m_def_ActiveLED)
    End Function


    Public Function ShouldSerializeDisplayOnly() As Boolean
        Return (m_DisplayOnly <> m_def_DisplayOnly)
    End Function


    Public Function ShouldSerializeShowNumeric() As Boolean
        Return (m_ShowNumeric <> m_def_ShowNumeric)
    End Function

End Class
