' Replacement for the VALRETIA tool framework: attributes, layers, document properties and the
' tolerance information of dimensions, worked out on the host's objects.
Imports System.Globalization
Imports System.IO
Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA

Namespace VALRETIA.SolidEdge

    ''' <summary>The attribute set named AttributeListName on any object that has AttributeSets.</summary>
    Public Class SEAttributes
        Public Property AttributeListName As String

        Private Function GetSet(Obj As Object, Create As Boolean) As AttributeSet
            Dim Sets As AttributeSets = Obj.AttributeSets
            Dim Found As AttributeSet = Sets.Item(AttributeListName)
            If Found Is Nothing AndAlso Create Then Found = Sets.Add(AttributeListName)
            Return Found
        End Function

        Public Function AttributesCount(Obj As Object) As Integer
            Dim Found As AttributeSet = GetSet(Obj, False)
            Return If(Found Is Nothing, 0, Found.Count)
        End Function

        ''' <summary>The attribute's text, "" when absent.</summary>
        Public Function GetAttributeByName(Obj As Object, Name As String) As String
            Dim Found As AttributeSet = GetSet(Obj, False)
            Return If(Found IsNot Nothing AndAlso Found.ContainsKey(Name), Found(Name), "")
        End Function

        Public Sub SetAttributeByName(Obj As Object, Name As String, Value As String)
            GetSet(Obj, True)(Name) = Value
        End Sub

        Public Sub DeleteAttributeByName(Obj As Object, Name As String)
            GetSet(Obj, False)?.Remove(Name)
        End Sub

        ''' <summary>Id is the attribute's 1-based position in the set.</summary>
        Public Function IsAttributePresent(Obj As Object, Name As String, ByRef Id As Integer) As Boolean
            Dim Found As AttributeSet = GetSet(Obj, False)
            Id = If(Found Is Nothing, 0, Found.Keys.ToList().IndexOf(Name) + 1)
            Return Id > 0
        End Function
    End Class

End Namespace

Namespace VALRETIA.SolidEdge.Draft

    ''' <summary>A layer kept by its name.</summary>
    Public Class MyDraftLayer
        Public Property Name As String
    End Class

    ''' <summary>Looks up, adds and activates layers by name; PushLayers keeps the sheet's active layer
    ''' and PopLayers activates it again (the first one pushed stays kept).</summary>
    Public Class SE_Layers(Of T As {MyDraftLayer, New})
        Private ReadOnly _Sheet As Sheet
        Private ReadOnly _Kept As New Stack(Of T)

        Public Sub New(Sheet As Sheet)
            _Sheet = Sheet
        End Sub

        Public Function LookupByName(Sheet As Sheet, Name As String) As Layer
            For i As Integer = 1 To Sheet.Layers.Count
                If Sheet.Layers.Item(i).Name = Name Then Return Sheet.Layers.Item(i)
            Next
            Return Nothing
        End Function

        Public Function Add(Sheet As Sheet, Name As String) As Layer
            Return Sheet.Layers.Add(Name)
        End Function

        Public Function ActivateLayer(Sheet As Sheet, Name As String) As Boolean
            Dim Found As Layer = LookupByName(Sheet, Name)
            If Found IsNot Nothing Then Found.Activate()
            Return Found IsNot Nothing
        End Function

        Public Sub PushLayers()
            If _Sheet IsNot Nothing Then _Kept.Push(New T With {.Name = _Sheet.Layers.Active.Name})
        End Sub

        Public Sub PopLayers(Sheet As Sheet)
            If _Kept.Count > 0 Then ActivateLayer(Sheet, If(_Kept.Count > 1, _Kept.Pop(), _Kept.Peek()).Name)
        End Sub
    End Class

End Namespace

Namespace VALRETIA.SolidEdge.Basic

    Public Class SEProperties
        ''' <summary>The document's custom property as text, "" when absent.</summary>
        Public Shared Function GetDocCustomProperty(Document As SolidEdgeDocument, Name As String) As String
            Dim Value As String = Nothing
            If Document IsNot Nothing AndAlso Document.CustomProperties.TryGetValue(Name, Value) Then Return Value
            Return ""
        End Function
    End Class

    ''' <summary>A dimension's nominal value in mm.</summary>
    Public Class SEDimInfo
        Public Shared ValueDecimals As Integer = 2
        Public Shared ShowTrailingZeros As Boolean = True
        Public ReadOnly Value As Double

        Public Sub New(Dimension As Dimension)
            Value = Dimension.Value * 1000
        End Sub

        Public ReadOnly Property DimValueDisplayed As String
            Get
                Return FormatNumber(Value, ValueDecimals, ShowTrailingZeros)
            End Get
        End Property

        Protected Shared Function FormatNumber(Number As Double, Decimals As Integer, TrailingZeros As Boolean) As String
            Return Number.ToString(If(TrailingZeros, "F" & Decimals, "0." & New String("#"c, Decimals)), CultureInfo.InvariantCulture)
        End Function
    End Class

    ''' <summary>A dimension's plus/minus tolerance or tolerance class, with its deviations (from the
    ''' classes file for a class) and limits.</summary>
    Public Class SEDimTolInfo
        Inherits SEDimInfo

        Public Enum ToleranceClassReadMode
            ShaftOption
            HoleOption
        End Enum

        Public Shared SEClassesFile As String = ""
        Public Shared ProcessUnitTolerances As Boolean = True
        Public Shared ToleranceDecimals As Integer = 3
        Public Shared LimitDecimals As Integer = 3

        Public ReadOnly HasTolerance, HasClass, HasHoleShaftClass As Boolean
        Public ReadOnly [Class] As String = ""
        ''' <summary>Deviations in mm; Nothing when the class is not in the classes file.</summary>
        Private ReadOnly _Upper, _Lower As Double?

        Public Sub New(Dimension As Dimension)
            Me.New(Dimension, False, ToleranceClassReadMode.ShaftOption)
        End Sub

        ''' <summary>ClassOnly reads the class alone, not a plus/minus tolerance; for a fit ("H7/g6")
        ''' HoleOption reads the hole's class, else the shaft's.</summary>
        Public Sub New(Dimension As Dimension, ClassOnly As Boolean, ReadMode As ToleranceClassReadMode)
            MyBase.New(Dimension)
            Dim Classes As String() = Dimension.ToleranceClass.Split("/"c)
            HasClass = Dimension.ToleranceClass <> ""
            HasHoleShaftClass = Classes.Length = 2
            HasTolerance = Not ClassOnly AndAlso ProcessUnitTolerances AndAlso
                           (Dimension.UpperTolerance <> 0 OrElse Dimension.LowerTolerance <> 0)
            If HasClass Then
                [Class] = If(HasHoleShaftClass AndAlso ReadMode = ToleranceClassReadMode.HoleOption, Classes(0), Classes(Classes.Length - 1))
                For Each Line In File.ReadAllLines(SEClassesFile)
                    Dim Fields As String() = Line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                    If Fields.Length = 5 AndAlso Fields(0) = [Class] AndAlso Value > Num(Fields(1)) AndAlso Value <= Num(Fields(2)) Then
                        _Upper = Num(Fields(3))
                        _Lower = Num(Fields(4))
                    End If
                Next
            ElseIf HasTolerance Then
                _Upper = Dimension.UpperTolerance * 1000
                _Lower = Dimension.LowerTolerance * 1000
            Else
                _Upper = 0
                _Lower = 0
            End If
        End Sub

        Private Shared Function Num(Text As String) As Double
            Return Double.Parse(Text, CultureInfo.InvariantCulture)
        End Function

        Private Shared Function Deviation(Dev As Double?) As String
            If Not Dev.HasValue Then Return ""
            Dim Text As String = FormatNumber(Math.Abs(Dev.Value), ToleranceDecimals, True)
            Return If(Num(Text) = 0, "0", If(Dev.Value > 0, "+", "-") & Text)
        End Function

        Private Function Limit(Dev As Double?) As String
            Return If(Dev.HasValue, FormatNumber(Value + Dev.Value, LimitDecimals, True), "")
        End Function

        Public ReadOnly Property UpperTolString As String
            Get
                Return Deviation(_Upper)
            End Get
        End Property

        Public ReadOnly Property LowerTolString As String
            Get
                Return Deviation(_Lower)
            End Get
        End Property

        Public ReadOnly Property UpperLimitString As String
            Get
                Return Limit(_Upper)
            End Get
        End Property

        Public ReadOnly Property LowerLimitString As String
            Get
                Return Limit(_Lower)
            End Get
        End Property
    End Class

    ''' <summary>Dimension infos sorted by nominal value, rising; equal values keep their order.</summary>
    Public Class DimTolList
        Public ReadOnly TolList As New SortedList(Of Tuple(Of Double, Integer), SEDimTolInfo)

        Public Sub Add(Info As SEDimTolInfo)
            TolList.Add(Tuple.Create(Info.Value, TolList.Count), Info)
        End Sub
    End Class

End Namespace
