' Shows a zoomed still preview of one show entry in a single PictureBox. Load first disposes any
' current image. It then picks the source by entry type: a Helios effect shows frame 0 of the ILDA
' file it targets, a slide show shows the still of its first slide, and a still image shows its
' own file. Any other entry type leaves the box empty.
Imports ixdevio

Public Class ucPreview
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        reset()
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private Sub reset()
        ' The previous image is disposed and cleared so that each Load starts from an empty box
        ' without keeping the old bitmap alive.
        If Not Me.PictureBox.Image Is Nothing Then
            Me.PictureBox.Image.Dispose()
            Me.PictureBox.Image = Nothing
        End If
    End Sub
    Public Sub Load(showentry As ShowRepository.ShowEntry)
        reset()
        With showentry
            Select Case .EntryType
                Case ShowRepository.eEntryType.Helios
                    Dim thiseffect As clsILDA.Helios = CType(.LoadedObject, clsILDA.Helios)
                    Dim thisILDAEntry As ShowRepository.ShowEntry
                    ' A Multi target is looked up as a multi entry, and any other target is looked
                    ' up as a single entry, both by the same ILDAFile name.
                    If thiseffect.ILDATarget.ILDAType = clsILDA.ILDATarget.eILDAType.Multi Then
                        thisILDAEntry = ShowRepository.Current.GetILDAMultiEntry(thiseffect.ILDATarget.ILDAFile)
                    Else
                        thisILDAEntry = ShowRepository.Current.GetILDASingleEntry(thiseffect.ILDATarget.ILDAFile)
                    End If
                    Dim thisilda As clsILDA = New clsILDA(thisILDAEntry.FullPath)
                    ' Frame 0 is drawn with rotate set to True, the same default that ucILDA uses.
                    Dim bm As Bitmap = thisilda.Bitmap(0, True)
                    With Me.PictureBox
                        .SizeMode = PictureBoxSizeMode.Zoom
                        .Image = bm
                    End With
                Case ShowRepository.eEntryType.SlideShow
                    Dim thisss As clsSlideShowEngine.SlideShow = CType(.LoadedObject, clsSlideShowEngine.SlideShow)
                    ' Only the first slide is previewed.
                    Dim thisSlide As clsSlideShowEngine.SlideShow.clsSlide = thisss.Slides(0)
                    Dim thisStill As ShowRepository.ShowEntry = ShowRepository.Current.GetStillImageEntry(thisSlide.Still)
                    With Me.PictureBox
                        .SizeMode = PictureBoxSizeMode.Zoom
                        ' PictureBox.Load reads the image from the file path and sets it as the
                        ' box's image.
                        .Load(thisStill.FullPath)
                    End With

                Case ShowRepository.eEntryType.StillImage
                    With Me.PictureBox
                        .SizeMode = PictureBoxSizeMode.Zoom
                        .Load(showentry.FullPath)
                    End With
            End Select

        End With
    End Sub
End Class
