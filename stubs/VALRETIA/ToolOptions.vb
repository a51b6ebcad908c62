' Replacement for the VALRETIA tool framework: a tool's global settings in its settings file (XML), a
' dialog to edit them, and values kept as XML in a sheet's attributes.
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports VALRETIA.SolidEdge

Namespace VALRETIA

    Public Class ToolOptions(Of T As {Class, New})
        Public ReadOnly Property SettingsFile As String
        Public Property GlobalConfig As T

        ''' <summary>Reads the settings file; with no file (or one of another type) the defaults of New T.</summary>
        Public Sub New(SettingsFile As String)
            Me.SettingsFile = SettingsFile
            GlobalConfig = If(ReadFile(Of T)(), New T)
        End Sub

        ''' <summary>The settings file read as U, Nothing when there is no file or it holds no U.</summary>
        Public Function ReadFile(Of U As Class)() As U
            If Not File.Exists(SettingsFile) Then Return Nothing
            Return FromXml(Of U)(File.ReadAllText(SettingsFile))
        End Function

        Public Sub Save()
            File.WriteAllText(SettingsFile, ToXml(GlobalConfig))
        End Sub

        ''' <summary>Shows GlobalConfig in a property grid; OK saves it, Cancel puts back what it was.</summary>
        Public Function ShowDialog() As DialogResult
            Dim Before As String = ToXml(GlobalConfig)
            Using Dialog As New Form With {.Text = Path.GetFileName(SettingsFile), .Size = New Size(500, 600),
                                           .StartPosition = FormStartPosition.CenterScreen}
                Dim Ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
                Dim Cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
                Dim Buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 35, .FlowDirection = FlowDirection.RightToLeft}
                Buttons.Controls.AddRange({Cancel, Ok})
                Dialog.Controls.Add(New PropertyGrid With {.Dock = DockStyle.Fill, .SelectedObject = GlobalConfig})
                Dialog.Controls.Add(Buttons)
                Dialog.AcceptButton = Ok
                Dialog.CancelButton = Cancel
                ShowDialog = Dialog.ShowDialog()
            End Using
            If ShowDialog = DialogResult.OK Then
                Save()
            Else
                GlobalConfig = FromXml(Of T)(Before)
            End If
        End Function

        ''' <summary>The value kept in the sheet's attribute, Nothing when absent.</summary>
        Public Function ReadAttributesFromSheet(Of U As Class)(Sheet As Object, ListName As String, AttrName As String) As U
            Dim Attributes As New SEAttributes With {.AttributeListName = ListName}
            If Not Attributes.IsAttributePresent(Sheet, AttrName, 0) Then Return Nothing
            Return FromXml(Of U)(Attributes.GetAttributeByName(Sheet, AttrName))
        End Function

        Public Sub SaveAttributesToSheet(Of U)(Sheet As Object, ListName As String, AttrName As String, Value As U)
            Dim Attributes As New SEAttributes With {.AttributeListName = ListName}
            Attributes.SetAttributeByName(Sheet, AttrName, ToXml(Value))
        End Sub

        Private Shared Function ToXml(Value As Object) As String
            Using Writer As New StringWriter
                Dim Serializer As New XmlSerializer(Value.GetType())
                Serializer.Serialize(Writer, Value)
                Return Writer.ToString()
            End Using
        End Function

        ''' <summary>Nothing when the XML's root is not a U. XmlSerializer appends the items it reads to a
        ''' list that U's constructor filled; each list is therefore read again on its own and replaces it.</summary>
        Private Shared Function FromXml(Of U As Class)(Xml As String) As U
            Dim Serializer As New XmlSerializer(GetType(U))
            Dim Doc As XDocument = XDocument.Parse(Xml)
            If Not Serializer.CanDeserialize(Doc.CreateReader()) Then Return Nothing
            Dim Result As U = DirectCast(Serializer.Deserialize(Doc.CreateReader()), U)
            For Each Prop In GetType(U).GetProperties()
                Dim Element As XElement = Doc.Root.Element(Prop.Name)
                If Element IsNot Nothing AndAlso Prop.CanWrite AndAlso GetType(IList).IsAssignableFrom(Prop.PropertyType) Then
                    Dim ListSerializer As New XmlSerializer(Prop.PropertyType, New XmlRootAttribute(Prop.Name))
                    Prop.SetValue(Result, ListSerializer.Deserialize(Element.CreateReader()))
                End If
            Next
            Return Result
        End Function
    End Class

End Namespace
