Imports Xunit
Imports VALRETIA
Imports LanreBex
Imports SolidEdgeConstants_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports DialogResult = System.Windows.Forms.DialogResult
Imports Form = System.Windows.Forms.Form
Imports Position = LanreBex.TolTablePreferences.TablePosition

Public Class ToleranceTableTests

    ''' <summary>
    ''' A new instance per test means a new draft and a new settings path. With no file, ToolOptions
    ''' starts from New TolTablePreferences, and Prefs is that same object.
    ''' </summary>
    Private ReadOnly Draft As DraftDocument = NewDraft()
    Private ReadOnly Sheet As Sheet = Draft.ActiveSheet
    Private ReadOnly Command As New CommandHandler(Draft.Application)
    Private ReadOnly Prefs As TolTablePreferences

    ''' <summary>
    ''' These are the expected data rows in ascending order. Rows turns line feeds inside a box into
    ''' spaces. The doubled space in the third row is where the tolerance class would stand.
    ''' </summary>
    Private Shared ReadOnly SampleRows As String() = {"25.00 g6 | -0.007 -0.020", "25.00 H7 | +0.021 0",
                                                      "30.00  | +0.100 -0.050", "40.00 H7 | +0.025 0"}

    Public Sub New()
        VALRETIATool.ToolOptions = New ToolOptions(Of TolTablePreferences)(TempSettingsFile())
        Prefs = VALRETIATool.ToolOptions.GlobalConfig
    End Sub

    ''' <summary>
    ''' Only boxes on the "Passmaß" layer count as table cells. OnSheet lets a test look at the
    ''' background instead.
    ''' </summary>
    Private Function TableBoxes(Optional OnSheet As Sheet = Nothing) As IEnumerable(Of TextBox)
        Return Boxes(If(OnSheet, Sheet).TextBoxes).Where(Function(b) b.Layer = "Passmaß")
    End Function

    Private Function Table() As String()
        Return Rows(TableBoxes())
    End Function

    <Fact>
    Public Sub DrawsTheToleratedDimensionsDockedInTheBorderAndKeepsTheSettings()
        Command.DrawTable()
        ' The default places the table top-left at the border: 20 mm from the left and 10 mm below
        ' the 297 mm top. It is 48 mm wide and 28.65 mm high. The settings are kept on the sheet,
        ' not its background.
        Assert.Equal({"Maß | Abmaße"}.Concat(SampleRows), Table())
        Assert.Equal({20, 258.35, 68, 287}, Extent(TableBoxes()))
        Assert.True(TolTablePreferences.HasPasTabAttributes(Sheet))
        Assert.False(TolTablePreferences.HasPasTabAttributes(Sheet.Background))
    End Sub

    <Fact>
    Public Sub MultiLanguageGroupsAHeaderForEachExistingLanguageLayer()
        ' Header boxes go onto the DE and EN layers, none onto FR, and the rows onto Default.
        ' Everything lies in the "ToleranceTable" group, and the sheet's own TextBoxes are
        ' expected to stay empty.
        Prefs.DoMultiLanguage = True
        Command.DrawTable()
        Dim Group As Group = FindGroup(Sheet, "ToleranceTable")
        Dim OnLayer = Function(Layer As String) Rows(Boxes(Group.TextBoxes).Where(Function(b) b.Layer = Layer))
        Assert.Equal({"Maß | Abmaße"}, OnLayer("DE"))
        Assert.Equal({"Dimension | Tolerances"}, OnLayer("EN"))
        Assert.Empty(OnLayer("FR"))
        Assert.Equal(SampleRows, OnLayer("Default"))
        Assert.Equal(0, Sheet.TextBoxes.Count)
    End Sub

    <Theory>
    <InlineData(Position.TopLeft, True)>
    <InlineData(Position.TopRight, True)>
    <InlineData(Position.BottomLeft, True)>
    <InlineData(Position.BottomRight, True)>
    <InlineData(Position.TopLeft, False)>
    <InlineData(Position.BottomRight, False)>
    Public Sub RowsRiseDownwardsWhenAscendingInEveryCorner(Corner As Position, Ascending As Boolean)
        Prefs.SelectPos = Corner
        Prefs.SortAscending = Ascending
        Command.DrawTable()
        ' In every corner, ascending order puts the smallest value right under the header.
        ' Descending reverses the data rows only.
        Assert.Equal({"Maß | Abmaße"}.Concat(If(Ascending, SampleRows, SampleRows.Reverse())), Table())
    End Sub

    <Theory>
    <InlineData(TolTablePreferences.TableForm.Tolerances, "Maß | Abmaße")>
    <InlineData(TolTablePreferences.TableForm.Limits, "Maß | Grenzmaße")>
    <InlineData(TolTablePreferences.TableForm.TolerancesLimits, "Maß | Abmaße | Grenzmaße")>
    <InlineData(TolTablePreferences.TableForm.ToleranceUpperLower, "Maß | Abmaße | Höchstmaß | Mindestmaß")>
    <InlineData(TolTablePreferences.TableForm.UpperLower, "Maß | Höchstmaß | Mindestmaß")>
    Public Sub TableFormChoosesTheColumns(Form As TolTablePreferences.TableForm, Header As String)
        Prefs.TabellenForm = Form
        Command.DrawTable()
        Assert.Equal(Header, Table()(0))
    End Sub

    <Theory>
    <InlineData(TolTablePreferences.DimFilterConstants.TolerancesAndClasses, "25.00 g6|25.00 H7|30.00|40.00 H7")>
    <InlineData(TolTablePreferences.DimFilterConstants.OnlyClasses, "25.00 g6|25.00 H7|40.00 H7")>
    <InlineData(TolTablePreferences.DimFilterConstants.OnlyTolerances, "30.00")>
    Public Sub FilterChoosesTheDimensions(Filter As TolTablePreferences.DimFilterConstants, Dimensions As String)
        Prefs.Filter = Filter
        Command.DrawTable()
        ' The first cell of each data row, trimmed, is the dimension. "30.00" has no class, so
        ' OnlyClasses leaves it out and OnlyTolerances keeps only it.
        Assert.Equal(Dimensions.Split("|"c), Table().Skip(1).Select(Function(r) r.Split("|"c)(0).Trim()))
    End Sub

    <Fact>
    Public Sub DecimalsApplyToValuesTolerancesAndLimits()
        Prefs.RundenMass = 1
        Prefs.RundenToleranz = 2
        Prefs.RundenGrenze = 2
        Prefs.TabellenForm = TolTablePreferences.TableForm.ToleranceUpperLower
        Command.DrawTable()
        ' For example, 25 g6 with -0.007 and -0.020 becomes -0.01 and -0.02 at two places. Its
        ' limits 24.993 and 24.98 show as 24.99 and 24.98, and the value itself shows one place as
        ' 25.0.
        Assert.Equal({"25.0 g6 | -0.01 -0.02 | 24.99 | 24.98", "25.0 H7 | +0.02 0 | 25.02 | 25.00",
                      "30.0  | +0.10 -0.05 | 30.10 | 29.95", "40.0 H7 | +0.03 0 | 40.03 | 40.00"}, Table().Skip(1))
    End Sub

    <Theory>
    <InlineData(Position.TopLeft, False, 5, 257.62, 53, 286.27)>
    <InlineData(Position.TopRight, False, 367, 257.62, 415, 286.27)>
    <InlineData(Position.BottomLeft, False, 5, 5, 53, 33.65)>
    <InlineData(Position.BottomRight, False, 367, 5, 415, 33.65)>
    <InlineData(Position.BottomRight, True, 362, 10, 410, 38.65)>
    Public Sub PositionFollowsCornerAndDistancesOrTheBorder(Corner As Position, AutoAlign As Boolean,
                                                            Left As Double, Bottom As Double, Right As Double, Top As Double)
        Prefs.SelectPos = Corner
        Prefs.AutoAlign = AutoAlign
        Command.DrawTable()
        ' Width (48 mm) and height (28.65 mm) stay the same. Without AutoAlign the sides and
        ' bottom are 5 mm from the 420 by 297 mm sheet edge (420 - 5 = 415). With AutoAlign,
        ' bottom-right docks 10 mm in.
        Assert.Equal({Left, Bottom, Right, Top}, Extent(TableBoxes()))
    End Sub

    <Fact>
    Public Sub HeaderCanStandBelowTheRows()
        Prefs.ColumnHeaderAtTop = False
        Command.DrawTable()
        Assert.Equal(SampleRows.Concat({"Maß | Abmaße"}), Table())
    End Sub

    <Fact>
    Public Sub SettingsOnTheSheetComeBeforeThoseOnTheBackground()
        ' Background settings apply when the sheet has none. Drawing twice must not copy them onto
        ' the sheet. Once the sheet has its own settings, they win.
        TolTablePreferences.SavePasTabAttributes(Sheet.Background, New TolTablePreferences With {.TabellenForm = TolTablePreferences.TableForm.Limits})
        For Each Time In {1, 2}
            Command.DrawTable()
            Assert.Equal("Maß | Grenzmaße", Table()(0))
            Assert.False(TolTablePreferences.HasPasTabAttributes(Sheet))
        Next

        TolTablePreferences.SavePasTabAttributes(Sheet, New TolTablePreferences With {.TabellenForm = TolTablePreferences.TableForm.UpperLower})
        Command.DrawTable()
        Assert.Equal("Maß | Höchstmaß | Mindestmaß", Table()(0))
    End Sub

    <Fact>
    Public Sub OlderSettingsFormatIsUpgradedAndDeleteClearsTheSettings()
        Dim Attributes As New VALRETIA.SolidEdge.SEAttributes With {.AttributeListName = "PBUSETools"}
        ' Raw XML in the older format uses the root TolTableProperties and LineHeight. Reading it
        ' should give LineHeight as CellHeight and FilePrefsVersion 1.
        Attributes.SetAttributeByName(Sheet, "TolTableAttr",
            "<TolTableProperties><SelectPos>BottomLeft</SelectPos><AutoAlign>false</AutoAlign><LineHeight>0.007</LineHeight></TolTableProperties>")
        Dim Read As TolTablePreferences = TolTablePreferences.ReadPasTabAttributes(Sheet)
        Assert.Equal({Position.BottomLeft, 0.007, 1}, {Read.SelectPos, Read.CellHeight, Read.FilePrefsVersion})

        ' The older format's pair lists are written with their keys and values, and read back (its
        ' WPF filter and form have no member 0, so they are set for the writer).
        Dim Old As New TolTablePreferences0 With {.FilterWPF = TolTablePreferences0.DimFilterConstants.OnlyClasses,
                                                  .TabellenFormWPF = TolTablePreferences0.TableForm.Limits}
        Old.Decimals.Add(New TolTablePreferences0.SerializablePair(Of Integer, String) With {.Key = 2, .Value = "0.01"})
        Dim Writer As New IO.StringWriter
        Call New Xml.Serialization.XmlSerializer(GetType(TolTablePreferences0)).Serialize(Writer, Old)
        Dim Pair = TolTablePreferences0.FromXmlString(Writer.ToString()).Decimals.Single()
        Assert.Equal(2, Pair.Key)
        Assert.Equal("0.01", Pair.Value)

        Command.DrawTable()
        ' The upgraded sheet settings are used: bottom-left without AutoAlign puts the table 5 mm
        ' from the left and bottom edges. DeleteTable then removes the settings.
        Assert.Equal({5, 5}, Extent(TableBoxes()).Take(2))
        Command.DeleteTable()
        Assert.False(TolTablePreferences.HasPasTabAttributes(Sheet))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTablesFromSheetAndBackground()
        Command.DrawTable()
        ' These are extra leftovers: a box in a "Passmass-Tabelle" group, and a background box on
        ' a "Passmass" layer. DeleteTable must clear them along with the drawn table.
        Sheet.Groups.Add("Passmass-Tabelle").AddToGroup(1, {Sheet.TextBoxes.Add(0, 0, 0)})
        Sheet.Background.Layers.Add("Passmass").Activate()
        Sheet.Background.TextBoxes.Add(0, 0, 0)
        Command.DeleteTable()
        Assert.Equal(0, Sheet.TextBoxes.Count + Sheet.Groups.Count + Sheet.Background.TextBoxes.Count)
        Assert.Equal({"Default", "EN"}, Enumerable.Range(1, Sheet.Layers.Count).Select(Function(i) Sheet.Layers.Item(i).Name))
    End Sub

    <Fact>
    Public Sub DraftInfoGivesBackgroundAndSheetSizeInDocumentUnits()
        Assert.Equal("A3-Background" & vbLf & "Sheet size:" & vbLf & "Height: 297 mm" & vbLf & "Width: 420 mm", Command.DraftInfo())
    End Sub

    <Fact>
    Public Sub CommandsWorkInMillimetresAndPutTheUnitBack()
        ' The distance unit is set to inches. InitObjects must switch it to millimetres and
        ' ReleaseObjects must restore inches. In between, ParseLength returns metres, accepts a
        ' decimal comma or a unit, and gives 0 for text it cannot read.
        Dim Distance As SolidEdgeFramework_VALRETIA.UnitOfMeasure = Draft.UnitsOfMeasure.Item(UnitTypeConstants.igUnitDistance)
        Distance.Units = DistanceUnitConstants.igUnitInch
        TolTabelle.InitObjects(Command)
        Assert.Equal(DistanceUnitConstants.igUnitMillimeter, CType(Distance.Units, DistanceUnitConstants))
        Assert.Equal("12.5 mm", TolTabelle.FormatLength(0.0125))
        Assert.Equal(0.0125, TolTabelle.ParseLength("12,5"), 9)
        Assert.Equal(0.0254, TolTabelle.ParseLength("1 in"), 9)
        Assert.Equal(0, TolTabelle.ParseLength("abc"))
        TolTabelle.ReleaseObjects()
        Assert.Equal(DistanceUnitConstants.igUnitInch, CType(Distance.Units, DistanceUnitConstants))
    End Sub

    <Fact>
    Public Sub NoTableOnABackgroundSheet()
        Sheet.Background.Activate()
        Command.DrawTable()
        Assert.Empty(TableBoxes(Sheet.Background))
        Assert.False(TolTablePreferences.HasPasTabAttributes(Sheet.Background))
    End Sub

    <Fact>
    Public Sub ColumnsGrowToTheirHeaderTexts()
        ' BreiteAbmassWPF starts at 50 mm and stays there, since "Abmaße" needs only 8 × 2.1 =
        ' 16.8 mm. Measuring must leave no text boxes behind.
        Dim Properties As New TolTableProperties With {.TablePreferences = Prefs, .BreiteAbmassWPF = 0.05}
        TolTabelle.InitObjects(Command)
        TolTabelle.CorrectColWidthAndHeight(Properties, New List(Of String) From {"Maß", "Abmaße", "Höchstmaß", "Mindestmaß", "Grenzmaße"})
        TolTabelle.ReleaseObjects()
        ' Each text is measured with a space on either side: (length + 2) x 3.5 mm x 0.6.
        Assert.Equal({10.5, 50, 23.1, 25.2, 23.1, 3.5},
                     {Properties.BreiteMassWPF, Properties.BreiteAbmassWPF, Properties.BreiteHoechstmassWPF,
                      Properties.BreiteMindestmassWPF, Properties.BreiteGrenzmassWPF, Properties.LineHeightWPF}.Select(Function(w) Math.Round(w * 1000, 2)))
        Assert.Equal(0, Sheet.TextBoxes.Count)
    End Sub

    <Fact>
    Public Sub OptionsDialogSavesTheGlobalSettings()
        Prefs.SelectPos = Position.BottomRight
        AnswerDialog(Of Form)(Sub(Dialog) Dialog.DialogResult = DialogResult.OK)
        Command.ShowOptions()
        ' A new ToolOptions reads the file from disk, so the assertion checks the saved file
        ' rather than the object in memory.
        Assert.Equal(Position.BottomRight, New ToolOptions(Of TolTablePreferences)(VALRETIATool.ToolOptions.SettingsFile).GlobalConfig.SelectPos)
    End Sub

End Class
