' The host's part, done by hand: the stand-in Application with a sample draft, the commands named on
' the command line run through each tool's CommandHandler, and what then stands on the sheet.
Imports System.Globalization
Imports SolidEdgeConstants_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA

Public Module Program

    Public Sub Main(Args As String())
        Dim App As New Application
        Dim Draft As DraftDocument = SampleDraft(App)
        ' Both handlers get the same App, and each tool's Init keeps it in that tool's own module.
        Dim Symbols As New VALRETIA.SETool.Tool11.CommandHandler(App)
        Dim Table As New LanreBex.CommandHandler(App)

        ' Commands run in the order given, all on the same draft, so "table move table" draws,
        ' moves and then redraws. The sheet is printed after every command, even an unknown one.
        For Each Command As String In Args
            Console.WriteLine("== " & Command)
            Select Case Command
                Case "symbols" : Symbols.CollectSymbols()
                Case "table" : Table.DrawTable()
                Case "info" : Console.WriteLine(Table.DraftInfo())
                Case "delete" : Table.DeleteTable()
                ' The two tools' settings dialogs open one after the other, each saving its own
                ' settings file.
                Case "options"
                    Symbols.ShowOptions()
                    Table.ShowOptions()
                Case "move"
                    ' The user drags every group 50 mm right and 20 mm up.
                    For i As Integer = 1 To Draft.ActiveSheet.Groups.Count
                        ' Move takes metres, so 0.05 and 0.02 are 50 mm and 20 mm.
                        Draft.ActiveSheet.Groups.Item(i).Move(0.05, 0.02)
                    Next
                Case Else : Console.WriteLine("unknown command; use symbols, table, info, delete, options, move")
            End Select
            PrintSheet(Draft.ActiveSheet)
        Next
    End Sub

    ''' <summary>
    ''' An A3 wide working sheet whose background holds a border, with surface finish symbols,
    ''' dimensions, a layer "EN" and a link to a part holding the default symbol and a placeholder.
    ''' </summary>
    Public Function SampleDraft(App As Application) As DraftDocument
        Dim Draft As New DraftDocument(App)
        ' CollectSymbols reads the draft from the application's ActiveDocument, so the draft must
        ' be set there before any command runs.
        App.ActiveDocument = Draft
        Dim Background As Sheet = Draft.AddSheet("A3-Background", SheetSectionTypeConstants.igBackgroundSection)
        Dim Border As Lines2d = Background.Lines2d
        ' The four lines form a rectangle from (0.02, 0.01) to (0.41, 0.287) m. Placing the table
        ' from the border uses that rectangle rather than the whole sheet, so its top left corner
        ' is at (20, 287) mm.
        Border.AddBy2Points(0.02, 0.01, 0.41, 0.01)
        Border.AddBy2Points(0.41, 0.01, 0.41, 0.287)
        Border.AddBy2Points(0.41, 0.287, 0.02, 0.287)
        Border.AddBy2Points(0.02, 0.287, 0.02, 0.01)

        Dim Sheet As Sheet = Draft.AddSheet("Sheet1", SheetSectionTypeConstants.igWorkingSection)
        ' GetAutoDockPosition reads the border lines only when the background is set and visible.
        ' Without both, it uses the sheet's own size.
        Sheet.Background = Background
        Sheet.BackgroundVisible = True
        Sheet.Layers.Add("EN")

        ' AddSymbol writes only Requirements, which ReadValues uses when SamplingLength is empty.
        ' So "" and the single letter "x" read as placeholders, and the other three read as real
        ' symbols.
        AddSymbol(Sheet, 0.1, 0.2, "", "")
        AddSymbol(Sheet, 0.15, 0.2, "x", "")
        AddSymbol(Sheet, 0.2, 0.2, "Ra 1,6", "")
        AddSymbol(Sheet, 0.25, 0.2, "Rz 25", "geschliffen/ground")
        AddSymbol(Sheet, 0.3, 0.2, "WN238", "")

        ' Values are in metres. The dimensions cover no tolerance, a tolerance pair and two
        ' tolerance classes, so the table filter has each kind to choose from.
        Sheet.Dimensions.Add(0.02)
        With Sheet.Dimensions.Add(0.03)
            .UpperTolerance = 0.0001
            .LowerTolerance = -0.00005
        End With
        Sheet.Dimensions.Add(0.04).ToleranceClass = "H7"
        Sheet.Dimensions.Add(0.025).ToleranceClass = "H7/g6"

        Dim Part As New SolidEdgeDocument
        Part.CustomProperties("Surfaces") = "Ra 3,2"
        ' This is in the form that GetSymbolsForPlaceholders parses: "(x)Ra6.3" gives key "x" and
        ' sampling length "Ra6.3".
        Part.CustomProperties("GeneralSymbol") = "(x)Ra6.3"
        Draft.ModelLinks.Add(Part, ModelLinkTypeConstants.igPartModel)
        Return Draft
    End Function

    Private Sub AddSymbol(Sheet As Sheet, X As Double, Y As Double, Roughness As String, ProductionMethod As String)
        Dim Symbol As SurfaceFinishSymbol = Sheet.SurfaceFinishSymbols.AddByTerminator(Sheet.Points2d.Add(X, Y), X, Y, 0, True)
        Symbol.SurfaceFinishSymbol = DimSurfTextureSymTypeConstants.igMachining
        Symbol.Requirements = Roughness
        Symbol.ProductionMethod = ProductionMethod
    End Sub

    Private Sub PrintSheet(Sheet As Sheet)
        For i As Integer = 1 To Sheet.Groups.Count
            Dim Group As Group = Sheet.Groups.Item(i)
            Console.WriteLine("group " & Group.UserDefinedName)
            For j As Integer = 1 To Group.Count
                Dim Text As String = Describe(Group.Item(j))
                If Text IsNot Nothing Then Console.WriteLine("  " & Text)
            Next
        Next
        For i As Integer = 1 To Sheet.TextBoxes.Count
            Console.WriteLine(Describe(Sheet.TextBoxes.Item(i)))
        Next
    End Sub

    ''' <summary>A text box or symbol with its texts, position in mm and layer; Nothing for other objects.</summary>
    Private Function Describe(Obj As GraphicObject) As String
        Dim Text As String
        If TypeOf Obj Is TextBox Then
            ' Line breaks become " / " so each object prints on one line.
            Text = "text   '" & DirectCast(Obj, TextBox).Text.Replace(vbLf, " / ") & "'"
        ElseIf TypeOf Obj Is SurfaceFinishSymbol Then
            With DirectCast(Obj, SurfaceFinishSymbol)
                ' Empty fields are dropped, so a symbol holding only Requirements prints just that
                ' text.
                Text = "symbol '" & String.Join(" ", { .Requirements, .SamplingLength, .RoughnessWidthCutOff, .ProductionMethod}.Where(Function(t) t <> "")) & "'"
            End With
        Else
            Return Nothing
        End If
        ' Metres times 1000 give mm, so X 0.1 prints as 100.0. The invariant culture keeps a
        ' decimal point, and {0,-40} pads the text to 40 characters, left-aligned.
        Return String.Format(CultureInfo.InvariantCulture, "{0,-40} at ({1:0.0}, {2:0.0}) mm on {3}", Text, Obj.X * 1000, Obj.Y * 1000, Obj.Layer)
    End Function

End Module
