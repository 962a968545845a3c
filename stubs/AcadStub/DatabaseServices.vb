' Stand-in for AutoCAD's Autodesk.AutoCAD.DatabaseServices namespace (AutoCAD cannot run here).
' An in-memory drawing with just the types and members that TORTERIO calls: transactions that open,
' add, commit and roll back objects; symbol tables; block references with attributes; polylines,
' points, circles, texts and hatches. Geometry is kept, nothing is rendered.
Imports System.Reflection
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports AcColor = Autodesk.AutoCAD.Colors.Color

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
    End Enum

    Public Enum DxfCode
        Start = 0
        LayerName = 8
        LayoutName = 410
    End Enum

    Public Enum LineWeight
        ByLayer = -1
    End Enum

    Public Enum HatchPatternType
        UserDefined = 0
        PreDefined = 1
    End Enum

    Public Class SymbolUtilityServices
        Public Const LinetypeByLayerName As String = "ByLayer"
    End Class

    Public Structure TypedValue
        Public ReadOnly TypeCode As Integer, Value As Object
        Public Sub New(typeCode As Integer, value As Object)
            Me.TypeCode = typeCode : Me.Value = value
        End Sub
    End Structure

    ''' <summary>Points at an object of a drawing; Null until the object is added to one.</summary>
    Public Structure ObjectId
        Friend ReadOnly Target As DBObject
        Friend Sub New(target As DBObject)
            Me.Target = target
        End Sub
        Public Shared ReadOnly Property Null As ObjectId = Nothing
        Public ReadOnly Property IsNull As Boolean
            Get
                Return Target Is Nothing
            End Get
        End Property
        Public ReadOnly Property IsValid As Boolean
            Get
                Return Target IsNot Nothing AndAlso Target.Database IsNot Nothing
            End Get
        End Property
        Public ReadOnly Property IsErased As Boolean
            Get
                Return Target IsNot Nothing AndAlso Target.IsErased
            End Get
        End Property
        Public ReadOnly Property ObjectClass As RXClass
            Get
                Return New RXClass(Target.ClassName, Target.DxfName)
            End Get
        End Property
        ''' <summary>Opens the object in the database's top transaction.</summary>
        Public Function GetObject(mode As OpenMode) As DBObject
            Return Target.Database.TransactionManager.TopTransaction.GetObject(Me, mode)
        End Function
        Public Shared Operator =(a As ObjectId, b As ObjectId) As Boolean
            Return a.Target Is b.Target
        End Operator
        Public Shared Operator <>(a As ObjectId, b As ObjectId) As Boolean
            Return a.Target IsNot b.Target
        End Operator
        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is ObjectId AndAlso DirectCast(obj, ObjectId) = Me
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return If(Target Is Nothing, 0, Target.GetHashCode)
        End Function
        Public Overrides Function ToString() As String
            Return If(Target Is Nothing, "(0)", "(" & Target.Handle & ")")
        End Function
    End Structure

    Public Class ObjectIdCollection
        Inherits ObjectModel.Collection(Of ObjectId)
    End Class

    Public Class DBObjectCollection
        Inherits ObjectModel.Collection(Of DBObject)
    End Class

    Public MustInherit Class DBObject
        Implements IDisposable
        Friend pDatabase As Database
        Friend pHandle As Long
        Friend pOwner As ObjectId
        Private pErased As Boolean

        Friend MustOverride ReadOnly Property DxfName As String
        Friend ReadOnly Property ClassName As String
            Get
                Return "AcDb" & Me.GetType.Name.Replace("DB", "")
            End Get
        End Property
        Public ReadOnly Property Database As Database
            Get
                Return pDatabase
            End Get
        End Property
        Public ReadOnly Property Handle As Long
            Get
                Return pHandle
            End Get
        End Property
        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return If(pDatabase Is Nothing, ObjectId.Null, New ObjectId(Me))
            End Get
        End Property
        Public ReadOnly Property OwnerId As ObjectId
            Get
                Return pOwner
            End Get
        End Property
        Public ReadOnly Property IsErased As Boolean
            Get
                Return pErased
            End Get
        End Property
        Public Sub [Erase]()
            pErased = True
        End Sub
        ''' <summary>
        ''' Empty here, since Transaction.GetObject hands out the same writable object whatever mode
        ''' was asked for; in AutoCAD an object opened for read must be upgraded before it is
        ''' changed, or the change throws.
        ''' </summary>
        Public Sub UpgradeOpen()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Private Shared Function Fields(t As Type) As IEnumerable(Of FieldInfo)
            Dim all As New List(Of FieldInfo)
            Do While t IsNot Nothing
                all.AddRange(t.GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly))
                t = t.BaseType
            Loop
            Return all
        End Function
        ''' <summary>The values of all fields, lists copied, for a transaction to restore.</summary>
        Friend Function SaveState() As Dictionary(Of FieldInfo, Object)
            Dim state As New Dictionary(Of FieldInfo, Object)
            For Each f In Fields(Me.GetType)
                Dim v = f.GetValue(Me)
                If v IsNot Nothing AndAlso v.GetType.IsGenericType AndAlso v.GetType.GetGenericTypeDefinition Is GetType(List(Of)) Then
                    v = Activator.CreateInstance(v.GetType, v)
                End If
                state(f) = v
            Next
            Return state
        End Function
        Friend Sub RestoreState(state As Dictionary(Of FieldInfo, Object))
            For Each kv In state
                kv.Key.SetValue(Me, kv.Value)
            Next
        End Sub
        ''' <summary>A copy outside any database.</summary>
        Friend Function CloneObject() As DBObject
            Dim c As DBObject = Me.MemberwiseClone
            c.RestoreState(SaveState)
            c.pDatabase = Nothing : c.pHandle = 0 : c.pOwner = ObjectId.Null : c.pErased = False
            Return c
        End Function
    End Class

    Public MustInherit Class Entity
        Inherits DBObject
        Private pLayer As String = "0"
        Private pHighlighted As Boolean
        Public Property Color As AcColor = AcColor.FromColorIndex(Colors.ColorMethod.ByLayer, 256)
        Public Property Linetype As String = SymbolUtilityServices.LinetypeByLayerName
        Public Property LineWeight As LineWeight = LineWeight.ByLayer

        Public Property Layer As String
            Get
                Return pLayer
            End Get
            Set(value As String)
                pLayer = value
            End Set
        End Property
        Public Property LayerId As ObjectId
            Get
                Return DirectCast(Database.LayerTableId.Target, LayerTable)(pLayer)
            End Get
            Set(value As ObjectId)
                pLayer = DirectCast(value.Target, LayerTableRecord).Name
            End Set
        End Property
        ''' <summary>Stand-in only: whether Highlight was called, as the screen would show it.</summary>
        Public ReadOnly Property IsHighlighted As Boolean
            Get
                Return pHighlighted
            End Get
        End Property
        Public Sub Highlight()
            pHighlighted = True
        End Sub
        ''' <summary>Takes the current layer of the active drawing.</summary>
        Public Sub SetDatabaseDefaults()
            Dim db = ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
            ' Only the layer is taken; AutoCAD's SetDatabaseDefaults also sets colour, linetype,
            ' lineweight and other properties from the drawing's current settings, which here keep
            ' the property defaults above (all ByLayer).
            pLayer = DirectCast(db.Clayer.Target, LayerTableRecord).Name
        End Sub
        ''' <summary>Redraws the entity; nothing is rendered here.</summary>
        Public Sub Draw()
        End Sub
        Public Overridable ReadOnly Property GeometricExtents As Extents3d
            Get
                Return Extents3d.FromPoints(Points)
            End Get
        End Property
        ''' <summary>The points that make up the entity's extents.</summary>
        Friend MustOverride ReadOnly Property Points As IEnumerable(Of Point3d)
        Public MustOverride Sub TransformBy(m As Matrix3d)
        ''' <summary>Whether a pick at pt lands on the entity.</summary>
        Friend Overridable Function HitTest(pt As Point3d) As Boolean
            Dim e = GeometricExtents
            Return pt.X >= e.MinPoint.X AndAlso pt.X <= e.MaxPoint.X AndAlso pt.Y >= e.MinPoint.Y AndAlso pt.Y <= e.MaxPoint.Y
        End Function
    End Class

    Public Class DBPoint
        Inherits Entity
        Public Property Position As Point3d
        Friend Overrides ReadOnly Property DxfName As String = "POINT"
        Friend Overrides ReadOnly Property Points As IEnumerable(Of Point3d)
            Get
                Return {Position}
            End Get
        End Property
        Public Overrides Sub TransformBy(m As Matrix3d)
            Position = Position.TransformBy(m)
        End Sub
    End Class

    Public Class Circle
        Inherits Entity
        Public Property Center As Point3d
        Public Property Radius As Double
        Friend Overrides ReadOnly Property DxfName As String = "CIRCLE"
        Friend Overrides ReadOnly Property Points As IEnumerable(Of Point3d)
            Get
                Return {Center + New Vector3d(-Radius, -Radius, 0), Center + New Vector3d(Radius, Radius, 0)}
            End Get
        End Property
        Public Overrides Sub TransformBy(m As Matrix3d)
            Radius *= New Vector3d(1, 0, 0).TransformBy(m).Length
            Center = Center.TransformBy(m)
        End Sub
    End Class

    Public Class DBText
        Inherits Entity
        Public Property Position As Point3d
        Public Property TextString As String = ""
        Friend Overrides ReadOnly Property DxfName As String = "TEXT"
        Friend Overrides ReadOnly Property Points As IEnumerable(Of Point3d)
            Get
                Return {Position}
            End Get
        End Property
        Public Overrides Sub TransformBy(m As Matrix3d)
            Position = Position.TransformBy(m)
        End Sub
    End Class

    Public Class AttributeDefinition
        Inherits DBText
        Public Property Tag As String = ""
        Public Property Constant As Boolean
        Friend Overrides ReadOnly Property DxfName As String = "ATTDEF"
    End Class

    Public Class AttributeReference
        Inherits DBText
        Public Property Tag As String = ""
        Friend Overrides ReadOnly Property DxfName As String = "ATTRIB"
        ''' <summary>Takes the definition's tag, text and layer, its position moved by the block transform.</summary>
        Public Sub SetAttributeFromBlock(definition As AttributeDefinition, blockTransform As Matrix3d)
            Tag = definition.Tag
            TextString = definition.TextString
            Layer = definition.Layer
            Position = definition.Position.TransformBy(blockTransform)
        End Sub
    End Class

    ''' <summary>A lightweight polyline; bulges and widths are not kept.</summary>
    Public Class Polyline
        Inherits Entity
        Private pVertices As New List(Of Point2d)
        Friend Overrides ReadOnly Property DxfName As String = "LWPOLYLINE"
        Public ReadOnly Property NumberOfVertices As Integer
            Get
                Return pVertices.Count
            End Get
        End Property
        Public Sub AddVertexAt(index As Integer, pt As Point2d, bulge As Double, startWidth As Double, endWidth As Double)
            pVertices.Insert(index, pt)
        End Sub
        Public Sub RemoveVertexAt(index As Integer)
            pVertices.RemoveAt(index)
        End Sub
        Public Function GetPoint3dAt(index As Integer) As Point3d
            Return New Point3d(pVertices(index).X, pVertices(index).Y, 0)
        End Function
        Public ReadOnly Property StartPoint As Point3d
            Get
                Return GetPoint3dAt(0)
            End Get
        End Property
        Friend Overrides ReadOnly Property Points As IEnumerable(Of Point3d)
            Get
                Return pVertices.Select(Function(v) New Point3d(v.X, v.Y, 0)).ToList
            End Get
        End Property
        Public Overrides Sub TransformBy(m As Matrix3d)
            pVertices = Points.Select(Function(p) p.TransformBy(m).Convert2d(New Plane)).ToList
        End Sub
        ''' <summary>A pick lands on a polyline only on one of its segments.</summary>
        Friend Overrides Function HitTest(pt As Point3d) As Boolean
            Dim p = Points.ToList
            For i = 0 To p.Count - 2
                Dim d = p(i).GetVectorTo(p(i + 1)), w = p(i).GetVectorTo(pt)
                Dim t = Math.Max(0, Math.Min(1, (w.X * d.X + w.Y * d.Y) / Math.Max(d.Length ^ 2, 1.0E-300)))
                If (p(i) + New Vector3d(d.X * t, d.Y * t, 0)).GetVectorTo(pt).Length <= 0.000001 Then Return True
            Next
            Return False
        End Function
    End Class

    ''' <summary>An old-style 2D polyline, kept only as its vertices.</summary>
    Public Class Polyline2d
        Inherits Entity
        Friend pVertices As New List(Of Point3d)
        Friend Overrides ReadOnly Property DxfName As String = "POLYLINE"
        Friend Overrides ReadOnly Property Points As IEnumerable(Of Point3d)
            Get
                Return pVertices
            End Get
        End Property
        Public Overrides Sub TransformBy(m As Matrix3d)
            pVertices = pVertices.Select(Function(p) p.TransformBy(m)).ToList
        End Sub
    End Class

    Public Class Hatch
        Inherits Entity
        ''' <summary>Stand-in only: the single boundary loop.</summary>
        Friend pBoundary As Point3d() = {}
        Friend Overrides ReadOnly Property DxfName As String = "HATCH"
        Public ReadOnly Property PatternType As HatchPatternType
        Public ReadOnly Property PatternName As String = "SOLID"
        Public Property PatternAngle As Double
        Public Property PatternScale As Double = 1
        Public Property Associative As Boolean
        Public Sub SetHatchPattern(patternType As HatchPatternType, patternName As String)
            _PatternType = patternType
            _PatternName = patternName
        End Sub
        ''' <summary>AutoCAD computes the pattern lines here; a hatch without a boundary fails.</summary>
        Public Sub EvaluateHatch(underEstimateNumLines As Boolean)
            ' Only the boundary's size is checked; no pattern lines are computed, unlike AutoCAD,
            ' so any boundary of three or more points passes.
            If pBoundary.Length < 3 Then Throw New InvalidOperationException("eInvalidInput: hatch without boundary")
        End Sub
        Friend Overrides ReadOnly Property Points As IEnumerable(Of Point3d)
            Get
                Return pBoundary
            End Get
        End Property
        Public Overrides Sub TransformBy(m As Matrix3d)
            pBoundary = pBoundary.Select(Function(p) p.TransformBy(m)).ToArray
        End Sub
    End Class

    Public Class BlockReference
        Inherits Entity
        Private pBlock As ObjectId
        Private pAttributes As New List(Of ObjectId)
        Friend Overrides ReadOnly Property DxfName As String = "INSERT"
        Public Sub New(position As Point3d, blockTableRecord As ObjectId)
            Me.Position = position
            pBlock = blockTableRecord
        End Sub
        Public Property Position As Point3d
        ''' <summary>Radians, counter-clockwise.</summary>
        Public Property Rotation As Double
        Public Property ScaleFactors As New Scale3d(1, 1, 1)
        Public ReadOnly Property BlockTableRecord As ObjectId
            Get
                Return pBlock
            End Get
        End Property
        ''' <summary>The stand-in has no dynamic blocks: the block itself.</summary>
        Public ReadOnly Property DynamicBlockTableRecord As ObjectId
            Get
                Return pBlock
            End Get
        End Property
        Public ReadOnly Property Name As String
            Get
                Return DirectCast(pBlock.Target, BlockTableRecord).Name
            End Get
        End Property
        Public ReadOnly Property AttributeCollection As AttributeCollection
            Get
                Return New AttributeCollection(Me, pAttributes)
            End Get
        End Property
        Public ReadOnly Property BlockTransform As Matrix3d
            Get
                Return Matrix3d.Displacement(Position - Point3d.Origin) * Matrix3d.Rotation(Rotation, Vector3d.ZAxis, Point3d.Origin) *
                    Matrix3d.Scaling(ScaleFactors, Point3d.Origin) * Matrix3d.Displacement(Point3d.Origin - DirectCast(pBlock.Target, BlockTableRecord).Origin)
            End Get
        End Property
        ''' <summary>Copies of the block's entities, moved by the block transform, outside the drawing.</summary>
        Public Sub Explode(entitySet As DBObjectCollection)
            For Each id In DirectCast(pBlock.Target, BlockTableRecord)
                Dim e As Entity = id.Target.CloneObject
                e.TransformBy(BlockTransform)
                entitySet.Add(e)
            Next
        End Sub
        ''' <summary>The extents of the block's geometry; texts and attributes do not count.</summary>
        Friend Overrides ReadOnly Property Points As IEnumerable(Of Point3d)
            Get
                Dim parts As New DBObjectCollection
                Explode(parts)
                Return parts.OfType(Of Entity).Where(Function(e) Not TypeOf e Is DBText).SelectMany(Function(e) e.Points).ToList
            End Get
        End Property
        Public Overrides Sub TransformBy(m As Matrix3d)
            ' Only rotation and position follow the matrix; ScaleFactors stay unchanged, whereas
            ' AutoCAD also scales a block reference, so a scaling matrix gives a different result
            ' here.
            Dim x = New Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0).TransformBy(m)
            Rotation = Math.Atan2(x.Y, x.X)
            Position = Position.TransformBy(m)
        End Sub
    End Class

    Public Class AttributeCollection
        Implements IEnumerable(Of ObjectId)
        Private ReadOnly owner As BlockReference, ids As List(Of ObjectId)
        Friend Sub New(owner As BlockReference, ids As List(Of ObjectId))
            Me.owner = owner : Me.ids = ids
        End Sub
        Public Function AppendAttribute(attribute As AttributeReference) As ObjectId
            owner.Database.Register(attribute, owner.ObjectId)
            ids.Add(attribute.ObjectId)
            Return attribute.ObjectId
        End Function
        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return ids.Where(Function(i) Not i.IsErased).ToList.GetEnumerator
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public MustInherit Class SymbolTableRecord
        Inherits DBObject
        Public Property Name As String = ""
    End Class

    Public Class LayerTableRecord
        Inherits SymbolTableRecord
        Friend Overrides ReadOnly Property DxfName As String = "LAYER"
        Public Property Color As AcColor = AcColor.FromColorIndex(Colors.ColorMethod.ByAci, 7)
        Public Property IsFrozen As Boolean
        Public Property IsOff As Boolean
        Public Property IsPlottable As Boolean = True
    End Class

    Public Class ViewTableRecord
        Inherits SymbolTableRecord
        Friend Overrides ReadOnly Property DxfName As String = "VIEW"
        Public Property Height As Double
        Public Property Width As Double
        Public Property Target As Point3d
        Public Property CenterPoint As Point2d
    End Class

    Public Class BlockTableRecord
        Inherits SymbolTableRecord
        Implements IEnumerable(Of ObjectId)
        Public Const ModelSpace As String = "*Model_Space"
        Public Const PaperSpace As String = "*Paper_Space"
        Private pEntities As New List(Of ObjectId)
        Friend Overrides ReadOnly Property DxfName As String = "BLOCK_RECORD"
        Public Property Origin As Point3d
        Public Function AppendEntity(entity As Entity) As ObjectId
            If pDatabase Is Nothing Then Throw New InvalidOperationException("eNoDatabase")
            pDatabase.Register(entity, ObjectId)
            pEntities.Add(entity.ObjectId)
            Return entity.ObjectId
        End Function
        Public ReadOnly Property HasAttributeDefinitions As Boolean
            Get
                Return Me.Any(Function(id) TypeOf id.Target Is AttributeDefinition)
            End Get
        End Property
        ''' <summary>The entities that are not erased, in drawing order.</summary>
        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return pEntities.Where(Function(i) Not i.IsErased).ToList.GetEnumerator
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public MustInherit Class SymbolTable
        Inherits DBObject
        Private pRecords As New List(Of ObjectId)
        Public Function Has(name As String) As Boolean
            Return Find(name).IsValid
        End Function
        ''' <summary>The record of that name, case ignored.</summary>
        Default Public ReadOnly Property Item(name As String) As ObjectId
            Get
                Dim id = Find(name)
                If id.IsNull Then Throw New KeyNotFoundException("eKeyNotFound: " & name)
                Return id
            End Get
        End Property
        Private Function Find(name As String) As ObjectId
            Return pRecords.FirstOrDefault(Function(r) Not r.IsErased AndAlso String.Equals(DirectCast(r.Target, SymbolTableRecord).Name, name, StringComparison.OrdinalIgnoreCase))
        End Function
        Public Function Add(record As SymbolTableRecord) As ObjectId
            If String.IsNullOrWhiteSpace(record.Name) Then Throw New ArgumentException("eInvalidInput: empty name")
            If Has(record.Name) Then Throw New ArgumentException("eDuplicateRecordName: " & record.Name)
            pDatabase.Register(record, ObjectId)
            pRecords.Add(record.ObjectId)
            Return record.ObjectId
        End Function
    End Class

    Public Class LayerTable
        Inherits SymbolTable
        Friend Overrides ReadOnly Property DxfName As String = "TABLE"
    End Class

    Public Class BlockTable
        Inherits SymbolTable
        Friend Overrides ReadOnly Property DxfName As String = "TABLE"
    End Class

    Public Class LayoutManager
        Public Shared ReadOnly Property Current As New LayoutManager
        Public Property CurrentLayout As String = "Model"
    End Class

    Public Class TransactionManager
        Private ReadOnly db As Database
        Friend ReadOnly Open As New Stack(Of Transaction)
        Friend Sub New(db As Database)
            Me.db = db
        End Sub
        Public Function StartTransaction() As Transaction
            Dim t As New Transaction(db)
            Open.Push(t)
            Return t
        End Function
        Public ReadOnly Property TopTransaction As Transaction
            Get
                Return If(Open.Count = 0, Nothing, Open.Peek)
            End Get
        End Property
    End Class

    ''' <summary>Disposing a transaction that was not committed restores every object and the current
    ''' layer as they were at its start, and drops the objects added since.</summary>
    Public Class Transaction
        Implements IDisposable
        Private ReadOnly db As Database
        Private ReadOnly saved As New Dictionary(Of DBObject, Dictionary(Of FieldInfo, Object))
        Private ReadOnly savedClayer As ObjectId
        Private ended As Boolean
        Friend Sub New(db As Database)
            Me.db = db
            For Each o In db.Objects
                saved(o) = o.SaveState
            Next
            savedClayer = db.Clayer
        End Sub
        ''' <summary>
        ''' The mode is ignored and the object itself is returned, so a change to an object opened
        ''' ForRead succeeds here, while AutoCAD throws for it.
        ''' </summary>
        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            If Not id.IsValid Then Throw New ArgumentException("eNullObjectId")
            If id.IsErased Then Throw New InvalidOperationException("eWasErased")
            Return id.Target
        End Function
        ''' <summary>The object was added to the drawing when it was appended.</summary>
        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
        End Sub
        Public Sub Commit()
            [End]()
        End Sub
        Private Sub [End]()
            ended = True
            If db.TransactionManager.Open.Contains(Me) Then
                Do Until db.TransactionManager.Open.Pop Is Me
                Loop
            End If
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            If ended Then Return
            For Each o In db.Objects.ToList
                If saved.ContainsKey(o) Then
                    o.RestoreState(saved(o))
                Else
                    db.Objects.Remove(o)
                    o.pDatabase = Nothing
                End If
            Next
            db.Clayer = savedClayer
            [End]()
        End Sub
    End Class

    Public Class Database
        Implements IDisposable
        Friend ReadOnly Objects As New List(Of DBObject)
        Private nextHandle As Long = 1
        Private pLayers As ObjectId, pBlocks As ObjectId
        Public ReadOnly Property TransactionManager As TransactionManager
        Public Property Clayer As ObjectId

        ''' <summary>With buildDefaultDrawing, layer 0 and the two layout blocks; otherwise empty
        ''' until ReadDwgFile.</summary>
        Public Sub New(buildDefaultDrawing As Boolean, noDocument As Boolean)
            TransactionManager = New TransactionManager(Me)
            If buildDefaultDrawing Then BuildDefaults()
        End Sub
        Private Sub BuildDefaults()
            Dim lt As New LayerTable, bt As New BlockTable
            Register(lt, ObjectId.Null) : pLayers = lt.ObjectId
            Register(bt, ObjectId.Null) : pBlocks = bt.ObjectId
            Clayer = lt.Add(New LayerTableRecord With {.Name = "0"})
            bt.Add(New BlockTableRecord With {.Name = BlockTableRecord.ModelSpace})
            bt.Add(New BlockTableRecord With {.Name = BlockTableRecord.PaperSpace})
        End Sub
        Friend Sub Register(obj As DBObject, owner As ObjectId)
            If obj.pDatabase IsNot Nothing Then Throw New InvalidOperationException("eAlreadyInDb")
            obj.pDatabase = Me
            obj.pOwner = owner
            obj.pHandle = nextHandle
            nextHandle += 1
            Objects.Add(obj)
        End Sub
        Public ReadOnly Property LayerTableId As ObjectId
            Get
                Return pLayers
            End Get
        End Property
        Public ReadOnly Property BlockTableId As ObjectId
            Get
                Return pBlocks
            End Get
        End Property
        Friend ReadOnly Property ModelSpaceId As ObjectId
            Get
                Return DirectCast(pBlocks.Target, BlockTable)(BlockTableRecord.ModelSpace)
            End Get
        End Property
        ''' <summary>Only model space is ever current here.</summary>
        Public ReadOnly Property CurrentSpaceId As ObjectId
            Get
                Return ModelSpaceId
            End Get
        End Property
        ''' <summary>Reads a drawing in the stand-in's text format (see DrawingReader), whatever the
        ''' file's extension.</summary>
        Public Sub ReadDwgFile(fileName As String, fileSharing As IO.FileShare, allowCPConversion As Boolean, password As String)
            If pLayers.IsNull Then BuildDefaults()
            DrawingReader.Read(Me, fileName)
        End Sub
        ''' <summary>Defines block blockName from the model space of source, bringing its layers along,
        ''' and returns the block's id.</summary>
        Public Function Insert(blockName As String, source As Database, preserveSourceDatabase As Boolean) As ObjectId
            Dim layers = DirectCast(pLayers.Target, LayerTable)
            Dim def As New BlockTableRecord With {.Name = blockName}
            DirectCast(pBlocks.Target, BlockTable).Add(def)
            For Each id In DirectCast(source.ModelSpaceId.Target, BlockTableRecord)
                Dim e As Entity = id.Target
                If Not layers.Has(e.Layer) Then
                    Dim l As LayerTableRecord = DirectCast(source.LayerTableId.Target, LayerTable)(e.Layer).Target.CloneObject
                    layers.Add(l)
                End If
                def.AppendEntity(e.CloneObject)
            Next
            Return def.ObjectId
        End Function
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
