Imports VALRETIA.Framework.Geometry

''' <summary>
''' Draws the surface finish summary as one named group: a default symbol, then the sheet's
''' remaining symbols in brackets, laid out left to right.
''' </summary>
Friend Module ModuleDrawSymbols

    ''' <summary>
    ''' Draws the symbol group on the active sheet (even an already existing)
    ''' </summary>
    ''' <param name="oDraft">The draft document</param>
    ''' <param name="DefaultSymbol">Default Symbol</param>
    ''' <param name="PlaceholderTexts">the collected placeholder texts</param>
    ''' <remarks></remarks>
    Friend Sub DrawSymbolsOnActiveSheet(oDraft As SolidEdgeDraft_VALRETIA.DraftDocument, _
                                        DefaultSymbol As SurfFinishSymb, _
                                        PlaceholderTexts As List(Of String))
        Dim dictAllSymbols As Dictionary(Of String, SurfFinishSymb)
        Dim oGroupUtil As SEGroup = New SEGroup(VALRETIATool.ToolOptions.GlobalConfig.GroupName)
        Dim ThisSheet As SolidEdgeDraft_VALRETIA.Sheet
        ' This list can gain a default entry inside CreateSymbolGroup when it is empty and a
        ' placeholder symbol is drawn.
        Dim PlaceholderSymbols As List(Of SurfFinishSymb) = SurfFinishSymb.GetSymbolsForPlaceholders(PlaceholderTexts)
        Dim StartPoint As Point2D
        Dim OffsetPoint As Point2D = Nothing
        Dim GReadOptions As ToolGlobalPreferences = VALRETIATool.ToolOptions.GlobalConfig

        ThisSheet = oDraft.ActiveSheet

        '' get all the symbols defined on the sheet
        dictAllSymbols = getSymbols(ThisSheet, VALRETIATool.ToolOptions.GlobalConfig)

        '' check on existing group with symbols and save the position
        StartPoint = oGroupUtil.GetSymbolGroupPosition(ThisSheet)

        '' delete group of oberflaechensymbol from sheet
        oGroupUtil.DeleteGroup(ThisSheet)
        ' The position had to be read before DeleteGroup. Read after it, no group is found and the
        ' paper-size start would be used.
        oDraft.SelectSet.RemoveAll()

        '' auslesen von Hilfspunkt Offset
        OffsetPoint = VALRETIATool.ToolOptions.ReadAttributesFromSheet(Of Point2D)(ThisSheet, _
                                                                        "SymColDefault", _
                                                                        "SymbolPosDiff")

        ''-- set startingpoint with the help point
        If StartPoint IsNot Nothing Then
            ' The saved offset turns the old group's minimum corner back into the start point used
            ' last time, so a moved group is redrawn where it was left. With no saved offset, the
            ' corner itself is the start.
            If OffsetPoint IsNot Nothing Then
                '~~> absolute new start
                StartPoint.X += OffsetPoint.X
                StartPoint.Y += OffsetPoint.Y
            End If
        Else
            ' With no group on the sheet, the start comes from the paper-size table and the saved
            ' offset is not applied.
            StartPoint = getStartPointFromPaperSize(ThisSheet)
        End If

        CreateSymbolGroup(ThisSheet, oGroupUtil, DefaultSymbol, dictAllSymbols, StartPoint, PlaceholderSymbols, _
                          GReadOptions.DoCommas, GReadOptions.Gap1, GReadOptions.Gap2)

        '' create and save the diff group start offset
        Dim StartPointNewGroup As Point2D = oGroupUtil.GetSymbolGroupPosition(ThisSheet)
        ' With no group drawn there is no corner, and no offset is saved.
        If StartPointNewGroup IsNot Nothing Then
            ' This is the offset from the new group's minimum corner to the start point. For example,
            ' start (0.100, 0.050) and corner (0.097, 0.046) give (0.003, 0.004); the next run adds it
            ' to the corner found then.
            Dim DiffPoint2D As Point2D = New Point2D()
            DiffPoint2D.X = StartPoint.X - StartPointNewGroup.X
            DiffPoint2D.Y = StartPoint.Y - StartPointNewGroup.Y

            VALRETIATool.ToolOptions.SaveAttributesToSheet(Of Point2D)(ThisSheet, _
                                                "SymColDefault", _
                                                "SymbolPosDiff", _
                                                DiffPoint2D)
        End If

        ToolBase.ReleaseCOM(ThisSheet)
        GReadOptions = Nothing

    End Sub

    ''' <summary>
    ''' Lays items out left to right. After each symbol the cursor sits at insertion X plus width
    ''' plus Gap2, which is one left overhang past where the next left edge should go. Text items
    ''' subtract that overhang before drawing and add it back after, to keep this rule.
    ''' </summary>
    Private Sub CreateSymbolGroup(thisSheet As SolidEdgeDraft_VALRETIA.Sheet, _
                                    GroupUtil As SEGroup, _
                                    DefaultSymbol As SurfFinishSymb, _
                                    colSymbols As Dictionary(Of String, SurfFinishSymb), _
                                    StartPoint As Point2D, _
                                    PlaceholderSymbols As List(Of SurfFinishSymb), _
                                    ShowCommas As Boolean, _
                                    Gap1 As Double, _
                                    Gap2 As Double)

        ' Get the symbol group.
        Dim symbolGroup As SolidEdgeFrameworkSupport_VALRETIA.Group = Nothing

        ' Only this cursor advances; the caller reads StartPoint again after drawing to compute
        ' the saved offset.
        Dim ThisStartPoint As Point2D = New Point2D(StartPoint)
        Dim objSymbolList As List(Of SurfFinishSymb)

        ' The last symbol's width and left overhang (insertion X minus left range edge), and the
        ' last text box's width.
        Dim SymbolWidth, SymbolOverhang, TextWidth As Double

        ' The text's Y offset above the cursor; "=" and "??" sit 0.003 lower.
        Dim TextOffsetY As Double = 0.01

        '' create a new Group
        symbolGroup = GroupUtil.AddGroup(thisSheet)

        ' If the group cannot be added, nothing is drawn.
        If symbolGroup IsNot Nothing Then
            '' add defaultsymbol 
            createSymbolAddtoGroup(thisSheet, symbolGroup, DefaultSymbol, ThisStartPoint, SymbolWidth, SymbolOverhang)
            Dim i, k As Integer
            ' Moves to the default symbol's right edge plus Gap1. For example, insertion 0.100 and
            ' range 0.095 to 0.115 give width 0.020 and overhang 0.005, so the new X is 0.115 +
            ' Gap1.
            ThisStartPoint.X += SymbolWidth - SymbolOverhang + Gap1

            objSymbolList = colSymbols.Values.ToList
            ' Sorting by SurfFinishSymb's default comparison fixes the bracket order regardless of
            ' dictionary order.
            objSymbolList.Sort()
            ' With no remaining symbols, only the default symbol is drawn, without brackets.
            If objSymbolList.Count > 0 Then
                '' add First Bracket 
                createTextBoxAddtoGroup(thisSheet, symbolGroup, "(", 0.0065, ThisStartPoint, TextOffsetY, TextWidth)
                ' The overhang added here is the last one measured. The next symbol's left edge
                ' lands Gap2 after the bracket only if both overhangs are equal.
                ThisStartPoint.X += TextWidth + SymbolOverhang + Gap2

                For i = 0 To objSymbolList.Count - 1
                    'Create symbol
                    createSymbolAddtoGroup(thisSheet, symbolGroup, objSymbolList(i), ThisStartPoint, SymbolWidth, SymbolOverhang)
                    ThisStartPoint.X += SymbolWidth + Gap2

                    thisSheet.Application.DoIdle()

                    'Create Placeholder Symbol
                    If objSymbolList(i).IsPlaceholder Then

                        ' Steps back to the symbol's right edge before the "=" text.
                        ThisStartPoint.X += -SymbolOverhang
                        createTextBoxAddtoGroup(thisSheet, symbolGroup, "=", 0.005, ThisStartPoint, TextOffsetY - 0.003, TextWidth)
                        ThisStartPoint.X += TextWidth + SymbolOverhang + Gap2

                        ' An empty list gets a machining symbol with sampling length "Rz10". It is
                        ' added to the caller's list, so later placeholders in this loop find it
                        ' too.
                        If PlaceholderSymbols.Count = 0 Then
                            PlaceholderSymbols.Add(New SurfFinishSymb())
                            PlaceholderSymbols(0).SurfaceFinishSymbol = SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants.igMachining
                            PlaceholderSymbols(0).SamplingLength = "Rz10"
                        End If

                        For k = 0 To PlaceholderSymbols.Count - 1
                            If objSymbolList(i).PlaceholderKey = PlaceholderSymbols(k).PlaceholderKey Then
                                'Create symbol
                                createSymbolAddtoGroup(thisSheet, symbolGroup, PlaceholderSymbols(k), ThisStartPoint, SymbolWidth, SymbolOverhang)
                                ThisStartPoint.X += SymbolWidth + Gap2
                                Exit For
                            End If
                        Next
                        ' k equals Count only when the loop ran through without a key match; then
                        ' "??" stands in for the value.
                        If k = PlaceholderSymbols.Count Then
                            createTextBoxAddtoGroup(thisSheet, symbolGroup, "??", 0.005, ThisStartPoint, TextOffsetY - 0.003, TextWidth)
                            ThisStartPoint.X += TextWidth + SymbolOverhang + Gap2
                        End If
                    End If

                    ' Commas go only between symbols, never after the last one.
                    If i < objSymbolList.Count - 1 Then
                        '' add Commas
                        If ShowCommas Then
                            ThisStartPoint.X -= SymbolOverhang
                            createTextBoxAddtoGroup(thisSheet, symbolGroup, ",", 0.0065, ThisStartPoint, TextOffsetY, TextWidth)
                            ThisStartPoint.X += SymbolOverhang + TextWidth + Gap2
                        End If
                    End If

                Next i
                '' add Last Bracket 
                ThisStartPoint.X += -SymbolOverhang
                createTextBoxAddtoGroup(thisSheet, symbolGroup, ")", 0.0065, ThisStartPoint, TextOffsetY, TextWidth)
            End If

            ToolBase.ReleaseCOM(symbolGroup)
        End If
    End Sub

    ''' <summary>
    ''' Funktion zum Textbox erzeugen
    ''' </summary>
    ''' <param name="ThisSheet">The sheet to create on</param>
    ''' <param name="oThisGroup">The group for this textbox</param>
    ''' <param name="strTextContent">Text to Create</param>
    ''' <param name="dTextSize">Text size</param>
    ''' <param name="Start">Start Point for the textbox</param>
    ''' <param name="OffsetY">y Offset from the Start Point</param>
    ''' <param name="Width">Returns the width of the just created textbox</param>
    ''' <remarks></remarks>
    Private Sub createTextBoxAddtoGroup(ThisSheet As SolidEdgeDraft_VALRETIA.Sheet, _
                                   oThisGroup As SolidEdgeFrameworkSupport_VALRETIA.Group, _
                                   strTextContent As String, _
                                   dTextSize As Double, _
                                   Start As Point2D, _
                                   OffsetY As Double, _
                                   ByRef Width As Double)

        ' AddToGroup takes a count and an array; only NewTextBoxes(0) is filled and the count is 1.
        Dim NewTextBoxes(0 To 1) As SolidEdgeFrameworkSupport_VALRETIA.TextBox
        Dim Textboxes As SolidEdgeFrameworkSupport_VALRETIA.TextBoxes

        Textboxes = ThisSheet.TextBoxes
        ' Create a new text box
        NewTextBoxes(0) = Textboxes.Add(Start.X, Start.Y + OffsetY, 0)
        NewTextBoxes(0).Edit.UnderLine = False
        NewTextBoxes(0).TextScale = 1
        NewTextBoxes(0).Text = strTextContent
        NewTextBoxes(0).PlacementType = SolidEdgeFrameworkSupport_VALRETIA.TextPlacementTypeConstants.seTextPlacementBaseline
        NewTextBoxes(0).Edit.Font = "Arial"
        NewTextBoxes(0).Edit.TextSize = dTextSize
        ' Position the text box.
        NewTextBoxes(0).SetOrigin(Start.X, Start.Y + OffsetY, 0)

        ' Insert the text box in the group.
        oThisGroup.AddToGroup(1, NewTextBoxes)

        Dim RangeX2, RangeX1, RangeY2, RangeY1 As Double
        ' Measured after text, font and size are set, so Width reflects the final box.
        NewTextBoxes(0).Range(RangeX1, RangeY1, RangeX2, RangeY2)
        Width = RangeX2 - RangeX1

        ToolBase.ReleaseCOM(NewTextBoxes(0))
        ToolBase.ReleaseCOM(Textboxes)

    End Sub

    ''' <summary>
    ''' Funktion zum SurfFinishSymb erzeugen
    ''' </summary>
    ''' <param name="ThisSheet">The Sheet to create on</param>
    ''' <param name="oThisGroup">The Group for this Symbol</param>
    ''' <param name="ThisSymbol">SurfFinishSymb to Create</param>
    ''' <param name="Start">Start Point for Symbol</param>
    ''' <param name="Width">Returns the width of the just created symbol</param>
    ''' <param name="DeltaX">Distance from Start point to left corner </param>
    ''' <remarks></remarks>
    Private Sub createSymbolAddtoGroup(ThisSheet As SolidEdgeDraft_VALRETIA.Sheet, _
                                        oThisGroup As SolidEdgeFrameworkSupport_VALRETIA.Group, _
                                        ThisSymbol As SurfFinishSymb, _
                                        Start As Point2D, _
                                        ByRef Width As Double, _
                                        ByRef DeltaX As Double)

        Dim RangeX1, RangeX2, RangeY1, RangeY2 As Double
        Dim NewPoints(0 To 1) As SolidEdgeFrameworkSupport_VALRETIA.Point2d
        Dim NewSymbols(0 To 1) As SolidEdgeFrameworkSupport_VALRETIA.SurfaceFinishSymbol
        Dim Points As SolidEdgeFrameworkSupport_VALRETIA.Points2d
        Dim Symbols As SolidEdgeFrameworkSupport_VALRETIA.SurfaceFinishSymbols

        Points = ThisSheet.Points2d
        Symbols = ThisSheet.SurfaceFinishSymbols
        ' The symbol is attached by terminator to this point, and the point joins the group too.
        NewPoints(0) = Points.Add(Start.X, Start.Y)
        ' Insert the point in the group.
        oThisGroup.AddToGroup(1, NewPoints)

        NewSymbols(0) = Symbols.AddByTerminator(NewPoints(0), Start.X, Start.Y, 0, True)
        NewSymbols(0).Leader = False

        '' fill data from object
        NewSymbols(0).SurfaceFinishSymbol = ThisSymbol.SurfaceFinishSymbol
        ' A sampling length alone goes to Requirements, and a cutoff alone is written as is. Only
        ' when both are present are they written to their own fields.
        If ThisSymbol.SamplingLength = "" Then
            If ThisSymbol.RoughnessWidthCutOff <> "" Then
                NewSymbols(0).RoughnessWidthCutOff = ThisSymbol.RoughnessWidthCutOff
            End If
        ElseIf ThisSymbol.RoughnessWidthCutOff = "" Then
            NewSymbols(0).Requirements = ThisSymbol.SamplingLength
        Else
            NewSymbols(0).SamplingLength = ThisSymbol.SamplingLength
            NewSymbols(0).RoughnessWidthCutOff = ThisSymbol.RoughnessWidthCutOff
        End If

        ' Empty strings are not written, leaving those fields as created.
        If ThisSymbol.ProductionMethod <> "" Then NewSymbols(0).ProductionMethod = ThisSymbol.ProductionMethod
        If ThisSymbol.MaximumRoughnessValue <> "" Then NewSymbols(0).MaximumRoughnessValue = ThisSymbol.MaximumRoughnessValue
        If ThisSymbol.MinimumRoughnessValue <> "" Then NewSymbols(0).MinimumRoughnessValue = ThisSymbol.MinimumRoughnessValue
        If ThisSymbol.MachiningAllowance <> "" Then NewSymbols(0).MachiningAllowance = ThisSymbol.MachiningAllowance

        NewSymbols(0).SurfaceLaySymbol = ThisSymbol.SurfaceLaySymbol

        ''-- set to defaultGroup Style for all Symbols
        NewSymbols(0).Style.Font = VALRETIATool.ToolOptions.GlobalConfig.Font
        NewSymbols(0).Style.Height = VALRETIATool.ToolOptions.GlobalConfig.TextSize

        ' Insert the symbol in the group.
        oThisGroup.AddToGroup(1, NewSymbols)

        ' Measured after style and group insertion, so width and overhang reflect the configured
        ' font and height.
        NewSymbols(0).Range(RangeX1, RangeY1, RangeX2, RangeY2)

        Width = RangeX2 - RangeX1
        ' For example, Start.X 0.100 and left range edge 0.095 give DeltaX 0.005.
        DeltaX = Start.X - RangeX1

        ToolBase.ReleaseCOM(Points)
        ToolBase.ReleaseCOM(Symbols)

    End Sub
    ''' <summary>
    ''' returns the start point from the Paper size from global options
    ''' </summary>
    ''' <param name="thisSheet">The sheet</param>
    ''' <returns>The start point</returns>
    ''' <remarks></remarks>
    Public Function getStartPointFromPaperSize(thisSheet As SolidEdgeDraft_VALRETIA.Sheet) As Point2D
        ' If no entry matches the sheet size or the lookup throws, the point is returned with its
        ' coordinates unset.
        Dim ThisStartPoint As Point2D = New Point2D()
        Dim ThisSheetSetup As SolidEdgeDraft_VALRETIA.SheetSetup

        ThisSheetSetup = thisSheet.SheetSetup

        Try
            Dim objStartPoint As ToolGlobalPreferences.PaperSizeStartPoint
            With ThisSheetSetup
                objStartPoint = VALRETIATool.ToolOptions.GlobalConfig.StartPos.LookupByPaperSize(.SheetSizeOption)
                If objStartPoint IsNot Nothing Then
                    ThisStartPoint.X = objStartPoint.StartX
                    ThisStartPoint.Y = objStartPoint.StartY
                End If
            End With
        Catch ex As Exception

        Finally
            ToolBase.ReleaseCOM(ThisSheetSetup)
        End Try
        Return ThisStartPoint
    End Function

End Module
