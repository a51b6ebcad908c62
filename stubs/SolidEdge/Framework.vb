' Stand-in for the Solid Edge host: application, units, documents' custom properties and attribute sets.
Imports System.Globalization
Imports System.IO
Imports SolidEdgeConstants_VALRETIA

Namespace SolidEdgeFramework_VALRETIA

    Public Class Application
        Public Property ActiveDocument As Object
        Public Property ScreenUpdating As Boolean = True

        Public Sub DoIdle()
        End Sub

        ''' <summary>igClassesFile gives the classes file shipped beside this stand-in.</summary>
        Public Sub GetGlobalParameter(Parameter As ApplicationGlobalConstants, ByRef Value As Object)
            If Parameter = ApplicationGlobalConstants.igClassesFile Then
                Value = Path.Combine(Path.GetDirectoryName(GetType(Application).Assembly.Location), "ISO286Classes.txt")
            End If
        End Sub
    End Class

    ''' <summary>A model document (part or assembly) with its custom properties.</summary>
    Public Class SolidEdgeDocument
        Public ReadOnly Property CustomProperties As New Dictionary(Of String, String)
    End Class

    Public Class UnitOfMeasure
        Public Property Units As Integer = DistanceUnitConstants.igUnitMillimeter
    End Class

    ''' <summary>The document's units; lengths are passed in metres.</summary>
    Public Class UnitsOfMeasure
        Private ReadOnly _Items As New Dictionary(Of UnitTypeConstants, UnitOfMeasure)

        Public ReadOnly Property Item(UnitType As UnitTypeConstants) As UnitOfMeasure
            Get
                If Not _Items.ContainsKey(UnitType) Then _Items(UnitType) = New UnitOfMeasure
                Return _Items(UnitType)
            End Get
        End Property

        Private Shared ReadOnly UnitNames As New Dictionary(Of String, Double) From {{"mm", 0.001}, {"m", 1}, {"in", 0.0254}}

        Private Function UnitName(UnitType As UnitTypeConstants) As String
            Select Case Item(UnitType).Units
                Case DistanceUnitConstants.igUnitMeter : Return "m"
                Case DistanceUnitConstants.igUnitInch : Return "in"
                Case Else : Return "mm"
            End Select
        End Function

        ''' <summary>Metres as text in the unit, e.g. 0.297 gives "297 mm".</summary>
        Public Function FormatUnit(UnitType As UnitTypeConstants, Value As Double) As Object
            Dim Name As String = UnitName(UnitType)
            Return (Value / UnitNames(Name)).ToString("0.###", CultureInfo.InvariantCulture) & " " & Name
        End Function

        ''' <summary>Text in the unit, or with its own unit name, back to metres.</summary>
        Public Function ParseUnit(UnitType As UnitTypeConstants, Text As String) As Double
            Dim Name As String = UnitName(UnitType)
            Text = Text.Trim()
            For Each Unit In UnitNames.Keys
                If Text.EndsWith(Unit) AndAlso Not Char.IsLetter(Text(Text.Length - Unit.Length - 1)) Then
                    Name = Unit
                    Text = Text.Substring(0, Text.Length - Unit.Length)
                    Exit For
                End If
            Next
            Return Double.Parse(Text.Replace(","c, "."c), CultureInfo.InvariantCulture) * UnitNames(Name)
        End Function
    End Class

    ''' <summary>A named set of named text attributes.</summary>
    Public Class AttributeSet
        Inherits Dictionary(Of String, String)
        Public Property Name As String
    End Class

    ''' <summary>The attribute sets of an object, by name.</summary>
    Public Class AttributeSets
        Private ReadOnly _Sets As New List(Of AttributeSet)

        Public ReadOnly Property Count As Integer
            Get
                Return _Sets.Count
            End Get
        End Property

        ''' <summary>The set of that name, Nothing when absent.</summary>
        Public Function Item(Name As String) As AttributeSet
            Return _Sets.Find(Function(s) s.Name = Name)
        End Function

        Public Function Add(Name As String) As AttributeSet
            Dim NewSet As New AttributeSet With {.Name = Name}
            _Sets.Add(NewSet)
            Return NewSet
        End Function

        Public Sub Remove(Name As String)
            _Sets.Remove(Item(Name))
        End Sub
    End Class

End Namespace
