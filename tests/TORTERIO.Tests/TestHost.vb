Imports System.IO
Imports System.Reflection
Imports AcApp = Autodesk.AutoCAD.ApplicationServices.Application

''' <summary>
''' Test helpers: a drawing opened in the AutoCAD stand-in, the command line fed with typed lines,
''' the console read back, and the message boxes that a job shows closed and collected.
''' </summary>
Public Module TestHost
    Public ReadOnly Property RepoDir As String
        Get
            Dim d = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
            Do Until Directory.Exists(Path.Combine(d.FullName, "example"))
                d = d.Parent
            Loop
            Return d.FullName
        End Get
    End Property

    Public ReadOnly Property Example(name As String) As String
        Get
            Return Path.Combine(RepoDir, "example", name)
        End Get
    End Property

    ''' <summary>The settings that fit the example drawing, as a user types them into the grid.</summary>
    Public Sub Configure()
        With TORTERIO.myClasses.AppSettings.getSharedInstance
            .CartLayername = "WAGEN" : .CartLine_Layername = "WAGENLINIE" : .CartBlockname = "Wagen"
            .Cart_ID = "ID" : .Cart_Area = "FLAECHE" : .Core = "KERN"
            .CarpLayerName = "TEPPICH" : .CarpBlockname = "Tepp*" : .CarpType_AttrName = "TYP"
            .CarpPos_AttrName = "POS" : .CarpLength_AttrName = "LAENGE"
            .WarnSymLayerDouble = "WARN_DOPPELT" : .WarnSymLayerMissing = "WARN_FEHLT"
        End With
    End Sub

    ''' <summary>Opens the drawing (the example when none is named) as the active document.</summary>
    Public Function OpenDrawing(Optional file As String = Nothing) As Autodesk.AutoCAD.ApplicationServices.Document
        Return AcApp.DocumentManager.Open(If(file, Example("Beispiel.dwg")))
    End Function

    ''' <summary>The lines the user types at the next prompts; past them, an empty line.</summary>
    Public Sub Typed(ParamArray lines As String())
        Dim q As New Queue(Of String)(lines)
        Editor.InputSource = Function() If(q.Count > 0, q.Dequeue, "")
    End Sub

    ''' <summary>Runs the action, closing each message box it shows; returns their texts and what
    ''' was written to the command line.</summary>
    Public Function Run(action As Action) As (Messages As List(Of String), Console As String)
        Dim messages As New List(Of String)
        Dim out As New StringWriter, old = System.Console.Out
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f In System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToList
                                   If f.GetType.Name = "MessageBoxForm" Then
                                       messages.Add(f.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f))
                                       f.Close()
                                   End If
                               Next
                           End Sub
        System.Console.SetOut(out)
        t.Start()
        Try
            action()
        Finally
            t.Stop()
            System.Console.SetOut(old)
        End Try
        Return (messages, out.ToString)
    End Function

    ''' <summary>Starts the form as the RalsaRen command does behind its trial check.</summary>
    Public Function StartForm() As F_CarpetToCart
        Dim converter As New CarpetToCart
        converter.Main()
        Return System.Windows.Forms.Application.OpenForms.OfType(Of F_CarpetToCart).Single
    End Function

    ''' <summary>The form started on the drawing (the example when none is named) with the example
    ''' settings; the messages on the way are closed.</summary>
    Public Function StartedForm(Optional drawing As String = Nothing) As F_CarpetToCart
        Configure()
        OpenDrawing(drawing)
        Dim form As F_CarpetToCart = Nothing
        Run(Sub() form = StartForm())
        Return form
    End Function

    ''' <summary>The started form with the example sheet, reloaded.</summary>
    Public Function LoadedForm(Optional drawing As String = Nothing) As F_CarpetToCart
        Dim form = StartedForm(drawing)
        form.TXT_SheetPath.Text = Example("Dicken.csv")
        Run(Sub() form.B_Refresh.PerformClick())
        Return form
    End Function

    ''' <summary>The carpet list, each marked " rot" (on no cart) or " orange" (on several).</summary>
    Public Function Listed(form As F_CarpetToCart) As String()
        Return form.LSTV_Carpets.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & If(i.BackColor = Drawing.Color.FromArgb(255, 128, 128), " rot", If(i.BackColor = Drawing.Color.Orange, " orange", ""))).ToArray
    End Function

    Public Function Rows(form As F_CarpetToCart) As List(Of String)
        Return form.DGV_Result.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) Convert.ToString(c.Value, Globalization.CultureInfo.InvariantCulture)))).ToList
    End Function
End Module

Public Module DrawingHelpers
    ''' <summary>The model space entities of that type in the active drawing.</summary>
    Public Function ModelSpace(Of T As Entity)() As List(Of T)
        Dim db = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
        Using tr = db.TransactionManager.StartTransaction
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            Return ms.Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of T).ToList
        End Using
    End Function

    ''' <summary>Raises a control's event as the user's click does, through its On... method.</summary>
    Public Sub Raise(control As Control, method As String, args As EventArgs)
        GetType(Control).GetMethod(method, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(control, {args})
    End Sub
End Module
