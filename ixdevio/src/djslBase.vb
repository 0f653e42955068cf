' Gives each derived object its own diagnostic stack, plus helpers that build messages and hand
' them to it. Create only builds a message. Store, StoreSep, StoreTitled and Push pass messages to
' Chain, tagging each call with their own name. The constructor creates the stack under the
' runtime type name, and message origins and the category accessors reuse that name as their
' source. WriteCSV and WriteTXT save the stack and then empty it.
Imports System.Runtime.CompilerServices
Imports System.Xml.Serialization
Imports ixdevio.lorvitroMessages
Imports ixdevio.lorvitroMessages.lorvitroMessage

''' <summary>
''' Base for objects that keep their own diagnostic stack. Each instance gets a new stack tagged
''' with the runtime type name, so derived classes report under their own name, not "lorvitroBase".
''' </summary>
Public MustInherit Class lorvitroBase

    Private _messages As lorvitroMessages
    Private _source As String = String.Empty

    ''' <summary>
    ''' Builds a message without storing it, so the caller must still pass it to Store or Push. The
    ''' target is always mtNA, and member goes into both the origin and the factory call.
    ''' </summary>
    Public Function Create(text As String, severity As eSeverity,
                         type As eMessageType, <CallerMemberName> Optional member As String = "") As lorvitroMessages.lorvitroMessage

        Dim content As New MessageContent(text, "", eMessageFormat.mfNone)
        Dim route As New MessageRoute(type, severity, eMessageTarget.mtNA)
        Dim origin As New MessageOrigin(_source, member)
        Return lorvitroMessages.Create(content, route, origin, member)
    End Function

    Public Sub Store(message As lorvitroMessages.lorvitroMessage)
        lorvitroMessages.Chain(message, "Store")
    End Sub

    Public Sub Store(messages As lorvitroMessages)
        lorvitroMessages.Chain(messages, "Store")
    End Sub

    Public Sub StoreSep(title As String, severity As eSeverity,
                        type As eMessageType, target As eMessageTarget,
                        <CallerMemberName> Optional member As String = "")
        ' A separator has empty text and carries its heading in the title. StoreTitled below
        ' differs by putting value in as text beside the title, in mfTitled format.
        Dim content As New MessageContent("", title, eMessageFormat.mfSeparator)
        Dim route As New MessageRoute(type, severity, target)
        Dim origin As New MessageOrigin(_source, member)
        Dim message = lorvitroMessages.Create(content, route, origin, member)
        lorvitroMessages.Chain(message, "StoreSep")
    End Sub

    Public Sub StoreTitled(title As String, value As String, severity As eSeverity,
                           type As eMessageType, target As eMessageTarget,
                           <CallerMemberName> Optional member As String = "")
        Dim content As New MessageContent(value, title, eMessageFormat.mfTitled)
        Dim route As New MessageRoute(type, severity, target)
        Dim origin As New MessageOrigin(_source, member)
        Dim message = lorvitroMessages.Create(content, route, origin, member)
        lorvitroMessages.Chain(message, "StoreTitled")
    End Sub

    Public Sub FlushMessages()
        _messages.Clear()
    End Sub

    ''' <summary>
    ''' Saves before flushing, so the file holds the whole stack. If SaveAsCSV throws, FlushMessages
    ''' is not reached and the messages are kept. WriteTXT keeps the same order.
    ''' </summary>
    Protected Sub WriteCSV(filename As String)
        _messages.SaveAsCSV(filename)
        FlushMessages()
    End Sub

    Protected Sub WriteTXT(filename As String)
        _messages.SaveAsTXT(filename)
        FlushMessages()
    End Sub

    ''' <summary>
    ''' Each category accessor passes this object's source and, through CallerMemberName, the member
    ''' that called it. For example, a Status getter that calls StatusMessages() with no argument
    ''' records "Status".
    ''' </summary>
    Function StatusMessages(<CallerMemberName> Optional callerMember As String = "") As lorvitroMessages
        Return lorvitroMessages.StatusMessages(_source, callerMember)
    End Function

    Function GeneralMessages(<CallerMemberName> Optional callerMember As String = "") As lorvitroMessages
        Return lorvitroMessages.GeneralMessages(_source, callerMember)
    End Function

    Function XMLDiagMessages(<CallerMemberName> Optional callerMember As String = "") As lorvitroMessages
        Return lorvitroMessages.XMLDiagMessages(_source, callerMember)
    End Function

    Function ValidationMessages(<CallerMemberName> Optional callerMember As String = "") As lorvitroMessages
        Return lorvitroMessages.ValidationMessages(_source, callerMember)
    End Function

    Function LogMessages(<CallerMemberName> Optional callerMember As String = "") As lorvitroMessages
        Return lorvitroMessages.LogMessages(_source, callerMember)
    End Function

    Function TraceMessages(<CallerMemberName> Optional callerMember As String = "") As lorvitroMessages
        Return lorvitroMessages.TraceMessages(_source, callerMember)
    End Function


    Function VerboseMessages(<CallerMemberName> Optional callerMember As String = "") As lorvitroMessages
        Return lorvitroMessages.VerboseMessages(_source, callerMember)
    End Function

    Public Sub Push(message As lorvitroMessages.lorvitroMessage, <CallerMemberName> Optional callerMember As String = "")
        ' Replaces Procedure on the passed message object itself, so the record names where the
        ' message was pushed rather than where it was built.
        message.Origin.Procedure = callerMember
        lorvitroMessages.Chain(message, "Push")
    End Sub

    Public Sub Push(messageText As String, Optional severity As eSeverity = eSeverity.msInfo, Optional type As eMessageType = eMessageType.General, <CallerMemberName> Optional callerMember As String = "")
        ' callerMember is passed on explicitly, since otherwise Create's own CallerMemberName
        ' would record "Push".
        lorvitroMessages.Chain(Create(messageText, severity, type, callerMember), "Push")
    End Sub

    Public Sub Push(messages As lorvitroMessages, Optional severity As eSeverity = eSeverity.msInfo, <CallerFilePath> Optional callerPath As String = "", <CallerMemberName> Optional callerMember As String = "")
        Store(messages)
    End Sub

    <XmlIgnore()>
    Public ReadOnly Property lorvitroMessages As lorvitroMessages
        Get
            Return _messages
        End Get
    End Property

    ''' <summary>
    ''' The values are distinct powers of two, so they can be combined with Or and tested bit by
    ''' bit: XML Or Deep gives 9.
    ''' </summary>
    Public Enum eValidateType
        XML = 1
        [Structure] = 2
        Shallow = 4
        Deep = 8
    End Enum

    ''' <summary>
    ''' Runs before any derived constructor body, so _messages already exists when a derived class
    ''' first stores or pushes.
    ''' </summary>
    Public Sub New()
        _source = Me.GetType.Name
        _messages = New lorvitroMessages(_source)
    End Sub

    <XmlIgnore()>
    Public ReadOnly Property ContainsErrors As Boolean
        Get
            Return lorvitroMessages.ContainsErrors
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property Source As String
        Get
            Return _source
        End Get
    End Property

    ''' <summary>
    ''' Builds a fresh stack on every call and adds nothing to _messages. With no errors the stack
    ''' is empty; otherwise it holds "Messages" with AddCount and "MessageErrors" with "True".
    ''' </summary>
    <XmlIgnore()>
    Public Overridable ReadOnly Property Status As lorvitroMessages
        Get
            Dim status_msg_stack As New lorvitroMessages(_source, eMessageType.Status)

            If lorvitroMessages.ContainsErrors Then
                status_msg_stack.StoreTitled("Messages", lorvitroMessages.AddCount.ToString, "Status")
                status_msg_stack.StoreTitled("MessageErrors", lorvitroMessages.ContainsErrors.ToString, "Status")
            End If

            Return status_msg_stack

        End Get
    End Property

End Class
