' Part of the AutoCAD stand-in (acad.exe): stands in for Autodesk.AutoCAD.DatabaseServices, the drawing
' database: object ids and handles, transactions that undo on abort, the database with its symbol tables,
' and the copying of drawings and blocks between databases (Insert, Wblock, WblockCloneObjects).

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
        ForNotify = 2
    End Enum

    Public Enum DwgVersion
        AC1800 = 23
        AC1027 = 31
        Current = 31
    End Enum

    Public Enum DuplicateRecordCloning
        Ignore = 1
        Replace = 2
    End Enum

    Public Structure Handle
        Public ReadOnly Property Value As Long
        Public Sub New(value As Long)
            Me.Value = value
        End Sub
        Public Overrides Function ToString() As String
            Return Value.ToString("X")
        End Function
    End Structure

    Public Structure ObjectId
        Friend ReadOnly Obj As DBObject
        Friend Sub New(o As DBObject)
            Obj = o
        End Sub
        Public Shared ReadOnly Property Null As ObjectId
            Get
                Return New ObjectId()
            End Get
        End Property
        Public ReadOnly Property IsNull As Boolean
            Get
                Return Obj Is Nothing
            End Get
        End Property
        Public ReadOnly Property IsValid As Boolean
            Get
                Return Obj IsNot Nothing AndAlso Obj.Db IsNot Nothing
            End Get
        End Property
        Public ReadOnly Property Handle As Handle
            Get
                Return If(Obj Is Nothing, New Handle(0), Obj.Handle)
            End Get
        End Property
        Public ReadOnly Property Database As Database
            Get
                Return Obj?.Db
            End Get
        End Property
        Public Shared Operator =(a As ObjectId, b As ObjectId) As Boolean
            Return a.Obj Is b.Obj
        End Operator
        Public Shared Operator <>(a As ObjectId, b As ObjectId) As Boolean
            Return a.Obj IsNot b.Obj
        End Operator
        Public Overrides Function Equals(o As Object) As Boolean
            Return TypeOf o Is ObjectId AndAlso CType(o, ObjectId).Obj Is Obj
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return If(Obj Is Nothing, 0, Obj.GetHashCode())
        End Function
        Public Overrides Function ToString() As String
            Return "(" & Handle.ToString() & ")"
        End Function
    End Structure

    Public Class ObjectIdCollection
        Inherits List(Of ObjectId)
        Public Sub New()
        End Sub
        Public Sub New(ids As ObjectId())
            MyBase.New(ids)
        End Sub
    End Class

    Public Class DBObjectCollection
        Inherits List(Of DBObject)
    End Class

    Public Class IdMapping
    End Class

    Public MustInherit Class HostApplicationServices
        Private Shared wdb As Database
        Public Shared Property WorkingDatabase As Database
            Get
                If wdb Is Nothing Then wdb = New Database()
                Return wdb
            End Get
            Set(value As Database)
                wdb = value
            End Set
        End Property
    End Class

    Partial Public MustInherit Class DBObject
        Implements IDisposable
        Friend Db As Database
        Friend HandleValue As Long
        Friend Owner As DBObject
        Friend Erased As Boolean
        Friend ExtDict As DBDictionary

        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return If(Db Is Nothing, ObjectId.Null, New ObjectId(Me))
            End Get
        End Property
        Public ReadOnly Property Handle As Handle
            Get
                Return New Handle(HandleValue)
            End Get
        End Property
        Public ReadOnly Property Database As Database
            Get
                Return Db
            End Get
        End Property
        Public ReadOnly Property OwnerId As ObjectId
            Get
                Return If(Owner Is Nothing, ObjectId.Null, Owner.ObjectId)
            End Get
        End Property
        Public ReadOnly Property IsErased As Boolean
            Get
                Return Erased
            End Get
        End Property
        Public ReadOnly Property ExtensionDictionary As ObjectId
            Get
                Return If(ExtDict Is Nothing, ObjectId.Null, ExtDict.ObjectId)
            End Get
        End Property
        Public Sub CreateExtensionDictionary()
            If ExtDict IsNot Nothing Then Return
            Touch()
            ExtDict = New DBDictionary()
            If Db IsNot Nothing Then Db.Register(ExtDict, Me)
        End Sub
        Public Sub [Erase]()
            [Erase](True)
        End Sub
        Public Sub [Erase](erasing As Boolean)
            Touch()
            Erased = erasing
        End Sub
        Public Sub UpgradeOpen()
            Touch()
        End Sub
        ''' <summary>
        ''' Does nothing in this stub. In AutoCAD, Dispose closes an object opened outside a
        ''' transaction and deletes one that belongs to no database.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
        Public Overridable Function Clone() As Object
            Dim c = CopyState()
            c.Db = Nothing : c.HandleValue = 0 : c.Owner = Nothing : c.ExtDict = Nothing : c.Erased = False
            Return c
        End Function

        ' Records the object's state in the open transaction before it changes, so Abort can restore it.
        Friend Sub Touch()
            If Db IsNot Nothing Then Db.TransactionManager.TopTransaction?.Snap(Me)
        End Sub
        Friend Overridable Function CopyState() As DBObject
            Return CType(MemberwiseClone(), DBObject)
        End Function
        Friend Sub RestoreFrom(s As DBObject)
            Dim t = Me.GetType()
            Do While t IsNot GetType(Object)
                For Each f In t.GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly)
                    f.SetValue(Me, f.GetValue(s))
                Next
                t = t.BaseType
            Loop
        End Sub
        Friend Overridable Sub RemoveChild(o As DBObject)
            If ExtDict Is o Then ExtDict = Nothing
        End Sub
        ' Called when the object becomes part of a database.
        Friend Overridable Sub OnAdded()
            If ExtDict IsNot Nothing AndAlso ExtDict.Db Is Nothing Then Db.Register(ExtDict, Me)
        End Sub
    End Class

    Partial Public Class Transaction
        Implements IDisposable
        Friend Tm As TransactionManager
        Private ReadOnly snaps As New Dictionary(Of DBObject, DBObject)
        Private ReadOnly added As New HashSet(Of DBObject)
        Private ended As Boolean

        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            Return GetObject(id, mode, False)
        End Function
        Public Function GetObject(id As ObjectId, mode As OpenMode, openErased As Boolean) As DBObject
            If id.Obj Is Nothing OrElse id.Obj.Db Is Nothing Then Throw New AcEx("eNullObjectId")
            If id.Obj.Erased AndAlso Not openErased Then Throw New AcEx("eWasErased")
            ' Only ForWrite takes a snapshot. In this stub an object opened ForRead can still be
            ' changed through its property setters without error, unlike AutoCAD, which throws
            ' eNotOpenForWrite. Such changes are also not restored by Abort.
            If mode = OpenMode.ForWrite Then Snap(id.Obj)
            Return id.Obj
        End Function
        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
            If add AndAlso obj.Db IsNot Nothing Then Me.added.Add(obj)
        End Sub
        Public Sub Commit()
            Finish()
            Dim parent = Tm.TopTransaction
            If parent Is Nothing Then Return
            For Each kv In snaps
                If Not parent.snaps.ContainsKey(kv.Key) AndAlso Not parent.added.Contains(kv.Key) Then parent.snaps(kv.Key) = kv.Value
            Next
            parent.added.UnionWith(added)
        End Sub
        Public Sub Abort()
            Finish()
            For Each kv In snaps
                kv.Key.RestoreFrom(kv.Value)
            Next
            For Each o In added
                o.Owner?.RemoveChild(o)
                o.Db?.Objects.Remove(o.HandleValue)
                o.Db = Nothing
                o.Erased = True
            Next
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            If Not ended Then Abort()
        End Sub
        Private Sub Finish()
            If ended Then Throw New AcEx("eNotTopTransaction")
            ended = True
            Tm.Stack.Remove(Me)
        End Sub
        Friend Sub Snap(o As DBObject)
            If Not snaps.ContainsKey(o) AndAlso Not added.Contains(o) Then snaps(o) = o.CopyState()
        End Sub
        Friend Sub AddedObject(o As DBObject)
            added.Add(o)
        End Sub
    End Class

    Partial Public Class OpenCloseTransaction
        Inherits Transaction
    End Class

    Partial Public Class TransactionManager
        Friend ReadOnly Stack As New List(Of Transaction)
        Public Function StartTransaction() As Transaction
            Return Start(New Transaction())
        End Function
        Public Function StartOpenCloseTransaction() As OpenCloseTransaction
            Return CType(Start(New OpenCloseTransaction()), OpenCloseTransaction)
        End Function
        Private Function Start(t As Transaction) As Transaction
            t.Tm = Me
            Stack.Add(t)
            Return t
        End Function
        Public ReadOnly Property TopTransaction As Transaction
            Get
                Return If(Stack.Count = 0, Nothing, Stack(Stack.Count - 1))
            End Get
        End Property
        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            Return GetObject(id, mode, False)
        End Function
        Public Function GetObject(id As ObjectId, mode As OpenMode, openErased As Boolean) As DBObject
            If TopTransaction IsNot Nothing Then Return TopTransaction.GetObject(id, mode, openErased)
            ' With no open transaction, this stub still returns the object through a transaction
            ' that is never ended, unlike AutoCAD, which throws eNoActiveTransactions.
            Return New Transaction() With {.Tm = Me}.GetObject(id, mode, openErased)
        End Function
    End Class

    Partial Public Class Database
        Implements IDisposable
        Friend ReadOnly Objects As New Dictionary(Of Long, DBObject)
        Friend NextHandle As Long = 1
        Private tables As SymbolTable()
        Public ReadOnly Property TransactionManager As New TransactionManager()
        Public Property Clayer As ObjectId
        Public Property Textstyle As ObjectId
        Public Property Insbase As Point3d
        Public ReadOnly Property Filename As String = ""
        Public ReadOnly Property SecurityParameters As Object = Nothing

        Public Sub New()
            Me.New(True, False)
        End Sub
        Public Sub New(buildDefaultDrawing As Boolean, noDocument As Boolean)
            Reset()
            If buildDefaultDrawing Then AddDefaults()
        End Sub
        Friend Sub Reset()
            Objects.Clear()
            NextHandle = 1
            tables = {New BlockTable(), New LayerTable(), New TextStyleTable(), New LinetypeTable(), New RegAppTable()}
            For Each t In tables
                Register(t, Nothing)
            Next
            Clayer = ObjectId.Null
            Textstyle = ObjectId.Null
        End Sub
        ' Gives the database what every drawing has: layer 0, style Standard, the basic line types and both spaces.
        Friend Sub AddDefaults()
            If Not Layers.Has("0") Then Layers.Add(New LayerTableRecord() With {.Name = "0"})
            If Not Styles.Has("Standard") Then Styles.Add(New TextStyleTableRecord() With {.Name = "Standard", .FileName = "txt"})
            For Each n In {"ByBlock", "ByLayer", "Continuous"}
                If Not Linetypes.Has(n) Then Linetypes.Add(New LinetypeTableRecord() With {.Name = n})
            Next
            If Not RegApps.Has("ACAD") Then RegApps.Add(New RegAppTableRecord() With {.Name = "ACAD"})
            For Each n In {BlockTableRecord.ModelSpace, BlockTableRecord.PaperSpace}
                If Not Blocks.Has(n) Then Blocks.Add(New BlockTableRecord() With {.Name = n})
            Next
            If Not Clayer.IsValid Then Clayer = Layers("0")
            If Not Textstyle.IsValid Then Textstyle = Styles("Standard")
        End Sub

        Friend ReadOnly Property Blocks As BlockTable
            Get
                Return CType(tables(0), BlockTable)
            End Get
        End Property
        Friend ReadOnly Property Layers As LayerTable
            Get
                Return CType(tables(1), LayerTable)
            End Get
        End Property
        Friend ReadOnly Property Styles As TextStyleTable
            Get
                Return CType(tables(2), TextStyleTable)
            End Get
        End Property
        Friend ReadOnly Property Linetypes As LinetypeTable
            Get
                Return CType(tables(3), LinetypeTable)
            End Get
        End Property
        Friend ReadOnly Property RegApps As RegAppTable
            Get
                Return CType(tables(4), RegAppTable)
            End Get
        End Property
        Friend ReadOnly Property ModelSpaceRecord As BlockTableRecord
            Get
                Return CType(Blocks(BlockTableRecord.ModelSpace).Obj, BlockTableRecord)
            End Get
        End Property

        Public ReadOnly Property BlockTableId As ObjectId
            Get
                Return Blocks.ObjectId
            End Get
        End Property
        Public ReadOnly Property LayerTableId As ObjectId
            Get
                Return Layers.ObjectId
            End Get
        End Property
        Public ReadOnly Property TextStyleTableId As ObjectId
            Get
                Return Styles.ObjectId
            End Get
        End Property
        Public ReadOnly Property LinetypeTableId As ObjectId
            Get
                Return Linetypes.ObjectId
            End Get
        End Property
        Public ReadOnly Property CurrentSpaceId As ObjectId
            Get
                ' Always model space in this stub. In AutoCAD this gives the paper space block
                ' while a layout is current.
                Return Blocks(BlockTableRecord.ModelSpace)
            End Get
        End Property
        Public ReadOnly Property Ucsorg As Point3d
            Get
                ' A fixed origin in this stub. In AutoCAD it follows the UCSORG setting of the
                ' current coordinate system.
                Return Point3d.Origin
            End Get
        End Property

        ' Makes o part of this database under owner, with the given handle when it is free.
        Friend Function Register(o As DBObject, owner As DBObject, Optional handle As Long = 0) As ObjectId
            If handle <= 0 OrElse Objects.ContainsKey(handle) Then handle = NextHandle
            NextHandle = Math.Max(NextHandle, handle + 1)
            o.Db = Me : o.HandleValue = handle : o.Owner = owner : o.Erased = False
            Objects(handle) = o
            TransactionManager.TopTransaction?.AddedObject(o)
            o.OnAdded()
            Return o.ObjectId
        End Function

        Public Sub ReadDwgFile(fileName As String, mode As IO.FileShare, allowCPConversion As Boolean, password As String)
            ' The share mode, code page conversion flag and password are ignored in this stub.
            ' AutoCAD uses all three when it opens the file.
            If Not IO.File.Exists(fileName) Then Throw New AcEx("eFileNotFound")
            Dxf.Read(Me, fileName)
            _Filename = fileName
        End Sub
        ''' <summary>
        ''' Does nothing in this stub. In AutoCAD it loads every object from the file and, when
        ''' closeFile is true, releases the file.
        ''' </summary>
        Public Sub CloseInput(closeFile As Boolean)
        End Sub
        Public Sub SaveAs(fileName As String, version As DwgVersion)
            ' The version argument is ignored in this stub. AutoCAD writes the drawing in the
            ' requested format.
            Dxf.Write(Me, fileName)
            _Filename = fileName
        End Sub
        Public Sub SaveAs(fileName As String, bakAndRename As Boolean, version As DwgVersion, security As Object)
            ' bakAndRename and security are ignored in this stub.
            SaveAs(fileName, version)
        End Sub
        ''' <summary>
        ''' Does nothing in this stub, whereas AutoCAD's Dispose frees the database.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ' Defines (or redefines) block blockName as the model space of source, bringing along the layers and
        ' text styles this database lacks.
        Public Function Insert(blockName As String, source As Database, preserveSourceDatabase As Boolean) As ObjectId
            ' preserveSourceDatabase is ignored in this stub, and the source is only read, never
            ' changed.
            Dim btr As BlockTableRecord
            If Blocks.Has(blockName) Then
                btr = CType(Blocks(blockName).Obj, BlockTableRecord)
                btr.Touch()
                For Each e In btr.Items
                    e.Erase()
                Next
            Else
                btr = New BlockTableRecord() With {.Name = blockName}
                Blocks.Add(btr)
            End If
            btr.Origin = source.Insbase
            For Each r In source.Layers.Records.Concat(source.Styles.Records).Where(Function(x) Not x.Erased).ToArray()
                Dim t As SymbolTable = If(TypeOf r Is LayerTableRecord, Layers, Styles)
                If Not t.Has(r.Name) Then t.Add(CType(r.Clone(), SymbolTableRecord))
            Next
            For Each e In source.ModelSpaceRecord.Items.ToArray()
                If Not e.Erased Then CopyEntity(e, btr)
            Next
            Return btr.ObjectId
        End Function

        ' A new database holding copies of the given entities, with basePoint as its insertion base.
        Public Function Wblock(ids As ObjectIdCollection, basePoint As Point3d) As Database
            Dim target As New Database() With {.Insbase = basePoint}
            For Each id In ids
                If TypeOf id.Obj Is Entity Then target.CopyEntity(CType(id.Obj, Entity), target.ModelSpaceRecord)
            Next
            Return target
        End Function

        Public Sub WblockCloneObjects(ids As ObjectIdCollection, ownerId As ObjectId, mapping As IdMapping, cloning As DuplicateRecordCloning, deferTranslation As Boolean)
            ' The mapping is left empty and deferTranslation is ignored in this stub. In AutoCAD
            ' the mapping receives each source id paired with its clone's id.
            Dim target = ownerId.Database
            For Each id In ids
                If TypeOf id.Obj Is BlockTableRecord Then
                    target.ImportBlock(CType(id.Obj, BlockTableRecord), cloning = DuplicateRecordCloning.Replace)
                ElseIf TypeOf id.Obj Is Entity AndAlso TypeOf ownerId.Obj Is BlockTableRecord Then
                    target.CopyEntity(CType(id.Obj, Entity), CType(ownerId.Obj, BlockTableRecord))
                End If
            Next
        End Sub

        ' Copies e (of any database) into block record into of this database, bringing along its layer,
        ' text style and block definition when this database lacks them.
        Friend Function CopyEntity(e As Entity, into As BlockTableRecord) As Entity
            Dim c = CType(e.Clone(), Entity)
            If e.Db IsNot Nothing AndAlso e.Db IsNot Me Then
                If Not Layers.Has(e.Layer) AndAlso e.Db.Layers.Has(e.Layer) Then Layers.Add(CType(e.Db.Layers(e.Layer).Obj.Clone(), LayerTableRecord))
                If TypeOf e Is DBText Then
                    Dim t = CType(c, DBText), name = t.StyleName
                    If name <> "" AndAlso Not Styles.Has(name) Then Styles.Add(CType(t.TextStyleId.Obj.Clone(), TextStyleTableRecord))
                    t.TextStyleId = If(name = "", ObjectId.Null, Styles(name))
                End If
                If TypeOf e Is BlockReference Then
                    Dim b = CType(c, BlockReference), src = CType(b.BlockTableRecord.Obj, BlockTableRecord)
                    If src IsNot Nothing Then b.BlockTableRecord = If(Blocks.Has(src.Name), Blocks(src.Name), ImportBlock(src, False))
                End If
            End If
            into.AppendEntity(c)
            Return c
        End Function

        Friend Function ImportBlock(src As BlockTableRecord, replace As Boolean) As ObjectId
            Dim btr As BlockTableRecord
            If Blocks.Has(src.Name) Then
                btr = CType(Blocks(src.Name).Obj, BlockTableRecord)
                If Not replace OrElse btr Is src Then Return btr.ObjectId
                btr.Touch()
                For Each e In btr.Items
                    e.Erase()
                Next
                btr.Origin = src.Origin
            Else
                btr = CType(src.Clone(), BlockTableRecord)
                Blocks.Add(btr)
            End If
            For Each e In src.Items.ToArray()
                If Not e.Erased Then CopyEntity(e, btr)
            Next
            Return btr.ObjectId
        End Function
    End Class

End Namespace
