''' <summary>
''' The tool's start: the host creates it with its Application and calls its commands, which work on
''' the active draft document.
''' </summary>
Public Class CommandHandler

    Public Sub New(Application As SolidEdgeFramework_VALRETIA.Application)
        VALRETIATool.Init(Application)
    End Sub

    ''' <summary>
    ''' Draws the summary group of the active sheet's surface finish symbols. The default symbol and
    ''' the placeholder definitions come from the 3D model's properties or from the user, as the
    ''' settings say; a model that cannot give them ends the command or falls back to the user.
    ''' </summary>
    Public Sub CollectSymbols()
        Dim Draft As SolidEdgeDraft_VALRETIA.DraftDocument = VALRETIATool.SEApplication.ActiveDocument
        Dim Config As ToolGlobalPreferences = VALRETIATool.ToolOptions.GlobalConfig
        Dim DefaultText As String = ""
        Dim Placeholders As List(Of String) = Nothing
        Dim ErrorMessage As String = ""
        Dim IsAsmLink As Boolean
        Dim Interactive As Boolean = Config.DataSourceForGeneralData = ToolGlobalPreferences.GeneralDataSource.Interactive

        If Not Interactive Then
            If Not IsModelLinkOK(Draft, Config, VALRETIATool.ToolNls, True, IsAsmLink, ErrorMessage) Then
                If Config.DataSourceStopAtModelError Then Exit Sub
                Interactive = True
            ElseIf IsAsmLink Then
                Interactive = True
            Else
                getPartInfos(Draft, Config, VALRETIATool.ToolNls, DefaultText, Placeholders, ErrorMessage)
            End If
        End If

        Dim DefaultSymbol As SurfFinishSymb
        If Interactive Then
            Using Dialog As New FormDefaultSymbol(Config, VALRETIATool.ToolNls)
                DefaultSymbol = Dialog.AskDefaultSymbol()
            End Using
            If DefaultSymbol Is Nothing Then Exit Sub
            Placeholders = Config.ListPlaceholderDefinitions
        Else
            DefaultSymbol = SurfFinishSymb.GetSymbolsForPlaceholders(New List(Of String) From {DefaultText})(0)
        End If

        DrawSymbolsOnActiveSheet(Draft, DefaultSymbol, Placeholders)
    End Sub

    ''' <summary>Shows the global settings; OK saves them to the settings file.</summary>
    Public Sub ShowOptions()
        VALRETIATool.ToolOptions.ShowDialog()
    End Sub

End Class
