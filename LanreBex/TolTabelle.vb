' Builds a tolerance table on the active Solid Edge draft sheet from the sheet's dimensions and
' stores, reads or clears the table settings on the sheet or its background sheet. InitObjects
' must run first: it captures the active draft, its units object and its active sheet into module
' fields that the other methods read. ReleaseObjects runs last to restore the distance unit and
' drop those fields. PasTab_Zeichnen drives the drawing in a fixed order: GetDimData collects the
' dimension entries, PrepareTable configures the SE_Table, GetTablePosition sets its start point,
' FillTolerancesToTable adds the rows, and then the table is drawn. Column widths and row height
' are corrected by measuring temporary text boxes placed on the same sheet.
Imports TI = VALRETIAToolInterface1_1
Imports VALRETIA
Imports VALRETIA.SolidEdge.Basic
Imports VALRETIA.SolidEdge.Draft
Imports VALRETIA.SolidEdge.Draft.SE_Table
Imports SolidEdgeConstants_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA

Module TolTabelle

	''' <summary>
	''' Tells the caller where GetSavedPassTabAttributes found stored table settings; the value
	''' comes back through its ByRef argument.
	''' </summary>
	Public Enum PasTabSaveLocation
		NotFound = 0
		OnSheet = 1
		OnBackgroundSheet = 2
	End Enum

	''' <summary>
	''' Distance unit that InitObjects reads before switching to millimetres; ReleaseObjects writes
	''' it back.
	''' </summary>
	Private _UOMOriginalUnit As Integer = 0
	''' <summary>
	''' Set by InitObjects, GetDraftInfo and PasTab_Zeichnen. Cleared by Delete_PasTab and
	''' ReleaseObjects.
	''' </summary>
	Public IsTableOnSheet As Boolean = False
	''' <summary>
	''' The draft and sheet that were active when InitObjects ran. Later sheet switches by the user
	''' are not followed until InitObjects is called again.
	''' </summary>
	Private _CurrentDraft As DraftDocument
	''' <summary>
	''' Every method that works on the document reads this field. Most of them do nothing, or return
	''' a default, while it is Nothing.
	''' </summary>
	Private _CurrentSheet As Sheet
	''' <summary>
	''' The document's units object. FormatLength and ParseLength convert through it, so they depend
	''' on the unit set in InitObjects.
	''' </summary>
	Private _UOMmm As SolidEdgeFramework_VALRETIA.UnitsOfMeasure
	''' <summary>
	''' Set by GetSavedPassTabAttributes and SavePassTabAttributes, set to True after drawing, and
	''' set to False by ClearWorkingPassTabAttributes.
	''' </summary>
	Public FoundSheetOptions As Boolean = False
	Public SheetName As String = ""
	''' <summary>
	''' Only assigned when a visible background sheet exists, so otherwise it keeps the value from
	''' an earlier call.
	''' </summary>
	Public FoundBackgroundSheetOptions As Boolean = False
	Public BackgroundSheetName As String = ""

    ''' <summary>
    ''' Prepares the module state for one session and gives TCmd.SETable its global layer and group
    ''' names and a five-column layout. PrepareTable later overwrites these with the per-table
    ''' preferences.
    ''' </summary>
    Public Sub InitObjects(ByVal TCmd As CommandHandler)
        ' Toleranztabelle wird vorbereitet
        _CurrentDraft = VALRETIATool.SEApplication.ActiveDocument
        _UOMmm = _CurrentDraft.UnitsOfMeasure
        _UOMOriginalUnit = _UOMmm.Item(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance).Units
        ' InitObjects switches the document's distance unit to millimetres for the whole session.
        ' The previous unit is read in the line above, before the switch, so that ReleaseObjects
        ' can put it back. If ReleaseObjects is never called, the document keeps millimetres.
        If _UOMmm.Item(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance).Units <> DistanceUnitConstants.igUnitMillimeter Then
            _UOMmm.Item(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance).Units = DistanceUnitConstants.igUnitMillimeter
        End If
        ' The active sheet is read after the unit switch and stays fixed for the session.
        _CurrentSheet = _CurrentDraft.ActiveSheet

        ' Tabellen-Objekt deklarieren; Basisdefinitionen eintragen, editieren ist abgeschaltet!
        If Not TCmd.SETable Is Nothing Then
            With TCmd.SETable
                .LayerName = VALRETIATool.ToolOptions.GlobalConfig.TableLayerNames
                .GroupName = VALRETIATool.ToolOptions.GlobalConfig.TableGroupNames
                .ColumnCount = 5
                ' Lets the caller know whether a table already exists on this sheet before
                ' anything is drawn.
                IsTableOnSheet = .IsTableOnSheet(_CurrentSheet)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Puts the unit back only when it differs, then releases the COM references. Afterwards the
    ''' document methods find no sheet and do nothing, and FormatLength falls back to plain number
    ''' text.
    ''' </summary>
    Public Sub ReleaseObjects()
        If Not _UOMmm Is Nothing Then
            If _UOMmm.Item(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance).Units <> _UOMOriginalUnit Then
                _UOMmm.Item(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance).Units = _UOMOriginalUnit
            End If
        End If

        ' Released only after the restore, because the restore needs this object.
        ToolBase.ReleaseCOM(_UOMmm)
        _UOMmm = Nothing
        IsTableOnSheet = False
        ToolBase.ReleaseCOM(_CurrentSheet)
        _CurrentSheet = Nothing
    End Sub

    ''' <summary>
    ''' Removes the table from the visible background sheet first and then from the sheet itself.
    ''' The flag is cleared even when there is no sheet.
    ''' </summary>
    Public Sub Delete_PasTab(ByVal TCmd As CommandHandler)
        ' Tabelle löschen
        If Not _CurrentSheet Is Nothing Then
            _CurrentSheet.Application.ScreenUpdating = False
            If _CurrentSheet.BackgroundVisible Then
                TCmd.SETable.DeleteTable(_CurrentSheet.Background)
            End If
            TCmd.SETable.DeleteTable(_CurrentSheet)
            _CurrentSheet.Application.ScreenUpdating = True
        End If
        IsTableOnSheet = False
    End Sub

    ''' <summary>
    ''' The order of calls matters: GetTablePosition asks the table for its height and width, which
    ''' only make sense once PrepareTable has set the row heights and column widths. The row count
    ''' passed to it is the number of collected entries.
    ''' </summary>
    Public Sub PasTab_Zeichnen(ByVal TCmd As CommandHandler, _
                               ByVal TabAttributes As TolTableProperties, _
                               ByRef ProgrBar As System.Windows.Forms.ProgressBar)

        If Not _CurrentSheet Is Nothing Then
            ' Tabelle generieren
            Dim TolList As DimTolList
            Dim DimFilter As TolTablePreferences.DimFilterConstants = TabAttributes.TablePreferences.Filter
            ' The filter from the preferences decides which dimensions become rows.
            TolList = GetDimData(TCmd, _CurrentSheet, TabAttributes.TablePreferences, DimFilter)

            PrepareTable(TabAttributes, TCmd.SETable)
            GetTablePosition(TCmd, _CurrentSheet, TabAttributes, TolList.TolList.Count)

            FillTolerancesToTable(TolList, TCmd.SETable, TabAttributes)

            _CurrentSheet.Application.ScreenUpdating = False
            ' Any table on the background sheet is removed before drawing, so after this call the
            ' table exists only on the working sheet.
            If _CurrentSheet.BackgroundVisible Then
                TCmd.SETable.DeleteTable(_CurrentSheet.Background)
            End If
            TCmd.SETable.DrawTable(_CurrentSheet)
            _CurrentSheet.Application.ScreenUpdating = True

            ' Drawing counts as having sheet settings, and the sheet is reported as carrying a
            ' table.
            FoundSheetOptions = True
            IsTableOnSheet = True
            _CurrentSheet.Activate()
        End If
    End Sub

	''' <summary>
	''' Builds the multi-line text shown to the user, joined with vbLf: the background sheet name
	''' when one is visible, then a localized heading, sheet height and sheet width. The height and
	''' width are formatted through FormatLength, which gives millimetres after InitObjects. Errors
	''' while reading the sheet are ignored, and the call also refreshes IsTableOnSheet.
	''' </summary>
	Public Function GetDraftInfo(ByVal TCmd As CommandHandler) As String
		Dim ReturnString As String
		Dim SheetSetup As SolidEdgeDraft_VALRETIA.SheetSetup
		SheetSetup = Nothing
		Dim MsgNo As Integer
		Dim NLS As VALRETIA.Framework.Text.NLS = VALRETIATool.ToolNls

		ReturnString = ""
		Try
			SheetSetup = _CurrentSheet.SheetSetup
			If _CurrentSheet.BackgroundVisible Then
				ReturnString &= _CurrentSheet.Background.Name & vbLf
			End If
			IsTableOnSheet = TCmd.SETable.IsTableOnSheet(_CurrentSheet)

		Catch ex As Exception

		End Try

		ReturnString &= NLS.GetNLString("FormMainTab1.Dimensions", MsgNo)
		ReturnString &= vbLf & NLS.GetNLString("FormMainTab1.SheetHeight", MsgNo, New String() {FormatLength(SheetSetup.SheetHeight)})
		ReturnString &= vbLf & NLS.GetNLString("FormMainTab1.SheetWidth", MsgNo, New String() {FormatLength(SheetSetup.SheetWidth)})

		NLS = Nothing
		ToolBase.ReleaseCOM(SheetSetup)
		Return ReturnString
	End Function

    ''' <summary>
    ''' A table is allowed only on a working-section sheet. The result is False with no sheet, on
    ''' background sections, or when reading the section throws.
    ''' </summary>
    Public Function IsSheetAllowedForPMTable() As Boolean
        Dim Sce As Section = Nothing
        Dim ReturnIsAllowed As Boolean
        If _CurrentSheet Is Nothing Then
            Return False
        End If

        ReturnIsAllowed = False
        Try
            Sce = _CurrentSheet.Section
            ReturnIsAllowed = (Sce.Type = SheetSectionTypeConstants.igWorkingSection)
        Catch ex As Exception
        Finally
            ToolBase.ReleaseCOM(Sce)
        End Try

        Return ReturnIsAllowed
    End Function

    ''' <summary>
    ''' Returns Nothing with NotFound by default and reads only from working-section sheets.
    ''' Example: the sheet has no settings but its background has them, so the background settings
    ''' are returned with OnBackgroundSheet. If both have settings, the sheet's are returned with
    ''' OnSheet. Exceptions are swallowed, and anything assigned before the failure is kept.
    ''' </summary>
    Public Function GetSavedPassTabAttributes(ByRef SaveLocation As PasTabSaveLocation) As TolTablePreferences
        Dim BkgSheet As Sheet = Nothing
        Dim Sce As Section = Nothing

        GetSavedPassTabAttributes = Nothing
        SaveLocation = PasTabSaveLocation.NotFound
        If Not _CurrentSheet Is Nothing Then
            Try
                Sce = _CurrentSheet.Section
                Select Case Sce.Type
                    Case SheetSectionTypeConstants.igWorkingSection
                        ' These public names and flags are refreshed here for the caller to
                        ' display.
                        SheetName = _CurrentSheet.Name
                        FoundSheetOptions = TolTablePreferences.HasPasTabAttributes(_CurrentSheet)
                        If FoundSheetOptions Then
                            SaveLocation = PasTabSaveLocation.OnSheet
                            GetSavedPassTabAttributes = TolTablePreferences.ReadPasTabAttributes(_CurrentSheet)
                        End If
                        ' Reset on each call so that a background name from an earlier sheet is
                        ' not reported.
                        BackgroundSheetName = ""
                        If _CurrentSheet.BackgroundVisible Then
                            BkgSheet = _CurrentSheet.Background
                            If Not BkgSheet Is Nothing Then
                                BackgroundSheetName = BkgSheet.Name
                                FoundBackgroundSheetOptions = TolTablePreferences.HasPasTabAttributes(BkgSheet)
                                ' Settings on the sheet take precedence, and the background sheet
                                ' is only read when the sheet has none.
                                If Not FoundSheetOptions And FoundBackgroundSheetOptions Then
                                    SaveLocation = PasTabSaveLocation.OnBackgroundSheet
                                    GetSavedPassTabAttributes = TolTablePreferences.ReadPasTabAttributes(BkgSheet)
                                    If GetSavedPassTabAttributes Is Nothing Then
                                        SaveLocation = PasTabSaveLocation.NotFound
                                    End If
                                End If
                            End If
                        End If
                    ' For a background-section sheet nothing is read, so the result stays Nothing
                    ' with NotFound.
                    Case SheetSectionTypeConstants.igBackgroundSection
                        ' Nicht implementiert
                End Select
            Catch ex As Exception
            Finally
                ToolBase.ReleaseCOM(Sce)
                ToolBase.ReleaseCOM(BkgSheet)
            End Try
        End If
    End Function

    ''' <summary>
    ''' On a working sheet, saves either to the sheet or, when SaveToBackground is set, to its
    ''' visible background sheet. When the current sheet is itself a background section, it saves
    ''' there and counts the result as background settings.
    ''' </summary>
    Public Sub SavePassTabAttributes(ByVal PasTabAttr As TolTablePreferences, ByVal SaveToBackground As Boolean)
        Dim BkgSheet As Sheet = Nothing
        Dim Sce As Section = Nothing
        If Not _CurrentSheet Is Nothing Then
            Try
                Sce = _CurrentSheet.Section
                Select Case Sce.Type
                    Case SheetSectionTypeConstants.igWorkingSection
                        If Not SaveToBackground Then
                            TolTablePreferences.SavePasTabAttributes(_CurrentSheet, PasTabAttr)
                            FoundSheetOptions = True
                            ' Leaving from inside Try still runs Finally, so Sce is released on
                            ' this path too.
                            Exit Sub
                        Else
                            ' Without a visible background sheet nothing is saved and no flag
                            ' changes.
                            If _CurrentSheet.BackgroundVisible Then
                                BkgSheet = _CurrentSheet.Background
                                If Not BkgSheet Is Nothing Then
                                    TolTablePreferences.SavePasTabAttributes(BkgSheet, PasTabAttr)
                                    FoundBackgroundSheetOptions = True
                                End If
                            End If
                        End If
                    Case SheetSectionTypeConstants.igBackgroundSection
                        TolTablePreferences.SavePasTabAttributes(_CurrentSheet, PasTabAttr)
                        FoundBackgroundSheetOptions = True
                End Select
            Catch ex As Exception
            Finally
                ToolBase.ReleaseCOM(Sce)
                ToolBase.ReleaseCOM(BkgSheet)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Clears stored settings only on a working-section sheet, and then marks the sheet as having
    ''' none.
    ''' </summary>
    Public Sub ClearWorkingPassTabAttributes()
        Dim Sce As Section = Nothing
        If Not _CurrentSheet Is Nothing Then
            Try
                Sce = _CurrentSheet.Section
                If Sce.Type = SheetSectionTypeConstants.igWorkingSection Then
                    TolTablePreferences.ClearPasTabAttributes(_CurrentSheet)
                    FoundSheetOptions = False
                End If
            Catch ex As Exception
            Finally
                ToolBase.ReleaseCOM(Sce)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Clears the current sheet's settings whatever its section type; any failure is ignored.
    ''' </summary>
    Public Sub ClearSheetPassTabAttributes()
        Try
            TolTablePreferences.ClearPasTabAttributes(_CurrentSheet)
        Catch ex As Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Widens each of the five column widths to at least the measured width of its header text.
    ''' Example: a width of 10 against a header measuring 14 becomes 14, while a header measuring 8
    ''' leaves it at 10. HeaderTexts must hold five entries in column order.
    ''' </summary>
    Public Sub CorrectColWidthAndHeight(ByVal TabAttributes As TolTableProperties, ByVal HeaderTexts As List(Of String))
        ' Feldbreiten und Zeilenhöhe korrigieren, falls NotNeeded angeschaltet ist
        TabAttributes.BreiteMassWPF = CorrectColWidth(TabAttributes, HeaderTexts(0), TabAttributes.BreiteMassWPF)
        TabAttributes.BreiteAbmassWPF = CorrectColWidth(TabAttributes, HeaderTexts(1), TabAttributes.BreiteAbmassWPF)
        TabAttributes.BreiteHoechstmassWPF = CorrectColWidth(TabAttributes, HeaderTexts(2), TabAttributes.BreiteHoechstmassWPF)
        TabAttributes.BreiteMindestmassWPF = CorrectColWidth(TabAttributes, HeaderTexts(3), TabAttributes.BreiteMindestmassWPF)
        TabAttributes.BreiteGrenzmassWPF = CorrectColWidth(TabAttributes, HeaderTexts(4), TabAttributes.BreiteGrenzmassWPF)
        ' The row height is replaced by the measured height, not compared, so it can shrink.
        TabAttributes.LineHeightWPF = CorrectRowHeight(TabAttributes)
    End Sub

    ''' <summary>
    ''' The same widening as CorrectColWidthAndHeight, with the row height left unchanged.
    ''' </summary>
    Public Sub CorrectColWidths(ByVal PasTabAttr As TolTableProperties, _
                               ByVal HeaderTexts As List(Of String))
        ' Feldbreiten korrigieren, falls NotNeeded angeschaltet ist
        PasTabAttr.BreiteMassWPF = CorrectColWidth(PasTabAttr, HeaderTexts(0), PasTabAttr.BreiteMassWPF)
        PasTabAttr.BreiteAbmassWPF = CorrectColWidth(PasTabAttr, HeaderTexts(1), PasTabAttr.BreiteAbmassWPF)
        PasTabAttr.BreiteHoechstmassWPF = CorrectColWidth(PasTabAttr, HeaderTexts(2), PasTabAttr.BreiteHoechstmassWPF)
        PasTabAttr.BreiteMindestmassWPF = CorrectColWidth(PasTabAttr, HeaderTexts(3), PasTabAttr.BreiteMindestmassWPF)
        PasTabAttr.BreiteGrenzmassWPF = CorrectColWidth(PasTabAttr, HeaderTexts(4), PasTabAttr.BreiteGrenzmassWPF)
    End Sub

	''' <summary>
	''' Walks every dimension on the sheet, builds an SEDimTolInfo for each and keeps those that
	''' match the filter. A dimension with a hole/shaft class is added a second time, read in
	''' HoleOption mode, so one fit dimension yields two rows.
	''' </summary>
	Private Function GetDimData(ByVal TCmd As CommandHandler, ByRef ThisSheet As Sheet, _
								ByVal TabAttributes As TolTablePreferences, _
								ByVal DimFilter As TolTablePreferences.DimFilterConstants) As DimTolList
		Dim TolList As DimTolList
		Dim SETolInfo As SEDimTolInfo
		Dim DimensionCount As Integer = 0
		Dim TheseDims As SolidEdgeFrameworkSupport_VALRETIA.Dimensions = Nothing
		Dim d As Integer
		Dim ThisDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension
		Dim SEClassesFile As Object
		Dim MsgNo As Integer
		Dim ConvertErrorDim As String

		TolList = New DimTolList
		Try
			' If the dimensions cannot be read, the count stays 0 and an empty list is returned,
			' which gives a table with no rows.
			TheseDims = ThisSheet.Dimensions
			DimensionCount = TheseDims.Count
		Catch ex As Exception
			' Keine Bemaßungen vorhanden!?!
			DimensionCount = 0
		Finally
		End Try

		SEClassesFile = Nothing
		VALRETIATool.SEApplication.GetGlobalParameter(SolidEdgeFramework_VALRETIA.ApplicationGlobalConstants.igClassesFile, _
												 SEClassesFile)
		' Class-level settings are assigned before any entry is created. They stay set after this
		' function returns.
		SEDimTolInfo.SEClassesFile = SEClassesFile.ToString
		SEDimTolInfo.ProcessUnitTolerances = True
		SEDimInfo.ValueDecimals = TabAttributes.RundenMass
		SEDimTolInfo.ToleranceDecimals = TabAttributes.RundenToleranz
		SEDimTolInfo.LimitDecimals = TabAttributes.RundenGrenze
		SEDimInfo.ShowTrailingZeros = True
		ConvertErrorDim = VALRETIATool.ToolNls.GetNLString("MessageText.ConvertErrorDim", MsgNo)

		ThisDim = Nothing
		' The COM collection is indexed from 1 to Count.
		For d = 1 To DimensionCount ' Alle Bemaßungen der aktiven Zeichnung durchlaufen; auch compositedimensions
			ThisDim = TheseDims.Item(d)
			SETolInfo = New SEDimTolInfo(ThisDim)
			Select Case DimFilter
				' Only dimensions that carry a tolerance class are kept, plus their hole entry.
				Case TolTablePreferences.DimFilterConstants.OnlyClasses
					If SETolInfo.HasClass Then
						TolList.Add(SETolInfo)
                        If Not SETolInfo Is Nothing Then
                            If SETolInfo.HasHoleShaftClass Then
                                SETolInfo = New SEDimTolInfo(ThisDim, True, SEDimTolInfo.ToleranceClassReadMode.HoleOption)
                                TolList.Add(SETolInfo)
                            End If
                        End If
                    End If
                ' Dimensions with either a tolerance or a class are kept, plus their hole entry.
                Case TolTablePreferences.DimFilterConstants.TolerancesAndClasses
                    If SETolInfo.HasTolerance Or SETolInfo.HasClass Then
                        TolList.Add(SETolInfo)
                        If Not SETolInfo Is Nothing Then
                            If SETolInfo.HasHoleShaftClass Then
                                SETolInfo = New SEDimTolInfo(ThisDim, True, SEDimTolInfo.ToleranceClassReadMode.HoleOption)
                                TolList.Add(SETolInfo)
                            End If
                        End If
                    End If
                ' Only dimensions with a tolerance are kept, and no second hole entry is added.
                Case TolTablePreferences.DimFilterConstants.OnlyTolerances
                    If SETolInfo.HasTolerance Then
                        TolList.Add(SETolInfo)
                    End If
                ' Any other filter value adds nothing, giving an empty list.
                Case Else
            End Select
            ' Released on every pass, whether or not the dimension was added.
            ToolBase.ReleaseCOM(ThisDim)
        Next d
        ToolBase.ReleaseCOM(TheseDims)

        Return TolList
    End Function

    ''' <summary>
    ''' Copies the table preferences into the SE_Table: heights, language setup, header texts, font,
    ''' line style, column widths, alignments, visible columns, reference corner and header
    ''' placement.
    ''' </summary>
    Private Sub PrepareTable(ByVal TabAttributes As TolTableProperties, ByRef TolTabelle As SE_Table)
        Dim MsgNo As Integer
        Dim Ctr As Integer
        Dim Sprache As VALRETIA.Framework.Text.NLS

        With TolTabelle
            ' Allgemeine Einstellungen an der Tabelle vornehmen
            .HeaderHeight = TabAttributes.TablePreferences.CellHeight
            .RowHeight = TabAttributes.TablePreferences.CellHeight
            ' The second header row is scaled from the first. Example: CellHeight 5 with scale 0.6
            ' gives 3.
            .SecondHeaderHeight = .HeaderHeight * TabAttributes.TablePreferences.SecondLanguageScale
            .SecondTextScale = TabAttributes.TablePreferences.SecondLanguageScale
            .SecondLanguage = TabAttributes.TablePreferences.SecondLanguageRow
            .UseSecondHeaderLine = Not String.IsNullOrEmpty(TabAttributes.TablePreferences.SecondLanguageRow)
            .DoMultipleLanguages = TabAttributes.TablePreferences.DoMultiLanguage
            .PrimaryLanguage = TabAttributes.TablePreferences.PrimaryLanguage
            ' String.Split on an empty string gives a list with one empty entry, not an empty
            ' list.
            .SecondaryLanguageList = TabAttributes.TablePreferences.SecondaryLanguages.Split(",").ToList

            ' Spaltenaufbau wird festgestellt
            .LayerName = TabAttributes.TablePreferences.TableLayerNames
            .GroupName = TabAttributes.TablePreferences.TableGroupNames
            ' Five columns match the five header indices set below and the five cells filled in
            ' FillRow.
            .ColumnCount = 5

            If String.IsNullOrEmpty(.PrimaryLanguage) Then
                ' Standardeinstellung
                For Ctr = 0 To .ColumnCount - 1
                    ' Header texts are looked up by "Table." plus each header's key, in the tool's
                    ' current language.
                    .Headers(Ctr).Text = VALRETIATool.ToolNls.GetNLString("Table." & .Headers(Ctr).Key, MsgNo)
                Next

            Else
                ' Abweichende ausgewählte Sprache:
                Sprache = GetLanguageNLS(.PrimaryLanguage)
                ' If the chosen language cannot be loaded, the headers keep the text they already
                ' had.
                If Not Sprache Is Nothing Then
                    For Ctr = 0 To .ColumnCount - 1
                        .Headers(Ctr).Text = Sprache.GetNLString("Table." & .Headers(Ctr).Key, MsgNo)
                    Next
                End If
            End If

            ' Second-line header texts are filled only in single-language mode when a second
            ' language is given.
            If (Not .DoMultipleLanguages) AndAlso (Not String.IsNullOrEmpty(.SecondLanguage)) Then
                Sprache = GetLanguageNLS(.SecondLanguage)
                If Not Sprache Is Nothing Then
                    For Ctr = 0 To .ColumnCount - 1
                        .Headers(Ctr).SecondText = Sprache.GetNLString("Table." & .Headers(Ctr).Key, MsgNo)
                    Next
                End If
            End If

            ' Einstellungen aus dem Dialog Tabelle anpassen
            .Padding = TabAttributes.TablePreferences.RandOffset
            .Font = TabAttributes.TablePreferences.Schriftart
            .FontSize = TabAttributes.TablePreferences.Schriftgrad
            .FontColor = TabAttributes.TablePreferences.Schriftfarbe
            .LineColor = TabAttributes.TablePreferences.LineColor
            .LineWidth = TabAttributes.TablePreferences.LineWidth

            ' Breiten festlegen
            .Headers(0).Width = TabAttributes.TablePreferences.BreiteMass
            .Headers(1).Width = TabAttributes.TablePreferences.BreiteAbmass
            .Headers(2).Width = TabAttributes.TablePreferences.BreiteHoechstmass
            .Headers(3).Width = TabAttributes.TablePreferences.BreiteMindestmass
            .Headers(4).Width = TabAttributes.TablePreferences.BreiteGrenzmass

            ' Individuelle Ausrichtung festlegen
            .Headers(0).TextHAlign = TabAttributes.TablePreferences.HAlignMass
            .Headers(1).TextHAlign = TabAttributes.TablePreferences.HAlignAbmass
            .Headers(2).TextHAlign = TabAttributes.TablePreferences.HAlignHoechstmass
            .Headers(3).TextHAlign = TabAttributes.TablePreferences.HAlignMindestmass
            .Headers(4).TextHAlign = TabAttributes.TablePreferences.HAlignGrenzmass

            ' Spalten auxblenden, die nicht benötigt werden
            Select Case TabAttributes.TablePreferences.TabellenForm
                Case TolTablePreferences.TableForm.Tolerances
                    .Headers(1).Show = True
                    .Headers(2).Show = False
                    .Headers(3).Show = False
                    .Headers(4).Show = False
                Case TolTablePreferences.TableForm.Limits
                    .Headers(1).Show = False
                    .Headers(2).Show = False
                    .Headers(3).Show = False
                    .Headers(4).Show = True
                Case TolTablePreferences.TableForm.TolerancesLimits
                    .Headers(1).Show = True
                    .Headers(2).Show = False
                    .Headers(3).Show = False
                    .Headers(4).Show = True
                Case TolTablePreferences.TableForm.ToleranceUpperLower
                    .Headers(1).Show = True
                    .Headers(2).Show = True
                    .Headers(3).Show = True
                    .Headers(4).Show = False
                Case TolTablePreferences.TableForm.UpperLower
                    .Headers(1).Show = False
                    .Headers(2).Show = True
                    .Headers(3).Show = True
                    .Headers(4).Show = False
            End Select

            ' Tabellenausrichtung festlegen
            If TabAttributes.SelectPosWPF = TolTablePreferences.TablePosition.TopLeft Then
                .ReferencePointPosition = TablePositionType.TopLeft
            ElseIf TabAttributes.SelectPosWPF = TolTablePreferences.TablePosition.TopRight Then
                .ReferencePointPosition = TablePositionType.TopRight
            ElseIf TabAttributes.SelectPosWPF = TolTablePreferences.TablePosition.BottomLeft Then
                .ReferencePointPosition = TablePositionType.BottomLeft
            ElseIf TabAttributes.SelectPosWPF = TolTablePreferences.TablePosition.BottomRight Then
                .ReferencePointPosition = TablePositionType.BottomRight
            End If

            If TabAttributes.TablePreferences.ColumnHeaderAtTop Then
                .HeaderDisplay = HeaderDisplayType.HeaderTop
            Else
                .HeaderDisplay = HeaderDisplayType.HeaderBottom
            End If

            If Not String.IsNullOrEmpty(TabAttributes.TablePreferences.SecondLanguageRow) Then
                .UseSecondHeaderLine = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' With AutoAlign, the position comes from AutoDoc, using the table height for DimCount rows
    ''' and the table width. Otherwise it is set at fixed offsets from the sheet edges.
    ''' </summary>
    Private Sub GetTablePosition(ByVal TCmd As CommandHandler, ByRef ThisSheet As Sheet, _
                                 ByVal TabAttributes As TolTableProperties, _
                                 ByVal DimCount As Integer)
        Dim TableX As Double
        Dim TableY As Double

        If TabAttributes.TablePreferences.AutoAlign Then
            AutoDoc.GetAutoDockPosition(ThisSheet, TabAttributes, TableX, TableY, _
                                        TCmd.SETable.Height(DimCount), TCmd.SETable.Width)
        Else
            ' Tabelle soll an fester Position eingefügt werden!
            Dim Setup As SheetSetup = ThisSheet.SheetSetup
            Select Case TabAttributes.SelectPosWPF
                Case TolTablePreferences.TablePosition.BottomLeft
                    TableX = TabAttributes.TablePreferences.LeftB
                    TableY = TabAttributes.TablePreferences.BottomL
                Case TolTablePreferences.TablePosition.TopLeft
                    TableX = TabAttributes.TablePreferences.LeftT
                    ' Top positions also subtract one CellHeight. Example: sheet height 297, TopL
                    ' 10 and CellHeight 5 give Y = 282.
                    TableY = Setup.SheetHeight - TabAttributes.TablePreferences.TopL - TabAttributes.TablePreferences.CellHeight
                Case TolTablePreferences.TablePosition.TopRight
                    ' Right positions count from the sheet width. Example: width 420 with RightT
                    ' 15 gives X = 405.
                    TableX = Setup.SheetWidth - TabAttributes.TablePreferences.RightT
                    TableY = Setup.SheetHeight - TabAttributes.TablePreferences.TopR - TabAttributes.TablePreferences.CellHeight
                Case TolTablePreferences.TablePosition.BottomRight
                    TableX = Setup.SheetWidth - TabAttributes.TablePreferences.RightB
                    TableY = TabAttributes.TablePreferences.BottomR
            End Select
			' For any other position value, TableX and TableY keep their default of 0.
			ToolBase.ReleaseCOM(Setup)
		End If
		TCmd.SETable.StartX = TableX
		TCmd.SETable.StartY = TableY
	End Sub

	''' <summary>
	''' Clears the rows and adds one row per entry. Top positions keep the requested sort direction
	''' and bottom positions invert it. Example: SortAscending with BottomLeft walks the list from
	''' Count-1 down to 0.
	''' </summary>
	Private Sub FillTolerancesToTable(ByVal DimList As DimTolList, _
									  ByVal TolTabelle As SE_Table, _
									  ByVal TabAttributes As TolTableProperties)
		Dim Ctr As Integer
		Dim Newrow As RowInfo
		Dim Ctr2 As Integer

		TolTabelle.ClearRows()
		Dim SortAscending As Boolean
		If TabAttributes.TablePreferences.SortAscending Then
			If TabAttributes.SelectPosWPF = TolTablePreferences.TablePosition.TopLeft _
			 Or TabAttributes.SelectPosWPF = TolTablePreferences.TablePosition.TopRight Then
				SortAscending = True
			Else
				SortAscending = False
			End If
		Else
			If TabAttributes.SelectPosWPF = TolTablePreferences.TablePosition.TopLeft _
			 Or TabAttributes.SelectPosWPF = TolTablePreferences.TablePosition.TopRight Then
				SortAscending = False
			Else
				SortAscending = True
			End If
		End If

		If SortAscending Then
			For Ctr = 0 To DimList.TolList.Count - 1
				Newrow = TolTabelle.AddRow
				Newrow.Height = TolTabelle.RowHeight
				' Rows follow the order in which TolList.Values returns the entries.
				FillRow(Newrow, DimList.TolList.Values(Ctr))
			Next Ctr
		Else
			For Ctr2 = DimList.TolList.Count - 1 To 0 Step -1
				Newrow = TolTabelle.AddRow
				Newrow.Height = TolTabelle.RowHeight
				FillRow(Newrow, DimList.TolList.Values(Ctr2))
			Next Ctr2
		End If
	End Sub

	''' <summary>
	''' Fills all five cells whatever columns are visible. Column 0 joins value and class with a
	''' space, for example "20" and "H7" give "20 H7". Columns 1 and 4 hold two lines, upper over
	''' lower, and are marked half-height.
	''' </summary>
	Private Sub FillRow(ByVal row As RowInfo, ByVal DInfo As SEDimTolInfo)
		With DInfo
			row.RowCells(0).Text = DInfo.DimValueDisplayed & " " & DInfo.Class
			row.RowCells(1).Text = DInfo.UpperTolString & vbLf & DInfo.LowerTolString
			row.RowCells(1).IsHalf = True
			row.RowCells(2).Text = DInfo.UpperLimitString
			row.RowCells(3).Text = DInfo.LowerLimitString
			row.RowCells(4).Text = DInfo.UpperLimitString & vbLf & DInfo.LowerLimitString
			row.RowCells(4).IsHalf = True
		End With
	End Sub

	''' <summary>
	''' Returns the larger of the current width and the measured width of the text padded with one
	''' space on each side. If the measurement fails, the width stays 0 and the current value is
	''' kept.
	''' </summary>
	Private Function CorrectColWidth(ByVal TabAttributes As TolTableProperties, _
									 ByVal TestText As String, _
									 ByVal TestValue As Double) As Double
		Dim BoxWidth As Double
		Dim BoxHeight As Double

		GetMinimumTextBoxSize(TabAttributes, " " & TestText & " ", TabAttributes.TablePreferences.Schriftart, TabAttributes.TablePreferences.Schriftgrad, BoxWidth, BoxHeight)
		If BoxWidth > TestValue Then
			Return BoxWidth
		Else
			Return TestValue
		End If
	End Function

    ''' <summary>
    ''' "MM" serves as the sample text for the height. The result is 0 if the measurement cannot
    ''' run.
    ''' </summary>
    Public Function CorrectRowHeight(ByVal TabAttributes As TolTableProperties) As Double
        Dim BoxWidth As Double
        Dim BoxHeight As Double

        GetMinimumTextBoxSize(TabAttributes, "MM", TabAttributes.TablePreferences.Schriftart, TabAttributes.TablePreferences.Schriftgrad, BoxWidth, BoxHeight)
        Return BoxHeight
    End Function

    ''' <summary>
    ''' Places a temporary text box at the origin of the current sheet with the table's font, size
    ''' and border offset, and reads its size plus the border offset on both sides. Example: width 8
    ''' with offset 1 gives 10. On early exit or error the ByRef outputs keep their incoming values.
    ''' </summary>
    Private Sub GetMinimumTextBoxSize(ByVal TabAttributes As TolTableProperties, ByVal TestText As String, ByVal Schriftart As String, _
                                      ByVal Schriftgrad As Double, _
                                      ByRef BoxWidth As Double, _
                                      ByRef BoxHeight As Double)
        If _CurrentSheet Is Nothing Then
            Exit Sub
        End If

        Dim TheseTextBoxes As SolidEdgeFrameworkSupport_VALRETIA.TextBoxes = Nothing
        Dim TestTextBox As SolidEdgeFrameworkSupport_VALRETIA.TextBox = Nothing
        Dim TestTextBoxEdit As SolidEdgeFrameworkSupport_VALRETIA.TextEdit = Nothing

        Try
            ' Textfeld ermitteln für angegebenen Text
            TheseTextBoxes = _CurrentSheet.TextBoxes
            TestTextBox = TheseTextBoxes.Add(0, 0, 0)
            TestTextBoxEdit = TestTextBox.Edit
            TestTextBoxEdit.Font = Schriftart
            TestTextBoxEdit.TextSize = Schriftgrad
            TestTextBox.BorderOffset = TabAttributes.TablePreferences.RandOffset
            TestTextBox.Text = TestText
            TestTextBox.PlacementType = SolidEdgeFrameworkSupport_VALRETIA.TextPlacementTypeConstants.seTextPlacementCenter
            BoxWidth = TestTextBox.Width + 2 * TestTextBox.BorderOffset
            BoxHeight = TestTextBox.Height + 2 * TestTextBox.BorderOffset

            ToolBase.ReleaseCOM(TestTextBoxEdit)
            TestTextBoxEdit = Nothing
            ' The sample box is removed so that it does not stay on the drawing.
            TestTextBox.Delete()
            TestTextBox = Nothing
        Catch ex As Exception
        Finally
            ToolBase.ReleaseCOM(TestTextBoxEdit)
            ToolBase.ReleaseCOM(TestTextBox)
            ToolBase.ReleaseCOM(TheseTextBoxes)
        End Try
    End Sub

    ''' <summary>
    ''' Formats through the document units, which are millimetres after InitObjects, and falls back
    ''' to the plain number text when formatting throws.
    ''' </summary>
    Public Function FormatLength(ByVal Value As Double) As String
        ' Funktion formatiert die Längenangabe aus Solid Edge
        Dim LenStr As String

        Try
            LenStr = _UOMmm.FormatUnit(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance, Value).ToString
        Catch ex As Exception
            LenStr = Value.ToString
        End Try
        Return LenStr
    End Function

    ''' <summary>
    ''' Returns 0 when parsing fails, so a caller cannot tell a failure from a real zero.
    ''' </summary>
    Public Function ParseLength(ByVal Text As String) As Double
        Try
            Return _UOMmm.ParseUnit(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance, Text)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Loads the "ClsTab" text resource for the given language from the language source under the
    ''' application folder. It returns Nothing for an empty name or when the loader reports an
    ''' error, and creates a new object on each call.
    ''' </summary>
    Private Function GetLanguageNLS(ByVal lang As String) As VALRETIA.Framework.Text.NLS
        If String.IsNullOrEmpty(lang) Then
            Return Nothing
        End If

#Disable Warning BC42016
		Dim sprachref As String = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
		Dim Sprache As New VALRETIA.Framework.Text.NLS("ClsTab", lang, sprachref)
		If (Not Sprache.LastError = "") Then
			Return Nothing
		End If
#Enable Warning BC42016
		Return Sprache
	End Function

End Module
