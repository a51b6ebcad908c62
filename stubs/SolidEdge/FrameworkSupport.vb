' Stand-in for the Solid Edge host: the 2D objects on a sheet (text boxes, points, lines, surface finish
' symbols, groups) and dimensions. Lengths in metres; ranges are estimated, nothing is rendered.
Imports SolidEdgeConstants_VALRETIA
Imports SolidEdgeDraft_VALRETIA

Namespace SolidEdgeFrameworkSupport_VALRETIA

    ''' <summary>A 1-based collection.</summary>
    Public Class ItemList(Of T)
        Friend ReadOnly List As New List(Of T)

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As T
            Get
                Return List(Index - 1)
            End Get
        End Property
    End Class

    Public MustInherit Class GraphicObject
        Public Property Sheet As Sheet
        ''' <summary>The name of the layer that was active when the object was made.</summary>
        Public Property Layer As String
        Public Property X As Double
        Public Property Y As Double
        Friend Container As List(Of GraphicObject)

        Public MustOverride Sub Range(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double)

        Public Overridable Sub Move(dx As Double, dy As Double)
            X += dx
            Y += dy
        End Sub

        Public Sub Delete()
            Container.Remove(Me)
        End Sub
    End Class

    ''' <summary>The objects of one type on a sheet or in a group, 1-based.</summary>
    Public Class GraphicObjects(Of T As GraphicObject)
        Protected ReadOnly Sheet As Sheet
        Private ReadOnly _Source As List(Of GraphicObject)

        Friend Sub New(Sheet As Sheet, Source As List(Of GraphicObject))
            Me.Sheet = Sheet
            _Source = Source
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _Source.OfType(Of T).Count()
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As T
            Get
                Return _Source.OfType(Of T).ElementAt(Index - 1)
            End Get
        End Property

        Protected Function Place(Of U As T)(Obj As U, X As Double, Y As Double) As U
            Obj.Sheet = Sheet
            Obj.Layer = Sheet.Layers.Active.Name
            Obj.X = X
            Obj.Y = Y
            Obj.Container = _Source
            _Source.Add(Obj)
            Return Obj
        End Function
    End Class

    Public Class TextEdit
        Public Property UnderLine As Boolean
        Public Property Font As String = "Arial"
        Public Property TextSize As Double = 0.0035
        Public Property HorizontalAlignment As TextHorizontalAlignmentConstants
    End Class

    ''' <summary>A text box; unless set, its size is estimated from the text and text size.</summary>
    Public Class TextBox
        Inherits GraphicObject
        Public ReadOnly Property Edit As New TextEdit
        Public Property Text As String = ""
        Public Property TextScale As Double = 1
        Public Property PlacementType As TextPlacementTypeConstants
        Public Property BorderLineStyle As String
        Public Property BorderLineWidth As Double
        Public Property BorderType As TextBorderTypeConstants
        Public Property BorderOffset As Double
        Friend FixedWidth, FixedHeight As Double?

        Public ReadOnly Property Width As Double
            Get
                ' Unless AddByTwoPoints fixed the width, this stub estimates it as the longest
                ' line's character count times 0.6 of the text size and scale, whereas Solid Edge
                ' measures the laid-out text. For example, "AB" at size 0.0035 and scale 1 gives 2
                ' × 0.0035 × 0.6 = 0.0042 m.
                Return If(FixedWidth, Text.Split(CChar(vbLf)).Max(Function(l) l.Length) * Edit.TextSize * TextScale * 0.6)
            End Get
        End Property

        Public Property Height As Double
            Get
                ' Unless the height has been set or fixed by AddByTwoPoints, it is estimated as
                ' the line count times the text size and scale. For example, two lines at 0.0035
                ' give 0.007 m.
                Return If(FixedHeight, Text.Split(CChar(vbLf)).Length * Edit.TextSize * TextScale)
            End Get
            Set(value As Double)
                FixedHeight = value
            End Set
        End Property

        Public Sub SetOrigin(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
        End Sub

        Public Overrides Sub Range(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double)
            x1 = X
            y1 = Y
            x2 = X + Width
            y2 = Y + Height
        End Sub
    End Class

    Public Class TextBoxes
        Inherits GraphicObjects(Of TextBox)

        Friend Sub New(Sheet As Sheet, Source As List(Of GraphicObject))
            MyBase.New(Sheet, Source)
        End Sub

        Public Function Add(x As Double, y As Double, z As Double) As TextBox
            Return Place(New TextBox, x, y)
        End Function

        Public Function AddByTwoPoints(x1 As Double, y1 As Double, z1 As Double, x2 As Double, y2 As Double, z2 As Double) As TextBox
            Dim Box As TextBox = Place(New TextBox, Math.Min(x1, x2), Math.Min(y1, y2))
            Box.FixedWidth = Math.Abs(x2 - x1)
            Box.FixedHeight = Math.Abs(y2 - y1)
            Return Box
        End Function
    End Class

    Public Class Point2d
        Inherits GraphicObject

        Public Overrides Sub Range(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double)
            x1 = X
            y1 = Y
            x2 = X
            y2 = Y
        End Sub
    End Class

    Public Class Points2d
        Inherits GraphicObjects(Of Point2d)

        Friend Sub New(Sheet As Sheet, Source As List(Of GraphicObject))
            MyBase.New(Sheet, Source)
        End Sub

        Public Function Add(x As Double, y As Double) As Point2d
            Return Place(New Point2d, x, y)
        End Function
    End Class

    Public Class Line2d
        Inherits GraphicObject
        Public Property X2 As Double
        Public Property Y2 As Double

        Public Overrides Sub Range(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double)
            x1 = Math.Min(X, Me.X2)
            y1 = Math.Min(Y, Me.Y2)
            x2 = Math.Max(X, Me.X2)
            y2 = Math.Max(Y, Me.Y2)
        End Sub

        Public Overrides Sub Move(dx As Double, dy As Double)
            MyBase.Move(dx, dy)
            X2 += dx
            Y2 += dy
        End Sub
    End Class

    Public Class Lines2d
        Inherits GraphicObjects(Of Line2d)

        Friend Sub New(Sheet As Sheet, Source As List(Of GraphicObject))
            MyBase.New(Sheet, Source)
        End Sub

        Public Function AddBy2Points(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Line2d
            Dim Line As Line2d = Place(New Line2d, x1, y1)
            Line.X2 = x2
            Line.Y2 = y2
            Return Line
        End Function
    End Class

    Public Class SurfaceFinishStyle
        Public Property Font As String = "Arial"
        Public Property Height As Double = 0.0035
    End Class

    ''' <summary>A surface finish symbol at its insertion point; its range reaches one text height to
    ''' the left and grows with its longest text.</summary>
    Public Class SurfaceFinishSymbol
        Inherits GraphicObject
        Public Property Leader As Boolean = True
        Public Property SurfaceFinishSymbol As DimSurfTextureSymTypeConstants
        Public Property RoughnessWidthCutOff As String = ""
        Public Property Requirements As String = ""
        Public Property SamplingLength As String = ""
        Public Property ProductionMethod As String = ""
        Public Property MaximumRoughnessValue As String = ""
        Public Property MinimumRoughnessValue As String = ""
        Public Property MachiningAllowance As String = ""
        Public Property SurfaceLaySymbol As Integer
        Public ReadOnly Property Style As New SurfaceFinishStyle

        ''' <summary>
        ''' This stub builds the range from the style height and the longest text field, not from
        ''' drawn geometry as Solid Edge does. With h = 0.0035 and a 4-character longest field, it
        ''' spans from X − 0.0035 to X + 0.007 + 0.0084, and from Y up to Y + 0.0105.
        ''' </summary>
        Public Overrides Sub Range(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double)
            Dim h As Double = Style.Height
            Dim Longest As Integer = {RoughnessWidthCutOff, Requirements, SamplingLength, ProductionMethod,
                                      MaximumRoughnessValue, MinimumRoughnessValue, MachiningAllowance}.Max(Function(t) t.Length)
            x1 = X - h
            y1 = Y
            x2 = X + 2 * h + Longest * h * 0.6
            y2 = Y + 3 * h
        End Sub
    End Class

    Public Class SurfaceFinishSymbols
        Inherits GraphicObjects(Of SurfaceFinishSymbol)

        Friend Sub New(Sheet As Sheet, Source As List(Of GraphicObject))
            MyBase.New(Sheet, Source)
        End Sub

        Public Function AddByTerminator(Terminator As Point2d, x As Double, y As Double, z As Double, Flag As Boolean) As SurfaceFinishSymbol
            ' The stub ignores Terminator, z and Flag, so the symbol is only placed at x, y and is
            ' not attached to the terminator object as Solid Edge attaches it.
            Return Place(New SurfaceFinishSymbol, x, y)
        End Function
    End Class

    ''' <summary>Objects grouped under a name; the members are reached through the group only.</summary>
    Public Class Group
        Inherits GraphicObject
        Friend ReadOnly Members As New List(Of GraphicObject)
        Public Property UserDefinedName As String = ""
        Public Property Locatable As Boolean = True

        Public ReadOnly Property Count As Integer
            Get
                Return Members.Count
            End Get
        End Property

        Public ReadOnly Property Item(Index As Integer) As GraphicObject
            Get
                Return Members(Index - 1)
            End Get
        End Property

        Public ReadOnly Property TextBoxes As TextBoxes
            Get
                Return New TextBoxes(Sheet, Members)
            End Get
        End Property

        Public Sub AddToGroup(Count As Integer, Objects As Object)
            Dim Arr As Array = DirectCast(Objects, Array)
            For i As Integer = 0 To Count - 1
                Dim Obj As GraphicObject = DirectCast(Arr.GetValue(i), GraphicObject)
                Obj.Container.Remove(Obj)
                Obj.Container = Members
                Members.Add(Obj)
            Next
        End Sub

        Public Overrides Sub Range(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double)
            Dim a, b, c, d As Double
            For i As Integer = 0 To Members.Count - 1
                Members(i).Range(a, b, c, d)
                x1 = If(i = 0, a, Math.Min(x1, a))
                y1 = If(i = 0, b, Math.Min(y1, b))
                x2 = If(i = 0, c, Math.Max(x2, c))
                y2 = If(i = 0, d, Math.Max(y2, d))
            Next
        End Sub

        Public Overrides Sub Move(dx As Double, dy As Double)
            For Each Member In Members
                Member.Move(dx, dy)
            Next
        End Sub
    End Class

    Public Class Groups
        Inherits GraphicObjects(Of Group)

        Friend Sub New(Sheet As Sheet, Source As List(Of GraphicObject))
            MyBase.New(Sheet, Source)
        End Sub

        Public Function Add(Name As String) As Group
            Dim NewGroup As Group = Place(New Group, 0, 0)
            NewGroup.UserDefinedName = Name
            Return NewGroup
        End Function
    End Class

    ''' <summary>A dimension: its value, and a plus/minus tolerance or a tolerance class ("H7", "H7/g6").</summary>
    Public Class Dimension
        Public Property Value As Double
        Public Property UpperTolerance As Double
        Public Property LowerTolerance As Double
        Public Property ToleranceClass As String = ""
    End Class

    Public Class Dimensions
        Inherits ItemList(Of Dimension)

        Public Function Add(Value As Double) As Dimension
            Dim NewDimension As New Dimension With {.Value = Value}
            List.Add(NewDimension)
            Return NewDimension
        End Function
    End Class

End Namespace
