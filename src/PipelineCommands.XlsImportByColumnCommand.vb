' Runs an AutoCAD command that imports pipeline data from a user-chosen .xls workbook. It stops
' early unless a survey database path is set and a file ending in xls was picked, copies that
' workbook beside the plugin assembly, then passes the copy's path with the module's database
' path, project code, project name and sunit to ImportPipelineData.
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.LayerManager
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Data.OleDb
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common

Partial Public Class PipelineCommands
    Implements IExtensionApplication

    <CommandMethod("gxsjdrj")> _
    Public Sub gxsjdrj()

        ' An empty database path ends the command before any file dialog opens.
        If Module1.SurveyDbPath = "" Then MsgBox("没有连接数据库!") : Exit Sub

        Dim openFile As New System.Windows.Forms.OpenFileDialog
        Dim sFile As String
        Dim fpath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
        openFile.Filter = "*.xls|*.xls"
        openFile.FileName = ""
        openFile.ShowDialog()
        sFile = openFile.FileName
        ' Cancelling the dialog leaves FileName empty, and the lowercase comparison also accepts
        ' ".XLS".
        If sFile = "" Or Not Right(sFile, 3).ToLower = "xls" Then Exit Sub
        FileCopy(sFile, fpath & "\aa1.xls")

        ' The import reads the fixed-name copy, never the user's original file.
        sFile = fpath & "\aa1.xls"
        ' Upper bound 4 gives five slots, indices 0 through 4.
        Dim args As Object() = New Object(4) {}
        args(0) = sFile
        args(1) = Module1.SurveyDbPath
        args(2) = Module1.ProjectCode
        args(3) = Module1.ProjectName
        args(4) = Module1.sunit
        ImportPipelineData(args)

    End Sub

End Class
