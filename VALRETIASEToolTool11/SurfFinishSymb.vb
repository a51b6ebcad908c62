Imports System.Text.RegularExpressions

''' <summary>
''' A surface finish symbol's values as plain text. As in the simplified symbols of drawings, a
''' symbol whose roughness is empty or one letter is a placeholder for a symbol defined elsewhere.
''' </summary>
Friend Class SurfFinishSymb
    Implements IComparable(Of SurfFinishSymb)

    Public SurfaceFinishSymbol As SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants
    Public SamplingLength As String = ""
    Public RoughnessWidthCutOff As String = ""
    Public ProductionMethod As String = ""
    Public MaximumRoughnessValue As String = ""
    Public MinimumRoughnessValue As String = ""
    Public MachiningAllowance As String = ""
    Public SurfaceLaySymbol As Integer
    Public IsPlaceholder As Boolean
    ''' <summary>The placeholder's letter ("" for an empty one), or the letter a definition is for.</summary>
    Public PlaceholderKey As String = ""
    Private _HasValues As Boolean

    ''' <summary>
    ''' Copies a sheet symbol. Drawing writes a sampling length alone to Requirements, so it is read
    ''' from there when SamplingLength is empty.
    ''' </summary>
    Public Sub ReadValues(Symbol As SolidEdgeFrameworkSupport_VALRETIA.SurfaceFinishSymbol)
        SurfaceFinishSymbol = Symbol.SurfaceFinishSymbol
        _HasValues = True
        SamplingLength = If(Symbol.SamplingLength <> "", Symbol.SamplingLength, Symbol.Requirements)
        RoughnessWidthCutOff = Symbol.RoughnessWidthCutOff
        ProductionMethod = Symbol.ProductionMethod
        MaximumRoughnessValue = Symbol.MaximumRoughnessValue
        MinimumRoughnessValue = Symbol.MinimumRoughnessValue
        MachiningAllowance = Symbol.MachiningAllowance
        SurfaceLaySymbol = Symbol.SurfaceLaySymbol
        IsPlaceholder = SamplingLength = "" OrElse (SamplingLength.Length = 1 AndAlso Char.IsLetter(SamplingLength(0)))
        PlaceholderKey = If(IsPlaceholder, SamplingLength, "")
    End Sub

    ''' <summary>
    ''' Machining symbols from definitions such as "(x)Ra6.3" (for placeholder x, roughness Ra6.3)
    ''' and "Rz10" (for the empty placeholder).
    ''' </summary>
    Public Shared Function GetSymbolsForPlaceholders(Definitions As List(Of String)) As List(Of SurfFinishSymb)
        Dim Symbols As New List(Of SurfFinishSymb)
        For Each Definition As String In Definitions
            Dim Parts As Match = Regex.Match(Definition.Trim(), "^(?:\((\w)\))?\s*(.*)$")
            Symbols.Add(New SurfFinishSymb With {
                .SurfaceFinishSymbol = SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants.igMachining,
                .PlaceholderKey = Parts.Groups(1).Value,
                .SamplingLength = Parts.Groups(2).Value})
        Next
        Return Symbols
    End Function

    ''' <summary>Equal for symbols that show the same; "" when nothing was read.</summary>
    Public Function Key() As String
        If Not _HasValues Then Return ""
        Return String.Join("|", SamplingLength, RoughnessWidthCutOff, ProductionMethod, MaximumRoughnessValue,
                           MinimumRoughnessValue, MachiningAllowance, CInt(SurfaceFinishSymbol), SurfaceLaySymbol)
    End Function

    Public Function CompareTo(Other As SurfFinishSymb) As Integer Implements IComparable(Of SurfFinishSymb).CompareTo
        Return String.CompareOrdinal(Key(), Other.Key())
    End Function

End Class
