Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA

''' <summary>Places the table in a corner of the drawing border.</summary>
Friend Class AutoDoc

    ''' <summary>
    ''' X and Y become the selected corner (SelectPosWPF) of the border, which is the range of the
    ''' background sheet's 2D lines, or the sheet itself when there are none. The table's reference
    ''' corner is that corner, so the table lies inside the border.
    ''' </summary>
    Friend Shared Sub GetAutoDockPosition(ThisSheet As Sheet, TabAttributes As TolTableProperties,
                                          ByRef X As Double, ByRef Y As Double, Height As Double, Width As Double)
        Dim Setup As SheetSetup = ThisSheet.SheetSetup
        Dim Left As Double = 0, Bottom As Double = 0, Right As Double = Setup.SheetWidth, Top As Double = Setup.SheetHeight
        Dim Lines As Lines2d = If(ThisSheet.BackgroundVisible AndAlso ThisSheet.Background IsNot Nothing, ThisSheet.Background.Lines2d, Nothing)
        If Lines IsNot Nothing AndAlso Lines.Count > 0 Then
            Dim x1, y1, x2, y2 As Double
            For i As Integer = 1 To Lines.Count
                Lines.Item(i).Range(x1, y1, x2, y2)
                Left = If(i = 1, x1, Math.Min(Left, x1))
                Bottom = If(i = 1, y1, Math.Min(Bottom, y1))
                Right = If(i = 1, x2, Math.Max(Right, x2))
                Top = If(i = 1, y2, Math.Max(Top, y2))
            Next
        End If

        Select Case TabAttributes.SelectPosWPF
            Case TolTablePreferences.TablePosition.TopLeft, TolTablePreferences.TablePosition.BottomLeft
                X = Left
            Case Else
                X = Right
        End Select
        Select Case TabAttributes.SelectPosWPF
            Case TolTablePreferences.TablePosition.TopLeft, TolTablePreferences.TablePosition.TopRight
                Y = Top
            Case Else
                Y = Bottom
        End Select
        ToolBase.ReleaseCOM(Setup)
    End Sub

End Class
