Imports System.Drawing

Public Class ListTests
    ''' <summary>
    ''' These are grid back colours: Orange marks the carpets of the selected cart and Red the
    ''' carpet selected in the list, as the click test below asserts.
    ''' </summary>
    Private Shared ReadOnly Orange As Color = Color.FromArgb(255, 242, 204)
    Private Shared ReadOnly Red As Color = Color.FromArgb(252, 228, 214)

    Private Shared Function Marked(form As F_CarpetToCart) As String()
        ' LightSteelBlue is the back colour the list gives to carpets on the clicked cart.
        Return form.LSTV_Carpets.Items.Cast(Of ListViewItem).Where(Function(i) i.BackColor = Color.LightSteelBlue).Select(Function(i) i.Text).ToArray
    End Function

    ''' <summary>The grid rows of that back colour, by their POS.</summary>
    Private Shared Function RowsIn(form As F_CarpetToCart, c As Color) As String()
        Return form.DGV_Result.Rows.Cast(Of DataGridViewRow).Where(Function(r) r.DefaultCellStyle.BackColor = c).Select(Function(r) CStr(r.Cells(1).Value)).ToArray
    End Function

    ''' <summary>
    ''' Each click runs inside Run, so abort message boxes are closed and their texts collected.
    ''' </summary>
    Private Shared Function Zoom(button As Button) As (Messages As List(Of String), Console As String)
        Return Run(Sub() button.PerformClick())
    End Function

    <Fact>
    Public Sub EmptyVerticesAreListedAndTheZoomButtonsCentreTheView()
        Dim form = LoadedForm()
        ' The only vertex without a carpet is cart 2's last one at (36,25,0). ReloadTests puts
        ' carpet 106 there, and the list goes empty.
        Assert.Equal({"(36,25,0)"}, form.LB_EmptyVerts.Items.Cast(Of Object).Select(Function(o) o.ToString))

        ' With nothing selected, each zoom button aborts with its message box. Points and lines
        ' then zoom to a 2 by 2 window centred on the item.
        Assert.Equal({"Kein gültiger Punkt gewählt. Funktion abgebrochen"}, Zoom(form.B_ZoomPt).Messages)
        form.LB_EmptyVerts.SelectedIndex = 0
        Assert.Contains("Ansicht: Mitte (36,25,0), Breite 2, Höhe 2", Zoom(form.B_ZoomPt).Console)

        Assert.Equal({"Kein gültiger Wagen gewählt. Funktion abgebrochen"}, Zoom(form.B_ZoomLine).Messages)
        form.LB_Lines.SelectedItem = "2"
        Assert.Contains("Ansicht: Mitte (0,20,0), Breite 2, Höhe 2", Zoom(form.B_ZoomLine).Console)
        Assert.True(ModelSpace(Of Polyline)()(1).IsHighlighted)
        form.LB_Lines.SelectedItem = "3 (leer)"
        Assert.Contains("Ansicht: Mitte (0,40,0), Breite 2, Höhe 2", Zoom(form.B_ZoomLine).Console)

        Assert.Equal({"Kein gültiger Teppich gewählt. Funktion abgebrochen"}, Zoom(form.B_ZoomCarp).Messages)
        form.LSTV_Carpets.Items(0).Selected = True
        ' The window is 2:1 and centred at (12,1), not on the block's insertion point (10,0); the
        ' block itself is highlighted.
        Assert.Contains("Ansicht: Mitte (12,1,0), Breite 5.714, Höhe 2.857", Zoom(form.B_ZoomCarp).Console)
        Assert.True(ModelSpace(Of BlockReference).Single(Function(b) b.Position.ToString = "(10,0,0)").IsHighlighted)
        ' With the line layer set to a name no polyline has, a refresh finds no lines and so no
        ' empty vertices.
        TORTERIO.myClasses.AppSettings.getSharedInstance.CartLine_Layername = "NIX"
        Run(Sub() form.B_Refresh.PerformClick())
        Assert.Empty(form.LB_EmptyVerts.Items)
        form.Close()
    End Sub

    <Fact>
    Public Sub ClicksOnCartsAndCarpetsMarkTheirPartners()
        Dim form = LoadedForm()
        form.LB_Lines.SelectedItem = "1"
        ' Setting SelectedItem raises no MouseClick, so OnMouseClick is called to run the form's
        ' click handling on the current selection.
        Raise(form.LB_Lines, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        ' Carpet 104 is in cart 1's grid rows, yet it is marked neither in the list nor in the
        ' grid.
        Assert.Equal({"101", "102"}, Marked(form))
        Assert.Equal({"101", "102"}, RowsIn(form, Orange))
        form.LB_Lines.SelectedItem = "2"
        Raise(form.LB_Lines, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        Assert.Equal({"103"}, form.LSTV_Carpets.SelectedItems.Cast(Of ListViewItem).Select(Function(i) i.Text))
        form.LB_Lines.SelectedItem = "3 (leer)"
        Raise(form.LB_Lines, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        Assert.Empty(Marked(form))

        ' The mouse down comes first, as in a real click, and then the item is selected; the lines
        ' list follows to that carpet's cart.
        Raise(form.LSTV_Carpets, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        form.LSTV_Carpets.Items(1).Selected = True
        Assert.Equal("1", form.LB_Lines.SelectedItem)
        Assert.Equal({"102"}, RowsIn(form, Red))
        Assert.Equal({"101"}, RowsIn(form, Orange))
        Raise(form.LSTV_Carpets, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        ' Item 4 is carpet 105, which is on no cart, so no line stays selected.
        form.LSTV_Carpets.Items(4).Selected = True
        Assert.Equal(-1, form.LB_Lines.SelectedIndex)
        form.Close()
    End Sub

    <Fact>
    Public Sub CarpetListFiltersFollowTheTwoChecks()
        Dim form = LoadedForm()
        Dim shown = Function() Listed(form)
        ' Unchecking the in-cart box leaves only 105. Carpet 104, on two carts, counts as being in
        ' a cart.
        form.CHK_CarpInCart.Checked = False
        Assert.Equal({"105 rot"}, shown())
        form.CHK_CarpNotInCart.Checked = False
        Assert.Empty(shown())
        form.CHK_CarpInCart.Checked = True
        Assert.Equal({"101", "102", "103"}, shown())
        form.CHK_CarpNotInCart.Checked = True
        Assert.Equal({"101", "102", "103", "104 orange", "105 rot"}, shown())
        form.Close()
    End Sub
End Class
