''' <summary>
''' The tool's start: the host creates it with its Application and calls its commands, which work on
''' the active sheet of the active draft document.
''' </summary>
Public Class CommandHandler

    Friend SETable As New SE_Table

    Public Sub New(Application As SolidEdgeFramework_VALRETIA.Application)
        VALRETIATool.Init(Application)
    End Sub

    ''' <summary>
    ''' Draws (or redraws) the tolerance table with the settings kept with the sheet, else with the
    ''' global settings, and keeps them where they were found (on the sheet unless on its background).
    ''' </summary>
    Public Sub DrawTable()
        InitObjects(Me)
        If IsSheetAllowedForPMTable() Then
            Dim SaveLocation As PasTabSaveLocation
            Dim Preferences As TolTablePreferences = GetSavedPassTabAttributes(SaveLocation)
            If Preferences Is Nothing Then Preferences = VALRETIATool.ToolOptions.GlobalConfig.ShallowCopy()
            Dim TabAttributes As New TolTableProperties With {.TablePreferences = Preferences, .SelectPosWPF = Preferences.SelectPos}
            PasTab_Zeichnen(Me, TabAttributes, Nothing)
            SavePassTabAttributes(Preferences, SaveLocation = PasTabSaveLocation.OnBackgroundSheet)
        End If
        ReleaseObjects()
    End Sub

    ''' <summary>Deletes the table from the sheet and its background, and the settings kept on the sheet.</summary>
    Public Sub DeleteTable()
        InitObjects(Me)
        Delete_PasTab(Me)
        ClearWorkingPassTabAttributes()
        ReleaseObjects()
    End Sub

    ''' <summary>The background's name and the sheet's size in the document's units.</summary>
    Public Function DraftInfo() As String
        InitObjects(Me)
        DraftInfo = GetDraftInfo(Me)
        ReleaseObjects()
    End Function

    ''' <summary>Shows the global settings; OK saves them to the settings file.</summary>
    Public Sub ShowOptions()
        VALRETIATool.ToolOptions.ShowDialog()
    End Sub

End Class
