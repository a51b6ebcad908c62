Imports System.Runtime.CompilerServices

Friend Module PaperSizeLookup

    ''' <summary>The list's start point for that paper size, or Nothing.</summary>
    <Extension()>
    Friend Function LookupByPaperSize(StartPos As List(Of ToolGlobalPreferences.PaperSizeStartPoint),
                                      Size As ToolGlobalPreferences.PaperSize) As ToolGlobalPreferences.PaperSizeStartPoint
        Return StartPos.Find(Function(Entry) Entry.SizeName = Size)
    End Function

End Module
