Imports System.Runtime.CompilerServices
Imports System.Xml.Serialization
Imports ixdevio.djslMessages
Imports ixdevio.djslMessages.djslMessage

''' <summary>
''' Base for objects that keep their own diagnostic stack. Each instance gets a new stack tagged
''' with the runtime type name, so derived classes report under their own name, not "djslBase".
''' </summary>
Public MustInherit Class djslBase

    Private _messages As djslMessages
    Private _source As String = String.Empty

    ''' <summary>
    ''' Builds an untitled, unformatted message with no target (mtNA), tagged with this object's
    ''' source and the caller's member name.
    ''' </summary>
    Public Function Create(text As String, severity As eSeverity,
                         type As eMessageType, <CallerMemberName> Optional member As String = "") As djslMessage

        Dim content As New MessageContent(text, "", eMessageFormat.mfNone)
        Dim route As New MessageRoute(type, severity, eMessageTarget.mtNA)
        Dim origin As New MessageOrigin(_source, member)
        Return djslMessages.Create(content, route, origin, member)
    End Function

    Public Sub Store(message As djslMessage)
        djslMessages.Chain(message, "Store")
    End Sub

    Public Sub Store(messages As djslMessages)
        djslMessages.Chain(messages, "Store")
    End Sub

    Public Sub StoreSep(title As String, severity As eSeverity,
                        type As eMessageType, target As eMessageTarget,
                        <CallerMemberName> Optional member As String = "")
        Dim content As New MessageContent("", title, eMessageFormat.mfSeparator)
        Dim route As New MessageRoute(type, severity, target)
        Dim origin As New MessageOrigin(_source, member)
        Dim message = djslMessages.Create(content, route, origin, member)
        djslMessages.Chain(message, "StoreSep")
    End Sub

    Public Sub StoreTitled(title As String, value As String, severity As eSeverity,
                           type As eMessageType, target As eMessageTarget,
                           <CallerMemberName> Optional member As String = "")
        Dim content As New MessageContent(value, title, eMessageFormat.mfTitled)
        Dim route As New MessageRoute(type, severity, target)
        Dim origin As New MessageOrigin(_source, member)
        Dim message = djslMessages.Create(content, route, origin, member)
        djslMessages.Chain(message, "StoreTitled")
    End Sub

    ''' <summary>
    ''' Empties this object's stack. Anything not yet saved is lost.
    ''' </summary>
    Public Sub FlushMessages()
        _messages.Clear()
    End Sub

    ''' <summary>
    ''' The stack is cleared only after SaveAsCSV returns. If the save throws, the messages are
    ''' kept, and a later call writes them again.
    ''' </summary>
    Protected Sub WriteCSV(filename As String)
        _messages.SaveAsCSV(filename)
        FlushMessages()
    End Sub

    ''' <summary>
    ''' Same save-then-clear order as WriteCSV. A second call writes only messages added since
    ''' the first.
    ''' </summary>
    Protected Sub WriteTXT(filename As String)
        _messages.SaveAsTXT(filename)
        FlushMessages()
    End Sub

    ''' <summary>
    ''' These helpers pass this object's source and the calling member's name to the stack's
    ''' category factory.
    ''' </summary>
    Function StatusMessages(<CallerMemberName> Optional callerMember As String = "") As djslMessages
        Return djslMessages.StatusMessages(_source, callerMember)
    End Function

    Function GeneralMessages(<CallerMemberName> Optional callerMember As String = "") As djslMessages
        Return djslMessages.GeneralMessages(_source, callerMember)
    End Function

    Function XMLDiagMessages(<CallerMemberName> Optional callerMember As String = "") As djslMessages
        Return djslMessages.XMLDiagMessages(_source, callerMember)
    End Function

    Function ValidationMessages(<CallerMemberName> Optional callerMember As String = "") As djslMessages
        Return djslMessages.ValidationMessages(_source, callerMember)
    End Function

    Function LogMessages(<CallerMemberName> Optional callerMember As String = "") As djslMessages
        Return djslMessages.LogMessages(_source, callerMember)
    End Function

    Function TraceMessages(<CallerMemberName> Optional callerMember As String = "") As djslMessages
        Return djslMessages.TraceMessages(_source, callerMember)
    End Function


    Function VerboseMessages(<CallerMemberName> Optional callerMember As String = "") As djslMessages
        Return djslMessages.VerboseMessages(_source, callerMember)
    End Function

    ''' <summary>
    ''' This overwrites Origin.Procedure on the message passed in, so the caller's own object is
    ''' changed, not a copy.
    ''' </summary>
    Public Sub Push(message As djslMessage, <CallerMemberName> Optional callerMember As String = "")
        message.Origin.Procedure = callerMember
        djslMessages.Chain(message, "Push")
    End Sub

    ''' <summary>
    ''' With no severity or type given, the message is stored as Info/General.
    ''' </summary>
    Public Sub Push(messageText As String, Optional severity As eSeverity = eSeverity.msInfo, Optional type As eMessageType = eMessageType.General, <CallerMemberName> Optional callerMember As String = "")
        djslMessages.Chain(Create(messageText, severity, type, callerMember), "Push")
    End Sub

    Public Sub Push(messages As djslMessages, Optional severity As eSeverity = eSeverity.msInfo, <CallerFilePath> Optional callerPath As String = "", <CallerMemberName> Optional callerMember As String = "")
        Store(messages)
    End Sub

    ''' <summary>
    ''' Kept out of XML serialization so the diagnostic stack is not written with derived
    ''' objects.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property djslMessages As djslMessages
        Get
            Return _messages
        End Get
    End Property

    ''' <summary>
    ''' The values are distinct powers of two, so they can be combined as bits. For example,
    ''' Shallow Or Deep = 4 Or 8 = 12.
    ''' </summary>
    Public Enum eValidateType
        XML = 1
        [Structure] = 2
        Shallow = 4
        Deep = 8
    End Enum

    Public Sub New()
        ' _source must be set before the stack is created, because the stack is constructed
        ' with it.
        _source = Me.GetType.Name
        _messages = New djslMessages(_source)
    End Sub

    <XmlIgnore()>
    Public ReadOnly Property ContainsErrors As Boolean
        Get
            Return djslMessages.ContainsErrors
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property Source As String
        Get
            Return _source
        End Get
    End Property

    ''' <summary>
    ''' A new stack is built on each read. It has entries only when errors exist; otherwise it
    ''' comes back empty.
    ''' </summary>
    <XmlIgnore()>
    Public Overridable ReadOnly Property Status As djslMessages
        Get
            Dim status_msg_stack As New djslMessages(_source, eMessageType.Status)

            If djslMessages.ContainsErrors Then
                status_msg_stack.StoreTitled("Messages", djslMessages.AddCount.ToString, "Status")
                status_msg_stack.StoreTitled("MessageErrors", djslMessages.ContainsErrors.ToString, "Status")
            End If

            Return status_msg_stack

        End Get
    End Property

End Class
