Imports System.IO
Imports System.Xml.Serialization
Imports Xunit
Imports VALRETIA.SETool.Tool11
Imports SolidEdgeConstants_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports DialogResult = System.Windows.Forms.DialogResult
Imports Form = System.Windows.Forms.Form

Public Class SymbolSummaryTests

    ''' <summary>
    ''' Draft is not ReadOnly because ModelLinkChecksGiveTheirMessages points it at bare drafts.
    ''' Sheet and Command keep the sample draft made here. xUnit builds a new instance for every
    ''' test, so each test starts with a fresh draft.
    ''' </summary>
    Private Draft As DraftDocument = NewDraft()
    Private ReadOnly Sheet As Sheet = Draft.ActiveSheet
    Private ReadOnly Command As New CommandHandler(Draft.Application)
    Private ReadOnly Config As ToolGlobalPreferences

    Public Sub New()
        ' Each test gets a new, not yet existing temp file and sets the shared
        ' VALRETIATool.ToolOptions that the commands read. Config is the same object as
        ' GlobalConfig, so a setting changed in a test is what the command sees.
        VALRETIATool.ToolOptions = VALRETIATool.LoadOptions(TempSettingsFile())
        Config = VALRETIATool.ToolOptions.GlobalConfig
    End Sub

    ''' <summary>
    ''' Gives Nothing when no group of that name exists, so a test can tell "nothing drawn" from an
    ''' empty summary. Otherwise it gives the group's texts and symbol strings in order.
    ''' </summary>
    Private Function Summary() As String()
        Dim Group As Group = FindGroup(Sheet, "Oberflaechensymbole")
        Return If(Group Is Nothing, Nothing, GroupTexts(Group))
    End Function

    ''' <summary>A draft with one empty working sheet and no model link, made the active document.</summary>
    Private Function BareDraft() As DraftDocument
        ' The bare draft shares the Application and becomes its ActiveDocument, so Command works
        ' on it. The Sheet field still holds the sample draft's sheet.
        Dim Bare As New DraftDocument(Draft.Application)
        Bare.AddSheet("Empty", SheetSectionTypeConstants.igWorkingSection)
        Draft.Application.ActiveDocument = Bare
        Return Bare
    End Function

    Private Sub AddSymbol(Sheet As Sheet, Roughness As String, ProductionMethod As String)
        ' Each symbol is added at the origin. SamplingLength holds the roughness text, which Shown
        ' puts before the production method.
        Dim Symbol As SurfaceFinishSymbol = Sheet.SurfaceFinishSymbols.AddByTerminator(Sheet.Points2d.Add(0, 0), 0, 0, 0, True)
        Symbol.SamplingLength = Roughness
        Symbol.ProductionMethod = ProductionMethod
    End Sub

    Private Sub AnswerDefaultSymbol(Roughness As String)
        ' The Idle handler must be registered before the command opens its modal dialog. Setting
        ' DialogResult to OK on the shown form closes it and returns to the command.
        AnswerDialog(Of FormDefaultSymbol)(Sub(Dialog)
                                               Dialog.Roughness.Text = Roughness
                                               Dialog.ProductionMethod.Text = "poliert"
                                               Dialog.DialogResult = DialogResult.OK
                                           End Sub)
    End Sub

    Private Function FirstSymbolPosition() As Double()
        Dim Group As Group = FindGroup(Sheet, "Oberflaechensymbole")
        ' Text boxes in the group are skipped, and the first symbol is taken. Coordinates are
        ' rounded to 6 places so that floating-point noise cannot break the equality checks.
        Dim Symbol As GraphicObject = Enumerable.Range(1, Group.Count).Select(Function(i) Group.Item(i)).OfType(Of SurfaceFinishSymbol)().First()
        Return {Math.Round(Symbol.X, 6), Math.Round(Symbol.Y, 6)}
    End Function

    <Fact>
    Public Sub ModelSourceSummarisesTheSheetWithThePartsDefaultAndPlaceholder()
        ' With the model as source, the placeholder after "x =" reads "??". In the interactive
        ' test the same spot reads "Rz10" from the placeholder list.
        Config.DataSourceForGeneralData = ToolGlobalPreferences.GeneralDataSource.Model
        Command.CollectSymbols()
        Assert.Equal({"Ra 3,2", "(", "Ra 1,6", "Rz 25 geschliffen/ground", "x", "=", "Ra6.3", "", "=", "??", ")"}, Summary())
    End Sub

    <Fact>
    Public Sub InteractiveAsksForTheDefaultAndUsesThePlaceholderList()
        AnswerDefaultSymbol("Ra 0,8")
        Command.CollectSymbols()
        Assert.Equal({"Ra 0,8 poliert", "(", "Ra 1,6", "Rz 25 geschliffen/ground", "x", "=", "Ra6.3", "", "=", "Rz10", ")"}, Summary())

        ' The first group is deleted before the second run, so a Nothing summary shows that Cancel
        ' draws nothing rather than leaving the old result. Item(1) relies on the summary being
        ' the sheet's only group.
        AnswerDialog(Of FormDefaultSymbol)(Sub(Dialog) Dialog.DialogResult = DialogResult.Cancel)
        Sheet.Groups.Item(1).Delete()
        Command.CollectSymbols()
        Assert.Null(Summary())
    End Sub

    <Fact>
    Public Sub ModelErrorStopsOrFallsBackToTheDialog()
        Config.DataSourceForGeneralData = ToolGlobalPreferences.GeneralDataSource.Model
        Dim Sheet As Sheet = BareDraft().ActiveSheet
        ' The bare draft has no model link. The message box, answered as any visible Form, ends
        ' the run with no group, because stopping at model errors is the default.
        AnswerDialog(Of Form)(Sub(MessageBox) MessageBox.DialogResult = DialogResult.OK)
        Command.CollectSymbols()
        Assert.Equal(0, Sheet.Groups.Count)

        Config.DataSourceStopAtModelError = False
        ' Handlers are registered in the order the dialogs appear. The Form handler takes the
        ' first visible form, the message box, and is then removed. After that the default-symbol
        ' dialog is answered, and since the bare sheet has no symbols, the default is all the
        ' group holds.
        AnswerDialog(Of Form)(Sub(MessageBox) MessageBox.DialogResult = DialogResult.OK)
        AnswerDefaultSymbol("Ra 12,5")
        Command.CollectSymbols()
        Assert.Equal({"Ra 12,5 poliert"}, GroupTexts(Sheet.Groups.Item(1)))
    End Sub

    <Fact>
    Public Sub AssemblyLinkGoesOnInteractively()
        Config.DataSourceForGeneralData = ToolGlobalPreferences.GeneralDataSource.Model
        ' The sample's only link becomes an assembly link. The command is expected to go on by
        ' asking for the default symbol.
        Draft.ModelLinks.Item(1).ModelType = ModelLinkTypeConstants.igAssemblyModel
        AnswerDefaultSymbol("Ra 6,3")
        Command.CollectSymbols()
        Assert.Equal("Ra 6,3 poliert", Summary()(0))
    End Sub

    <Fact>
    Public Sub RedrawStartsWhereTheGroupWasMovedTo()
        Config.DataSourceForGeneralData = ToolGlobalPreferences.GeneralDataSource.Model
        Command.CollectSymbols()
        Assert.Equal({0.21, 0.1}, FirstSymbolPosition())

        ' Moving the group by 0.05 and 0.02 shifts the next start from (0.21, 0.1) to (0.26,
        ' 0.12). The redraw replaces the old group, so one group remains.
        FindGroup(Sheet, "Oberflaechensymbole").Move(0.05, 0.02)
        Command.CollectSymbols()
        Assert.Equal({0.26, 0.12}, FirstSymbolPosition())
        Assert.Equal(1, Sheet.Groups.Count)
    End Sub

    <Fact>
    Public Sub WithoutAGroupTheStartComesFromThePaperSize()
        Config.DataSourceForGeneralData = ToolGlobalPreferences.GeneralDataSource.Model
        ' With no group yet, the start comes from the StartPos entry for the sheet's paper size: x
        ' 0.087 for IsoA4Wide.
        Sheet.SheetSetup.SheetSizeOption = PaperSizeConstants.IsoA4Wide
        Command.CollectSymbols()
        Assert.Equal({0.087, 0.1}, FirstSymbolPosition())
    End Sub

    <Fact>
    Public Sub PaperSizeLookupFindsTheEntryOrNothing()
        Assert.Equal(0.384, Config.StartPos.LookupByPaperSize(ToolGlobalPreferences.PaperSize.IsoA2Wide).StartX)
        ' The defaults hold no entry for IsoB5Wide, so the lookup gives Nothing instead of
        ' throwing.
        Assert.Null(Config.StartPos.LookupByPaperSize(ToolGlobalPreferences.PaperSize.IsoB5Wide))
    End Sub

    <Fact>
    Public Sub ExclusionsAreRegularExpressionsAndSparePlaceholders()
        Dim Sheet As Sheet = BareDraft().ActiveSheet
        ' The first text has several spaces and matches the default exclusion
        ' ^manufact[uo]ring\s+allowance$. The second keeps its place because the $ anchor rejects
        ' the trailing " 2".
        AddSymbol(Sheet, "manufacturing   allowance", "")
        AddSymbol(Sheet, "manufacturing allowance 2", "")
        AddSymbol(Sheet, "Ra 3,2", "Lackiert grau")
        AddSymbol(Sheet, "Ra 3,2", "gefräst")
        AddSymbol(Sheet, "y", "Lackiert")
        Dim Kept As List(Of String) = getSymbols(Sheet, Config).Values.Select(Function(s) s.SamplingLength & "/" & s.ProductionMethod).ToList()
        Assert.Equal({"manufacturing allowance 2/", "Ra 3,2/gefräst", "y/Lackiert"}, Kept)
    End Sub

    <Fact>
    Public Sub PlaceholdersTakeTheirDefinitionOrTheBuiltInRz10()
        Dim DefaultSymbol As New SurfFinishSymb With {.SamplingLength = "Ra 3,2"}
        DrawSymbolsOnActiveSheet(Draft, DefaultSymbol, New List(Of String) From {"Rz 16", "(x) Ra 0,4"})
        ' Skip(4) passes over the default symbol, "(" and the sheet's two symbols. "(x) Ra 0,4"
        ' defines x, and "Rz 16" fills the last placeholder.
        Assert.Equal({"x", "=", "Ra 0,4", "", "=", "Rz 16"}, Summary().Skip(4).Take(6))

        DrawSymbolsOnActiveSheet(Draft, DefaultSymbol, New List(Of String))
        ' With an empty list, x has no definition ("??") and the last placeholder falls back to
        ' "Rz10".
        Assert.Equal({"x", "=", "??", "", "=", "Rz10"}, Summary().Skip(4).Take(6))
    End Sub

    <Fact>
    Public Sub CommasStandBetweenSymbolsOnly()
        ' With DoCommas on, commas appear only between neighbouring symbols, never after "(",
        ' before ")" or next to "=". "(x)Ra6.3" shows that no space is needed after the
        ' parentheses.
        Config.DoCommas = True
        DrawSymbolsOnActiveSheet(Draft, New SurfFinishSymb With {.SamplingLength = "Ra 3,2"}, New List(Of String) From {"(x)Ra6.3", "Rz10"})
        Assert.Equal({"Ra 3,2", "(", "Ra 1,6", ",", "Rz 25 geschliffen/ground", ",", "x", "=", "Ra6.3", ",", "", "=", "Rz10", ")"}, Summary())
    End Sub

    <Fact>
    Public Sub ModelLinkChecksGiveTheirMessages()
        Dim IsAsm As Boolean
        Dim Message As String = Nothing
        ' The lambda reads Draft at each call, so reassigning Draft changes what is checked. IsAsm
        ' and Message come back through its arguments.
        Dim Check = Function() IsModelLinkOK(Draft, Config, VALRETIATool.ToolNls, False, IsAsm, Message)
        Dim Part As SolidEdgeDocument = Draft.ModelLinks.Item(1).ModelDocument

        Assert.True(Check())
        Draft.ModelLinks.Add(Part, ModelLinkTypeConstants.igPartModel)
        Assert.False(Check())
        Assert.Equal("The drawing is linked to more than one 3D model.", Message)
        Draft = BareDraft()
        Assert.False(Check())
        Assert.Equal("The drawing is linked to no 3D model.", Message)

        Draft.ModelLinks.Add(Part, ModelLinkTypeConstants.igAssemblyModel)
        ' VB's And and Or evaluate both sides left to right. Check therefore runs before IsAsm is
        ' read.
        Assert.True(Check() And IsAsm)
        Config.AllowAssemblyDrawings = False
        Assert.False(Check())
        Assert.Equal("Drawings of assemblies are not allowed.", Message)

        Draft = BareDraft()
        ' A property holding only a space counts as holding no value.
        Draft.ModelLinks.Add(New SolidEdgeDocument, ModelLinkTypeConstants.igPartModel).ModelDocument.CustomProperties("Surfaces") = " "
        Assert.False(Check() Or IsAsm)
        Assert.Equal("The 3D model holds no value in its properties ""Surfaces"" and ""GeneralSymbol"".", Message)
    End Sub

    <Fact>
    Public Sub OptionsDialogSavesAndTheFileReadsBackAsSaved()
        ' Saving through the dialog must keep the edited lists and the untouched default
        ' exclusions. FromXml replaces each list rather than appending to the one the constructor
        ' filled.
        Config.ListSurfaceRoughness = New List(Of String) From {"N5"}
        Config.StartPos = New List(Of ToolGlobalPreferences.PaperSizeStartPoint) From {
            New ToolGlobalPreferences.PaperSizeStartPoint With {.SizeName = ToolGlobalPreferences.PaperSize.IsoA3Wide, .StartX = 0.3}}
        AnswerDialog(Of Form)(Sub(Dialog) Dialog.DialogResult = DialogResult.OK)
        Command.ShowOptions()

        Dim Read As ToolGlobalPreferences = VALRETIATool.LoadOptions(VALRETIATool.ToolOptions.SettingsFile).GlobalConfig
        Assert.Equal({"N5"}, Read.ListSurfaceRoughness)
        Assert.Equal({"Bearbeitungszugabe", "WN238", "^manufact[uo]ring\s+allowance$"}, Read.ListSurfaceRoughnessExcludes)
        Assert.Equal("IsoA3Wide: x=0.3, y=0", Assert.Single(Read.StartPos).ToString())
    End Sub

    <Fact>
    Public Sub OldFormatFileIsUpgraded()
        Dim File As String = TempSettingsFile()
        ' The old type is written with a plain XmlSerializer. LoadOptions should then turn PosX_A3
        ' into an IsoA3Wide StartPos entry and set FilePrefsVersion to 1.
        Dim Old As New ToolGlobalPreferences0 With {.DataSourceForGeneralData = ToolGlobalPreferences0.GeneralDataSource.Model,
                                                    .PosX_A3 = 0.25, .ListProductionMethod = New List(Of String) From {"gedreht"}}
        Using Writer As New StreamWriter(File)
            Dim Serializer As New XmlSerializer(GetType(ToolGlobalPreferences0))
            Serializer.Serialize(Writer, Old)
        End Using

        Dim Options = VALRETIATool.LoadOptions(File)
        Dim Read As ToolGlobalPreferences = Options.GlobalConfig
        Assert.Equal(ToolGlobalPreferences.GeneralDataSource.Model, Read.DataSourceForGeneralData)
        Assert.Equal({"gedreht"}, Read.ListProductionMethod)
        Assert.Equal(0.25, Read.StartPos.LookupByPaperSize(ToolGlobalPreferences.PaperSize.IsoA3Wide).StartX)
        Assert.Equal(1, Read.FilePrefsVersion)

        ' Saved in the current format, the upgraded settings keep their version.
        Options.Save()
        Assert.Equal(1, VALRETIATool.LoadOptions(File).GlobalConfig.FilePrefsVersion)
    End Sub

End Class
