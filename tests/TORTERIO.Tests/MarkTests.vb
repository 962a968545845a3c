Imports System.Reflection

Public Class MarkTests
    ''' <summary>Each warning hatch on the layer by the corner of its boundary extents.</summary>
    Private Shared Function Marks(layer As String) As String()
        Return ModelSpace(Of Hatch).Where(Function(h) h.Layer = layer).Select(Function(h) h.GeometricExtents.MinPoint.ToString).ToArray
    End Function

    <Fact>
    Public Sub ReloadMarksCarpetsOnNoCartAndOnSeveralCarts()
        Dim form = LoadedForm()
        ' Two reloads still give one hatch per layer, so a reload replaces the marks it made
        ' before instead of adding more.
        form.B_HatchReload.PerformClick()
        form.B_HatchReload.PerformClick()
        Assert.Equal({"(38,40,0)"}, Marks("WARN_FEHLT"))
        Assert.Equal({"(30,10,0)"}, Marks("WARN_DOPPELT"))
        Dim mark = ModelSpace(Of Hatch).Single(Function(h) h.Layer = "WARN_FEHLT")
        Assert.Equal("_USER", mark.PatternName)
        Assert.Equal(HatchPatternType.UserDefined, mark.PatternType)
        ' 135 degrees in radians, compared to nine decimals.
        Assert.Equal(Math.PI * 3 / 4, mark.PatternAngle, 9)
        Assert.Equal(0.15, mark.PatternScale)
        Assert.False(mark.Associative)
        Assert.Equal(Autodesk.AutoCAD.Colors.ColorMethod.ByLayer, mark.Color.ColorMethod)
        Dim db = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
        Using tr = db.TransactionManager.StartTransaction
            Dim lt As LayerTable = tr.GetObject(db.LayerTableId, OpenMode.ForRead)
            Assert.Equal(30, DirectCast(tr.GetObject(lt("WARN_FEHLT"), OpenMode.ForRead), LayerTableRecord).Color.ColorIndex)
            Assert.Equal(41, DirectCast(tr.GetObject(lt("WARN_DOPPELT"), OpenMode.ForRead), LayerTableRecord).Color.ColorIndex)
        End Using

        ' Deleting the hatches must not take any block references with them.
        Dim blocks = ModelSpace(Of BlockReference).Count
        form.B_DeleteHatch.PerformClick()
        Assert.Empty(Marks("WARN_FEHLT"))
        Assert.Empty(Marks("WARN_DOPPELT"))
        Assert.Equal(blocks, ModelSpace(Of BlockReference).Count)

        ' With the missing-carpet layer name empty, the reload makes one hatch in all instead of
        ' two.
        TORTERIO.myClasses.AppSettings.getSharedInstance.WarnSymLayerMissing = ""
        form.B_HatchReload.PerformClick()
        Assert.Equal(1, ModelSpace(Of Hatch).Count)
        form.Close()
    End Sub

    <Fact>
    Public Sub CreateMarksPutsEachListOnItsOwnLayer()
        Dim form = LoadedForm()
        ' The button is hidden in the form; its click handler runs as a click would run it.
        GetType(Button).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form.B_CreateSymbols, {EventArgs.Empty})
        Assert.Equal({"(38,40,0)"}, Marks("WARN_FEHLT"))
        Assert.Equal({"(30,10,0)"}, Marks("WARN_DOPPELT"))
        form.Close()
    End Sub
End Class
