Imports System.Windows.Forms

''' <summary>
''' Asks for the default symbol: its roughness and production method, picked from the settings'
''' lists or typed.
''' </summary>
Friend Class FormDefaultSymbol
    Inherits Form

    ''' <summary>
    ''' The DropDown style lets the user either pick an entry from the settings' list or type any
    ''' other value. AskDefaultSymbol reads the box's Text, so a typed value counts just like a
    ''' picked one.
    ''' </summary>
    Friend ReadOnly Roughness As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDown, .Width = 200}
    Friend ReadOnly ProductionMethod As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDown, .Width = 200}

    Public Sub New(Config As ToolGlobalPreferences, Nls As VALRETIA.Framework.Text.NLS)
        Dim MsgNo As Integer
        ' A button with a DialogResult closes the modal dialog with that result when clicked, so
        ' neither button needs a Click handler.
        Dim Ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        Dim Cancel As New Button With {.Text = Nls.GetNLString("FormDefaultSymbol.Cancel", MsgNo), .DialogResult = DialogResult.Cancel}
        ' With two columns, the controls fill the panel row by row: each label sits left of its
        ' combo box, and OK and Cancel share the last row.
        Dim Layout As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2}

        Roughness.Items.AddRange(Config.ListSurfaceRoughness.ToArray())
        ProductionMethod.Items.AddRange(Config.ListProductionMethod.ToArray())
        Layout.Controls.Add(New Label With {.Text = Nls.GetNLString("FormDefaultSymbol.Roughness", MsgNo), .AutoSize = True})
        Layout.Controls.Add(Roughness)
        Layout.Controls.Add(New Label With {.Text = Nls.GetNLString("FormDefaultSymbol.ProductionMethod", MsgNo), .AutoSize = True})
        Layout.Controls.Add(ProductionMethod)
        Layout.Controls.Add(Ok)
        Layout.Controls.Add(Cancel)
        Controls.Add(Layout)

        Text = Nls.GetNLString("FormDefaultSymbol.Title", MsgNo)
        ' These make Enter act as OK and Esc act as Cancel.
        AcceptButton = Ok
        CancelButton = Cancel
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Drawing.Size(360, 110)
    End Sub

    ''' <summary>A machining symbol with the roughness and production method chosen; Nothing on Cancel.</summary>
    Friend Function AskDefaultSymbol() As SurfFinishSymb
        ' Closing the window from its title bar also gives a result other than OK, so that case
        ' returns Nothing as well, and CollectSymbols then ends.
        If ShowDialog() <> DialogResult.OK Then Return Nothing
        ' The type is always machining. An untouched box gives an empty string, not Nothing.
        Return New SurfFinishSymb With {
            .SurfaceFinishSymbol = SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants.igMachining,
            .SamplingLength = Roughness.Text,
            .ProductionMethod = ProductionMethod.Text}
    End Function

End Class
