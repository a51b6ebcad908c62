' Holds the settings for a tolerance table: where it is placed, which columns it shows and how
' wide and how aligned they are, rounding, filtering, lines and font. It also rebuilds these
' settings from an XML string with XmlSerializer. Properties carrying Category, DisplayName and
' Description are shown in a property grid. Those marked Browsable(False) are hidden from the
' grid, and the serializer still writes and reads them like any other public read/write property.
' Most grid properties have a "WPF" twin with no initializer, so the twin starts at its type's
' default until set or loaded.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml.Serialization

#Region "Class TolTableProperties"

''' <summary>
''' The root element is named "TolTableProperties", not after the class. XML whose root element has
''' any other name makes Deserialize throw instead of loading.
''' </summary>
<System.Xml.Serialization.XmlRoot("TolTableProperties")> _
Public Class TolTablePreferences0

    ''The attributes class name in every part of a standard application
    Private Const ATTR_LIST_NAME As String = "PBUSETools"

    Private Const ATTR_NAME_TOL_TAB As String = "TolTableAttr"

    ''' <summary>
    ''' An empty string gives a new instance holding the property defaults. In VB, comparing Nothing
    ''' with "" is True, so Nothing also gives the defaults. Any other input must be valid XML for
    ''' this class, or Deserialize throws. The serializer first calls the parameterless constructor
    ''' and then sets only the elements found in the XML, so an element missing from older XML keeps
    ''' its initializer default.
    ''' </summary>
    Friend Shared Function FromXmlString(ByVal serialString As String) As TolTablePreferences0
        Dim serializer As XmlSerializer = New XmlSerializer(GetType(TolTablePreferences0))

        If serialString = "" Then
            Return New TolTablePreferences0()
        Else
            Dim reader As StringReader = New StringReader(serialString)

            ' Deserialize returns Object, so CType casts it back to this class. The XmlRoot name
            ' above decides which root element is accepted.
            Dim logProps As TolTablePreferences0 = CType(serializer.Deserialize(reader), TolTablePreferences0)
            reader.Close()

            Return logProps
        End If
    End Function

#Region "Enums"

    ''' <summary>
    ''' Because of Flags, values are tested bitwise. TolerancesLimits is 1 Or 2, and UpperLower
    ''' (5) is 1 Or 4, so a bit test for Tolerances or ToleranceUpperLower also matches
    ''' UpperLower. The pair lists below also name TolTablePreferences.TableForm, so the XML type
    ''' name is set apart from that one, which the XML serializer would otherwise refuse.
    ''' </summary>
    <Flags()> _
    <XmlType("TableForm0")> _
    Enum TableForm
        Tolerances = 1
        Limits = 2
        TolerancesLimits = 3 ' = Tolerances Or limits
        ToleranceUpperLower = 4
        UpperLower = 5
    End Enum

    ''' <summary>
    ''' Values start at 1, so an unset property of this type holds 0, which no member names.
    ''' </summary>
    Enum DimFilterConstants
        TolerancesAndClasses = 1
        OnlyClasses = 2
        OnlyTolerances = 3
    End Enum

    ''' <summary>
    ''' enum to save order of the columns
    ''' </summary>
    ''' <remarks></remarks>
    Enum TableColumns
        fitSize
        tolerance
        limit
        max
        min
    End Enum


    ''' <summary>
    ''' The serializer writes enum members by name, so renaming any member in this class makes
    ''' older saved XML fail to load. Justify is 16, not 4. The XML type name is set apart from
    ''' TolTablePreferences.SETextHzAlignment, as for TableForm.
    ''' </summary>
    <XmlType("SETextHzAlignment0")> _
    Public Enum SETextHzAlignment
        TextHzAlignLeft = 0
        TextHzAlignCenter = 1
        TextHzAlignRight = 2
        TextHzAlignIndent = 3
        TextHzAlignJustify = 16
    End Enum

    ''' <summary>
    ''' Undefined is 0, so an uninitialised property of this type reads as Undefined. SelectPos sets
    ''' TopLeft explicitly, and SelectPosWPF starts as Undefined.
    ''' </summary>
    Enum TablePosition
        Undefined
        BottomLeft
        TopLeft
        TopRight
        BottomRight
    End Enum

#End Region

    ''' <summary>
    ''' A key and its value for the lists below. KeyValuePair's Key and Value are read-only, so the
    ''' XML serializer would write neither and read back empty pairs.
    ''' </summary>
    Public Class SerializablePair(Of TKey, TValue)
        Public Property Key As TKey
        Public Property Value As TValue
    End Class

    ''' <summary>
    ''' The serializer needs this public parameterless constructor. Property initializers run here,
    ''' so both New and deserialization start from the same defaults.
    ''' </summary>
    Public Sub New()
    End Sub

    <Browsable(False)> _
    Public Property TextHeadersSecLang As New List(Of String)

    <Browsable(False)> _
    Public Property LangList As New List(Of String)

    <Browsable(False)> _
    Public Property Decimals As New List(Of SerializablePair(Of Integer, String))

    <DisplayName("LineWidthList")> _
    <Browsable(False)> _
    Public Property LineWidthList As New List(Of SerializablePair(Of String, Double))

    <Browsable(False)> _
    Public Property FontList As New List(Of String)

    <Browsable(False)> _
    Public Property AlignmentList As New List(Of SerializablePair(Of TolTablePreferences.SETextHzAlignment, String))

    <Browsable(False)> _
    Public Property TableColumnsList As New List(Of SerializablePair(Of TolTablePreferences.TableForm, String))

    ''' <summary>
    ''' A list of rows, each a list of strings. Rows may differ in length, since nothing here checks
    ''' them.
    ''' </summary>
    <Browsable(False)> _
    Public Property SampleDataArray As New List(Of List(Of String))

    <Browsable(False)> _
    Public Property SheetInfoWPF As String

#Region "1st ToleranzTable"

    ''' <summary>
    ''' SelectPos picks the corner. By their Description texts, the eight distances below come in an
    ''' x/y pair for each corner, all 0.005 by default.
    ''' </summary>
    <Category("ClsTab")> _
    <DisplayName("SelectPos")> _
    <Description("Key Point")> _
    Public Property SelectPos As TablePosition = TablePosition.TopLeft

    <Category("ClsTab")>
    <DisplayName("BottomL")>
    <Description("Distance to bottom/left y")>
    Public Property BottomL As Double = 0.005

    <Category("ClsTab")>
    <DisplayName("LeftB")>
    <Description("Distance to bottom/left x")>
    Public Property LeftB As Double = 0.005

    <Category("ClsTab")>
    <DisplayName("LeftT")>
    <Description("Distance to top/left x")>
    Public Property LeftT As Double = 0.005

    <Category("ClsTab")>
    <DisplayName("TopL")>
    <Description("Distance to top/left y")> Public Property TopL As Double = 0.005

    <Category("ClsTab")>
    <DisplayName("TopR")>
    <Description("Distance to top/right y")> Public Property TopR As Double = 0.005

    <Category("ClsTab")>
    <DisplayName("RightT")>
    <Description("Distance to top/right x")> Public Property RightT As Double = 0.005

    <Category("ClsTab")>
    <DisplayName("RightB")>
    <Description("Distance to bottom/right x")> Public Property RightB As Double = 0.005

    <Category("ClsTab")>
    <DisplayName("BottomR")>
    <Description("Distance to bottom/right y")> Public Property BottomR As Double = 0.005

    ''' <summary>
    ''' Defaults to True, while AutoAlignWPF starts False.
    ''' </summary>
    <Category("ClsTab")>
    <DisplayName("AutoAlign")>
    <Description("Auto alignment")> Public Property AutoAlign As Boolean = True

#End Region

#Region "WPF ToleranzTable"

    ''' <summary>
    ''' None of the twins in this region has an initializer. After New they hold Undefined, 0.0 or
    ''' False, not the values of the grid properties above.
    ''' </summary>
    <Browsable(False)> _
    Public Property SelectPosWPF As TablePosition
    <Browsable(False)> _
    Public Property BottomLWPF As Double
    <Browsable(False)> _
    Public Property LeftBWPF As Double
    <Browsable(False)> _
    Public Property LeftTWPF As Double
    <Browsable(False)> _
    Public Property TopLWPF As Double
    <Browsable(False)> _
    Public Property TopRWPF As Double
    <Browsable(False)> _
    Public Property RightTWPF As Double
    <Browsable(False)> _
    Public Property RightBWPF As Double
    <Browsable(False)> _
    Public Property BottomRWPF As Double
    <Browsable(False)> _
    Public Property AutoAlignWPF() As Boolean
    ''' <summary>
    ''' Stored apart from AutoAlignWPF. Nothing in this class keeps the two opposite.
    ''' </summary>
    <Browsable(False)> _
    Public Property NoAutoAlignWPF() As Boolean

#End Region


    <Category("ClsTab")>
    <DisplayName("ColumnHeaderAtTop")>
    <Description("Column header at top or bottom")> Public Property _
        ColumnHeaderAtTop As Boolean = True

    ''' <summary>
    ''' Defaults to Tolerances (1). Because TableForm is a Flags enum, the grid can hold combined
    ''' values such as TolerancesLimits (3).
    ''' </summary>
    <Category("ClsTab")>
    <DisplayName("Form")>
    <Description("Table form, what columns are shown")>
    Public Property TabellenForm As TableForm = TableForm.Tolerances

    ''' <summary>
    ''' The five column widths default to 0.01 each. They match the columns Mass, Abmass,
    ''' Hoechstmass, Mindestmass and Grenzmass, in the same order as the five alignments below.
    ''' </summary>
    <Category("ClsTab")>
    <DisplayName("ColWidth1")>
    <Description("Col width Dimension")> Public Property BreiteMass As Double = 0.01

    <Category("ClsTab")>
    <DisplayName("ColWidth2")>
    <Description("Col width Tolerances")> Public Property BreiteAbmass As Double = 0.01

    <Category("ClsTab")>
    <DisplayName("ColWidth3")>
    <Description("Col width upper limit")> Public Property BreiteHoechstmass As Double = 0.01

    <Category("ClsTab")>
    <DisplayName("ColWidth4")>
    <Description("Col width lower limit")> Public Property BreiteMindestmass As Double = 0.01

    <Category("ClsTab")>
    <DisplayName("ColWidth5")>
    <Description("Col width limits")> Public Property BreiteGrenzmass As Double = 0.01

    <Category("ClsTab")>
    <DisplayName("ColAlign1")>
    <Description("Col alignment Dimension")> Public Property HAlignMass As SETextHzAlignment = _
        SETextHzAlignment.TextHzAlignCenter

    <Category("ClsTab")>
    <DisplayName("ColAlign2")>
    <Description("Col alignment Tolerances")> Public Property HAlignAbmass As SETextHzAlignment = _
        SETextHzAlignment.TextHzAlignCenter

    <Category("ClsTab")>
    <DisplayName("ColAlign3")>
    <Description("Col alignment upper limit")> Public Property HAlignHoechstmass As SETextHzAlignment = _
        SETextHzAlignment.TextHzAlignCenter

    <Category("ClsTab")>
    <DisplayName("ColAlign4")>
    <Description("Col alignment lower limit")> Public Property HAlignMindestmass As SETextHzAlignment = _
        SETextHzAlignment.TextHzAlignCenter

    <Category("ClsTab")>
    <DisplayName("ColAlign5")>
    <Description("Col alignment limits")> Public Property HAlignGrenzmass As SETextHzAlignment = _
        SETextHzAlignment.TextHzAlignCenter

    ''' <summary>
    ''' Not worked out from TabellenForm here; it stays 0 until set or loaded.
    ''' </summary>
    <Browsable(False)> _
    Public Property ColumnCount As Integer

    <Browsable(False)> _
    Public Property ColumnHeaderAtTopWPF As Boolean
    ''' <summary>
    ''' Kept alongside ColumnHeaderAtTopWPF, while the grid uses a single Boolean,
    ''' ColumnHeaderAtTop. Nothing here keeps the two WPF flags consistent.
    ''' </summary>
    <Browsable(False)> _
    Public Property ColumnHeaderAtBottomWPF As Boolean
    <Browsable(False)> _
    Public Property TabellenFormWPF As TableForm

    <Browsable(False)> _
    Public Property BreiteMassWPF As Double
    <Browsable(False)> _
    Public Property BreiteAbmassWPF As Double
    <Browsable(False)> _
    Public Property BreiteHoechstmassWPF As Double
    <Browsable(False)> _
    Public Property BreiteMindestmassWPF As Double
    <Browsable(False)> _
    Public Property BreiteGrenzmassWPF As Double

    <Browsable(False)> _
    Public Property HAlignMassWPF() As SETextHzAlignment
    <Browsable(False)> _
    Public Property HAlignAbmassWPF() As SETextHzAlignment
    <Browsable(False)> _
    Public Property HAlignHoechstmassWPF() As SETextHzAlignment
    <Browsable(False)> _
    Public Property HAlignMindestmassWPF As SETextHzAlignment
    <Browsable(False)> _
    Public Property HAlignGrenzmassWPF As SETextHzAlignment
    ''' <summary>
    ''' Defaults to TolerancesAndClasses (1). FilterWPF has no initializer and starts at 0.
    ''' </summary>
    <Category("ClsTab")>
    <DisplayName("Filter")>
    <Description("Filter Dimensions")> Public Property Filter As DimFilterConstants = _
        DimFilterConstants.TolerancesAndClasses

    <Category("ClsTab")>
    <DisplayName("UseDimDiplayValue")>
    <Description("value like displayed on sheet")> Public Property UseSEValueDisplay As Boolean = True

    ''' <summary>
    ''' Dimensions round to 2 decimals by default, and tolerances and limits to 3.
    ''' </summary>
    <Category("ClsTab")>
    <DisplayName("RoundValue")>
    <Description("Round value to n decimals")> Public Property RundenMass As Integer = 2

    <Category("ClsTab")>
    <DisplayName("RoundTolerance")>
    <Description("Round tolerances to n decimals")> Public Property RundenToleranz As Integer = 3

    <Category("ClsTab")>
    <DisplayName("RoundLimit")>
    <Description("Round limits to n decimals")> Public Property RundenGrenze As Integer = 3

    ''' <summary>
    ''' Shown in the grid as SecondLanguage, with an empty default. Its twin is SecondLanguageWPF,
    ''' which starts as Nothing.
    ''' </summary>
    <Category("ClsTab")>
    <DisplayName("SecondLanguage")>
    <Description("Second language row")> Public Property LineWidthSecondLanguage As String = ""

    <Browsable(False)> _
    Public Property FilterWPF As DimFilterConstants

    <Browsable(False)> _
    Public Property UseSEValueDisplayWPF As Boolean
    <Browsable(False)> _
    Public Property RundenMassWPF As Integer
    <Browsable(False)> _
    Public Property RundenToleranzWPF As Integer
    <Browsable(False)> _
    Public Property RundenGrenzeWPF As Integer
    <Browsable(False)> _
    Public Property SecondLanguageWPF As String

    <Category("ClsTab")>
    <DisplayName("Height")>
    <Description("Cell height")> Public Property LineHeight As Double = 0.00573

    <Category("ClsTab")>
    <DisplayName("LineWidth")>
    <Description("Line width (m)")> Public Property LineWidth As Double = 0.00025

    ''' <summary>
    ''' The colour is kept as a name string, "BLACK" by default, not as a colour value.
    ''' </summary>
    <Category("ClsTab")>
    <DisplayName("LineColor")>
    <Description("line color")> Public Property LineColor As String = "BLACK"

    <Category("ClsTab")>
    <DisplayName("SortDirection")>
    <Description("sort direction")> Public Property SortAscending As Boolean = True


    ''' <summary>
    ''' Like the other twins, these start at 0.0 and False, not at LineHeight, LineWidth and
    ''' SortAscending.
    ''' </summary>
    <Browsable(False)> _
    Public Property LineHeightWPF As Double
    <Browsable(False)> _
    <DisplayName("LineWidthWPF")> Public Property LineWidthWPF As Double
    <Browsable(False)> _
    <DisplayName("SortAscendingWPF")> Public Property SortAscendingWPF As Boolean

#Region "                    -=-=-=-=-=-=-Tab Text=-=-=-=-=-=-=-"

    ''' <summary>
    ''' Defaults to the font name "Solid Edge ISO" with a size of 0.0035, and the colour uses the
    ''' same "BLACK" string form as LineColor.
    ''' </summary>
    <Category("ClsTab")>
    <DisplayName("Schriftart")>
    <Description("font type")> Public Property Schriftart As String = "Solid Edge ISO"

    <Category("ClsTab")>
    <DisplayName("Schriftgrad")>
    <Description("font size")> Public Property Schriftgrad As Double = 0.0035

    <DisplayName("Schriftfarbe")>
    <Description("line color")> <Category("ClsTab")> Public Property Schriftfarbe As String = "BLACK"

    ''' <summary>
    ''' Font twins without initializers, so they start as Nothing, 0.0 and Nothing.
    ''' </summary>
    <Browsable(False)> _
    Public Property SchriftartWPF As String
    <Browsable(False)> _
    Public Property SchriftgradWPF As Double
    <Browsable(False)> _
    Public Property SchriftfarbeWPF As String

#End Region

End Class

#End Region
