Imports System.Drawing

Public Class ReloadTests
    Private Shared Function Items(form As F_CarpetToCart) As List(Of String)
        Return form.LSTV_Carpets.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & If(i.BackColor = Color.FromArgb(255, 128, 128), " rot", "")).ToList
    End Function

    <Fact>
    Public Sub ReloadListsCartsAndCarpetsAndFillsTheGrid()
        Dim form = LoadedForm()
        Dim r = Run(Sub() form.B_Refresh.PerformClick())
        Assert.Equal({"1", "2", "3 (leer)"}, form.LB_Lines.Items.Cast(Of Object).Select(Function(o) o.ToString))
        Assert.Equal({"101", "102", "103", "104 rot", "105 rot"}, Items(form))
        Assert.Contains(r.Messages, Function(m) m.EndsWith("Keys: 104,"))
        Assert.Equal({"1|101|30|Velours|10|0.626|0.392", "1|102|30|Velours|10|0.626|0.392", "1|104|30|Velours|10|0.626|0.392", "|||||Summe: |1.176",
                      "2|103|20|Schlinge|10|0.462|0.213", "2|104|30|Velours|10|0.626|0.392", "|||||Summe: |0.605"}, Rows(form))
        Dim red = form.DGV_Result.Rows.Cast(Of DataGridViewRow).Select(Function(row) row.DefaultCellStyle.ForeColor = Color.Red)
        Assert.Equal({False, False, True, True, False, False, False}, red)
        form.Close()
    End Sub

    <Fact>
    Public Sub ReloadWithoutCartLineLayerShowsItsMessage()
        Dim form = LoadedForm()
        TORTERIO.myClasses.AppSettings.getSharedInstance.CartLine_Layername = ""
        Assert.Equal({"Kein Wagen-Linien-Layername definiert"}, Run(Sub() form.B_Refresh.PerformClick()).Messages)
        form.Close()
    End Sub
End Class

Public Class SettingsTests
    <Fact>
    Public Sub PropertyGridRefusesForbiddenCharactersAndSavesGoodValues()
        Configure()
        OpenDrawing()
        Dim form As F_CarpetToCart = Nothing
        Run(Sub() form = StartForm())
        Dim root = form.PG_Settings.SelectedGridItem
        Do While root.Parent IsNot Nothing
            root = root.Parent
        Loop
        Dim item = root.GridItems.Cast(Of GridItem).SelectMany(Function(c) c.GridItems.Cast(Of GridItem)).Single(Function(g) g.Label = "Wagen-Block Layername")
        Dim r = Run(Sub() item.PropertyDescriptor.SetValue(form.PG_Settings.SelectedObject, "WA;GEN"))
        Assert.Equal({"Ungültige Zeichen in Layername (nicht erlaubt: \/|:;*""'=?<>)"}, r.Messages)
        Assert.Equal("WAGEN", TORTERIO.My.Settings.CartBlockLayerName)
        Assert.Empty(Run(Sub() item.PropertyDescriptor.SetValue(form.PG_Settings.SelectedObject, "WAGEN_NEU")).Messages)
        TORTERIO.My.Settings.Reload()
        Assert.Equal("WAGEN_NEU", TORTERIO.My.Settings.CartBlockLayerName)
        form.Close()
    End Sub
End Class
