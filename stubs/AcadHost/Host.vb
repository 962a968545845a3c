' Stand-in for the AutoCAD program (AutoCAD cannot run here). It opens the drawing named on its
' command line (in the stand-in's text format; an empty one when none), loads the plug-in and runs
' the commands typed at its prompt by their CommandMethod names, keeping the WinForms message loop
' going while a form is open. Text a plug-in sends with SendStringToExecute runs next; REGEN is
' known as a built-in command; QUIT or the end of the input ends the host.
'   mono AcadHost.exe TORTERIO.dll [drawing]
Imports System.Collections.Concurrent
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime

Module Host
    <STAThread>
    Function Main(args As String()) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: AcadHost.exe plugin.dll [drawing]")
            Return 2
        End If
        Dim doc = If(args.Length > 1, Application.DocumentManager.Open(args(1)), Application.DocumentManager.Add(""))
        Dim commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        For Each t In Assembly.LoadFrom(args(0)).GetTypes
            For Each m In t.GetMethods
                Dim cm = m.GetCustomAttribute(Of CommandMethodAttribute)
                If cm IsNot Nothing Then commands(cm.GlobalName) = m
            Next
        Next

        ' Lines are read on a thread of their own, so that the forms stay alive while the prompt waits.
        Dim lines As New BlockingCollection(Of String)
        Dim reader As New Threading.Thread(
            Sub()
                Do
                    Dim l = Console.ReadLine()
                    If l Is Nothing Then Exit Do
                    lines.Add(l)
                Loop
                lines.CompleteAdding()
            End Sub) With {.IsBackground = True}
        reader.Start()
        Editor.InputSource = Function()
                                 Dim l As String = Nothing
                                 Return If(lines.TryTake(l, Threading.Timeout.Infinite), l, Nothing)
                             End Function

        Console.WriteLine("{0} geöffnet, {1} Befehle geladen.", doc.Name, commands.Count)
        Console.Write("Befehl: ")
        Do
            Dim line As String = Nothing
            If doc.PendingInput.Count > 0 Then
                line = doc.PendingInput.Dequeue()
            ElseIf Not lines.TryTake(line, 20) Then
                If lines.IsCompleted Then Exit Do
                System.Windows.Forms.Application.DoEvents()
                Continue Do
            End If
            For Each name In line.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(c) c.Trim.TrimStart("_"c, "."c))
                If name.Equals("QUIT", StringComparison.OrdinalIgnoreCase) Then Return 0
                If name.Equals("REGEN", StringComparison.OrdinalIgnoreCase) Then
                    doc.Editor.Regen()
                ElseIf commands.ContainsKey(name) Then
                    Dim m = commands(name)
                    Try
                        m.Invoke(If(m.IsStatic, Nothing, Activator.CreateInstance(m.DeclaringType)), Nothing)
                    Catch ex As TargetInvocationException
                        Console.WriteLine(vbLf & "Ausnahme in Befehl {0}: {1}", name, ex.InnerException.Message)
                    End Try
                ElseIf name <> "" Then
                    Console.Write(vbLf & "Unbekannter Befehl ""{0}"".", name)
                End If
            Next
            Console.Write(vbLf & "Befehl: ")
        Loop
        Return 0
    End Function
End Module
