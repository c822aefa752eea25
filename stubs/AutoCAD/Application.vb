' Part of the AutoCAD stand-in (host program): stands in for Autodesk.AutoCAD.ApplicationServices, AutoCAD's
' application object, its open documents (one drawing database each) and document locks.
Namespace Autodesk.AutoCAD.ApplicationServices

    Partial Public NotInheritable Class Application
        Private Shared com As Object

        Public Shared ReadOnly Property DocumentManager As New DocumentCollection()

        ' The COM application object of this session (AutoCAD.AcadApplication).
        Public Shared ReadOnly Property AcadApplication As Object
            Get
                If com Is Nothing Then com = New Global.AutoCAD.AcadApplication()
                Return com
            End Get
        End Property

        Public Shared Function ShowModalDialog(form As System.Windows.Forms.Form) As System.Windows.Forms.DialogResult
            Return form.ShowDialog()
        End Function
    End Class

    Partial Public Class DocumentCollection
        Friend ReadOnly Docs As New List(Of Document)
        Private active As Document
        Private count As Integer

        Friend Sub New()
            MdiActiveDocument = NewDocument("", New DatabaseServices.Database())
        End Sub

        ' Setting it also makes its database the working database, as switching drawings does in AutoCAD.
        Public Property MdiActiveDocument As Document
            Get
                Return active
            End Get
            Set(value As Document)
                active = value
                If value IsNot Nothing Then DatabaseServices.HostApplicationServices.WorkingDatabase = value.Database
            End Set
        End Property

        Friend Function NewDocument(path As String, db As DatabaseServices.Database) As Document
            count += 1
            Dim doc As New Document(If(path = "", "Drawing" & count & ".dwg", path), db)
            Docs.Add(doc)
            Return doc
        End Function

        Friend Sub Remove(doc As Document)
            Docs.Remove(doc)
            If active Is doc Then MdiActiveDocument = Docs.LastOrDefault()
        End Sub
    End Class

    Public Module DocumentCollectionExtension
        ' Opens the drawing file and makes it the active document.
        <System.Runtime.CompilerServices.Extension>
        Public Function Open(dm As DocumentCollection, fileName As String, forReadOnly As Boolean) As Document
            Dim db As New DatabaseServices.Database(False, False)
            db.ReadDwgFile(fileName, IO.FileShare.ReadWrite, True, "")
            Dim doc = dm.NewDocument(fileName, db)
            dm.MdiActiveDocument = doc
            Return doc
        End Function

        ' A new drawing: the template's content when one is named, otherwise an empty drawing.
        <System.Runtime.CompilerServices.Extension>
        Public Function Add(dm As DocumentCollection, templateFileName As String) As Document
            Dim db As New DatabaseServices.Database()
            If templateFileName <> "" Then db.ReadDwgFile(templateFileName, IO.FileShare.Read, True, "")
            Dim doc = dm.NewDocument("", db)
            dm.MdiActiveDocument = doc
            Return doc
        End Function
    End Module

    Public Module DocumentExtension
        <System.Runtime.CompilerServices.Extension>
        Public Sub CloseAndDiscard(doc As Document)
            Application.DocumentManager.Remove(doc)
        End Sub
    End Module

    Partial Public Class Document
        Implements IDisposable
        Public ReadOnly Property Name As String
        Public ReadOnly Property Database As DatabaseServices.Database
        Public ReadOnly Property Editor As EditorInput.Editor
        ' The instances of the add-in's command classes in this document (AutoCAD makes one per document).
        Friend ReadOnly CommandObjects As New Dictionary(Of Type, Object)

        Friend Sub New(name As String, db As DatabaseServices.Database)
            Me.Name = name
            Database = db
            Editor = New EditorInput.Editor(Me)
        End Sub

        Friend Sub Rename(fileName As String)
            _Name = fileName
        End Sub

        Public Function LockDocument() As DocumentLock
            Return New DocumentLock()
        End Function

        ' The string runs on the host's command line after the current command ends.
        Public Sub SendStringToExecute(command As String, activate As Boolean, wrapUpInactiveDoc As Boolean, echoCommand As Boolean)
            Global.AcadStandIn.Host.Enqueue(command)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ' The stand-in runs one command at a time, so a lock has nothing to guard.
    Public Class DocumentLock
        Implements IDisposable
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices.Core
    Public NotInheritable Class Application
        Public Shared ReadOnly Property DocumentManager As DocumentCollection
            Get
                Return ApplicationServices.Application.DocumentManager
            End Get
        End Property
    End Class
End Namespace
