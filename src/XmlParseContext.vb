' Builds a record from an XML string by running a small table-driven state machine that walks the
' document with an XmlReader and copies the attributes of one named element into the record's
' fields. The constructor rewinds the stream from GetXmlStream, starts at state 26, and repeatedly
' calls the ParseSteps entry at index state less 26. Each step writes the next state through its
' ByRef nextState, and all steps share the reader, the current node data and a small return stack,
' which are locals of the constructor passed ByRef. Reading stops at the first matching empty
' element, at the matching end tag, or at the end of input, and each of those paths disposes the
' reader and pops state 44 to leave the loop. The Shared getters and setters set nextState to 0,
' and the one-argument instance setters wrap the Shared setters so ReadAttributes can call them
' directly.
Partial Public NotInheritable Class XmlParseContext
    Inherits RecordBase

#Region "アプリケーションで使用する変数を定義します。"

    ''' <summary>
    ''' Text5 and the fields below it are written during parsing only by ReadAttributes, and only
    ''' when the named element is found; otherwise they keep their defaults of Nothing, 0 or False.
    ''' </summary>
    Public Text5 As String

    Public Number7 As Integer

    Public Number8 As Integer

    Public Text6 As String

    Public Number9 As Integer

    Public Number10 As Integer

    Public Text7 As String

    Public Number11 As Integer

    ''' <summary>
    ''' ReadAttributes never sets Number12, so the parse leaves it at 0; in this class only the
    ''' Shared SetNumber12 writes it.
    ''' </summary>
    Public Number12 As Integer

    ''' <summary>
    ''' Like Number12, the parse never writes Text8, so it stays Nothing unless the Shared SetText8
    ''' is called.
    ''' </summary>
    Public Text8 As String

    Public Flag2 As Boolean

    Public Flag3 As Boolean

    ''' <summary>
    ''' The Shared constructor fills this once through InitMethodPointers, with one function pointer
    ''' for each public Shared method of this class.
    ''' </summary>
    Public Shared MethodPointers() As IntPtr
#End Region

#Region "アプリケーションが使用するメソッドを定義します。"
    ''' <summary>
    ''' Every Shared getter and setter sets nextState to 0 and is not an entry of ParseSteps, so
    ''' that value never drives the parse loop.
    ''' </summary>
    Public Shared Sub SetText7(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext, ByVal value As String)
        context.Text7 = value
        nextState = 0
    End Sub
    ''' <summary>
    ''' Reached from state 30 when the node is neither a start tag nor an end tag, such as text,
    ''' whitespace or a comment. It goes straight to 39 to read the next node without inspecting
    ''' this one.
    ''' </summary>
    Public Shared Sub SkipNode(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        nextState = 39
    End Sub
    ''' <summary>
    ''' Only nodes that CheckNodeType found were not start tags arrive here, so the EndElement test
    ''' separates closing tags from everything else.
    ''' </summary>
    Public Shared Sub CheckEndElement(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        ' An EndElement node goes to 36. Any other node type goes to 30.
        nextState = If(nodeType = System.Xml.XmlNodeType.EndElement, 36, 30)
    End Sub
    ''' <summary>
    ''' Returns whatever ReadAttributes or SetText5 last stored. This is Nothing if the named
    ''' element was never found.
    ''' </summary>
    Public Shared Function GetText5(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext) As String
        nextState = 0
        Return context.Text5
    End Function
    ''' <summary>
    ''' No parse step calls this, so Number12 changes only when a caller outside the loop uses it.
    ''' </summary>
    Public Shared Sub SetNumber12(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext, ByVal value As Int32)
        context.Number12 = value
        nextState = 0
    End Sub
    ''' <summary>
    ''' A closing tag with a different name goes to 35, which only forwards to 39, so reading
    ''' carries on past it. Closing tags of nested or unrelated elements therefore never end the
    ''' parse.
    ''' </summary>
    Public Shared Sub SkipEndElement(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        nextState = 35
    End Sub
    Public Shared Function GetText8(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext) As String
        nextState = 0
        Return context.Text8
    End Function
    Public Shared Function GetNumber9(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext) As Int32
        nextState = 0
        Return context.Number9
    End Function
    ''' <summary>
    ''' Normal end of parsing, reached from states 34, 38 and 39. Dropping currentReader and seeding
    ''' the stack with {44} makes the dispose step at 41 pop 44, which ends the constructor's loop.
    ''' Without this seed the stack would still be Nothing there and the pop would go to state 1.
    ''' </summary>
    Public Shared Sub ClearReader(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        currentReader = Nothing
        returnStack = New Int32() {44}
        nextState = 41
    End Sub
    ''' <summary>
    ''' Pops the front of returnStack into nextState by copying the rest into a new array one
    ''' element shorter. For {44, 7} it yields state 44 and leaves {7}. For {44} it yields 44 and
    ''' leaves an empty array, and the next pop of that empty array also goes to 44. A Nothing stack
    ''' leads to state 1.
    ''' </summary>
    Public Shared Sub PopReturnState(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        If returnStack IsNot Nothing Then
            If returnStack.Length = 0 Then
                nextState = 44
                Exit Sub
            End If
            nextState = returnStack(0)
            ' An upper bound of Length - 2 gives Length - 1 elements. For a one-element stack the
            ' bound is -1, which makes an empty array, so Array.Copy moves nothing.
            Dim remaining(returnStack.Length - 2) As Int32
            Array.Copy(returnStack, 1, remaining, 0, remaining.Length)
            returnStack = remaining
            Exit Sub
        End If
        nextState = 1
    End Sub
    Public Shared Function GetFlag2(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext) As Boolean
        nextState = 0
        Return context.Flag2
    End Function
    Public Shared Function GetFlag3(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext) As Boolean
        nextState = 0
        Return context.Flag3
    End Function
    ''' <summary>
    ''' A matching self-closing element has no end tag to wait for, so after its attributes are read
    ''' parsing ends at once through 40.
    ''' </summary>
    Public Shared Sub LeaveEmptyElement(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        nextState = 40
    End Sub
    Public Shared Function GetText6(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext) As String
        nextState = 0
        Return context.Text6
    End Function
    ''' <summary>
    ''' This is the first step, state 26. It lies outside the 27-to-40 catch range, so a failure
    ''' here leaves the constructor directly and no reader exists yet to dispose.
    ''' </summary>
    Public Shared Sub CreateReader(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        reader = System.Xml.XmlReader.Create(context.GetXmlStream())
        nextState = 27
    End Sub
    Public Shared Function GetNumber10(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext) As Int32
        nextState = 0
        Return context.Number10
    End Function
    Public Shared Sub CheckElementName(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        ' Uses the same name comparison as CheckEndElementName, but this one stores into
        ' elementName. A match goes to 33, anything else to 32.
        elementName = currentReader.Name
        nextState = If(elementName = HiddenStrings.GetString(-567267210), 33, 32)
    End Sub
    ''' <summary>
    ''' The end tag of the matching element closes the parse, so content after it is never read,
    ''' including any later element with the same name.
    ''' </summary>
    Public Shared Sub LeaveAtEndElement(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        nextState = 40
    End Sub
    ''' <summary>
    ''' Both variables refer to the same XmlReader. The node steps use currentReader, while reader
    ''' is kept so state 41 can dispose it after ClearReader has set currentReader to Nothing.
    ''' Control goes to 39 because a new reader sits before the first node and must call Read before
    ''' any node test.
    ''' </summary>
    Public Shared Sub CopyReader(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        currentReader = reader
        nextState = 39
    End Sub
    Public Shared Sub SetNumber10(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext, ByVal value As Int32)
        context.Number10 = value
        nextState = 0
    End Sub
    ''' <summary>
    ''' Runs with the reader on a start tag whose name matched. A missing attribute reaches the
    ''' conversions as Nothing, and text that CInt or CBool cannot convert throws. That exception is
    ''' caught in state 33, the reader is disposed, and the constructor rethrows it. If another
    ''' element with the same name appears before the end tag, its attributes are read again and
    ''' overwrite these values.
    ''' </summary>
    Public Shared Sub ReadAttributes(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        ' The attributes are read in a fixed order and converted (CInt, CBool, CChar) to the type of
        ' the field that each setter fills.
        context.SetNumber7(CInt(currentReader.GetAttribute(HiddenStrings.GetString(-567263272))))
        context.SetNumber8(CInt(currentReader.GetAttribute(HiddenStrings.GetString(-567263275))))
        context.SetNumber2(CInt(currentReader.GetAttribute(HiddenStrings.GetString(-567263302))))
        context.SetText1(currentReader.GetAttribute(HiddenStrings.GetString(-567263349)))
        context.SetFlag(CBool(currentReader.GetAttribute(HiddenStrings.GetString(-567263334))))
        context.SetFlag2(CBool(currentReader.GetAttribute(HiddenStrings.GetString(-567264151))))
        context.SetFlag3(CBool(currentReader.GetAttribute(HiddenStrings.GetString(-567264132))))
        context.SetNumber3(CInt(currentReader.GetAttribute(HiddenStrings.GetString(-567264180))))
        context.SetNumber1(CInt(currentReader.GetAttribute(HiddenStrings.GetString(-567267251))))
        context.SetText2(currentReader.GetAttribute(HiddenStrings.GetString(-567267322)))
        context.SetNumber6(CInt(currentReader.GetAttribute(HiddenStrings.GetString(-567264167))))
        context.SetNumber9(CInt(currentReader.GetAttribute(HiddenStrings.GetString(-567264216))))
        context.SetText5(currentReader.GetAttribute(HiddenStrings.GetString(-567264195)))
        context.SetLetter(CChar(currentReader.GetAttribute(HiddenStrings.GetString(-567267079))))
        context.SetNumber10(CInt(currentReader.GetAttribute(HiddenStrings.GetString(-567264253))))
        context.SetText7(currentReader.GetAttribute(HiddenStrings.GetString(-567264233)))
        context.SetNumber11(CInt(currentReader.GetAttribute(HiddenStrings.GetString(-567264028))))
        context.SetNumber5(CInt(currentReader.GetAttribute(HiddenStrings.GetString(-567267271))))
        context.SetText3(currentReader.GetAttribute(HiddenStrings.GetString(-567267275)))
        context.SetText6(currentReader.GetAttribute(HiddenStrings.GetString(-567264053)))
        context.SetText4(currentReader.GetAttribute(HiddenStrings.GetString(-567264060)))
        context.SetNumber4(CInt(currentReader.GetAttribute(HiddenStrings.GetString(-567264045))))
        ' Taken after the attributes so the branch reflects this start tag. For example, <x
        ' a="1"/> goes to 34 and ends the parse, while <x a="1"> goes to 35 and keeps reading
        ' toward its end tag.
        isEmptyElement = currentReader.IsEmptyElement
        nextState = If(Not isEmptyElement, 35, 34)
    End Sub
    Public Shared Function GetNumber7(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext) As Int32
        nextState = 0
        Return context.Number7
    End Function
    Public Shared Function GetText7(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext) As String
        nextState = 0
        Return context.Text7
    End Function
    Public Shared Sub SetFlag3(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext, ByVal value As Boolean)
        context.Flag3 = value
        nextState = 0
    End Sub
    ''' <summary>
    ''' Start tags with other names, such as an enclosing root element, are passed over by reading
    ''' on, so the named element is found at any depth.
    ''' </summary>
    Public Shared Sub SkipElement(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        nextState = 39
    End Sub
    Public Shared Sub SetNumber8(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext, ByVal value As Int32)
        context.Number8 = value
        nextState = 0
    End Sub
    Public Shared Sub SetNumber9(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext, ByVal value As Int32)
        context.Number9 = value
        nextState = 0
    End Sub
    Public Shared Sub CheckEndElementName(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        ' Compares the current node's name to the same name that CheckElementName checks.
        ' A match goes to 38, otherwise 37.
        nodeName = currentReader.Name
        nextState = If(nodeName = HiddenStrings.GetString(-567267210), 38, 37)
    End Sub
    Public Shared Sub SetNumber11(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext, ByVal value As Int32)
        context.Number11 = value
        nextState = 0
    End Sub
    ''' <summary>
    ''' Called once before the loop rather than through ParseSteps, so its nextState of 0 is
    ''' overwritten with 26. Seeking to the start lets the reader created in state 26 see the whole
    ''' document, whatever position the stream was left at.
    ''' </summary>
    Public Shared Sub RewindXml(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        context.GetXmlStream().Seek(0L, System.IO.SeekOrigin.Begin)
        nextState = 0
    End Sub
    Public Shared Sub SetFlag2(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext, ByVal value As Boolean)
        context.Flag2 = value
        nextState = 0
    End Sub
    ''' <summary>
    ''' Reads no text or child content. Inside the matched element it simply moves on to 39, so
    ''' child nodes are visited one at a time by the same checks.
    ''' </summary>
    Public Shared Sub ReadElementContent(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        nextState = 39
    End Sub
    Public Shared Sub SetText5(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext, ByVal value As String)
        context.Text5 = value
        nextState = 0
    End Sub
    Public Shared Sub DisposeReaderAndReturn(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        ' Disposes the reader before popping. The reader must have been created by this point,
        ' because a Nothing reader makes this line throw. The pop then follows the same rules as
        ' PopReturnState: Nothing goes to state 1, an empty stack goes to 44,
        ' and otherwise index 0 is taken.
        reader.Dispose()
        If returnStack Is Nothing Then
            nextState = 1
            Exit Sub
        End If
        If returnStack.Length = 0 Then
            nextState = 44
            Exit Sub
        End If
        nextState = returnStack(0)
        ' This uses the same shrinking copy as PopReturnState, so a one-element stack leaves an
        ' empty array behind.
        Dim remaining(returnStack.Length - 2) As Int32
        Array.Copy(returnStack, 1, remaining, 0, remaining.Length)
        returnStack = remaining
    End Sub
    ''' <summary>
    ''' Every path that passes over a node returns here. Read returns False at the end of input and
    ''' goes to 40, so a document without the named element ends normally with the fields untouched.
    ''' Malformed XML makes Read throw inside the caught range.
    ''' </summary>
    Public Shared Sub ReadNextNode(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        hasRead = currentReader.Read()
        nextState = If(hasRead, 28, 40)
    End Sub
    Public Shared Function GetNumber12(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext) As Int32
        nextState = 0
        Return context.Number12
    End Function
    Public Shared Function GetNumber11(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext) As Int32
        nextState = 0
        Return context.Number11
    End Function
    Public Shared Sub SetText8(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext, ByVal value As String)
        context.Text8 = value
        nextState = 0
    End Sub
    Public Shared Sub CheckNodeType(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        ' Kept in the shared nodeType local so that CheckEndElement in state 29 can test it
        ' without querying the reader again.
        nodeType = currentReader.NodeType
        ' An Element node goes to 31. Every other node type goes to 29.
        nextState = If(nodeType = System.Xml.XmlNodeType.Element, 31, 29)
    End Sub
    Public Shared Sub SetText6(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext, ByVal value As String)
        context.Text6 = value
        nextState = 0
    End Sub
    Public Shared Function GetNumber8(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext) As Int32
        nextState = 0
        Return context.Number8
    End Function
    Public Shared Sub SetNumber7(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext, ByVal value As Int32)
        context.Number7 = value
        nextState = 0
    End Sub
#End Region

    ''' <summary>
    ''' Runs once before the class is first used, so MethodPointers is filled before any code can
    ''' read it.
    ''' </summary>
    Shared Sub New()
        InitMethodPointers()
    End Sub

    ''' <summary>
    ''' Every step has this one signature so that ParseSteps can hold them all. The steps are Shared
    ''' and keep nothing between calls, so all parse state travels ByRef through these parameters.
    ''' </summary>
    Private Delegate Sub ParseStep(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)

    ''' <summary>
    ''' The parse steps, indexed by state less 26.
    ''' </summary>
    Private Shared ReadOnly ParseSteps As ParseStep() = {AddressOf CreateReader, AddressOf CopyReader, AddressOf CheckNodeType, AddressOf CheckEndElement, AddressOf SkipNode, AddressOf CheckElementName, AddressOf SkipElement, AddressOf ReadAttributes, AddressOf LeaveEmptyElement, AddressOf ReadElementContent, AddressOf CheckEndElementName, AddressOf SkipEndElement, AddressOf LeaveAtEndElement, AddressOf ReadNextNode, AddressOf ClearReader, AddressOf DisposeReaderAndReturn, AddressOf PopReturnState, AddressOf PopReturnState}

    ''' <summary>
    ''' Reads the record's fields from the attributes of its element. An exception while the reader
    ''' is open (states 27 to 40) goes to the dispose-and-pop step 41 with a Nothing stack, and the
    ''' pop sends it to state 1, which throws it again.
    ''' </summary>
    Public Sub New(ByVal xml As String)
        MyBase.New(xml)
        Dim nextState As Int32
        Dim reserved As Int32
        ' Starts as Nothing on purpose: only ClearReader puts {44} on the stack. The dispose step
        ' therefore exits normally after ClearReader and goes to state 1 after the catch below.
        Dim returnStack As Int32() = Nothing
        Dim lastError As Exception = Nothing
        Dim reader As System.Xml.XmlReader = Nothing
        Dim currentReader As System.Xml.XmlReader = Nothing
        Dim nodeType As System.Xml.XmlNodeType
        Dim elementName As String = Nothing
        Dim isEmptyElement As Boolean
        Dim nodeName As String = Nothing
        Dim hasRead As Boolean
        RewindXml(nextState, reserved, returnStack, lastError, reader, currentReader, nodeType, elementName, isEmptyElement, nodeName, hasRead, Me)
        nextState = 26
        ' State 44 is the exit and has no entry in ParseSteps. The 18 entries of ParseSteps cover
        ' states 26 to 43.
        Do While nextState <> 44
            ' State 1 comes only from a pop of a Nothing stack, which happens after the catch
            ' below has stored the exception. Throwing here ends the constructor with the caught
            ' error, after the reader has been disposed.
            If nextState = 1 Then Throw lastError
            Try
                ' Worked run for <root><rec/></root>, where rec is the named element: 26, 27, 39
                ' reads root, 28, 31, 32, 39 reads rec, 28, 31, 33, 34, 40, 41, and then 44 ends
                ' the loop.
                ParseSteps(nextState - 26)(nextState, reserved, returnStack, lastError, reader, currentReader, nodeType, elementName, isEmptyElement, nodeName, hasRead, Me)
            Catch ex As Exception When nextState >= 27 AndAlso nextState <= 40
                ' The filter sees nextState before the failing step has overwritten it, because
                ' each step that can throw assigns nextState last, so the filter tests the state
                ' that failed.
                lastError = ex
                ' Clearing the stack makes the pop at state 41 choose state 1, which rethrows
                ' lastError once the reader is disposed.
                returnStack = Nothing
                nextState = 41
            End Try
        Loop
    End Sub

    Public Shared Sub InitMethodPointers()
        ' Reflection does not promise any order for GetMethods, so a position in MethodPointers is
        ' tied to whatever order the runtime reports.
        MethodPointers = GetType(XmlParseContext).GetMethods(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static).Select(Function(method) method.MethodHandle.GetFunctionPointer()).ToArray()
    End Sub

    Public Sub SetNumber7(ByVal value As Integer)
        ' Literals passed to ByRef parameters are copied into temporaries by Visual Basic, so the
        ' nextState that the Shared setter writes back is discarded.
        SetNumber7(0, 0, Nothing, Me, value)
    End Sub

    Public Sub SetNumber8(ByVal value As Integer)
        SetNumber8(0, 0, Nothing, Me, value)
    End Sub

    Public Sub SetNumber9(ByVal value As Integer)
        SetNumber9(0, 0, Nothing, Me, value)
    End Sub

    Public Sub SetNumber10(ByVal value As Integer)
        SetNumber10(0, 0, Nothing, Me, value)
    End Sub

    Public Sub SetNumber11(ByVal value As Integer)
        SetNumber11(0, 0, Nothing, Me, value)
    End Sub

    Public Sub SetText5(ByVal value As String)
        SetText5(0, 0, Nothing, Me, value)
    End Sub

    Public Sub SetText6(ByVal value As String)
        SetText6(0, 0, Nothing, Me, value)
    End Sub

    Public Sub SetText7(ByVal value As String)
        SetText7(0, 0, Nothing, Me, value)
    End Sub

    Public Sub SetFlag2(ByVal value As Boolean)
        SetFlag2(0, 0, Nothing, Me, value)
    End Sub

    Public Sub SetFlag3(ByVal value As Boolean)
        SetFlag3(0, 0, Nothing, Me, value)
    End Sub
End Class
