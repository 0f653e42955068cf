' Holds a cue with no payload of its own. It sends and displays empty strings, reports only the
' base status, and validates only through the base Shallow check.
Imports System.Xml.Serialization
Imports ixdevio.lorvitroMessages

<XmlRoot("SlotCue")>
Public Class SlotCue : Inherits ShowCue
  Public Const XMLHEADER = "SlotCue"

  Public Sub New()
    MyBase.New()
  End Sub

#Region "properties"
  ''' <summary>
  ''' An empty command is all the cue contributes, whatever Action holds.
  ''' </summary>
  Public Overrides ReadOnly Property CommandString As String
    Get
      Return String.Empty
    End Get
  End Property
  Public Overrides ReadOnly Property DisplayString As String
    Get
      Return String.Empty
    End Get
  End Property

  <XmlIgnore>
  Public Overrides ReadOnly Property Status As lorvitroMessages
    Get
      Return MyBase.Status
    End Get
  End Property
#End Region

  Public Overrides Function Validate(validatetype As lorvitroBase.eValidateType) As Boolean
    Dim messages = ValidationMessages(Me.GetType.Name)
    Dim result As Boolean = False
    Select Case validatetype
      ' Deep returns True without consulting the base. Shallow copies the base messages before the
      ' final Clear, so they survive.
      Case lorvitroBase.eValidateType.Shallow
        result = True
        If Not MyBase.Validate(lorvitroBase.eValidateType.Shallow) Then
          result = False
          messages.Store(lorvitroMessages)
        End If

      Case lorvitroBase.eValidateType.Deep
        result = True
    End Select
    If Not result Then
      lorvitroMessages.Clear()
      lorvitroMessages.Store(messages)
    End If
    Return result
  End Function

End Class
