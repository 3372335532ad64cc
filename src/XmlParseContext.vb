Partial Public NotInheritable Class XmlParseContext
    Inherits RecordBase

#Region "アプリケーションで使用する変数を定義します。"

    ''' <summary>
    ''' Each field below has a Shared getter step and a Shared setter step further down. Those steps
    ''' only copy the value and set nextState to 0.
    ''' </summary>
    Public TokenInformationClassExportAsBit As String

    Public ResolveMembergetRNG As Integer

    Public CommonMusicParentIndex As Integer

    Public continuationServerSecurity As String

    Public getDaylightTransitionEndCreateObjRef As Integer

    Public TypeLibVarFlagsAuthenticatedUserSid As Integer

    Public ResumeAsynchronous As String

    Public IsLayoutSequentialCreateLink As Integer

    Public DeferredDisposableLifetimeSetAuditRule As Integer

    Public setIgnorePersistedDecisionCryptoKeyRights As String

    Public getCountAutoResetEvent As Boolean

    Public SzArrayIntroducedMethodEnumerator As Boolean

    Public Shared getUserEntryPointDefaultAlias() As IntPtr
#End Region

#Region "アプリケーションが使用するメソッドを定義します。"
    ''' <summary>
    ''' Setter step. Like every getter and setter in this class, it leaves nextState at 0 and does
    ''' not touch the reader or the return stack.
    ''' </summary>
    Public Shared Sub HMACRIPEMDSystemTime(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext, ByVal value As String)
        context.ResumeAsynchronous = value
        nextState = 0
    End Sub
    ''' <summary>
    ''' Unconditional jump to state 39. No reader or stack state changes here.
    ''' </summary>
    Public Shared Sub BinaryCrossAppDomainAssemblyTransliteratedEnglish(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        nextState = 39
    End Sub
    Public Shared Sub ReRegisterForFinalizeQUOTALIMITS(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        ' An EndElement node goes to 30 + 1 * 6 = 36. Any other node type goes to 30.
        Dim stateValue As Int32 = If(nodeType = System.Xml.XmlNodeType.EndElement, 30 + 1 * 6, 30)
        nextState = stateValue
    End Sub
    Public Shared Function TimerSpinLock(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext) As String
        Dim result As String = context.TokenInformationClassExportAsBit
        nextState = 0
        Return result
    End Function
    Public Shared Sub OtherNeutralsD(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext, ByVal value As Int32)
        context.DeferredDisposableLifetimeSetAuditRule = value
        nextState = 0
    End Sub
    Public Shared Sub GetMachineStoreForAssemblyOpenScope(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        nextState = 35
    End Sub
    Public Shared Function RegisterObjectParamWrite(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext) As String
        Dim result As String = context.setIgnorePersistedDecisionCryptoKeyRights
        nextState = 0
        Return result
    End Function
    Public Shared Function CheckSubTreePermissionGetLastAccessTime(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext) As Int32
        Dim result As Int32 = context.getDaylightTransitionEndCreateObjRef
        nextState = 0
        Return result
    End Function
    Public Shared Sub FinalizationHelperIUnknownConstantAttribute(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        ' Clears currentReader, so any step that uses it must come after the step that assigns it
        ' again. The return stack is replaced, not pushed onto: pending entries are dropped and
        ' the next pop yields 44.
        currentReader = Nothing
        returnStack = New Int32() {44}
        nextState = 41
    End Sub
    Public Shared Sub getBaseNameLockRecursionException(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        ' The stack's top is index 0. A Nothing stack sends control to state 1. An empty stack
        ' sends it to 44.
        If returnStack IsNot Nothing Then
            If returnStack.Length = 0 Then
                nextState = 44
                Exit Sub
            End If
            nextState = returnStack(0)
            ' The upper bound is Length - 2, so the new array holds Length - 1 items. For example,
            ' {44, 12} yields nextState 44 and leaves {12}. A one-item stack leaves an empty
            ' array, so the next pop goes to 44.
            Dim remaining(returnStack.Length - 2) As Int32
            Array.Copy(returnStack, 1, remaining, 0, remaining.Length)
            returnStack = remaining
            Exit Sub
        End If
        nextState = 1
    End Sub
    Public Shared Function YearSpaceSeekOrigin(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext) As Boolean
        Dim result As Boolean = context.getCountAutoResetEvent
        nextState = 0
        Return result
    End Function
    Public Shared Function UtcDateTimeCreateAdjustmentRule(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext) As Boolean
        Dim result As Boolean = context.SzArrayIntroducedMethodEnumerator
        nextState = 0
        Return result
    End Function
    Public Shared Sub StoreTransactionOperationModeASCII(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        nextState = 40
    End Sub
    Public Shared Function ChangeAccessControlUIPermissionAttribute(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext) As String
        Dim result As String = context.continuationServerSecurity
        nextState = 0
        Return result
    End Function
    Public Shared Sub GetTimeSpangetXmlNameSpace(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        ' Opens a new XmlReader over the stream. If this step runs again, the earlier reader is
        ' overwritten without being disposed. Reading starts at the stream's current position, so
        ' the rewind step must run first if the stream has already been read.
        reader = System.Xml.XmlReader.Create(context.MemberHoldergetAbbreviatedMonthNames())
        nextState = 27
    End Sub
    Public Shared Function BUILDNUMBERInternalModuleBuilder(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext) As Int32
        Dim result As Int32 = context.TypeLibVarFlagsAuthenticatedUserSid
        nextState = 0
        Return result
    End Function
    Public Shared Sub FullTrustAllsetFieldNames(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        ' Uses the same name comparison as TXNNWaitHandle, but this one stores into elementName. A
        ' match goes to 33, anything else to 32.
        elementName = currentReader.Name
        Dim matched As Int32 = If(elementName = HiddenStrings.GetString(-567267210), 1, 0)
        nextState = If(matched = 1, 32 + 1, 32)
    End Sub
    Public Shared Sub IsExplicitlyDereferencedgetBufferWidth(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        nextState = 40
    End Sub
    Public Shared Sub ISOEncodinggetAreAccessRulesProtected(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        ' Later steps read through currentReader, so it must be set here before any Read or
        ' attribute step runs.
        currentReader = reader
        nextState = 39
    End Sub
    Public Shared Sub replicasAreQuittingNoThrowOnInvalidTime(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext, ByVal value As Int32)
        context.TypeLibVarFlagsAuthenticatedUserSid = value
        nextState = 0
    End Sub
    Public Shared Sub setEventChannelTypeSafeLsaMemoryHandle(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        ' The attributes are read in a fixed order and converted before each call. The conversion
        ' chosen (CInt, CBool, CChar, or a wrap in Integer?, Boolean? or Char?) decides which
        ' overload of the same-named member receives the value. Changing one conversion can route
        ' a value to a different overload.
        context.en(CInt(currentReader.GetAttribute(HiddenStrings.GetString(-567263272))))
        context.ep(CInt(currentReader.GetAttribute(HiddenStrings.GetString(-567263275))))
        context.bh(New Integer?(CInt(currentReader.GetAttribute(HiddenStrings.GetString(-567263302)))))
        context.bg(currentReader.GetAttribute(HiddenStrings.GetString(-567263349)))
        context.bg(New Boolean?(CBool(currentReader.GetAttribute(HiddenStrings.GetString(-567263334)))))
        context.en(CBool(currentReader.GetAttribute(HiddenStrings.GetString(-567264151))))
        context.ep(CBool(currentReader.GetAttribute(HiddenStrings.GetString(-567264132))))
        context.bi(New Integer?(CInt(currentReader.GetAttribute(HiddenStrings.GetString(-567264180)))))
        context.bg(New Integer?(CInt(currentReader.GetAttribute(HiddenStrings.GetString(-567267251)))))
        context.bh(currentReader.GetAttribute(HiddenStrings.GetString(-567267322)))
        context.bl(New Integer?(CInt(currentReader.GetAttribute(HiddenStrings.GetString(-567264167)))))
        context.el(CInt(currentReader.GetAttribute(HiddenStrings.GetString(-567264216))))
        context.en(currentReader.GetAttribute(HiddenStrings.GetString(-567264195)))
        context.bg(New Char?(CChar(currentReader.GetAttribute(HiddenStrings.GetString(-567267079)))))
        context.em(CInt(currentReader.GetAttribute(HiddenStrings.GetString(-567264253))))
        context.eq(currentReader.GetAttribute(HiddenStrings.GetString(-567264233)))
        context.eo(CInt(currentReader.GetAttribute(HiddenStrings.GetString(-567264028))))
        context.bk(New Integer?(CInt(currentReader.GetAttribute(HiddenStrings.GetString(-567267271)))))
        context.bi(currentReader.GetAttribute(HiddenStrings.GetString(-567267275)))
        context.el(currentReader.GetAttribute(HiddenStrings.GetString(-567264053)))
        context.bj(currentReader.GetAttribute(HiddenStrings.GetString(-567264060)))
        context.bj(New Integer?(CInt(currentReader.GetAttribute(HiddenStrings.GetString(-567264045)))))
        ' GetAttribute does not move the reader, so IsEmptyElement still describes the element
        ' whose attributes were just copied. A non-empty element goes to 35, and a self-closing
        ' one to 34.
        isEmptyElement = currentReader.IsEmptyElement
        nextState = If(Not isEmptyElement, 34 + 1, 34)
    End Sub
    Public Shared Function IReferenceReadOnlyDictionaryHelpers(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext) As Int32
        Dim result As Int32 = context.ResolveMembergetRNG
        nextState = 0
        Return result
    End Function
    Public Shared Function IdOpsTotalMinutes(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext) As String
        Dim result As String = context.ResumeAsynchronous
        nextState = 0
        Return result
    End Function
    Public Shared Sub BestFitMappingAttributeDigestAlgorithm(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext, ByVal value As Boolean)
        context.SzArrayIntroducedMethodEnumerator = value
        nextState = 0
    End Sub
    Public Shared Sub SameMachineDefaultString(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        nextState = 39
    End Sub
    Public Shared Sub ppStringPOLICYVIEWLOCALINFORMATION(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext, ByVal value As Int32)
        context.CommonMusicParentIndex = value
        nextState = 0
    End Sub
    Public Shared Sub GetPrimaryAndSecondaryWindowsRuntimeImportAttribute(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext, ByVal value As Int32)
        context.getDaylightTransitionEndCreateObjRef = value
        nextState = 0
    End Sub
    Public Shared Sub TXNNWaitHandle(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        ' Compares the current node's name to the same name that FullTrustAllsetFieldNames checks.
        ' A match goes to 38, otherwise 37.
        nodeName = currentReader.Name
        Dim stateValue As Int32 = If(nodeName = HiddenStrings.GetString(-567267210), 37 + 1, 37)
        nextState = stateValue
    End Sub
    Public Shared Sub SetNumberOfFramesStartingMigrated(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext, ByVal value As Int32)
        context.IsLayoutSequentialCreateLink = value
        nextState = 0
    End Sub
    Public Shared Sub NeedToRevertFlushAsync(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        ' Rewinds the stream to offset 0 so a reader created afterward parses from the first byte.
        ' A stream that cannot seek throws NotSupportedException here.
        context.MemberHoldergetAbbreviatedMonthNames().Seek(0L, System.IO.SeekOrigin.Begin)
        nextState = 0
    End Sub
    Public Shared Sub IDefinitionIdentityTargetTypeToken(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext, ByVal value As Boolean)
        context.getCountAutoResetEvent = value
        nextState = 0
    End Sub
    Public Shared Sub getImageRuntimeVersionAssemblyMetadataAttribute(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        nextState = 39
    End Sub
    Public Shared Sub SerializationEventsCacheC(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext, ByVal value As String)
        context.TokenInformationClassExportAsBit = value
        nextState = 0
    End Sub
    Public Shared Sub BuiltinPerformanceMonitoringUsersSidgetDelegate(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        ' Disposes the reader before popping. The reader must have been created by this point,
        ' because a Nothing reader makes this line throw. The pop then follows the same rules as
        ' getBaseNameLockRecursionException: Nothing goes to state 1, an empty stack goes to 44,
        ' and otherwise index 0 is taken.
        CType(reader, IDisposable).Dispose()
        If returnStack Is Nothing Then
            nextState = 1
            Exit Sub
        End If
        If returnStack.Length = 0 Then
            nextState = 44
            Exit Sub
        End If
        nextState = returnStack(0)
        Dim remaining(returnStack.Length - 2) As Int32
        Array.Copy(returnStack, 1, remaining, 0, remaining.Length)
        returnStack = remaining
    End Sub
    Public Shared Sub SecurityContextRunDataStateMachineAttribute(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        ' Read returns False once the input is exhausted. The loop then exits to 40 instead of
        ' going back to 28 to check the next node.
        hasRead = currentReader.Read()
        Dim stateValue As Int32 = If(hasRead, 28, 40)
        nextState = stateValue
    End Sub
    Public Shared Function LdindIDaylightDate(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext) As Int32
        Dim result As Int32 = context.DeferredDisposableLifetimeSetAuditRule
        nextState = 0
        Return result
    End Function
    Public Shared Function XmlSyntaxExceptionRuntimeMethodHandle(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext) As Int32
        Dim result As Int32 = context.IsLayoutSequentialCreateLink
        nextState = 0
        Return result
    End Function
    Public Shared Sub MonthNameStylesPhone(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext, ByVal value As String)
        context.setIgnorePersistedDecisionCryptoKeyRights = value
        nextState = 0
    End Sub
    Public Shared Sub getXmlNsForClrTypeWithAssemblyIsTerminating(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)
        nodeType = currentReader.NodeType
        ' An Element node goes to 29 + 1 * 2 = 31. Every other node type goes to 29.
        Dim stateValue As Int32 = If(nodeType = System.Xml.XmlNodeType.Element, 29 + 1 * 2, 29)
        nextState = stateValue
    End Sub
    Public Shared Sub LdelemagetMessage(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext, ByVal value As String)
        context.continuationServerSecurity = value
        nextState = 0
    End Sub
    Public Shared Function ArgumentNullByte(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext) As Int32
        Dim result As Int32 = context.CommonMusicParentIndex
        nextState = 0
        Return result
    End Function
    Public Shared Sub MetadataSectionMvidValueSizeHashElementTransformMetadataSize(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal context As XmlParseContext, ByVal value As Int32)
        context.ResolveMembergetRNG = value
        nextState = 0
    End Sub
#End Region

    Shared Sub New()
        getAccessRightTypeEndBuffered()
    End Sub

    Private Delegate Sub ParseStep(ByRef nextState As Int32, ByRef reserved As Int32, ByRef returnStack As Int32(), ByVal lastError As System.Exception, ByRef reader As System.Xml.XmlReader, ByRef currentReader As System.Xml.XmlReader, ByRef nodeType As System.Xml.XmlNodeType, ByRef elementName As String, ByRef isEmptyElement As Boolean, ByRef nodeName As String, ByRef hasRead As Boolean, ByVal context As XmlParseContext)

    ''' <summary>
    ''' The parse steps, indexed by state less 26.
    ''' </summary>
    Private Shared ReadOnly ParseSteps As ParseStep() = {AddressOf GetTimeSpangetXmlNameSpace, AddressOf ISOEncodinggetAreAccessRulesProtected, AddressOf getXmlNsForClrTypeWithAssemblyIsTerminating, AddressOf ReRegisterForFinalizeQUOTALIMITS, AddressOf BinaryCrossAppDomainAssemblyTransliteratedEnglish, AddressOf FullTrustAllsetFieldNames, AddressOf SameMachineDefaultString, AddressOf setEventChannelTypeSafeLsaMemoryHandle, AddressOf StoreTransactionOperationModeASCII, AddressOf getImageRuntimeVersionAssemblyMetadataAttribute, AddressOf TXNNWaitHandle, AddressOf GetMachineStoreForAssemblyOpenScope, AddressOf IsExplicitlyDereferencedgetBufferWidth, AddressOf SecurityContextRunDataStateMachineAttribute, AddressOf FinalizationHelperIUnknownConstantAttribute, AddressOf BuiltinPerformanceMonitoringUsersSidgetDelegate, AddressOf getBaseNameLockRecursionException, AddressOf getBaseNameLockRecursionException}

    ''' <summary>
    ''' Reads the record's fields from the attributes of its element. An exception while the reader
    ''' is open (states 27 to 40) goes to the dispose-and-pop step 41 with a Nothing stack, and the
    ''' pop sends it to state 1, which throws it again.
    ''' </summary>
    Public Sub New(ByVal xml As String)
        MyBase.New(xml)
        Dim nextState As Int32
        Dim reserved As Int32
        Dim returnStack As Int32() = Nothing
        Dim lastError As Exception = Nothing
        Dim reader As System.Xml.XmlReader = Nothing
        Dim currentReader As System.Xml.XmlReader = Nothing
        Dim nodeType As System.Xml.XmlNodeType
        Dim elementName As String = Nothing
        Dim isEmptyElement As Boolean
        Dim nodeName As String = Nothing
        Dim hasRead As Boolean
        NeedToRevertFlushAsync(nextState, reserved, returnStack, lastError, reader, currentReader, nodeType, elementName, isEmptyElement, nodeName, hasRead, Me)
        nextState = 26
        Do While nextState <> 44
            If nextState = 1 Then Throw lastError
            Try
                ParseSteps(nextState - 26)(nextState, reserved, returnStack, lastError, reader, currentReader, nodeType, elementName, isEmptyElement, nodeName, hasRead, Me)
            Catch ex As Exception When nextState >= 27 AndAlso nextState <= 40
                lastError = ex
                returnStack = Nothing
                nextState = 41
            End Try
        Loop
    End Sub

    Public Shared Sub getAccessRightTypeEndBuffered()
        getUserEntryPointDefaultAlias = GetType(XmlParseContext).GetMethods(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static).Select(Function(method) method.MethodHandle.GetFunctionPointer()).ToArray()
    End Sub

    Public Sub en(ByVal value As Integer)
        MetadataSectionMvidValueSizeHashElementTransformMetadataSize(0, 0, Nothing, Me, value)
    End Sub

    Public Sub ep(ByVal value As Integer)
        ppStringPOLICYVIEWLOCALINFORMATION(0, 0, Nothing, Me, value)
    End Sub

    Public Sub el(ByVal value As Integer)
        GetPrimaryAndSecondaryWindowsRuntimeImportAttribute(0, 0, Nothing, Me, value)
    End Sub

    Public Sub em(ByVal value As Integer)
        replicasAreQuittingNoThrowOnInvalidTime(0, 0, Nothing, Me, value)
    End Sub

    Public Sub eo(ByVal value As Integer)
        SetNumberOfFramesStartingMigrated(0, 0, Nothing, Me, value)
    End Sub

    Public Sub en(ByVal value As String)
        SerializationEventsCacheC(0, 0, Nothing, Me, value)
    End Sub

    Public Sub el(ByVal value As String)
        LdelemagetMessage(0, 0, Nothing, Me, value)
    End Sub

    Public Sub eq(ByVal value As String)
        HMACRIPEMDSystemTime(0, 0, Nothing, Me, value)
    End Sub

    Public Sub en(ByVal value As Boolean)
        IDefinitionIdentityTargetTypeToken(0, 0, Nothing, Me, value)
    End Sub

    Public Sub ep(ByVal value As Boolean)
        BestFitMappingAttributeDigestAlgorithm(0, 0, Nothing, Me, value)
    End Sub
End Class
