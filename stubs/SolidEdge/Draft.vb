' Stand-in for the Solid Edge host: the draft document, its sheets, layers and model links.
Imports SolidEdgeConstants_VALRETIA
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA

Namespace SolidEdgeDraft_VALRETIA

    Public Class DraftDocument
        Public ReadOnly Property Application As Application
        Public ReadOnly Property Sheets As New ItemList(Of Sheet)
        ''' <summary>
        ''' Settable in this stub, where Solid Edge's DraftDocument.ActiveSheet is read-only and a
        ''' sheet becomes active through Sheet.Activate.
        ''' </summary>
        Public Property ActiveSheet As Sheet
        Public ReadOnly Property SelectSet As New SelectSet
        Public ReadOnly Property ModelLinks As New ModelLinks
        Public ReadOnly Property UnitsOfMeasure As New UnitsOfMeasure

        Public Sub New(Application As Application)
            Me.Application = Application
        End Sub

        ''' <summary>Adds a sheet of the given section; the first working sheet becomes active.</summary>
        Public Function AddSheet(Name As String, SectionType As SheetSectionTypeConstants) As Sheet
            Dim NewSheet As New Sheet(Me, Name, SectionType)
            Sheets.List.Add(NewSheet)
            If ActiveSheet Is Nothing AndAlso SectionType = SheetSectionTypeConstants.igWorkingSection Then ActiveSheet = NewSheet
            Return NewSheet
        End Function
    End Class

    Public Class SelectSet
        Public ReadOnly Property Items As New List(Of Object)

        Public Sub RemoveAll()
            Items.Clear()
        End Sub
    End Class

    Public Class ModelLink
        Public Property ModelType As ModelLinkTypeConstants
        Public Property ModelDocument As Object
    End Class

    Public Class ModelLinks
        Inherits ItemList(Of ModelLink)

        ''' <summary>
        ''' Links a document object that is passed in, whereas Solid Edge's ModelLinks.Add takes the
        ''' model's file name.
        ''' </summary>
        Public Function Add(ModelDocument As SolidEdgeDocument, ModelType As ModelLinkTypeConstants) As ModelLink
            Dim Link As New ModelLink With {.ModelDocument = ModelDocument, .ModelType = ModelType}
            List.Add(Link)
            Return Link
        End Function
    End Class

    Public Class Section
        Public Property Type As SheetSectionTypeConstants
    End Class

    Public Class SheetSetup
        ''' <summary>
        ''' In this stub every new sheet starts as ISO A3 landscape, 0.42 m by 0.297 m, whereas in
        ''' Solid Edge these values come from the sheet's own setup.
        ''' </summary>
        Public Property SheetSizeOption As PaperSizeConstants = PaperSizeConstants.IsoA3Wide
        Public Property SheetWidth As Double = 0.42
        Public Property SheetHeight As Double = 0.297
    End Class

    Public Class Sheet
        Public ReadOnly Property Document As DraftDocument
        Public Property Name As String
        Public ReadOnly Property Section As New Section
        Public ReadOnly Property SheetSetup As New SheetSetup
        Public Property Background As Sheet
        Public Property BackgroundVisible As Boolean
        Public ReadOnly Property Layers As Layers
        Public ReadOnly Property AttributeSets As New AttributeSets
        ''' <summary>The objects on the sheet that are in no group.</summary>
        Friend ReadOnly Items As New List(Of GraphicObject)

        Friend Sub New(Document As DraftDocument, Name As String, SectionType As SheetSectionTypeConstants)
            Me.Document = Document
            Me.Name = Name
            Section.Type = SectionType
            Layers = New Layers(Me)
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return Document.Application
            End Get
        End Property

        Public ReadOnly Property TextBoxes As TextBoxes
            Get
                Return New TextBoxes(Me, Items)
            End Get
        End Property

        Public ReadOnly Property Points2d As Points2d
            Get
                Return New Points2d(Me, Items)
            End Get
        End Property

        Public ReadOnly Property Lines2d As Lines2d
            Get
                Return New Lines2d(Me, Items)
            End Get
        End Property

        Public ReadOnly Property SurfaceFinishSymbols As SurfaceFinishSymbols
            Get
                Return New SurfaceFinishSymbols(Me, Items)
            End Get
        End Property

        Public ReadOnly Property Groups As Groups
            Get
                Return New Groups(Me, Items)
            End Get
        End Property

        Public ReadOnly Property Dimensions As New Dimensions

        Public Sub Activate()
            Document.ActiveSheet = Me
        End Sub

        ''' <summary>Every object on the sheet, those inside groups too.</summary>
        Friend Iterator Function AllObjects(Optional Source As List(Of GraphicObject) = Nothing) As IEnumerable(Of GraphicObject)
            For Each Obj In If(Source, Items)
                Yield Obj
                If TypeOf Obj Is Group Then
                    For Each Member In AllObjects(DirectCast(Obj, Group).Members)
                        Yield Member
                    Next
                End If
            Next
        End Function
    End Class

    Public Class Layer
        Friend ReadOnly Sheet As Sheet
        Public Property Name As String
        Public Property Show As Boolean = True
        Public Property Locatable As Boolean = True

        Friend Sub New(Sheet As Sheet, Name As String)
            Me.Sheet = Sheet
            Me.Name = Name
        End Sub

        ''' <summary>True when no object on the sheet carries this layer.</summary>
        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return Not Sheet.AllObjects().Any(Function(o) o.Layer = Name)
            End Get
        End Property

        Public Sub Delete()
            Sheet.Layers.List.Remove(Me)
            If Sheet.Layers.Active Is Me Then Sheet.Layers.Active = Sheet.Layers.Item(1)
        End Sub

        Public Sub Activate()
            Sheet.Layers.Active = Me
        End Sub
    End Class

    ''' <summary>A sheet's layers; new objects carry the active layer's name.</summary>
    Public Class Layers
        Inherits ItemList(Of Layer)
        Private ReadOnly _Sheet As Sheet
        Public Property Active As Layer

        Friend Sub New(Sheet As Sheet)
            _Sheet = Sheet
            Active = Add("Default")
        End Sub

        Public Function Add(Name As String) As Layer
            Dim NewLayer As New Layer(_Sheet, Name)
            List.Add(NewLayer)
            Return NewLayer
        End Function
    End Class

End Namespace
