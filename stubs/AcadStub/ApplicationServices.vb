' Stand-in for AutoCAD's Autodesk.AutoCAD.ApplicationServices, Colors, Runtime and Internal
' namespaces (AutoCAD cannot run here): the application with its documents, colours, command
' registration and class names, with only the members that TORTERIO and the host call.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Namespace Autodesk.AutoCAD.ApplicationServices

    Public Class Application
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection
        ''' <summary>Shows the form without waiting; the host keeps the message loop going.</summary>
        Public Shared Sub ShowModelessDialog(formToShow As System.Windows.Forms.Form)
            formToShow.Show()
        End Sub
    End Class

    Public Class DocumentCollection
        Public Property MdiActiveDocument As Document
        ''' <summary>Opens a drawing in the stand-in's text format and makes it the active one.</summary>
        Public Function Open(fileName As String, Optional forReadOnly As Boolean = False) As Document
            Dim db As New Database(False, False)
            db.ReadDwgFile(fileName, IO.FileShare.Read, True, "")
            MdiActiveDocument = New Document(fileName, db)
            Return MdiActiveDocument
        End Function
        ''' <summary>A new empty drawing, made the active one.</summary>
        Public Function Add(templateFileName As String) As Document
            MdiActiveDocument = New Document("Drawing1.dwg", New Database(True, False))
            Return MdiActiveDocument
        End Function
    End Class

    Public Class Document
        Public ReadOnly Property Name As String
        Public ReadOnly Property Database As Database
        Public ReadOnly Property Editor As Editor
        ''' <summary>Stand-in only: what SendStringToExecute queued; the host runs it when idle.</summary>
        Public ReadOnly Property PendingInput As New Queue(Of String)
        Friend Sub New(name As String, db As Database)
            Me.Name = name
            Database = db
            Editor = New Editor(Me)
        End Sub
        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return Database.TransactionManager
            End Get
        End Property
        Public Function LockDocument() As DocumentLock
            Return New DocumentLock
        End Function
        ''' <summary>Queues text for the command line, as if typed once the current command ends.</summary>
        Public Sub SendStringToExecute(command As String, activate As Boolean, wrapUpInactiveDoc As Boolean, echoCommand As Boolean)
            PendingInput.Enqueue(command)
        End Sub
    End Class

    Public Class DocumentLock
        Implements IDisposable
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Namespace Core
        Public Class Application
            Public Shared ReadOnly Property DocumentManager As DocumentCollection
                Get
                    Return ApplicationServices.Application.DocumentManager
                End Get
            End Property
        End Class
    End Namespace
End Namespace

Namespace Autodesk.AutoCAD.Colors
    Public Enum ColorMethod
        ByLayer = 192
        ByBlock = 193
        ByAci = 195
    End Enum

    Public Class Color
        Public ReadOnly Property ColorMethod As ColorMethod
        Public ReadOnly Property ColorIndex As Short
        Private Sub New(method As ColorMethod, index As Short)
            ColorMethod = method : ColorIndex = index
        End Sub
        Public Shared Function FromColorIndex(colorMethod As ColorMethod, colorIndex As Short) As Color
            Return New Color(colorMethod, colorIndex)
        End Function
    End Class
End Namespace

Namespace Autodesk.AutoCAD.Runtime
    <AttributeUsage(AttributeTargets.Method)>
    Public Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String
        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class

    Public Class RXClass
        Public ReadOnly Property Name As String
        Public ReadOnly Property DxfName As String
        Friend Sub New(name As String, dxfName As String)
            Me.Name = name : Me.DxfName = dxfName
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.Internal
    Public Class Utils
        ''' <summary>Gives the drawing window the focus: here the console always has it.</summary>
        Public Shared Sub SetFocusToDwgView()
        End Sub
    End Class
End Namespace
