' Gathers a sheet's surface finish symbols into a dictionary keyed by each symbol's Key(), which
' the drawing code then lays out. getSymbols walks the sheet's symbol collection and converts each
' symbol to a SurfFinishSymb. It drops non-placeholder symbols whose sampling length or production
' method matches any exclusion pattern from the options, and it keeps the first symbol for each
' non-empty key. The two Exclude functions treat each list entry as a regular expression that may
' match anywhere in the field.
Imports System.Text.RegularExpressions

Friend Module ModuleSurfSymbols

    Friend Function getSymbols(oSheet As SolidEdgeDraft_VALRETIA.Sheet, _
                                GOptions As ToolGlobalPreferences) _
                                                            As Dictionary(Of String, SurfFinishSymb)
        Dim oSSymbol As SurfFinishSymb = Nothing
        Dim SurfaceFinishSymbols As SolidEdgeFrameworkSupport_VALRETIA.SurfaceFinishSymbols
        Dim SheetSymbol As SolidEdgeFrameworkSupport_VALRETIA.SurfaceFinishSymbol
        Dim AllOberflaechenSymbole As New Dictionary(Of String, SurfFinishSymb)

        ''-- Oberflächensymbole holen
        ' =====================================================================
        ' Collect up the SurfaceFinishSymbols in the Sheet
        ' =====================================================================
        SurfaceFinishSymbols = oSheet.SurfaceFinishSymbols

        Try
            Dim sSymbolKey As String = Nothing

            ' The COM collection is 1-based.
            For idxSymbol As Integer = 1 To SurfaceFinishSymbols.Count

                SheetSymbol = SurfaceFinishSymbols.Item(idxSymbol)

                ''' prechecks
                If SheetSymbol IsNot Nothing Then
                    ' If ReadValues throws, the partly filled oSSymbol is skipped.
                    Try
                        ''-- read the symbol data to a SurfceFinishSymbol (= a simplefied Object)
                        oSSymbol = New SurfFinishSymb
                        oSSymbol.ReadValues(SheetSymbol)
                    Catch ex As Exception
                        ' Continue For leaves through the Finally block, so SheetSymbol is still
                        ' released for a symbol that failed to read.
                        Continue For
                    Finally
                        ToolBase.ReleaseCOM(SheetSymbol)
                    End Try

                    ''-- és nincs olyanról szó, amelyet el kell hagyni?
                    If oSSymbol.IsPlaceholder OrElse _
                        Not ExcludeSymbolByRoughness(oSSymbol, GOptions.ListSurfaceRoughnessExcludes) And Not _
                        ExcludeSymbolByProductionMethod(oSSymbol, GOptions.ListProductionMethodExcludes) Then

                        ' The test above groups as IsPlaceholder OrElse (both exclusion checks
                        ' false). Because And does not short-circuit, both exclusion checks run
                        ' for every non-placeholder symbol.
                        sSymbolKey = oSSymbol.Key()
                        ' Duplicate keys keep the first symbol seen, and empty keys are dropped.
                        ' Example: two identical symbols on a sheet yield one entry.
                        If sSymbolKey <> "" And Not AllOberflaechenSymbole.ContainsKey(sSymbolKey) Then
                            AllOberflaechenSymbole.Add(sSymbolKey, oSSymbol)
                        End If

                    End If

                End If  '' test if SheetSymbol is nothing
            Next
        Catch
        Finally
            ' The outer Catch swallows errors, so a failure part-way through returns the symbols
            ' collected so far, and the collection is released either way.
            ToolBase.ReleaseCOM(SurfaceFinishSymbols)
        End Try

        Return AllOberflaechenSymbole
    End Function

    Private Function ExcludeSymbolByProductionMethod(ByVal ThisSymbol As SurfFinishSymb, _
                                                     ExcludeList As List(Of String)) As Boolean
        Dim bResult As Boolean = False

        For Each ThisText As String In ExcludeList
            ' Regex.Match finds the pattern anywhere in the text, and an empty pattern matches
            ' every symbol.
            Dim matchproduction As Match = Regex.Match(ThisSymbol.ProductionMethod, ThisText)
            If matchproduction.Success Then
                bResult = True
                Exit For
            End If
        Next

        Return bResult

    End Function

    Private Function ExcludeSymbolByRoughness(ByVal ThisSymbol As SurfFinishSymb, _
                                                     ExcludeList As List(Of String)) As Boolean
        Dim bResult As Boolean = False

        For Each ThisText As String In ExcludeList
            ' Example: the pattern "Rz" excludes a symbol with sampling length "Rz10".
            Dim matchRoughness As Match = Regex.Match(ThisSymbol.SamplingLength, ThisText)
            If matchRoughness.Success Then
                bResult = True
                Exit For
            End If
        Next

        Return bResult

    End Function

End Module
