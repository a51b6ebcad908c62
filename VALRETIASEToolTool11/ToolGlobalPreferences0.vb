''' <summary>
''' Holds the preferences for a surface-symbol collection and is the root object of an XML document
''' whose root element is named SymbColectionProperties0. The constructor fills every setting with a
''' default. Every property is a public read/write auto-property, so XmlSerializer can read and
''' write each one. The DisplayName, Category and Description attributes are the metadata a property
''' grid reads to label and group each setting. No member here does any logic, so callers decide how
''' lists, gaps and positions are applied.
''' </summary>
<System.Xml.Serialization.XmlRoot("SymbColectionProperties0")> _
Public Class ToolGlobalPreferences0

    ''' <summary>
    ''' XmlSerializer needs this public parameterless constructor and runs it before reading
    ''' elements, so any setting missing from a saved file keeps the value assigned here.
    ''' </summary>
    Public Sub New()
        Me.DataSourceForGeneralData = GeneralDataSource.Interactive
        Me.DataSourceStopAtModelError = True
        Me.AllowAssemblyDrawings = True
        ' The description permits entries in the form lang1/lang2, as in the first entry, where
        ' the two language variants are separated by a slash.
        Me.ListProductionMethod = New List(Of String)() From {"geschliffen/ground", "hohnen", "poliert"}
        Me.ListSurfaceRoughness = New List(Of String)() From {"Ra 0,8", "Ra 1,6", "Ra 3,2", "Ra 6,3", "Ra 12,5"}
        ' The third entry is written in regular-expression syntax: ^ and $ anchor the whole text,
        ' [uo] accepts either letter and \s+ accepts any run of whitespace, so as a pattern it
        ' matches both "manufacturing allowance" and "manufactoring allowance".
        Me.ListSurfaceRoughnessExcludes = New List(Of String)() From {"Bearbeitungszugabe", "WN238", "^manufact[uo]ring\s+allowance$"}
        Me.ListProductionMethodExcludes = New List(Of String)() From {"Lackiert"}
        Me.ListPlaceholderDefinitions = New List(Of String)() From {"Rz10", "(x)Ra6.3"}

        ' Both property names are only meaningful when DataSourceForGeneralData is Model, going by
        ' their descriptions; the Interactive default set above leaves them unused by that
        ' setting.
        Me.PropertyNameForDefaultSymbol = "Surfaces"
        Me.PropertyNameForPlaceholders = "GeneralSymbol"
        Me.GroupName = "Oberflaechensymbole"
        Me.DoCommas = False
        ' Gap1 (0.001) is twice Gap2 (0.0005), and TextSize (0.0025) is 2.5 times Gap1, so the
        ' spacing stays proportional to the text height if all three are scaled together.
        Me.Gap1 = 0.001
        Me.Gap2 = 0.0005
        Me.Font = "Arial"
        Me.TextSize = 0.0025
        ' Every Y default is 0.1, while the X default changes per format: 0.087, 0.0, 0.21, 0.384,
        ' 0.631 and 0.979, growing from the A4 entries up to A0.
        Me.PosX_A4_L = 0.087
        Me.PosY_A4_L = 0.1
        Me.PosX_A4_P = 0.0
        Me.PosY_A4_P = 0.1
        Me.PosX_A3 = 0.21
        Me.PosY_A3 = 0.1
        Me.PosX_A2 = 0.384
        Me.PosY_A2 = 0.1
        Me.PosX_A1 = 0.631
        Me.PosY_A1 = 0.1
        Me.PosX_A0 = 0.979
        Me.PosY_A0 = 0.1
    End Sub

    ''' <summary>
    ''' Typed by the nested enum, so only Interactive or Model can be stored; XmlSerializer writes
    ''' the member name, not its number.
    ''' </summary>
    <System.ComponentModel.DisplayName("DataSourceForGeneralData"), _
    System.ComponentModel.Category("SymbCol"), _
    System.ComponentModel.Description("Source for default and placeholder symbols")> _
    Public Property DataSourceForGeneralData() As GeneralDataSource

    ''' <summary>
    ''' Defaults to True in the constructor; it only matters when data is taken from the model.
    ''' </summary>
    <System.ComponentModel.DisplayName("DataSourceStopAtModelError"), _
    System.ComponentModel.Category("SymbCol"), _
    System.ComponentModel.Description("Stop if no information can be found in 3D Model")> _
    Public Property DataSourceStopAtModelError() As Boolean

    <System.ComponentModel.DisplayName("AllowAssemblyDrawings"), _
    System.ComponentModel.Category("SymbCol"), _
    System.ComponentModel.Description("Allow drawings of assemblies")> _
    Public Property AllowAssemblyDrawings() As Boolean

    <System.ComponentModel.DisplayName("ListProductionMethod"), _
    System.ComponentModel.Category("SymbCol"), _
    System.ComponentModel.Description("List of Production method, can be dual language (lang1/lang2)")> _
    Public Property ListProductionMethod() As List(Of String)

    <System.ComponentModel.DisplayName("ListSurfaceRoughness"), _
    System.ComponentModel.Category("SymbCol"), _
    System.ComponentModel.Description("Surface roughness list (Ra, Rz, Nx ...)")> _
    Public Property ListSurfaceRoughness() As List(Of String)

    <System.ComponentModel.DisplayName("ListSurfaceRoughnessExcludes"), _
    System.ComponentModel.Category("SymbCol"), _
    System.ComponentModel.Description("Exclude symbols with this roughness (list)")> _
    Public Property ListSurfaceRoughnessExcludes() As List(Of String)

    <System.ComponentModel.DisplayName("ListProductionMethodExcludes"), _
    System.ComponentModel.Category("SymbCol"), _
    System.ComponentModel.Description("Exclude symbols with this production method (list)")> _
    Public Property ListProductionMethodExcludes() As List(Of String)

    <System.ComponentModel.DisplayName("ListPlaceholderDefinitions"), _
    System.ComponentModel.Category("SymbCol"), _
    System.ComponentModel.Description("Values for placeholder symbols (list)")> _
    Public Property ListPlaceholderDefinitions() As List(Of String)

    <System.ComponentModel.DisplayName("PropertyNameForDefaultSymbol"), _
    System.ComponentModel.Category("SymbCol"), _
    System.ComponentModel.Description("Name of 3D file property that defines the default symbol (source=model")> _
    Public Property PropertyNameForDefaultSymbol() As String

    <System.ComponentModel.DisplayName("PropertyNameForPlaceholders"), _
    System.ComponentModel.Category("SymbCol"), _
    System.ComponentModel.Description("Name of 3D file property that defines the placeholder symbol (source=model)")> _
    Public Property PropertyNameForPlaceholders() As String

    <System.ComponentModel.DisplayName("GroupName"), _
    System.ComponentModel.Category("SymbCol"), _
    System.ComponentModel.Description("Name of group for symbol collection")> _
    Public Property GroupName() As String

    ''' <summary>
    ''' Defaults to False, so commas are off unless a saved file or user turns them on.
    ''' </summary>
    <System.ComponentModel.DisplayName("Do Commas"), _
    System.ComponentModel.Category("SymbCol"), _
    System.ComponentModel.Description("Show commas")> _
    Public Property DoCommas() As Boolean

    <System.ComponentModel.DisplayName("Gap 1"), _
    System.ComponentModel.Category("SymbCol"), _
    System.ComponentModel.Description("Gap between 1st symbol and parenthesis")> _
    Public Property Gap1() As Double

    <System.ComponentModel.DisplayName("Gap 2"), _
    System.ComponentModel.Category("SymbCol"), _
    System.ComponentModel.Description("Gap between elements inside parentheses")> _
    Public Property Gap2() As Double

    <System.ComponentModel.DisplayName("Font"), _
    System.ComponentModel.Category("SymbCol"), _
    System.ComponentModel.Description("Font to use in symbols")> _
    Public Property Font() As String

    <System.ComponentModel.DisplayName("TextSize"), _
    System.ComponentModel.Category("SymbCol"), _
    System.ComponentModel.Description("Text height in symbols")> _
    Public Property TextSize() As Double

    ''' <summary>
    ''' The position properties carry no Description attribute, so a property grid shows only the
    ''' name and the SymbCol category for them.
    ''' </summary>
    <System.ComponentModel.DisplayName("PosX_A4_L"), _
    System.ComponentModel.Category("SymbCol")> _
    Public Property PosX_A4_L() As Double

    <System.ComponentModel.DisplayName("PosY_A4_L"), _
    System.ComponentModel.Category("SymbCol")> _
    Public Property PosY_A4_L() As Double

    <System.ComponentModel.DisplayName("PosX_A4_P"), _
    System.ComponentModel.Category("SymbCol")> _
    Public Property PosX_A4_P() As Double

    <System.ComponentModel.DisplayName("PosY_A4_P"), _
    System.ComponentModel.Category("SymbCol")> _
    Public Property PosY_A4_P() As Double

    <System.ComponentModel.DisplayName("PosX_A3"), _
    System.ComponentModel.Category("SymbCol")> _
    Public Property PosX_A3() As Double

    <System.ComponentModel.DisplayName("PosY_A3"), _
    System.ComponentModel.Category("SymbCol")> _
    Public Property PosY_A3() As Double

    <System.ComponentModel.DisplayName("PosX_A2"), _
    System.ComponentModel.Category("SymbCol")> _
    Public Property PosX_A2() As Double

    <System.ComponentModel.DisplayName("PosY_A2"), _
    System.ComponentModel.Category("SymbCol")> _
    Public Property PosY_A2() As Double

    <System.ComponentModel.DisplayName("PosX_A1"), _
    System.ComponentModel.Category("SymbCol")> _
    Public Property PosX_A1() As Double

    <System.ComponentModel.DisplayName("PosY_A1"), _
    System.ComponentModel.Category("SymbCol")> _
    Public Property PosY_A1() As Double

    <System.ComponentModel.DisplayName("PosX_A0"), _
    System.ComponentModel.Category("SymbCol")> _
    Public Property PosX_A0() As Double

    <System.ComponentModel.DisplayName("PosY_A0"), _
    System.ComponentModel.Category("SymbCol")> _
    Public Property PosY_A0() As Double

    ''' <summary>
    ''' Nested in the class, so outside code refers to it as
    ''' ToolGlobalPreferences0.GeneralDataSource. Interactive is the first member and therefore has
    ''' value 0, the value an uninitialised field of this type would hold.
    ''' </summary>
    Public Enum GeneralDataSource
        Interactive
        Model
    End Enum

End Class
