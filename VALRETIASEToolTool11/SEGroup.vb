' Finds, deletes and creates sheet groups identified by a UserDefinedName, which falls back to
' "Oberflaechensymbole" when the constructor gets an empty name. The drawing code calls these in
' order: read the old group's corner, delete that group, then add a fresh group under the same
' name and read its corner again. Each method releases the sheet's Groups collection before
' returning.
Imports VALRETIA.Framework.Geometry

Friend Class SEGroup

    Private _GroupName As String = "Oberflaechensymbole"

    Public Sub New(GroupName As String)
        If GroupName <> "" Then
            _GroupName = GroupName
        End If
    End Sub

    Public Function GetSymbolGroupPosition(thisSheet As SolidEdgeDraft_VALRETIA.Sheet) As Point2D
        Dim SESymbolGroups As SolidEdgeFrameworkSupport_VALRETIA.Groups = Nothing
        Dim GroupPosition As Point2D = Nothing

        SESymbolGroups = thisSheet.Groups

        Dim i As Integer
        Dim RangeMaxX, RangeMaxY As Double

        ' The scan runs from the highest index down, so when several groups share the name, the
        ' one with the highest index is used.
        For i = SESymbolGroups.Count To 1 Step -1
            ' An error while reading an item is ignored and the scan goes on to the next group.
            Try
                If SESymbolGroups.Item(i).UserDefinedName = _GroupName Then
                    GroupPosition = New Point2D
                    ' The first two Range outputs go into GroupPosition as the group's minimum corner.
                    ' Nothing is returned when no group matches.
                    SESymbolGroups.Item(i).Range(GroupPosition.X, GroupPosition.Y, RangeMaxX, RangeMaxY)
                    Exit For
                End If
            Catch ex As Exception

            End Try
        Next

        ToolBase.ReleaseCOM(SESymbolGroups)

        Return GroupPosition

    End Function

    Public Sub DeleteGroup(thisSheet As SolidEdgeDraft_VALRETIA.Sheet)
        Dim SESymbolGroups As SolidEdgeFrameworkSupport_VALRETIA.Groups = Nothing

        SESymbolGroups = thisSheet.Groups

        For i As Integer = SESymbolGroups.Count To 1 Step -1
            Try
                ' Only the first match from the top is deleted; any other groups with the same
                ' name stay on the sheet.
                If SESymbolGroups.Item(i).UserDefinedName = _GroupName Then
                    SESymbolGroups.Item(i).Delete()
                    Exit For
                End If
            Catch ex As Exception

            End Try
        Next

        ToolBase.ReleaseCOM(SESymbolGroups)

    End Sub

    Public Function AddGroup(thisSheet As SolidEdgeDraft_VALRETIA.Sheet) As SolidEdgeFrameworkSupport_VALRETIA.Group

        Dim SESymbolGroups As SolidEdgeFrameworkSupport_VALRETIA.Groups = Nothing

        ' Any failure to get the collection or add the group yields Nothing, which the caller
        ' checks before drawing. The returned group itself is not released here.
        Try
            SESymbolGroups = thisSheet.Groups
            Return SESymbolGroups.Add(_GroupName)
        Catch ex As Exception
            Return Nothing
        Finally
            ToolBase.ReleaseCOM(SESymbolGroups)
        End Try
    End Function
End Class
