' Part of the AutoCAD stand-in (host program): stands in for Autodesk.AutoCAD.EditorInput, AutoCAD's command
' line editor. Messages go to the host's output; prompts take their answers from the host's input lines
' (point "x,y[,z]", text as typed, entity handle in hex, selection as handles or a window "x1,y1 x2,y2");
' an empty line or *Cancel* cancels.

Namespace Autodesk.AutoCAD.EditorInput

    Public Enum PromptStatus
        OK = 5100
        Cancel = -5002
        [Error] = -5001
    End Enum

    Public Class PromptOptions
        Public Property Message As String
        Public Sub New(message As String)
            Me.Message = message
        End Sub
    End Class

    Public Class PromptPointOptions
        Inherits PromptOptions
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptStringOptions
        Inherits PromptOptions
        Public Property DefaultValue As String = ""
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptSelectionOptions
        Public Property MessageForAdding As String = "Select objects"
    End Class

    Public Class PromptResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property StringResult As String
        Friend Sub New(status As PromptStatus, text As String)
            Me.Status = status
            StringResult = text
        End Sub
    End Class

    Public Class PromptPointResult
        Inherits PromptResult
        Public ReadOnly Property Value As Point3d
        Friend Sub New(status As PromptStatus, value As Point3d)
            MyBase.New(status, "")
            Me.Value = value
        End Sub
    End Class

    Public Class PromptEntityResult
        Inherits PromptResult
        Public ReadOnly Property ObjectId As ObjectId
        Friend Sub New(status As PromptStatus, id As ObjectId)
            MyBase.New(status, "")
            ObjectId = id
        End Sub
    End Class

    Public Class PromptSelectionResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property Value As SelectionSet
        Friend Sub New(ids As List(Of ObjectId))
            Status = If(ids Is Nothing OrElse ids.Count = 0, PromptStatus.Error, PromptStatus.OK)
            If Status = PromptStatus.OK Then Value = New SelectionSet(ids)
        End Sub
        Friend Sub New(status As PromptStatus)
            Me.Status = status
        End Sub
    End Class

    Public Class SelectionSet
        Private ReadOnly ids As List(Of ObjectId)
        Friend Sub New(ids As List(Of ObjectId))
            Me.ids = ids
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return ids.Count
            End Get
        End Property
        Public Function GetObjectIds() As ObjectId()
            Return ids.ToArray()
        End Function
    End Class

    Partial Public Class Editor
        Public ReadOnly Property Document As ApplicationServices.Document

        Friend Sub New(doc As ApplicationServices.Document)
            Document = doc
        End Sub

        Public Sub WriteMessage(message As String, ParamArray parameter As Object())
            Host.Output.Write(If(parameter.Length = 0, message, String.Format(message, parameter)))
        End Sub

        ' Asks until the answer is a point; Cancel on an empty line, *Cancel* or the end of input.
        Public Function GetPoint(options As PromptPointOptions) As PromptPointResult
            Do
                Dim s = Host.Ask(options.Message)
                If s Is Nothing Then Return New PromptPointResult(PromptStatus.Cancel, Nothing)
                Dim p As Point3d
                If TryPoint(s, p) Then Return New PromptPointResult(PromptStatus.OK, p)
                Host.Output.WriteLine("Invalid point.")
            Loop
        End Function

        Public Function GetString(options As PromptStringOptions) As PromptResult
            ' The default value is only shown in the prompt. When Host.Ask gives Nothing, the
            ' result is Cancel, never OK with the default. In AutoCAD, pressing Enter with
            ' UseDefaultValue set returns the default.
            Dim s = Host.Ask(options.Message & If(options.DefaultValue <> "", " <" & options.DefaultValue & ">", ""))
            Return If(s Is Nothing, New PromptResult(PromptStatus.Cancel, ""), New PromptResult(PromptStatus.OK, s))
        End Function

        ' The answer is the handle of an entity of the active drawing, in hex.
        Public Function GetEntity(message As String) As PromptEntityResult
            Do
                Dim s = Host.Ask(message)
                If s Is Nothing Then Return New PromptEntityResult(PromptStatus.Cancel, ObjectId.Null)
                Dim id = FindHandle(s.Trim())
                If Not id.IsNull Then Return New PromptEntityResult(PromptStatus.OK, id)
                Host.Output.WriteLine("*Invalid selection*")
            Loop
        End Function

        Public Function GetSelection() As PromptSelectionResult
            Return GetSelection(New PromptSelectionOptions())
        End Function

        ' The answer is handles separated by spaces, a window "x1,y1 x2,y2" (drawn right to left it is a
        ' crossing window, as in AutoCAD) or ALL.
        Public Function GetSelection(options As PromptSelectionOptions) As PromptSelectionResult
            Do
                Dim s = Host.Ask(options.MessageForAdding)
                If s Is Nothing Then Return New PromptSelectionResult(PromptStatus.Cancel)
                Dim words = s.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                Dim p1, p2 As Point3d
                If words.Length = 1 AndAlso words(0).ToUpper() = "ALL" Then
                    Return New PromptSelectionResult(Entities(Function(e) True))
                ElseIf words.Length = 2 AndAlso TryPoint(words(0), p1) AndAlso TryPoint(words(1), p2) Then
                    Return If(p1.X <= p2.X, SelectWindow(p1, p2), SelectCrossingWindow(p1, p2))
                End If
                Dim ids = words.Select(Function(w) FindHandle(w)).ToList()
                If ids.All(Function(i) Not i.IsNull) Then Return New PromptSelectionResult(ids)
                Host.Output.WriteLine("*Invalid selection*")
            Loop
        End Function

        ' Entities of the drawing that lie wholly inside the window.
        Public Function SelectWindow(pt1 As Point3d, pt2 As Point3d) As PromptSelectionResult
            ' AutoCAD's SelectWindow and SelectCrossingWindow find only entities visible on screen
            ' in the current view. Here every non-erased model-space entity is tested, whatever is
            ' in view, so no zoom is needed first.
            Return New PromptSelectionResult(Entities(Function(e) InBox(e, pt1, pt2, False)))
        End Function

        ' Entities of the drawing that lie inside the window or cross it.
        Public Function SelectCrossingWindow(pt1 As Point3d, pt2 As Point3d) As PromptSelectionResult
            Return New PromptSelectionResult(Entities(Function(e) InBox(e, pt1, pt2, True)))
        End Function

        Private Function Entities(test As Func(Of Entity, Boolean)) As List(Of ObjectId)
            Return Document.Database.ModelSpaceRecord.Items.Where(Function(e) Not e.IsErased AndAlso test(e)).Select(Function(e) e.ObjectId).ToList()
        End Function

        ' Compares the entity's extents with the window; entities without extents are never selected.
        Private Shared Function InBox(e As Entity, a As Point3d, b As Point3d, crossing As Boolean) As Boolean
            Dim ext As Extents3d
            Try
                ext = e.GeometricExtents
            Catch ex As System.Exception
                Return False
            End Try
            Dim x0 = Math.Min(a.X, b.X), x1 = Math.Max(a.X, b.X), y0 = Math.Min(a.Y, b.Y), y1 = Math.Max(a.Y, b.Y)
            If crossing Then
                Return ext.MinPoint.X <= x1 AndAlso ext.MaxPoint.X >= x0 AndAlso ext.MinPoint.Y <= y1 AndAlso ext.MaxPoint.Y >= y0
            End If
            Return ext.MinPoint.X >= x0 AndAlso ext.MaxPoint.X <= x1 AndAlso ext.MinPoint.Y >= y0 AndAlso ext.MaxPoint.Y <= y1
        End Function

        Private Function FindHandle(hex As String) As ObjectId
            Dim h As Long
            If Not Long.TryParse(hex, Globalization.NumberStyles.HexNumber, Nothing, h) Then Return ObjectId.Null
            Dim o As DBObject = Nothing
            If Document.Database.Objects.TryGetValue(h, o) AndAlso TypeOf o Is Entity AndAlso Not o.IsErased Then Return o.ObjectId
            Return ObjectId.Null
        End Function

        Private Shared Function TryPoint(s As String, ByRef p As Point3d) As Boolean
            Dim v = s.Split(","c)
            Dim x, y, z As Double
            Dim inv = Globalization.CultureInfo.InvariantCulture, num = Globalization.NumberStyles.Float
            If v.Length < 2 OrElse v.Length > 3 OrElse Not Double.TryParse(v(0), num, inv, x) OrElse Not Double.TryParse(v(1), num, inv, y) Then Return False
            If v.Length = 3 AndAlso Not Double.TryParse(v(2), num, inv, z) Then Return False
            p = New Point3d(x, y, z)
            Return True
        End Function
    End Class

End Namespace
