Imports System.Drawing
Imports System.IO

Public Class ReloadTests
    <Fact>
    Public Sub ReloadListsCartsAndCarpetsAndFillsTheGrid()
        Dim form = LoadedForm()
        ' Refreshing again, though LoadedForm already did, lets Run collect this refresh's
        ' messages.
        Dim r = Run(Sub() form.B_Refresh.PerformClick())
        Assert.Equal({"1", "2", "3 (leer)"}, form.LB_Lines.Items.Cast(Of Object).Select(Function(o) o.ToString))
        Assert.Equal({"101", "102", "103", "104 orange", "105 rot"}, Listed(form))
        ' Each key in that message is followed by a comma, so the one carpet on several carts
        ' gives Keys: 104,.
        Assert.Contains(r.Messages, Function(m) m.EndsWith("Keys: 104,"))
        ' Carpet 104 is listed under both carts, and each group ends with a sum row: 3 × 0.392 =
        ' 1.176 and 0.213 + 0.392 = 0.605.
        Assert.Equal({"1|101|30|Velours|10|0.626|0.392", "1|102|30|Velours|10|0.626|0.392", "1|104|30|Velours|10|0.626|0.392", "|||||Summe: |1.176",
                      "2|103|20|Schlinge|10|0.462|0.213", "2|104|30|Velours|10|0.626|0.392", "|||||Summe: |0.605"}, Rows(form))
        Dim red = form.DGV_Result.Rows.Cast(Of DataGridViewRow).Select(Function(row) row.DefaultCellStyle.ForeColor = Color.Red)
        ' Red text falls only on cart 1's row for 104 and on cart 1's sum row; 104's row under
        ' cart 2 keeps the default colour.
        Assert.Equal({False, False, True, True, False, False, False}, red)
        form.Close()
    End Sub

    <Fact>
    Public Sub ReloadTakesOddCarpetsAndPassesOverOldPolylines()
        ' An old-style polyline on the cart line layer, a carpet block without roll start point on
        ' cart 2's last vertex, and a carpet with a non-numeric POS before the others.
        Dim dwg = Path.GetTempFileName()
        ' The example drawing is edited as text. Before the first Teppich insert at 10,0 come a
        ' Rolle block, carpet 106 inserted from it at (36,25) and a Teppich with POS X at (50,0).
        ' A POLYLINE2D goes before the first cart line.
        File.WriteAllText(dwg, File.ReadAllText(Example("Beispiel.dwg")).
            Replace("INSERT TEPPICH Teppich 10,0 ", String.Join(vbLf, "BLOCK Rolle", "POLYLINE 0 -2,-1 2,-1 2,1 -2,1 -2,-1", "ATTDEF 0 TYP 0,0", "ATTDEF 0 POS 0,0",
                    "ATTDEF 0 LAENGE 0,0", "END", "INSERT TEPPICH Rolle 36,25 TYP=Schlinge POS=106 LAENGE=20", "INSERT TEPPICH Teppich 50,0 TYP=Velours POS=X LAENGE=30",
                    "INSERT TEPPICH Teppich 10,0 ")).
            Replace("POLYLINE WAGENLINIE 0,0 ", "POLYLINE2D WAGENLINIE 0,0 5,5" & vbLf & "POLYLINE WAGENLINIE 0,0 "))
        Dim form = LoadedForm(dwg)
        ' The POLYLINE2D on the line layer adds no line to the list.
        Assert.Equal({"1", "2", "3 (leer)"}, form.LB_Lines.Items.Cast(Of Object).Select(Function(o) o.ToString))
        ' Carpet 106 is listed although Rolle does not match the Tepp* block name, while the
        ' carpet with POS X is not listed.
        Assert.Equal({"101", "102", "103", "104 orange", "105 rot", "106"}, Listed(form))
        Assert.Empty(form.LB_EmptyVerts.Items)
        ' Row 6 is cart 2's last carpet row, after 103 and 104, and carries the same Schlinge 20 m
        ' figures as 103.
        Assert.Equal("2|106|20|Schlinge|10|0.462|0.213", Rows(form)(6))
        form.Close()
        File.Delete(dwg)
    End Sub

    <Fact>
    Public Sub ReloadWithoutCartLineLayerShowsItsMessage()
        Dim form = LoadedForm()
        TORTERIO.myClasses.AppSettings.getSharedInstance.CartLine_Layername = ""
        ' An empty line layer name stops the refresh with exactly this one message.
        Assert.Equal({"Kein Wagen-Linien-Layername definiert"}, Run(Sub() form.B_Refresh.PerformClick()).Messages)
        form.Close()
    End Sub
End Class

Public Class SettingsTests
    <Fact>
    Public Sub PropertyGridRefusesForbiddenCharactersAndSavesGoodValues()
        Dim form = StartedForm()
        Dim root = form.PG_Settings.SelectedGridItem
        ' The test climbs from the selected item to the root so that every category can be
        ' searched by label.
        Do While root.Parent IsNot Nothing
            root = root.Parent
        Loop
        Dim item = root.GridItems.Cast(Of GridItem).SelectMany(Function(c) c.GridItems.Cast(Of GridItem)).Single(Function(g) g.Label = "Wagen-Block Layername")
        ' Setting the value through the property descriptor goes the way an edit in the grid does.
        ' The semicolon is refused and the stored value stays WAGEN.
        Dim r = Run(Sub() item.PropertyDescriptor.SetValue(form.PG_Settings.SelectedObject, "WA;GEN"))
        Assert.Equal({"Ungültige Zeichen in Layername (nicht erlaubt: \/|:;*""'=?<>)"}, r.Messages)
        Assert.Equal("WAGEN", TORTERIO.My.Settings.CartBlockLayerName)
        Assert.Empty(Run(Sub() item.PropertyDescriptor.SetValue(form.PG_Settings.SelectedObject, "WAGEN_NEU")).Messages)
        ' Reload reads the settings back from storage, so the good value must have been saved, not
        ' only held in memory.
        TORTERIO.My.Settings.Reload()
        Assert.Equal("WAGEN_NEU", TORTERIO.My.Settings.CartBlockLayerName)
        form.Close()
    End Sub
End Class
