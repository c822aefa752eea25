' Part of the AutoCAD stand-in (acad.exe), COM automation API: AcadDocument with its layers, text styles,
' line types, selection sets and user-input utility, all working on the document's managed Database.
Namespace AutoCAD

    Public Class AcadDocument
        Friend ReadOnly Doc As Autodesk.AutoCAD.ApplicationServices.Document
        Friend ReadOnly Sets As New List(Of AcadSelectionSet)
        Private ReadOnly Variables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Property Application As AcadApplication

        Friend Sub New(app As AcadApplication, doc As Autodesk.AutoCAD.ApplicationServices.Document)
            Application = app
            Me.Doc = doc
        End Sub

        Friend ReadOnly Property Db As Autodesk.AutoCAD.DatabaseServices.Database
            Get
                Return Doc.Database
            End Get
        End Property

        Public ReadOnly Property ModelSpace As AcadModelSpace
            Get
                Return New AcadModelSpace(Me)
            End Get
        End Property

        Public ReadOnly Property Layers As AcadLayers
            Get
                Return New AcadLayers(Me)
            End Get
        End Property

        Public ReadOnly Property TextStyles As AcadTextStyles
            Get
                Return New AcadTextStyles(Me)
            End Get
        End Property

        Public ReadOnly Property Linetypes As AcadLineTypes
            Get
                Return New AcadLineTypes(Me)
            End Get
        End Property

        Public ReadOnly Property SelectionSets As AcadSelectionSets
            Get
                Return New AcadSelectionSets(Me)
            End Get
        End Property

        Public ReadOnly Property Utility As AcadUtility
            Get
                Return New AcadUtility(Me)
            End Get
        End Property

        Public Property ActiveLayer As AcadLayer
            Get
                Return New AcadLayer(Me, Db.Clayer)
            End Get
            Set(value As AcadLayer)
                Db.Clayer = value.Id
            End Set
        End Property

        Public Property ActiveTextStyle As AcadTextStyle
            Get
                Return New AcadTextStyle(Me, Db.Textstyle)
            End Get
            Set(value As AcadTextStyle)
                Db.Textstyle = value.Id
            End Set
        End Property

        Public Property ActiveLinetype As AcadLineType
            Get
                Return New AcadLineType(Me, Db.Celtype)
            End Get
            Set(value As AcadLineType)
                Db.Celtype = value.Id
            End Set
        End Property

        Public Sub SaveAs(fullFileName As String)
            Db.SaveAs(fullFileName, Autodesk.AutoCAD.DatabaseServices.DwgVersion.Current)
            Doc.Rename(fullFileName)
        End Sub

        Public Sub Save()
            SaveAs(Doc.Name)
        End Sub

        ' Close(True[, name]) saves first; without True the changes are dropped.
        Public Sub Close(Optional saveChanges As Object = Nothing, Optional fileName As Object = Nothing)
            If TypeOf saveChanges Is Boolean AndAlso CBool(saveChanges) Then
                SaveAs(If(TypeOf fileName Is String, CStr(fileName), Doc.Name))
            End If
            Application.Forget(Doc)
            Autodesk.AutoCAD.ApplicationServices.DocumentExtension.CloseAndDiscard(Doc)
        End Sub

        ' The command line runs the string after the current command, as SendStringToExecute does.
        Public Sub SendCommand(command As String)
            Doc.SendStringToExecute(command, True, False, True)
        End Sub

        ''' <summary>
        ''' The value is only kept in Variables and changes nothing in the drawing, unlike AutoCAD,
        ''' where setting a system variable takes effect and an unknown name fails.
        ''' </summary>
        Public Sub SetVariable(name As String, value As Object)
            Variables(name) = value
        End Sub

        ' The entity whose handle (hex) is given; an unknown handle fails, as in AutoCAD.
        Public Function HandleToObject(handle As String) As Object
            Return Com.Wrap(Me, Db.Objects(Convert.ToInt64(handle, 16)).ObjectId)
        End Function

        ' Erases the layers, text styles and block definitions that nothing refers to.
        Public Sub PurgeAll()
            Com.Purge(Me)
        End Sub
    End Class

    Public Class AcadUtility
        Private ReadOnly Owner As AcadDocument

        Friend Sub New(owner As AcadDocument)
            Me.Owner = owner
        End Sub

        Private ReadOnly Property Ed As Autodesk.AutoCAD.EditorInput.Editor
            Get
                Return Owner.Doc.Editor
            End Get
        End Property

        ' A cancelled prompt fails the COM call, as in AutoCAD (the add-in tests for this number).
        Private Shared Function Cancelled(method As String) As System.Exception
            Return New System.Runtime.InteropServices.COMException("Method '" & method & "' of object 'IAcadUtility' failed", -2147352567)
        End Function

        ''' <summary>
        ''' The base point is ignored here, unlike AutoCAD, which drags a rubber-band line from it
        ''' while the user picks.
        ''' </summary>
        Public Function GetPoint(Optional point As Object = Nothing, Optional prompt As Object = Nothing) As Object
            Dim r = Ed.GetPoint(New Autodesk.AutoCAD.EditorInput.PromptPointOptions(If(prompt, "")))
            If r.Status <> Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then Throw Cancelled("GetPoint")
            Return Com.ToArray(r.Value)
        End Function

        ''' <summary>
        ''' The base point is ignored here, unlike AutoCAD, which drags a rectangle from it while
        ''' the user picks the opposite corner.
        ''' </summary>
        Public Function GetCorner(point As Object, Optional prompt As Object = Nothing) As Object
            Dim r = Ed.GetPoint(New Autodesk.AutoCAD.EditorInput.PromptPointOptions(If(prompt, "")))
            If r.Status <> Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then Throw Cancelled("GetCorner")
            Return Com.ToArray(r.Value)
        End Function

        ' Asks again until a whole number is typed, as AutoCAD does.
        Public Function GetInteger(Optional prompt As Object = Nothing) As Integer
            Do
                Dim r = Ed.GetString(New Autodesk.AutoCAD.EditorInput.PromptStringOptions(If(prompt, "")))
                If r.Status <> Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then Throw Cancelled("GetInteger")
                Dim n As Integer
                If Integer.TryParse(r.StringResult.Trim(), n) Then Return n
                Ed.WriteMessage(vbLf & "Requires an integer value." & vbLf)
            Loop
        End Function

        Public Sub GetEntity(ByRef [Object] As Object, ByRef PickedPoint As Object, Optional prompt As Object = Nothing)
            Dim r = Ed.GetEntity(If(prompt, ""))
            If r.Status <> Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then Throw Cancelled("GetEntity")
            Dim e = Com.Wrap(Owner, r.ObjectId)
            [Object] = e
            ' PickedPoint here comes from the entity itself, not from where the user picked,
            ' unlike AutoCAD, which returns the pick point.
            PickedPoint = e.Change(Function(ent) Com.ToArray(Com.Points(ent)(0)))
        End Sub

        Public Sub Prompt(message As String)
            Ed.WriteMessage(message)
        End Sub
    End Class

    Public Class AcadSelectionSets
        Private ReadOnly Owner As AcadDocument

        Friend Sub New(owner As AcadDocument)
            Me.Owner = owner
        End Sub

        Public Function Add(name As String) As AcadSelectionSet
            If Owner.Sets.Exists(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase)) Then
                Throw New System.Runtime.InteropServices.COMException("Duplicate record name", -2145386405)
            End If
            Dim ss As New AcadSelectionSet(Owner, name)
            Owner.Sets.Add(ss)
            Return ss
        End Function

        Default Public ReadOnly Property Item(index As Integer) As AcadSelectionSet
            Get
                Return Owner.Sets(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Owner.Sets.Count
            End Get
        End Property
    End Class

    Public Class AcadSelectionSet
        Private ReadOnly Owner As AcadDocument
        Private ReadOnly Items As New List(Of AcadEntity)
        Public ReadOnly Property Name As String

        Friend Sub New(owner As AcadDocument, name As String)
            Me.Owner = owner
            Me.Name = name
        End Sub

        ' Window: entities lying wholly inside the rectangle; All: every entity. The filter pairs
        ' (DXF code 0 = entity type, 8 = layer) take AutoCAD wildcards.
        Public Sub [Select](mode As AcSelect, Optional point1 As Object = Nothing, Optional point2 As Object = Nothing,
                            Optional filterType As Object = Nothing, Optional filterData As Object = Nothing)
            For Each e In Owner.ModelSpace.Entities()
                ' Any mode other than Window, crossing included, takes every model-space entity
                ' that passes the filter, unlike AutoCAD, where each mode selects by its own rule.
                Dim hit = e.Change(Function(ent) (mode <> AcSelect.acSelectionSetWindow OrElse Com.Inside(ent, point1, point2)) AndAlso Com.Passes(ent, filterType, filterData))
                If hit AndAlso Not Items.Exists(Function(x) x.Id = e.Id) Then Items.Add(e)
            Next
        End Sub

        Public Sub Clear()
            Items.Clear()
        End Sub

        Public Sub Delete()
            Owner.Sets.Remove(Me)
        End Sub

        ' Highlighting shows nothing in the stand-in.
        Public Sub Highlight(flag As Boolean)
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As AcadEntity
            Get
                Return Items(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property
    End Class

    ' A symbol table record seen through COM: layer, text style or line type.
    Public MustInherit Class AcadTableRecord
        Inherits AcadObject

        Friend Sub New(owner As AcadDocument, id As Autodesk.AutoCAD.DatabaseServices.ObjectId)
            MyBase.New(owner, id)
        End Sub

        Public Property Name As String
            Get
                Return Change(Function(r) r.Name)
            End Get
            Set(value As String)
                Change(Sub(r) r.Name = value)
            End Set
        End Property
    End Class

    Public Class AcadLayer
        Inherits AcadTableRecord

        Friend Sub New(owner As AcadDocument, id As Autodesk.AutoCAD.DatabaseServices.ObjectId)
            MyBase.New(owner, id)
        End Sub

        Public Property Color As ACAD_COLOR
            Get
                Return Change(Function(r) CType(r.Color.ColorIndex, ACAD_COLOR))
            End Get
            Set(value As ACAD_COLOR)
                Change(Sub(r) r.Color = Com.AciColor(value))
            End Set
        End Property

        Public Property Lineweight As ACAD_LWEIGHT
            Get
                Return Change(Function(r) CType(CInt(r.LineWeight), ACAD_LWEIGHT))
            End Get
            Set(value As ACAD_LWEIGHT)
                Change(Sub(r) r.LineWeight = CType(CInt(value), Autodesk.AutoCAD.DatabaseServices.LineWeight))
            End Set
        End Property
    End Class

    Public Class AcadTextStyle
        Inherits AcadTableRecord

        Friend Sub New(owner As AcadDocument, id As Autodesk.AutoCAD.DatabaseServices.ObjectId)
            MyBase.New(owner, id)
        End Sub

        ' The style's font becomes the named TrueType typeface.
        Public Sub SetFont(typeface As String, bold As Boolean, italic As Boolean, charset As Integer, pitchAndFamily As Integer)
            ' Bold, italic, charset and pitchAndFamily are ignored here, unlike AutoCAD, which
            ' applies them to the style.
            Change(Sub(r) r.FileName = typeface)
        End Sub
    End Class

    Public Class AcadLineType
        Inherits AcadTableRecord

        Friend Sub New(owner As AcadDocument, id As Autodesk.AutoCAD.DatabaseServices.ObjectId)
            MyBase.New(owner, id)
        End Sub
    End Class

    ' A symbol table seen through COM: Item by name (case-insensitive) or by position, and Add.
    Public MustInherit Class AcadTable(Of T As AcadTableRecord)
        Friend ReadOnly Owner As AcadDocument
        Private ReadOnly TableId As Autodesk.AutoCAD.DatabaseServices.ObjectId
        Private ReadOnly NewRecord As Func(Of Autodesk.AutoCAD.DatabaseServices.SymbolTableRecord)
        Private ReadOnly View As Func(Of AcadDocument, Autodesk.AutoCAD.DatabaseServices.ObjectId, T)

        Friend Sub New(owner As AcadDocument, tableId As Autodesk.AutoCAD.DatabaseServices.ObjectId, newRecord As Func(Of Autodesk.AutoCAD.DatabaseServices.SymbolTableRecord), view As Func(Of AcadDocument, Autodesk.AutoCAD.DatabaseServices.ObjectId, T))
            Me.Owner = owner
            Me.TableId = tableId
            Me.NewRecord = newRecord
            Me.View = view
        End Sub

        Private Function Records() As List(Of T)
            Dim list As New List(Of T)
            Using tr = Owner.Db.TransactionManager.StartTransaction()
                For Each id As Autodesk.AutoCAD.DatabaseServices.ObjectId In CType(tr.GetObject(TableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.SymbolTable)
                    list.Add(View(Owner, id))
                Next
                tr.Commit()
            End Using
            Return list
        End Function

        Private Function Find(name As String) As T
            Return Records().FirstOrDefault(Function(v) String.Equals(v.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Default Public ReadOnly Property Item(index As Object) As T
            Get
                If Not TypeOf index Is String Then Return Records()(CInt(index))
                Dim v = Find(CStr(index))
                If v Is Nothing Then Throw New System.Runtime.InteropServices.COMException("Key not found", -2145386476)
                Return v
            End Get
        End Property

        ' Adding a name that exists gives the existing record.
        Public Function Add(name As String) As T
            Dim v = Find(name)
            If v IsNot Nothing Then Return v
            Using tr = Owner.Db.TransactionManager.StartTransaction()
                Dim table As Object = tr.GetObject(TableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                Dim rec = NewRecord()
                rec.Name = name
                Dim id As Autodesk.AutoCAD.DatabaseServices.ObjectId = table.Add(rec)
                tr.AddNewlyCreatedDBObject(rec, True)
                tr.Commit()
                Return View(Owner, id)
            End Using
        End Function
    End Class

    Public Class AcadLayers
        Inherits AcadTable(Of AcadLayer)

        Friend Sub New(owner As AcadDocument)
            MyBase.New(owner, owner.Db.LayerTableId, Function() New Autodesk.AutoCAD.DatabaseServices.LayerTableRecord(), Function(o, id) New AcadLayer(o, id))
        End Sub
    End Class

    Public Class AcadTextStyles
        Inherits AcadTable(Of AcadTextStyle)

        Friend Sub New(owner As AcadDocument)
            MyBase.New(owner, owner.Db.TextStyleTableId, Function() New Autodesk.AutoCAD.DatabaseServices.TextStyleTableRecord(), Function(o, id) New AcadTextStyle(o, id))
        End Sub
    End Class

    Public Class AcadLineTypes
        Inherits AcadTable(Of AcadLineType)

        Friend Sub New(owner As AcadDocument)
            MyBase.New(owner, owner.Db.LinetypeTableId, Function() New Autodesk.AutoCAD.DatabaseServices.LinetypeTableRecord(), Function(o, id) New AcadLineType(o, id))
        End Sub
    End Class

End Namespace
