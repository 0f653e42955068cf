' Converts objects to and from XML with XmlSerializer, through string, file and template entry
' points, and reports problems by pushing messages onto a lorvitroStack instead of throwing. A
' file load goes one of two ways. It either deserializes the file directly, or it first parses the
' file into an XDocument, renames tags through the registered legacy mappings and reorders child
' elements to match the XmlElement Order values of the target type. The legacy mapping table, the
' property cache and ForceReorderingOnLoad are shared by all callers, so mappings should be
' registered before any reordering load that needs them. Every save writes a generated header
' comment ahead of the root element.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Xml.Serialization

Public Class lorvitroXML
  Inherits lorvitroBase

  ''' <summary>
  ''' Maps old element or attribute local names to current ones, with keys matched
  ''' case-insensitively; filled only by RegisterLegacyMapping and read by PerformLegacyRenaming
  ''' during reordering loads.
  ''' </summary>
  Private Shared ReadOnly _legacyMappings As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
  ''' <summary>
  ''' Holds one array of copyable properties per runtime type, so CopySerializedProperties does the
  ''' reflection once per type; the concurrent dictionary lets many callers share it.
  ''' </summary>
  Private Shared ReadOnly _propertyCache As New Concurrent.ConcurrentDictionary(Of Type, PropertyInfo())
  ''' <summary>
  ''' When True, every file load takes the reordering path even when the caller passes reorder as
  ''' False.
  ''' </summary>
  Public Shared Property ForceReorderingOnLoad As Boolean = False

  Public Overrides ReadOnly Property ChildStatus As lorvitroStack
    Get
      ' Each read of the property builds a new stack holding one major separator, so pushes made
      ' by a caller do not carry over to the next read.
      ChildStatus = New lorvitroStack
      ChildStatus.PushSep("djslxml", lorvitroStack.eSepType.maj)
    End Get
  End Property

#Region "Overloads"

  ''' <summary>
  ''' Copies every public instance property that can be read and written and has no XmlIgnore from
  ''' source onto target. The property list comes from source's type, so if target's type lacks a
  ''' property, SetValue throws and that property is skipped. A getter or setter that throws is
  ''' skipped the same way, and the target keeps its old value for it.
  ''' </summary>
  Private Shared Sub CopySerializedProperties(source As Object, target As Object)
    If source Is Nothing OrElse target Is Nothing Then Return
    ' GetOrAdd may run the factory more than once under contention, but every run yields the same
    ' filter result for the type.
    Dim props = _propertyCache.GetOrAdd(source.GetType(), Function(t)
                                                            Return t.GetProperties(BindingFlags.Instance Or BindingFlags.Public).
                                                  Where(Function(p) p.CanRead AndAlso p.CanWrite AndAlso Not p.IsDefined(GetType(XmlIgnoreAttribute), True)).ToArray()
                                                          End Function)


    For Each prop In props
      Try
        Dim val = prop.GetValue(source, Nothing)
        prop.SetValue(target, val, Nothing)
      Catch
        ' Skip properties that cannot be copied
      End Try
    Next

  End Sub

  ''' <summary>
  ''' Routes warnings and errors to this object's Stack.
  ''' </summary>
  Public Function Deserialize(Of T)(xmlData As String) As T
    Return DeserializeFromString(Of T)(xmlData, Me.Stack)
  End Function

  Public Shared Function DeserializeFromString(Of T)(xmlData As String) As T
    Return DeserializeFromString(Of T)(xmlData, Nothing)
  End Function

  ''' <summary>
  ''' Returns Nothing for blank input or any failure, which is the default value when T is a value
  ''' type, so callers cannot tell an empty result from a failed one by the return alone. With
  ''' errorStack set, unknown XML is reported as warnings and deserialization carries on past it.
  ''' </summary>
  Public Shared Function DeserializeFromString(Of T)(xmlData As String, errorStack As lorvitroStack) As T
    If String.IsNullOrWhiteSpace(xmlData) Then Return Nothing
    Try
      ' Sanitizing first lets data with bare ampersands or characters outside the XML range parse
      ' instead of failing in the reader.
      Dim sanitizedData = SanitizeXmlString(xmlData)
      Dim serializer As New XmlSerializer(GetType(T))
      If errorStack IsNot Nothing Then
        ' The handlers capture errorStack, so each warning goes to the caller's stack with this
        ' method's name as its source.
        AddHandler serializer.UnknownNode, Sub(sender, e)
                                             errorStack.Push(
                                          $"Unknown Node: {e.Name} at Line {e.LineNumber.ToString()}, Col {e.LinePosition.ToString()}",
                                          lorvitroMessage.eSeverity.msWarn, "DeserializeFromString")
                                           End Sub
        AddHandler serializer.UnknownAttribute, Sub(sender, e)
                                                  errorStack.Push(
                                          $"Unknown Attribute: {e.Attr.Name} at Line {e.LineNumber.ToString()}, Col {e.LinePosition.ToString()}",
                                          lorvitroMessage.eSeverity.msWarn, "DeserializeFromString")
                                                End Sub
        AddHandler serializer.UnknownElement, Sub(sender, e)
                                                errorStack.Push(
                                          $"Unknown Element: <{e.Element.Name}> at Line {e.LineNumber.ToString()}, Col {e.LinePosition.ToString()}. Expected: {e.ExpectedElements}",
                                          lorvitroMessage.eSeverity.msWarn, "DeserializeFromString")
                                              End Sub
      End If
      Using reader As New StringReader(sanitizedData)
        Using xmlReader = XmlReader.Create(reader, lorvitroXML.GetReaderSettings())
          Return CType(serializer.Deserialize(xmlReader), T)
        End Using
      End Using
    Catch ex As Exception
      If errorStack IsNot Nothing Then
        ' The summary line names the target type, and LogException then adds the message of every
        ' exception in the inner chain.
        errorStack.Push($"XML Deserialization Exception for type {GetType(T).Name}: {ex.Message}", lorvitroMessage.eSeverity.msError)
        LogException(ex, errorStack)
      End If
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Serializes a freshly constructed T so the output shows the values set by initializers and the
  ''' constructor. T needs a public parameterless constructor; otherwise the exception is logged and
  ''' an empty string comes back.
  ''' </summary>
  Public Shared Function GenerateTemplate(Of T)(Optional errorStack As lorvitroStack = Nothing) As String
    Try
      ' Create a new instance to trigger property initializers
      Dim instance = Activator.CreateInstance(Of T)()
      Return SerializeToString(instance, GetType(T), errorStack)
    Catch ex As Exception
      If errorStack IsNot Nothing Then
        errorStack.Push("Error generating template for type: " & GetType(T).Name, lorvitroMessage.eSeverity.msInfo)
      End If
      LogException(ex, errorStack)
      Return String.Empty
    End Try
  End Function

  Private Shared Function GetCleanNamespaces() As XmlSerializerNamespaces
    ' Passing this set to Serialize makes the root declare only the xsi and xsd prefixes.
    Dim ns As New XmlSerializerNamespaces()
    ' Explicitly add only the standard 'xsi' and 'xsd' namespaces.
    ' This ensures we don't inherit any unwanted root namespaces or prefixes.
    ns.Add("xsi", "http://www.w3.org/2001/XMLSchema-instance")
    ns.Add("xsd", "http://www.w3.org/2001/XMLSchema")
    Return ns
  End Function

  Private Shared Function GetReaderSettings() As XmlReaderSettings
    Dim settings As New XmlReaderSettings()
    ' With CheckCharacters off, the reader accepts character references to characters that XML
    ' does not allow. IgnoreWhitespace drops whitespace-only text between elements.
    settings.CheckCharacters = False
    settings.IgnoreWhitespace = True
    Return settings
  End Function

  ''' <summary>
  ''' Output is indented by two spaces, keeps the XML declaration and is UTF-8 without a byte order
  ''' mark when written to a stream.
  ''' </summary>
  Private Shared Function GetWriterSettings() As XmlWriterSettings
    Dim settings As New XmlWriterSettings()
    settings.Indent = True
    settings.IndentChars = "  "
    settings.OmitXmlDeclaration = False
    settings.Encoding = New UTF8Encoding(False)
    settings.CheckCharacters = False
    Return settings
  End Function

  ''' <summary>
  ''' Deserializes straight from the file stream with no sanitizing, so a bare ampersand in the file
  ''' makes the load fail. Failure pushes an info line plus the exception chain and returns Nothing.
  ''' </summary>
  Private Shared Function LoadAsIs(Of T)(filePath As String, errorStack As lorvitroStack) As T
    Try
      Dim serializer As New XmlSerializer(GetType(T))
      Using stream As New FileStream(filePath, FileMode.Open, FileAccess.Read)
        Using reader = XmlReader.Create(stream, lorvitroXML.GetReaderSettings())
          Return CType(serializer.Deserialize(reader), T)
        End Using
      End Using
    Catch ex As Exception
      If errorStack IsNot Nothing Then
        errorStack.Push("Failed loading file (AsIs): " & filePath, lorvitroMessage.eSeverity.msInfo)
      End If
      LogException(ex, errorStack)
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' A blank or missing path returns Nothing with an info message. Otherwise reordering runs when
  ''' either reorder or ForceReorderingOnLoad is True.
  ''' </summary>
  Public Shared Function LoadFromFile(Of T)(filePath As String, errorStack As lorvitroStack, Optional reorder As Boolean = False) As T
    If String.IsNullOrWhiteSpace(filePath) OrElse Not IO.File.Exists(filePath) Then
      If errorStack IsNot Nothing Then
        errorStack.Push("File not found: " & filePath, lorvitroMessage.eSeverity.msInfo)
      End If
      Return Nothing
    End If

    If reorder OrElse ForceReorderingOnLoad Then
      Return LoadWithReordering(Of T)(filePath, errorStack)
    Else
      Return LoadAsIs(Of T)(filePath, errorStack)
    End If
  End Function

  Public Function LoadFromFile(Of T)(filePath As String, Optional reorder As Boolean = False) As T
    Return LoadFromFile(Of T)(filePath, Me.Stack, reorder)
  End Function

  ''' <summary>
  ''' Loads a new T and copies its serializable properties onto the existing target, so other
  ''' references to target see the loaded values. A null target returns False before the Try, so
  ''' nothing is forwarded in that case. On every later path, the Finally passes this object's Stack
  ''' into the target's own Stack, but only when the target derives from lorvitroBase and AddCount
  ''' is above zero.
  ''' </summary>
  Public Function LoadInto(Of T As Class)(target As T, filePath As String, Optional reorder As Boolean = False) As Boolean
    If target Is Nothing Then Return False
    Try
      Dim obj = LoadFromFile(Of T)(filePath, Me.Stack, reorder)
      If obj Is Nothing Then Return False
      CopySerializedProperties(obj, target)
      Return True

    Finally
      Dim child = TryCast(target, lorvitroBase)
      If child IsNot Nothing Then
        If Me.Stack.AddCount > 0 Then
          child.Stack.Push(Me.Stack, lorvitroMessage.eSeverity.msInfo)
        End If
      End If
    End Try
  End Function

  ''' <summary>
  ''' Uses the target's runtime type, so a derived instance loads as its own type. A missing file is
  ''' logged here as an error on this object's Stack and is not forwarded to the target.
  ''' </summary>
  Public Function LoadInto(target As lorvitroBase, filePath As String, Optional reorder As Boolean = False) As Boolean
    If target Is Nothing OrElse String.IsNullOrWhiteSpace(filePath) OrElse Not IO.File.Exists(filePath) Then
      Me.Stack.Push("File not found: " & filePath, lorvitroMessage.eSeverity.msError)
      Return False
    End If

    Try
      Dim obj = LoadFromFile(target.GetType(), filePath, Me.Stack, reorder)
      If obj Is Nothing Then Return False

      CopySerializedProperties(obj, target)
      Return True

    Finally
      If Me.Stack.AddCount > 0 Then
        target.Stack.Push(Me.Stack, lorvitroMessage.eSeverity.msInfo)
      End If
    End Try
  End Function

  ''' <summary>
  ''' Does the same dispatch as the generic overload, but for a type known only at run time; it
  ''' serves the non-generic LoadInto.
  ''' </summary>
  Private Shared Function LoadFromFile(targetType As Type, filePath As String, errorStack As lorvitroStack, Optional reorder As Boolean = False) As Object
    If targetType Is Nothing OrElse String.IsNullOrWhiteSpace(filePath) OrElse Not IO.File.Exists(filePath) Then
      If errorStack IsNot Nothing Then
        errorStack.Push("File not found: " & filePath, lorvitroMessage.eSeverity.msInfo)
      End If
      Return Nothing
    End If

    If reorder OrElse ForceReorderingOnLoad Then
      Return LoadWithReordering(targetType, filePath, errorStack)
    Else
      Return LoadAsIs(targetType, filePath, errorStack)
    End If
  End Function

  ''' <summary>
  ''' Behaves like the generic LoadAsIs and returns an untyped object that the caller must cast.
  ''' </summary>
  Private Shared Function LoadAsIs(targetType As Type, filePath As String, errorStack As lorvitroStack) As Object
    Try
      Dim serializer As New XmlSerializer(targetType)
      Using stream As New FileStream(filePath, FileMode.Open, FileAccess.Read)
        Using reader = XmlReader.Create(stream, lorvitroXML.GetReaderSettings())
          Return serializer.Deserialize(reader)
        End Using
      End Using
    Catch ex As Exception
      If errorStack IsNot Nothing Then
        errorStack.Push("Failed loading file (AsIs): " & filePath, lorvitroMessage.eSeverity.msInfo)
      End If
      LogException(ex, errorStack)
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Loads the file into an XDocument, applies renames only when mappings exist and then sorts, so
  ''' the serializer sees elements in the order the current class declares. When a stack is given, a
  ''' warning is always pushed: a migration message if any tag was renamed, otherwise a reordered
  ''' message, even when the order did not actually change.
  ''' </summary>
  Private Shared Function LoadWithReordering(targetType As Type, filePath As String, errorStack As lorvitroStack) As Object
    Try
      Dim doc As XDocument
      ' Passed ByRef through the recursive rename, so a rename at any depth sets it.
      Dim changesMade As Boolean = False

      Using reader As XmlReader = XmlReader.Create(filePath, lorvitroXML.GetReaderSettings())
        doc = XDocument.Load(reader)
      End Using

      If doc.Root IsNot Nothing Then
        If _legacyMappings.Count > 0 Then
          PerformLegacyRenaming(doc.Root, errorStack, changesMade)
        End If

        ' Sorting runs after renaming so that renamed tags match the element names taken from the
        ' type's properties.
        SortElementsRecursive(doc.Root, targetType)
      End If

      If errorStack IsNot Nothing Then
        If changesMade Then
          errorStack.Push(New lorvitroMessage("File Migration Applied: XML tags were updated to match current Class definitions.", lorvitroMessage.eSeverity.msWarn))
        Else
          errorStack.Push(New lorvitroMessage("Legacy File Detected: XML elements were reordered.", lorvitroMessage.eSeverity.msWarn))
        End If
      End If

      Dim serializer As New XmlSerializer(targetType)
      Using reader As XmlReader = doc.CreateReader()
        Return serializer.Deserialize(reader)
      End Using

    Catch ex As Exception
      If errorStack IsNot Nothing Then
        errorStack.Push("Failed loading file (Reordered/Migrated): " & filePath, lorvitroMessage.eSeverity.msInfo)
      End If
      LogException(ex, errorStack)
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Generic twin of the untyped reordering load, with the same rename, sort and warning steps, and
  ''' a cast to T at the end.
  ''' </summary>
  Private Shared Function LoadWithReordering(Of T)(filePath As String, errorStack As lorvitroStack) As T
    Try
      Dim doc As XDocument
      Dim changesMade As Boolean = False

      Using reader As XmlReader = XmlReader.Create(filePath, lorvitroXML.GetReaderSettings())
        doc = XDocument.Load(reader)
      End Using

      If doc.Root IsNot Nothing Then
        If _legacyMappings.Count > 0 Then
          PerformLegacyRenaming(doc.Root, errorStack, changesMade)
        End If

        SortElementsRecursive(doc.Root, GetType(T))
      End If

      If errorStack IsNot Nothing Then
        If changesMade Then
          errorStack.Push(New lorvitroMessage("File Migration Applied: XML tags were updated to match current Class definitions.", lorvitroMessage.eSeverity.msWarn))
        Else
          errorStack.Push(New lorvitroMessage("Legacy File Detected: XML elements were reordered.", lorvitroMessage.eSeverity.msWarn))
        End If
      End If

      Dim serializer As New XmlSerializer(GetType(T))
      Using reader As XmlReader = doc.CreateReader()
        Return CType(serializer.Deserialize(reader), T)
      End Using

    Catch ex As Exception
      If errorStack IsNot Nothing Then
        errorStack.Push("Failed loading file (Reordered/Migrated): " & filePath, lorvitroMessage.eSeverity.msInfo)
      End If
      LogException(ex, errorStack)
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Walks the InnerException chain and pushes each message as an error, with one more marker at
  ''' each level. For example, the outer message has no prefix, its inner one gets "  &gt;&gt; " and
  ''' the next gets "  &gt;&gt;   &gt;&gt; ". A null stack pushes nothing.
  ''' </summary>
  Private Shared Sub LogException(ex As Exception, stack As lorvitroStack)
    Dim prefix As String = ""
    While ex IsNot Nothing
      If stack IsNot Nothing Then
        stack.Push(New lorvitroMessage(prefix & ex.Message, lorvitroMessage.eSeverity.msError))
      End If
      Dim trace = ex.StackTrace
      ex = ex.InnerException
      prefix &= "  >> "
    End While
  End Sub

  ''' <summary>
  ''' Renames depth first: the element itself, then its attributes, then each child. Lookup ignores
  ''' case, but the equality check does not, so a mapping from Colour to Color also renames
  ''' &lt;colour&gt; and &lt;COLOUR&gt;. A mapping to the identical name changes nothing and does
  ''' not set changesMade. Renamed elements keep their namespace.
  ''' </summary>
  Private Shared Sub PerformLegacyRenaming(element As XElement, errorStack As lorvitroStack, ByRef changesMade As Boolean)
    Dim nodeName As String = element.Name.LocalName
    Dim newNodeName As String

    If _legacyMappings.ContainsKey(nodeName) Then
      newNodeName = _legacyMappings(nodeName)
      If nodeName <> newNodeName Then
        element.Name = XName.Get(newNodeName, element.Name.NamespaceName)
        If errorStack IsNot Nothing Then errorStack.Push(New lorvitroMessage($"Migration: Renamed Element <{nodeName}> to <{newNodeName}>", lorvitroMessage.eSeverity.msWarn))
        changesMade = True
      End If
    End If

    ' The attributes are snapshotted into a list because the loop adds and removes attributes on
    ' the same element.
    For Each attr In element.Attributes().ToList()
      If _legacyMappings.ContainsKey(attr.Name.LocalName) Then
        Dim newAttrName As String = _legacyMappings(attr.Name.LocalName)
        If attr.Name.LocalName <> newAttrName Then
          ' The new attribute has no namespace. If an attribute with the new name already exists,
          ' its value is overwritten by the legacy one.
          element.SetAttributeValue(XName.Get(newAttrName), attr.Value)
          attr.Remove()
          If errorStack IsNot Nothing Then errorStack.Push(New lorvitroMessage($"Migration: Renamed Attribute '{attr.Name.LocalName}' to '{newAttrName}'", lorvitroMessage.eSeverity.msWarn))
          changesMade = True
        End If
      End If
    Next

    For Each child As XElement In element.Elements()
      PerformLegacyRenaming(child, errorStack, changesMade)
    Next
  End Sub

  ''' <summary>
  ''' The first registration for an old name wins, compared case-insensitively; later calls for that
  ''' name are ignored.
  ''' </summary>
  Public Shared Sub RegisterLegacyMapping(oldTagName As String, newTagName As String)
    SyncLock _legacyMappings
      If Not _legacyMappings.ContainsKey(oldTagName) Then
        _legacyMappings.Add(oldTagName, newTagName)
      End If
    End SyncLock
  End Sub

  ''' <summary>
  ''' Adds the suffix if it is missing and prefixes the folder by plain concatenation, so
  ''' defaultFolder should end with a separator. For example, "show1" with ".xml" and "shows\" gives
  ''' "shows\show1.xml". If the file does not exist, a modal box is shown for a non-empty path, and
  ''' fallbackFunc's result, if any, is returned without checking it. An empty input skips the box
  ''' and goes straight to the fallback.
  ''' </summary>
  Public Shared Function ResolveFilePath(inputPath As String, suffix As String, defaultFolder As String,
                          headerName As String, fallbackFunc As Func(Of String)) As String
    Dim answer As String = inputPath
    If Not String.IsNullOrEmpty(answer) Then
      If Not answer.EndsWith(suffix, StringComparison.OrdinalIgnoreCase) Then
        answer &= suffix
      End If
      If Not answer.StartsWith(defaultFolder, StringComparison.OrdinalIgnoreCase) Then
        answer = defaultFolder & answer
      End If
    End If
    If Not File.Exists(answer) Then
      If Not String.IsNullOrEmpty(answer) Then
        MsgBox($"{headerName} {answer}" & vbCrLf & "does not exist, please select a replacement", MsgBoxStyle.ApplicationModal Or MsgBoxStyle.OkOnly, "MusicShow")
      End If
      If fallbackFunc IsNot Nothing Then
        answer = fallbackFunc()
      End If
    End If
    Return answer
  End Function

  Public Shared Function SanitizeXmlString(xmlData As String) As String
    If String.IsNullOrWhiteSpace(xmlData) Then Return xmlData
    ' Any ampersand that does not start one of the five named entities or a numeric reference is
    ' escaped. Example: "Rock & Roll" becomes "Rock &amp; Roll", "&amp;" stays unchanged, and
    ' "&nbsp;" becomes "&amp;nbsp;".
    Dim cleanData = System.Text.RegularExpressions.Regex.Replace(xmlData, "&(?!(amp|lt|gt|quot|apos|#[0-9]+|#x[0-9a-fA-F]+);)", "&amp;")
    ' Next, drops every character that XML 1.0 does not allow, such as U+0001 or a lone surrogate
    ' half.
    Dim sb As New StringBuilder(cleanData.Length)
    For i As Integer = 0 To cleanData.Length - 1
      Dim ch As Char = cleanData(i)
      If XmlConvert.IsXmlChar(ch) Then
        sb.Append(ch)
      ElseIf i + 1 < cleanData.Length AndAlso XmlConvert.IsXmlSurrogatePair(cleanData(i + 1), ch) Then
        sb.Append(ch).Append(cleanData(i + 1))
        i += 1
      End If
    Next
    Return sb.ToString()
  End Function

  Public Sub SaveToFile(Of T)(obj As T, filePath As String)
    ' Sends failures to this object's Stack.
    SaveToFile(obj, filePath, Me.Stack)
  End Sub

  ''' <summary>
  ''' A null object pushes an info line and then throws, unlike the other failures, which are only
  ''' logged. Serialization uses the object's runtime type, so a derived instance is written with
  ''' its own fields. A missing directory is created first.
  ''' </summary>
  Public Shared Sub SaveToFile(Of T)(obj As T, filePath As String, Optional errorStack As lorvitroStack = Nothing)
    If obj Is Nothing Then
      If errorStack IsNot Nothing Then errorStack.Push("Object to save was Nothing.", lorvitroMessage.eSeverity.msInfo)
      Throw New ArgumentNullException(NameOf(obj))
    End If

    Try
      Dim dir As String = Path.GetDirectoryName(filePath)
      If Not String.IsNullOrEmpty(dir) AndAlso Not Directory.Exists(dir) Then
        Directory.CreateDirectory(dir)
      End If

      Dim objType As Type = obj.GetType()
      Dim serializer As New XmlSerializer(objType)

      ' FileMode.Create replaces any existing file with the new content.
      Using stream As New FileStream(filePath, FileMode.Create, FileAccess.Write)
        Using writer = XmlWriter.Create(stream, lorvitroXML.GetWriterSettings())
          WriteHeader(writer, objType)
          serializer.Serialize(writer, obj, lorvitroXML.GetCleanNamespaces())
        End Using
      End Using
    Catch ex As Exception
      LogException(ex, errorStack)
    End Try
  End Sub

  ''' <summary>
  ''' Serializes as the given type, not the runtime type. The string is read after the inner writer
  ''' is disposed, so all output has been flushed into it. Because it is written to a string, the
  ''' declaration names utf-16.
  ''' </summary>
  Public Shared Function SerializeToString(obj As Object, type As Type, Optional errorStack As lorvitroStack = Nothing) As String
    If obj Is Nothing Then Return String.Empty
    Try
      Dim serializer As New XmlSerializer(type)
      Using writer As New StringWriter()
        Using xmlWriter = XmlWriter.Create(writer, lorvitroXML.GetWriterSettings())
          WriteHeader(xmlWriter, type)
          serializer.Serialize(xmlWriter, obj, lorvitroXML.GetCleanNamespaces())
        End Using
        Return writer.ToString()
      End Using
    Catch ex As Exception
      LogException(ex, errorStack)
      Return String.Empty
    End Try
  End Function

  ''' <summary>
  ''' With a single argument, this overload is chosen over the one with the optional stack, so no
  ''' stack receives errors.
  ''' </summary>
  Public Shared Function SerializeToString(Of T)(obj As T) As String
    Return SerializeToString(obj, GetType(T), Nothing)
  End Function

  Public Shared Function SerializeToString(Of T)(obj As T, Optional errorStack As lorvitroStack = Nothing) As String
    Return SerializeToString(obj, GetType(T), errorStack)
  End Function

  ''' <summary>
  ''' Reorders child elements by the XmlElement Order of the type's properties, keyed by ElementName
  ''' or else by the property name, with keys matched case-sensitively. Children with no Order sort
  ''' as 9999, and ties keep file order because OrderBy is stable. Unknown children go last in their
  ''' original order. For example, with A Order=2, B Order=1 and C unordered,
  ''' &lt;C/&gt;&lt;A/&gt;&lt;X/&gt;&lt;B/&gt; becomes &lt;B/&gt;&lt;A/&gt;&lt;C/&gt;&lt;X/&gt;. Two
  ''' properties mapping to the same name make ToDictionary throw, which fails the load.
  ''' </summary>
  Private Shared Sub SortElementsRecursive(element As XElement, type As Type)
    If type Is Nothing OrElse type.IsPrimitive OrElse type Is GetType(String) Then Return

    Dim orderedTags = type.GetProperties().
      Select(Function(p) New With {.Prop = p, .Attrib = CType(Attribute.GetCustomAttribute(p, GetType(XmlElementAttribute)), XmlElementAttribute)}).
      Where(Function(x) x.Attrib IsNot Nothing).
      ToDictionary(Function(x) If(String.IsNullOrEmpty(x.Attrib.ElementName), x.Prop.Name, x.Attrib.ElementName), Function(x) x)

    If orderedTags.Count > 0 Then
      ' The children are copied into lists before they are removed, so the loops below still hold them
      ' after they are detached.
      Dim children = element.Elements().ToList()
      Dim known = children.Where(Function(c) orderedTags.ContainsKey(c.Name.LocalName)).
        OrderBy(Function(c) If(orderedTags(c.Name.LocalName).Attrib.Order <> -1,
                                orderedTags(c.Name.LocalName).Attrib.Order, 9999)).ToList()
      Dim unknown = children.Where(Function(c) Not orderedTags.ContainsKey(c.Name.LocalName)).ToList()

      ' Only element children are detached; text and comments stay, so the re-added elements end
      ' up after them.
      element.Elements().Remove()

      For Each child In known
        element.Add(child)
        ' Arrays and List(Of) properties are unwrapped to their item type, so each repeated item
        ' element is sorted as that type. Nested levels under a type with no tagged properties
        ' keep their file order.
        Dim childType = orderedTags(child.Name.LocalName).Prop.PropertyType
        If childType.IsArray Then
          childType = childType.GetElementType()
        ElseIf childType.IsGenericType AndAlso childType.GetGenericTypeDefinition() Is GetType(List(Of )) Then
          childType = childType.GetGenericArguments()(0)
        End If
        SortElementsRecursive(child, childType)
      Next

      For Each child In unknown
        element.Add(child)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Loads the file directly, with no sanitizing or reordering, and reports unknown nodes,
  ''' attributes with their values and unknown elements as info messages. This lets a file be
  ''' checked against T.
  ''' </summary>
  Public Shared Function TestFromFile(Of T)(filePath As String, errorStack As lorvitroStack) As T
    If String.IsNullOrWhiteSpace(filePath) OrElse Not IO.File.Exists(filePath) Then
      If errorStack IsNot Nothing Then errorStack.Push("File not found: " & filePath, lorvitroMessage.eSeverity.msInfo)
      Return Nothing
    End If
    Try
      Dim serializer As New XmlSerializer(GetType(T))
      If errorStack IsNot Nothing Then
        AddHandler serializer.UnknownNode, Sub(sender, e) errorStack.Push($"Unknown Node: Type[{e.NodeType}] Name[{e.Name}] at Line {e.LineNumber}, Col {e.LinePosition}", lorvitroMessage.eSeverity.msInfo)
        AddHandler serializer.UnknownAttribute, Sub(sender, e) errorStack.Push($"Unknown Attribute: {e.Attr.Name}='{e.Attr.Value}' at Line {e.LineNumber}, Col {e.LinePosition}", lorvitroMessage.eSeverity.msInfo)
        AddHandler serializer.UnknownElement, Sub(sender, e) errorStack.Push($"Unknown Element: <{e.Element.Name}> at Line {e.LineNumber}, Col {e.LinePosition}. Expected: {e.ExpectedElements}", lorvitroMessage.eSeverity.msInfo)
      End If
      Using stream As New FileStream(filePath, FileMode.Open, FileAccess.Read)
        Using reader = XmlReader.Create(stream, lorvitroXML.GetReaderSettings())
          Return CType(serializer.Deserialize(reader), T)
        End Using
      End Using
    Catch ex As Exception
      If errorStack IsNot Nothing Then errorStack.Push("Exception loading file: " & filePath, lorvitroMessage.eSeverity.msInfo)
      LogException(ex, errorStack)
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Builds a header comment with the generation time, type name, user, machine, product name,
  ''' version, serial number and license type. Any exception while building it is swallowed, so the
  ''' document is still written, only without the header.
  ''' </summary>
  Private Shared Sub WriteHeader(writer As XmlWriter, type As Type)
    Try
      Dim sb As New StringBuilder()
      Dim theProd As New clsMusicShow.Product(clsMusicShow.Product.eProduct.stShow, My.Application, String.Empty, WinEnviron.winser)
      Dim assemblyInfo = My.Application.Info

      sb.AppendLine()
      sb.AppendLine($"  Generated: {DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")}")
      sb.AppendLine($"  Type:      {type.Name}")
      sb.AppendLine($"  Author:    {Environment.UserName} on {Environment.MachineName}")
      sb.AppendLine($"  Software:  {assemblyInfo.ProductName}")
      sb.AppendLine($"  Version:   {assemblyInfo.Version.ToString()}")
      sb.AppendLine($"  Serial Number: {theProd.ProductNumber}")
      sb.AppendLine($"  License Type: {theProd.LicenseType.ToString()}")

      writer.WriteComment(sb.ToString())
    Catch
      ' Ignore
    End Try
  End Sub

#End Region

End Class
