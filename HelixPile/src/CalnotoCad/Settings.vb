' Holds the display and output options for one drawing view as a flat set of read/write
' properties, fills them with defaults in the parameterless constructor, and copies them between
' instances through setFromObject, which the copy constructor calls after setting the same
' defaults. Settings go to and from disk as XML through XmlSerializer, which works on the public
' read/write properties and needs the parameterless constructor to rebuild an instance.
' DeepXdxfSettings bundles four of these settings objects with four layer lists and a version
' string and number. No setter validates its value, so ranges and consistency between related
' settings rest with the callers.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO

Namespace CalnotoCad
''' <summary>
''' Every property is a plain field wrapper with no validation and no change event. Instances are
''' mutable reference objects, so code that needs an independent copy should build one with the copy
''' constructor rather than share the reference.
''' </summary>
Public Class classProjectSettings
    Private _flagTests As Boolean
    Public Property flagTests() As Boolean
        Get
            Return _flagTests
        End Get
        Set(ByVal value As Boolean)
            _flagTests = value
        End Set
    End Property
    Private _flagRenderInactiveSupports As Boolean
    Public Property flagRenderInactiveSupports() As Boolean
        Get
            Return _flagRenderInactiveSupports
        End Get
        Set(ByVal value As Boolean)
            _flagRenderInactiveSupports = value
        End Set
    End Property
    Private _flagRenderDimensions As Boolean
    Public Property flagRenderDimensions() As Boolean
        Get
            Return _flagRenderDimensions
        End Get
        Set(ByVal value As Boolean)
            _flagRenderDimensions = value
        End Set
    End Property
    Private _flagRenderSoil As Boolean
    Public Property flagRenderSoil() As Boolean
        Get
            Return _flagRenderSoil
        End Get
        Set(ByVal value As Boolean)
            _flagRenderSoil = value
        End Set
    End Property
    Private _flagRenderJustActivated As Boolean
    Public Property flagRenderJustActivated() As Boolean
        Get
            Return _flagRenderJustActivated
        End Get
        Set(ByVal value As Boolean)
            _flagRenderJustActivated = value
        End Set
    End Property
    Private _flagCutOff As Boolean
    Public Property flagCutOff() As Boolean
        Get
            Return _flagCutOff
        End Get
        Set(ByVal value As Boolean)
            _flagCutOff = value
        End Set
    End Property
    Private _flagProfileRenderRightWall As Boolean
    ''' <summary>
    ''' Declared Friend rather than Public, so XmlSerializer skips it. An XML export leaves it out,
    ''' and an import leaves it at the constructor default of True. setFromObject still copies it
    ''' between instances.
    ''' </summary>
    Friend Property flagProfileRenderRightWall() As Boolean
        Get
            Return _flagProfileRenderRightWall
        End Get
        Set(ByVal value As Boolean)
            _flagProfileRenderRightWall = value
        End Set
    End Property
    Private _flagProfileRenderLeftWall As Boolean
    ''' <summary>
    ''' Friend like the right-wall flag, so it also stays out of XML and comes back as True after an
    ''' import.
    ''' </summary>
    Friend Property flagProfileRenderLeftWall() As Boolean
        Get
            Return _flagProfileRenderLeftWall
        End Get
        Set(ByVal value As Boolean)
            _flagProfileRenderLeftWall = value
        End Set
    End Property
    Private _flagRenderWallDecorations As Boolean
    Public Property flagRenderWallDecorations() As Boolean
        Get
            Return _flagRenderWallDecorations
        End Get
        Set(ByVal value As Boolean)
            _flagRenderWallDecorations = value
        End Set
    End Property
    Private _settingRenderBoring As Boolean
    Public Property settingRenderBoring() As Boolean
        Get
            Return _settingRenderBoring
        End Get
        Set(ByVal value As Boolean)
            _settingRenderBoring = value
        End Set
    End Property
    ''' <summary>
    ''' Stored exactly as given, with a constructor default of 0.0. Nothing here checks its sign or
    ''' range, or ties it to flagCutOff.
    ''' </summary>
    Private _settingCutOffDistance As Double
    Public Property settingCutOffDistance() As Double
        Get
            Return _settingCutOffDistance
        End Get
        Set(ByVal value As Double)
            _settingCutOffDistance = value
        End Set
    End Property
    Private _settingDimsShowVerticalSupportSpacing As Boolean
    Public Property settingDimsShowVerticalSupportSpacing() As Boolean
        Get
            Return _settingDimsShowVerticalSupportSpacing
        End Get
        Set(ByVal value As Boolean)
            _settingDimsShowVerticalSupportSpacing = value
        End Set
    End Property
    Private _settingDimsShowSupportElevations As Boolean
    Public Property settingDimsShowSupportElevations() As Boolean
        Get
            Return _settingDimsShowSupportElevations
        End Get
        Set(ByVal value As Boolean)
            _settingDimsShowSupportElevations = value
        End Set
    End Property
    Private _settingDimsShowWallLenghts As Boolean
    Public Property settingDimsShowWallLenghts() As Boolean
        Get
            Return _settingDimsShowWallLenghts
        End Get
        Set(ByVal value As Boolean)
            _settingDimsShowWallLenghts = value
        End Set
    End Property
    Private _settingDimsShowWallElevations As Boolean
    Public Property settingDimsShowWallElevations() As Boolean
        Get
            Return _settingDimsShowWallElevations
        End Get
        Set(ByVal value As Boolean)
            _settingDimsShowWallElevations = value
        End Set
    End Property
    Private _settingDimsShowWallElementsLenghts As Boolean
    Public Property settingDimsShowWallElementsLenghts() As Boolean
        Get
            Return _settingDimsShowWallElementsLenghts
        End Get
        Set(ByVal value As Boolean)
            _settingDimsShowWallElementsLenghts = value
        End Set
    End Property
    Private _settingDimsShowWallElementsElevations As Boolean
    Public Property settingDimsShowWallElementsElevations() As Boolean
        Get
            Return _settingDimsShowWallElementsElevations
        End Get
        Set(ByVal value As Boolean)
            _settingDimsShowWallElementsElevations = value
        End Set
    End Property
    Private _settingDimsShowDistanceBetweenWalls As Boolean
    Public Property settingDimsShowDistanceBetweenWalls() As Boolean
        Get
            Return _settingDimsShowDistanceBetweenWalls
        End Get
        Set(ByVal value As Boolean)
            _settingDimsShowDistanceBetweenWalls = value
        End Set
    End Property
    Private _settingDimsTiebacksPartialAsText As Boolean
    Public Property settingDimsTiebacksPartialAsText() As Boolean
        Get
            Return _settingDimsTiebacksPartialAsText
        End Get
        Set(ByVal value As Boolean)
            _settingDimsTiebacksPartialAsText = value
        End Set
    End Property
    ''' <summary>
    ''' Integer with a constructor default of 3. No bounds are enforced, so zero or negative values
    ''' reach whatever code reads it.
    ''' </summary>
    Private _settingNumElementsWallView As Integer
    Public Property settingNumElementsWallView() As Integer
        Get
            Return _settingNumElementsWallView
        End Get
        Set(ByVal value As Integer)
            _settingNumElementsWallView = value
        End Set
    End Property
    Private _settingWallViewDims As Boolean
    Public Property settingWallViewDims() As Boolean
        Get
            Return _settingWallViewDims
        End Get
        Set(ByVal value As Boolean)
            _settingWallViewDims = value
        End Set
    End Property
    Private _settingDsRenderAllStages As Boolean
    Public Property settingDsRenderAllStages() As Boolean
        Get
            Return _settingDsRenderAllStages
        End Get
        Set(ByVal value As Boolean)
            _settingDsRenderAllStages = value

        End Set
    End Property
    ''' <summary>
    ''' The Ds, profile and pressure column counts each default to 3 and are unchecked integers.
    ''' </summary>
    Private _settingDsColumns As Integer
    Public Property settingDsColumns() As Integer
        Get
            Return _settingDsColumns
        End Get
        Set(ByVal value As Integer)
            _settingDsColumns = value
        End Set
    End Property
    Private _settingProfileRenderAllStages As Boolean
    Public Property settingProfileRenderAllStages() As Boolean
        Get
            Return _settingProfileRenderAllStages
        End Get
        Set(ByVal value As Boolean)
            _settingProfileRenderAllStages = value

        End Set
    End Property
    ''' <summary>
    ''' Same pattern as settingDsColumns: an unchecked integer with a default of 3.
    ''' </summary>
    Private _settingProfileColumns As Integer
    Public Property settingProfileColumns() As Integer
        Get
            Return _settingProfileColumns
        End Get
        Set(ByVal value As Integer)
            _settingProfileColumns = value
        End Set
    End Property
    Private _settingPressureRenderAllStages As Boolean
    Public Property settingPressureRenderAllStages() As Boolean
        Get
            Return _settingPressureRenderAllStages
        End Get
        Set(ByVal value As Boolean)
            _settingPressureRenderAllStages = value

        End Set
    End Property
    ''' <summary>
    ''' Same pattern again: an unchecked integer with a default of 3.
    ''' </summary>
    Private _settingPressureColumns As Integer
    Public Property settingPressureColumns() As Integer
        Get
            Return _settingPressureColumns
        End Get
        Set(ByVal value As Integer)
            _settingPressureColumns = value
        End Set
    End Property
    Private _settingDiagramConsolidatePressures As Boolean
    Public Property settingDiagramConsolidatePressures() As Boolean
        Get
            Return _settingDiagramConsolidatePressures
        End Get
        Set(ByVal value As Boolean)
            _settingDiagramConsolidatePressures = value
        End Set
    End Property
    Private _settingDiagramUniformPressureScale As Boolean
    Public Property settingDiagramUniformPressureScale() As Boolean
        Get
            Return _settingDiagramUniformPressureScale
        End Get
        Set(ByVal value As Boolean)
            _settingDiagramUniformPressureScale = value
        End Set
    End Property
    Private _settingDiagramRenderAfterCutoff As Boolean
    Public Property settingDiagramRenderAfterCutoff() As Boolean
        Get
            Return _settingDiagramRenderAfterCutoff
        End Get
        Set(ByVal value As Boolean)
            _settingDiagramRenderAfterCutoff = value
        End Set
    End Property
    Private _settingShowSupportLabels As Boolean
    Public Property settingShowSupportLabels() As Boolean
        Get
            Return _settingShowSupportLabels
        End Get
        Set(ByVal value As Boolean)
            _settingShowSupportLabels = value
        End Set
    End Property
    Private _settingsShowElevationAxes As Boolean
    Public Property settingsShowElevationAxes() As Boolean
        Get
            Return _settingsShowElevationAxes
        End Get
        Set(ByVal value As Boolean)
            _settingsShowElevationAxes = value
        End Set
    End Property
    Private _settingsWallViewShowExtraWallInfo As Boolean
    Public Property settingsWallViewShowExtraWallInfo() As Boolean
        Get
            Return _settingsWallViewShowExtraWallInfo
        End Get
        Set(ByVal value As Boolean)
            _settingsWallViewShowExtraWallInfo = value
        End Set
    End Property
    Private _settingDiagramReactionsProportional As Boolean
    Public Property settingDiagramReactionsProportional() As Boolean
        Get
            Return _settingDiagramReactionsProportional
        End Get
        Set(ByVal value As Boolean)
            _settingDiagramReactionsProportional = value
        End Set
    End Property
    ' Diagram Visibility Settings
    Private _settingDiagramEnabled As Boolean()
    ''' <summary>
    ''' The getter returns and the setter stores the array reference itself, so a caller that
    ''' changes an element through either one changes this instance's state. The default constructor
    ''' fills it with 40 True entries, while setFromObject stores a fresh copy instead. When
    ''' imported XML holds this element, the array is rebuilt from the file's entries, so its length
    ''' follows the file rather than the 40-entry default.
    ''' </summary>
    Public Property settingDiagramEnabled() As Boolean()
        Get
            Return _settingDiagramEnabled
        End Get
        Set(ByVal value As Boolean())
            _settingDiagramEnabled = value
        End Set
    End Property
    Private _settingUseTemplate As Boolean
    Public Property settingUseTemplate() As Boolean
        Get
            Return _settingUseTemplate
        End Get
        Set(ByVal value As Boolean)
            _settingUseTemplate = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to the placeholder text "[not selected]" rather than Nothing, so a new instance
    ''' always returns a string. Nothing here checks it against settingUseTemplate.
    ''' </summary>
    Private _settingTemplateName As String
    Public Property settingTemplateName() As String
        Get
            Return _settingTemplateName
        End Get
        Set(ByVal value As String)
            _settingTemplateName = value
        End Set
    End Property
    Private _settingSingleViewport As Boolean
    Public Property settingSingleViewport() As Boolean
        Get
            Return _settingSingleViewport
        End Get
        Set(ByVal value As Boolean)
            _settingSingleViewport = value
        End Set
    End Property
    Private _settingDrawViewports As Boolean
    Public Property settingDrawViewports() As Boolean
        Get
            Return _settingDrawViewports
        End Get
        Set(ByVal value As Boolean)
            _settingDrawViewports = value
        End Set
    End Property
    ' Dimension Styles Settings
    Private _settingDimensionTextInline
    ''' <summary>
    ''' Declared without an As clause, so this property, its field and its setter parameter are
    ''' typed Object. The constructor stores a boxed Boolean, but any value assigned is kept, and
    ''' readers receive Object. XmlSerializer writes such a value with an xsi:type attribute, so a
    ''' Boolean comes back as a Boolean.
    ''' </summary>
    Public Property settingDimensionTextInline()
        Get
            Return _settingDimensionTextInline
        End Get
        Set(ByVal value)
            _settingDimensionTextInline = value
        End Set
    End Property
    ''' <summary>
    ''' Object-typed in the same way as settingDimensionTextInline, holding a boxed Boolean by
    ''' default.
    ''' </summary>
    Private _settingVertTextAutoRotate
    Public Property settingVertTextAutoRotate()
        Get
            Return _settingVertTextAutoRotate
        End Get
        Set(ByVal value)
            _settingVertTextAutoRotate = value
        End Set
    End Property
    ''' <summary>
    ''' Object-typed as well; the constructor stores False, while the auto-rotate setting above
    ''' defaults to True.
    ''' </summary>
    Private _settingVertTextAlwaysHorizontal
    Public Property settingVertTextAlwaysHorizontal()
        Get
            Return _settingVertTextAlwaysHorizontal
        End Get
        Set(ByVal value)
            _settingVertTextAlwaysHorizontal = value
        End Set
    End Property
    ' application level settings:
    Private _baseTxtHt As Double
    ''' <summary>
    ''' Double with a constructor default of 0.5, stored without any range check.
    ''' </summary>
    Public Property baseTxtHt() As Double
        Get
            Return _baseTxtHt
        End Get
        Set(ByVal value As Double)
            _baseTxtHt = value
        End Set
    End Property

    Private _scaleToBaseTextHtFactor As Double
    ''' <summary>
    ''' Double with a constructor default of 2. Nothing in this class combines it with baseTxtHt;
    ''' that is left to the code that reads both.
    ''' </summary>
    Public Property scaleToBaseTextHtFactor() As Double
        Get
            Return _scaleToBaseTextHtFactor
        End Get
        Set(ByVal value As Double)
            _scaleToBaseTextHtFactor = value
        End Set
    End Property

    Private _settingDefaultFontFamily As String
    ''' <summary>
    ''' Default "Arial". Nothing here checks that the string names an available font.
    ''' </summary>
    Public Property settingDefaultFontFamily() As String
        Get
            Return _settingDefaultFontFamily
        End Get
        Set(ByVal value As String)
            _settingDefaultFontFamily = value
        End Set
    End Property
    Private _settingFlagUseCustomFont As Boolean
    Public Property settingFlagUseCustomFont() As Boolean
        Get
            Return _settingFlagUseCustomFont
        End Get
        Set(ByVal value As Boolean)
            _settingFlagUseCustomFont = value
        End Set
    End Property
    ''' <summary>
    ''' Sets every property except settingDiagramEnabled, which is built at the end. XmlSerializer
    ''' also runs this constructor before applying file contents, so any simple element missing from
    ''' an imported file keeps the value set here. The copy constructor repeats these assignments,
    ''' but setFromObject then overwrites all of them, so only this constructor's values reach new
    ''' and deserialized instances.
    ''' </summary>
    Public Sub New() 'default constructor:
        flagTests = False
        flagRenderInactiveSupports = False
        flagRenderDimensions = True
        flagRenderSoil = True
        flagRenderJustActivated = True
        flagCutOff = False
        flagProfileRenderRightWall = True
        flagProfileRenderLeftWall = True
        flagRenderWallDecorations = False
        settingRenderBoring = True
        settingCutOffDistance = 0.0
        settingDimsShowVerticalSupportSpacing = True
        settingDimsShowSupportElevations = True
        settingDimsShowWallLenghts = True
        settingDimsShowWallElevations = True
        settingDimsShowWallElementsLenghts = False
        settingDimsShowWallElementsElevations = False
        settingDimsShowDistanceBetweenWalls = True
        settingDimsTiebacksPartialAsText = True
        settingNumElementsWallView = 3
        settingWallViewDims = True
        settingDsRenderAllStages = False
        settingDsColumns = 3
        settingProfileRenderAllStages = False
        settingProfileColumns = 3
        settingPressureRenderAllStages = False
        settingPressureColumns = 3
        settingDiagramConsolidatePressures = False
        settingDiagramUniformPressureScale = True
        settingDiagramRenderAfterCutoff = False
        settingShowSupportLabels = True
        settingsShowElevationAxes = True
        settingsWallViewShowExtraWallInfo = True
        settingDiagramReactionsProportional = False
        settingUseTemplate = False
        settingTemplateName = "[not selected]"
        settingSingleViewport = True
        settingDrawViewports = True
        settingDimensionTextInline = True
        settingVertTextAutoRotate = True
        settingVertTextAlwaysHorizontal = False
        baseTxtHt = 0.5
        scaleToBaseTextHtFactor = 2
        settingDefaultFontFamily = "Arial"
        settingFlagUseCustomFont = False
        ' A bound of 39 means 40 elements, indices 0 to 39, all set to True. The array is a new
        ' local for each instance, so no two default instances share visibility state.
        Dim tempVisible(39) As Boolean
        For k = 0 To 39
            tempVisible(k) = True
        Next
        settingDiagramEnabled = tempVisible
    End Sub
    ''' <summary>
    ''' ByRef would only let this constructor reassign the caller's variable, which it never does;
    ''' the source is only read. settingDiagramEnabled is left Nothing below and then set by
    ''' setFromObject. Because of that, fromSettings and its diagram array must both be non-Nothing,
    ''' or setFromObject throws.
    ''' </summary>
    Public Sub New(ByRef fromSettings As classProjectSettings) 'overload constructor:
        flagTests = False
        flagRenderInactiveSupports = False
        flagRenderDimensions = True
        flagRenderSoil = True
        flagRenderJustActivated = True
        flagCutOff = False
        flagProfileRenderRightWall = True
        flagProfileRenderLeftWall = True
        flagRenderWallDecorations = False
        settingRenderBoring = True
        settingCutOffDistance = 0.0
        settingDimsShowVerticalSupportSpacing = True
        settingDimsShowSupportElevations = True
        settingDimsShowWallLenghts = True
        settingDimsShowWallElevations = True
        settingDimsShowWallElementsLenghts = False
        settingDimsShowWallElementsElevations = False
        settingDimsShowDistanceBetweenWalls = True
        settingDimsTiebacksPartialAsText = True
        settingNumElementsWallView = 3
        settingWallViewDims = True
        settingDsRenderAllStages = False
        settingDsColumns = 3
        settingProfileRenderAllStages = False
        settingProfileColumns = 3
        settingPressureRenderAllStages = False
        settingPressureColumns = 3
        settingDiagramConsolidatePressures = False
        settingDiagramUniformPressureScale = True
        settingDiagramRenderAfterCutoff = False
        settingShowSupportLabels = True
        settingsShowElevationAxes = True
        settingsWallViewShowExtraWallInfo = True
        settingDiagramReactionsProportional = False
        settingUseTemplate = False
        settingTemplateName = "[not selected]"
        settingSingleViewport = True
        settingDrawViewports = True
        settingDimensionTextInline = True
        settingVertTextAutoRotate = True
        settingVertTextAlwaysHorizontal = False
        baseTxtHt = 0.5
        scaleToBaseTextHtFactor = 2
        settingDefaultFontFamily = "Arial"
        settingFlagUseCustomFont = False
        ' Overwrites every default assigned above with the source's value.
        setFromObject(fromSettings)
    End Sub
    ''' <summary>
    ''' Copies all 46 properties from inputSettings into this instance, including the two Friend
    ''' profile-wall flags that XML does not carry. Value types and Strings are copied by
    ''' assignment. The diagram visibility array is copied element by element through
    ''' importDiagramVisibleState, so later edits to either object's array do not affect the other.
    ''' The Object-typed dimension-text properties are assigned as they stand. The order of
    ''' assignments does not matter, because each setter only stores its value.
    ''' </summary>
    Friend Sub setFromObject(inputSettings As classProjectSettings)
        flagTests = inputSettings.flagTests
        flagRenderInactiveSupports = inputSettings.flagRenderInactiveSupports
        flagRenderDimensions = inputSettings.flagRenderDimensions
        flagRenderSoil = inputSettings.flagRenderSoil
        flagRenderJustActivated = inputSettings.flagRenderJustActivated
        flagCutOff = inputSettings.flagCutOff
        flagProfileRenderRightWall = inputSettings.flagProfileRenderRightWall
        flagProfileRenderLeftWall = inputSettings.flagProfileRenderLeftWall
        flagRenderWallDecorations = inputSettings.flagRenderWallDecorations
        settingRenderBoring = inputSettings.settingRenderBoring
        settingCutOffDistance = inputSettings.settingCutOffDistance
        settingDimsShowVerticalSupportSpacing = inputSettings.settingDimsShowVerticalSupportSpacing
        settingDimsShowSupportElevations = inputSettings.settingDimsShowSupportElevations
        settingDimsShowWallLenghts = inputSettings.settingDimsShowWallLenghts
        settingDimsShowWallElevations = inputSettings.settingDimsShowWallElevations
        settingDimsShowDistanceBetweenWalls = inputSettings.settingDimsShowDistanceBetweenWalls
        settingDimsTiebacksPartialAsText = inputSettings.settingDimsTiebacksPartialAsText
        settingDimsShowWallElementsLenghts = inputSettings.settingDimsShowWallElementsLenghts
        settingDimsShowWallElementsElevations = inputSettings.settingDimsShowWallElementsElevations
        settingWallViewDims = inputSettings.settingWallViewDims
        settingNumElementsWallView = inputSettings.settingNumElementsWallView
        settingDimensionTextInline = inputSettings.settingDimensionTextInline
        settingVertTextAutoRotate = inputSettings.settingVertTextAutoRotate
        settingVertTextAlwaysHorizontal = inputSettings.settingVertTextAlwaysHorizontal
        settingDsRenderAllStages = inputSettings.settingDsRenderAllStages
        settingDsColumns = inputSettings.settingDsColumns
        settingProfileRenderAllStages = inputSettings.settingProfileRenderAllStages
        settingProfileColumns = inputSettings.settingProfileColumns
        settingPressureRenderAllStages = inputSettings.settingPressureRenderAllStages
        settingPressureColumns = inputSettings.settingPressureColumns
        baseTxtHt = inputSettings.baseTxtHt
        scaleToBaseTextHtFactor = inputSettings.scaleToBaseTextHtFactor
        settingDefaultFontFamily = inputSettings.settingDefaultFontFamily
        settingFlagUseCustomFont = inputSettings.settingFlagUseCustomFont
        settingDiagramConsolidatePressures = inputSettings.settingDiagramConsolidatePressures
        settingDiagramUniformPressureScale = inputSettings.settingDiagramUniformPressureScale
        settingDiagramRenderAfterCutoff = inputSettings.settingDiagramRenderAfterCutoff
        settingShowSupportLabels = inputSettings.settingShowSupportLabels
        settingsShowElevationAxes = inputSettings.settingsShowElevationAxes
        settingsWallViewShowExtraWallInfo = inputSettings.settingsWallViewShowExtraWallInfo
        settingDiagramReactionsProportional = inputSettings.settingDiagramReactionsProportional
        ' For example, a 40-entry source array yields a new 40-entry array with the same values,
        ' and a zero-length source yields a zero-length array. A source array of Nothing makes
        ' this line throw.
        settingDiagramEnabled = importDiagramVisibleState(inputSettings.settingDiagramEnabled)
        settingUseTemplate = inputSettings.settingUseTemplate
        settingTemplateName = inputSettings.settingTemplateName
        settingSingleViewport = inputSettings.settingSingleViewport
        settingDrawViewports = inputSettings.settingDrawViewports
    End Sub
    Friend Sub importSettingsFromFile()
    End Sub
    ''' <summary>
    ''' export project settings to a .XML file
    ''' </summary>
    ''' <param name="filename">Name (and path) of the .XML file to be created</param>
    ''' <remarks></remarks>
    Friend Sub exportToXML(filename As String)
        ' The serializer is built from the runtime type, so a derived instance would be written
        ' with its own members. It writes public read/write properties only, so the Friend flags
        ' are not written.
        Dim fileWriter As XmlSerializer = New XmlSerializer(Me.GetType())
        ' Opening the path this way creates the file, or overwrites an existing file's contents.
        Dim textWriter As StreamWriter = New StreamWriter(filename)
        fileWriter.Serialize(textWriter, Me)
        ' Close flushes the buffered text and releases the file; until then the written XML may
        ' not be complete on disk.
        textWriter.Close()
    End Sub
    ''' <summary>
    ''' read project settings from an XML file
    ''' </summary>
    ''' <param name="filename">Name (and path) of file to be read</param>
    ''' <returns>project settings</returns>
    ''' <remarks></remarks>
    Friend Function importFromXML(filename As String) As classProjectSettings
        ' Returns a new instance and leaves Me untouched. To apply a file's values to an existing
        ' object, the result can be passed to setFromObject.
        Dim fileReader As XmlSerializer = New XmlSerializer(Me.GetType())
        Using textReader As StreamReader = New StreamReader(filename)
            ' Deserialize returns Object, which is converted implicitly to the return type. A
            ' missing file raises an exception from the StreamReader constructor, and malformed
            ' XML or a different root element raises InvalidOperationException from Deserialize.
            ' The Using block closes the reader both when Return exits and when an exception
            ' propagates.
            Return fileReader.Deserialize(textReader)
        End Using
    End Function
    ''' <summary>
    ''' copy an array of booleans into a new one (used to remove link to source array)
    ''' </summary>
    ''' <param name="inpDiag">array to import</param>
    ''' <returns>new array of booleans</returns>
    ''' <remarks></remarks>
    Friend Function importDiagramVisibleState(ByRef inpDiag As Boolean()) As Boolean()
        ' GetUpperBound(0) is the last index, so the new array has the same length. An upper bound
        ' of 39 gives 40 elements. A zero-length input has an upper bound of -1, so it gives a
        ' zero-length array and the loop body never runs. inpDiag must not be Nothing, and it is
        ' never reassigned despite being passed ByRef.
        Dim exitArray(inpDiag.GetUpperBound(0)) As Boolean
        For k = 0 To inpDiag.GetUpperBound(0)
            exitArray(k) = inpDiag(k)
        Next
        ' The returned array is newly allocated, so none of its storage is shared with inpDiag.
        Return exitArray
    End Function
End Class
''' <summary>
''' container of all classProjectSettings entries
''' </summary>
''' <remarks></remarks>
<Serializable>
Public Class DeepXdxfSettings
    ''' <summary>
    ''' versionString and versionNumber are plain stored values that start as Nothing and 0. Nothing
    ''' in this class sets or compares them. The Serializable attribute marks the class for runtime
    ''' serialization; XmlSerializer does not depend on it. With no explicit constructor, every
    ''' field here starts as Nothing or zero until assigned.
    ''' </summary>
    Private _versionString As String
    Private _versionNumber As Integer
    Public Property versionString() As String
        Get
            Return _versionString
        End Get
        Set(ByVal value As String)
            _versionString = value
        End Set
    End Property
    Public Property versionNumber() As Integer
        Get
            Return _versionNumber
        End Get
        Set(ByVal value As Integer)
            _versionNumber = value
        End Set
    End Property
    ' classProjectSettings for all 4 views 
    Private _view1settings As classProjectSettings
    Private _view2settings As classProjectSettings
    Private _view3settings As classProjectSettings
    Private _view4settings As classProjectSettings
    ''' <summary>
    ''' Each view property stores the reference it is given. Assigning one classProjectSettings to
    ''' two views makes them share it, so use the copy constructor when views need independent
    ''' settings. All four start as Nothing.
    ''' </summary>
    Public Property view1settings() As classProjectSettings
        Get
            Return _view1settings
        End Get
        Set(ByVal value As classProjectSettings)
            _view1settings = value
        End Set
    End Property
    Public Property view2settings() As classProjectSettings
        Get
            Return _view2settings
        End Get
        Set(ByVal value As classProjectSettings)
            _view2settings = value
        End Set
    End Property
    Public Property view3settings() As classProjectSettings
        Get
            Return _view3settings
        End Get
        Set(ByVal value As classProjectSettings)
            _view3settings = value
        End Set
    End Property
    Public Property view4settings() As classProjectSettings
        Get
            Return _view4settings
        End Get
        Set(ByVal value As classProjectSettings)
            _view4settings = value
        End Set
    End Property
    ' layers for all 4 views:
    Private _view1layers As List(Of sLayerClass)
    Private _view2layers As List(Of sLayerClass)
    Private _view3layers As List(Of sLayerClass)
    Private _view4layers As List(Of sLayerClass)
    ''' <summary>
    ''' The layer lists are also stored by reference and start as Nothing, so a list must be
    ''' assigned before items can be added to it.
    ''' </summary>
    Public Property view1layers() As List(Of sLayerClass)
        Get
            Return _view1layers
        End Get
        Set(ByVal value As List(Of sLayerClass))
            _view1layers = value
        End Set
    End Property
    Public Property view2layers() As List(Of sLayerClass)
        Get
            Return _view2layers
        End Get
        Set(ByVal value As List(Of sLayerClass))
            _view2layers = value
        End Set
    End Property
    Public Property view3layers() As List(Of sLayerClass)
        Get
            Return _view3layers
        End Get
        Set(ByVal value As List(Of sLayerClass))
            _view3layers = value
        End Set
    End Property
    Public Property view4layers() As List(Of sLayerClass)
        Get
            Return _view4layers
        End Get
        Set(ByVal value As List(Of sLayerClass))
            _view4layers = value
        End Set
    End Property
End Class
End Namespace
