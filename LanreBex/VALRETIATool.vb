Imports System.Globalization
Imports System.IO
Imports VALRETIA.Framework.Text

''' <summary>
''' The tool's shared state: the host application, the global settings from the settings file beside
''' the tool, the texts in the UI language (EN where there is no file for it) and the header
''' translations. Set up once.
''' </summary>
Friend Module VALRETIATool

    Friend SEApplication As SolidEdgeFramework_VALRETIA.Application
    Friend ToolOptions As ToolOptions(Of TolTablePreferences)
    Friend ToolNls As NLS
    Friend MyTranslations As LangTranslations

    Friend Sub Init(Application As SolidEdgeFramework_VALRETIA.Application)
        SEApplication = Application
        If ToolOptions IsNot Nothing Then Exit Sub

        Dim Folder As String = Path.GetDirectoryName(GetType(VALRETIATool).Assembly.Location)
        ToolOptions = New ToolOptions(Of TolTablePreferences)(Path.Combine(Folder, "LanreBex.Options.xml"))
        Dim Source As String = ToolBase.GetLanguageSource(Folder)
        Dim Language As String = CultureInfo.CurrentUICulture.TwoLetterISOLanguageName.ToUpperInvariant()
        If Not File.Exists(Path.Combine(Source, "ClsTab_" & Language & ".txt")) Then Language = "EN"
        ToolNls = New NLS("ClsTab", Language, Source)
        MyTranslations = New LangTranslations(Source)
    End Sub

End Module
