Imports System.Globalization
Imports System.IO

''' <summary>
''' The tool's shared state: the host application, the global settings from the settings file beside
''' the tool, and the texts in the UI language (EN where there is no file for it). Set up once.
''' </summary>
Friend Module VALRETIATool

    Friend SEApplication As SolidEdgeFramework_VALRETIA.Application
    Friend ToolOptions As ToolOptions(Of ToolGlobalPreferences)
    Friend ToolNls As VALRETIA.Framework.Text.NLS

    Friend Sub Init(Application As SolidEdgeFramework_VALRETIA.Application)
        SEApplication = Application
        If ToolOptions IsNot Nothing Then Exit Sub

        Dim Folder As String = Path.GetDirectoryName(GetType(VALRETIATool).Assembly.Location)
        ToolOptions = LoadOptions(Path.Combine(Folder, "VALRETIASEToolTool11.Options.xml"))
        Dim Source As String = ToolBase.GetLanguageSource(Folder)
        Dim Language As String = CultureInfo.CurrentUICulture.TwoLetterISOLanguageName.ToUpperInvariant()
        If Not File.Exists(Path.Combine(Source, "SymbCol_" & Language & ".txt")) Then Language = "EN"
        ToolNls = New VALRETIA.Framework.Text.NLS("SymbCol", Language, Source)
    End Sub

    ''' <summary>
    ''' The options of the settings file. A file in the old format (root SymbColectionProperties0)
    ''' gives the defaults, upgraded with its values.
    ''' </summary>
    Friend Function LoadOptions(SettingsFile As String) As ToolOptions(Of ToolGlobalPreferences)
        Dim Options As New ToolOptions(Of ToolGlobalPreferences)(SettingsFile)
        Dim OldConfig As ToolGlobalPreferences0 = Options.ReadFile(Of ToolGlobalPreferences0)()
        If OldConfig IsNot Nothing Then Options.GlobalConfig.UpgradeFromPreviousVersion(OldConfig)
        Return Options
    End Function

End Module
