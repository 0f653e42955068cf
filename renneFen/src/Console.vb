''' <summary>
''' The viewer's console destination: each message is written as one line, in the console colour
''' of its severity, to the console of this process, which carries the given title.
''' </summary>
Friend Class Console
    Implements IDisposable

    Public Sub New(title As String)
        System.Console.Title = title
    End Sub

    Public Sub WriteLine(message As ConsoleMessage)
        System.Console.ForegroundColor = message.Color
        System.Console.WriteLine(message.Text)
        System.Console.ResetColor()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        System.Console.Out.Flush()
    End Sub

    Friend Class ConsoleMessage
        Public ReadOnly Text As String
        Public ReadOnly Color As ConsoleColor

        ''' <summary>
        ''' The attribute's ccol is a console colour number (12 red, 14 yellow, 10 green, 7 grey).
        ''' </summary>
        Public Sub New(message As ixdevio.lorvitroMessage)
            Text = message.Message(ixdevio.lorvitroMessage.eMessageFormat.mfFull)
            Color = CType(message.MessageAttr.ccol, ConsoleColor)
        End Sub
    End Class
End Class
