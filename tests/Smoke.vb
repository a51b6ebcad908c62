Imports Xunit
Imports SolidEdgeFramework_VALRETIA

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class Smoke
    <Fact>
    Public Sub Table()
        Dim App As New Application
        Dim Draft = Example.Program.SampleDraft(App)
        Dim Cmd As New LanreBex.CommandHandler(App)
        Cmd.DrawTable()
        Console.WriteLine(My.Application.Info.DirectoryPath)
        Assert.Equal("Maß", Draft.ActiveSheet.TextBoxes.Item(1).Text)
    End Sub
End Class
