Imports System.IO
Imports AcApp = Autodesk.AutoCAD.ApplicationServices.Application

''' <summary>
''' Each test starts its own form on a freshly opened drawing through the TestHost helpers and
''' queues the command-line answers with Typed before clicking. Changes to the shared AppSettings
''' instance are set back by Configure in the next LoadedForm or StartedForm.
''' </summary>
Public Class DrawTests
    <Fact>
    Public Sub NewLineJoinsThePickedCartToItsCarpets()
        Dim form = LoadedForm()
        ' cart 3, carpet 105, carpet 101 (on cart 1), carpet 105 again, carpet 104 (overflows cart 3's 0.5 m²)
        Typed("1,41", "39.5,43", "11,0.5", "39.5,43.5", "31,11")
        Dim r = Run(Sub() form.B_DrawLine.PerformClick())
        ' Prompt lines (those containing wählen or starting with Wagen zu or Key) are dropped, so
        ' only the program's own reports remain, in the order they were written.
        Dim said = r.Console.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(l) Not l.Contains("wählen") AndAlso Not l.StartsWith("Wagen zu") AndAlso Not l.StartsWith("Key"))
        ' Carpet 105 brings the cart to 0.328 m². Carpet 101 and the second pick of 105 are
        ' refused as already placed. Carpet 104 needs 0.392 m² but only 0.5 − 0.328 = 0.172 m² is
        ' left, so it is refused too. The sum is then reported once more.
        Assert.Equal({"Kumulierte Fläche: 0.328m2", "Teppichblock liegt bereits auf einem Wagen", "Teppichblock liegt bereits auf einem Wagen",
                      "Teppich passt nicht mehr auf Wagen. 0.172m2 Frei, Teppich: 0.392m2", "Kumulierte Fläche: 0.328m2"}, said)
        ' The new polyline is the last one in model space and has just two vertices. The click at
        ' (1,41) became the vertex (0,40,0), so vertices are not the raw pick points.
        Dim line = ModelSpace(Of Polyline).Last
        Assert.Equal("WAGENLINIE", line.Layer)
        Assert.Equal({"(0,40,0)", "(39,42,0)"}, Enumerable.Range(0, line.NumberOfVertices).Select(Function(i) line.GetPoint3dAt(i).ToString))
        ' Cart 3 loses its (leer) suffix once a carpet is linked to it.
        Assert.Equal({"1", "2", "3"}, form.LB_Lines.Items.Cast(Of Object).Select(Function(o) o.ToString))
        ' Rows 0 to 6 belong to carts 1 and 2, so cart 3's single carpet and its sum row follow
        ' them.
        Assert.Equal({"3|105|25|Velours|10|0.573|0.328", "|||||Summe: |0.328"}, Rows(form).Skip(7))
        form.Close()
    End Sub

    <Fact>
    Public Sub SheetThicknessWithCommaCountsOnAGermanSystem()
        Dim sheet = Path.GetTempFileName()
        ' The sheet is semicolon-separated with comma decimals, so 12,5 parses only under a
        ' culture whose decimal separator is the comma.
        File.WriteAllText(sheet, "Typ;Dicke (mm);Gewicht (kg/m2)" & vbLf & "Velours;12,5;1,2" & vbLf & "Schlinge;8;1,0" & vbLf)
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' The culture is restored in Finally so that later tests, which run one at a time, are not
        ' left with German formatting.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Dim form = LoadedForm()
            form.TXT_SheetPath.Text = sheet
            ' cart 3, carpet 105
            Typed("1,41", "39.5,43")
            ' The console uses the current culture's comma. The area differs from the 0.328 m²
            ' that the example sheet gives, so the new Velours values were taken.
            Assert.Contains("Kumulierte Fläche: 0,408m2", Run(Sub() form.B_DrawLine.PerformClick()).Console)
            ' Grid cells are read back with the invariant culture, and cart 1's rows are
            ' recalculated from the same sheet.
            Assert.Equal("1|101|30|Velours|10|0.698|0.487", Rows(form)(0))
            form.Close()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
            File.Delete(sheet)
        End Try
    End Sub

    <Fact>
    Public Sub NewLineRefusesWhatItCannotDrawAndCommitsNothingWithoutCarpet()
        Dim form = LoadedForm()
        Dim db = AcApp.DocumentManager.MdiActiveDocument.Database
        ' The layer and the polyline count are taken first, so the test can show that aborted runs
        ' leave both unchanged.
        Dim clayer = db.Clayer, lines = ModelSpace(Of Polyline).Count
        Typed("")
        Assert.Contains("Kein Wagen gewählt, Funktion abgebrochen!", Run(Sub() form.B_DrawLine.PerformClick()).Messages)
        ' A cart is picked but the carpet prompt gets an empty line, so no polyline may be kept
        ' and the current layer must be as it was.
        Typed("1,41", "")
        Run(Sub() form.B_DrawLine.PerformClick())
        Assert.Equal(lines, ModelSpace(Of Polyline).Count)
        Assert.Equal(clayer, db.Clayer)
        ' With the cart layer setting changed, the same pick at (1,41) is refused because the cart
        ' is not on the configured layer.
        TORTERIO.myClasses.AppSettings.getSharedInstance.CartLayername = "ANDERS"
        Typed("1,41")
        Assert.Contains("Wagen liegt auf falschem Layer", Run(Sub() form.B_DrawLine.PerformClick()).Messages)
        Using tr = db.TransactionManager.StartTransaction
            Dim lt As LayerTable = tr.GetObject(db.LayerTableId, OpenMode.ForRead)
            ' WAGENLINIE is frozen in a committed transaction. The typed lines are used up by now,
            ' so any prompt would get an empty line.
            DirectCast(tr.GetObject(lt("WAGENLINIE"), OpenMode.ForWrite), LayerTableRecord).IsFrozen = True
            tr.Commit()
        End Using
        Assert.Contains("Layer ist gefroren, Funktion abgebrochen!", Run(Sub() form.B_DrawLine.PerformClick()).Messages)
        form.Close()
    End Sub

    <Fact>
    Public Sub NewCartIsInsertedFromItsDrawingFile()
        ' Wagen.dwg is copied to Symbols\RalsaRen two folders above the test assembly. The block
        ' name Wagen finds it there, while the name Fehlt below finds no file.
        Dim symbols = Path.Combine(Path.GetDirectoryName(GetType(Commands).Assembly.Location), "..", "..", "Symbols", "RalsaRen")
        Directory.CreateDirectory(symbols)
        File.Copy(Example("Symbols/RalsaRen/Wagen.dwg"), Path.Combine(symbols, "Wagen.dwg"), True)
        Configure()
        ' A new, empty document becomes the active one, so the only block reference in model space
        ' afterwards is the inserted cart.
        AcApp.DocumentManager.Add("")
        Dim form As F_CarpetToCart = Nothing
        Run(Sub() form = StartForm())
        Typed("5,5")
        Run(Sub() form.B_InsertBlock.PerformClick())
        form.B_Refresh.PerformClick()
        ' After a refresh, the inserted cart shows as cart 9 with no carpets.
        Assert.Equal({"9 (leer)"}, form.LB_Lines.Items.Cast(Of Object).Select(Function(o) o.ToString))
        Dim cart = ModelSpace(Of BlockReference).Single
        Assert.Equal("(5,5,0)", cart.Position.ToString)
        Assert.Equal("WAGEN", cart.Layer)

        AcApp.DocumentManager.Add("")
        ' In a second empty document the block name points at no DWG. The insert is refused and
        ' nothing is added, yet the layer WAGEN is created all the same.
        TORTERIO.myClasses.AppSettings.getSharedInstance.CartBlockname = "Fehlt"
        Typed("1,1")
        Assert.Equal({"DWG des einzufügenden Blocks existiert nicht"}, Run(Sub() form.B_InsertBlock.PerformClick()).Messages)
        Assert.Empty(ModelSpace(Of BlockReference))
        Dim db = AcApp.DocumentManager.MdiActiveDocument.Database
        Using tr = db.TransactionManager.StartTransaction
            Assert.True(DirectCast(tr.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable).Has("WAGEN"))
        End Using
        form.Close()
    End Sub
End Class
