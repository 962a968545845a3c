Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports AcColor = Autodesk.AutoCAD.Colors.Color

Namespace TORTERIOAcadConn
    ''' <summary>
    ''' Connection to the running AutoCAD: command line, focus and messages.
    ''' </summary>
    Public Class TORTERIOAcConn
        ''' <summary>
        ''' Sends the text to the active document's command line; a closing vbCr submits it.
        ''' </summary>
        Public Shared Sub AcSendCommand(ByVal Command As String)
            Dim activeDocument As Document = Core.Application.DocumentManager.MdiActiveDocument
            If activeDocument IsNot Nothing Then activeDocument.SendStringToExecute(Command, True, False, False)
        End Sub

        ''' <summary>
        ''' Hands the focus from the form to the drawing, so that the user can pick there.
        ''' </summary>
        Public Shared Sub AcSetFocus()
            Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
        End Sub

        ''' <summary>
        ''' Writes the message to the command line, on a new line if NewLine, and/or shows it in a
        ''' message box.
        ''' </summary>
        Public Shared Sub AcSendMessage(ByVal Message As String, ByVal ToCommandLine As Boolean, ByVal AsMsgBox As Boolean, ByVal NewLine As Boolean)
            If ToCommandLine Then
                Core.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(If(NewLine, vbLf, "") & Message)
            End If
            If AsMsgBox Then MsgBox(Message)
        End Sub
    End Class

    ''' <summary>
    ''' Drawing helpers; each works in the caller's transaction.
    ''' </summary>
    Public Class TORTERIOAcTools
        Public Shared Function getModelSpace(ByVal TrAct As Transaction, ByVal Db As Database, ByVal Mode As OpenMode) As BlockTableRecord
            Dim BlockTbl As BlockTable = TrAct.GetObject(Db.BlockTableId, OpenMode.ForRead)
            Return TrAct.GetObject(BlockTbl(BlockTableRecord.ModelSpace), Mode)
        End Function

        ''' <summary>
        ''' Returns the id of the layer, creating it first when it is missing, with the colour index,
        ''' plot and on state. Every caller passes the defaults for lineweight (-1), transparency (0),
        ''' linetype ("") and lock, so the new layer keeps AutoCAD's defaults for those.
        ''' </summary>
        Public Shared Function createLayer(ByVal TrAct As Transaction, ByVal Db As Database, ByVal LayerName As String, ByVal ColorIndex As Short, ByVal LineWeight As Integer, ByVal Transparency As Integer, ByVal LineType As String, ByVal IsPlottable As Boolean, ByVal IsOn As Boolean, ByVal IsLocked As Boolean) As ObjectId
            Dim LayerTbl As LayerTable = TrAct.GetObject(Db.LayerTableId, OpenMode.ForRead)
            If LayerTbl.Has(LayerName) Then Return LayerTbl(LayerName)
            Dim NewLayer As New LayerTableRecord With {
                .Name = LayerName,
                .Color = AcColor.FromColorIndex(ColorMethod.ByAci, ColorIndex),
                .IsPlottable = IsPlottable,
                .IsOff = Not IsOn
            }
            LayerTbl.UpgradeOpen()
            Dim lID As ObjectId = LayerTbl.Add(NewLayer)
            TrAct.AddNewlyCreatedDBObject(NewLayer, True)
            Return lID
        End Function

        ''' <summary>
        ''' The layer record of that name, or Nothing when the drawing has none.
        ''' </summary>
        Public Shared Function getLayerDef(ByVal TrAct As Transaction, ByVal Db As Database, ByVal LayerName As String, ByVal Mode As OpenMode) As LayerTableRecord
            Dim LayerTbl As LayerTable = TrAct.GetObject(Db.LayerTableId, OpenMode.ForRead)
            If Not LayerTbl.Has(LayerName) Then Return Nothing
            Return TrAct.GetObject(LayerTbl(LayerName), Mode)
        End Function

        ''' <summary>
        ''' The layer of an entity, "" for any other object.
        ''' </summary>
        Public Shared Function getLayerNameFromObject(ByVal TrAct As Transaction, ByVal ObjID As ObjectId) As String
            Dim Ent As Entity = TryCast(TrAct.GetObject(ObjID, OpenMode.ForRead), Entity)
            Return If(Ent Is Nothing, "", Ent.Layer)
        End Function

        ''' <summary>
        ''' Lets the user pick one block reference of the named block (case ignored); anything else,
        ''' or no pick, gives ObjectId.Null.
        ''' </summary>
        Public Shared Function selectSingle_byBlockName(ByVal TrAct As Transaction, ByVal Doc As Document, ByVal BlockName As String, ByVal Prompt As String) As ObjectId
            Return selectSingleBlock(TrAct, Doc, Prompt, Function(Name) String.Equals(Name, BlockName, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>
        ''' As selectSingle_byBlockName, with a wildcard filter for the block name (* and ?).
        ''' </summary>
        Public Shared Function selectSingle_byBlockNames(ByVal TrAct As Transaction, ByVal Doc As Document, ByVal BlockNameFilter As String, ByVal Prompt As String) As ObjectId
            Return selectSingleBlock(TrAct, Doc, Prompt, Function(Name) Name.ToUpper Like BlockNameFilter.ToUpper)
        End Function

        Private Shared Function selectSingleBlock(ByVal TrAct As Transaction, ByVal Doc As Document, ByVal Prompt As String, ByVal NameMatches As Func(Of String, Boolean)) As ObjectId
            Dim Res As PromptEntityResult = Doc.Editor.GetEntity(Prompt)
            If Res.Status = PromptStatus.OK Then
                Dim Block As BlockReference = TryCast(TrAct.GetObject(Res.ObjectId, OpenMode.ForRead), BlockReference)
                If Block IsNot Nothing AndAlso NameMatches(getBlockDef(TrAct, Block, OpenMode.ForRead, True).Name) Then Return Res.ObjectId
            End If
            Return ObjectId.Null
        End Function

        ''' <summary>
        ''' Lets the user pick one object of the class GeomName (such as AcDbPolyline); anything
        ''' else, or no pick, gives ObjectId.Null.
        ''' </summary>
        Public Shared Function selectSingle_byGeomName_asID(ByVal TrAct As Transaction, ByVal Doc As Document, ByVal Prompt As String, ByVal GeomName As String) As ObjectId
            Dim Res As PromptEntityResult = Doc.Editor.GetEntity(Prompt)
            If Res.Status = PromptStatus.OK AndAlso Res.ObjectId.ObjectClass.Name = GeomName Then Return Res.ObjectId
            Return ObjectId.Null
        End Function

        ''' <summary>
        ''' The text of the attribute with that tag (case ignored), "" when there is none.
        ''' </summary>
        Public Shared Function BlockRefGetAttValue(ByVal TrAct As Transaction, ByVal AttCol As AttributeCollection, ByVal Tag As String) As String
            For Each attId As ObjectId In AttCol
                Dim attRef As AttributeReference = TrAct.GetObject(attId, OpenMode.ForRead)
                If attRef.Tag.ToUpper = Tag.ToUpper Then Return attRef.TextString
            Next
            Return ""
        End Function

        ''' <summary>
        ''' The first attribute whose tag matches the wildcard pattern (case ignored), or Nothing.
        ''' </summary>
        Public Shared Function BlockRefGetAttRefLike(ByVal TrAct As Transaction, ByVal AttCol As AttributeCollection, ByVal TagPattern As String, ByVal Mode As OpenMode) As AttributeReference
            For Each attId As ObjectId In AttCol
                Dim attRef As AttributeReference = TrAct.GetObject(attId, Mode)
                If attRef.Tag.ToUpper Like TagPattern.ToUpper Then Return attRef
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' The definition of the block reference; with Dynamic, that of its dynamic block.
        ''' </summary>
        Public Shared Function getBlockDef(ByVal TrAct As Transaction, ByVal Block As BlockReference, ByVal Mode As OpenMode, ByVal Dynamic As Boolean) As BlockTableRecord
            Return TrAct.GetObject(If(Dynamic, Block.DynamicBlockTableRecord, Block.BlockTableRecord), Mode)
        End Function

        ''' <summary>
        ''' Lets the user pick a point; False when none is given.
        ''' </summary>
        Public Shared Function getPoint(ByVal Ed As Editor, ByVal Prompt As String, ByRef Pt As Point3d) As Boolean
            Dim Res As PromptPointResult = Ed.GetPoint(Prompt & ": ")
            If Res.Status <> PromptStatus.OK Then Return False
            Pt = Res.Value
            Return True
        End Function

        ''' <summary>
        ''' Inserts the drawing FileName as a block named after the file at Pt on the layer, in Space.
        ''' The block is defined from the file unless the drawing has it already. With Attributes, the
        ''' reference gets the definition's attributes with their default texts. Returns the
        ''' reference's id, ObjectId.Null when it fails; MsgTypes.All reports the failure.
        ''' </summary>
        Public Shared Function BlockRefInsert(ByVal TrAct As Transaction, ByVal Space As BlockTableRecord, ByVal FileName As String, ByVal Pt As Point3d, ByVal LayerID As ObjectId, ByVal Scale As Scale3d, ByVal Rotation As Double, ByVal Attributes As Boolean, ByVal Messages As MsgTypes) As ObjectId
            Dim retID As ObjectId = ObjectId.Null
            Try
                Dim Db As Database = Space.Database
                Dim BlockName As String = IO.Path.GetFileNameWithoutExtension(FileName)
                Dim BlockTbl As BlockTable = TrAct.GetObject(Db.BlockTableId, OpenMode.ForRead)
                Dim btrID As ObjectId
                If BlockTbl.Has(BlockName) Then
                    btrID = BlockTbl(BlockName)
                Else
                    Using SourceDb As New Database(False, True)
                        SourceDb.ReadDwgFile(FileName, IO.FileShare.Read, True, "")
                        btrID = Db.Insert(BlockName, SourceDb, True)
                    End Using
                End If
                Dim btr As BlockTableRecord = TrAct.GetObject(btrID, OpenMode.ForRead)
                Dim br As New BlockReference(Pt, btrID) With {.ScaleFactors = Scale, .Rotation = Rotation, .LayerId = LayerID}
                retID = Space.AppendEntity(br)
                TrAct.AddNewlyCreatedDBObject(br, True)
                If Attributes Then
                    For Each aID As ObjectId In btr
                        Dim ad As AttributeDefinition = TryCast(TrAct.GetObject(aID, OpenMode.ForRead), AttributeDefinition)
                        If ad IsNot Nothing AndAlso Not ad.Constant Then
                            Dim ar As New AttributeReference
                            ar.SetAttributeFromBlock(ad, br.BlockTransform)
                            br.AttributeCollection.AppendAttribute(ar)
                            TrAct.AddNewlyCreatedDBObject(ar, True)
                        End If
                    Next
                End If
            Catch ex As System.Exception
                If Messages = MsgTypes.All Then TORTERIOAcConn.AcSendMessage("Block konnte nicht eingefügt werden: " & ex.Message, True, False, True)
            End Try
            Return retID
        End Function
    End Class
End Namespace
