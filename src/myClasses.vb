Imports System
Imports Autodesk
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports AcApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports System.Collections.Generic
Imports System.ComponentModel

''' <summary>
''' Groups small data holders and a settings wrapper for an AutoCAD plug-in, all nested inside
''' myClasses. myLine, myCarpet, myCart and myPtObjPair only store what their constructors or
''' setters are given (ObjectIds, points, counts and strings) and run no drawing or database code
''' themselves. myLine links to a myCart object by reference, while myCarpet records its cart only
''' as an integer, so the two kinds relate to carts in different ways. AppSettings maps
''' property-grid entries onto My.Settings, rejecting names that contain forbidden characters and
''' saving after each accepted change. All of its state lives in My.Settings and is reached through
''' a lazily created shared instance.
''' </summary>
Public Class myClasses

#Region "TORTERIO Custom-Classes"
#Region "myLine"
    ''' <summary>
    ''' A mutable record of one drawing object. Every property is a plain read and write over its
    ''' field, with no checks, so any holder can change Index, ObjID or Cart after construction.
    ''' </summary>
    Public Class myLine
        Private pIndex As Integer
        Private pObjID As ObjectId
        Private pVertices As Integer
        ''' <summary>
        ''' Holds 0 when the optional constructor argument is left out. Nothing in this class raises
        ''' or recounts it, so it changes only through the Intersects setter.
        ''' </summary>
        Private pIntersects As Integer
        ''' <summary>
        ''' The constructor does not set this. Until it is assigned, it holds the default pair:
        ''' an origin point and a null ObjectId. It holds a single pair, not a list.
        ''' </summary>
        Private pPoints As KeyValuePair(Of Point3d, ObjectId)
        ''' <summary>
        ''' Can be Nothing, because the constructor stores whatever cart it receives without a
        ''' check. Code that reads Cart.Core or Cart.Position must allow for that.
        ''' </summary>
        Private pCart As myCart

        ''' <summary>
        ''' No argument is validated. A null ObjectId, a negative vertex count or a Nothing cart are
        ''' all stored exactly as passed.
        ''' </summary>
        Public Sub New(ByVal Index As Integer, ByVal ObjID As ObjectId, ByVal Vertices As Integer, ByVal Cart As myCart, Optional ByVal Intersects As Integer = 0)
            pIndex = Index
            pObjID = ObjID
            pVertices = Vertices
            pIntersects = Intersects
            ' myCart is a class, so this keeps a reference to the caller's cart rather than a
            ' copy. Changes to that cart show through every line that shares it.
            pCart = Cart
        End Sub

        ''' <summary>
        ''' Index is only a stored number. This class does not keep it in step with any list
        ''' position, so a caller that reorders lines must reassign it.
        ''' </summary>
        Public Property Index As Integer
            Get
                Return pIndex
            End Get
            Set(value As Integer)
                pIndex = value
            End Set
        End Property

        Public Property ObjID As ObjectId
            Get
                Return pObjID
            End Get
            Set(value As ObjectId)
                pObjID = value
            End Set
        End Property

        Public Property Vertices As Integer
            Get
                Return pVertices
            End Get
            Set(value As Integer)
                pVertices = value
            End Set
        End Property

        Public Property Intersects As Integer
            Get
                Return pIntersects
            End Get
            Set(value As Integer)
                pIntersects = value
            End Set
        End Property

        ''' <summary>
        ''' KeyValuePair is a structure with read-only Key and Value, so the getter hands back a
        ''' copy. To change the stored point or id, build a new pair and pass it to the setter.
        ''' </summary>
        Public Property Points As KeyValuePair(Of Point3d, ObjectId)
            Get
                Return pPoints
            End Get
            Set(value As KeyValuePair(Of Point3d, ObjectId))
                pPoints = value
            End Set
        End Property

        ''' <summary>
        ''' The setter only switches which cart this line points at. The previous cart object is
        ''' left unchanged, and other lines that still reference it keep seeing it.
        ''' </summary>
        Public Property Cart As myCart
            Get
                Return pCart
            End Get
            Set(value As myCart)
                pCart = value
            End Set
        End Property
    End Class
#End Region
#Region "myCarpet"
    ''' <summary>
    ''' Create new Carpet-Object
    ''' </summary>
    Public Class myCarpet

        Private pName As String
        Private pLength As Double
        Private pWidth As Double
        Private pPos As String
        Private pCore As String
        Private pIndex As Integer
        Private pObjID As ObjectId
        Private pCart As Integer
        Private pThick As String

        ''' <summary>
        ''' Pos, Core and Thick are all strings and sit next to each other, so a call that swaps
        ''' them still compiles; keep this order at every call site. Cart here is an integer,
        ''' not a myCart object as in myLine.
        ''' </summary>
        Public Sub New(ByVal Name As String, ByVal Length As Double, ByVal Pos As String, ByVal Core As String, ByVal Thick As String, ByVal Index As Integer, ByVal ObjID As ObjectId, ByVal Cart As Integer)
            ' The assignment order differs from the parameter order. That is harmless, because
            ' each field is set once from its own parameter.
            pName = Name
            pLength = Length
            pIndex = Index
            pPos = Pos
            pCore = Core
            pObjID = ObjID
            pCart = Cart
            pThick = Thick
        End Sub

        ''' <summary>
        ''' Stored as given. Nothing and empty strings are accepted, so callers that compare names
        ''' must handle both.
        ''' </summary>
        Public Property Name As String
            Get
                Return pName
            End Get
            Set(value As String)
                pName = value
            End Set
        End Property

        ''' <summary>
        ''' No range check: zero or negative lengths are kept. The value is a Double here, even
        ''' though the matching attribute name in AppSettings is a string setting.
        ''' </summary>
        Public Property Length As Double
            Get
                Return pLength
            End Get
            Set(value As Double)
                pLength = value
            End Set
        End Property

        ''' <summary>
        ''' The constructor takes no width, so Width stays 0 until this setter is called.
        ''' </summary>
        Public Property Width As Double
            Get
                Return pWidth
            End Get
            Set(value As Double)
                pWidth = value
            End Set
        End Property


        ''' <summary>
        ''' Like myLine.Index, this number is not tied to any collection by this class, so it goes
        ''' stale if carpets are reordered without updating it.
        ''' </summary>
        Public Property Index As Integer
            Get
                Return pIndex
            End Get
            Set(value As Integer)
                pIndex = value
            End Set
        End Property

        Public Property Pos As String
            Get
                Return pPos
            End Get
            Set(value As String)
                pPos = value
            End Set
        End Property

        Public Property Core As String
            Get
                Return pCore
            End Get
            Set(value As String)
                pCore = value
            End Set
        End Property

        ''' <summary>
        ''' The public name is Thickness, while the field and constructor parameter use Thick. Both
        ''' refer to the same string value.
        ''' </summary>
        Public Property Thickness As String
            Get
                Return pThick
            End Get
            Set(value As String)
                pThick = value
            End Set
        End Property

        Public Property ObjID As ObjectId
            Get
                Return pObjID
            End Get
            Set(value As ObjectId)
                pObjID = value
            End Set
        End Property

        ''' <summary>
        ''' Only a number is kept here, so no myCart object can be reached from a carpet. Matching a
        ''' carpet to a cart object has to happen outside this class.
        ''' </summary>
        Public Property Cart As Integer
            Get
                Return pCart
            End Get
            Set(value As Integer)
                pCart = value
            End Set
        End Property
    End Class
#End Region
#Region "myCart"

    ''' <summary>
    ''' A mutable record of one cart. Core, Area and ID are held as strings, so a caller that needs
    ''' Area as a number must parse it and handle text that does not convert.
    ''' </summary>
    Public Class myCart

        Private pCore As String
        Private pArea As String
        Private pID As String
        Private pObjID As ObjectId
        Private pPosition As Point3d
        ''' <summary>
        ''' All five values are required, unlike myLine's optional Intersects. None are checked, so
        ''' empty strings or a null ObjectId are stored as given.
        ''' </summary>
        Public Sub New(ByVal Core As String, ByVal Area As String, ByVal ID As String, ByVal ObjID As ObjectId, ByVal Position As Point3d)
            pCore = Core
            pArea = Area
            pID = ID
            pObjID = ObjID
            pPosition = Position
        End Sub
        Public Property Core As String
            Get
                Return pCore
            End Get
            Set(value As String)
                pCore = value
            End Set
        End Property
        Public Property Area As String
            Get
                Return pArea
            End Get
            Set(value As String)
                pArea = value
            End Set
        End Property
        Public Property ID As String
            Get
                Return pID
            End Get
            Set(value As String)
                pID = value
            End Set
        End Property
        Public Property ObjID As ObjectId
            Get
                Return pObjID
            End Get
            Set(value As ObjectId)
                pObjID = value
            End Set
        End Property
        ''' <summary>
        ''' Point3d is a structure, so the getter returns a copy. To move the stored position,
        ''' assign a new Point3d through the setter.
        ''' </summary>
        Public Property Position As Point3d
            Get
                Return pPosition
            End Get
            Set(value As Point3d)
                pPosition = value
            End Set
        End Property

    End Class
#End Region
#Region "AppSettings"

    ''' <summary>
    ''' Every getter reads My.Settings directly and no setting value is cached in the instance. The
    ''' Browsable, DisplayName, Description and Category attributes control how each property
    ''' appears in a property grid.
    ''' </summary>
    Public Class AppSettings
        ''' <summary>
        ''' Each character of the string is forbidden on its own, and the same string is shown
        ''' in the error message. The doubled quote is a single quote character in the literal,
        ''' so this set holds 12 characters and the filter set 10.
        ''' </summary>
        Friend Shared DisallowedCharForNAMES As String = "\/|:;*""'=?<>"
        ''' <summary>
        ''' The filter set is the name set without * and ?. So CarpLayerName and CarpBlockname
        ''' accept those two characters, while every other property rejects them.
        ''' </summary>
        Friend Shared DisallowedCharForFILTER As String = "\/|:;""'=<>"

        ''' <summary>
        ''' Starts as Nothing and is filled on the first read of getSharedInstance.
        ''' </summary>
        Private Shared pSharedInstance As AppSettings = Nothing
        Friend Shared ReadOnly Property getSharedInstance As AppSettings
            Get
                ' The instance is created on first access and reused after that. The
                ' constructor is not private, so other instances can exist, but all of them
                ' read and write the same My.Settings values.
                If pSharedInstance Is Nothing Then
                    pSharedInstance = New AppSettings()
                End If
                Return pSharedInstance
            End Get
        End Property

        ''' <summary>
        ''' With DefaultValue("") the property grid shows any non-empty name in bold. Its Reset
        ''' command passes an empty string to the setter, which accepts it and saves it.
        ''' </summary>
        <Browsable(True)>
        <DefaultValue("")>
        <DisplayName("Wagen-Block Layername")>
        <Description("Name des Layers, auf welchem Wagen-Blöcke eingefügt werden/sind.")>
        <CategoryAttribute("Grundeinstellungen")>
        Public Property CartLayername() As String
            Get
                ' Reads the setting on each call, so a change made to My.Settings elsewhere shows
                ' up at the next read.
                Return My.Settings.CartBlockLayerName
            End Get

            Set(ByVal Value As String)
                ' Every setter in this class follows the same pattern. The check runs on the
                ' trimmed text, but the untrimmed Value is what gets stored, so leading and
                ' trailing spaces are kept. A rejected value only shows a message and leaves
                ' the old setting in place. An empty or all-space string passes the check and
                ' is saved. A Nothing value throws at Trim before anything is saved.
                If Not Value.Trim.IndexOfAny(DisallowedCharForNAMES) < 0 Then
                    ' The character set is appended as one run of characters with no separators,
                    ' so the message lists all twelve characters side by side.
                    MsgBox("Ungültige Zeichen in Layername (nicht erlaubt: " + DisallowedCharForNAMES + ")")
                    ' Leaves the setter without throwing. The getter then keeps returning the
                    ' previous setting, so the grid shows the old value again.
                    Exit Property
                End If
                ' Worked example: "Layer:1" is rejected because IndexOfAny finds ':' at index 5. "
                ' Wagen  " trims to "Wagen", passes, and is stored with its spaces.
                My.Settings.CartBlockLayerName = Value
                ' Each accepted change is written straight away, one save per property set.
                My.Settings.Save()
            End Set
        End Property

        ''' <summary>
        ''' Same check-then-save pattern as CartLayername, backed by the CartBlockLineLayerName
        ''' setting rather than a key of the same name.
        ''' </summary>
        <Browsable(True)>
        <DefaultValue("")>
        <DisplayName("Wagen-Linienzug Layername")>
        <Description("Name des Layers, auf welchem die Linienzüge von Wagen-Block zu Teppichblöcken erstellt/gefiltert werden.")>
        <CategoryAttribute("Grundeinstellungen")>
        Public Property CartLine_Layername() As String
            Get
                Return My.Settings.CartBlockLineLayerName
            End Get

            Set(ByVal Value As String)
                If Not Value.Trim.IndexOfAny(DisallowedCharForNAMES) < 0 Then
                    MsgBox("Ungültige Zeichen in Layername (nicht erlaubt: " + DisallowedCharForNAMES + ")")
                    Exit Property
                End If
                My.Settings.CartBlockLineLayerName = Value
                My.Settings.Save()
            End Set
        End Property

        ''' <summary>
        ''' Uses the name set, so a wildcard such as "Wagen*" is rejected here, though the carpet
        ''' block filter would accept it.
        ''' </summary>
        <Browsable(True)>
        <DefaultValue("")>
        <DisplayName("Wagen-Blockname")>
        <Description("Name des Blocks, der für Wagen verwendet wird.")>
        <CategoryAttribute("Grundeinstellungen")>
        Public Property CartBlockname() As String
            Get
                Return My.Settings.CartBlockName
            End Get

            Set(ByVal Value As String)
                If Not Value.Trim.IndexOfAny(DisallowedCharForNAMES) < 0 Then
                    MsgBox("Ungültige Zeichen in Blockname (nicht erlaubt: " + DisallowedCharForNAMES + ")")
                    Exit Property
                End If
                My.Settings.CartBlockName = Value
                My.Settings.Save()
            End Set
        End Property

        ''' <summary>
        ''' The display name says attribute name, and the value is saved under the CartID setting.
        ''' It holds the name of an attribute, not a cart id.
        ''' </summary>
        <Browsable(True)>
        <DefaultValue("")>
        <DisplayName("Wagen-ID Attributname")>
        <Description("Name des Attributs, das für Wagen-IDs verwendet wird.")>
        <CategoryAttribute("Grundeinstellungen")>
        Public Property Cart_ID() As String
            Get
                Return My.Settings.CartID
            End Get

            Set(ByVal Value As String)
                If Not Value.Trim.IndexOfAny(DisallowedCharForNAMES) < 0 Then
                    MsgBox("Ungültige Zeichen in ID (nicht erlaubt: " + DisallowedCharForNAMES + ")")
                    Exit Property
                End If
                My.Settings.CartID = Value
                My.Settings.Save()
            End Set
        End Property

        ''' <summary>
        ''' Stored under CartArea as the name of an attribute, not an area value. The same character
        ''' rule applies.
        ''' </summary>
        <Browsable(True)>
        <DefaultValue("")>
        <DisplayName("Wagen-Fläche(m²) Attributname")>
        <Description("Name des Attributs, das für Wagenflächen verwendet wird.")>
        <CategoryAttribute("Grundeinstellungen")>
        Public Property Cart_Area() As String
            Get
                Return My.Settings.CartArea
            End Get

            Set(ByVal Value As String)
                If Not Value.Trim.IndexOfAny(DisallowedCharForNAMES) < 0 Then
                    MsgBox("Ungültige Zeichen in Fläche (nicht erlaubt: " + DisallowedCharForNAMES + ")")
                    Exit Property
                End If
                My.Settings.CartArea = Value
                My.Settings.Save()
            End Set
        End Property

        ''' <summary>
        ''' Backed by the setting named Core. The myCarpet and myCart fields named Core hold values,
        ''' whereas this holds the attribute name.
        ''' </summary>
        <Browsable(True)>
        <DefaultValue("")>
        <DisplayName("Teppich-Kerndurchmesser(cm) Attributname")>
        <Description(" Name des Attributs, das für Kerndurchmesser verwendet wird.")>
        <CategoryAttribute("Grundeinstellungen")>
        Public Property Core() As String
            Get
                Return My.Settings.Core
            End Get

            Set(ByVal Value As String)
                If Not Value.Trim.IndexOfAny(DisallowedCharForNAMES) < 0 Then
                    MsgBox("Ungültige Zeichen in Kerndurchmesser (nicht erlaubt: " + DisallowedCharForNAMES + ")")
                    Exit Property
                End If
                My.Settings.Core = Value
                My.Settings.Save()
            End Set
        End Property

        <Browsable(True)>
        <DefaultValue("")>
        <DisplayName("Teppich-Block Layername Filter")>
        <Description("Name der Layer, auf welchem Teppich-Blöcke eingefügt sind.")>
        <CategoryAttribute("Grundeinstellungen")>
        Public Property CarpLayerName() As String
            Get
                Return My.Settings.CarpLayerName
            End Get

            Set(ByVal Value As String)
                ' This is checked against the filter set, not the name set, so * and ? are
                ' allowed here.
                If Not Value.Trim.IndexOfAny(DisallowedCharForFILTER) < 0 Then
                    ' The message lists the filter set, so * and ? do not appear among the
                    ' forbidden characters shown to the user.
                    MsgBox("Ungültige Zeichen in Layername (nicht erlaubt: " + DisallowedCharForFILTER + ")")
                    Exit Property
                End If
                ' Worked example: "Carp*" passes, because * is absent from the filter set, and is
                ' saved. The same text would be rejected by CartLayername, where * is found at
                ' index 4.
                My.Settings.CarpLayerName = Value
                My.Settings.Save()
            End Set
        End Property

        <Browsable(True)>
        <DefaultValue("")>
        <DisplayName("Teppich-Blockname Filter")>
        <Description("Name der Blöcke, die für Teppiche verwendet werden.")>
        <CategoryAttribute("Grundeinstellungen")>
        Public Property CarpBlockname() As String
            Get
                Return My.Settings.CarpBlockName
            End Get

            Set(ByVal Value As String)
                ' Same filter rule as CarpLayerName. For example, "T?PP" is accepted here, while a
                ' name containing a colon is still rejected.
                If Not Value.Trim.IndexOfAny(DisallowedCharForFILTER) < 0 Then
                    MsgBox("Ungültige Zeichen in Blockname (nicht erlaubt: " + DisallowedCharForFILTER + ")")
                    Exit Property
                End If
                My.Settings.CarpBlockName = Value
                My.Settings.Save()
            End Set
        End Property

        <Browsable(True)>
        <DefaultValue("")>
        <DisplayName("Teppich-Typ Attributname")>
        <Description("Name des Attributs, das für Teppich-Typen verwendet wird.")>
        <CategoryAttribute("Grundeinstellungen")>
        Public Property CarpType_AttrName() As String
            Get
                Return My.Settings.CarpTypeName
            End Get

            Set(ByVal Value As String)
                ' Saved under CarpTypeName. The property name and the setting key differ, so
                ' search for both when renaming.
                If Not Value.Trim.IndexOfAny(DisallowedCharForNAMES) < 0 Then
                    MsgBox("Ungültige Zeichen in Attributname (nicht erlaubt: " + DisallowedCharForNAMES + ")")
                    Exit Property
                End If
                My.Settings.CarpTypeName = Value
                My.Settings.Save()
            End Set
        End Property

        <Browsable(True)>
        <DefaultValue("")>
        <DisplayName("Teppich-Position Attributname")>
        <Description("Name des Attributs, das für Teppich-Positionen verwendet wird.")>
        <CategoryAttribute("Grundeinstellungen")>
        Public Property CarpPos_AttrName() As String
            Get
                ' Backed by the setting key POS, whose name does not follow the property name.
                Return My.Settings.POS
            End Get

            Set(ByVal Value As String)
                If Not Value.Trim.IndexOfAny(DisallowedCharForNAMES) < 0 Then
                    MsgBox("Ungültige Zeichen in Attributname (nicht erlaubt: " + DisallowedCharForNAMES + ")")
                    Exit Property
                End If
                My.Settings.POS = Value
                My.Settings.Save()
            End Set
        End Property

        <Browsable(True)>
        <DefaultValue("")>
        <DisplayName("Teppich-Länge Attributname")>
        <Description("Name des Attributs, das für Teppich-Längen verwendet wird.")>
        <CategoryAttribute("Grundeinstellungen")>
        Public Property CarpLength_AttrName() As String
            Get
                ' The setting named Length holds an attribute name string, not a numeric length.
                ' Only the name set is checked, and no number format is enforced.
                Return My.Settings.Length
            End Get

            Set(ByVal Value As String)
                If Not Value.Trim.IndexOfAny(DisallowedCharForNAMES) < 0 Then
                    MsgBox("Ungültige Zeichen in Attributname (nicht erlaubt: " + DisallowedCharForNAMES + ")")
                    Exit Property
                End If
                My.Settings.Length = Value
                My.Settings.Save()
            End Set
        End Property

        ''' <summary>
        ''' The layer name for warning symbols is checked against the full name set, so wildcards
        ''' are rejected.
        ''' </summary>
        <Browsable(True)>
        <DefaultValue("")>
        <DisplayName("Doppelte Teppiche Warnungs-Symbol Layername")>
        <Description("Name des Layers, auf welchem Warnungen eingefügt werden für Teppiche auf mehreren Wagen.")>
        <CategoryAttribute("Grundeinstellungen")>
        Public Property WarnSymLayerDouble() As String
            Get
                Return My.Settings.WarnSymLayerDouble
            End Get

            Set(ByVal Value As String)
                If Not Value.Trim.IndexOfAny(DisallowedCharForNAMES) < 0 Then
                    MsgBox("Ungültige Zeichen in Layername (nicht erlaubt: " + DisallowedCharForNAMES + ")")
                    Exit Property
                End If
                My.Settings.WarnSymLayerDouble = Value
                My.Settings.Save()
            End Set
        End Property

        ''' <summary>
        ''' Same pattern as WarnSymLayerDouble, but stored under its own WarnSymLayerMissing
        ''' setting, so the two warning layers can differ or match.
        ''' </summary>
        <Browsable(True)>
        <DefaultValue("")>
        <DisplayName("Fehlende Teppiche Warnungs-Symbol Layername")>
        <Description("Name des Layers, auf welchem Warnungen eingefügt werden für Teppiche ohne Wagen.")>
        <CategoryAttribute("Grundeinstellungen")>
        Public Property WarnSymLayerMissing() As String
            Get
                Return My.Settings.WarnSymLayerMissing
            End Get

            Set(ByVal Value As String)
                If Not Value.Trim.IndexOfAny(DisallowedCharForNAMES) < 0 Then
                    MsgBox("Ungültige Zeichen in Layername (nicht erlaubt: " + DisallowedCharForNAMES + ")")
                    Exit Property
                End If
                My.Settings.WarnSymLayerMissing = Value
                My.Settings.Save()
            End Set
        End Property

    End Class
#End Region
#Region "myPtObjPairs"

    ''' <summary>
    ''' Pairs a point with an ObjectId, like myLine.Points, but as a class. Instances are shared
    ''' references with settable members, so a change through one variable is seen by every holder.
    ''' </summary>
    Public Class myPtObjPair
        Private pObjID As ObjectId
        Private pPosition As Point3d
        ''' <summary>
        ''' Position comes before ObjID here, the reverse of the field order. The two types
        ''' differ, so a swapped call does not compile.
        ''' </summary>
        Public Sub New(ByVal Position As Point3d, ByVal ObjID As ObjectId)
            pObjID = ObjID
            pPosition = Position
        End Sub
        Public Property ObjID As ObjectId
            Get
                Return pObjID
            End Get
            Set(value As ObjectId)
                pObjID = value
            End Set
        End Property
        ''' <summary>
        ''' Because Point3d is a structure, reading Position gives a copy. Replacing the point
        ''' requires the setter.
        ''' </summary>
        Public Property Position As Point3d
            Get
                Return pPosition
            End Get
            Set(value As Point3d)
                pPosition = value
            End Set
        End Property
    End Class
#End Region
#End Region
End Class
