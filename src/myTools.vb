' Shared helpers for an AutoCAD add-in that links carpet roll blocks to cart blocks through
' polylines. Each polyline starts at a cart's insertion point and has one further vertex per
' carpet roll start. refresh ties most of the rest together: it selects the lines and finds each
' line's cart with assignCart. It then splits the carpets into on-line and off-line with
' getIntersects, reads their attributes with readObjects, and fills the form's collections, lists
' and area grid through generateGrid. drawNewLine builds a line interactively and checks the
' summed roll area against the cart's area, using the same carpetDiameter as the grid and
' thicknesses that extractSheet reads from a semicolon-separated sheet. The remaining methods draw
' or erase hatch warnings, zoom to objects, mark points, insert the cart block and export the grid
' to Excel.
Imports System.Windows.Forms
Imports System.Math
Imports System.Text.RegularExpressions
Imports TORTERIO.TORTERIOTools
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports TORTERIO.TORTERIOAcadConn
Imports System.IO
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports OfficeOpenXml
Imports System.Drawing
Imports TORTERIO.myClasses
Imports AcColor = Autodesk.AutoCAD.Colors.Color


Public Class myTools
    ''' <summary>
    ''' Tag name whose presence on a carpet block makes getRollStart use the POINT in the block
    ''' definition instead of the insertion point.
    ''' </summary>
    Private Const RollStartPntAttrName As String = "RSP"
    ''' <summary>
    ''' Selects polylines in model space on a layer pattern, either by prompting the user or by
    ''' taking every match without a prompt; callers must check Status before using Value, because a
    ''' cancelled prompt or no match gives a non-OK result.
    ''' </summary>
    Public Shared Function selectLine(ByVal UserSelects As Boolean, Optional ByVal LineLayer As String = "*") As PromptSelectionResult
        Dim retValSelectionResult As PromptSelectionResult = Nothing
        Dim activeDocument As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim PromptSelectionOptions As PromptSelectionOptions = Nothing

        If UserSelects Then
            PromptSelectionOptions = New PromptSelectionOptions With {
                .MessageForAdding = "Add Line or Polyline",
                .MessageForRemoval = "Remove Line or Polyline"
            }
        End If

        ' The start-type pattern "*POLYLINE*" matches both lightweight and older polylines, and
        ' the layer filter takes wildcards, so the default "*" accepts every layer.
        Dim Filter(2) As TypedValue
        Filter(0) = New TypedValue(DxfCode.Start, "*POLYLINE*")
        Filter(1) = New TypedValue(DxfCode.LayoutName, "Model")
        Filter(2) = New TypedValue(DxfCode.LayerName, LineLayer)
        Dim SelectionFilter As New SelectionFilter(Filter)

        If UserSelects Then
            retValSelectionResult = activeDocument.Editor.GetSelection(PromptSelectionOptions, SelectionFilter)
        Else
            retValSelectionResult = activeDocument.Editor.SelectAll(SelectionFilter)
        End If
        Return retValSelectionResult
    End Function
    ''' <summary>
    ''' Reads every cart block on CartLayer in model space and splits them by position: the block
    ''' inserted at StartPt becomes Item1, and every other cart goes into Item2 keyed by its cart
    ''' ID. Item1 stays Nothing when no cart sits at StartPt, so a caller must test it before use;
    ''' refresh passes the origin just to collect the Item2 list.
    ''' </summary>
    Public Shared Function assignCart(ByVal CartLayer As String, ByVal Form As F_CarpetToCart, ByVal StartPt As Point3d, ByRef TrAct As Transaction) As Tuple(Of myCart, SortedList(Of String, myClasses.myCart))
        Dim retCart As myClasses.myCart = Nothing
        Dim retCartList As New SortedList(Of String, myClasses.myCart)
        Dim cartSelection As PromptSelectionResult = Nothing

        Dim activeDocument = Core.Application.DocumentManager.MdiActiveDocument
        Dim objFilter(2) As TypedValue
        objFilter(0) = New TypedValue(DxfCode.LayoutName, "Model")
        objFilter(1) = New TypedValue(DxfCode.Start, "INSERT")
        objFilter(2) = New TypedValue(DxfCode.LayerName, CartLayer)
        Dim SelectFilter As New SelectionFilter(objFilter)
        cartSelection = activeDocument.Editor.SelectAll(SelectFilter)
        Dim oBlockReference As BlockReference = Nothing
        Dim CartCore As String = ""
        Dim CartArea As String = ""
        Dim CartID As String = ""


        Dim CartPosition As New Point3d
        If cartSelection.Status = PromptStatus.OK Then
            Dim objIDs() As ObjectId = cartSelection.Value.GetObjectIds()
            For Each CartObjID As ObjectId In objIDs
                If CartObjID.IsValid AndAlso Not (CartObjID.IsErased) Then
                    oBlockReference = TryCast(TrAct.GetObject(CartObjID, OpenMode.ForRead), BlockReference)
                    CartPosition = oBlockReference.Position
                    Dim attcol As AttributeCollection = oBlockReference.AttributeCollection
                    For Each attId As ObjectId In attcol
                        If attId.IsValid AndAlso Not attId.IsErased Then
                            Dim attRef As AttributeReference = TrAct.GetObject(attId, OpenMode.ForRead)
                            ' Tags are compared upper-cased against the configured attribute
                            ' names, so letter case in the drawing or the settings does not
                            ' matter; tags that match none are ignored.
                            Select Case attRef.Tag.ToUpper()
                                Case AppSettings.getSharedInstance.Cart_Area.ToUpper
                                    CartArea = attRef.TextString
                                Case AppSettings.getSharedInstance.Core.ToUpper
                                    CartCore = attRef.TextString
                                Case AppSettings.getSharedInstance.Cart_ID.ToUpper
                                    CartID = attRef.TextString
                                Case Else
                            End Select
                        End If
                    Next
                    ' EqualPoint is the global tolerance for point equality, so a line whose start
                    ' lies only approximately on the insertion point still finds its cart. If
                    ' several carts match, the last one read wins.
                    If ((StartPt - oBlockReference.Position).Length <= Geometry.Tolerance.Global.EqualPoint) Then
                        retCart = New myCart(CartCore, CartArea, CartID, CartObjID, CartPosition)

                    Else
                        ' A second cart with the same ID is dropped, keeping the first in
                        ' selection order; the SortedList orders carts by ID as strings, so "10"
                        ' comes before "9".
                        If Not retCartList.ContainsKey(CartID) Then
                            retCartList.Add(CartID, New myCart(CartCore, CartArea, CartID, CartObjID, CartPosition))
                        End If

                    End If
                End If
            Next
        Else
            Debug.Print("cart select error")
        End If
        ' Both parts go back together; the callers in this class use Item1 for a line's cart and
        ' Item2 for the full cart list.
        Return New Tuple(Of myCart, SortedList(Of String, myClasses.myCart))(retCart, retCartList)
    End Function
    ''' <summary>
    ''' Turns a selection of carpet blocks into a list keyed 0, 1, 2 … in selection order, holding
    ''' each block's insertion point and ObjectId; readObjects later rekeys them by POS. If reading
    ''' a block fails, the loop stops and the entries gathered so far are returned.
    ''' </summary>
    Public Shared Function getAllCarpets(ByRef TrAct As Transaction, ByVal Selection As PromptSelectionResult) As SortedList(Of Integer, myPtObjPair)
        Dim retCarpetList As New SortedList(Of Integer, myPtObjPair)
        Dim Carpet As BlockReference = Nothing
        Try
            Dim i As Integer = 0
            For Each CarpetID As ObjectId In Selection.Value.GetObjectIds()
                Carpet = TryCast(TrAct.GetObject(CarpetID, OpenMode.ForRead), BlockReference)
                retCarpetList.Add(i, New myPtObjPair(Carpet.Position, Carpet.ObjectId))
                i += 1
            Next
        Catch ex As System.Exception
            Debug.Print("getIntersect Fehler: " & ex.Message)
        Finally
            If Carpet IsNot Nothing Then
                Carpet.Dispose()
                Carpet = Nothing
            End If
        End Try
        Return retCarpetList
    End Function
    ''' <summary>
    ''' Splits the selected carpets for one cart line. Item1 holds carpets whose roll start lies on
    ''' a line vertex, keyed by vertex index so the order follows the line from the cart, and each
    ''' vertex without a carpet, with its position and no ObjectId. Item2 holds every other carpet,
    ''' keyed 0, 1, 2 … in selection order.
    ''' </summary>
    Public Shared Function getIntersects(ByVal TrAct As Transaction, ByVal Line As myClasses.myLine, ByVal Selection As PromptSelectionResult) As Tuple(Of SortedList(Of Integer, myPtObjPair), SortedList(Of Integer, myPtObjPair))
        Dim retInterSortedList As New SortedList(Of Integer, myPtObjPair)
        Dim OffLineSortedList As New SortedList(Of Integer, myPtObjPair)
        Dim oBlockReference As BlockReference = Nothing
        Try

            Dim RollenLinie As Polyline = TrAct.GetObject(Line.ObjID, OpenMode.ForRead)

            Dim LineConnList As New List(Of ObjectId)
            Dim Cntr As Integer = 0
            Dim VertexSortList As New SortedList(Of Integer, Point3d)
            ' Vertex 0 is left out because it is the cart's insertion point; vertices 1 to N-1 are
            ' the places carpets can sit, keyed by their index. A polyline with a single vertex
            ' gives an empty list, and then every carpet ends up off-line.
            For t As Integer = 1 To RollenLinie.NumberOfVertices - 1
                VertexSortList.Add(t, RollenLinie.GetPoint3dAt(t))
            Next

            'Find connected Carpets or if isolated Carpet

            For Each CarpetID As ObjectId In Selection.Value.GetObjectIds()
                oBlockReference = TryCast(TrAct.GetObject(CarpetID, OpenMode.ForRead), BlockReference)
                ' Once every vertex has a carpet, no more comparisons are made and each remaining
                ' carpet goes straight to the off-line list.
                If Not LineConnList.Count = VertexSortList.Count Then
                    For Each V As KeyValuePair(Of Integer, Point3d) In VertexSortList
                        Dim CarpetRollStart As Point3d = getRollStart(TrAct, oBlockReference)  'TORTERIO TORTERIOAcdTools basisfunktion ist jetzt in dieser Klasse dupliziert 
                        ' IsEqualTo uses the global tolerance. A carpet matching a vertex that
                        ' already holds an earlier carpet still leaves the loop here, and because
                        ' it was not added to LineConnList it is filed as off-line below.
                        If V.Value.IsEqualTo(CarpetRollStart) Then

                            ' The first carpet found in selection order keeps the vertex.
                            If Not retInterSortedList.ContainsKey(V.Key) Then
                                LineConnList.Add(oBlockReference.ObjectId)
                                retInterSortedList.Add(V.Key, New myPtObjPair(oBlockReference.Position, oBlockReference.ObjectId))
                            End If
                            Exit For
                        End If
                    Next
                End If
                'sobald linie für gegebene V nicht in linienliste ist, muss teppich abfrage stimmen
                If Not LineConnList.Contains(oBlockReference.ObjectId) Then
                    ' Off-line keys are a running counter, so this list keeps selection order. It
                    ' also holds carpets that sit on other lines, because the whole carpet
                    ' selection is checked against this one line.
                    OffLineSortedList.Add(Cntr, New myPtObjPair(oBlockReference.Position, oBlockReference.ObjectId))
                    Cntr += 1
                End If

            Next
            ' Vertices left without a carpet are added with their own position and a null
            ' ObjectId; readObjects skips these and refresh lists them as empty places.
            For Each V As KeyValuePair(Of Integer, Point3d) In VertexSortList
                If Not retInterSortedList.ContainsKey(V.Key) Then retInterSortedList.Add(V.Key, New myPtObjPair(V.Value, Nothing))
            Next
        Catch ex As System.Exception
            Debug.Print("getIntersect Fehler: " & ex.Message)
        Finally
            If oBlockReference IsNot Nothing Then
                oBlockReference.Dispose()
                oBlockReference = Nothing
            End If
        End Try
        Return New Tuple(Of SortedList(Of Integer, myPtObjPair), SortedList(Of Integer, myPtObjPair))(retInterSortedList, OffLineSortedList)
    End Function
    ''' <summary>
    ''' Reads the reference sheet as semicolon-separated text into a map from carpet type (first
    ''' column) to thickness (second column). The first row is treated as a header and skipped, and
    ''' rows with fewer than three fields or a blank type or thickness are ignored. A row that
    ''' fails, such as a malformed line or a repeated type, is dropped by the per-row catch and
    ''' parsing goes on.
    ''' </summary>
    Public Shared Function extractSheet(ByVal Path As String) As Dictionary(Of String, String)
        Dim sheetDictionary As New Dictionary(Of String, String)
        Dim parser As New Microsoft.VisualBasic.FileIO.TextFieldParser(Path)
        Using parser
            parser.TextFieldType = FileIO.FieldType.Delimited
            parser.SetDelimiters(";")
            Dim currentRow As String()

            'Loop through all fields in the file. 
            'If any lines are corrupt, skip them and continue parsing. 
            Dim i As Integer = 0

            While Not parser.EndOfData
                Try
                    currentRow = parser.ReadFields()
                    If currentRow.Length > 2 Then
                        If i <> 0 Then
                            If Not String.IsNullOrWhiteSpace(currentRow.ElementAt(0)) AndAlso Not String.IsNullOrWhiteSpace(currentRow.ElementAt(1)) Then
                                ' The regex keeps only digits, commas and the literal '|'
                                ' character, so "0,8 mm" becomes "0,8"; the callers swap the comma
                                ' for a dot before parsing.
                                sheetDictionary.Add(currentRow.ElementAt(0), Regex.Replace(currentRow.ElementAt(1), "[^\d|,]", ""))
                            End If
                        End If
                    End If

                Catch ex As System.Exception
                Finally
                    ' The counter rises in Finally, so even a first row that fails counts as the
                    ' skipped header.
                    i += 1
                End Try
            End While
            Return sheetDictionary
        End Using
    End Function
    ''' <summary>
    ''' Gives a roll's outer diameter from its length, core and layer thickness. The cross-section
    ''' is the wound material, Length * Thickness / 1000, plus the core circle Core² * 3.14 / 40000,
    ''' which is in square metres for a core in centimetres as the grid header labels it; the result
    ''' is the diameter of a circle with that area, rounded to three places. Example: length 50,
    ''' core 10, thickness 5 gives 0.25 + 0.00785 = 0.25785, times 4 / 3.14 is 0.32847, root 0.573.
    ''' </summary>
    Public Shared Function carpetDiameter(ByVal Length As Double, ByVal Core As Double, ByVal Thickness As Double) As Double
        Dim retDiameter As Double = Math.Round(Sqrt((Length * Thickness / 1000 + (Core ^ 2 * 3.14) / 40000) * 4 / 3.14), 3)
        Return retDiameter
    End Function
    ''' <summary>
    ''' Appends one row per carpet of a line to the form's result grid and a bold sum row at the
    ''' end, colouring rows red once the running roll area passes the cart's area. Columns are
    ''' created only when missing, so repeated calls reuse them; rows are cleared only when
    ''' ClearRows is set, which refresh does for its first line so later lines append below. Returns
    ''' False, stopping without a sum row, at the first carpet whose length is not positive.
    ''' </summary>
    Public Shared Function generateGrid(ByVal Line As KeyValuePair(Of Integer, myLine), ByVal CarpList As SortedList(Of Integer, myCarpet), ByVal RefData As Dictionary(Of String, String), ByRef Form As F_CarpetToCart, ByVal ClearRows As Boolean) As Boolean
        Dim retVal As Boolean = True
        If Form.DGV_Result IsNot Nothing AndAlso ClearRows Then
            Form.DGV_Result.Rows.Clear()
        ElseIf Form.DGV_Result Is Nothing Then
            Form.DGV_Result = New DataGridView
        End If
        With Form.DGV_Result
            If Not .Columns.Contains("colLineID") Then : .Columns.Add("colLineID", "Linie") : End If
            If Not .Columns.Contains("colPOS") Then : .Columns.Add("colPOS", "POS") : End If
            If Not .Columns.Contains("colLen") Then : .Columns.Add("colLen", "Rollenlänge (m)") : End If
            If Not .Columns.Contains("colName") Then : .Columns.Add("colName", "Teppich") : End If
            If Not .Columns.Contains("colCore") Then : .Columns.Add("colCore", "Kern (cm)") : End If
            If Not .Columns.Contains("colDiam") Then : .Columns.Add("colDiam", "Durchmesser (m)") : End If
            If Not .Columns.Contains("colArea") Then : .Columns.Add("colArea", "Fläche (m²)") : End If

            Dim TotalArea As Double
            For i As Integer = 0 To .Columns.Count - 1
                ' Programmatic sort mode means a header click does not reorder the rows, so each
                ' sum row stays below its line's carpets.
                .Columns.Item(i).SortMode = DataGridViewColumnSortMode.Programmatic
            Next
            Dim RowCount As Integer = 0
            Dim TmpCore As Double
            Dim CartArea As Double
            ' Cart core and area come from the cart's attributes and are parsed invariantly after
            ' a comma becomes a dot, so "12,5" reads as 12.5; a non-numeric value throws out of
            ' this method to the caller. The cart's core is used for every carpet on the line.
            TmpCore = Double.Parse(Line.Value.Cart.Core.Replace(",", "."), Globalization.CultureInfo.InvariantCulture)
            CartArea = Double.Parse(Line.Value.Cart.Area.Replace(",", "."), Globalization.CultureInfo.InvariantCulture)
            ' Rows follow CarpList order, which for line carpets from readObjects is ascending
            ' POS, so the running total also builds up in POS order.
            For Each Carpet As myCarpet In CarpList.Values 'Für alle Teppiche der zuvor erstellten Teppichliste wird nun die Zeile ermittelt
                RowCount += 1

                Dim RowCart As Integer = Carpet.Cart
                Dim RowCarpetName As String = Carpet.Name
                Dim RowCarpetLength As Double = Carpet.Length
                Dim RowCarpetPOS As String = Carpet.Pos
                If RowCarpetLength > 0 Then
                    ' A carpet whose name has no sheet row gets thickness 0.
                    Dim TmpThickness As Double = 0
                    For Each Element As KeyValuePair(Of String, String) In RefData
                        If RowCarpetName = Element.Key Then
                            TmpThickness = Double.Parse(Element.Value.Replace(",", "."), Globalization.CultureInfo.InvariantCulture)
                        End If

                    Next
                    Dim Diameter As Double = carpetDiameter(RowCarpetLength, TmpCore, TmpThickness)
                    ' The floor area taken by a roll is the square of its diameter; the 0.573
                    ' example gives 0.328, and the total compared with the cart area is the sum of
                    ' these rounded values.
                    Dim CarpetArea As Double = Math.Round(Diameter ^ 2, 3)
                    TotalArea += CarpetArea
                    'Once the total area exceeds that of the cart, we show it in red
                    If TotalArea > CartArea Then
                        Dim newCellStyle As New DataGridViewCellStyle
                        newCellStyle.ForeColor = System.Drawing.Color.Red
                        ' The total never falls, since areas are not negative, so once this branch
                        ' is taken all later rows of the line are red too. Example: cart area 1.0
                        ' and rolls 0.328, 0.328 and 0.41 give totals 0.328, 0.656 and 1.066, and
                        ' only the third row is red.
                        Dim myIndex As Integer = .Rows.Add(RowCart.ToString, RowCarpetPOS, RowCarpetLength, RowCarpetName, TmpCore, Diameter, CarpetArea)
                        Dim curRow As DataGridViewRow = .Rows.Item(myIndex)
                        curRow.DefaultCellStyle = newCellStyle
                    Else
                        .Rows.Add(RowCart.ToString, RowCarpetPOS, RowCarpetLength, RowCarpetName, TmpCore, Diameter, CarpetArea)
                    End If
                    ' The sum row is written after the last carpet, found by counting rows against
                    ' CarpList.Count; it is red as well as bold when the total exceeds the cart
                    ' area.
                    If RowCount = CarpList.Count Then '//Summe Tabelle
                        Dim myIndex As Integer = .Rows.Add("", "", "", "", "", "Summe: ", TotalArea)
                        Dim newCellStyle As New DataGridViewCellStyle
                        Dim curRow As DataGridViewRow = .Rows.Item(myIndex)
                        If TotalArea > CartArea Then
                            newCellStyle.ForeColor = System.Drawing.Color.Red
                            newCellStyle.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Bold)
                        Else
                            newCellStyle.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Bold)
                        End If
                        curRow.DefaultCellStyle = newCellStyle
                    End If
                Else
                    retVal = False
                    Exit For
                End If
            Next
        End With
        Return retVal
    End Function
    ''' <summary>
    ''' Reads each carpet block's type, POS and length attributes into a myCarpet, looking up its
    ''' thickness in RefData by type. Entries with a null ObjectId, the empty vertices from
    ''' getIntersects, are skipped. CartNumber tags each carpet with its cart and stays 0 for
    ''' off-line carpets. An error outside the per-carpet add ends the loop and returns what was
    ''' read so far.
    ''' </summary>
    Public Shared Function readObjects(ByRef TrAct As Transaction, ByVal Objects As SortedList(Of Integer, myPtObjPair), ByVal RefData As Dictionary(Of String, String), Optional ByVal CartNumber As Integer = 0, Optional ByRef Form As F_CarpetToCart = Nothing) As SortedList(Of Integer, myCarpet) '<InCartIndex, CarpetList>
        Dim retCarpetList As New SortedList(Of Integer, myCarpet)
        Dim oBlockReference As BlockReference = Nothing
        Try
            ' Entries are visited in key order, which is vertex order for line carpets and
            ' selection order for the rest.
            For Each Carp In Objects
                If Carp.Value.ObjID <> Nothing Then
                    Dim CarpetID As ObjectId = Carp.Value.ObjID
                    Dim CarpPos As Point3d = Carp.Value.Position
                    Dim InCartIndex As Integer = Carp.Key
                    oBlockReference = TryCast(TrAct.GetObject(CarpetID, OpenMode.ForRead), BlockReference)
                    Dim attcol As AttributeCollection = oBlockReference.AttributeCollection
                    Dim CarpType As String = ""
                    Dim CarpPosNr As String = ""
                    Dim CarpCore As String = ""
                    Dim CarpThickness As String = ""
                    Dim CarpLength As Double = 0.0
                    If attcol IsNot Nothing Then
                        For Each attId As ObjectId In attcol
                            If attId.IsValid AndAlso Not attId.IsErased Then
                                Dim attRef As AttributeReference = TrAct.GetObject(attId, OpenMode.ForRead)
                                Select Case attRef.Tag.ToUpper()
                                    Case AppSettings.getSharedInstance.CarpType_AttrName.ToUpper
                                        CarpType = attRef.TextString
                                    Case AppSettings.getSharedInstance.CarpPos_AttrName.ToUpper
                                        CarpPosNr = attRef.TextString
                                    Case AppSettings.getSharedInstance.CarpLength_AttrName.ToUpper
                                        ' TryParse follows the current culture and leaves 0 on
                                        ' failure, so an unreadable length reaches generateGrid as
                                        ' 0 and ends that line's grid there.
                                        Double.TryParse(attRef.TextString, CarpLength)
                                    Case Else
                                End Select
                                ' The lookup runs after every attribute, so the thickness reflects
                                ' the type value known after the last valid attribute.
                                For Each Element As KeyValuePair(Of String, String) In RefData
                                    If CarpType = Element.Key Then
                                        CarpThickness = Element.Value.Replace(",", ".")
                                    End If
                                Next

                            End If
                        Next
                    End If

                    ' InCartIndex is the key from Objects: the vertex index for on-line carpets
                    ' and the running counter for the others.
                    Dim Carpet As New myCarpet(CarpType, CarpLength, CarpPosNr, CarpCore, CarpThickness, InCartIndex, CarpetID, CartNumber)


                    ' The result is keyed by POS, which must be an integer and unique. A carpet
                    ' with a non-numeric or repeated POS is left out, and the others are still
                    ' read. Carpets without a POS fall back to their index in Objects.
                    Try
                        If Not String.IsNullOrWhiteSpace(Carpet.Pos) Then retCarpetList.Add(Integer.Parse(Carpet.Pos), Carpet) Else retCarpetList.Add(Carpet.Index, Carpet)
                    Catch ex As System.Exception
                        Debug.Print("readObjects Fehler, POS " & Carpet.Pos & ": " & ex.Message)
                    End Try


                End If
            Next
        Catch ex As System.Exception
        Finally
            If oBlockReference IsNot Nothing Then
                oBlockReference.Dispose()
                oBlockReference = Nothing
            End If
        End Try
        Return retCarpetList
    End Function
    ''' <summary>
    ''' Draws a circle of radius 1 at each point on the layer Punkt_Markierungen in model space. It
    ''' first creates that layer in red or, if it exists, erases everything already on it, so only
    ''' the latest set of marks remains. It works inside the caller's transaction and leaves the
    ''' commit to the caller.
    ''' </summary>
    Public Shared Function markPoint(ByVal Points As List(Of Point3d), ByRef TrAct As Transaction) As Boolean
        Dim Result As Boolean = True
        Dim activeDocument As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim Database As Database = activeDocument.Database
        Dim LayerTbl As LayerTable = Nothing
        Dim NewLayer As LayerTableRecord = Nothing
        Dim BlockTbl As BlockTable = Nothing
        Dim ms As BlockTableRecord = Nothing
        Dim lock As DocumentLock = Nothing
        Try

            ' Writing to the drawing from a modeless dialog, as refresh opens the form, needs the
            ' document lock.
            lock = activeDocument.LockDocument()

            LayerTbl = TrAct.GetObject(Database.LayerTableId, OpenMode.ForRead)
            BlockTbl = TrAct.GetObject(Database.BlockTableId, OpenMode.ForRead)
            ms = TrAct.GetObject(BlockTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            'Neuen Layer anlegen, falls noch nicht vorhanden
            If Not LayerTbl.Has("Punkt_Markierungen") Then
                Dim NL As New LayerTableRecord With {
                    .Color = AcColor.FromColorIndex(ColorMethod.ByAci, 1) 'Red
                }
                NL.Name = "Punkt_Markierungen"
                NewLayer = NL
                ' The layer table was opened for read, so UpgradeOpen is needed before Add, and
                ' the new record must also be registered with the transaction.
                LayerTbl.UpgradeOpen()
                LayerTbl.Add(NewLayer)
                TrAct.AddNewlyCreatedDBObject(NewLayer, True)
            Else
                Try
                    ' Old marks are found through each entity's layer name; this runs only when
                    ' the layer already existed, since a new layer cannot yet hold anything.
                    For Each BlockID As ObjectId In ms
                        Dim l = TORTERIOAcTools.getLayerNameFromObject(TrAct, BlockID)
                        If l = "Punkt_Markierungen" Then
                            Dim bl As DBObject = BlockID.GetObject(OpenMode.ForWrite)
                            bl.Erase()
                        End If
                    Next

                Catch ex As System.Exception
                    Debug.Print("objecte in layer löschen fehler: " & ex.Message)
                Finally

                End Try
            End If

            For Each point As Point3d In Points
                Dim NewCircle As Circle
                NewCircle = New Circle With {
                    .Center = point,
                    .Radius = 1
                }
                NewCircle.Layer = "Punkt_Markierungen"
                ms.AppendEntity(NewCircle)
                TrAct.AddNewlyCreatedDBObject(NewCircle, True)
            Next
        Catch ex As System.Exception
            Debug.Print("mark Points fehler: " & ex.Message)
        Finally
            If LayerTbl IsNot Nothing Then
                LayerTbl.Dispose()
                LayerTbl = Nothing
            End If
            If BlockTbl IsNot Nothing Then
                BlockTbl.Dispose()
                BlockTbl = Nothing
            End If

            If lock IsNot Nothing Then
                lock.Dispose()
                lock = Nothing
            End If

            If NewLayer IsNot Nothing Then
                NewLayer.Dispose()
                NewLayer = Nothing
            End If
            If ms IsNot Nothing Then
                ms.Dispose()
                ms = Nothing
            End If
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Lets the user build a cart line: pick a cart block, then pick carpets one by one, each
    ''' adding a vertex at the carpet's roll start, until a pick returns no valid object. Each
    ''' carpet's roll area is added to a running sum, and a carpet that would reach the cart's area
    ''' is taken back off the line. Everything happens in one transaction that is committed only
    ''' when the line holds at least one carpet vertex; otherwise disposing it in Finally discards
    ''' the line.
    ''' </summary>
    Public Shared Function drawNewLine(ByVal Form As F_CarpetToCart, ByVal RefData As Dictionary(Of String, String)) As Boolean
        Dim Result As Boolean = True
        Dim activeDocument As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim Database As Database = activeDocument.Database
        Dim MyTrans As Transaction = Nothing
        Dim lock As DocumentLock = Nothing
        Try
            lock = activeDocument.LockDocument()
            MyTrans = Database.TransactionManager.StartTransaction
            Dim ms As BlockTableRecord = TORTERIOAcTools.getModelSpace(MyTrans, activeDocument.Database, OpenMode.ForWrite)
            Dim LName As String = AppSettings.getSharedInstance.CartLine_Layername
            ' The line layer is created if needed and read back; a frozen layer ends the command,
            ' since a frozen layer cannot be made current.
            Dim lID As ObjectId = TORTERIOAcTools.createLayer(MyTrans, activeDocument.Database, LName, 7, -1, 0, "", True, True, False)
            Dim ld As LayerTableRecord = TORTERIOAcTools.getLayerDef(MyTrans, Database, LName, OpenMode.ForRead)
            TORTERIOAcConn.AcSetFocus()
            If Not ld.IsFrozen Then
                activeDocument.Database.Clayer = lID 'make layer active

                Dim myPolyline As New Polyline
                Dim AreaSum As Double = 0

                Dim CartBlockName As String = AppSettings.getSharedInstance.CartBlockname
                Dim CartArea As String = AppSettings.getSharedInstance.Cart_Area
                Dim CarpetBlockName As String = AppSettings.getSharedInstance.CarpBlockname
                Dim CarpetLength As String = AppSettings.getSharedInstance.CarpLength_AttrName
                Dim Core As String = AppSettings.getSharedInstance.Core
                Dim CarpType As String = AppSettings.getSharedInstance.CarpType_AttrName
                Dim strFormat As String = "0.000m2"
                Dim CartBlockID As ObjectId = TORTERIOAcTools.selectSingle_byBlockName(MyTrans, activeDocument, CartBlockName, "Wagen als Startpunkt wählen: ")
                If CartBlockID.IsValid AndAlso Not CartBlockID.IsErased Then
                    Dim CartBlock As BlockReference = MyTrans.GetObject(CartBlockID, OpenMode.ForRead)
                    If CartBlock.Layer.ToUpper = AppSettings.getSharedInstance.CartLayername.ToUpper Then
                        ' Vertex 0 is the cart's insertion point, which assignCart matches against
                        ' a line's start and getIntersects skips when looking for carpets.
                        myPolyline.AddVertexAt(myPolyline.NumberOfVertices, New Geometry.Point2d(CartBlock.Position.X, CartBlock.Position.Y), 0, 0, 0)
                        ' Val reads leading digits with a dot as the decimal separator, hence the
                        ' comma swap; an empty or non-numeric area gives 0, and then every carpet
                        ' is refused by the area check below.
                        Dim CartAreaVal As Double = Val(TORTERIOAcTools.BlockRefGetAttValue(MyTrans, CartBlock.AttributeCollection, CartArea).Replace(",", "."))
                        'Start Carpet
                        Dim CurrentCarpetIDCollVertex As New Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
                        Dim StopIndex As Integer = 0
                        Do
                            ' The loop ends when the pick gives no valid ObjectId, which is how
                            ' the user finishes the line; StopIndex also caps it at about 10000
                            ' passes.
                            Dim CarpetBlockID As ObjectId = TORTERIOAcTools.selectSingle_byBlockNames(MyTrans, activeDocument, CarpetBlockName, "Teppich wählen: ")
                            If CarpetBlockID.IsValid AndAlso Not CarpetBlockID.IsErased Then
                                Dim CarpetBlock As BlockReference = MyTrans.GetObject(CarpetBlockID, OpenMode.ForRead)
                                Dim CarpetPosName As String = AppSettings.getSharedInstance.CarpPos_AttrName
                                Dim CarpetPos As String = TORTERIOAcTools.BlockRefGetAttValue(MyTrans, CarpetBlock.AttributeCollection, CarpetPosName)
                                '20221117 Break if carpet is already on a line or 2nd or x selected carpet is already in Carpet vertex coll
                                If Not Form.tOnLineCarpList.ContainsKey(CarpetPos) AndAlso Not CurrentCarpetIDCollVertex.Contains(CarpetBlockID) Then
                                    'after above check add carpet to coll
                                    Dim CarpetCoord As Point2d = getRollStart(MyTrans, CarpetBlock).Convert2d(New Plane)
                                    ' getRollStart gives the insertion point when there is no roll
                                    ' start point; an Origin result takes the insertion point too.
                                    If Not CarpetCoord.IsEqualTo(Point2d.Origin) Then
                                        myPolyline.AddVertexAt(myPolyline.NumberOfVertices, CarpetCoord, 0, 0, 0)
                                    Else
                                        myPolyline.AddVertexAt(myPolyline.NumberOfVertices, New Geometry.Point2d(CarpetBlock.Position.X, CarpetBlock.Position.Y), 0, 0, 0)
                                    End If
                                    CurrentCarpetIDCollVertex.Add(CarpetBlockID)
                                    ' The polyline enters model space only once, on the pass where
                                    ' StopIndex is 0; later vertices change the entity already in
                                    ' the database, and Draw updates it on screen while the
                                    ' command still runs.
                                    If StopIndex = 0 Then
                                        myPolyline.SetDatabaseDefaults()
                                        ms.AppendEntity(myPolyline)
                                        MyTrans.AddNewlyCreatedDBObject(myPolyline, True)
                                        Debug.Print("")
                                    End If
                                    myPolyline.Draw()
                                    Dim CarpetLengthVal As Double
                                    CarpetLengthVal = Val(TORTERIOAcTools.BlockRefGetAttValue(MyTrans, CarpetBlock.AttributeCollection, CarpetLength).Replace(",", "."))
                                    Dim CarpetCore As Double
                                    ' The core value is read from the cart block, not the carpet,
                                    ' so every carpet on the line uses the cart's core, as
                                    ' generateGrid does.
                                    CarpetCore = Val(TORTERIOAcTools.BlockRefGetAttValue(MyTrans, CartBlock.AttributeCollection, Core).Replace(",", "."))
                                    Dim CarpetType As String = TORTERIOAcTools.BlockRefGetAttValue(MyTrans, CarpetBlock.AttributeCollection, CarpType)

                                    If CarpetLengthVal > 0 Then
                                        ' As in generateGrid, a carpet type missing from the
                                        ' sheet gets thickness 0.
                                        Dim TmpThickness As Double = 0
                                        For Each Element As KeyValuePair(Of String, String) In RefData
                                            If CarpetType = Element.Key Then
                                                TmpThickness = Double.Parse(Element.Value.Replace(",", "."), Globalization.CultureInfo.InvariantCulture)
                                            End If
                                        Next
                                        Dim Diameter As Double = carpetDiameter(CarpetLengthVal, CarpetCore, TmpThickness)
                                        Dim CarpetArea As Double = Math.Round(Diameter ^ 2, 3)
                                        AreaSum += CarpetArea
                                        ' This check refuses a carpet whose addition makes the sum
                                        ' equal to or above the cart area, while generateGrid
                                        ' marks only a total above it. Example: cart area 1.0, sum
                                        ' 0.656 and a new roll of 0.41 give 1.066; the vertex is
                                        ' removed, the sum returns to 0.656 and the message
                                        ' reports 0.344 free. The loop goes on, so a smaller
                                        ' carpet can still be picked.
                                        If AreaSum >= CartAreaVal Then
                                            myPolyline.RemoveVertexAt(myPolyline.NumberOfVertices - 1)
                                            CurrentCarpetIDCollVertex.Remove(CarpetBlockID)
                                            myPolyline.Draw()
                                            AreaSum -= CarpetArea
                                            Dim HF As Double = CartAreaVal - AreaSum
                                            Dim MSG As String
                                            MSG = vbLf & "Teppich passt nicht mehr auf Wagen. " & Format(HF, strFormat) & " Frei, Teppich: " & Format(CarpetArea, strFormat)
                                            activeDocument.Editor.WriteMessage(MSG)
                                        End If
                                        activeDocument.Editor.WriteMessage(vbLf & "Kumulierte Fläche: " & Format(AreaSum, strFormat))
                                    Else
                                        MsgBox("Teppichblock liefert ungültige Länge (<= 0), Funktion abgebrochen!")
                                        ' Exit Try skips the commit, so the whole line built so
                                        ' far is discarded when the transaction is disposed.
                                        Exit Try
                                    End If
                                Else
                                    activeDocument.Editor.WriteMessage(vbLf & "Teppichblock liegt bereits auf einem Wagen")
                                End If
                            Else

                                Exit Do
                            End If
                            If StopIndex > 10000 Then
                                Exit Do
                            Else
                                StopIndex += 1
                            End If

                        Loop
                        ' A line needs the cart vertex plus at least one carpet vertex; otherwise
                        ' nothing is committed.
                        If Not myPolyline Is Nothing AndAlso myPolyline.NumberOfVertices > 1 Then
                            MyTrans.Commit() 'bloß keine Errors
                        End If
                    Else
                        MsgBox("Wagen liegt auf falschem Layer")
                    End If
                Else
                    MsgBox("Kein Wagen gewählt, Funktion abgebrochen!")
                End If

            Else
                MsgBox("Layer ist gefroren, Funktion abgebrochen!")
            End If

        Catch ex As System.Exception
            MsgBox("Error: " & ex.Message)
        Finally
            If MyTrans IsNot Nothing Then
                MyTrans.Dispose()
                MyTrans = Nothing
            End If

            If lock IsNot Nothing Then
                lock.Dispose()
                lock = Nothing
            End If
        End Try
        Return Result

    End Function
    ''' <summary>
    ''' Returns a carpet's roll start in world coordinates. It returns the insertion point when the
    ''' block has no RSP attribute or its definition has no POINT away from the origin.
    ''' </summary>
    Public Shared Function getRollStart(ByRef TrAct As Transaction, ByRef Carpet As BlockReference) As Point3d 'Rollenanfang anhand des Attributs RSP
        Dim RollStartPnt As Point3d = Carpet.Position 'Standard - Teppichblockeinfügepunkt
        Dim attCol As AttributeCollection = Carpet.AttributeCollection 'BlockReferenzattribute
        Dim BlockDef As BlockTableRecord = TORTERIOAcTools.getBlockDef(TrAct, Carpet, OpenMode.ForRead, True) 'Blockdefinition
        Dim PointPosInDef As Point3d = Point3d.Origin 'RollenstartPunkt in der Zeichnung des Ursprungsblocks
        ' Only the presence of an RSP attribute is tested and its text is not used; the point
        ' itself comes from the first POINT entity found in the block definition.
        If TORTERIOAcTools.BlockRefGetAttRefLike(TrAct, attCol, RollStartPntAttrName, OpenMode.ForRead) IsNot Nothing Then
            For Each ElementID As ObjectId In BlockDef 'für jedes Element in der DWG des original Blocks
                Dim Cls As RXClass = ElementID.ObjectClass 'Objektklasse ermitteln
                If Cls.DxfName = "POINT" Then 'Vergleichen ob es sich um punktobjekt handelt
                    Dim pt As DBPoint = DirectCast(TrAct.GetObject(ElementID, OpenMode.ForRead), DBPoint) 'Nur dann innerhalb der if abfrage den Punkt öffnen um Platz zu sparen
                    PointPosInDef = pt.Position 'Eigentliche Position des PunktObjektes
                    Exit For 'Harter abbruch, sollte immer nur ein Punkt sein
                End If
            Next
            If Not PointPosInDef = Point3d.Origin Then 'Solange kein Attributpunkt vorhanden ist liefert "Nicht-Existierende Attributreferenz" Point3d.Origin zurück
                '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
                '----Rollenstartpunktmanipulation------------------------------------------------------------------------------------------------------------------------------------
                'Vom Blockeinfügepunkt ausgehend wird der Vektor zum Punktobjekt der Blockdefinition (Rollenstartpunkt) bestimmt,
                'um die Blockdrehung rotiert und der Blockposition hinzugefügt:
                '    -Entfernung vom Blockursprung zum im Block.dwg befindlichen Rollenstartpunkt
                '    -Blockdrehung um den Blockeinfügepunkt = Rotation um Null in der DWG des Blockes selber

                Dim BlockCoordinatePnt = BlockDef.Origin 'Bezugspunktgebung Blockeinfügepunkt
                ' Example: definition origin (0,0,0), POINT at (2,0,0), block rotated by π/2 and
                ' inserted at (10,5,0); the vector (2,0,0) turns into (0,2,0) and the roll start
                ' is (10,7,0).
                Dim tVector = BlockCoordinatePnt.GetVectorTo(PointPosInDef) 'Vektor zum Rollenstartpunkt in der Blockdefinition
                tVector = tVector.RotateBy(Carpet.Rotation, Vector3d.ZAxis) 'Vektor um die Blockdrehung rotieren
                RollStartPnt = Carpet.Position.TransformBy(Matrix3d.Displacement(tVector)) 'Blockeinfügepunkt um den gedrehten Vektor zum Rollenstartpunkt verschieben
                '------------------------------------------------------------------------------------------------------------------------------------------------------------------------
            End If
        End If
        Return RollStartPnt
    End Function
    ''' <summary>
    ''' Lets the user pick a polyline on the given layer and finds the cart at its start point with
    ''' assignCart, inside a locked document and one transaction. No commit follows, so disposing
    ''' the transaction in Finally discards database changes made through it.
    ''' </summary>
    Public Shared Function editLine(ByVal LayerName As String, ByVal Form As F_CarpetToCart) As Boolean
        Dim Result As Boolean = True
        Dim activeDocument As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim Database As Database = activeDocument.Database
        Dim MyTrans As Transaction = Nothing
        Dim lock As DocumentLock = Nothing
        Try
            lock = activeDocument.LockDocument()
            MyTrans = Database.TransactionManager.StartTransaction
            Dim ms As BlockTableRecord = TORTERIOAcTools.getModelSpace(MyTrans, activeDocument.Database, OpenMode.ForWrite)
            Dim LName As String = LayerName

            Dim lID As ObjectId = TORTERIOAcTools.createLayer(MyTrans, activeDocument.Database, LName, 7, -1, 0, "", True, True, False)
            Dim ld As LayerTableRecord = TORTERIOAcTools.getLayerDef(MyTrans, Database, LName, OpenMode.ForRead)
            If Not ld.IsFrozen Then
                activeDocument.Database.Clayer = lID 'make layer active

                Dim LineObject As ObjectId = TORTERIOAcTools.selectSingle_byGeomName_asID(MyTrans, activeDocument, "Line wählen: ", "AcDbPolyline")
                Dim oPolyline As Polyline = MyTrans.GetObject(LineObject, OpenMode.ForWrite)
                Dim CartBlockName As String = AppSettings.getSharedInstance.CartBlockname
                Dim CartArea As String = AppSettings.getSharedInstance.Cart_Area

                Dim CarpetBlockName As String = AppSettings.getSharedInstance.CarpBlockname

                Dim CarpetLength As String = AppSettings.getSharedInstance.CarpLength_AttrName

                Dim Core As String = AppSettings.getSharedInstance.Core

                Dim CarpType As String = AppSettings.getSharedInstance.CarpType_AttrName

                Dim strFormat As String = "0.00"

                ' The selected line must start on a cart's insertion point, within point
                ' tolerance, for assignCart to return a cart here.
                Dim oPolylineCart As myCart = assignCart(AppSettings.getSharedInstance.CartLayername, Form, oPolyline.StartPoint, MyTrans).Item1

                If oPolylineCart.ObjID.IsValid AndAlso Not oPolylineCart.ObjID.IsErased Then


                    Dim iCount As Integer = 0
                    Do
                        iCount += 1
                        If iCount > 100000 Then : Exit Do : End If
                    Loop

                End If
            End If

        Catch ex As System.Exception
            MsgBox("Error: " & ex.Message)
        Finally
            If MyTrans IsNot Nothing Then
                MyTrans.Dispose()
                MyTrans = Nothing
            End If
            If lock IsNot Nothing Then
                lock.Dispose()
                lock = Nothing
            End If
        End Try
        Return Result

    End Function
    ''' <summary>
    ''' Inserts the cart block from its DWG file at a point the user picks, into the current space
    ''' and on the cart layer, which is created if needed and made current. The transaction commits
    ''' once a point is picked, even when the file is missing, so the layer created through it
    ''' stays; cancelling the pick commits nothing.
    ''' </summary>
    Public Shared Function insertBlock(ByVal Form As F_CarpetToCart) As Boolean   'Wagenblock einfügen
        Dim Result As Boolean = True
        Dim btr As BlockTableRecord = Nothing
        Dim activeDocument As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim Database As Database = activeDocument.Database
        Dim ed As Editor = activeDocument.Editor
        Dim bt As BlockTable = Nothing
        Dim MyTrans As Transaction = Nothing
        Dim lock As DocumentLock = Nothing
        Try
            lock = activeDocument.LockDocument()
            MyTrans = Database.TransactionManager.StartTransaction
            bt = MyTrans.GetObject(Database.BlockTableId, OpenMode.ForWrite)
            Dim ms As BlockTableRecord = MyTrans.GetObject(Database.CurrentSpaceId, OpenMode.ForWrite)

            TORTERIOAcConn.AcSetFocus()
            Dim pt As New Geometry.Point3d
            If TORTERIOAcTools.getPoint(ed, "Blockeinfügepunkt wählen", pt) Then

                Dim scl As New Geometry.Scale3d(1, 1, 1)
                Dim rot As Double = 0.0
                Dim tmpLayerID As ObjectId = TORTERIOAcTools.createLayer(MyTrans, Database, AppSettings.getSharedInstance.CartLayername, 7, -1, 0, "", True, True, False)
                Database.Clayer = tmpLayerID
                ' The block DWG is looked up two folders above the application directory under
                ' Symbols\RalsaRen. ".dwg" is appended unless the setting already ends with it,
                ' ignoring case.
                Dim BlockFileName As String = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "..\..\Symbols\RalsaRen\" & AppSettings.getSharedInstance.CartBlockname)
                BlockFileName = If(BlockFileName.ToUpper.EndsWith(".DWG"), BlockFileName, BlockFileName & ".dwg")

                If My.Computer.FileSystem.FileExists(BlockFileName) Then
                    TORTERIOAcTools.BlockRefInsert(MyTrans, ms, BlockFileName, pt, tmpLayerID, scl, rot, True, MsgTypes.All)
                Else
                    MsgBox("DWG des einzufügenden Blocks existiert nicht")
                End If
                If btr IsNot Nothing Then
                    Dim br As BlockReference = New BlockReference(pt, btr.ObjectId)
                    ms.AppendEntity(br)
                    MyTrans.AddNewlyCreatedDBObject(br, True)
                    If btr.HasAttributeDefinitions Then
                        For Each aId As ObjectId In btr
                            Dim obj As DBObject = MyTrans.GetObject(aId, OpenMode.ForRead)
                            If TypeOf obj Is AttributeDefinition Then
                                Dim ad As AttributeDefinition = TryCast(obj, AttributeDefinition)
                                If ad IsNot Nothing AndAlso Not ad.Constant Then
                                    Dim ar As New AttributeReference
                                    ar.SetAttributeFromBlock(ad, br.BlockTransform)
                                    ar.Position = ad.Position.TransformBy(br.BlockTransform)
                                    ar.TextString = ad.TextString
                                    br.AttributeCollection.AppendAttribute(ar)
                                    MyTrans.AddNewlyCreatedDBObject(ar, True)
                                End If
                            End If
                        Next
                    End If
                End If


                MyTrans.Commit()

            End If

        Catch ex As System.Exception
            Debug.Print("Insert fehler" & ex.Message)
        Finally
            If MyTrans IsNot Nothing Then
                MyTrans.Dispose()
                MyTrans = Nothing
            End If
            If lock IsNot Nothing Then
                lock.Dispose()
                lock = Nothing
            End If

        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Zooms the model view to a point, a cart line or a carpet block, and highlights the line or
    ''' block. Type picks the source: "Point" uses Point, "Line" looks up LineList by the integer in
    ''' ObjName, which refresh keys by cart ID, and "Carpet" looks up CarpList by POS. These lookups
    ''' run before the Try, so a missing key throws to the caller; an unknown Type centres a 2 by 2
    ''' view on the origin.
    ''' </summary>
    Public Shared Function zoomToObject(ByVal Type As String, Optional ByVal CarpList As SortedList(Of String, myCarpet) = Nothing, Optional ByVal LineList As SortedList(Of Integer, myLine) = Nothing, Optional ByVal ObjName As String = "", Optional Point As Point3d = Nothing) As Boolean

        Dim Result As Boolean = True
        Dim tID As ObjectId = Nothing
        Dim ZoomCenter As Geometry.Point3d
        ' A point or a line gets this fixed 2 by 2 view; only a carpet sets the size from its
        ' extents.
        Dim ZoomHeight As Double = 2
        Dim ZoomWidth As Double = 2

        Select Case Type
            Case "Point"
                ZoomCenter = Point
            Case "Line"
                tID = LineList.Item(Integer.Parse(ObjName)).ObjID
            Case "Carpet"
                tID = CarpList.Item(ObjName).ObjID
        End Select


        Dim activeDocument As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim Database As Database = activeDocument.Database
        Dim lock As DocumentLock = Nothing
        Dim MyTrans As Transaction = Nothing
        Dim Ed As Editor = activeDocument.Editor
        Dim NewView As ViewTableRecord = Nothing

        Try
            lock = activeDocument.LockDocument()
            MyTrans = Database.TransactionManager.StartTransaction

            ' The model layout is made current first so the new view applies to model space.
            Dim ModelLayout As LayoutManager = LayoutManager.Current
            ModelLayout.CurrentLayout = "model"

            Dim Rolle As BlockReference = Nothing
            Dim Line As Polyline = Nothing
            Select Case Type 'Benennung eines eindeutigen Objektes
                Case "Carpet"
                    Rolle = TryCast(MyTrans.GetObject(tID, OpenMode.ForRead), BlockReference)
                Case "Line"
                    Line = TryCast(MyTrans.GetObject(tID, OpenMode.ForRead), Polyline)
            End Select

            NewView = New ViewTableRecord


            If Rolle IsNot Nothing Then
                Dim Max As Point3d = Rolle.GeometricExtents.MaxPoint
                Dim Min As Point3d = Rolle.GeometricExtents.MinPoint
                ' Example: extents from (0,0) to (3.5,1.4) give the centre (1.75,0.7) and a view 5
                ' wide and 2 high.
                Dim Center As Point3d = New Point3d((Max.X + Min.X) / 2, (Max.Y + Min.Y) / 2, 0)
                ' The block fills 70% of the view in each direction.
                ZoomHeight = (Max.Y - Min.Y) * (1 / 0.7) 'These two lines ensure that the drawing remains
                ZoomWidth = (Max.X - Min.X) * (1 / 0.7) 'unstretched (ViewHeight/ViewWidth = ScreenHeight/ScreenWidth)
                ZoomCenter = Center
                Rolle.Highlight()
            ElseIf Line IsNot Nothing Then
                ' A line is centred on its start point, where its cart sits, not on its whole
                ' extent.
                ZoomCenter = Line.StartPoint
                Line.Highlight()
            End If


            NewView.Height = ZoomHeight
            NewView.Width = ZoomWidth
            ' Target is the point the view looks at and CenterPoint is the view centre relative to
            ' it, so an origin CenterPoint puts ZoomCenter in the middle of the screen.
            NewView.Target = ZoomCenter
            NewView.CenterPoint = Geometry.Point2d.Origin
            Ed.SetCurrentView(NewView)
            MyTrans.Commit()
        Catch ex As System.Exception
            Result = False
            MsgBox("Fehler beim Zoomen: " & ex.Message & ". Funktion abgebrochen")
            Debug.Print("zoom fehler: " & ex.Message)
        Finally
            If MyTrans IsNot Nothing Then
                MyTrans.Dispose()
                MyTrans = Nothing
            End If
            If lock IsNot Nothing Then
                lock.Dispose()
                lock = Nothing
            End If
            If NewView IsNot Nothing Then
                NewView.Dispose()
                NewView = Nothing
            End If
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Rebuilds the form's state from the drawing. It finds cart lines, links each to the cart at
    ''' its start, sorts carpets into on one line, on several lines or on no line, and refills the
    ''' lists, the carpet list view and the area grid. Lines are keyed by cart ID and carpets by
    ''' POS, so both must be integers for the lookups to work. Any exception stops the refresh
    ''' before the commit and is only printed to the debug output.
    ''' </summary>
    Public Shared Sub refresh(ByRef Form As F_CarpetToCart, ByVal LineLayer As String)
        Dim activeDocument As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim Database As Database = activeDocument.Database
        Dim MyTrans As Transaction = Nothing
        Dim LineSelection As PromptSelectionResult = Nothing
        Dim LineList As SortedList(Of Integer, myLine)
        Try
            ' The form is recreated when it has been closed and shown modeless when hidden, so
            ' callers may pass a disposed form; the ByRef parameter hands the new one back.
            If Form Is Nothing OrElse Form.IsDisposed Then Form = New F_CarpetToCart
            If Not Form.Visible Then
                ApplicationServices.Application.ShowModelessDialog(Form)
            End If
            LineList = New SortedList(Of Integer, myLine)

            MyTrans = Database.TransactionManager.StartTransaction()
            LineSelection = selectLine(False, LineLayer)

            Dim CartLayer As String = AppSettings.getSharedInstance.CartLayername
            Dim CartIndex As Integer = 0
            Dim LineCart As Integer
            Dim CartList As New SortedList(Of String, myClasses.myCart)
            Dim EmptyCoord As Point3d = Point3d.Origin

            If LineSelection.Status = PromptStatus.OK Then                                                'Alle Haltelinien selektieren (Polylines) die des richtigen layers, ungesperrt und offene Polylines sind
                Dim objIDs() As ObjectId = LineSelection.Value.GetObjectIds()

                For Each lineObjID As ObjectId In objIDs
                    If lineObjID.IsValid AndAlso Not (lineObjID.IsErased) Then
                        Dim MyLn As myLine = Nothing
                        Dim Line As Polyline = TryCast(MyTrans.GetObject(lineObjID, OpenMode.ForRead), Polyline)
                        If Line IsNot Nothing Then
                            Dim LIndex As Integer = CartIndex
                            Dim PolyVertices As Integer = Line.NumberOfVertices
                            Dim LineCartObj As myClasses.myCart = assignCart(CartLayer, Form, Line.StartPoint, MyTrans).Item1
                            If LineCartObj IsNot Nothing AndAlso LineCartObj.ObjID.IsValid AndAlso Not LineCartObj.ObjID.IsErased Then
                                ' Lines are keyed by the cart's ID, which must parse as an
                                ' integer; a line with no cart at its start is skipped and does
                                ' not appear anywhere.
                                LineCart = Integer.Parse(LineCartObj.ID)
                            Else
                                Continue For
                            End If

                            MyLn = New myLine(LIndex, lineObjID, PolyVertices, LineCartObj, 0)
                        End If

                        ' If two lines start at the same cart, only the first is kept. Polylines
                        ' of other kinds (MyLn Nothing) are passed over.
                        If MyLn IsNot Nothing AndAlso Not LineList.ContainsKey(LineCart) Then
                            LineList.Add(LineCart, MyLn)
                        End If
                    End If
                    ' CartIndex counts every selected object, so a line's index is its place in
                    ' the selection, not among the kept lines.
                    CartIndex += 1
                Next

            End If                                                                                              'search more for other carts to add to empty carts (non Line carts)
            ' With the origin as start point, Item2 holds every cart on the cart layer keyed by
            ' ID; carts that head no line are listed later as empty.
            CartList = assignCart(CartLayer, Form, EmptyCoord, MyTrans).Item2

            Dim CarpList As New SortedList(Of Integer, myCarpet)

            Form.LB_Lines.Items.Clear()                                                                         'All Listboxes & Coll vars reset
            Form.LSTV_Carpets.Items.Clear()
            Form.LB_EmptyVerts.Items.Clear()
            ' All form collections are cleared before filling, so the form reflects only this
            ' refresh.
            Form.tOnLineCarpList.Clear()
            Form.tOnMultLineCarpList.Clear()
            Form.tOffLineCarpetList.Clear()
            Form.tAllCarpList.Clear()
            Form.tEmptyCarts.Clear()
            Form.tLineList.Clear()

            Dim CarpetLayer As String = "*"
            If Not String.IsNullOrWhiteSpace(AppSettings.getSharedInstance.CarpLayerName) Then CarpetLayer = AppSettings.getSharedInstance.CarpLayerName
            Dim objFilter(2) As TypedValue
            objFilter(0) = New TypedValue(DxfCode.LayoutName, "Model")
            objFilter(1) = New TypedValue(DxfCode.Start, "INSERT")
            ' The carpet filter takes every block reference in model space on the carpet layer, or
            ' on any layer when that setting is blank.
            objFilter(2) = New TypedValue(DxfCode.LayerName, CarpetLayer.ToUpper)
            Dim SelectFilter As New SelectionFilter(objFilter)
            Dim CarpetSelection As PromptSelectionResult = activeDocument.Editor.SelectAll(SelectFilter) 'All Carpets

            Dim sheetPath As String = Form.TXT_SheetPath.Text
            Dim RefData As New Dictionary(Of String, String)
            ' Without a readable sheet, RefData stays empty and every thickness is 0, so a roll's
            ' diameter is just its core, core 10 giving 0.1; Form.tRefData keeps its earlier value
            ' in that case.
            If sheetPath.Length > 0 AndAlso My.Computer.FileSystem.FileExists(sheetPath) Then
                RefData = extractSheet(sheetPath)
                Form.tRefData = RefData
            End If
            If LineList.Count > 0 Then
                Form.tLineList = LineList

                Dim LineAllCarpets As New SortedList(Of Integer, myCarpet)                                      'Lists for LB_line to carps
                Dim MultiLineCarpets As New SortedList(Of Integer, myCarpet)
                Dim EmptyVerticesList As New List(Of Point3d)

                Dim LineCounter As Integer
                Dim MultiKeys As String = ""
                ' If the carpet selection fails, no line is processed and LB_Lines holds only the
                ' empty carts added later.
                If CarpetSelection.Status = PromptStatus.OK Then

                    LineCounter = 0
                    MultiKeys = ""

                    For Each Line As KeyValuePair(Of Integer, myLine) In LineList

                        LineCounter += 1
                        Form.LB_Lines.Items.Add(Line.Value.Cart.ID)
                        Dim LineSplit As Tuple(Of SortedList(Of Integer, myPtObjPair), SortedList(Of Integer, myPtObjPair)) = getIntersects(MyTrans, Line.Value, CarpetSelection)
                        Dim LineIntersections As SortedList(Of Integer, myPtObjPair) = LineSplit.Item1               'On Line Intersects
                        Dim OffLineIntersects As SortedList(Of Integer, myPtObjPair) = LineSplit.Item2                      'Carpets not on the line

                        'Delete entries from CarpList. If there are isolated carpets between line carpets we delete them
                        Dim OffLineCarpList As SortedList(Of Integer, myCarpet) = readObjects(MyTrans, OffLineIntersects, RefData)

                        ' The first line's off-line carpets seed CarpList; each later line removes
                        ' the keys it does not also hold off-line, so carpets that sit on a
                        ' processed line drop out.
                        If CarpList.Count = 0 Then CarpList = OffLineCarpList


                        Dim CarpListArray() As KeyValuePair(Of Integer, myCarpet) = CarpList.ToArray
                        For n As Integer = CarpListArray.GetUpperBound(0) To 0 Step -1
                            If Not OffLineCarpList.ContainsKey(CarpListArray(n).Key) Then
                                CarpList.Remove(CarpListArray(n).Key)
                            End If
                        Next

                        ' Line carpets are keyed by POS and tagged with the cart ID as their cart
                        ' number, which generateGrid shows in the first column.
                        Dim LineCarpetList As SortedList(Of Integer, myCarpet) = readObjects(MyTrans, LineIntersections, RefData, Integer.Parse(Line.Value.Cart.ID), Form) 'Auf Line Teppiche nach umsortierung
                        For Each Element As KeyValuePair(Of Integer, myCarpet) In LineCarpetList
                            Try
                                ' A POS already taken by an earlier line means one carpet is
                                ' linked to two carts. It is recorded in tOnMultLineCarpList and
                                ' in MultiKeys, and one summary message follows after all lines.
                                If Not LineAllCarpets.ContainsKey(Element.Key) Then
                                    LineAllCarpets.Add(Element.Key, Element.Value)
                                Else
                                    If Not MultiLineCarpets.ContainsKey(Element.Key) Then
                                        MultiLineCarpets.Add(Element.Key, Element.Value)
                                        Form.tOnMultLineCarpList.Add(Element.Key.ToString, Element.Value)
                                    End If
                                    MultiKeys &= Element.Key & ","
                                    ' Each repeat is also reported at once through AcSendMessage.
                                    TORTERIOAcConn.AcSendMessage("Wagen zu Teppich Verbindungen ... offensichtlich Strukturfehler, ein Teppich auf mehreren Wagen" & vbCrLf & "Key: " & Element.Key, True, False, True)
                                End If

                            Catch ex As System.Exception
                                MultiKeys &= Element.Key & ","
                                TORTERIOAcConn.AcSendMessage("Wagen zu Teppich Verbindungen ... offensichtlich Strukturfehler, ein Teppich auf mehreren Wagen" & vbCrLf & "Key: " & Element.Key, True, False, True)
                            End Try
                        Next

                        ' Vertices without a carpet are gathered across all lines and shown later
                        ' in LB_EmptyVerts.
                        For Each Point As KeyValuePair(Of Integer, myPtObjPair) In LineIntersections
                            If Point.Value.ObjID = Nothing Then
                                EmptyVerticesList.Add(Point.Value.Position())
                            End If
                        Next

                        If Not String.IsNullOrWhiteSpace(AppSettings.getSharedInstance.Cart_Area) Then
                            Dim ClearRows As Boolean = False
                            ' Only the first line clears the grid, so all lines land in one grid,
                            ' each normally followed by its own sum row.
                            If LineCounter = 1 Then : ClearRows = True : End If
                            If Not generateGrid(Line, LineCarpetList, RefData, Form, ClearRows) Then    'Nur die linienteppiche abfragen
                                Debug.Print("Flächenrechnung abgebrochen: ungültiger Teppich")
                            End If
                        Else
                            Debug.Print("keine wagenfläche angegeben")
                        End If
                    Next

                    If Not String.IsNullOrEmpty(MultiKeys) Then
                        MsgBox("Wagen zu Teppich Verbindungen ... offensichtlich Strukturfehler, ein Teppich auf mehreren Wagen" & vbCrLf & "Keys: " & MultiKeys)
                    End If

                    ' Carpets on a line are copied into the form lists keyed by their POS text.
                    For Each Item As myCarpet In LineAllCarpets.Values
                        If Not String.IsNullOrWhiteSpace(Item.Pos) Then
                            If Not Form.tOnLineCarpList.ContainsKey(Item.Pos) Then
                                Form.tOnLineCarpList.Add(Item.Pos, Item)
                            Else
                                Form.tOnMultLineCarpList.Add(Item.Pos, Item)
                            End If
                            If Not Form.tAllCarpList.ContainsKey(Item.Pos) Then
                                Form.tAllCarpList.Add(Item.Pos, Item)
                            End If
                        End If
                    Next
                    ' A carpet on several lines is taken out of tOnLineCarpList, so it counts as
                    ' multi-line only: the list view colours it orange, and the tOnLineCarpList
                    ' check in drawNewLine does not refuse it.
                    For Each M As myCarpet In Form.tOnMultLineCarpList.Values
                        If Form.tOnLineCarpList.ContainsKey(M.Pos) Then
                            Form.tOnLineCarpList.Remove(M.Pos)
                        End If
                    Next


                    If EmptyVerticesList.Count > 0 Then
                        For Each Vertex As Point3d In EmptyVerticesList
                            Form.LB_EmptyVerts.Items.Add(Vertex)
                        Next
                    End If
                Else
                    Debug.Print("carpet layer selection error")
                End If
            Else
                ' With no cart lines at all, every carpet is read and treated as off-line, keyed
                ' by POS.
                Dim AllCarpetIntersects As SortedList(Of Integer, myPtObjPair) = getAllCarpets(MyTrans, CarpetSelection)
                CarpList = readObjects(MyTrans, AllCarpetIntersects, RefData)
            End If
            ' Whatever remains in CarpList is off-line: it is added to the full list and to
            ' tOffLineCarpetList, and the list view colours it light red.
            For Each Item As myCarpet In CarpList.Values
                If Not String.IsNullOrWhiteSpace(Item.Pos) Then
                    If Not Form.tAllCarpList.ContainsKey(Item.Pos) Then
                        Form.tAllCarpList.Add(Item.Pos, Item) 'Gesamtteppichliste
                    End If
                    If Not Form.tOffLineCarpetList.ContainsKey(Item.Pos) Then
                        Form.tOffLineCarpetList.Add(Item.Pos, Item)  'Liste an Teppichen, welche nicht direkt an linien liegen
                    End If
                End If
            Next

            If Not Form.LSTV_Carpets.Columns.ContainsKey("Carpets") Then
                ' The single column is as wide as the list minus a scrollbar and its header is
                ' hidden, so the list reads as a plain column of POS values.
                Form.LSTV_Carpets.Columns.Add("Carpets", "Teppiche", Form.LSTV_Carpets.Width - SystemInformation.VerticalScrollBarWidth, HorizontalAlignment.Left, "")
                Form.LSTV_Carpets.View = View.Details
                Form.LSTV_Carpets.HeaderStyle = ColumnHeaderStyle.None
            End If
            For Each AcarpEl As KeyValuePair(Of String, myCarpet) In Form.tAllCarpList
                Dim rowItem As New ListViewItem(AcarpEl.Key)
                rowItem.SubItems.Add(AcarpEl.Key)
                If Form.tOnMultLineCarpList.ContainsKey(AcarpEl.Key) Then 'Teppich liegt auf mehreren Linien
                    rowItem.BackColor = System.Drawing.Color.Orange
                ElseIf Not Form.tOnLineCarpList.ContainsKey(AcarpEl.Key) Then 'Teppich liegt nicht auf einer Linie
                    rowItem.BackColor = System.Drawing.Color.FromArgb(255, 128, 128)
                End If

                Form.LSTV_Carpets.Items.Add(rowItem)
            Next

            For Each Cart As KeyValuePair(Of String, myClasses.myCart) In CartList
                ' Cart IDs must parse as integers here; a cart whose ID is not in the line list is
                ' stored as empty and shown with "(leer)" after the line entries.
                If Not Form.tLineList.ContainsKey(Integer.Parse(Cart.Key)) Then
                    If Not Form.tEmptyCarts.ContainsKey(Cart.Key) Then
                        Form.tEmptyCarts.Add(Cart.Key, Cart.Value)
                        Form.LB_Lines.Items.Add(Cart.Key & " (leer)")
                    End If
                End If
            Next

            ' Commit ends the transaction used for reading; the list and grid updates live on the
            ' form, not in the drawing.
            MyTrans.Commit()
            Form.BringToFront()

        Catch ex As System.Exception
            Debug.Print("refresh fehler: " & ex.Message)
        Finally
            If MyTrans IsNot Nothing Then
                MyTrans.Dispose()
                MyTrans = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Redraws the hatch warnings: carpets on no line get type 1 and carpets on several lines type
    ''' 2, both in one transaction passed to warningSymbol, which therefore leaves the commit to
    ''' this method. An empty collection leaves its layer's old hatches in place, since
    ''' warningSymbol is not called for it.
    ''' </summary>
    Public Shared Sub refreshHatch(ByVal OffLine As ObjectIdCollection, ByVal MultiLine As ObjectIdCollection)

        'begin hatch offline carpets
        Dim activeDocument As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim Database As Database = activeDocument.Database

        Dim MyTrans As Transaction = Nothing

        Try
            MyTrans = activeDocument.TransactionManager.StartTransaction()
            If OffLine.Count > 0 Then : warningSymbol(OffLine, 1, MyTrans) : End If
            If MultiLine.Count > 0 Then : warningSymbol(MultiLine, 2, MyTrans) : End If
            MyTrans.Commit()
        Catch ex As System.Exception
            Debug.Print("hatch refresh error: " & ex.Message)
        Finally
            If MyTrans IsNot Nothing Then
                MyTrans.Dispose()
                MyTrans = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Erases every model space entity on either warning layer, then sends a regen so the removal
    ''' shows on screen. Errors are ignored, and the regen is sent even then.
    ''' </summary>
    Public Shared Sub deleteHatch()

        Dim activeDocument As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim Database As Database = activeDocument.Database

        Dim MyTrans As Transaction = Nothing

        Dim WSDouble As String = AppSettings.getSharedInstance.WarnSymLayerDouble
        Dim WSMissing As String = AppSettings.getSharedInstance.WarnSymLayerMissing
        Dim lock As DocumentLock = Nothing
        'delete all

        Try
            MyTrans = activeDocument.TransactionManager.StartTransaction()

            lock = activeDocument.LockDocument()
            Dim ms As BlockTableRecord = TORTERIOAcTools.getModelSpace(MyTrans, Database, OpenMode.ForWrite)

            For Each BlockID As ObjectId In ms
                Dim l = TORTERIOAcTools.getLayerNameFromObject(MyTrans, BlockID)
                If l = WSDouble Or l = WSMissing Then
                    Dim bl As DBObject = BlockID.GetObject(OpenMode.ForWrite)
                    bl.Erase()
                End If
            Next
            MyTrans.Commit()
        Catch ex As System.Exception
        Finally
            If MyTrans IsNot Nothing Then
                MyTrans.Dispose()
                MyTrans = Nothing
            End If
            If lock IsNot Nothing Then
                lock.Dispose()
                lock = Nothing
            End If

        End Try

        TORTERIOAcConn.AcSendCommand("_REGEN" & vbCr)
    End Sub
    ''' <summary>
    ''' Marks blocks with hatch copies. For each block it explodes a copy in memory, keeps only the
    ''' hatches, and adds them to model space on the warning layer chosen by SymType: 1 for the
    ''' missing layer, 2 for the double layer. Any other SymType or a blank layer setting returns
    ''' False with nothing drawn.
    ''' </summary>
    Public Shared Function warningSymbol(ByVal ObjIDColl As ObjectIdCollection, ByVal SymType As Integer, Optional ByRef TrAct As Transaction = Nothing, Optional ByVal SymStyle As Integer = 1) As Boolean
        Dim Result As Boolean = True
        Dim activeDocument As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim Database As Database = activeDocument.Database
        Dim LayerName As String = ""
        Dim WarnSymColor As Short
        Dim EndCommit As Boolean = False
        If SymType = 1 Then
            LayerName = AppSettings.getSharedInstance.WarnSymLayerMissing
            WarnSymColor = 30
        ElseIf SymType = 2 Then
            LayerName = AppSettings.getSharedInstance.WarnSymLayerDouble
            WarnSymColor = 41

        End If

        Dim lock As DocumentLock = Nothing
        If Not String.IsNullOrWhiteSpace(LayerName) Then

            Try
                lock = activeDocument.LockDocument()
                ' Without a transaction from the caller, one is started here and committed at the
                ' end; because TrAct is ByRef, the caller's variable then holds this transaction.
                If TrAct Is Nothing Then : TrAct = Database.TransactionManager.StartTransaction() : EndCommit = True : End If
                Dim ms As BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, activeDocument.Database, OpenMode.ForWrite)
                Dim lid As ObjectId = TORTERIOAcTools.createLayer(TrAct, activeDocument.Database, LayerName, WarnSymColor, -1, 0, "", True, True, False)

                'delete all Layer Items
                For Each BlockID As ObjectId In ms
                    Dim l = TORTERIOAcTools.getLayerNameFromObject(TrAct, BlockID)
                    ' Clearing the layer first makes each call replace the previous markers
                    ' instead of stacking new ones on top.
                    If l = LayerName Then
                        Dim bl As DBObject = BlockID.GetObject(OpenMode.ForWrite)
                        bl.Erase()
                    End If
                Next

                For Each objID As ObjectId In ObjIDColl
                    Dim refBlock As BlockReference = TrAct.GetObject(objID, OpenMode.ForRead)
                    Dim myCol As New DBObjectCollection
                    Try
                        ' Explode returns new objects outside the database and leaves the block
                        ' itself unchanged; pieces other than hatches are disposed. A block that
                        ' fails to explode is skipped without a message.
                        refBlock.Explode(myCol)
                        For Each Element As Entity In myCol
                            If Element.GetType.Equals(GetType(Hatch)) Then
                                Dim CurrentHatch As Hatch = Element
                                ' The hatch takes colour, linetype and lineweight from the warning
                                ' layer; its user pattern lines run at 45 degrees to the block's
                                ' rotation with a pattern scale of 0.15.
                                CurrentHatch.Color = AcColor.FromColorIndex(ColorMethod.ByLayer, 256)
                                CurrentHatch.Linetype = SymbolUtilityServices.LinetypeByLayerName
                                CurrentHatch.LineWeight = LineWeight.ByLayer
                                CurrentHatch.LayerId = lid
                                CurrentHatch.SetHatchPattern(HatchPatternType.UserDefined, "_USER")
                                CurrentHatch.PatternAngle = refBlock.Rotation + (Math.PI / 4)
                                CurrentHatch.PatternScale = 0.15
                                CurrentHatch.EvaluateHatch(True)
                                ms.AppendEntity(CurrentHatch)
                                TrAct.AddNewlyCreatedDBObject(CurrentHatch, True)
                                CurrentHatch.Associative = False
                            Else
                                Element.Dispose()
                            End If
                        Next
                    Catch ex As System.Exception
                    End Try


                Next

            Catch ex As System.Exception
                Result = False
                Debug.Print("WarningSymbol error: " & ex.Message)
            Finally
                If lock IsNot Nothing Then
                    lock.Dispose()
                    lock = Nothing
                End If
            End Try
            ' The commit sits after the Try, so a transaction started here is committed even when
            ' an error stopped the drawing part way.
            If EndCommit Then
                TrAct.Commit()

            End If
        Else
            Result = False
        End If

        Return Result
    End Function
    Public Shared Function turnCarpet() As Boolean
        Dim Result As Boolean = True

        Return Result
    End Function
    ''' <summary>
    ''' Writes the grid to an Excel workbook through EPPlus: a header row from the column header
    ''' texts, then each grid row cell by cell, sum rows included. The sheet is named TeppichWagen;
    ''' an existing sheet of that name is replaced when Overwrite is set, and otherwise the new
    ''' sheet gets "(1)" appended. An error is printed to the debug output and the file is left
    ''' unsaved.
    ''' </summary>
    Public Shared Function exportDGV(ByRef Path As String, ByVal Grid As DataGridView, Overwrite As Boolean) As Boolean
        Dim Result As Boolean = True
        Dim sheetname As String = "TeppichWagen"
        Dim fi As FileInfo
        fi = New FileInfo(Path)

        Dim pkg As ExcelPackage = Nothing
        Try
            Dim ws As ExcelWorksheet = Nothing
            pkg = New ExcelPackage(fi)

            For Each eWS As ExcelWorksheet In pkg.Workbook.Worksheets
                If eWS.Name = sheetname Then
                    ws = eWS
                End If
            Next
            If ws IsNot Nothing Then
                If Overwrite Then
                    pkg.Workbook.Worksheets.Delete(ws)
                Else
                    sheetname &= "(1)"
                End If
            End If
            ' A first sheet with no used cells is removed before the new sheet is added, so the
            ' workbook keeps no blank sheet in front.
            If pkg.Workbook.Worksheets.Count > 0 Then
                Dim FirstDim As ExcelAddressBase = pkg.Workbook.Worksheets(1).Dimension

                If FirstDim Is Nothing Then
                    pkg.Workbook.Worksheets.Delete(1)
                End If
            End If

            Dim oWS = pkg.Workbook.Worksheets.Add(sheetname)
            Dim i As Integer = 1
            For Each col As DataGridViewColumn In Grid.Columns
                oWS.Cells(1, i).Value = col.HeaderText
                i += 1
            Next

            ' Data rows start on row 2 below the headers, with columns in grid order; EPPlus cell
            ' rows and columns count from 1.
            Dim rowNr As Integer = 2
            For Each row As DataGridViewRow In Grid.Rows
                Dim colNr As Integer = 1
                For Each cell As DataGridViewCell In row.Cells
                    oWS.Cells(rowNr, colNr).Value = cell.Value
                    colNr += 1
                Next
                rowNr += 1
            Next

            ' ExcelPackage opened on a FileInfo reads the file if it exists or starts an empty
            ' workbook, and Save writes to that path, creating the file when needed.
            pkg.Save()

        Catch ex As System.Exception
            Debug.Print("export fehler: " & ex.Message)
        Finally
            If pkg IsNot Nothing Then
                pkg.Dispose()
                pkg = Nothing
            End If
        End Try

        Return Result

    End Function
End Class
