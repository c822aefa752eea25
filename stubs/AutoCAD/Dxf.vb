' Part of the AutoCAD stand-in (acad.exe): drawings on disk. AutoCAD's .dwg files are stood in for by ASCII
' DXF (whatever the file is named): layers, text styles, line types, block definitions and entities with
' their handles, written by Database.SaveAs and read back by Database.ReadDwgFile.

Namespace Autodesk.AutoCAD.DatabaseServices

    Friend Module Dxf
        Private ReadOnly Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        Private ReadOnly Kinds As String() = {"LTYPE", "LAYER", "STYLE", "APPID"}

        Private Sub P(w As IO.TextWriter, code As Integer, v As Object)
            w.WriteLine(code)
            w.WriteLine(If(TypeOf v Is Double, CDbl(v).ToString("R", Inv), Convert.ToString(v, Inv)))
        End Sub
        Private Sub Pt(w As IO.TextWriter, code As Integer, v As Point3d)
            P(w, code, v.X) : P(w, code + 10, v.Y) : P(w, code + 20, v.Z)
        End Sub
        Private Function Rgb(c As Colors.Color) As Integer
            Return CInt(c.Red) << 16 Or CInt(c.Green) << 8 Or c.Blue
        End Function

        Friend Sub Write(db As Database, path As String)
            Using w As New IO.StreamWriter(path, False, New Text.UTF8Encoding(False))
                P(w, 0, "SECTION") : P(w, 2, "HEADER")
                ' The version is always written as AC1027, whatever the database holds.
                P(w, 9, "$ACADVER") : P(w, 1, "AC1027")
                P(w, 9, "$CLAYER") : P(w, 8, If(db.Clayer.IsValid, CType(db.Clayer.Obj, SymbolTableRecord).Name, "0"))
                P(w, 9, "$TEXTSTYLE") : P(w, 7, If(db.Textstyle.IsValid, CType(db.Textstyle.Obj, SymbolTableRecord).Name, "Standard"))
                P(w, 9, "$INSBASE") : Pt(w, 10, db.Insbase)
                P(w, 9, "$HANDSEED") : P(w, 5, db.NextHandle.ToString("X"))
                P(w, 0, "ENDSEC") : P(w, 0, "SECTION") : P(w, 2, "TABLES")
                Dim tabs As SymbolTable() = {db.Linetypes, db.Layers, db.Styles, db.RegApps}
                For k = 0 To 3
                    ' LTYPE records are written with only handle, name and flags, with no
                    ' description or dash pattern, unlike a DXF written by AutoCAD.
                    P(w, 0, "TABLE") : P(w, 2, Kinds(k))
                    For Each r In tabs(k).Records.Where(Function(x) Not x.Erased)
                        P(w, 0, Kinds(k)) : P(w, 5, r.Handle) : P(w, 2, r.Name)
                        If TypeOf r Is LayerTableRecord Then
                            Dim l = CType(r, LayerTableRecord), idx = If(l.Color.ColorMethod = Colors.ColorMethod.ByColor, 7, CInt(l.Color.ColorIndex))
                            P(w, 70, If(l.IsFrozen, 1, 0)) : P(w, 62, If(l.IsOff, -idx, idx))
                            If l.Color.ColorMethod = Colors.ColorMethod.ByColor Then P(w, 420, Rgb(l.Color))
                            ' Every layer is written with a fixed Continuous linetype, because a
                            ' layer record here keeps no linetype of its own.
                            P(w, 6, "Continuous")
                        Else
                            P(w, 70, 0)
                            If TypeOf r Is TextStyleTableRecord Then P(w, 3, CType(r, TextStyleTableRecord).FileName)
                        End If
                    Next
                    P(w, 0, "ENDTAB")
                Next
                P(w, 0, "ENDSEC") : P(w, 0, "SECTION") : P(w, 2, "BLOCKS")
                Dim ms = db.ModelSpaceRecord
                For Each b As BlockTableRecord In db.Blocks.Records.Where(Function(x) Not x.Erased)
                    ' Every block is written on layer 0, whatever layer the definition has in
                    ' AutoCAD.
                    P(w, 0, "BLOCK") : P(w, 5, b.Handle) : P(w, 8, "0") : P(w, 2, b.Name) : P(w, 70, If(b.IsAnonymous, 1, 0))
                    Pt(w, 10, b.Origin) : P(w, 3, b.Name)
                    If b IsNot ms Then WriteEntities(w, b)
                    P(w, 0, "ENDBLK")
                Next
                P(w, 0, "ENDSEC") : P(w, 0, "SECTION") : P(w, 2, "ENTITIES")
                WriteEntities(w, ms)
                P(w, 0, "ENDSEC") : P(w, 0, "EOF")
            End Using
        End Sub

        Private Sub WriteEntities(w As IO.TextWriter, b As BlockTableRecord)
            For Each e In b.Items.Where(Function(x) Not x.Erased)
                P(w, 0, e.DxfName) : P(w, 5, e.Handle) : P(w, 8, e.Layer)
                If e.Color.ColorMethod = Colors.ColorMethod.ByColor Then
                    P(w, 420, Rgb(e.Color))
                ElseIf e.Color.ColorIndex <> 256 Then
                    P(w, 62, e.Color.ColorIndex)
                End If
                If e.Linetype <> "ByLayer" Then P(w, 6, e.Linetype)
                If TypeOf e Is Line Then
                    Dim l = CType(e, Line)
                    Pt(w, 10, l.StartPoint) : Pt(w, 11, l.EndPoint) : P(w, 39, l.Thickness)
                ElseIf TypeOf e Is Circle Then
                    Pt(w, 10, CType(e, Circle).Center) : P(w, 40, CType(e, Circle).Radius)
                ElseIf TypeOf e Is DBPoint Then
                    Pt(w, 10, CType(e, DBPoint).Position) : P(w, 39, CType(e, DBPoint).Thickness)
                ElseIf TypeOf e Is DBText Then
                    Dim t = CType(e, DBText)
                    Pt(w, 10, t.Position) : P(w, 40, t.Height) : P(w, 1, t.TextString) : P(w, 50, t.Rotation * 180 / Math.PI)
                    P(w, 7, t.StyleName) : P(w, 72, CInt(t.HorizontalMode)) : Pt(w, 11, t.AlignmentPoint)
                    If TypeOf e Is AttributeDefinition Then
                        Dim a = CType(e, AttributeDefinition)
                        P(w, 3, a.Prompt) : P(w, 2, a.Tag) : P(w, 74, CInt(t.VerticalMode))
                        P(w, 70, If(a.Invisible, 1, 0) Or If(a.Constant, 2, 0) Or If(a.Verifiable, 4, 0) Or If(a.Preset, 8, 0))
                    Else
                        P(w, 73, CInt(t.VerticalMode))
                    End If
                ElseIf TypeOf e Is Polyline Then
                    Dim l = CType(e, Polyline)
                    P(w, 90, l.Verts.Count) : P(w, 70, If(l.Closed, 1, 0)) : P(w, 38, l.Elevation)
                    For Each v In l.Verts
                        P(w, 10, v.X) : P(w, 20, v.Y)
                    Next
                ElseIf TypeOf e Is Polyline2d Then
                    Dim l = CType(e, Polyline2d)
                    P(w, 66, 1) : Pt(w, 10, New Point3d(0, 0, l.Elevation)) : P(w, 70, If(l.Closed, 1, 0))
                    For Each v In l.Verts
                        P(w, 0, "VERTEX") : P(w, 8, e.Layer) : Pt(w, 10, v)
                    Next
                    P(w, 0, "SEQEND") : P(w, 8, e.Layer)
                ElseIf TypeOf e Is BlockReference Then
                    Dim r = CType(e, BlockReference)
                    P(w, 2, r.Name) : Pt(w, 10, r.Position) : P(w, 41, r.ScaleFactors.X) : P(w, 42, r.ScaleFactors.Y)
                    P(w, 43, r.ScaleFactors.Z) : P(w, 50, r.Rotation * 180 / Math.PI)
                End If
            Next
        End Sub

        ' One DXF record: the type (group 0) and the pairs after it.
        Private Class Group
            Public Type As String
            Public ReadOnly Pairs As New List(Of KeyValuePair(Of Integer, String))
            Public Function S(code As Integer, Optional dflt As String = "") As String
                For Each kv In Pairs
                    If kv.Key = code Then Return kv.Value
                Next
                Return dflt
            End Function
            Public Function D(code As Integer, Optional dflt As Double = 0) As Double
                Return Double.Parse(S(code, dflt.ToString("R", Inv)), Inv)
            End Function
            Public Function I(code As Integer) As Integer
                Return CInt(D(code))
            End Function
            Public Function Pt(code As Integer) As Point3d
                Return New Point3d(D(code), D(code + 10), D(code + 20))
            End Function
            Public ReadOnly Property Handle As Long
                Get
                    Return Convert.ToInt64(S(5, "0"), 16)
                End Get
            End Property
        End Class

        Friend Sub Read(db As Database, path As String)
            Dim lines = IO.File.ReadAllLines(path, Text.Encoding.UTF8)
            Dim groups As New List(Of Group)
            For i = 0 To lines.Length - 2 Step 2
                Dim code = CInt(lines(i).Trim()), value = lines(i + 1).TrimEnd(ChrW(13))
                If code = 0 Then
                    groups.Add(New Group() With {.Type = value.Trim()})
                ElseIf groups.Count > 0 Then
                    groups(groups.Count - 1).Pairs.Add(New KeyValuePair(Of Integer, String)(code, value))
                End If
            Next
            db.Reset()
            Dim section = "", current As BlockTableRecord = Nothing, poly As Polyline2d = Nothing, clayer = "0", cstyle = "Standard"
            Dim inserts As New List(Of KeyValuePair(Of BlockReference, String))
            For Each g In groups
                Select Case g.Type
                    Case "SECTION"
                        section = g.S(2)
                        For k = 0 To g.Pairs.Count - 2
                            If g.Pairs(k).Key <> 9 Then Continue For
                            If g.Pairs(k).Value = "$CLAYER" Then clayer = g.Pairs(k + 1).Value
                            If g.Pairs(k).Value = "$TEXTSTYLE" Then cstyle = g.Pairs(k + 1).Value
                            If g.Pairs(k).Value = "$INSBASE" Then db.Insbase = New Point3d(Double.Parse(g.Pairs(k + 1).Value, Inv), Double.Parse(g.Pairs(k + 2).Value, Inv), Double.Parse(g.Pairs(k + 3).Value, Inv))
                        Next
                    Case "ENDSEC", "TABLE", "ENDTAB", "EOF"
                    Case "LAYER"
                        Dim c = g.I(62), l As New LayerTableRecord() With {.IsOff = c < 0, .IsFrozen = (g.I(70) And 1) <> 0}
                        l.Color = If(g.S(420) <> "", Colors.Color.FromRgb(CByte(g.I(420) >> 16 And 255), CByte(g.I(420) >> 8 And 255), CByte(g.I(420) And 255)),
                                     Colors.Color.FromColorIndex(Colors.ColorMethod.ByAci, CShort(Math.Abs(c))))
                        AddRecord(db, db.Layers, l, g)
                    Case "STYLE"
                        AddRecord(db, db.Styles, New TextStyleTableRecord() With {.FileName = g.S(3)}, g)
                    Case "LTYPE"
                        AddRecord(db, db.Linetypes, New LinetypeTableRecord(), g)
                    Case "APPID"
                        AddRecord(db, db.RegApps, New RegAppTableRecord(), g)
                    Case "BLOCK"
                        current = New BlockTableRecord() With {.Origin = g.Pt(10)}
                        AddRecord(db, db.Blocks, current, g)
                    Case "ENDBLK"
                        current = Nothing
                    Case "VERTEX"
                        poly?.Verts.Add(g.Pt(10))
                    Case "SEQEND"
                        poly = Nothing
                    Case Else
                        Dim e = MakeEntity(db, g, inserts)
                        If e Is Nothing Then Continue For
                        If TypeOf e Is Polyline2d Then poly = CType(e, Polyline2d)
                        ' Entities outside the BLOCKS section always go to model space. The DXF
                        ' paper-space flag (group 67) is never read, so no entity comes back in
                        ' paper space.
                        Dim owner = If(section = "BLOCKS", current, Nothing)
                        If owner Is Nothing Then
                            If Not db.Blocks.Has(BlockTableRecord.ModelSpace) Then db.Blocks.Add(New BlockTableRecord() With {.Name = BlockTableRecord.ModelSpace})
                            owner = db.ModelSpaceRecord
                        End If
                        owner.Items.Add(e)
                        db.Register(e, owner, g.Handle)
                End Select
            Next
            For Each kv In inserts
                If db.Blocks.Has(kv.Value) Then kv.Key.BlockTableRecord = db.Blocks(kv.Value)
            Next
            If db.Layers.Has(clayer) Then db.Clayer = db.Layers(clayer)
            If db.Styles.Has(cstyle) Then db.Textstyle = db.Styles(cstyle)
            db.AddDefaults()
        End Sub

        Private Sub AddRecord(db As Database, t As SymbolTable, r As SymbolTableRecord, g As Group)
            r.Name = g.S(2)
            t.Records.Add(r)
            db.Register(r, t, g.Handle)
        End Sub

        Private Function MakeEntity(db As Database, g As Group, inserts As List(Of KeyValuePair(Of BlockReference, String))) As Entity
            Dim e As Entity
            Select Case g.Type
                Case "LINE"
                    e = New Line(g.Pt(10), g.Pt(11)) With {.Thickness = g.D(39)}
                Case "CIRCLE"
                    e = New Circle() With {.Center = g.Pt(10), .Radius = g.D(40)}
                Case "POINT"
                    e = New DBPoint() With {.Position = g.Pt(10), .Thickness = g.D(39)}
                Case "TEXT", "ATTDEF"
                    Dim t As DBText
                    If g.Type = "ATTDEF" Then
                        Dim f = g.I(70)
                        t = New AttributeDefinition() With {.Prompt = g.S(3), .Tag = g.S(2), .VerticalMode = CType(g.I(74), TextVerticalMode),
                            .Invisible = (f And 1) <> 0, .Constant = (f And 2) <> 0, .Verifiable = (f And 4) <> 0, .Preset = (f And 8) <> 0}
                    Else
                        t = New DBText() With {.VerticalMode = CType(g.I(73), TextVerticalMode)}
                    End If
                    t.Position = g.Pt(10) : t.Height = g.D(40) : t.TextString = g.S(1) : t.Rotation = g.D(50) * Math.PI / 180
                    t.HorizontalMode = CType(g.I(72), TextHorizontalMode) : t.AlignmentPoint = g.Pt(11)
                    If db.Styles.Has(g.S(7)) Then t.TextStyleId = db.Styles(g.S(7))
                    e = t
                Case "LWPOLYLINE"
                    Dim l As New Polyline() With {.Closed = (g.I(70) And 1) <> 0, .Elevation = g.D(38)}
                    Dim x As Double
                    For Each kv In g.Pairs
                        If kv.Key = 10 Then x = Double.Parse(kv.Value, Inv)
                        If kv.Key = 20 Then l.Verts.Add(New Point2d(x, Double.Parse(kv.Value, Inv)))
                    Next
                    e = l
                Case "POLYLINE"
                    e = New Polyline2d() With {.Closed = (g.I(70) And 1) <> 0, .Elevation = g.D(30)}
                Case "INSERT"
                    Dim b As New BlockReference(g.Pt(10), ObjectId.Null) With {.ScaleFactors = New Scale3d(g.D(41, 1), g.D(42, 1), g.D(43, 1)), .Rotation = g.D(50) * Math.PI / 180}
                    inserts.Add(New KeyValuePair(Of BlockReference, String)(b, g.S(2)))
                    e = b
                ' Any other group type is dropped on read, so entities of types not listed here
                ' are lost when a drawing is saved and read back. AutoCAD's ReadDwgFile keeps
                ' every object.
                Case Else
                    Return Nothing
            End Select
            e.Layer = g.S(8, "0")
            e.Linetype = g.S(6, "ByLayer")
            If g.S(420) <> "" Then
                e.Color = Colors.Color.FromRgb(CByte(g.I(420) >> 16 And 255), CByte(g.I(420) >> 8 And 255), CByte(g.I(420) And 255))
            ElseIf g.S(62) <> "" Then
                e.ColorIndex = g.I(62)
            End If
            Return e
        End Function
    End Module

End Namespace
