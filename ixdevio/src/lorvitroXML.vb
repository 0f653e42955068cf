Imports System.Collections.Concurrent
Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' Wrapper class to handle the serialization and deserialization of any object type instanced 
''' and derived from the "lorvitroXMLBase" class;
''' </summary>
Public Class lorvitroXML
    Inherits lorvitroBase

    ''' <summary>
    ''' Property lists are built once per type and reused by every copy; ConcurrentDictionary
    ''' lets several loads share the cache without extra locking.
    ''' </summary>
    Private ReadOnly _propertyCache As New ConcurrentDictionary(Of Type, PropertyInfo())

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Because this is Shadows rather than Overrides, callers holding a lorvitroBase reference
    ''' still get the base Status.
    ''' </summary>
    Public Shadows ReadOnly Property Status As lorvitroMessages
        Get
            Dim _objstatus As lorvitroMessages = StatusMessages("Status")
            _objstatus.StoreSep("lorvitroXML", "Status")
            Return _objstatus
        End Get
    End Property

    Private Function CopySerializedProperties(source As Object, target As Object) As Boolean
        If source Is Nothing OrElse target Is Nothing Then Return False
        Dim _type As Type = source.GetType()
        ' Only public instance properties that can be both read and written, and that are not
        ' marked XmlIgnore, are copied. This keeps the target's XMLFile and XMLState from
        ' being overwritten by the temporary object.
        Dim _props = _propertyCache.GetOrAdd(_type,
        Function(t) t.GetProperties(BindingFlags.Instance Or BindingFlags.Public) _
            .Where(Function(p) p.CanRead AndAlso
                               p.CanWrite AndAlso
                               Not p.IsDefined(GetType(XmlIgnoreAttribute), True)) _
            .ToArray())
        ' The copy stops at the first property whose getter or setter throws. Properties
        ' assigned before that point keep their new values, so the target can be partly
        ' updated when False is returned.
        Try
            For Each _prop In _props
                Dim _val = _prop.GetValue(source)
                _prop.SetValue(target, _val)
            Next
            Return True
        Catch _ex As Exception
            Push("Property copy failed: " & _ex.Message,
                 lorvitroMessages.lorvitroMessage.eSeverity.msError,
                 lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag,
                 "CopySerializedProperties")
            Return False
        End Try
    End Function

    Public Function LoadFromString(target As lorvitroXMLBase, xmlData As String) As lorvitroXMLBase.eXmlState
        Dim result As lorvitroXMLBase.eXmlState = lorvitroXMLBase.eXmlState.NotProcessed
        lorvitroMessages.Clear()

        ' Success needs both a clean deserialization and a complete property copy. If either
        ' fails, the result is DeserializedFailed.
        Dim _deserialized = DeserializeToInstance(target.GetType(), xmlData, result)

        If result = lorvitroXMLBase.eXmlState.DeserializedSuccess AndAlso
           CopySerializedProperties(_deserialized, target) Then
            Return lorvitroXMLBase.eXmlState.DeserializedSuccess
        End If

        Return lorvitroXMLBase.eXmlState.DeserializedFailed
    End Function

    Private Function DeserializeToInstance(objType As Type, xmlData As String, ByRef loadstate As lorvitroXMLBase.eXmlState) As Object
        lorvitroMessages.Clear()

        Try
            Dim serializer As New XmlSerializer(objType)
            AttachSerializationHandlers(serializer)

            ' The text is sanitized before parsing because the reader settings turn off
            ' character checking.
            Using reader As StringReader = New StringReader(SanitizeXmlString(xmlData))
                Using _xmlrd As XmlReader = XmlReader.Create(reader, GetReaderSettings)

                    Dim _dseri = serializer.Deserialize(_xmlrd)

                    ' Check for errors after loading
                    If ContainsErrors Then
                        Push("XML DeserializeToInstance completed with structural errors.", lorvitroMessages.lorvitroMessage.eSeverity.msError,
                             lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag,
                             "DeserializeToInstance")
                        loadstate = lorvitroXMLBase.eXmlState.DeserializedFailed
                        Return Nothing
                    End If
                    loadstate = lorvitroXMLBase.eXmlState.DeserializedSuccess
                    Return _dseri
                End Using
            End Using
        Catch ex As Exception
            loadstate = lorvitroXMLBase.eXmlState.DeserializedFailed
            Push($"XML Fatal Error: {GetExceptionDetail(ex)}", lorvitroMessages.lorvitroMessage.eSeverity.msError,
                 lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag,
                 "DeserializeToInstance")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' All three handlers push at msError severity, even though their text says Warning. Any
    ''' unexpected content therefore counts as an error, not just a note.
    ''' </summary>
    Private Sub AttachSerializationHandlers(serializer As XmlSerializer)
        ' ○ Hook into unexpected XML elements.

        AddHandler serializer.UnknownElement, Sub(s, e)
                                                  Push($"XML Warning: Unexpected element <{e.Element.Name}> at line {e.LineNumber}.",
                                                       lorvitroMessages.lorvitroMessage.eSeverity.msError,
                                                       lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag,
                                                       "AttachSerializationHandlers")
                                              End Sub

        ' ○ Hook into unexpected XML attributes.

        AddHandler serializer.UnknownAttribute, Sub(s, e)
                                                    Push($"XML Warning: Unexpected attribute '{e.Attr.Name}' at line {e.LineNumber}.",
                                                         lorvitroMessages.lorvitroMessage.eSeverity.msError,
                                                         lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag,
                                                         "AttachSerializationHandlers")
                                                End Sub

        ' ○ Hook into unexpected XML nodes.
        AddHandler serializer.UnknownNode, Sub(s, e)
                                               Push($"XML Warning: Unexpected node '{e.Name}' (Type: {e.NodeType}) at line {e.LineNumber}.",
                                                    lorvitroMessages.lorvitroMessage.eSeverity.msError,
                                                    lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag,
                                                    "AttachSerializationHandlers")
                                           End Sub
    End Sub

    ''' <summary>
    ''' Loads data from an XML file into the specified target instance.
    ''' This routine does not create a new instance; instead, it populates the object's properties
    ''' </summary>
    ''' <param name="target">The object to load data into</param>
    ''' <param name="filePath">The full path to the XML file</param>
    ''' <param name="loadstate">A reference to the load state enumeration. Updated to reflect whether the deserialization was successful.</param>
    ''' <remarks>Any errors during loading are recorded; if errors are detected, the load state is set to DeserializedFailed.</remarks>
    Public Sub LoadInto(target As lorvitroXMLBase, filePath As String, ByRef loadstate As lorvitroXMLBase.eXmlState)
        ' Load-Stage 0

        If target Is Nothing OrElse String.IsNullOrWhiteSpace(filePath) OrElse Not File.Exists(filePath) Then
            Push($"File not found: {filePath}", lorvitroMessages.lorvitroMessage.eSeverity.msError,
                 lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag,
                 "LoadInto")
            loadstate = lorvitroXMLBase.eXmlState.DeserializedFailed
            Exit Sub
        End If

        Try
            ' Load-Stage 1: Create the serialization tool.
            Dim _objxmls As New XmlSerializer(target.GetType())

            ' Load-Stage 2: Attach the diagnostic hooks.
            AttachSerializationHandlers(_objxmls)

            Using _objftm As New FileStream(filePath, FileMode.Open, FileAccess.Read),
                  _objxtm As XmlReader = XmlReader.Create(_objftm, GetReaderSettings)
                ' Load-Stage 3: Deserialize to a temp object.
                Dim _tempobj As Object = _objxmls.Deserialize(_objxtm)
                ' Load-Stage 4: Copy all relevant properties to the target object.
                CopySerializedProperties(_tempobj, target)
                loadstate = lorvitroXMLBase.eXmlState.DeserializedSuccess
            End Using

        Catch ex As Exception
            loadstate = lorvitroXMLBase.eXmlState.DeserializedFailed
            Push($"XML Error: {GetExceptionDetail(ex)}", lorvitroMessages.lorvitroMessage.eSeverity.msError, lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag, "LoadInto")
        End Try

        ' This runs after the Try block, so recorded diagnostics can override a
        ' DeserializedSuccess set above.
        If ContainsErrors Then
            loadstate = lorvitroXMLBase.eXmlState.DeserializedFailed
            Push($"XML LoadInto completed with errors for file: {filePath}", lorvitroMessages.lorvitroMessage.eSeverity.msError, lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag, "LoadInto")
        End If
    End Sub

    ''' <summary>
    ''' Sanitizes the input XML string to prevent invalid XML formatting.
    ''' Escapes ampersands that are not part of an entity reference,
    ''' and ensures the string conforms to XML valid characters.
    ''' </summary>
    ''' <param name="xmlData">The raw XML string to be sanitized.</param>
    ''' <returns>A sanitized XML string that is safe for parsing.</returns>
    Public Function SanitizeXmlString(xmlData As String) As String
        ' A null, empty or whitespace-only input is returned as it is, without filtering.
        If String.IsNullOrWhiteSpace(xmlData) Then Return xmlData

        ' Step 1: Replace unescaped ampersands (&) that are NOT part of an entity reference.
        ' This handles cases like "&ampv=1" which break XML parsing.
        Dim _sanitized As String = Regex.Replace(xmlData, "&(?!(amp|lt|gt|quot|apos|#[0-9]+|#x[0-9a-fA-F]+);)", "&amp;")

        ' Step 2: Remove invalid XML characters by filtering based on valid XML 1.0 characters.
        Dim _validChars As New System.Text.StringBuilder(_sanitized.Length)
        ' IsXmlChar tests one UTF-16 unit at a time, and surrogate halves fail that test.
        ' Characters outside the Basic Multilingual Plane, such as emoji, are therefore
        ' kept as whole surrogate pairs; only unpaired halves are removed.
        For _i As Integer = 0 To _sanitized.Length - 1
            Dim _c As Char = _sanitized(_i)
            If XmlConvert.IsXmlChar(_c) Then
                _validChars.Append(_c)
            ElseIf _i + 1 < _sanitized.Length AndAlso Char.IsSurrogatePair(_c, _sanitized(_i + 1)) Then
                _validChars.Append(_c).Append(_sanitized(_i + 1))
                _i += 1
            End If
        Next

        Return _validChars.ToString()
    End Function

    ''' <summary>
    ''' Serializes the given object to an XML file.
    ''' </summary>
    ''' <remarks>Any errors during the serialization operation are added to the global lorvitroMessages object.</remarks>
    Public Sub SaveToFile(obj As Object, filePath As String, ByRef loadstate As lorvitroXMLBase.eXmlState)
        Try
            ' GetDirectoryName gives an empty string for a bare file name. In that case
            ' nothing is created and the file goes to the current directory.
            Dim _dir As String = Path.GetDirectoryName(filePath)
            If Not String.IsNullOrEmpty(_dir) AndAlso Not Directory.Exists(_dir) Then
                Directory.CreateDirectory(_dir)
            End If
            Dim _objtype As Type = obj.GetType()

            Dim xmls As New XmlSerializer(_objtype)
            ' FileMode.Create truncates an existing file before writing. An exception during
            ' Serialize leaves whatever was already written on disk.
            Using _ftms As New FileStream(filePath, FileMode.Create, FileAccess.Write),
                  _xtmw As XmlWriter = XmlWriter.Create(_ftms, GetWriterSettings())
                ' The header is written before Serialize, so the comment lands between the XML
                ' declaration and the root element, where comments are allowed.
                WriteHeader(_xtmw, _objtype)
                xmls.Serialize(_xtmw, obj, GetCleanNamespaces())
            End Using
            loadstate = lorvitroXMLBase.eXmlState.SerializedSuccess
        Catch ex As Exception
            loadstate = lorvitroXMLBase.eXmlState.SerializedFailed
            Push($"XML Error: {GetExceptionDetail(ex)}", lorvitroMessages.lorvitroMessage.eSeverity.msError, lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag, "SaveToFile")
        End Try
    End Sub

    ''' <summary>
    ''' Serializes the given object to an XML string using the System.Xml.Serialization.XmlSerializer class.
    ''' This can be used as-is, or to create more complex XML document.
    ''' </summary>
    ''' <remarks>Any errors that occur during this serialization operation are added to the global lorvitroMessages object.</remarks>
    ''' <returns>String: the serialized XML data. If a failure occurs, the result will be an empty string</returns>
    Public Function SerializeToString(obj As Object, type As Type, header As Boolean, ByRef loadstate As lorvitroXMLBase.eXmlState) As String
        Try
            Dim xmls As New XmlSerializer(type)
            Using _stws As New StringWriter()
                ' The XmlWriter must be disposed before _stws.ToString() so its buffered
                ' output is flushed. For the same reason the string is read outside the inner
                ' Using. Since StringWriter reports UTF-16, the declaration names utf-16 even
                ' though the writer settings ask for UTF-8.
                Using _xtmw = XmlWriter.Create(_stws, GetWriterSettings)
                    If header Then WriteHeader(_xtmw, type)
                    xmls.Serialize(_xtmw, obj, GetCleanNamespaces())
                End Using
                loadstate = lorvitroXMLBase.eXmlState.SerializedSuccess
                Return _stws.ToString()
            End Using
        Catch ex As Exception
            loadstate = lorvitroXMLBase.eXmlState.SerializedFailed
            Push($"XML Error: {GetExceptionDetail(ex)}", lorvitroMessages.lorvitroMessage.eSeverity.msError, lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag, "SerializeToString")
            ' Callers get an empty string on failure and must check loadstate to tell it apart
            ' from real output.
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Both prefixes are declared on the root element even when no xsi or xsd attribute is
    ''' used. This keeps the root's namespace declarations the same on every save.
    ''' </summary>
    Private Function GetCleanNamespaces() As XmlSerializerNamespaces
        Dim _cns As New XmlSerializerNamespaces()
        _cns.Add("xsi", "http://www.w3.org/2001/XMLSchema-instance")
        _cns.Add("xsd", "http://www.w3.org/2001/XMLSchema")
        Return _cns
    End Function

    ''' <summary>
    ''' Messages are joined outermost first. For example, outer "A" with inner "B" and innermost
    ''' "C" gives "A -&gt; B -&gt; C".
    ''' </summary>
    Private Function GetExceptionDetail(ex As Exception) As String
        Dim _detail As String = ex.Message
        Dim _inner As Exception = ex.InnerException
        Do While _inner IsNot Nothing
            _detail &= " -> " & _inner.Message
            _inner = _inner.InnerException
        Loop
        Return _detail
    End Function

    Private Function GetReaderSettings() As XmlReaderSettings
        Dim _set = New XmlReaderSettings()
        ' Invalid characters are not rejected by the reader. String input is filtered by
        ' SanitizeXmlString beforehand.
        _set.CheckCharacters = False
        _set.IgnoreWhitespace = True
        Return _set
    End Function

    Private Function GetWriterSettings() As XmlWriterSettings
        Dim settings As New XmlWriterSettings()
        settings.Indent = True
        settings.IndentChars = "  " ' Two spaces per indent level
        settings.OmitXmlDeclaration = False
        ' False suppresses the byte order mark, so files start directly with the XML
        ' declaration.
        settings.Encoding = New UTF8Encoding(False) ' Set encoding to UTF-8 without BOM
        'Do not check characters during serialization.
        settings.CheckCharacters = False
        Return settings
    End Function

    ''' <summary>
    ''' WriteComment throws if the text contains "--" or ends with "-". Any such failure, or a
    ''' failure reading product details, only drops the header; serialization goes on.
    ''' </summary>
    Private Sub WriteHeader(writer As XmlWriter, objType As Type)
        'The following block is noncritical and should never trigger exceptions that abort XML serialization.
        Try

            Dim _sbheader As New StringBuilder()
            Dim _prgauthor As String
            Dim _prgname As String
            Dim _prgserial As String

            If clsMusicShow.Product.IsDevMode Then
                _prgauthor = "  Author   : BraleNor & IxteNia"
                _prgname = "  Software : Music Show"
                _prgserial = String.Empty
            Else
                _prgauthor = $"  Author   : {Environment.UserName} on {Environment.MachineName}"
                _prgname = $"  Software : {My.Application.Info.ProductName} v{My.Application.Info.Version.ToString()}"
                ' The serial line carries its own line break because it is added with Append,
                ' not AppendLine. In dev mode it is empty and adds no blank line.
                _prgserial = $"  Serial   : {clsMusicShow.Product.Current.ProductNumber}" & vbCrLf
            End If
            _sbheader.AppendLine()
            _sbheader.AppendLine($"  Generated: {DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")}")
            _sbheader.AppendLine($"  Type     : {objType.Name}")
            _sbheader.AppendLine(_prgauthor)
            _sbheader.AppendLine(_prgname)
            _sbheader.Append(_prgserial)
            writer.WriteComment(_sbheader.ToString())
        Catch
            'Ignore all exceptions. Some serialization attempts require no header (custom document set).
        End Try

    End Sub

End Class

''' <summary>
''' An abstract base class used as a template for serializing and deserializing objects to and from XML.
''' It provides common XML serialization operations, properties, and error/status handlers.
''' </summary>
Public MustInherit Class lorvitroXMLBase
    Inherits lorvitroBase

#Region "Enumerations"

    ''' <summary>
    ''' Values are implicit, starting at 0, so NotApplicable is the default of an uninitialized
    ''' field.
    ''' </summary>
    Public Enum eXmlState
        NotApplicable
        NotProcessed
        Processing
        DeserializedSuccess
        DeserializedFailed
        SerializedSuccess
        SerializedFailed
    End Enum

#End Region

    Public Sub New()
        MyBase.New()
        XMLFile = String.Empty
        XMLState = eXmlState.NotApplicable
        ' Only types marked with XmlRoot start as NotProcessed. All others stay NotApplicable.
        If Me.GetType().IsDefined(GetType(XmlRootAttribute), True) Then
            XMLState = eXmlState.NotProcessed
        Else
            XMLState = eXmlState.NotApplicable
        End If

    End Sub

#Region "Deserialize handler"
    ''' <summary>
    ''' The following handlers are not supposed to access the global xml deserializer object.
    '''
    ''' Upon the completion of deserialization:
    ''' A specific deserialization success event is raised for any needed post-processing.
    ''' </summary>
    Protected Overridable Sub DeSerializedSuccess()

    End Sub

    ''' <summary>
    ''' Indicates a failure to load/deserialize the XML document, used to (re)set
    ''' the appropriate state of the object.
    ''' </summary>
    Protected Overridable Sub DeSerializedFailed()

    End Sub

#End Region

#Region "Serialize handler"

    ''' <summary>
    ''' The following handlers are not supposed to access the global xml serialize object.
    '''
    ''' Upon the completion of serialization:
    ''' A specific serialization success event is raised for any needed post-processing.
    ''' </summary>
    Protected Overridable Sub SerializedSuccess()

    End Sub

    ''' <summary>
    ''' Indicates a failure to serialize a file (basic failure to do so)
    ''' </summary>
    Protected Overridable Sub SerializedFailed()

    End Sub
#End Region

#Region "Base overrides"
    ''' <summary>
    ''' The file and state lines are added only once XMLFile has a value. Entries from the base
    ''' Status are appended after them.
    ''' </summary>
    Public Shadows Overridable ReadOnly Property Status As lorvitroMessages
        Get
            Dim _status As lorvitroMessages = StatusMessages(Me.GetType.Name)
            If Not String.IsNullOrEmpty(XMLFile) Then
                _status.StoreTitled("XMLFile", XMLFile, "Status")
                _status.StoreTitled("XMLState", XMLState.ToString, "Status")
            End If
            _status.Store(MyBase.Status)
            Return _status
        End Get
    End Property

    ''' <summary>
    ''' Perform data object validation
    ''' </summary>
    ''' <returns>True if data state is valid, false if invalid</returns>
    Public Overridable Function Validate(validatetype As eValidateType) As Boolean
        Return True
    End Function

#End Region

#Region "Properties"
    ''' <summary>
    ''' XmlIgnore keeps these out of the written XML. It also keeps them out of the property
    ''' copy, so loading never replaces the file path or state.
    ''' </summary>
    <XmlIgnore()>
    Public Property XMLFile As String
    <XmlIgnore()>
    Public Property XMLState As eXmlState

#End Region

#Region "Methods"

    ''' <summary>
    ''' Load Stage:
    ''' Initializes an object (this instance) from a serialized XML string.
    ''' </summary>
    ''' <param name="xmlData">An XML string expected to represent the serialized type.</param>
    Public Sub FromXmlString(xmlData As String)

        ' Each call uses a new lorvitroXML, so its messages are separate. Only XMLDiag
        ' messages are copied into this object, and only on failure.
        lorvitroMessages.Clear()

        Dim _objxmld As New lorvitroXML()
        'Deserialize, and copy all values to the current instance.
        Me.XMLState = _objxmld.LoadFromString(Me, xmlData)
        If Me.XMLState = eXmlState.DeserializedSuccess Then
            DeSerializedSuccess()
        Else
            If _objxmld.lorvitroMessages.AddCount > 0 Then Me.lorvitroMessages.Chain(_objxmld.lorvitroMessages.GetMessagesByType(lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag), "FromXmlString")
            DeSerializedFailed()
        End If
    End Sub

    ''' <summary>
    ''' Load Stage:
    ''' Initializes the object (this instance) from a serialized XML file.
    ''' </summary>
    ''' <param name="filePath">The full path + name of the XML file.</param>
    Public Sub LoadFromXmlFile(filePath As String)
        'Declaration of the data source (identical for load and save action).
        Me.XMLFile = filePath
        lorvitroMessages.Clear()
        ' XMLFile is set before loading, so after a failed load a later SaveToXmlFile()
        ' without a path still targets the same file.
        Dim _objxmld As New lorvitroXML()
        'Deserialize; read in all fields from the specified XML file.
        _objxmld.LoadInto(Me, filePath, Me.XMLState)
        'Verify the state of the de-serialized data.
        If Me.XMLState = eXmlState.DeserializedSuccess Then
            DeSerializedSuccess()
        Else
            If _objxmld.lorvitroMessages.AddCount > 0 Then Me.lorvitroMessages.Chain(_objxmld.lorvitroMessages.GetMessagesByType(lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag), "LoadFromXmlFile")
            DeSerializedFailed()
        End If
    End Sub

    ''' <summary>
    ''' Save Stage:
    ''' Saves the object to an XML file using serialization.
    ''' </summary>
    ''' <param name="filePath">Optional target file. If left empty, <see cref="XMLFile"/> is used</param>
    ''' <remarks>
    ''' <para>
    ''' Fails if no file path can be determined or if serialization fails.
    ''' </para>
    ''' </remarks>
    Public Sub SaveToXmlFile(Optional filePath As String = "")
        'Declaration of the data source (identical for load and save action).
        Dim xmlStorage As String = If(String.IsNullOrEmpty(filePath), XMLFile, filePath)
        'Clear all previous diagnostic stage messages.
        lorvitroMessages.Clear()
        'Verify the filename case. Fail to write anything if none has been supplied or defined.
        If String.IsNullOrEmpty(xmlStorage) Then
            lorvitroMessages.Store("Save failed: No target file path was specified.", lorvitroMessages.lorvitroMessage.eSeverity.msError, "SaveToXmlFile")
            XMLState = eXmlState.SerializedFailed
            Exit Sub
        End If

        'Xml serialization starting at stage 0.
        Dim _xtxml As New lorvitroXML()
        'Serialize; write out all fields to the specified data file.
        _xtxml.SaveToFile(Me, xmlStorage, Me.XMLState)
        'Verify the state of the serialized data.
        If Me.XMLState = eXmlState.SerializedSuccess Then
            SerializedSuccess()
        Else
            If _xtxml.lorvitroMessages.AddCount > 0 Then Me.lorvitroMessages.Chain(_xtxml.lorvitroMessages.GetMessagesByType(lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag), "SaveToXmlFile")
            SerializedFailed()
        End If
    End Sub

    ''' <summary>
    ''' Serializes the object a string, optionally including an XML header comment.
    ''' </summary>
    ''' <param name="header">Whether to include system/software metadata in the XML output. Default is <c>True</c>.</param>
    ''' <returns>The serialized XML string. Returns an empty string if serialization fails.</returns>
    ''' <remarks>
    ''' <para>
    ''' The header includes optional software, serial, and system metadata stored as an XML comment at the top of the document.
    ''' </para>
    ''' <note>
    ''' This method returns an empty string if serialization fails. Check <see cref="XMLState"/> for result status.
    ''' </note>
    ''' </remarks>
    Public Function ToXmlString(Optional header As Boolean = True) As String
        'Clear all previous diagnostic stage messages.
        lorvitroMessages.Clear()
        'Xml serialization starting at stage 0.
        Dim _xtxml As New lorvitroXML()

        'Serialize; write out all fields to a string.
        Dim _xdata = _xtxml.SerializeToString(Me, Me.GetType(), header, Me.XMLState)
        'Verify the state of the serialized data.
        If Me.XMLState = eXmlState.SerializedSuccess Then
            SerializedSuccess()
            Return _xdata
        Else
            If _xtxml.lorvitroMessages.AddCount > 0 Then Me.lorvitroMessages.Chain(_xtxml.lorvitroMessages.GetMessagesByType(lorvitroMessages.lorvitroMessage.eMessageType.XMLDiag), "ToXmlString")
            SerializedFailed()
            ' On failure _xdata is the empty string returned by SerializeToString.
            Return _xdata
        End If

    End Function

#End Region

End Class
