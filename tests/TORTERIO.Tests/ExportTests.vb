Imports System.IO
Imports OfficeOpenXml

Public Class ExportTests
    <Fact>
    Public Sub ExportWritesTheGridAndAddsOrReplacesItsSheet()
        Dim form = LoadedForm()
        ' A fresh GUID name means the first export finds no workbook.
        Dim xlsx = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".xlsx")
        form.TXT_ExportPath.Text = xlsx
        form.B_Export.PerformClick()
        Using pkg As New ExcelPackage(New FileInfo(xlsx))
            Assert.Equal({"TeppichWagen"}, pkg.Workbook.Worksheets.Select(Function(w) w.Name))
            Dim ws = pkg.Workbook.Worksheets("TeppichWagen")
            Assert.Equal({"Linie", "POS", "Rollenlänge (m)", "Teppich", "Kern (cm)", "Durchmesser (m)", "Fläche (m²)"}, Enumerable.Range(1, 7).Select(Function(c) ws.Cells(1, c).Text))
            Assert.Equal({"1", "101", "30", "Velours", "10", "0.626", "0.392"}, Enumerable.Range(1, 7).Select(Function(c) Convert.ToString(ws.Cells(2, c).Value, Globalization.CultureInfo.InvariantCulture)))
            ' Cart 1's three carpets take rows 2 to 4 and its sum row is row 5. The eight used
            ' rows are the header plus the seven grid rows.
            Assert.Equal("Summe: ", ws.Cells(5, 6).Text)
            Assert.Equal(8, ws.Dimension.End.Row)
        End Using
        ' One export that keeps existing sheets and one that overwrites them leave exactly two
        ' sheets, with the numbered one first.
        form.B_Export.PerformClick()
        form.Check_Overwrite.Checked = True
        form.B_Export.PerformClick()
        Using pkg As New ExcelPackage(New FileInfo(xlsx))
            Assert.Equal({"TeppichWagen(1)", "TeppichWagen"}, pkg.Workbook.Worksheets.Select(Function(w) w.Name))
        End Using
        File.Delete(xlsx)
        form.Close()
    End Sub
End Class
