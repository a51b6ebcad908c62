Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports Form = System.Windows.Forms.Form
Imports Application = System.Windows.Forms.Application
Imports Xunit
Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA

' The tools keep their state in modules, so the tests run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Helpers

    ''' <summary>The example's sample draft on a new stand-in Application, with the UI in English.</summary>
    Friend Function NewDraft() As DraftDocument
        Thread.CurrentThread.CurrentUICulture = CultureInfo.InvariantCulture
        Return Example.Program.SampleDraft(New SolidEdgeFramework_VALRETIA.Application)
    End Function

    Friend Function TempSettingsFile() As String
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
    End Function

    ''' <summary>Runs Answer on the next dialog of type T once it is shown.</summary>
    Friend Sub AnswerDialog(Of T As Form)(Answer As Action(Of T))
        Dim Handler As EventHandler = Nothing
        Handler = Sub(sender, e)
                      Dim Dialog As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                      If Dialog Is Nothing Then Return
                      RemoveHandler Application.Idle, Handler
                      Answer(Dialog)
                  End Sub
        AddHandler Application.Idle, Handler
    End Sub

    ''' <summary>What a group or text box shows: a symbol's roughness, a text box's text.</summary>
    Friend Function Shown(Obj As GraphicObject) As String
        If TypeOf Obj Is TextBox Then Return DirectCast(Obj, TextBox).Text
        Dim Symbol As SurfaceFinishSymbol = TryCast(Obj, SurfaceFinishSymbol)
        If Symbol Is Nothing Then Return Nothing
        Return Symbol.Requirements & Symbol.SamplingLength & If(Symbol.ProductionMethod = "", "", " " & Symbol.ProductionMethod)
    End Function

    Friend Function FindGroup(Sheet As Sheet, Name As String) As Group
        For i As Integer = 1 To Sheet.Groups.Count
            If Sheet.Groups.Item(i).UserDefinedName = Name Then Return Sheet.Groups.Item(i)
        Next
        Return Nothing
    End Function

    ''' <summary>The texts and symbols of a group in their order, points left out.</summary>
    Friend Function GroupTexts(Group As Group) As String()
        Return Enumerable.Range(1, Group.Count).Select(Function(i) Shown(Group.Item(i))).Where(Function(t) t IsNot Nothing).ToArray()
    End Function

End Module

Friend Module TableHelpers

    Friend Function Boxes(Source As TextBoxes) As IEnumerable(Of TextBox)
        Return Enumerable.Range(1, Source.Count).Select(Function(i) Source.Item(i)).ToList()
    End Function

    ''' <summary>The texts of the boxes row by row from the top, each row from the left.</summary>
    Friend Function Rows(Source As IEnumerable(Of TextBox)) As String()
        Return Source.GroupBy(Function(b) Math.Round(b.Y, 6)).OrderByDescending(Function(g) g.Key).
            Select(Function(g) String.Join(" | ", g.OrderBy(Function(b) b.X).Select(Function(b) b.Text.Replace(vbLf, " ")))).ToArray()
    End Function

    ''' <summary>Left, bottom, right and top of the boxes, in mm.</summary>
    Friend Function Extent(Source As IEnumerable(Of TextBox)) As Double()
        Return {Source.Min(Function(b) b.X), Source.Min(Function(b) b.Y), Source.Max(Function(b) b.X + b.Width),
                Source.Max(Function(b) b.Y + b.Height)}.Select(Function(v) Math.Round(v * 1000, 2)).ToArray()
    End Function

End Module
