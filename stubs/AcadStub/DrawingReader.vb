' Stand-in for AutoCAD's DWG reading (AutoCAD cannot run here): the stand-in's own plain text
' drawing format, read by Database.ReadDwgFile whatever the file's extension.
'
' One entry a line; words are split at blanks, "double quotes" keep blanks in a word; a line that
' starts with # is a comment. Points are x,y. Angles are degrees. Every entity names its layer
' second; a layer that no LAYER line declares is made with colour 7.
'   LAYER name [colour] [FROZEN]
'   BLOCK name [x,y]              a block definition with that base point, up to END; its entities
'   END                           take the layer they name (use 0 for "by block")
'   POINT layer x,y
'   CIRCLE layer x,y radius
'   POLYLINE layer x,y x,y ...
'   POLYLINE2D layer x,y x,y ...  an old-style 2D polyline
'   HATCH layer x,y x,y x,y ...   a solid hatch inside that boundary
'   TEXT layer x,y text
'   ATTDEF layer tag x,y [default] [CONSTANT]
'   INSERT layer block x,y [rotation] [TAG=value ...]   a block reference with its attributes;
'                                 attribute definitions of the block that are not named take their default
' Entities outside a BLOCK go to model space. A file that is only inserted as a block (such as
' a cart block) holds its attribute definitions and geometry in model space.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.Geometry
Imports AcColor = Autodesk.AutoCAD.Colors.Color

Namespace Autodesk.AutoCAD.DatabaseServices
    Friend Class DrawingReader
        Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

        Friend Shared Sub Read(db As Database, fileName As String)
            Dim layers As LayerTable = db.LayerTableId.Target, blocks As BlockTable = db.BlockTableId.Target
            Dim space As BlockTableRecord = db.ModelSpaceId.Target
            Dim lineNo = 0
            For Each raw In IO.File.ReadAllLines(fileName)
                lineNo += 1
                Dim w = Regex.Matches(raw, """[^""]*""|\S+").Cast(Of Match).Select(Function(m) m.Value.Trim(""""c)).ToArray
                If w.Length = 0 OrElse w(0).StartsWith("#") Then Continue For
                Try
                    Dim kind = w(0).ToUpperInvariant
                    Dim e As Entity = Nothing
                    Select Case kind
                        Case "LAYER"
                            layers.Add(New LayerTableRecord With {.Name = w(1), .IsFrozen = w.Skip(2).Contains("FROZEN", StringComparer.OrdinalIgnoreCase),
                                       .Color = AcColor.FromColorIndex(Colors.ColorMethod.ByAci, If(w.Length > 2 AndAlso IsNumeric(w(2)), CShort(w(2)), 7S))})
                        Case "BLOCK"
                            space = New BlockTableRecord With {.Name = w(1), .Origin = If(w.Length > 2, Pt(w(2)), Point3d.Origin)}
                            blocks.Add(space)
                        Case "END"
                            space = db.ModelSpaceId.Target
                        Case "POINT" : e = New DBPoint With {.Position = Pt(w(2))}
                        Case "CIRCLE" : e = New Circle With {.Center = Pt(w(2)), .Radius = Num(w(3))}
                        Case "TEXT" : e = New DBText With {.Position = Pt(w(2)), .TextString = w(3)}
                        Case "POLYLINE"
                            Dim pl As New Polyline
                            For Each p In w.Skip(2)
                                pl.AddVertexAt(pl.NumberOfVertices, Pt(p).Convert2d(New Plane), 0, 0, 0)
                            Next
                            e = pl
                        Case "POLYLINE2D" : e = New Polyline2d With {.pVertices = w.Skip(2).Select(AddressOf Pt).ToList}
                        Case "HATCH"
                            Dim h As New Hatch
                            h.SetHatchPattern(HatchPatternType.PreDefined, "SOLID")
                            h.pBoundary = w.Skip(2).Select(AddressOf Pt).ToArray
                            e = h
                        Case "ATTDEF"
                            e = New AttributeDefinition With {.Tag = w(2), .Position = Pt(w(3)), .TextString = If(w.Length > 4 AndAlso w(4).ToUpperInvariant <> "CONSTANT", w(4), ""),
                                                              .Constant = w.Skip(4).Contains("CONSTANT", StringComparer.OrdinalIgnoreCase)}
                        Case "INSERT"
                            Dim def As BlockTableRecord = blocks(w(2)).Target
                            Dim br As New BlockReference(Pt(w(3)), def.ObjectId) With {.Layer = w(1)}
                            If w.Length > 4 AndAlso Not w(4).Contains("=") Then br.Rotation = Num(w(4)) * Math.PI / 180
                            Layer(layers, w(1))
                            space.AppendEntity(br)
                            Dim values = w.Skip(4).Where(Function(x) x.Contains("=")).ToDictionary(Function(x) x.Split("="c)(0).ToUpperInvariant, Function(x) x.Substring(x.IndexOf("="c) + 1))
                            For Each ad In def.Select(Function(id) id.Target).OfType(Of AttributeDefinition).Where(Function(a) Not a.Constant)
                                Dim ar As New AttributeReference
                                ar.SetAttributeFromBlock(ad, br.BlockTransform)
                                If values.ContainsKey(ad.Tag.ToUpperInvariant) Then ar.TextString = values(ad.Tag.ToUpperInvariant)
                                br.AttributeCollection.AppendAttribute(ar)
                            Next
                        Case Else
                            Throw New FormatException("unknown entry " & w(0))
                    End Select
                    If e IsNot Nothing Then
                        e.Layer = w(1)
                        Layer(layers, w(1))
                        space.AppendEntity(e)
                    End If
                Catch ex As Exception When Not TypeOf ex Is IO.InvalidDataException
                    Throw New IO.InvalidDataException(String.Format("{0}, line {1}: {2}", fileName, lineNo, ex.Message), ex)
                End Try
            Next
        End Sub

        Private Shared Sub Layer(layers As LayerTable, name As String)
            If Not layers.Has(name) Then layers.Add(New LayerTableRecord With {.Name = name})
        End Sub
        Private Shared Function Num(text As String) As Double
            Return Double.Parse(text, NumberStyles.Float, Inv)
        End Function
        Private Shared Function Pt(text As String) As Point3d
            Dim c = text.Split(","c)
            Return New Point3d(Num(c(0)), Num(c(1)), If(c.Length > 2, Num(c(2)), 0))
        End Function
    End Class
End Namespace
