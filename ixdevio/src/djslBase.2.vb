' Gives each derived object its own message stack for recording info and errors, plus validation,
' status reporting and XML, CSV and TXT persistence. A derived class must supply ChildStatus and
' may override OnValidate. IsValid runs OnValidate into a fresh stack and, if anything was added,
' swaps the object's stack for that result. ReadXML clears the stack, remembers the path and loads
' through djslXML. WriteXML saves to the given path or the remembered one. FlushStack replaces
' _stack with a new instance, so a reference taken earlier from Stack keeps the old messages.
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Xml.Serialization

Public MustInherit Class djslBase
    Private _source As String
    ''' <summary>
    ''' Never Nothing after construction, but FlushStack replaces it, so settings such as MaxSize
    ''' are not carried over to the new instance.
    ''' </summary>
    Private _stack As djslStack

    ''' <summary>
    ''' XmlIgnore keeps these load-tracking values out of the serialized file, so loading a file
    ''' cannot overwrite them.
    ''' </summary>
    <XmlIgnore> Public Property IsLoaded As Boolean = False
    <XmlIgnore> Public Property XMLFile As String = String.Empty

    Public ReadOnly Property ContainsErrors As Boolean
        Get
            Return _stack.ContainsErrors
        End Get
    End Property


    Public MustOverride ReadOnly Property ChildStatus As djslStack

    ''' <summary>
    ''' Base does nothing; overrides push problems into validationStack, and any message added there
    ''' makes IsValid return False.
    ''' </summary>
    Protected Overridable Sub OnValidate(ByRef validationStack As djslStack)
    End Sub

    ''' <summary>
    ''' With no override and no errors, s stays empty, so the result is True and the existing stack
    ''' is left untouched.
    ''' </summary>
    <XmlIgnore> Public ReadOnly Property IsValid As Boolean
        Get
            'implement parent call to childvalidate first.
            Dim result As Boolean = True

            Dim s As New djslStack
            OnValidate(s)

            ' Existing errors are nested into s at info severity, so they survive the flush below
            ' as part of the validation report.
            If Me.ContainsErrors Then s.Push(Me.Stack, djslMessage.eSeverity.msInfo)

            If s.AddCount > 0 Then
                result = False
                ' Flushing before pushing s keeps the old messages from appearing twice: once
                ' directly and once nested inside s.
                FlushStack()
                Me.Push(s)
            End If

            Return result
        End Get
    End Property
    ''' <summary>
    ''' Passes straight through to the current stack; after FlushStack the new stack does not
    ''' inherit a value set here.
    ''' </summary>
    <XmlIgnore> Public Property QueueMax As Integer
        Get
            Return _stack.MaxSize
        End Get
        Set(value As Integer)
            _stack.MaxSize = value
        End Set
    End Property
    Public ReadOnly Property Stack As djslStack
        Get
            Return _stack
        End Get
    End Property
    Public ReadOnly Property StackCount As Integer
        Get
            Return _stack.AddCount
        End Get
    End Property

    ''' <summary>
    ''' Builds a new report stack each call and does not change _stack; the IsLoaded and XMLFile
    ''' lines appear only once a load happened or a path is known.
    ''' </summary>
    Public ReadOnly Property Status() As djslStack
        Get
            Dim result As New djslStack
            result.Source = Me.GetType.Name

            Dim s As djslStack = Me.ChildStatus
            If s IsNot Nothing Then
                result.Push(s)
            Else
                result.PushSep(Me.GetType.Name)

            End If
            result.PushStatus("StackCount", Me.StackCount.ToString, 21)
            result.PushStatus("ContainsErrors", Me.ContainsErrors.ToString, 21)

            If (Me.IsLoaded OrElse Not String.IsNullOrEmpty(Me.XMLFile)) Then
                result.PushStatus("IsLoaded", Me.IsLoaded.ToString, 21)
                result.PushStatus("XMLFile", Me.XMLFile, 21)
            End If

            Return result
        End Get
    End Property

    Public Sub New()
        ' The runtime type name, so messages from BaseMsg and the string Push carry the derived
        ' class's name, not djslBase.
        _source = Me.GetType.Name
        _stack = New djslStack
    End Sub

    ''' <summary>
    ''' Builds a message without pushing it; CallerMemberName fills callerMember with the calling
    ''' method's name when omitted.
    ''' </summary>
    Public Function BaseMsg(messageText As String, Optional severity As djslMessage.eSeverity = djslMessage.eSeverity.msInfo, <CallerMemberName> Optional ByVal callerMember As String = "") As djslMessage
        Return New djslMessage(messageText, _source, callerMember, severity)
    End Function

    Public Sub FlushStack()
        _stack = New djslStack
    End Sub
    Public Sub Push(message As djslMessage)
        'add pre-constructed messagestack to my stack
        _stack.Push(message)
    End Sub
    Public Sub Push(messageText As String, Optional severity As djslMessage.eSeverity = djslMessage.eSeverity.msInfo, <CallerMemberName> Optional ByVal callerMember As String = "")
        Dim message As New djslMessage(messageText, _source, callerMember, severity)
        _stack.Push(message)
    End Sub
    ''' <summary>
    ''' Also forwards the caller's source file path so the nested stack records where it was pushed
    ''' from.
    ''' </summary>
    Public Sub Push(stack As djslStack, Optional severity As djslMessage.eSeverity = djslMessage.eSeverity.msInfo, <CallerFilePath> Optional ByVal callerPath As String = "", <CallerMemberName> Optional ByVal callerMember As String = "")
        _stack.Push(stack, severity, callerPath, callerMember)
    End Sub
    Public Sub PushBox(Optional ByVal msg As String = "", <CallerFilePath> Optional ByVal callerPath As String = "", <CallerMemberName> Optional ByVal callerMember As String = "")
        _stack.PushBox(msg, callerPath, callerMember)
    End Sub
    Public Sub PushSep(Optional ByVal msg As String = "", Optional ByVal septype As djslStack.eSepType = djslStack.eSepType.maj, <CallerFilePath> Optional ByVal callerPath As String = "", <CallerMemberName> Optional ByVal callerMember As String = "")
        _stack.PushSep(msg, septype, callerPath, callerMember)
    End Sub

    ''' <summary>
    ''' Flushing first leaves the stack holding only this load's messages. XMLFile is set before
    ''' loading, so a later WriteXML() targets this path even if the load failed.
    ''' </summary>
    Protected Sub ReadXML(filepath As String)

        'use message stack to push any errors 
        FlushStack()

        'attempt to deserialize the object from the specified file path.  
        XMLFile = filepath
        Dim m As New djslXML

        Dim result As Boolean = m.LoadInto(Me, filepath, False)
        IsLoaded = result

        If Not result Then
            'push deserialization error to local stack
            Me.Push($"Failed to deserialize file: '{filepath}'", djslMessage.eSeverity.msError)
        End If

        Return
    End Sub

    ''' <summary>
    ''' Looks up a public property by name; Nothing means missing, unreadable or a throwing getter,
    ''' which cannot be told apart from a real Nothing value.
    ''' </summary>
    Private Function TryGetProperty(ByVal propertyName As String) As Object
        Dim prop As PropertyInfo = Me.GetType.GetProperty(propertyName)
        If prop Is Nothing OrElse Not prop.CanRead Then Return Nothing
        Try
            Return prop.GetValue(Me, Nothing)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Does nothing if the property is missing or read-only, and swallows any exception from the
    ''' setter or a type mismatch.
    ''' </summary>
    Private Sub TrySetProperty(ByVal propertyName As String, ByVal value As Object)
        Dim prop As PropertyInfo = Me.GetType.GetProperty(propertyName)
        If prop Is Nothing OrElse Not prop.CanWrite Then Return
        Try
            prop.SetValue(Me, value, Nothing)
        Catch
            ' Ignore silently
        End Try
    End Sub

    ''' <summary>
    ''' The stack is flushed after saving, so the written messages are no longer held in memory.
    ''' </summary>
    Protected Sub WriteCSV(filename As String)
        'create and save a StatusSheet from my ContentStack
        _stack.SaveAsCSV(filename)
        FlushStack()
    End Sub

    Protected Sub WriteTXT(filename As String)
        'create and save a StatusSheet from my ContentStack
        _stack.SaveAsTXT(filename)
        FlushStack()
    End Sub

    ''' <summary>
    ''' Example: after ReadXML("a.xml"), WriteXML() saves to a.xml, while WriteXML("b.xml") saves to
    ''' b.xml and makes it the new XMLFile. Unlike ReadXML, this does not flush the stack first.
    ''' </summary>
    Protected Sub WriteXML(Optional filepath As String = "")
        Dim destPath As String = If(String.IsNullOrEmpty(filepath), XMLFile, filepath)

        If String.IsNullOrEmpty(destPath) Then
            Me.Push("Save failed: No target file path was specified.", djslMessage.eSeverity.msError)
            Exit Sub
        End If

        Dim m As New djslXML

        Try
            m.SaveToFile(Me, destPath)
            ' Updated only after SaveToFile returns without throwing, so a failed save keeps the
            ' previous path.
            XMLFile = destPath

            If m.ContainsErrors OrElse m.Stack.QueuedCount > 0 Then
                'copy message queue from child serializer/deserialize stack to parent's stack
                Push(m.Stack)
            Else
                Me.Push($"Configuration successfully saved to: '{destPath}'", djslMessage.eSeverity.msInfo)
            End If
        Catch ex As Exception
            Me.Push($"Failed to save configuration to '{destPath}': {ex.Message}", djslMessage.eSeverity.msError)
        End Try
    End Sub

End Class
