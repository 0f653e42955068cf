''' <summary>
''' A form that edits one device cue and hands it back as ResultCue.
''' </summary>
Public Interface IDeviceCueEditor
    Property ResultCue As ShowCue
End Interface
