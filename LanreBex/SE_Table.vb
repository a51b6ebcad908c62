' Lays out a table of bordered text boxes on a Solid Edge draft sheet from column headers and data
' rows held in memory. Callers set ColumnCount, which rebuilds Headers and clears Rows, then fill
' rows with AddRow, set the geometry and font properties, and call DrawTable. DrawTable either
' draws onto one layer named by LayerName or, with DoMultipleLanguages, draws a primary-language
' table inside a sheet group named GroupName followed by header-only passes for each secondary
' language. Both paths use InitTableDraw to turn StartX/StartY and ReferencePointPosition into a
' start point, a column direction and a signed row step, then place the header before or after the
' rows through ZeichneKopfzeile and ZeichneDatenZeile. DeleteTable and ClearTable remove earlier
' output by layer and group name, and COM references are released through ToolBase.ReleaseCOM once
' used.
Imports System.Math
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports LanreBex.VALRETIA_DimClassTab
Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgeFramework_VALRETIA
Imports DraftTextBoxes = SolidEdgeFrameworkSupport_VALRETIA.TextBoxes

Friend Class SE_Table

#Region "Fields"
    ''' <summary>
    ''' The first entry is the layer that DrawTableOnLayer draws on and that IsTableOnSheet checks,
    ''' while DeleteTable clears and removes every layer in the list.
    ''' </summary>
    Private _SingleLangLayerNames As List(Of String)
    ''' <summary>
    ''' The first entry is the group name that DrawTableAndGroup creates and searches for, while
    ''' DeleteTable deletes a matching group for every name in the list.
    ''' </summary>
    Private _MultiLangGroupNames As List(Of String)
    Private _columnCount As Integer
    ''' <summary>
    ''' Holds one HeaderInfo per column in column order. Within this class only the ColumnCount
    ''' setter adds or removes entries, which keeps the count equal to ColumnCount.
    ''' </summary>
    Private _Headers As List(Of HeaderInfo) = New List(Of HeaderInfo)
    ''' <summary>
    ''' Each row gets one cell per column at the time AddRow runs. The list is cleared on every
    ''' ColumnCount change, so no row has more cells than there are Headers, which ZeichneDatenZeile
    ''' relies on when it indexes Headers by cell index.
    ''' </summary>
    Private _Rows As List(Of RowInfo) = New List(Of RowInfo)
    Private _StartX As Double
    Private _StartY As Double
    Private _ReferencePointPosition As TablePositionType
    Private _UseSecondHeaderLine As Boolean
    Private _DoMultipleLanguages As Boolean
    Private _SecondaryLanguageList As List(Of String)
    Private _PrimaryLanguage As String
    Private _HeaderDisplay As HeaderDisplayType
    Private _HeaderHeight As Double
    Private _SecondHeaderHeight As Double
    ''' <summary>
    ''' Multiplies FontSize for the second-language line in TextBox2Languages; the primary line
    ''' there uses a scale of 1.
    ''' </summary>
    Private _SecondTextScale As Double
    Private _SecondLanguage As String
    Private _RowHeight As Double
    Private _Padding As Double
    Private _Font As String
    Private _FontSize As Double
    Private _FontColor As String
    Private _LineWidth As Double
    Private _LineColor As String
#End Region

    ''' <summary>
    ''' Assigning ColumnCount through the property, not the field, is what creates the single
    ''' default column "Header1", 0.01 wide and visible.
    ''' </summary>
    Public Sub New()
        HeaderDisplay = HeaderDisplayType.HeaderTop
        UseSecondHeaderLine = False
        ColumnCount = 1
        _HeaderHeight = 0.0035
        _SecondHeaderHeight = 0.0025
        _RowHeight = 0.0035
        ' Default names are used until LayerName or GroupName is assigned a semicolon-separated
        ' list.
        _SingleLangLayerNames = New List(Of String) From {"Passmaß", "Passmass"}
        _MultiLangGroupNames = New List(Of String) From {"ToleranceTable", "Passmass-Tabelle"}
    End Sub

#Region "Properties"
    'Sequenz der Tabelle
    Public Property StartX As Double
        Get
            Return _StartX
        End Get
        Set(value As Double)
            _StartX = value
        End Set
    End Property
    Public Property StartY As Double
        Get
            Return _StartY
        End Get
        Set(value As Double)
            _StartY = value
        End Set
    End Property
    Public Property ReferencePointPosition As TablePositionType
        Get
            Return _ReferencePointPosition
        End Get
        Set(value As TablePositionType)
            _ReferencePointPosition = value
        End Set
    End Property

    'Größe Tabelle
    Public ReadOnly Property Width As Double
        Get
            Dim h As HeaderInfo
            Dim totWidth As Double = 0
            For Each h In _Headers
                If h.Show Then
                    totWidth += h.Width
                End If
            Next
            Return totWidth
        End Get
    End Property
    ''' <summary>
    ''' The header is counted only when it is not hidden. With HeaderTop, the second header line on,
    ''' the default heights and RowCount 3, the result is 0.0035 + 0.0025 + 3 × 0.0035 = 0.0165.
    ''' </summary>
    Public ReadOnly Property Height(RowCount As Integer) As Double
        Get
            Dim totHeight As Double = 0

            If HeaderDisplay <> HeaderDisplayType.HideHeader Then
                totHeight += HeaderHeight
                If UseSecondHeaderLine Then
                    totHeight += SecondHeaderHeight
                End If
            End If

            totHeight += (RowCount * RowHeight)

            Return totHeight
        End Get
    End Property

#Region "HeaderInfo"
    ''' <summary>
    ''' Grows or shrinks Headers one entry at a time. Going from 3 to 5 appends columns with index 3
    ''' and 4 and keys "Header4" and "Header5"; going from 5 to 2 removes the last three. Setting
    ''' the current value does nothing.
    ''' </summary>
    Public Property ColumnCount As Integer
        Get
            Return _columnCount
        End Get
        Set(value As Integer)
            Dim h As HeaderInfo
            If value <> _columnCount Then
                ' Any change drops every row, because existing rows have the old number of cells.
                _Rows.Clear()
                If value < _columnCount Then
                    Do While (_columnCount > value)
                        _columnCount -= 1
                        ' Removal is from the end, so the surviving headers keep their index and
                        ' settings.
                        _Headers.RemoveAt(_columnCount)
                    Loop
                Else
                    Do While (_columnCount < value)
                        _columnCount += 1
                        ' The index is zero-based while the key number is one-based, so the third
                        ' column gets index 2 and key "Header3". SetHeaderTexts later uses that
                        ' key to look up the translations.
                        h = New HeaderInfo(_columnCount - 1)
                        h.Key = "Header" & _columnCount
                        h.Text = h.Key
                        ' New columns take DefaultHorizontalAlignment as it stands at the moment
                        ' they are added; changing it later leaves existing headers alone.
                        h.TextHAlign = DefaultHorizontalAlignment
                        h.SecondText = ""
                        h.SecondTextHAlign = DefaultHorizontalAlignment
                        h.Width = 0.01
                        h.Show = True
                        _Headers.Add(h)
                    Loop
                End If
            End If
        End Set
    End Property
    Public ReadOnly Property Headers() As List(Of HeaderInfo)
        Get
            Return _Headers
        End Get
    End Property
    Public ReadOnly Property HeaderTexts() As List(Of String)
        Get
            ' Builds a fresh list of every header's Text, hidden columns included, in column
            ' order.
            Dim lst As New List(Of String)
            Dim h As HeaderInfo
            For Each h In Headers
                lst.Add(h.Text)
            Next
            Return lst
        End Get
    End Property

    Public Property UseSecondHeaderLine As Boolean
        Get
            Return _UseSecondHeaderLine
        End Get
        Set(value As Boolean)
            _UseSecondHeaderLine = value
        End Set
    End Property
#End Region

    Public Property DoMultipleLanguages As Boolean
        Get
            Return _DoMultipleLanguages
        End Get
        Set(value As Boolean)
            _DoMultipleLanguages = value
        End Set
    End Property
    Public Property SecondaryLanguageList As List(Of String)
        Get
            Return _SecondaryLanguageList
        End Get
        Set(value As List(Of String))
            _SecondaryLanguageList = value
        End Set
    End Property
    Public Property PrimaryLanguage As String
        Get
            Return _PrimaryLanguage
        End Get
        Set(value As String)
            _PrimaryLanguage = value
        End Set
    End Property
    Public Property HeaderDisplay As HeaderDisplayType
        Get
            Return _HeaderDisplay
        End Get
        Set(value As HeaderDisplayType)
            _HeaderDisplay = value
        End Set
    End Property
    Public Property HeaderHeight As Double
        Get
            Return _HeaderHeight
        End Get
        Set(value As Double)
            _HeaderHeight = value
        End Set
    End Property
    Public Property SecondHeaderHeight As Double
        Get
            Return _SecondHeaderHeight
        End Get
        Set(value As Double)
            _SecondHeaderHeight = value
        End Set
    End Property
    Public Property SecondTextScale As Double
        Get
            Return _SecondTextScale
        End Get
        Set(value As Double)
            _SecondTextScale = value
        End Set
    End Property
    Public Property SecondLanguage As String
        Get
            Return _SecondLanguage
        End Get
        Set(value As String)
            _SecondLanguage = value
        End Set
    End Property
    Public Property RowHeight As Double
        Get
            Return _RowHeight
        End Get
        Set(value As Double)
            _RowHeight = value
        End Set
    End Property

    ''' <summary>
    ''' Read only when the ColumnCount setter creates headers; AddRow then copies each header's
    ''' alignment into its new cells.
    ''' </summary>
    Public Property DefaultHorizontalAlignment As TextHorizontalAlignmentConstants = TextHorizontalAlignmentConstants.seTextHorizontalAlignmentLeft

    'Textbox-Attribute
    Public Property Padding As Double
        Get
            Return _Padding
        End Get
        Set(value As Double)
            _Padding = value
        End Set
    End Property
    Public Property Font As String
        Get
            Return _Font
        End Get
        Set(value As String)
            _Font = value
        End Set
    End Property
    Public Property FontSize As Double
        Get
            Return _FontSize
        End Get
        Set(value As Double)
            _FontSize = value
        End Set
    End Property
    Public Property FontColor As String
        Get
            Return _FontColor
        End Get
        Set(value As String)
            _FontColor = value
        End Set
    End Property
    Public Property LineWidth As Double
        Get
            Return _LineWidth
        End Get
        Set(value As Double)
            _LineWidth = value
        End Set
    End Property
    Public Property LineColor As String
        Get
            Return _LineColor
        End Get
        Set(value As String)
            _LineColor = value
        End Set
    End Property

#Region "Rows"

    Public ReadOnly Property Rows() As List(Of RowInfo)
        Get
            Return _Rows
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Reads return only the first name. Assigning "A;B" stores {"A", "B"}, so drawing and lookup
    ''' use "A" while DeleteTable clears both.
    ''' </summary>
    Public Property LayerName As String
        Get
            Return _SingleLangLayerNames.Item(0)
        End Get
        Set(value As String)
            Dim stringSeparators() As Char = {CChar(";")}
            Dim names = value.Split(stringSeparators)
            If names.Count > 0 Then
                _SingleLangLayerNames = names.ToList()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same list rule as LayerName: the first name is created and searched for when drawing, and
    ''' DeleteTable deletes groups matching any of the names.
    ''' </summary>
    Public Property GroupName As String
        Get
            Return _MultiLangGroupNames.Item(0)
        End Get
        Set(value As String)
            Dim stringSeparators() As Char = {CChar(";")}
            Dim names = value.Split(stringSeparators)
            If names.Count > 0 Then
                _MultiLangGroupNames = names.ToList()
            End If
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Checks the single-language layer first and the multi-language group second. Any exception
    ''' ends the check with the function's default result of False.
    ''' </summary>
    Public Function IsTableOnSheet(ThisSheet As Sheet) As Boolean
        Dim SELayer As Layer = Nothing
        Dim TableLayer As New SE_Layers(Of MyDraftLayer)(ThisSheet)
        If ThisSheet Is Nothing Then Return False

        Try 'Layer stimmt
            ' Looks up only the first layer name, not the whole list.
            SELayer = TableLayer.LookupByName(ThisSheet, LayerName)
            If SELayer IsNot Nothing Then
                ' A layer that exists but is empty returns False at once, without searching the
                ' groups.
                Return Not SELayer.IsEmpty
            End If
            'Layer nicht benutzt bei 2 Sprachen
            'Gruppe durchsuchen
            Dim ThisGroups As Groups = ThisSheet.Groups
            Dim ThisGroup As Group = Nothing
            For i = 1 To ThisGroups.Count
                ThisGroup = ThisGroups.Item(i)
                ' The comparison ignores case. If no group matches, the result stays False.
                If ThisGroup.UserDefinedName.ToLower = GroupName.ToLower Then
                    IsTableOnSheet = True
                    Exit For
                Else
                    ' Each group that does not match is released before the next one is fetched.
                    ToolBase.ReleaseCOM(ThisGroup)
                End If
            Next
            ToolBase.ReleaseCOM(ThisGroup)
            ToolBase.ReleaseCOM(ThisGroups)

        Catch ex As Exception
            'Layer existiert nicht
        Finally
            ' Runs on every exit, including the early Returns inside the Try.
            TableLayer = Nothing
            ToolBase.ReleaseCOM(SELayer)
        End Try
    End Function

    ''' <summary>
    ''' Clears only the data rows; headers and ColumnCount are unchanged.
    ''' </summary>
    Public Sub ClearRows()
        _Rows.Clear()
    End Sub
    ''' <summary>
    ''' The row index is the row count before the add. Each cell takes the alignment of its header,
    ''' and the row height is the current RowHeight.
    ''' </summary>
    Public Function AddRow() As RowInfo
        Dim i As Integer
        Dim NewRow As New RowInfo(_Rows.Count)
        For i = 0 To ColumnCount - 1
            NewRow.RowCells.Add(New RowCell)
            NewRow.RowCells(i).TextHAlign = Headers(i).TextHAlign
        Next
        NewRow.Height = RowHeight
        _Rows.Add(NewRow)
        Return NewRow
    End Function

    ''' <summary>
    ''' Removes both kinds of table output, so it works whichever path drew last. First it handles
    ''' every single-language layer name, then every multi-language group name.
    ''' </summary>
    Public Sub DeleteTable(ByRef ThisSheet As Sheet)
        If ThisSheet Is Nothing Then Exit Sub
        Dim TableLayer As New SE_Layers(Of MyDraftLayer)(ThisSheet)
        Dim TableTextBoxes As DraftTextBoxes
        Dim tLayer As Layer = Nothing
        Dim SearchLayerName As String
        Dim SE_TableGroup As Group
        Dim gGroups As Groups
        Dim SearchGroupName As String
        Dim i As Integer
        Dim j As Integer

        TableTextBoxes = ThisSheet.TextBoxes

        'Deleten des Textbox-Layers, wenn alle Textboxen vorher gekillt werden
        For Each SearchLayerName In _SingleLangLayerNames
            ' A missing layer is skipped. For an existing layer, errors while clearing are
            ' swallowed and the loop moves on to the next name.
            tLayer = TableLayer.LookupByName(ThisSheet, SearchLayerName)
            If tLayer IsNot Nothing Then
                Try
                    ' The layer is made visible before its text boxes are deleted.
                    tLayer.Show = True
                    ClearTable(TableTextBoxes, tLayer)
                    ' The layer is deleted only if ClearTable left it empty, so a layer still
                    ' holding other objects survives.
                    If tLayer.IsEmpty Then tLayer.Delete()
                Catch ex As Exception
                End Try
            End If
        Next
        ToolBase.ReleaseCOM(TableTextBoxes)

        'Deleten der Gruppe
        gGroups = ThisSheet.Groups
        SE_TableGroup = Nothing
        For Each SearchGroupName In _MultiLangGroupNames
            ' The groups collection is 1-based. Names are compared without case, as in
            ' IsTableOnSheet.
            For i = 1 To gGroups.Count
                SE_TableGroup = gGroups.Item(i)
                If SE_TableGroup.UserDefinedName.ToLower = SearchGroupName.ToLower Then
                    ' Clears the Locatable = False that DrawTableAndGroup sets on the group before
                    ' its contents are deleted.
                    SE_TableGroup.Locatable = True
                    TableTextBoxes = SE_TableGroup.TextBoxes
                    If TableTextBoxes.Count > 0 Then
                        'Alle Textboxen löschen, damit nur die Gruppe und löschbar übrigbleibt
                        For j = TableTextBoxes.Count To 1 Step -1
                            ' Deletes from the last index down, so removing an item does not shift
                            ' the indexes still to be visited.
                            TableTextBoxes.Item(j).Delete()
                        Next
                    End If
                    ToolBase.ReleaseCOM(TableTextBoxes)
                    Try
                        ' The text boxes are removed first, so only the empty group is left to
                        ' delete. Only the first matching group for each name is deleted, because
                        ' the loop exits after a match.
                        SE_TableGroup.Delete()
                        SE_TableGroup = Nothing
                    Catch ex As Exception
                        'die Gruppe gibt es nicht, also ist auch die Tabelle nicht vorhanden und es wird weitergesucht
                    End Try
                    'gefunden
                    Exit For
                End If
                ToolBase.ReleaseCOM(SE_TableGroup)
            Next
            ToolBase.ReleaseCOM(SE_TableGroup)
        Next
        ToolBase.ReleaseCOM(gGroups)

        'Layer und Objektvariable freigeben
        ToolBase.ReleaseCOM(TableTextBoxes)
        ToolBase.ReleaseCOM(tLayer)
        tLayer = Nothing
    End Sub

    ''' <summary>
    ''' Chooses the path by DoMultipleLanguages. Both paths first delete or clear the previous
    ''' output before drawing again.
    ''' </summary>
    Public Sub DrawTable(ByRef ThisSheet As Sheet)
        If DoMultipleLanguages Then
            DrawMultiTable(ThisSheet)
        Else
            DrawTableOnLayer(ThisSheet)
        End If
    End Sub

#Region "multiple language table"
    ''' <summary>
    ''' The primary language must be drawn first, because its pass deletes the old table and creates
    ''' the group that the secondary passes look up. The secondary passes only add header text
    ''' boxes.
    ''' </summary>
    Private Sub DrawMultiTable(ByRef ThisSheet As Sheet)
        SetHeaderTexts(VALRETIATool.MyTranslations, PrimaryLanguage, True)
        ' Without a second header line, the primary header is meant for its own layer and the
        ' layer is created when missing. With a second line, neither flag is set, so the primary
        ' pass never creates the layer.
        If UseSecondHeaderLine Then
            DrawTableAndGroup(ThisSheet, PrimaryLanguage, False, False, False)
        Else
            DrawTableAndGroup(ThisSheet, PrimaryLanguage, False, True, True)
        End If

        Dim Lang As String
        For Each Lang In SecondaryLanguageList
            ' With a second header line, the secondary translation goes into SecondText and is
            ' drawn under the primary slot. Without it, the translation goes into Text and is
            ' drawn as a normal one-line header.
            SetHeaderTexts(VALRETIATool.MyTranslations, Lang, Not UseSecondHeaderLine)
            ' HeaderOnly skips the data rows but still steps the position, so a bottom header
            ' lands where the primary table's header was. If the entry equals PrimaryLanguage, it
            ' takes the primary branch instead.
            DrawTableAndGroup(ThisSheet, Lang, True, False, False)
        Next
    End Sub

    'zur Darstellung der Texte
    Public Enum HeaderDisplayType
        ''' <summary>
        ''' DrawTable and its helpers test only HeaderTop and HeaderBottom; Height treats HideHeader
        ''' as having no header rows.
        ''' </summary>
        HideHeader
        HeaderTop
        HeaderBottom
    End Enum
    'Beschreibungen von:
    ' - ReferencePointPosition sagt, welche Ecke der Tabelle sich am definierten Punkt (StartX/Y) befindet (im Gegensatz zu Adobe)
    ' - HeaderDisplay sagt, wo die "Kopfzeile" bzw. der "Deckel" der Tabelle ist
    Public Enum TablePositionType
        ''' <summary>
        ''' InitTableDraw handles Undefined exactly like BottomRight.
        ''' </summary>
        Undefined
        BottomLeft
        TopLeft
        TopRight
        BottomRight
    End Enum

    ''' <summary>
    ''' Language selects the branch. The primary language deletes the old table and creates a new
    ''' group, while any other language needs its own layer and the existing group. HeaderOnly
    ''' suppresses the rows, HeaderOnOwnLayer switches to the language layer around the header, and
    ''' ForceLayerCreate allows a missing layer to be added.
    ''' </summary>
    Private Sub DrawTableAndGroup(ThisSheet As Sheet, Language As String, HeaderOnly As Boolean, HeaderOnOwnLayer As Boolean, ForceLayerCreate As Boolean)
        If ThisSheet Is Nothing Then Exit Sub
        Dim HeaderOnBottom As Boolean = False
        Dim TableLayers As New SE_Layers(Of MyDraftLayer)(ThisSheet)
        Dim SheetGroups As Groups
        Dim SE_TableGroup As Group
        Dim StartX2 As Double
        Dim StartY2 As Double
        Dim LineDelta As Double
        Dim XDirection As Boolean
        Dim i As Integer

        ' The PushLayers here is paired with the PopLayers calls further down.
        TableLayers.PushLayers()
        SheetGroups = Nothing
        SE_TableGroup = Nothing

        'Gruppe mit Zeilen einfügen oder gefundene Gruppe löschen
        If Language = PrimaryLanguage Then

            'Gruppe löschen
            DeleteTable(ThisSheet)
            'Layer erstellen und aktivieren
            If Not TableLayers.ActivateLayer(ThisSheet, Language) Then
                ' If activation fails: with ForceLayerCreate the layer is added; else with
                ' HeaderOnOwnLayer the method returns without drawing; with neither flag it goes
                ' on without a language layer.
                If ForceLayerCreate Then
                    'erstellen mit Übersetzungs-Variable (nicht Katalog-Variable (Armaturen))
                    TableLayers.Add(ThisSheet, Language)
                ElseIf HeaderOnOwnLayer Then    'Text kann gleich am Layer ObereGrenze stehen bleiben, wenn nur Header und kein Layer der ersten Sprache vorhanden ist
                    Exit Sub
                End If
            End If
            ' The group is added after this PopLayers. The language layer is activated again
            ' afterwards only when HeaderOnOwnLayer is set.
            TableLayers.PopLayers(ThisSheet)
            'neue Gruppe mit translation erstellen
            SheetGroups = ThisSheet.Groups
            Try
                ' Group creation uses the first GroupName entry. If it fails, the method returns
                ' without drawing anything.
                SE_TableGroup = SheetGroups.Add(GroupName)
                'Gruppe sperren (is schon gesperrt, wenn hier angekommen wird)
                SE_TableGroup.Locatable = False
            Catch ex As Exception
                SE_TableGroup = Nothing
                Exit Sub
            End Try
            If HeaderOnOwnLayer Then    'Rückspung zum Header-Layer
                TableLayers.ActivateLayer(ThisSheet, Language)
            End If

            'wenn Primärsprache, dann haben die Zeilen ohne Kopfzeile den obersten Text am Layer Untere-Grenze
        Else
            ' A missing language layer is added only under ForceLayerCreate; otherwise this
            ' language is skipped entirely. After an add, a second failed activation also skips
            ' the language.
            If Not TableLayers.ActivateLayer(ThisSheet, Language) Then
                'wenn die Textboxen nicht auf einem eigenen Layer sein sollen
                If Not ForceLayerCreate Then Exit Sub
                'erstellen mit Übersetzungs-Variable (nicht Katalog-Variable (Armaturen))
                TableLayers.Add(ThisSheet, Language)
                If Not TableLayers.ActivateLayer(ThisSheet, Language) Then Exit Sub
            End If
            'SE_Table-Gruppe muss vorhanden sein -> finden (kann über Layer (nicht .SemanticType) abgefragt werden)
            SheetGroups = ThisSheet.Groups
            ' Scans every group for GroupName without case, releasing each group that does not
            ' match, so the group from the primary pass must already exist.
            For i = 1 To SheetGroups.Count      'hier kann nicht mit einer Sprache angefangen werden, wegen dem sprachlichen Mix mit deutsch
                SE_TableGroup = SheetGroups.Item(i)
                If SE_TableGroup.UserDefinedName.ToLower = GroupName.ToLower Then Exit For
                ToolBase.ReleaseCOM(SE_TableGroup)
            Next
        End If

        'Initialisieren von Start- und LinienVektor
        StartX2 = StartX
        StartY2 = StartY
        ' The same start point and step feed header and rows. StartX/StartY themselves are never
        ' changed, so repeated draws start from the same corner.
        InitTableDraw(StartX2, StartY2, XDirection, LineDelta)

        'TableHeader or Data rows till the end of the table (top if header top, bottom if header bottom)
        If (HeaderDisplay = HeaderDisplayType.HeaderTop And (ReferencePointPosition = TablePositionType.TopLeft Or ReferencePointPosition = TablePositionType.TopRight)) _
        Or (HeaderDisplay = HeaderDisplayType.HeaderBottom And (ReferencePointPosition = TablePositionType.BottomLeft Or ReferencePointPosition = TablePositionType.BottomRight)) Then
            If HeaderOnOwnLayer Then    'Rückspung zum Header-Layer
                TableLayers.ActivateLayer(ThisSheet, Language)
            End If
            ' The header comes first when it sits at the reference corner (header top with a top
            ' reference, or header bottom with a bottom reference). Every other combination sets
            ' HeaderOnBottom, and the header is drawn after the rows.
            ZeichneKopfzeile(ThisSheet, SE_TableGroup, StartX2, StartY2, XDirection)
            ' The header advances by LineDelta, which is RowHeight. With a TopLeft reference,
            ' RowHeight 0.0035 and a second line of 0.0025, StartY2 moves from 0.0965 to 0.0930
            ' and then to 0.0905.
            StartY2 += LineDelta
            If UseSecondHeaderLine Then
                StartY2 += Sign(LineDelta) * SecondHeaderHeight
            End If
        Else
            HeaderOnBottom = True
        End If

        If HeaderOnOwnLayer Then
            ' With HeaderOnOwnLayer, this PopLayers runs before the rows are drawn.
            TableLayers.PopLayers(ThisSheet)
        End If

        Dim Row As RowInfo
        'Data rows
        For Each Row In _Rows
            ' In a header-only pass, rows still advance the Y position, so a trailing header ends
            ' up at the same place as in the primary pass.
            If Not HeaderOnly Then
                ZeichneDatenZeile(ThisSheet, SE_TableGroup, Row, StartX2, StartY2, XDirection)
            End If
            ' Rows step by LineDelta, which comes from RowHeight, whatever each row's own Height
            ' is.
            StartY2 += LineDelta
        Next

        'TableHeader if HeaderBottom
        If HeaderOnBottom Then
            If HeaderOnOwnLayer Then    'Rückspung zum Header-Layer
                TableLayers.ActivateLayer(ThisSheet, Language)
            End If
            ' When the header is drawn last, it starts at the Y left after the final row.
            ZeichneKopfzeile(ThisSheet, SE_TableGroup, StartX2, StartY2, XDirection)
        End If

        'Layer freigeben
        TableLayers.PopLayers(ThisSheet)
        ' The group reference is released here, but the group itself stays on the sheet.
        ToolBase.ReleaseCOM(SheetGroups)
        ToolBase.ReleaseCOM(SE_TableGroup)
    End Sub

#End Region

#Region "single language table"
    ''' <summary>
    ''' Single-language path: reuses or creates the LayerName layer, clears its old text boxes,
    ''' draws header and rows without a group, and then locks the layer.
    ''' </summary>
    Private Sub DrawTableOnLayer(ThisSheet As Sheet)
        If ThisSheet Is Nothing Then Exit Sub
        Dim TableHeaderOnBottom As Boolean = False
        Dim TableLayers As New SE_Layers(Of MyDraftLayer)(ThisSheet)
        Dim SELayer As Layer
        Dim TableTextBoxes As DraftTextBoxes
        Dim StartX2 As Double
        Dim StartY2 As Double
        Dim LineDelta As Double
        Dim XDirection As Boolean
        Dim Row As RowInfo

        TableLayers.PushLayers()
        TableTextBoxes = Nothing
        'TableTextBoxes ist nothing, wenn noch kein Layer vorhanden ist und es erstmals gezeichnet wird.

        'Layer für Tabelle aktualisieren
        If TableLayers.ActivateLayer(ThisSheet, LayerName) Then    'lösche alle Objekte auf dem Tabelle-Layer (alle = Text und Gruppen)
            ' ActivateLayer succeeded, so the layer exists and its old text boxes are deleted
            ' before redrawing; other layers are left alone.
            TableTextBoxes = ThisSheet.TextBoxes
            SELayer = TableLayers.LookupByName(ThisSheet, LayerName)
            'TableTextBoxes sind nur nothing, wenn es den tableLayer noch nicht gibt.
            ClearTable(TableTextBoxes, SELayer)
            ToolBase.ReleaseCOM(TableTextBoxes)
            ToolBase.ReleaseCOM(SELayer)
        Else
            ' For a first drawing the layer is created and then activated, so every new text box
            ' lands on it.
            TableLayers.Add(ThisSheet, LayerName)
            TableLayers.ActivateLayer(ThisSheet, LayerName)
        End If

        'Initialisieren von Start- und LinienVektor
        StartX2 = StartX
        StartY2 = StartY
        ' The start point and step come from the same logic as the multi-language path, so both
        ' layouts line up for the same settings.
        InitTableDraw(StartX2, StartY2, XDirection, LineDelta)

        'TableHeader or Data rows till the end of the table (bottom if data rows top or header bottom, top if header top)
        If (HeaderDisplay = HeaderDisplayType.HeaderTop And (ReferencePointPosition = TablePositionType.TopLeft Or ReferencePointPosition = TablePositionType.TopRight)) _
        Or (HeaderDisplay = HeaderDisplayType.HeaderBottom And (ReferencePointPosition = TablePositionType.BottomLeft Or ReferencePointPosition = TablePositionType.BottomRight)) Then
            ' Passing Nothing as the group makes ZeichneKopfzeile skip grouping and only release
            ' its text boxes.
            ZeichneKopfzeile(ThisSheet, Nothing, StartX2, StartY2, XDirection)
            StartY2 += LineDelta
            If UseSecondHeaderLine Then
                StartY2 += Sign(LineDelta) * SecondHeaderHeight
            End If
        Else
            TableHeaderOnBottom = True
        End If

        'Data rows
        For Each Row In _Rows
            ZeichneDatenZeile(ThisSheet, Nothing, Row, StartX2, StartY2, XDirection)
            StartY2 += LineDelta
        Next

        'TableHeader if HeaderBottom
        If TableHeaderOnBottom Then
            ' When the header is drawn last, its Y is the position after the last row.
            ZeichneKopfzeile(ThisSheet, Nothing, StartX2, StartY2, XDirection)
        End If

        'aktuellen Layer sperren
        SELayer = TableLayers.LookupByName(ThisSheet, LayerName)
        ' Making the layer not locatable is done after drawing. DeleteTable does not undo this for
        ' layers, but ClearTable still deletes the text boxes by layer name.
        SELayer.Locatable = False

        'Layer loslassen
        TableLayers.PopLayers(ThisSheet)
        ToolBase.ReleaseCOM(SELayer)
        ToolBase.ReleaseCOM(TableTextBoxes)
    End Sub

#End Region

#Region "Functions to DrawTable..."
    ''' <summary>
    ''' Converts ReferencePointPosition into the X direction (True means columns run rightward from
    ''' StartX) and a signed Y step. Top corners step downward and lower the start by one RowHeight:
    ''' TopLeft with StartY 0.1 and RowHeight 0.0035 gives yStart 0.0965 and YDelta −0.0035.
    ''' </summary>
    Private Sub InitTableDraw(ByRef xStart As Double, ByRef yStart As Double, ByRef XDirection As Boolean, ByRef YDelta As Double)
        'ReferencePointPosition sagt, welche Ecke der Tabelle sich am definierten Punkt (StartX/Y) befindet (im Gegensatz zu Adobe)
        ' HeaderDisplay sagt, wo die "Kopfzeile" bzw. der "Deckel" der Tabelle ist

        Select Case ReferencePointPosition
            Case TablePositionType.BottomLeft
                XDirection = True
                YDelta = RowHeight
            Case TablePositionType.TopLeft
                XDirection = True
                YDelta = -RowHeight
                'verschiebe den Schreibpunkt auf den oberen Rand der Zeile (weil die SE-Pkte oben links der Textbox sind
                yStart -= RowHeight
            Case TablePositionType.TopRight
                XDirection = False
                YDelta = -RowHeight
                'verschiebe den Schreibpunkt auf den oberen Rand der Zeile (weil die SE-Pkte oben links der Textbox sind
                yStart -= RowHeight
            ' Undefined and BottomRight both lay out columns leftward from StartX and step upward.
            Case TablePositionType.Undefined, TablePositionType.BottomRight
                XDirection = False
                YDelta = RowHeight
        End Select
    End Sub


    ''' <summary>
    ''' The primary language fills Text and blanks SecondText; a secondary language blanks Text and
    ''' fills SecondText. ZeichneKopfzeile reads both fields, so the header text of the previous
    ''' pass is always overwritten.
    ''' </summary>
    Private Sub SetHeaderTexts(TransDict As LangTranslations, Lang As String, IsPrimary As Boolean)
        Dim i As Integer
        With Me
            If IsPrimary Then
                'Fill primary language
                For i = 0 To .ColumnCount - 1
                    ' Each header's Key ("Header1", "Header2", …) is the lookup key in the
                    ' "ClsTab_HEADERS" section.
                    .Headers(i).Text = TransDict.GetTranslation("ClsTab_HEADERS", Lang, .Headers(i).Key)
                    .Headers(i).SecondText = ""
                Next
            Else
                'Fill extra language
                For i = 0 To .ColumnCount - 1
                    .Headers(i).Text = ""
                    .Headers(i).SecondText = TransDict.GetTranslation("ClsTab_HEADERS", Lang, .Headers(i).Key)
                Next
            End If
        End With
    End Sub

    ''' <summary>
    ''' Draws one header line of visible columns from (XPos, YPos) in the given direction, using one
    ''' text box per column or a stacked pair with a border when the second header line is on. When
    ''' a group is given, all boxes of the line are added to it. Header boxes are always
    ''' left-aligned, whatever TextHAlign says.
    ''' </summary>
    Private Sub ZeichneKopfzeile(ThisSheet As Sheet, ElementsGroup As Group, XPos As Double, YPos As Double, XPositiveDirection As Boolean)
        Dim TableTextBoxes As DraftTextBoxes = ThisSheet.TextBoxes
        Dim X As Double
        Dim Y As Double
        Dim i As Integer
        Dim HeaderTextbox As TextBox
        Dim GrpTextBoxes As New List(Of TextBox)
        Dim HeaderTextboxGroup As List(Of TextBox) 'bei Header mit 2. Schriftfeld
        X = XPos
        Y = YPos

        ' Going rightward, each column is drawn at X and X then grows by its width. Hidden columns
        ' take no space.
        If XPositiveDirection Then
            'hier wird die neue Textbox angelegt
            For i = 0 To ColumnCount - 1
                If Headers(i).Show Then
                    If UseSecondHeaderLine Then    '2 Lines
                        ' TextBox2Languages can return zero to three boxes, depending on which
                        ' texts are empty, so AddRange is used.
                        HeaderTextboxGroup = TextBox2Languages(TableTextBoxes, X, Y, Headers(i).Text, Headers(i).SecondText, Headers(i).Width, HeaderHeight, SecondHeaderHeight, TextHorizontalAlignmentConstants.seTextHorizontalAlignmentLeft)
                        GrpTextBoxes.AddRange(HeaderTextboxGroup)
                    Else    '1 Line
                        GrpTextBoxes.Add(TextNormal(TableTextBoxes, X, Y, Headers(i).Text, Headers(i).Width, HeaderHeight, TextHorizontalAlignmentConstants.seTextHorizontalAlignmentLeft))
                    End If
                    X += Headers(i).Width
                End If
            Next
        Else    'Negativrichtung
            'hier wird die neue Textbox angelegt
            For i = ColumnCount - 1 To 0 Step -1
                If Headers(i).Show Then
                    ' Going leftward, X is reduced before drawing so each box still spans left to
                    ' right. From XPos 0.2 with widths 0.01 and 0.02, column 1 covers 0.18–0.2 and
                    ' column 0 covers 0.17–0.18.
                    X -= Headers(i).Width
                    If UseSecondHeaderLine Then    '2 Lines
                        HeaderTextboxGroup = TextBox2Languages(TableTextBoxes, X, Y, Headers(i).Text, Headers(i).SecondText, Headers(i).Width, HeaderHeight, SecondHeaderHeight, TextHorizontalAlignmentConstants.seTextHorizontalAlignmentLeft)
                        GrpTextBoxes.AddRange(HeaderTextboxGroup)
                    Else    '1 Line
                        GrpTextBoxes.Add(TextNormal(TableTextBoxes, X, Y, Headers(i).Text, Headers(i).Width, HeaderHeight, TextHorizontalAlignmentConstants.seTextHorizontalAlignmentLeft))
                    End If
                End If
            Next i
        End If

        'Eine Zeile fertig
        Try
            ' Only the multi-language path passes a group; the single-language path passes
            ' Nothing.
            If Not ElementsGroup Is Nothing Then
                If GrpTextBoxes.Count > 0 Then
                    'Selection Leeren
                    CType(ThisSheet.Document, DraftDocument).SelectSet.RemoveAll()
                    'Textboxen auswählen
                    Dim SETextBoxes(GrpTextBoxes.Count - 1) As TextBox
                    For i = 0 To GrpTextBoxes.Count - 1
                        SETextBoxes(i) = GrpTextBoxes(i)
                    Next
                    ' The selection is emptied first, and the text boxes are passed as an array
                    ' with its count.
                    ElementsGroup.AddToGroup(GrpTextBoxes.Count, SETextBoxes)
                    'Zurücksetzen der Objektvariablen
                    For i = 0 To GrpTextBoxes.Count - 1
                        SETextBoxes(i) = Nothing
                    Next
                End If
            End If
            'Objektvariablen löschem
            For Each HeaderTextbox In GrpTextBoxes
                ' Every text box reference is released whether or not it was grouped, and any
                ' exception in this step is swallowed.
                ToolBase.ReleaseCOM(HeaderTextbox)
            Next
            GrpTextBoxes.Clear()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Draws one data row the same way as the header line, but uses each cell's own alignment and
    ''' the row's Height. Cells marked IsHalf are drawn through TextHalbe.
    ''' </summary>
    Private Sub ZeichneDatenZeile(ThisSheet As Sheet, ElementsGroup As Group, Row As RowInfo, XPos As Double, YPos As Double, XPositiveDirection As Boolean)
        Dim TableTextBoxes As DraftTextBoxes = ThisSheet.TextBoxes
        Dim GrpTextBoxes As New List(Of TextBox)
        Dim X, Y As Double
        Dim i As Integer
        Dim RowTextbox As TextBox

        X = XPos
        Y = YPos

        If XPositiveDirection Then
            'hier wird die neue Textbox angelegt
            For i = 0 To Row.RowCells.Count - 1
                ' Cell i pairs with Headers(i). This holds because rows are cleared whenever
                ' ColumnCount changes.
                If Headers(i).Show Then
                    If Row.RowCells(i).IsHalf Then
                        GrpTextBoxes.Add(TextHalbe(TableTextBoxes, X, Y, Row.RowCells(i).Text, Headers(i).Width, Row.Height, Row.RowCells(i).TextHAlign))
                    Else
                        GrpTextBoxes.Add(TextNormal(TableTextBoxes, X, Y, Row.RowCells(i).Text, Headers(i).Width, Row.Height, Row.RowCells(i).TextHAlign))
                    End If
                    X += Headers(i).Width
                End If
            Next
        Else    'Negativrichtung
            'hier wird die neue Textbox angelegt
            For i = Row.RowCells.Count - 1 To 0 Step -1
                If Headers(i).Show Then
                    X -= Headers(i).Width
                    ' Leftward rows mirror the header logic: subtract the width first, then draw
                    ' at the new X.
                    If Row.RowCells(i).IsHalf Then
                        GrpTextBoxes.Add(TextHalbe(TableTextBoxes, X, Y, Row.RowCells(i).Text, Headers(i).Width, Row.Height, Row.RowCells(i).TextHAlign))
                    Else
                        GrpTextBoxes.Add(TextNormal(TableTextBoxes, X, Y, Row.RowCells(i).Text, Headers(i).Width, Row.Height, Row.RowCells(i).TextHAlign))
                    End If
                End If
            Next i
        End If

        'Eine Zeile fertig
        Try
            ' Grouping works as in ZeichneKopfzeile: clear the selection, add all boxes of the
            ' row, then release every reference.
            If Not ElementsGroup Is Nothing Then
                If GrpTextBoxes.Count > 0 Then
                    'Selection Leeren
                    CType(ThisSheet.Document, DraftDocument).SelectSet.RemoveAll()
                    'Textboxen auswählen
                    Dim SETextBoxes(GrpTextBoxes.Count - 1) As TextBox
                    For i = 0 To GrpTextBoxes.Count - 1
                        SETextBoxes(i) = GrpTextBoxes(i)
                    Next
                    ElementsGroup.AddToGroup(GrpTextBoxes.Count, SETextBoxes)
                    'Zurücksetzen der Objektvariablen
                    For i = 0 To GrpTextBoxes.Count - 1
                        SETextBoxes(i) = Nothing
                    Next
                End If
            End If
            For Each RowTextbox In GrpTextBoxes
                ToolBase.ReleaseCOM(RowTextbox)
            Next
            GrpTextBoxes.Clear()
        Catch ex As Exception

        End Try
    End Sub


#End Region

#Region "Common functions"
    ''' <summary>
    ''' Deletes every sheet text box whose Layer equals the given layer's name. A missing or empty
    ''' layer is a no-op, and the text box collection must be a valid, non-null sheet collection.
    ''' </summary>
    Private Sub ClearTable(ByRef TableTextBoxes As DraftTextBoxes, ByRef TableLayer As Layer)
        'Vorbedingung: TableSheet existiert und es sind gültige Objekte
        If TableLayer Is Nothing Then Exit Sub
        If TableLayer.IsEmpty Then Exit Sub
        Dim i As Integer
        Dim LayName As String
        LayName = TableLayer.Name

        ' Walks backward because each Delete shifts the later items of the 1-based collection.
        For i = TableTextBoxes.Count To 1 Step -1
            If TableTextBoxes.Item(i).Layer = LayName Then
                TableTextBoxes.Item(i).Delete()
            End If
        Next
    End Sub
    'Complex Functions
    Private Function TextNormal(oTextBoxes As DraftTextBoxes, X As Double, Y As Double, Text As String, Width As Double, Height As Double, HAlign As TextHorizontalAlignmentConstants) As TextBox
        ' Creates one bordered cell. Corners are inset by Padding: X 0.1, Y 0.2, Width 0.01,
        ' Height 0.0035 and Padding 0.0005 give (0.1005, 0.2005)–(0.1095, 0.203). If
        ' AddByTwoPoints throws, Nothing is returned; a later failure returns a partly formatted
        ' box.
        Dim SETextbox As TextBox = Nothing
        Dim TextSettings As TextEdit = Nothing

        Try
            SETextbox = oTextBoxes.AddByTwoPoints(X + Padding, Y + Padding, 0, X + Width - Padding, Y + Height - Padding, 0)
            TextSettings = SETextbox.Edit
            SETextbox.Text = Text
            SETextbox.BorderLineStyle = "Continuous"
            SETextbox.BorderLineWidth = LineWidth
            SETextbox.BorderType = TextBorderTypeConstants.seTextBorderTypeRectangle
            SETextbox.BorderOffset = Padding
            TextSettings.TextSize = FontSize
            TextSettings.Font = Font
            TextSettings.HorizontalAlignment = HAlign
            ' After formatting, the box Height is set to the full cell Height, replacing the inset
            ' height.
            SETextbox.Height = Height
        Catch ex As Exception
        Finally
            ToolBase.ReleaseCOM(TextSettings)
        End Try
        Return SETextbox
    End Function
    ''' <summary>
    ''' Builds a two-line header cell: a primary-text box, a second-text box and a separate
    ''' border-only box around both. The reference corner and header position decide which text goes
    ''' in which band and which band is scaled by SecondTextScale. Empty texts get no box.
    ''' </summary>
    Private Function TextBox2Languages(ByRef oTextBoxes As DraftTextBoxes, X As Double, Y As Double, Text1 As String, Text2 As String, Width As Double, Height1 As Double, Height2 As Double, HAlign As TextHorizontalAlignmentConstants) As List(Of TextBox)
        Dim SheetTextbox As New List(Of TextBox)
        Dim uppTextbox As TextBox = Nothing
        Dim uppTextSettings As TextEdit = Nothing
        Dim lowTextbox As TextBox = Nothing
        Dim lowTextSettings As TextEdit = Nothing
        Dim upperText As String = Text1
        Dim lowerText As String = Text2
        Dim upperTextScale As Double = 1
        ' By default the first box holds Text1 at full size and the second holds Text2 scaled by
        ' SecondTextScale.
        Dim lowerTextScale As Double = _SecondTextScale
        Dim ColUpperLeft As Double = X + _Padding
        Dim ColUpperRight As Double = X + Width - Padding
        Dim ColLowerUpper As Double = Y + Height1 - Padding
        Dim ColLowerLower As Double = Y
        'nur relevant, wenn Reihenfolge getauscht wird (ReferencePoint oben, Überschrift am Schluss, sonst Standard)
        Dim ColUpperLower As Double = ColLowerLower - Height2 + Padding

        Try
            If ReferencePointPosition = TablePositionType.TopLeft Or ReferencePointPosition = TablePositionType.TopRight Then
                If Not HeaderDisplay = HeaderDisplayType.HeaderTop Then
                    'Get reference point at the top, but write headers at the bottom
                    ColLowerLower = Y + (Height1 - Height2)
                    ColUpperLower = ColLowerLower - Height1 + Padding
                    upperText = Text2
                    lowerText = Text1
                    lowerTextScale = 1
                    upperTextScale = SecondTextScale
                End If
            Else    'Undefined, BottomLeft, BottomRight
                If HeaderDisplay = HeaderDisplayType.HeaderTop Then
                    'Get reference point at the bottom, but write headers at the top
                    ColLowerUpper = Y + Padding
                    ColLowerLower = Y + Height2
                    ColUpperLower = ColLowerLower + Height1 - Padding

                    upperText = Text2
                    lowerText = Text1
                    lowerTextScale = 1
                    upperTextScale = SecondTextScale
                Else
                    'Get reference point at the bottom and write headers at the bottom
                    ColLowerUpper = Y + Padding
                    ' Bottom reference with a bottom header: Text1 fills Y+Padding to Y+Height1
                    ' and Text2 sits above it up to Y+Height1+Height2−Padding, without swapping.
                    ColLowerLower = Y + Height1
                    ColUpperLower = ColLowerLower + Height2 - Padding
                End If
            End If

            'Add & format first text
            If Not String.IsNullOrEmpty(upperText) Then
                ' This box and the next get no border; the border comes from the third box, which
                ' spans both bands.
                uppTextbox = oTextBoxes.AddByTwoPoints(ColUpperLeft, ColLowerUpper, 0, ColUpperRight, ColLowerLower, 0)
                SheetTextbox.Add(uppTextbox)
                uppTextSettings = uppTextbox.Edit
                uppTextbox.Text = upperText
                uppTextSettings.TextSize = FontSize * upperTextScale
                uppTextSettings.Font = Font
                uppTextSettings.HorizontalAlignment = HAlign
            End If

            'Add & format second text
            If Not String.IsNullOrEmpty(lowerText) Then
                ' The two corner points describe the adjacent band: ColLowerLower is the shared
                ' edge of the two text boxes.
                lowTextbox = oTextBoxes.AddByTwoPoints(ColUpperLeft, ColLowerLower, 0, ColUpperRight, ColUpperLower, 0)
                SheetTextbox.Add(lowTextbox)
                lowTextbox.Text = lowerText
                lowTextSettings = lowTextbox.Edit
                lowTextSettings.TextSize = FontSize * lowerTextScale
                lowTextSettings.Font = Font
                lowTextSettings.HorizontalAlignment = HAlign
            End If

            'Add & format borders around everything
            If Not String.IsNullOrEmpty(Text1) Then
                ' The border box is added only when Text1 is non-empty. A secondary pass that
                ' blanks Text therefore yields the scaled text alone, with no frame.
                uppTextbox = oTextBoxes.AddByTwoPoints(ColUpperLeft, ColLowerUpper, 0, ColUpperRight, ColUpperLower, 0)
                SheetTextbox.Add(uppTextbox)
                uppTextbox.BorderLineStyle = "Continuous"
                uppTextbox.BorderLineWidth = LineWidth
                uppTextbox.BorderType = TextBorderTypeConstants.seTextBorderTypeRectangle
                uppTextbox.BorderOffset = Padding
            End If
        Catch ex As Exception
        Finally
            ToolBase.ReleaseCOM(uppTextSettings)
            ToolBase.ReleaseCOM(lowTextSettings)
        End Try

        ' Boxes created before an exception are still returned, so the caller can group and
        ' release them.
        Return SheetTextbox
    End Function

    ''' <summary>
    ''' Same box and border as TextNormal, but the text size is half of FontSize; FontSize 0.0025
    ''' gives 0.00125.
    ''' </summary>
    Private Function TextHalbe(SETextBoxes As DraftTextBoxes, X As Double, Y As Double, Text As String, Width As Double, Height As Double, HAlign As TextHorizontalAlignmentConstants) As TextBox
        Dim NewTextBox As TextBox = Nothing
        Dim TextSettings As TextEdit = Nothing

        Try
            NewTextBox = SETextBoxes.AddByTwoPoints(X + Padding, Y + Padding, 0, X + Width - Padding, Y + Height - Padding, 0)
            TextSettings = NewTextBox.Edit
            NewTextBox.Text = Text
            NewTextBox.BorderLineStyle = "Continuous"
            NewTextBox.BorderLineWidth = LineWidth
            NewTextBox.BorderType = TextBorderTypeConstants.seTextBorderTypeRectangle
            NewTextBox.Edit.TextSize = FontSize / 2
            NewTextBox.BorderOffset = Padding
            NewTextBox.Edit.Font = Font
            NewTextBox.Edit.HorizontalAlignment = HAlign
            NewTextBox.Height = Height
        Catch ex As Exception
        Finally
            ToolBase.ReleaseCOM(TextSettings)
        End Try
        Return NewTextBox
    End Function
#End Region
#End Region

#Region "Sub Classes"
    ''' <summary>
    ''' Per-column settings: the index fixed at creation, the translation key, the primary and
    ''' secondary texts, the width and the visibility. Instances are created only by the ColumnCount
    ''' setter.
    ''' </summary>
    Friend Class HeaderInfo
        Public ReadOnly Property Index As Integer
            Get
                Return _index
            End Get
        End Property

        ''' <summary>
        ''' SetHeaderTexts uses the key as the translation lookup key; the default is "Header" plus
        ''' the one-based column number.
        ''' </summary>
        Public Property Key As String
            Get
                Return _Key
            End Get
            Set(value As String)
                _Key = value
            End Set
        End Property
        Public Property Text As String
            Get
                Return _Text
            End Get
            Set(value As String)
                _Text = value
            End Set
        End Property
        Public Property TextHAlign As TextHorizontalAlignmentConstants
            Get
                Return _TextHAlign
            End Get
            Set(value As TextHorizontalAlignmentConstants)
                _TextHAlign = value
            End Set
        End Property
        Public Property SecondText As String
            Get
                Return _SecondText
            End Get
            Set(value As String)
                _SecondText = value
            End Set
        End Property
        Public Property SecondTextHAlign As TextHorizontalAlignmentConstants
            Get
                Return _SecondTextHAlign
            End Get
            Set(value As TextHorizontalAlignmentConstants)
                _SecondTextHAlign = value
            End Set
        End Property
        ''' <summary>
        ''' Hidden columns keep their width but add nothing to the table's Width or to the X steps.
        ''' </summary>
        Public Property Width As Double
            Get
                Return _Width
            End Get
            Set(value As Double)
                _Width = value
            End Set
        End Property
        ''' <summary>
        ''' False skips this column in the header and in every row, and the remaining columns close
        ''' up without a gap.
        ''' </summary>
        Public Property Show As Boolean
            Get
                Return _Show
            End Get
            Set(value As Boolean)
                _Show = value
            End Set
        End Property
        Private _Key As String
        Private _Text As String
        Private _TextHAlign As TextHorizontalAlignmentConstants
        Private _SecondText As String
        Private _SecondTextHAlign As TextHorizontalAlignmentConstants
        Private _Width As Double
        Private _Show As Boolean
        Private _index As Integer
        Public Sub New(i As Integer)
            _index = i
        End Sub
        ''' <summary>
        ''' Returns the current display text, for example after SetHeaderTexts has translated it.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return _Text
        End Function
    End Class
    ''' <summary>
    ''' One data row: its cells in column order and its own box height. AddRow sets the height from
    ''' RowHeight, though drawing steps by RowHeight regardless.
    ''' </summary>
    Friend Class RowInfo
        Public Sub New(i As Integer)
            _index = i
            RowCells = New List(Of RowCell)
        End Sub
        Public ReadOnly Property Index As Integer
            Get
                Return _index
            End Get
        End Property
        Public Property RowCells As List(Of RowCell)
            Get
                Return _RowCells
            End Get
            Set(value As List(Of RowCell))
                _RowCells = value
            End Set
        End Property
        Public Property Height As Double
            Get
                Return _Height
            End Get
            Set(value As Double)
                _Height = value
            End Set
        End Property
        Private _RowCells As List(Of RowCell)
        Private _Height As Double
        Private _index As Integer
        ''' <summary>
        ''' Shows the cell count, for example "Cells (3)".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return "Cells (" & RowCells.Count.ToString & ")"
        End Function
    End Class
    ''' <summary>
    ''' One cell's text, alignment and size mode; AddRow creates it and takes the alignment from its
    ''' header.
    ''' </summary>
    Friend Class RowCell
        Public Property Text As String
            Get
                Return _Text
            End Get
            Set(value As String)
                _Text = value
            End Set
        End Property
        ''' <summary>
        ''' True makes ZeichneDatenZeile draw the cell through TextHalbe, at half the font size.
        ''' </summary>
        Public Property IsHalf As Boolean = False
        Public Property TextHAlign As TextHorizontalAlignmentConstants = _
                                                    TextHorizontalAlignmentConstants.seTextHorizontalAlignmentLeft
        Private _Text As String
    End Class
#End Region
End Class
