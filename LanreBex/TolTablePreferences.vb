' Holds the settings for a tolerance table placed on a Solid Edge draft sheet, and stores them on
' that sheet as one XML string inside a named attribute. The constructor supplies defaults. The
' shared Save, Read, Clear and Has methods all address the same stored string through
' SEAttributes, using the list name and attribute name constants. Reading first deserializes the
' current shape; if that throws, it deserializes the older TolTablePreferences0 shape and copies
' its values in through UpgradeFromPreviousVersion. The DisplayName, Description, Category and
' Browsable attributes only shape how a property grid shows each setting; XML element names come
' from the property names themselves.
Imports SolidEdgeFramework
Imports SolidEdgeConstants
Imports SolidEdgeDraft_VALRETIA
Imports System.Runtime.InteropServices
Imports VALRETIA.SolidEdge
Imports VALRETIA.SolidEdge.Model
Imports System.IO
Imports System.Xml.Serialization
Imports System.ComponentModel

''' <summary>
''' XmlSerializer writes and expects this root element name, so changing it makes every string
''' stored earlier fail in FromXmlString and sends ReadPasTabAttributes into its older-format
''' fallback.
''' </summary>
<XmlRoot("TolTableProperties1")> <Category("VALRETIAToolGlobalPreferences")> _
Public Class TolTablePreferences
    'versioning
#Region "private Version Data"
    ''' <summary>
    ''' Fixed at 1 and exposed only through a read-only property, so XmlSerializer never writes it;
    ''' it describes this class, not a stored string.
    ''' </summary>
    Private _ToolPrefsVersion As Integer = 1
    ''' <summary>
    ''' A freshly constructed instance leaves this at 0, because the constructor never sets it; it
    ''' becomes 1 only through UpgradeFromPreviousVersion or when a stored XML element supplies it.
    ''' </summary>
    Private _FilePrefsVersion As Integer = 0

    'data version file
    'Version of these preferences = 1, do NOT change
    <DisplayName("FilePrefsVersion"), Description("Version of these preferences = 1, do NOT change"), Category("Class")> _
    Public Property FilePrefsVersion() As Integer
        Get
            Return _FilePrefsVersion
        End Get
        Set(ByVal value As Integer)
            _FilePrefsVersion = value
        End Set
    End Property


    'data version tool
    <Browsable(False)> Public ReadOnly Property ToolPrefsVersion As Integer
        Get
            Return _ToolPrefsVersion
        End Get
    End Property
#End Region

    ''' <summary>
    ''' XmlSerializer stores enum values by member name, so renaming a member of any enum here
    ''' breaks deserialization of strings already saved; UpgradeFromPreviousVersion, by contrast,
    ''' converts the older enums by numeric value, so member order also matters.
    ''' </summary>
    Public Enum TablePosition
        Undefined
        BottomLeft
        TopLeft
        TopRight
        BottomRight
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, so the default zero value of a TableForm field matches no member; the
    ''' constructor therefore sets Tolerances explicitly.
    ''' </summary>
    Public Enum TableForm
        Tolerances = 1
        Limits = 2
        TolerancesLimits = 3
        ToleranceUpperLower = 4
        UpperLower = 5
    End Enum

    Public Enum TableColumns
        fitSize = 0
        tolerance = 1
        limit = 2
        max = 3
        min = 4
    End Enum

    ''' <summary>
    ''' Apart from Justify, the members are numbered 0 to 3 in sequence; the alignment properties
    ''' are cast from the older class's values by these numbers.
    ''' </summary>
    Public Enum SETextHzAlignment
        TextHzAlignLeft = 0
        TextHzAlignCenter = 1
        TextHzAlignRight = 2
        TextHzAlignIndent = 3
        TextHzAlignJustify = 16 'VTextHzAlignConstants.seTextHzAlignJustify
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, as with TableForm, so the constructor must assign a member
    ''' explicitly.
    ''' </summary>
    Public Enum DimFilterConstants
        TolerancesAndClasses = 1
        OnlyClasses = 2
        OnlyTolerances = 3
    End Enum


    ''' <summary>
    ''' Every shared method sets this list name on its SEAttributes instance before touching the
    ''' sheet, and then works on the single attribute named by ATTR_NAME_TOL_TAB inside that list.
    ''' </summary>
    Private Const ATTR_LIST_NAME As String = "PBUSETools"
    Private Const ATTR_NAME_TOL_TAB As String = "TolTableAttr"


    ''' <summary>
    ''' The Category attributes below repeat these texts as literals, so editing a constant here
    ''' does not regroup the properties in the grid.
    ''' </summary>
    Private Const CAT_TABLE As String = "Table"
    Private Const CAT_POSITION As String = "TablePosition"

    Private Const CAT_COL As String = "TableColumns"
    Private Const CAT_VAL As String = "ValueOptions"
    Private Const CAT_CELLS As String = "TableCells"
    Private Const CAT_TEXT As String = "TableText"


    'Category Table
    Private _TableLayerNames As String
    ''' <summary>
    ''' Semicolon-separated; the constructor default holds two names, "Passmaß;Passmass".
    ''' </summary>
    <DisplayName("TableLayerNames"), Description("Table Layer Name, use ';' to add old names to delete"), Category("Table")> _
    Public Property TableLayerNames As String
        Get
            Return _TableLayerNames
        End Get
        Set(value As String)
            _TableLayerNames = value
        End Set
    End Property


    Private _TableGroupNames As String
    <DisplayName("TableGroupNames"), Description("Table Group Name, use ';' to add old names to delete"), Category("Table")> _
    Public Property TableGroupNames As String
        Get
            Return _TableGroupNames
        End Get
        Set(value As String)
            _TableGroupNames = value
        End Set
    End Property


    'CatPos
    Private _SelectPos As TablePosition
    ''' <summary>
    ''' Chooses which corner the table is anchored to; each corner has its own x/y distance pair
    ''' below, so only the pair for the selected corner applies to one placement.
    ''' </summary>
    <DisplayName("SelectPos"), Description("Key Point"), Category("TablePosition")> _
    Public Property SelectPos As TablePosition
        Get
            Return _SelectPos
        End Get
        Set(value As TablePosition)
            _SelectPos = value
        End Set
    End Property


    ''' <summary>
    ''' Pairs per corner: BottomL/LeftB for bottom-left, TopL/LeftT for top-left, TopR/RightT for
    ''' top-right, and BottomR/RightB for bottom-right; each defaults to 0.005.
    ''' </summary>
    Private _BottomL As Double
    <DisplayName("BottomL"), Description("Distance to bottom/left y"), Category("TablePosition")> _
    Public Property BottomL As Double
        Get
            Return _BottomL
        End Get
        Set(value As Double)
            _BottomL = value
        End Set
    End Property


    Private _LeftB As Double
    <DisplayName("LeftB"), Description("Distance to bottom/left x"), Category("TablePosition")> _
    Public Property LeftB As Double
        Get
            Return _LeftB
        End Get
        Set(value As Double)
            _LeftB = value
        End Set
    End Property


    Private _LeftT As Double
    <DisplayName("LeftT"), Description("Distance to top/left x"), Category("TablePosition")> _
    Public Property LeftT As Double
        Get
            Return _LeftT
        End Get
        Set(value As Double)
            _LeftT = value
        End Set
    End Property


    Private _TopL As Double
    <DisplayName("TopL"), Description("Distance to top/left y"), Category("TablePosition")> _
    Public Property TopL As Double
        Get
            Return _TopL
        End Get
        Set(value As Double)
            _TopL = value
        End Set
    End Property


    Private _TopR As Double
    <DisplayName("TopR"), Description("Distance to top/right y"), Category("TablePosition")> _
    Public Property TopR As Double
        Get
            Return _TopR
        End Get
        Set(value As Double)
            _TopR = value
        End Set
    End Property


    Private _RightT As Double
    <DisplayName("RightT"), Description("Distance to top/right x"), Category("TablePosition")> _
    Public Property RightT As Double
        Get
            Return _RightT
        End Get
        Set(value As Double)
            _RightT = value
        End Set
    End Property

    Private _RightB As Double
    <DisplayName("RightB"), Description("Distance to bottom/right x"), Category("TablePosition")> _
    Public Property RightB As Double
        Get
            Return _RightB
        End Get
        Set(value As Double)
            _RightB = value
        End Set
    End Property

    Private _BottomR As Double
    <DisplayName("BottomR"), Description("Distance to bottom/right y"), Category("TablePosition")> _
    Public Property BottomR As Double
        Get
            Return _BottomR
        End Get
        Set(value As Double)
            _BottomR = value
        End Set
    End Property

    Private _AutoAlign As Boolean
    <DisplayName("AutoAlign"), Description("Auto alignment"), Category("TablePosition")> _
    Public Property AutoAlign As Boolean
        Get
            Return _AutoAlign
        End Get
        Set(value As Boolean)
            _AutoAlign = value
        End Set
    End Property

    Private _ColumnHeaderAtTop As Boolean
    <DisplayName("ColumnHeaderAtTop"), Description("Column header at top or bottom"), Category("TableColumns")> _
    Public Property ColumnHeaderAtTop As Boolean
        Get
            Return _ColumnHeaderAtTop
        End Get
        Set(value As Boolean)
            _ColumnHeaderAtTop = value
        End Set
    End Property

    ''' <summary>
    ''' German name kept as the property name, which is also the XML element name; the grid shows it
    ''' as "Form", so renaming the property would lose the value from stored strings.
    ''' </summary>
    Private _TabellenForm As TableForm
    <DisplayName("Form"), Description("Table form, what columns are shown"), Category("TableColumns")> _
    Public Property TabellenForm As TableForm
        Get
            Return _TabellenForm
        End Get
        Set(value As TableForm)
            _TabellenForm = value
        End Set
    End Property

    ''' <summary>
    ''' The five widths (dimension, tolerance, upper limit, lower limit, limits) are in metres
    ''' according to the constructor comment; for example, BreiteMass = 0.024 is 24 mm.
    ''' </summary>
    Private _BreiteMass As Double
    <DisplayName("ColWidth1"), Description("Col width Dimension"), Category("TableColumns")> _
    Public Property BreiteMass As Double
        Get
            Return _BreiteMass
        End Get
        Set(value As Double)
            _BreiteMass = value
        End Set
    End Property

    Private _BreiteAbmass As Double
    <DisplayName("ColWidth2"), Description("Col width Tolerances"), Category("TableColumns")> _
    Public Property BreiteAbmass As Double
        Get
            Return _BreiteAbmass
        End Get
        Set(value As Double)
            _BreiteAbmass = value
        End Set
    End Property

    Private _BreiteHoechstmass As Double
    <DisplayName("ColWidth3"), Description("Col width upper limit"), Category("TableColumns")> _
    Public Property BreiteHoechstmass As Double
        Get
            Return _BreiteHoechstmass
        End Get
        Set(value As Double)
            _BreiteHoechstmass = value
        End Set
    End Property

    Private _BreiteMindestmass As Double
    <DisplayName("ColWidth4"), Description("Col width lower limit"), Category("TableColumns")> _
    Public Property BreiteMindestmass As Double
        Get
            Return _BreiteMindestmass
        End Get
        Set(value As Double)
            _BreiteMindestmass = value
        End Set
    End Property

    Private _BreiteGrenzmass As Double
    <DisplayName("ColWidth5"), Description("Col width limits"), Category("TableColumns")> _
    Public Property BreiteGrenzmass As Double
        Get
            Return _BreiteGrenzmass
        End Get
        Set(value As Double)
            _BreiteGrenzmass = value
        End Set
    End Property

    ''' <summary>
    ''' Each of the five width properties has a matching alignment property; all five default to
    ''' TextHzAlignCenter.
    ''' </summary>
    Private _HAlignMass As SETextHzAlignment
    <DisplayName("ColAlign1"), Description("Col alignment Dimension"), Category("TableColumns")> _
    Public Property HAlignMass As SETextHzAlignment
        Get
            Return _HAlignMass
        End Get
        Set(value As SETextHzAlignment)
            _HAlignMass = value
        End Set
    End Property

    Private _HAlignAbmass As SETextHzAlignment
    <DisplayName("ColAlign2"), Description("Col alignment Tolerances"), Category("TableColumns")> _
    Public Property HAlignAbmass As SETextHzAlignment
        Get
            Return _HAlignAbmass
        End Get
        Set(value As SETextHzAlignment)
            _HAlignAbmass = value
        End Set
    End Property


    Private _HAlignHoechstmass As SETextHzAlignment
    <DisplayName("ColAlign3"), Description("Col alignment upper limit"), Category("TableColumns")> _
    Public Property HAlignHoechstmass As SETextHzAlignment
        Get
            Return _HAlignHoechstmass
        End Get
        Set(value As SETextHzAlignment)
            _HAlignHoechstmass = value
        End Set
    End Property

    Private _HAlignMindestmass As SETextHzAlignment
    <DisplayName("ColAlign4"), Description("Col alignment lower limit"), Category("TableColumns")> _
    Public Property HAlignMindestmass As SETextHzAlignment
        Get
            Return _HAlignMindestmass
        End Get
        Set(value As SETextHzAlignment)
            _HAlignMindestmass = value
        End Set
    End Property

    Private _HAlignGrenzmass As SETextHzAlignment
    <DisplayName("ColAlign5"), Description("Col alignment limits"), Category("TableColumns")> _
    Public Property HAlignGrenzmass As SETextHzAlignment
        Get
            Return _HAlignGrenzmass
        End Get
        Set(value As SETextHzAlignment)
            _HAlignGrenzmass = value
        End Set
    End Property


    ''' <summary>
    ''' Which dimensions feed the table: TolerancesAndClasses, OnlyClasses or OnlyTolerances; the
    ''' default is TolerancesAndClasses.
    ''' </summary>
    Private _Filter As DimFilterConstants
    <DisplayName("Filter"), Description("Filter Dimensions"), Category("ValueOptions")> _
    Public Property Filter As DimFilterConstants
        Get
            Return _Filter
        End Get
        Set(value As DimFilterConstants)
            _Filter = value
        End Set
    End Property


    'use solid edge display instead of calculated display from table
    Private _UseSEValueDisplay As Boolean
    <DisplayName("UseDimDiplayValue"), Description("value like displayed on sheet"), Category("ValueOptions")> _
    Public Property UseSEValueDisplay As Boolean
        Get
            Return _UseSEValueDisplay
        End Get
        Set(value As Boolean)
            _UseSEValueDisplay = value
        End Set
    End Property

    ''' <summary>
    ''' These hold a count of decimal places, not a rounding step; the defaults are 2 for the value
    ''' and 3 for tolerances and limits.
    ''' </summary>
    Private _RundenMass As Integer
    <DisplayName("RoundValue"), Description("Round value to n decimals"), Category("ValueOptions")> _
    Public Property RundenMass As Integer
        Get
            Return _RundenMass
        End Get
        Set(value As Integer)
            _RundenMass = value
        End Set
    End Property

    Private _RundenToleranz As Integer
    <DisplayName("RoundTolerance"), Description("Round tolerances to n decimals"), Category("ValueOptions")> _
    Public Property RundenToleranz As Integer
        Get
            Return _RundenToleranz
        End Get
        Set(value As Integer)
            _RundenToleranz = value
        End Set
    End Property

    Private _RundenGrenze As Integer
    <DisplayName("RoundLimit"), Description("Round limits to n decimals"), Category("ValueOptions")> _
    Public Property RundenGrenze As Integer
        Get
            Return _RundenGrenze
        End Get
        Set(value As Integer)
            _RundenGrenze = value
        End Set
    End Property

    'language

    Private _PrimaryLanguage As String
    <DisplayName("PrimaryLanguage"), Description("Primary language"), Category("ValueOptions")> _
    Public Property PrimaryLanguage As String
        Get
            Return _PrimaryLanguage
        End Get
        Set(value As String)
            _PrimaryLanguage = value
        End Set
    End Property

    Private _DoMultiLanguage As Boolean
    <DisplayName("DoMultiLanguage"), Description("Generate tables in multiple languages"), Category("ValueOptions")> _
    Public Property DoMultiLanguage As Boolean
        Get
            Return _DoMultiLanguage
        End Get
        Set(value As Boolean)
            _DoMultiLanguage = value
        End Set
    End Property

    ''' <summary>
    ''' Comma-separated, for example the default "EN,FR"; according to its description, each listed
    ''' language needs an existing layer.
    ''' </summary>
    Private _SecondaryLanguages As String
    <DisplayName("SecondaryLanguages"), Description("Comma separated list of desired languages, layer must exist"), Category("ValueOptions")> _
    Public Property SecondaryLanguages As String
        Get
            Return _SecondaryLanguages
        End Get
        Set(value As String)
            _SecondaryLanguages = value
        End Set
    End Property


    Private _SecondLanguageRow As String
    <DisplayName("SecondLanguage"), Description("Second language row"), Category("ValueOptions")> _
    Public Property SecondLanguageRow As String
        Get
            Return _SecondLanguageRow
        End Get
        Set(value As String)
            _SecondLanguageRow = value
        End Set
    End Property

    ''' <summary>
    ''' Default 0.7; according to its name, this scales the second-language row.
    ''' </summary>
    Private _SecondLanguageScale As Double
    <DisplayName("SecondLanguageScale"), Description("Second language scale"), Category("ValueOptions")> _
    Public Property SecondLanguageScale As Double
        Get
            Return _SecondLanguageScale
        End Get
        Set(value As Double)
            _SecondLanguageScale = value
        End Set
    End Property
    'zellen

    Private _CellHeight As Double
    <DisplayName("CellHeight"), Description("Cell height"), Category("TableCells")> _
    Public Property CellHeight As Double
        Get
            Return _CellHeight
        End Get
        Set(value As Double)
            _CellHeight = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the grid but still serialized, because it is a public read/write property;
    ''' UpgradeFromPreviousVersion does not copy it, so upgraded settings keep the constructor's
    ''' 0.0.
    ''' </summary>
    Private _RandOffset As Double
    <Description("Text Padding"), Browsable(False)> _
    Public Property RandOffset As Double
        Get
            Return _RandOffset
        End Get
        Set(value As Double)
            _RandOffset = value
        End Set
    End Property

    ''' <summary>
    ''' In metres according to its description; the default is 0.00025, that is 0.25 mm.
    ''' </summary>
    Private _LineWidth As Double
    <DisplayName("LineWidth"), Description("Line width (m)"), Category("TableCells")> _
    Public Property LineWidth As Double
        Get
            Return _LineWidth
        End Get
        Set(value As Double)
            _LineWidth = value
        End Set
    End Property

    ''' <summary>
    ''' Colour stored as a name string; the default is "BLACK".
    ''' </summary>
    Private _LineColor As String
    <DisplayName("LineColor"), Description("line color"), Category("TableCells")> _
    Public Property LineColor As String
        Get
            Return _LineColor
        End Get
        Set(value As String)
            _LineColor = value
        End Set
    End Property

    Private _SortAscending As Boolean
    <DisplayName("SortDirectionAscending"), Description("sort direction"), Category("TableCells")> _
    Public Property SortAscending As Boolean
        Get
            Return _SortAscending
        End Get
        Set(value As Boolean)
            _SortAscending = value
        End Set
    End Property

    'schrift
    Private _Schriftart As String
    <DisplayName("Schriftart"), Description("font type"), Category("TableText")> _
    Public Property Schriftart As String
        Get
            Return _Schriftart
        End Get
        Set(value As String)
            _Schriftart = value
        End Set
    End Property

    Private _Schriftgrad As Double
    <DisplayName("Schriftgrad"), Description("font size"), Category("TableText")> _
    Public Property Schriftgrad As Double
        Get
            Return _Schriftgrad
        End Get
        Set(value As Double)
            _Schriftgrad = value
        End Set
    End Property

    Private _Schriftfarbe As String
    <DisplayName("Schriftfarbe"), Description("line color"), Category("TableText")> _
    Public Property Schriftfarbe As String
        Get
            Return _Schriftfarbe
        End Get
        Set(value As String)
            _Schriftfarbe = value
        End Set
    End Property

    ''' <summary>
    ''' XmlSerializer calls this parameterless constructor before applying stored elements, so any
    ''' property missing from an older or partial string keeps the default set here.
    ''' </summary>
    Public Sub New()
        TableLayerNames = "Passmaß;Passmass"
        TableGroupNames = "ToleranceTable;Passmass-Tabelle"
        'position
        SelectPos = TablePosition.TopLeft

        BottomL = 0.005
        LeftB = 0.005
        LeftT = 0.005
        TopL = 0.005
        TopR = 0.005
        RightT = 0.005
        RightB = 0.005
        BottomR = 0.005

        AutoAlign = True


        'spalten
        ColumnHeaderAtTop = True 'oben/unten Header
        TabellenForm = TableForm.Tolerances

        'Standard Column Width in m
        BreiteMass = 0.024
        BreiteAbmass = 0.024
        BreiteHoechstmass = 0.027
        BreiteMindestmass = 0.027
        BreiteGrenzmass = 0.025

        'Spalten Texthorizontalausrichtung
        HAlignMass = SETextHzAlignment.TextHzAlignCenter
        HAlignAbmass = SETextHzAlignment.TextHzAlignCenter
        HAlignHoechstmass = SETextHzAlignment.TextHzAlignCenter
        HAlignMindestmass = SETextHzAlignment.TextHzAlignCenter
        HAlignGrenzmass = SETextHzAlignment.TextHzAlignCenter

        Filter = DimFilterConstants.TolerancesAndClasses

        UseSEValueDisplay = True
        RundenMass = 2
        RundenToleranz = 3
        RundenGrenze = 3

        PrimaryLanguage = "DE"
        DoMultiLanguage = False
        SecondaryLanguages = "EN,FR"
        SecondLanguageRow = String.Empty
        SecondLanguageScale = 0.7

        ' 0.00573 m cell height against a 0.0035 m font size leaves roughly 1.1 mm above and below
        ' the text.
        CellHeight = 0.00573
        RandOffset = 0.0 'Text Offset
        LineWidth = 0.00025           'Line Width in Meter
        LineColor = "BLACK"

        SortAscending = True

        Schriftart = "Solid Edge ISO" 'Fontname
        Schriftgrad = 0.0035          'FontSize
        Schriftfarbe = "BLACK" 'farbe
    End Sub

    ''' <summary>
    ''' The caller must pass a fresh instance, as ReadPasTabAttributes does, because
    ''' TableLayerNames, TableGroupNames, RandOffset and all language settings are not copied and
    ''' keep their constructor defaults. Enum values are converted by number, so an older value of 2
    ''' becomes the member numbered 2 here.
    ''' </summary>
    Friend Sub UpgradeFromPreviousVersion(oldCon As TolTablePreferences0)

        With oldCon
            Me.SelectPos = CType(.SelectPos, TolTablePreferences.TablePosition)

            Me.AutoAlign = .AutoAlign

            Me.BottomL = .BottomL
            Me.LeftB = .LeftB
            Me.LeftT = .LeftT
            Me.TopL = .TopL
            Me.TopR = .TopR
            Me.RightT = .RightT
            Me.RightB = .RightB
            Me.BottomR = .BottomR

            Me.ColumnHeaderAtTop = .ColumnHeaderAtTop
            Me.TabellenForm = CType(.TabellenForm, TolTablePreferences.TableForm)

            Me.BreiteMass = .BreiteMass
            Me.BreiteAbmass = .BreiteAbmass
            Me.BreiteHoechstmass = .BreiteHoechstmass
            Me.BreiteMindestmass = .BreiteMindestmass
            Me.BreiteGrenzmass = .BreiteGrenzmass

            'Spalten Texthorizontalausrichtung
            Me.HAlignMass = CType(.HAlignMass, TolTablePreferences.SETextHzAlignment)
            Me.HAlignAbmass = CType(.HAlignAbmass, TolTablePreferences.SETextHzAlignment)
            Me.HAlignHoechstmass = CType(.HAlignHoechstmass, TolTablePreferences.SETextHzAlignment)
            Me.HAlignMindestmass = CType(.HAlignMindestmass, TolTablePreferences.SETextHzAlignment)
            Me.HAlignGrenzmass = CType(.HAlignGrenzmass, TolTablePreferences.SETextHzAlignment)

            Me.Filter = CType(.Filter, TolTablePreferences.DimFilterConstants)

            Me.UseSEValueDisplay = .UseSEValueDisplay
            Me.RundenMass = .RundenMass
            Me.RundenToleranz = .RundenToleranz
            Me.RundenGrenze = .RundenGrenze

            ' The older class has no CellHeight; its LineHeight value is carried over as the cell
            ' height.
            Me.CellHeight = .LineHeight
            Me.LineWidth = .LineWidth
            Me.LineColor = .LineColor

            Me.SortAscending = .SortAscending

            Me.Schriftart = .Schriftart 'Fontname
            Me.Schriftgrad = .Schriftgrad         'FontSize
            Me.Schriftfarbe = .Schriftfarbe 'farbe

            ' Marks the result as converted from the older format, since the constructor left this
            ' at 0.
            Me.FilePrefsVersion = 1
        End With

    End Sub

    ''' <summary>
    ''' Instance convenience that passes Me to the shared overload, which does the null-sheet check
    ''' and serialization.
    ''' </summary>
    Friend Sub SavePasTabAttributes(ByRef DftSheet As Sheet)
        TolTablePreferences.SavePasTabAttributes(DftSheet, Me)

    End Sub


    ''' <summary>
    ''' A shallow copy is enough here: every field is a value type or an immutable String, so
    ''' changing the copy never changes the original.
    ''' </summary>
    Friend Function ShallowCopy() As TolTablePreferences
        Return DirectCast(Me.MemberwiseClone(), TolTablePreferences)
    End Function

    ''' <summary>
    ''' Returns the full XML text of every public read/write property. On any serializer error it
    ''' shows a message box and returns Nothing, and SavePasTabAttributes passes that Nothing on to
    ''' the attribute store unchanged.
    ''' </summary>
    Private Function ToXmlString() As String

        Try
            Dim serializer As New XmlSerializer(GetType(TolTablePreferences))
            Dim writer As New StringWriter()
            serializer.Serialize(writer, Me)
            ' StringWriter keeps its buffer after Close, so ToString on the next line still
            ' returns the written XML.
            writer.Close()
            Return writer.ToString()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error xml serializer")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when the sheet's list holds no attributes at all, or when the stored string
    ''' parses as neither the current nor the older format. Otherwise it returns either the
    ''' deserialized settings or settings upgraded from the older format.
    ''' </summary>
    Friend Shared Function ReadPasTabAttributes(ByRef DftSheet As Sheet) As TolTablePreferences

        Dim SeAttr As New SEAttributes
        Dim ExistingPrefs As TolTablePreferences = Nothing


        'Std settings
        SeAttr.AttributeListName = ATTR_LIST_NAME

        ' This counts the whole list, not the named attribute, unlike HasPasTabAttributes; if the
        ' list holds other entries, the value returned for the missing name decides the outcome,
        ' and an empty string yields a default instance.
        If SeAttr.AttributesCount(DftSheet) > 0 Then
            Dim str As String = SeAttr.GetAttributeByName(DftSheet, ATTR_NAME_TOL_TAB)

            Try
                ' Malformed XML, or XML from the older class, makes Deserialize throw, which is
                ' what routes control into the fallback below.
                ExistingPrefs = FromXmlString(str)
                Return ExistingPrefs
            Catch ex As Exception
                Try
                    ' Second attempt with the older class's own parser on the same string; a new
                    ' default instance then receives the copied values.
                    Dim OldPrefs As TolTablePreferences0 = TolTablePreferences0.FromXmlString(str)
                    ExistingPrefs = New TolTablePreferences
                    ExistingPrefs.UpgradeFromPreviousVersion(OldPrefs)

                    Return ExistingPrefs
                Catch ex2 As Exception
                End Try

                ' Reached only when both formats fail; the caller cannot tell this apart from a
                ' sheet without stored settings.
                Return Nothing
            End Try
        Else
            Return Nothing
        End If

    End Function


    ''' <summary>
    ''' Overwrites whatever string is stored under the attribute name; a Nothing sheet returns
    ''' silently without serializing.
    ''' </summary>
    Public Shared Sub SavePasTabAttributes(ByRef DftSheet As Sheet, NewTabPreferences As TolTablePreferences)
        Dim SeAttr As New SEAttributes
        Dim str As String

        If DftSheet Is Nothing Then Exit Sub

        'Std settings
        SeAttr.AttributeListName = ATTR_LIST_NAME

        str = NewTabPreferences.ToXmlString

        SeAttr.SetAttributeByName(DftSheet, ATTR_NAME_TOL_TAB, str)
    End Sub

    ''' <summary>
    ''' VB's = treats Nothing as equal to "", so both an empty and a Nothing string yield a default
    ''' instance rather than throwing. Any other text must be valid XML with the TolTableProperties1
    ''' root, or Deserialize throws to the caller.
    ''' </summary>
    Friend Shared Function FromXmlString(ByVal serialString As String) As TolTablePreferences
        Dim serializer As New XmlSerializer(GetType(TolTablePreferences))

        Dim Deserial As TolTablePreferences

        If serialString = "" Then
            Deserial = New TolTablePreferences
        Else
            Dim reader As New StringReader(serialString)
            Deserial = DirectCast(serializer.Deserialize(reader), TolTablePreferences)
            reader.Close()
        End If

        Return Deserial
    End Function


    ''' <summary>
    ''' Removes only the TolTableAttr entry, so other attributes in the same list stay on the sheet;
    ''' a Nothing sheet is ignored.
    ''' </summary>
    Public Shared Sub ClearPasTabAttributes(ByRef DftSheet As Sheet)
        Dim SeAttr As New SEAttributes

        If DftSheet Is Nothing Then Exit Sub

        'Std settings
        SeAttr.AttributeListName = ATTR_LIST_NAME

        SeAttr.DeleteAttributeByName(DftSheet, ATTR_NAME_TOL_TAB)

    End Sub

    ''' <summary>
    ''' True only when the list is non-empty and the named attribute is present. AndAlso skips the
    ''' presence query when the count is zero, and the attribute ID returned through IDAttr is
    ''' discarded.
    ''' </summary>
    Public Shared Function HasPasTabAttributes(ByRef DftSheet As Sheet) As Boolean
        Dim SeAttr As New SEAttributes
        Dim IDAttr As Integer

        'Std settings
        SeAttr.AttributeListName = ATTR_LIST_NAME

        Return SeAttr.AttributesCount(DftSheet) > 0 AndAlso
            SeAttr.IsAttributePresent(DftSheet, ATTR_NAME_TOL_TAB, IDAttr)
    End Function


End Class
