' Holds the user-editable settings for placing symbol groups on drawing sheets, laid out for a
' property grid and persisted as XML. The constructor fills nearly every setting with a usable
' default, including start points for six paper sizes, so a fresh instance, or a file that lacks
' some elements, still has values. Two consumers read the attributes: the ComponentModel ones
' shape the grid, while XmlSerializer writes public read/write properties under their property
' names inside the root element named by XmlRoot. UpgradeFromPreviousVersion copies an older
' settings object into a default-initialised instance and then stamps FilePrefsVersion as 1.
Option Strict On

Imports System.Xml.Serialization
Imports System.ComponentModel

''' <summary>
''' Changing this root name makes XmlSerializer reject files written under the old name, because
''' deserialisation checks the root element. DefaultProperty makes the grid select
''' DataSourceForGeneralData first.
''' </summary>
<XmlRoot("SymbColectionProperties1")> _
<DisplayName("Preferences")>
<Category("VALRETIAToolGlobalPreferences")>
<DefaultProperty("DataSourceForGeneralData")>
Public Class ToolGlobalPreferences
    ''' <summary>
    ''' The property has no setter, so XmlSerializer neither writes nor reads this field, and it
    ''' stays 1 in every instance.
    ''' </summary>
    Private _ToolPrefsVersion As Integer = 1
    ''' <summary>
    ''' The constructor leaves this at 0. With DefaultValue(0) on the property, XmlSerializer omits
    ''' it while it is 0, so it reaches a file only once something sets it, as
    ''' UpgradeFromPreviousVersion does.
    ''' </summary>
    Private _FilePrefsVersion As Integer = 0
    ''' <summary>
    ''' XML stores this as the enum member name, so renaming Interactive or Model makes saved values
    ''' unreadable.
    ''' </summary>
    Private _DataSourceForGeneralData As GeneralDataSource
    Private _DataSourceStopAtModelError As Boolean
    Private _AllowAssemblyDrawings As Boolean
    Private _PropertyNameForDefaultSymbol As String
    Private _PropertyNameForPlaceholders As String
    ''' <summary>
    ''' Each setter replaces the whole list rather than merging into it. In the grid,
    ''' StringCollectionEditor edits each list as one string per line.
    ''' </summary>
    Private _ListProductionMethod As List(Of String)
    Private _ListSurfaceRoughness As List(Of String)
    Private _ListPlaceholderDefinitions As List(Of String)
    Private _ListSurfaceRoughnessExcludes As List(Of String)
    Private _ListProductionMethodExcludes As List(Of String)
    Private _GroupName As String
    ''' <summary>
    ''' The grid labels this "Do Commas", but the XML element keeps the property name DoCommas.
    ''' </summary>
    Private _DoCommas As Boolean
    ''' <summary>
    ''' Gap1, Gap2 and TextSize are in metres, so the defaults 0.001, 0.0005 and 0.0025 mean 1 mm,
    ''' 0.5 mm and 2.5 mm.
    ''' </summary>
    Private _Gap1 As Double
    Private _Gap2 As Double
    Private _Font As String
    Private _TextSize As Double
    ''' <summary>
    ''' Keeps one start point per paper size. The defaults cover six sizes only, so a lookup for any
    ''' other PaperSize member finds no entry.
    ''' </summary>
    Private _StartPos As List(Of PaperSizeStartPoint)


    ''' <summary>
    ''' Version of these preferences = 1, do NOT change
    ''' </summary>
    <DefaultValue(0)>
    <DisplayName("FilePrefsVersion")>
    <Description("Version of these preferences = 1, do NOT change")>
    <Category("Class")>
    Public Property FilePrefsVersion() As Integer
        Get
            Return _FilePrefsVersion
        End Get
        Set(ByVal value As Integer)
            _FilePrefsVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the grid, and because it has no setter, XmlSerializer skips it too.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property ToolPrefsVersion() As Integer
        Get
            Return _ToolPrefsVersion
        End Get
    End Property

    ''' <summary>
    ''' Source for default and placeholder symbols
    ''' </summary>
    <Category("Main")>
    <DisplayName("DataSourceForGeneralData")>
    <Description("Source for default and placeholder symbols")>
    <DefaultValue(0)>
    Public Property DataSourceForGeneralData() As GeneralDataSource
        Get
            Return _DataSourceForGeneralData
        End Get
        Set(ByVal value As GeneralDataSource)
            _DataSourceForGeneralData = value
        End Set
    End Property

    ''' <summary>
    ''' Stop if no information can be found in 3D Model
    ''' </summary>
    <DisplayName("DataSourceStopAtModelError")>
    <Description("Stop if no information can be found in 3D Model")>
    <Category("Main")>
    Public Property DataSourceStopAtModelError() As Boolean
        Get
            Return _DataSourceStopAtModelError
        End Get
        Set(ByVal value As Boolean)
            _DataSourceStopAtModelError = value
        End Set
    End Property

    ''' <summary>
    ''' Allow assembly drawings
    ''' </summary>
    <Category("Main")>
    <DisplayName("AllowAssemblyDrawings")>
    <Description("Allow drawings of assemblies")>
    Public Property AllowAssemblyDrawings() As Boolean
        Get
            Return _AllowAssemblyDrawings
        End Get
        Set(ByVal value As Boolean)
            _AllowAssemblyDrawings = value
        End Set
    End Property

    ''' <summary>
    ''' Name of 3D file property that defines the default symbol (source=model)
    ''' </summary>
    <Category("Main")>
    <DisplayName("PropertyNameForDefaultSymbol")>
    <Description("Name of 3D file property that defines the default symbol (source=model")>
    Public Property PropertyNameForDefaultSymbol() As String
        Get
            Return _PropertyNameForDefaultSymbol
        End Get
        Set(ByVal value As String)
            _PropertyNameForDefaultSymbol = value
        End Set
    End Property

    ''' <summary>
    ''' Name of 3D file property that defines the placeholder symbol (source=model)
    ''' </summary>
    <Description("Name of 3D file property that defines the placeholder symbol (source=model)")>
    <Category("Main")>
    <DisplayName("PropertyNameForPlaceholders")>
    Public Property PropertyNameForPlaceholders() As String
        Get
            Return _PropertyNameForPlaceholders
        End Get
        Set(ByVal value As String)
            _PropertyNameForPlaceholders = value
        End Set
    End Property

    ''' <summary>
    ''' List of Production method values, can be dual language (lang1/lang2)
    ''' </summary>
    <Description("List of Production method values, can be dual language (lang1/lang2)")>
    <Category("ValueLists")>
    <DisplayName("ListProductionMethod")>
    <Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a",
             GetType(System.Drawing.Design.UITypeEditor))>
    Public Property ListProductionMethod() As List(Of String)
        Get
            ' Returns the stored list itself, so edits made through the grid change these
            ' preferences directly.
            Return _ListProductionMethod
        End Get
        Set(ByVal value As List(Of String))
            _ListProductionMethod = value
        End Set
    End Property

    ''' <summary>
    ''' List of Surface roughness values (Ra, Rz, Nx ...)
    ''' </summary>
    <Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a",
             GetType(System.Drawing.Design.UITypeEditor))>
    <Description("List of Surface roughness values (Ra, Rz, Nx ...)")>
    <Category("ValueLists")>
    <DisplayName("ListSurfaceRoughness")>
    Public Property ListSurfaceRoughness() As List(Of String)
        Get
            Return _ListSurfaceRoughness
        End Get
        Set(ByVal value As List(Of String))
            _ListSurfaceRoughness = value
        End Set
    End Property

    ''' <summary>
    ''' List of Values for placeholder symbols, use for placeholders x,y,z... (list)
    ''' </summary>
    <Description("List of Values for placeholder symbols, use for placeholders x,y,z... (list)")>
    <Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a",
             GetType(System.Drawing.Design.UITypeEditor))>
    <DisplayName("ListPlaceholderDefinitions")>
    <Category("ValueLists")>
    Public Property ListPlaceholderDefinitions() As List(Of String)
        Get
            Return _ListPlaceholderDefinitions
        End Get
        Set(ByVal value As List(Of String))
            _ListPlaceholderDefinitions = value
        End Set
    End Property

    ''' <summary>
    ''' Exclude list of symbols with this roughness, Regular Expressions can be used
    ''' </summary>
    <Description("Exclude list of symbols with this roughness, Regular Expressions can be used")>
    <Category("Filter")>
    <Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a",
             GetType(System.Drawing.Design.UITypeEditor))>
    <DisplayName("ListSurfaceRoughnessExcludes")>
    Public Property ListSurfaceRoughnessExcludes() As List(Of String)
        Get
            Return _ListSurfaceRoughnessExcludes
        End Get
        Set(ByVal value As List(Of String))
            _ListSurfaceRoughnessExcludes = value
        End Set
    End Property

    ''' <summary>
    ''' Exclude symbols with this production method, Regular Expressions can be used
    ''' </summary>
    <Category("Filter")>
    <DisplayName("ListProductionMethodExcludes")>
    <Description("Exclude symbols with this production method, Regular Expressions can be used")>
    <Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a",
             GetType(System.Drawing.Design.UITypeEditor))>
    Public Property ListProductionMethodExcludes() As List(Of String)
        Get
            Return _ListProductionMethodExcludes
        End Get
        Set(ByVal value As List(Of String))
            _ListProductionMethodExcludes = value
        End Set
    End Property

    ''' <summary>
    ''' Name of group for symbol collection
    ''' </summary>
    <Description("Name of group for symbol collection")>
    <Category("Format")>
    <DisplayName("GroupName")>
    Public Property GroupName() As String
        Get
            Return _GroupName
        End Get
        Set(ByVal value As String)
            _GroupName = value
        End Set
    End Property

    ''' <summary>
    ''' Show commas
    ''' </summary>
    <Category("Format")>
    <Description("Show commas")>
    <DisplayName("Do Commas")>
    Public Property DoCommas() As Boolean
        Get
            Return _DoCommas
        End Get
        Set(ByVal value As Boolean)
            _DoCommas = value
        End Set
    End Property


    ''' <summary>
    ''' Gap between 1st symbol and parenthesis (m)
    ''' </summary>
    <DisplayName("Gap 1")>
    <Category("Format")>
    <Description("Gap between 1st symbol and parenthesis (m)")>
    Public Property Gap1() As Double
        Get
            Return _Gap1
        End Get
        Set(ByVal value As Double)
            _Gap1 = value
        End Set
    End Property

    ''' <summary>
    ''' Gap between elements inside parentheses (m)
    ''' </summary>
    <Category("Format")>
    <DisplayName("Gap 2")>
    <Description("Gap between elements inside parentheses (m)")>
    Public Property Gap2() As Double
        Get
            Return _Gap2
        End Get
        Set(ByVal value As Double)
            _Gap2 = value
        End Set
    End Property

    ''' <summary>
    ''' Font to use in symbols
    ''' </summary>
    <Description("Font to use in symbols")>
    <Category("Format")>
    <DisplayName("Font")>
    Public Property Font() As String
        Get
            Return _Font
        End Get
        Set(ByVal value As String)
            _Font = value
        End Set
    End Property

    ''' <summary>
    ''' Text height in symbols (m)
    ''' </summary>
    <Description("Text height in symbols (m)")>
    <DisplayName("TextSize")>
    <Category("Format")>
    Public Property TextSize() As Double
        Get
            Return _TextSize
        End Get
        Set(ByVal value As Double)
            _TextSize = value
        End Set
    End Property

    ''' <summary>
    ''' List of start position per paper size of the sheet (Unit is m)
    ''' </summary>
    <DisplayName("Positions")>
    <Description("List of start position per paper size of the sheet (Unit is m)")>
    <Category("Position")>
    Public Property StartPos As List(Of PaperSizeStartPoint)
        Get
            ' The grid shows this as Positions, but XmlSerializer writes it as StartPos. Renaming
            ' the property breaks stored files, while changing the DisplayName does not.
            Return _StartPos
        End Get
        Set(ByVal value As List(Of PaperSizeStartPoint))
            _StartPos = value
        End Set
    End Property


    ''' <summary>
    ''' The members take implicit numbers, Interactive 0 and Model 1. UpgradeFromPreviousVersion
    ''' converts the older value by number, so reordering the members changes how upgraded files
    ''' map.
    ''' </summary>
    Public Enum GeneralDataSource
        Interactive
        Model
    End Enum

#Region "PaperSize"
    ''' <summary>
    ''' One row per paper size: the sheet size plus an X/Y start point in metres. Its implicit
    ''' parameterless constructor is what lets XmlSerializer and the With initialisers in New create
    ''' rows.
    ''' </summary>
    Public Class PaperSizeStartPoint
        Private _SizeName As PaperSize
        Private _StartX As Double
        Private _StartY As Double

        Public Property SizeName As PaperSize
            Get
                Return _SizeName
            End Get
            Set(ByVal value As PaperSize)
                _SizeName = value
            End Set
        End Property

        ''' <summary>
        ''' StartX and StartY are plain doubles with no range check, so a negative or oversized
        ''' value is stored unchanged.
        ''' </summary>
        Public Property StartX As Double
            Get
                Return _StartX
            End Get
            Set(ByVal value As Double)
                _StartX = value
            End Set
        End Property

        Public Property StartY As Double
            Get
                Return _StartY
            End Get
            Set(ByVal value As Double)
                _StartY = value
            End Set
        End Property

        ''' <summary>
        ''' SizeName is looked up in SolidEdgeConstants_VALRETIA.PaperSizeConstants by number, so
        ''' the label depends on PaperSize keeping the same numbers as that enum. The numbers use
        ''' the current culture, so x=0.087 shows as x=0,087 under a German culture.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("{0}: x={1}, y={2}", _
                                 System.Enum.GetName(GetType(SolidEdgeConstants_VALRETIA.PaperSizeConstants), SizeName), _
                                 StartX, StartY)
        End Function

    End Class

    ''' <summary>
    ''' The numbers are explicit and must stay as they are. ToString resolves them against
    ''' SolidEdgeConstants_VALRETIA.PaperSizeConstants, so a changed number gives a different or
    ''' missing name.
    ''' </summary>
    Public Enum PaperSize
        ''' <summary>
        ''' XmlSerializer stores these by member name, so a rename breaks saved StartPos entries
        ''' even if the number stays the same.
        ''' </summary>
        IsoA5Wide = 27
        IsoA4Wide = 29
        IsoA3Wide = 31
        IsoA2Wide = 33
        IsoA1Wide = 35
        IsoA0Wide = 37

        IsoA5Tall = 26
        IsoA4Tall = 28
        IsoA3Tall = 30
        IsoA2Tall = 32
        IsoA1Tall = 34
        IsoA0Tall = 36

        IsoB4Wide = 41
        IsoB5Wide = 39
        IsoC5Wide = 43
        IsoDLWide = 45
        IsoQuatroWide = 47
        IsoB4Tall = 40
        IsoB5Tall = 38
        IsoC5Tall = 42
        IsoDLTall = 44
        IsoQuatroTall = 46
    End Enum
#End Region

    ''Set defaults here, saves a lot of time in the dialog
    Public Sub New()
        ' XmlSerializer runs this constructor before it applies file values, so any element
        ' missing from a file keeps the value set here.
        DataSourceForGeneralData = GeneralDataSource.Interactive
        DataSourceStopAtModelError = True
        AllowAssemblyDrawings = True
        PropertyNameForDefaultSymbol = "Surfaces"
        PropertyNameForPlaceholders = "GeneralSymbol"
        ' The entry "geschliffen/ground" shows the two-language form, with a slash between the two
        ' wordings.
        ListProductionMethod = New List(Of String)(New String() {"geschliffen/ground", "hohnen", "poliert"})
        ' The roughness strings are kept verbatim, with comma decimals such as Ra 0,8, while the
        ' placeholder defaults below use a dot, as in (x)Ra6.3.
        ListSurfaceRoughness = New List(Of String)(New String() {"Ra 0,8", "Ra 1,6", "Ra 3,2", "Ra 6,3", "Ra 12,5"})
        ListPlaceholderDefinitions = New List(Of String)(New String() {"Rz10", "(x)Ra6.3"})
        ' Plain words sit beside an anchored pattern. ^manufact[uo]ring\s+allowance$ matches
        ' "manufacturing allowance" or "manufactoring  allowance" with any run of whitespace
        ' between the words, but not when other text surrounds the phrase.
        ListSurfaceRoughnessExcludes = New List(Of String)(New String() {"Bearbeitungszugabe", "WN238", "^manufact[uo]ring\s+allowance$"})
        ListProductionMethodExcludes = New List(Of String)(New String() {"Lackiert"})
        GroupName = "Oberflaechensymbole"
        DoCommas = False
        Gap1 = 0.001
        Gap2 = 0.0005
        Font = "Arial"
        TextSize = 0.0025

        ' Only the A0 to A4 wide sizes and A4 tall get entries, each with StartY 0.1 m, and
        ' IsoA4Tall starts at x 0. UpgradeFromPreviousVersion relies on these six entries
        ' existing.
        StartPos = New List(Of PaperSizeStartPoint)
        StartPos.Add(New PaperSizeStartPoint() With {.SizeName = PaperSize.IsoA0Wide, .StartX = 0.979, .StartY = 0.1})
        StartPos.Add(New PaperSizeStartPoint() With {.SizeName = PaperSize.IsoA1Wide, .StartX = 0.631, .StartY = 0.1})
        StartPos.Add(New PaperSizeStartPoint() With {.SizeName = PaperSize.IsoA2Wide, .StartX = 0.384, .StartY = 0.1})
        StartPos.Add(New PaperSizeStartPoint() With {.SizeName = PaperSize.IsoA3Wide, .StartX = 0.21, .StartY = 0.1})
        StartPos.Add(New PaperSizeStartPoint() With {.SizeName = PaperSize.IsoA4Wide, .StartX = 0.087, .StartY = 0.1})
        StartPos.Add(New PaperSizeStartPoint() With {.SizeName = PaperSize.IsoA4Tall, .StartX = 0, .StartY = 0.1})
    End Sub

    ''' <summary>
    ''' Call this on an instance built by New, because the StartPos entries it overwrites come from
    ''' the constructor. The old object's settings replace every other default.
    ''' </summary>
    Friend Sub UpgradeFromPreviousVersion(oldCon As ToolGlobalPreferences0)

        With oldCon
            ' CType converts by underlying number, so an older value of 0 becomes Interactive and
            ' 1 becomes Model.
            Me.DataSourceForGeneralData = CType(.DataSourceForGeneralData, ToolGlobalPreferences.GeneralDataSource)
            Me.DataSourceStopAtModelError = .DataSourceStopAtModelError
            Me.AllowAssemblyDrawings = .AllowAssemblyDrawings
            ' The list properties are assigned as oldCon returns them, not rebuilt or merged with
            ' the constructor defaults.
            Me.ListProductionMethod = .ListProductionMethod
            Me.ListSurfaceRoughness = .ListSurfaceRoughness
            Me.ListSurfaceRoughnessExcludes = .ListSurfaceRoughnessExcludes
            Me.ListProductionMethodExcludes = .ListProductionMethodExcludes
            Me.ListPlaceholderDefinitions = .ListPlaceholderDefinitions
            Me.PropertyNameForDefaultSymbol = .PropertyNameForDefaultSymbol
            Me.PropertyNameForPlaceholders = .PropertyNameForPlaceholders
            Me.GroupName = .GroupName
            Me.DoCommas = .DoCommas
            Me.Gap1 = .Gap1
            Me.Gap2 = .Gap2
            Me.Font = .Font
            Me.TextSize = .TextSize

            ' Each older per-size coordinate pair goes into the matching default entry. If
            ' LookupByPaperSize returns Nothing for a size, that pair is dropped rather than added
            ' as a new row. For example, PosX_A4_L and PosY_A4_L overwrite the IsoA4Wide defaults
            ' of 0.087 and 0.1.
            Dim val As PaperSizeStartPoint = Me.StartPos.LookupByPaperSize(PaperSize.IsoA4Wide)
            If val IsNot Nothing Then
                val.StartX = oldCon.PosX_A4_L
                val.StartY = oldCon.PosY_A4_L
            End If
            ' PosX_A4_P and PosY_A4_P go to the IsoA4Tall row. The A3 to A0 values below each fill
            ' the wide row of the same size only.
            val = Me.StartPos.LookupByPaperSize(PaperSize.IsoA4Tall)
            If val IsNot Nothing Then
                val.StartX = oldCon.PosX_A4_P
                val.StartY = oldCon.PosY_A4_P
            End If
            val = Me.StartPos.LookupByPaperSize(PaperSize.IsoA3Wide)
            If val IsNot Nothing Then
                val.StartX = oldCon.PosX_A3
                val.StartY = oldCon.PosY_A3
            End If
            val = Me.StartPos.LookupByPaperSize(PaperSize.IsoA2Wide)
            If val IsNot Nothing Then
                val.StartX = oldCon.PosX_A2
                val.StartY = oldCon.PosY_A2
            End If
            val = Me.StartPos.LookupByPaperSize(PaperSize.IsoA1Wide)
            If val IsNot Nothing Then
                val.StartX = oldCon.PosX_A1
                val.StartY = oldCon.PosY_A1
            End If
            val = Me.StartPos.LookupByPaperSize(PaperSize.IsoA0Wide)
            If val IsNot Nothing Then
                val.StartX = oldCon.PosX_A0
                val.StartY = oldCon.PosY_A0
            End If
            ' This is set after everything else is copied. Being non-zero, it now differs from
            ' DefaultValue(0), so XmlSerializer writes it the next time the preferences are saved.
            Me.FilePrefsVersion = 1

        End With
    End Sub


End Class
