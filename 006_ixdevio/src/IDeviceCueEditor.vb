''' <summary>
''' A form that edits one device cue and hands it back: ResultCue is the cue, ResultBytes the
''' channel bytes it gives.
''' </summary>
Public Interface IDeviceCueEditor
    Property ResultCue As ShowCue
    ReadOnly Property ResultBytes As Byte()
End Interface
