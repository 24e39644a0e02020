''' <summary>
''' VB6 Warning ID
''' </summary>
Public Enum VB6WarningID
    ''' <summary>
    ''' None has no initializer and comes first, so its value is 0. It is also the value of any
    ''' VB6WarningID field or variable that has not been assigned, so a check for "no warning" can
    ''' compare with None or with 0. Every later member sets its own value, so moving lines does not
    ''' change any number. A member inserted without an initializer would instead take the value of
    ''' the member above plus one.
    ''' </summary>
    None
    ''' <summary>
    ''' Values rise from here to the last member and none repeats, so each number maps back to a
    ''' single name through ToString or [Enum].GetName. A new member needs a number not yet in use,
    ''' or two names would share one value and the name returned for that number would be ambiguous.
    ''' </summary>
    ByrefArgumentInPropertyGet = 260
    ByrefArgumentInPropertyLet = 276
    ByrefArgumentInPropertySet = 292
    DifferentScopeInPropertyLetSet = 305
    ArgumentWithDifferentNameInPropertySet = 321
    DefaultPropertyWithZeroArguments = 340
    DifferentDefaultValuesInProperties = 356
    GosubInsideSingleLineIf = 370
    DefaultFormReferenceInSameForm = 385
    UnknownFixedLengthStringSize = 408
    SuppressWithEventsWithFonts = 424
    FontChangedEventHandlerNotInvoked = 440
    ForEachOnMultidimArray = 452
    SetFontWeight = 465
    GetFontWeight = 481
    AliasedDeclare = 497
    UnableToAutoDispose = 513
    CreatedAliasedMethod = 529
    GosubInsideFor = 552
    UnreadableProperty = 568
    IgnoredIfBlock = 580
    DefaultDataEnvironmentReferenceInSameClass = 593
    VariableTransformedIntoProperty = 609
    AliasedPropertyAdded = 625
    AliasedPropertyRequired = 648
    UnableToExtractBinaryProperty = 664
    GoSubKeyword = 676
    AddinsNotSupported = 696
    UnsupportedControl = 712
    UnsupportedPropertyPage = 728
    UnsupportedUserDocument = 744
    UnsupportedDesigner = 760
    UnsupportedCompileTimeExpression = 772
    CommentedAsInvalid = 785
    AssignedParamArray = 808
    UnableToTranslateCurrentStatement = 824
    AssignmentToDefaultFormInstance = 833
    MissingGetDefaultMember = 852
    MissingSetDefaultMember = 868
    AddressOfUsedInStandardMethod = 888
    ApiImproperlyUsed = 900
    UnsupportedProperty = 916
    UnsupportedMethod = 932
    UnsupportedEvent = 948
    FixOptionalParams = 961
    ByrefVB6Variant = 980
    DeepCloningMayBeRequired = 994
    ConversionPreventsByrefSemantics = 1012
    InnerObjectArrayAssumed = 1028
    UdtAssignmentToVB6Variant = 1044
    LocalizedResourceFile = 1060
    ObjectSerializationCode = 1074
    ObjectDeserializationCode = 1090
    ObjectPooling = 1106
    DataEnvironmentLoadUnload = 1124
    CantUseRefParamsInLambdas = 1144
    OnErrorGotoZeroInsideLambda = 1160
    NextStatementMightThrow = 1176
    TryCatchNotFunctionallyEquivalent = 1192
    ResumeStatementConvertedToGoto = 1208
    UnsupportedResumeNext = 1224
    UnsupportedOnErrorGotoZero = 1240
    UnableToUseTryCatch = 1256
    DeclareForVisualBasicRuntime = 1272
    UnusedMember = 1281
    UnusedMemberRecursive = 1297
    UnreachableCode = 1313
    ReplaceableDeclare = 1329
    UnnecessaryTerminateMethod = 1345
    UnassignedParameter = 1361
    MissingAs = 1377
    ConcatenationInLoop = 1393
    MergedIfs = 1409
    ''' <summary>
    ''' The numbers between members, for example 1410 through 1440 here, belong to no member.
    ''' CType(1420, VB6WarningID) still compiles and runs, but ToString gives "1420" and
    ''' [Enum].IsDefined gives False. Code that gets a number from outside and needs a name should
    ''' check it first.
    ''' </summary>
    ReturnWithoutGoSubs = 1441
    ImplicitlyDeclared = 1457
    ComTypeLib = 1761
    UnreachableCodeRemoved = 1777
    UnusedMemberRemoved = 1793
    UnusedMemberRecursiveRemoved = 1809
    UnnecessaryInitializeMethod = 1825
    GeneratedOverloads = 1841
    GeneratedInferredType = 1857
    UnreferencedTypeLib = 2033
    InputB = 4132
    LeftB = 4164
    LenB = 4180
    MidB = 4196
    RightB = 4212
    LoadPicture = 4228
    SavePicture = 4244
    LoadResString = 4258
    LoadResPicture = 4274
    LoadResData = 4290
    UnableToApplyThreadStatic = 4312
    IMEStatus = 4344
    VarPtr = 4376
    StrPtr = 4392
    ObjPtr = 4408
    CursorsNotSupported = 4424
    IconsNeedConversion = 4436
    ''' <summary>
    ''' This is the first member whose name contains an underscore, and most names from here on have
    ''' one. ToString returns each name exactly as written, underscore included, so any text built
    ''' from these names shows it.
    ''' </summary>
    LSet_Structures = 4456
    EraseInsideMethod = 4468
    Calendar = 4472
    UnableToInsertPreCallStatements = 4824
    UnableToInsertPostCallStatements = 4840
    LinkTimeout = 4856
    LinkError = 4984
    Appearance = 5128
    ClipControls = 5160
    DataBindings = 5176
    DrawMode = 5192
    FontTransparent = 5208
    HasDC = 5224
    ''' <summary>
    ''' This name begins with a lower-case letter. [Enum].Parse(GetType(VB6WarningID), "HDC") fails
    ''' with an ArgumentException unless ignoreCase is True, while "hDC" parses to 5240.
    ''' </summary>
    hDC = 5240
    ''' <summary>
    ''' The brackets escape the keyword Object so it can be used as a member name. The brackets are
    ''' not part of the name: ToString gives "Object", and code refers to it as
    ''' VB6WarningID.[Object].
    ''' </summary>
    [Object] = 5268
    Palette = 5288
    PaletteMode = 5304
    Label_WordWrap = 5384
    Menu_NegotiatePosition = 5400
    Frame_BorderStyle = 5480
    ProgressBar_Negotiate = 5640
    ProgressBar_Orientation = 5656
    ProgressBar_BorderStyle = 5672
    TreeView_CreateDragImage = 5704
    ToolBar_BorderStyle = 5720
    ToolBar_Controls = 5736
    ToolBar_DisabledImageList = 5752
    ToolBar_Change = 5768
    ToolBar_HotImageList = 5784
    ToolBar_Style = 5800
    ToolBar_Customize = 5816
    ToolBar_SaveToolbar = 5832
    ToolBar_RestoreToolbar = 5848
    TabStrip_MultiSelect = 5864
    TabStrip_Separators = 5880
    TabStrip_TabMinWidth = 5896
    TabStrip_TabStyle = 5912
    TabStrip_DeselectAll = 5928
    TabStrip_HighLighted = 5944
    Slider_SelectRange = 5960
    Slider_SelStart = 5976
    Slider_SelLength = 5992
    Slider_TextPosition = 6008
    Slider_ClearSel = 6024
    TreeView_StartLabelEdit = 6036
    ListView_ColumnHeaderIcons = 6088
    ListView_FlatScrollBar = 6104
    ListView_TextBackground = 6120
    ListView_Ghosted = 6136
    ListSubItem_ToolTipText = 6152
    ListSubItem_ReportIcon = 6168
    ListView_Picture = 6180
    ImageList_Draw = 6200
    UpDown_AutoBuddy = 6232
    FlatScrollBar_Appearance = 6248
    FlatScrollBar_Arrows = 6264
    DTPicker_CallbackKeyDown = 6280
    DTPicker_Format = 6296
    DTPicker_FormatSize = 6312
    Slider_Text = 6328
    MaskEditBox_MaxLength = 6344
    MonthView_BackColor = 6376
    MonthView_Appearance = 6392
    SSTab_ShowFocusRect = 6404
    SSTab_TabsPerRow = 6424
    SSTab_Style = 6440
    SSTab_WordWrap = 6452
    SSTab_Picture = 6468
    SSTab_TabPicture = 6484
    SSTab_TabEnabled = 6504
    SSTab_TabVisible = 6520
    SSTab_BackColor = 6532
    RichTextBox_DisableNoScroll = 6568
    RichTextBox_OleObjects = 6584
    RichTextBox_SelPrint = 6600
    RichTextBox_AutoVerbMenu = 6612
    MonthView_BorderStyle = 6920
    FileSystemObject_GetStandardStream = 6936
    FileSystemObject_ShareName = 6952
    DataGrid_DataFormats = 7172
    WebBrowser_BeforeNavigate2 = 7428
    WebBrowser_NavigateComplete2 = 7444
    WebBrowser_DocumentComplete = 7460
    WebBrowser_DownloadBegin = 7476
    WebBrowser_DownloadComplete = 7492
    WebBrowser_FileDownload = 7508
    WebBrowser_NavigateError = 7528
    WebBrowser_NewWindow2 = 7544
    WebBrowser_PrintTemplateInstantiation = 7560
    WebBrowser_PrintTemplateTeardown = 7576
    WebBrowser_PrivacyImpactedStateChange = 7592
    WebBrowser_PropertyChange = 7608
    WebBrowser_SetPhishingFilterStatus = 7624
    WebBrowser_SetSecureLockIcon = 7640
    WebBrowser_StatusTextChange = 7656
    WebBrowser_TitleChange = 7672
    WebBrowser_UpdatePageStatus = 7944
    WebBrowser_WindowClosing = 7960
    WebBrowser_AddressBar = 7976
    WebBrowser_Application = 7992
    WebBrowser_FullScreen = 8008
    WebBrowser_MenuBar = 8024
    WebBrowser_Offline = 8040
    WebBrowser_RegisterAsBrowser = 8056
    WebBrowser_Resizable = 8072
    WebBrowser_StatusBar = 8088
    WebBrowser_TheaterMode = 8104
    WebBrowser_Toolbar = 8120
    WebBrowser_ObsoleteEvents = 8136
    UserControl_Extender = 8196
    UserControl_ContainedControls = 8216
    UserControl_DataMembers = 8232
    UserControl_ClipBehavior = 8248
    UserControl_MaskPicture = 8264
    UserControl_MaskColor = 8280
    UserControl_AsyncRead = 8296
    UserControl_CancelAsyncRead = 8312
    UserControl_AccessKeys = 8328
    UserControl_IgnoredEvent = 8340
    UserControl_HitBehavior = 8360
    UserControl_HyperLink = 8376
    UserControl_PropertyPages = 8392
    UserControl_AccessKeyPress = 8408
    UserControl_AsyncReadProgress = 8424
    UserControl_AsyncReadComplete = 8440
    UserControl_GetDataMember = 8456
    UserControl_HitTest = 8472
    AmbientProperties_MessageReflect = 8712
    AmbientProperties_Palette = 8728
    AmbientProperties_ShowGrabHandles = 8744
    AmbientProperties_ShowHatching = 8760
    AmbientProperties_TextAlign = 8776
    AmbientProperties_UIDead = 8792
    UserDocument_Scroll = 8968
    UserDocument_SetViewport = 8984
    UserDocument_ObsoleteProperties = 9000
    UserDocument_ViewportProperties = 9012
    SSOption_DblClick = 12296
    ''' <summary>
    ''' No underlying type is declared, so the enum uses Integer. 32769 is above 32767, the largest
    ''' Short, so this member and every one after it cannot be stored in a 16-bit field.
    ''' CShort(VB6WarningID.App_LogEvent) raises an OverflowException when overflow checks are on,
    ''' as they are by default.
    ''' </summary>
    App_LogEvent = 32769
    App_Title = 32792
    App_UnattendedApp = 32804
    App_NonModalAllowed = 32824
    App_TaskVisible = 32840
    App_RetainedProject = 32856
    App_OleRequestPendingMsgText = 32868
    App_OleRequestPendingMsgTitle = 32884
    App_OleRequestPendingTimeout = 32900
    App_OleServerBusyMsgText = 32916
    App_OleServerBusyMsgTitle = 32932
    App_OleServerBusyRaiseError = 32948
    App_OleServerBusyTimeout = 32964
    Screen_FontCount = 32980
    Screen_Fonts = 32996
    Screen_MousePointer = 33012
    Screen_MouseIcon = 33032
    ContextInfo_GetTransaction = 33048
    ObjectContext_Count = 33064
    SecurityProperty_GetDirectCreatorName = 33080
    SecurityProperty_GetOriginalCreatorName = 33096
    ObjectConstruct_ConstructString = 33108
    IMTxAS_SafeRef = 33128
    IMTxAS_RecycleSurrogate = 33144
    ''' <summary>
    ''' 33288 is the largest value. [Enum].GetValues returns members sorted by value, and because
    ''' every value here is positive and declared in rising order, that sort matches the order of
    ''' the lines.
    ''' </summary>
    Encoder_EncodeScriptFile = 33288
End Enum
