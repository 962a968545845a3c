' Stand-in for AutoCAD's Autodesk.AutoCAD.EditorInput namespace (AutoCAD cannot run here).
' The command line is the console: prompts are written to it, and points are typed as x,y
' (an empty line cancels). Selections filter the drawing's model space as AutoCAD does.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.EditorInput

    Public Enum PromptStatus
        Cancel = -5002
        [Error] = -5001
        None = 5000
        OK = 5100
    End Enum

    Public Class SelectionFilter
        Friend ReadOnly Values As TypedValue()
        Public Sub New(value As TypedValue())
            Values = value
        End Sub
    End Class

    Public Class PromptSelectionOptions
        Public Property MessageForAdding As String = ""
        Public Property MessageForRemoval As String = ""
    End Class

    Public Class SelectionSet
        Private ReadOnly ids As ObjectId()
        Friend Sub New(ids As ObjectId())
            Me.ids = ids
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return ids.Length
            End Get
        End Property
        Public Function GetObjectIds() As ObjectId()
            Return ids.ToArray
        End Function
    End Class

    Public Class PromptSelectionResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property Value As SelectionSet
        Friend Sub New(ids As IEnumerable(Of ObjectId))
            If ids.Any Then Status = PromptStatus.OK : Value = New SelectionSet(ids.ToArray) Else Status = PromptStatus.Error
        End Sub
    End Class

    Public Class PromptEntityResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property ObjectId As ObjectId
        Public ReadOnly Property PickedPoint As Point3d
        Friend Sub New(status As PromptStatus, id As ObjectId, pt As Point3d)
            Me.Status = status : ObjectId = id : PickedPoint = pt
        End Sub
    End Class

    Public Class PromptPointResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property Value As Point3d
        Friend Sub New(status As PromptStatus, pt As Point3d)
            Me.Status = status : Value = pt
        End Sub
    End Class

    Public Class Editor
        Private ReadOnly doc As Document
        Private view As ViewTableRecord
        ''' <summary>Stand-in only: where typed lines come from; the host and tests may set it.
        ''' Nothing from it means the input has ended.</summary>
        Public Shared Property InputSource As Func(Of String) = AddressOf Console.ReadLine
        Friend Sub New(doc As Document)
            Me.doc = doc
        End Sub

        Public Sub WriteMessage(message As String, ParamArray parameter As Object())
            Console.Write(If(parameter.Length > 0, String.Format(message, parameter), message))
        End Sub

        ''' <summary>Model space entities that pass every filter value: entity type (DXF name),
        ''' layout name and layer name, each an AutoCAD wildcard pattern, case ignored.</summary>
        Public Function SelectAll(filter As SelectionFilter) As PromptSelectionResult
            ' Only model space entities are scanned, unlike AutoCAD's SelectAll, which also takes
            ' entities of paper space layouts.
            Dim ms As BlockTableRecord = doc.Database.ModelSpaceId.Target
            Return New PromptSelectionResult(ms.Where(Function(id) Matches(id.Target, filter)))
        End Function

        ''' <summary>Entities picked one point per line until an empty line, filtered.</summary>
        Public Function GetSelection(options As PromptSelectionOptions, filter As SelectionFilter) As PromptSelectionResult
            Dim picked As New List(Of ObjectId)
            Do
                Dim r = GetEntity(options.MessageForAdding & ": ")
                If r.Status <> PromptStatus.OK Then Exit Do
                If Matches(r.ObjectId.Target, filter) AndAlso Not picked.Contains(r.ObjectId) Then picked.Add(r.ObjectId)
            Loop
            Return New PromptSelectionResult(picked)
        End Function

        Private Function Matches(obj As DBObject, filter As SelectionFilter) As Boolean
            Dim e = TryCast(obj, Entity)
            If e Is Nothing Then Return False
            For Each v In filter.Values
                Dim text As String
                Select Case CType(v.TypeCode, DxfCode)
                    Case DxfCode.Start : text = e.DxfName
                    Case DxfCode.LayerName : text = e.Layer
                    Case DxfCode.LayoutName : text = If(e.OwnerId = doc.Database.ModelSpaceId, "Model", "Layout1")
                    ' Any other DXF code, including the -4 logical grouping operators, throws
                    ' here, while AutoCAD accepts such codes in a selection filter.
                    Case Else : Throw New NotSupportedException("filter code " & v.TypeCode)
                End Select
                If Not WcMatch(text, CStr(v.Value)) Then Return False
            Next
            Return True
        End Function

        ''' <summary>AutoCAD wildcards: * any run, ? any character, # a digit, @ a letter,
        ''' ` escapes, a comma separates alternatives.</summary>
        Friend Shared Function WcMatch(text As String, pattern As String) As Boolean
            Dim alternatives As New List(Of String), cur As New Text.StringBuilder
            For i = 0 To pattern.Length - 1
                Dim c = pattern(i)
                If c = "`"c AndAlso i < pattern.Length - 1 Then
                    i += 1 : cur.Append(Regex.Escape(pattern(i)))
                ElseIf c = ","c Then
                    alternatives.Add(cur.ToString) : cur.Clear()
                Else
                    ' Only *, ?, #, @, ` and comma act as wildcards here; ., ~ and [ ] match
                    ' literally, whereas AutoCAD treats . as any non-alphanumeric character, ~ as
                    ' negation and [...] as a character class.
                    cur.Append(If(c = "*"c, ".*", If(c = "?"c, ".", If(c = "#"c, "[0-9]", If(c = "@"c, "\p{L}", Regex.Escape(c))))))
                End If
            Next
            alternatives.Add(cur.ToString)
            Return Regex.IsMatch(text, "^(?:" & String.Join("|", alternatives) & ")$", RegexOptions.IgnoreCase)
        End Function

        Private Function ReadPoint(message As String, ByRef pt As Point3d) As PromptStatus
            Do
                WriteMessage(vbLf & message)
                Dim line = InputSource.Invoke()
                If String.IsNullOrWhiteSpace(line) Then Return PromptStatus.Cancel
                Dim parts = line.Split(","c).Select(Function(p) p.Trim).ToArray
                Dim x, y, z As Double
                If parts.Length >= 2 AndAlso parts.Length <= 3 AndAlso Double.TryParse(parts(0), NumberStyles.Float, CultureInfo.InvariantCulture, x) AndAlso
                        Double.TryParse(parts(1), NumberStyles.Float, CultureInfo.InvariantCulture, y) AndAlso
                        (parts.Length = 2 OrElse Double.TryParse(parts(2), NumberStyles.Float, CultureInfo.InvariantCulture, z)) Then
                    pt = New Point3d(x, y, z)
                    Return PromptStatus.OK
                End If
                WriteMessage(vbLf & "Punkt ungültig, x,y eingeben.")
            Loop
        End Function

        Public Function GetPoint(message As String) As PromptPointResult
            Dim pt As Point3d
            Dim status = ReadPoint(message, pt)
            Return New PromptPointResult(status, pt)
        End Function

        ''' <summary>The topmost model space entity at the typed point; a miss asks again.</summary>
        Public Function GetEntity(message As String) As PromptEntityResult
            Dim ms As BlockTableRecord = doc.Database.ModelSpaceId.Target
            Dim pt As Point3d
            Do
                If ReadPoint(message, pt) <> PromptStatus.OK Then Return New PromptEntityResult(PromptStatus.Cancel, ObjectId.Null, pt)
                Dim hit = ms.Reverse.FirstOrDefault(Function(id) HitSafe(id.Target, pt))
                If hit.IsValid Then Return New PromptEntityResult(PromptStatus.OK, hit, pt)
                WriteMessage(vbLf & "Kein Objekt gefunden.")
            Loop
        End Function
        Private Shared Function HitSafe(e As Entity, pt As Point3d) As Boolean
            Try
                Return e.HitTest(pt)
            Catch ex As InvalidOperationException
                Return False
            End Try
        End Function

        ''' <summary>Keeps the view and writes its centre and size, as the screen would show them.</summary>
        Public Sub SetCurrentView(value As ViewTableRecord)
            ' Only height, width, target and centre point are copied, and nothing on screen
            ' changes, unlike AutoCAD, which switches the document's view and keeps settings such
            ' as the view direction.
            view = New ViewTableRecord With {.Height = value.Height, .Width = value.Width, .Target = value.Target, .CenterPoint = value.CenterPoint}
            WriteMessage(String.Format(CultureInfo.InvariantCulture, "{0}Ansicht: Mitte {1}, Breite {2:0.###}, Höhe {3:0.###}", vbLf, view.Target + (New Point3d(view.CenterPoint.X, view.CenterPoint.Y, 0) - Point3d.Origin), view.Width, view.Height))
        End Sub

        Public Sub Regen()
            ' Only writes a message, where AutoCAD regenerates the drawing's display.
            WriteMessage(vbLf & "Regenerieren des Modells.")
        End Sub
    End Class
End Namespace
