' Part of the AutoCAD stand-in (acad.exe), COM automation API: AcadApplication, its documents and its menus.
' The COM objects are views on the managed documents of Autodesk.AutoCAD.ApplicationServices.
Namespace AutoCAD

    Public Class AcadApplication
        Private ReadOnly Views As New Dictionary(Of Autodesk.AutoCAD.ApplicationServices.Document, AcadDocument)
        Private ReadOnly Groups As New AcadMenuGroups
        ' The session's one menu bar (popup menus insert themselves into it).
        Friend Shared ReadOnly Bar As New AcadMenuBar

        ' One AcadDocument per managed document, so its selection sets last as long as the drawing.
        Friend Function View(doc As Autodesk.AutoCAD.ApplicationServices.Document) As AcadDocument
            If doc Is Nothing Then Return Nothing
            If Not Views.ContainsKey(doc) Then Views(doc) = New AcadDocument(Me, doc)
            Return Views(doc)
        End Function

        Friend Sub Forget(doc As Autodesk.AutoCAD.ApplicationServices.Document)
            Views.Remove(doc)
        End Sub

        Public Property ActiveDocument As AcadDocument
            Get
                Return View(Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument)
            End Get
            Set(value As AcadDocument)
                Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument = value.Doc
            End Set
        End Property

        Public ReadOnly Property Application As AcadApplication
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Documents As AcadDocuments
            Get
                Return New AcadDocuments(Me)
            End Get
        End Property

        Public ReadOnly Property MenuGroups As AcadMenuGroups
            Get
                Return Groups
            End Get
        End Property

        Public ReadOnly Property MenuBar As AcadMenuBar
            Get
                Return Bar
            End Get
        End Property

        ' The stand-in draws nothing on screen: redraws and zooms change nothing.
        Public Sub Update()
        End Sub

        Public Sub ZoomExtents()
        End Sub

        Public Sub ZoomScaled(scale As Double, scaleType As AcZoomScaleType)
        End Sub

        Public Sub ZoomWindow(lowerLeft As Object, upperRight As Object)
        End Sub
    End Class

    Public Class AcadDocuments
        Private ReadOnly App As AcadApplication

        Friend Sub New(app As AcadApplication)
            Me.App = app
        End Sub

        ' Opens the drawing file and makes it the active document, as AutoCAD does.
        Public Function Open(name As String, Optional [ReadOnly] As Object = False, Optional password As Object = Nothing) As AcadDocument
            Dim dm = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager
            Return App.View(Autodesk.AutoCAD.ApplicationServices.DocumentCollectionExtension.Open(dm, name, CBool([ReadOnly])))
        End Function

        Public Function Add(Optional template As Object = Nothing) As AcadDocument
            Dim dm = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager
            Return App.View(Autodesk.AutoCAD.ApplicationServices.DocumentCollectionExtension.Add(dm, If(template, "")))
        End Function
    End Class

    ' AutoCAD loads the ACAD and CUSTOM customization groups at start.
    Public Class AcadMenuGroups
        Private ReadOnly Items As New List(Of AcadMenuGroup) From {New AcadMenuGroup(), New AcadMenuGroup()}

        Default Public ReadOnly Property Item(index As Integer) As AcadMenuGroup
            Get
                Return Items(index)
            End Get
        End Property
    End Class

    Public Class AcadMenuGroup
        Public ReadOnly Property Menus As New AcadPopupMenus
    End Class

    Public Class AcadPopupMenus
        Public Function Add(menuName As String) As AcadPopupMenu
            Return New AcadPopupMenu()
        End Function
    End Class

    ' The host shows no menus: a menu made here is only counted in the menu bar once inserted.
    Public Class AcadPopupMenu
        Public Function AddMenuItem(index As Object, label As String, macro As String) As AcadPopupMenuItem
            Return New AcadPopupMenuItem()
        End Function

        Public Function AddSubMenu(index As Object, label As String) As AcadPopupMenu
            Return New AcadPopupMenu()
        End Function

        Public Function AddSeparator(index As Object) As AcadPopupMenuItem
            Return New AcadPopupMenuItem()
        End Function

        Public Sub InsertInMenuBar(index As Object)
            AcadApplication.Bar.Insert(CInt(index), Me)
        End Sub
    End Class

    Public Class AcadPopupMenuItem
    End Class

    Public Class AcadMenuBar
        Private ReadOnly Items As New List(Of AcadPopupMenu)

        Friend Sub Insert(index As Integer, menu As AcadPopupMenu)
            Items.Remove(menu)
            Items.Insert(Math.Min(Math.Max(index, 0), Items.Count), menu)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property
    End Class

End Namespace
