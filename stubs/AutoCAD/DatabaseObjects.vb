' Part of the AutoCAD stand-in (acad.exe): stands in for Autodesk.AutoCAD.DatabaseServices symbol tables,
' block records, dictionaries and data tables.

Namespace Autodesk.AutoCAD.DatabaseServices

    Partial Public MustInherit Class SymbolTable
        Inherits DBObject
        Implements IEnumerable(Of ObjectId)
        Friend ReadOnly Records As New List(Of SymbolTableRecord)

        Friend Function Find(name As String) As SymbolTableRecord
            Return Records.Find(Function(r) Not r.Erased AndAlso String.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function
        Public Function Has(name As String) As Boolean
            Return Find(name) IsNot Nothing
        End Function
        Default Public ReadOnly Property Item(name As String) As ObjectId
            Get
                Dim r = Find(name)
                If r Is Nothing Then Throw New AcEx("eKeyNotFound")
                Return r.ObjectId
            End Get
        End Property
        ''' <summary>
        ''' Unlike AutoCAD, which throws when the table already holds a record of that name, this
        ''' stub adds duplicates without a check; it also returns ObjectId.Null instead of
        ''' registering when the table is not in a database.
        ''' </summary>
        Public Function Add(record As SymbolTableRecord) As ObjectId
            Records.Add(record)
            record.Owner = Me
            Return If(Db Is Nothing, ObjectId.Null, Db.Register(record, Me))
        End Function
        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return Records.Where(Function(r) Not r.Erased).Select(Function(r) r.ObjectId).ToList().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
        Friend Overrides Sub RemoveChild(o As DBObject)
            MyBase.RemoveChild(o)
            Records.Remove(TryCast(o, SymbolTableRecord))
        End Sub
    End Class

    Partial Public MustInherit Class SymbolTableRecord
        Inherits DBObject
        Public Property Name As String = ""
    End Class

    Partial Public Class BlockTable
        Inherits SymbolTable
    End Class

    Partial Public Class LayerTable
        Inherits SymbolTable
    End Class

    Partial Public Class TextStyleTable
        Inherits SymbolTable
    End Class

    Partial Public Class LinetypeTable
        Inherits SymbolTable
    End Class

    Partial Public Class RegAppTable
        Inherits SymbolTable
    End Class

    Partial Public Class LayerTableRecord
        Inherits SymbolTableRecord
        Public Property Color As Colors.Color = Colors.Color.FromColorIndex(Colors.ColorMethod.ByAci, 7)
        Public Property IsOff As Boolean
        Public Property IsFrozen As Boolean
    End Class

    Partial Public Class TextStyleTableRecord
        Inherits SymbolTableRecord
        Public Property FileName As String = ""
    End Class

    Partial Public Class LinetypeTableRecord
        Inherits SymbolTableRecord
    End Class

    Partial Public Class RegAppTableRecord
        Inherits SymbolTableRecord
    End Class

    Partial Public Class BlockTableRecord
        Inherits SymbolTableRecord
        Implements IEnumerable(Of ObjectId)
        Public Const ModelSpace As String = "*Model_Space"
        Public Const PaperSpace As String = "*Paper_Space"
        Friend Items As New List(Of Entity)
        Public Property Origin As Geometry.Point3d

        ''' <summary>
        ''' The answer here comes from the name alone: model space and names starting with
        ''' *Paper_Space. AutoCAD decides this by whether a layout is attached to the record.
        ''' </summary>
        Public ReadOnly Property IsLayout As Boolean
            Get
                Return String.Equals(Name, ModelSpace, StringComparison.OrdinalIgnoreCase) OrElse Name.StartsWith("*Paper_Space", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property
        Public ReadOnly Property IsAnonymous As Boolean
            Get
                Return Name.StartsWith("*") AndAlso Not IsLayout
            End Get
        End Property
        Public Function AppendEntity(entity As Entity) As ObjectId
            Items.Add(entity)
            entity.Owner = Me
            Return If(Db Is Nothing, ObjectId.Null, Db.Register(entity, Me))
        End Function
        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return Items.Where(Function(e) Not e.Erased).Select(Function(e) e.ObjectId).ToList().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
        Friend Overrides Sub RemoveChild(o As DBObject)
            MyBase.RemoveChild(o)
            Items.Remove(TryCast(o, Entity))
        End Sub
        Friend Overrides Sub OnAdded()
            MyBase.OnAdded()
            For Each e In Items
                If e.Db Is Nothing Then Db.Register(e, Me)
            Next
        End Sub
        Public Overrides Function Clone() As Object
            Dim c = CType(MyBase.Clone(), BlockTableRecord)
            c.Items = New List(Of Entity)
            Return c
        End Function
    End Class

    Partial Public Class DBDictionary
        Inherits DBObject
        Friend ReadOnly Entries As New Dictionary(Of String, DBObject)(StringComparer.OrdinalIgnoreCase)

        Public Function SetAt(searchKey As String, newValue As DBObject) As ObjectId
            Entries(searchKey) = newValue
            newValue.Owner = Me
            Return If(Db Is Nothing, ObjectId.Null, Db.Register(newValue, Me))
        End Function
        Friend Overrides Sub RemoveChild(o As DBObject)
            MyBase.RemoveChild(o)
            For Each k In Entries.Where(Function(kv) kv.Value Is o).Select(Function(kv) kv.Key).ToList()
                Entries.Remove(k)
            Next
        End Sub
        Friend Overrides Sub OnAdded()
            MyBase.OnAdded()
            For Each v In Entries.Values
                If v.Db Is Nothing Then Db.Register(v, Me)
            Next
        End Sub
    End Class

    Public Enum CellType
        Unknown = 0
        [Integer] = 1
        [Double] = 2
        CharPtr = 4
    End Enum

    Partial Public Class DataCell
        Friend Value As String
        Public Sub SetString(value As String)
            Me.Value = value
        End Sub
        Public Overrides Function ToString() As String
            Return Value
        End Function
    End Class

    Public Class DataCellCollection
        Inherits List(Of DataCell)
    End Class

    Partial Public Class DataTable
        Inherits DBObject
        Friend Columns As New List(Of KeyValuePair(Of String, CellType))
        Friend Rows As New List(Of DataCellCollection)
        Public Property TableName As String = ""
        Public Sub AppendColumn(type As CellType, name As String)
            Columns.Add(New KeyValuePair(Of String, CellType)(name, type))
        End Sub
        ''' <summary>
        ''' The validate argument is ignored here. AutoCAD's DataTable checks the row against the
        ''' columns when validate is true.
        ''' </summary>
        Public Sub AppendRow(row As DataCellCollection, validate As Boolean)
            Rows.Add(row)
        End Sub
        Friend Overrides Function CopyState() As DBObject
            Dim c = CType(MyBase.CopyState(), DataTable)
            c.Columns = New List(Of KeyValuePair(Of String, CellType))(Columns)
            c.Rows = New List(Of DataCellCollection)(Rows)
            Return c
        End Function
    End Class

End Namespace
