' Holds shared state and helper routines for an AutoCAD plug-in that works with pipeline survey
' data. The state covers global settings, file paths and flags. The helpers draw through the
' managed API in short transactions on the working database, translate two-letter pipe subtype
' codes and numeric codes into names, convert point numbers, and do geometry for intersections,
' angles and polygon tests. ChangeLine and the Draw* event handlers work through the COM objects
' held in acadapp and acaddoc, and the handlers are bound through WithEvents to
' RulerDrawerProperty. GetIntersection reads pipe segments from the Access database at
' SurveyDbPath, crosses them with a section line through JIAODIAN, and interpolates elevations
' along each pipe.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD
Imports System.Threading
Imports System.IO
Imports System.Data.OleDb
Imports System.Xml
Imports System.Management

''' <summary>
''' All members are shared across the whole plug-in. The mutable fields below are process-wide
''' state, so a command that changes one affects every later caller.
''' </summary>
Module Module1
    Public Const EnableFeature As Boolean = True
    Public IsMainline As Boolean = False
    Public SurveyDbPath As String
    Public SurveyDbName As String
    '选择名称
    Public datamulu As String
    ''' <summary>
    ''' Truncated to seven decimals. ChangeLine builds its angles from this constant, while
    ''' GetIncludedAngle and DrawText use Math.PI, so angles from the two sources differ slightly.
    ''' </summary>
    Public Const PI As Double = 3.1415926
    ''' <summary>
    ''' Folder of the running assembly. cgbPath, SummaryExportPath and the other paths below are
    ''' built from it, which works because module field initializers run in declaration order.
    ''' </summary>
    Public syspath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
    Public pathblock As String = "D:\GX\GX\GX\bin\X64\Release\gxsystem\GXBLOCK\"
    '应用程序名称显示 define
    Public acadapp As AutoCAD.AcadApplication
    Public acaddoc As AutoCAD.AcadDocument
    '定义Excel应用程序变量
    Public xlapp As Microsoft.Office.Interop.Excel.Application
    Public ExcelWorkbook As Microsoft.Office.Interop.Excel.Workbook
    Public xlsheet As Microsoft.Office.Interop.Excel.Worksheet
    Public SqlText As String

    Public MainPalette As PaletteSet
    Public SecondPalette As PaletteSet
    Public ThirdPalette As PaletteSet
    Public FourthPalette As PaletteSet
    Public FifthPalette As PaletteSet
    Public SixthPalette As PaletteSet

    Public conn As String
    Public conn1 As String
    Public objconn As OleDbConnection
    Public objconn1 As OleDbConnection
    Public objadap As OleDbDataAdapter
    Public objadap1 As OleDbDataAdapter
    Public listext As String
    Public gxfftxtwj As String
    Public gxfftxtml As String

    Public dbSource As String
    Public mythread As Thread
    Public args As Object
    Public args1 As Object

    Public savePath As String
    Public sourcePath As String
    Public strcom As String
    Public IsCheckPassed As Boolean

    Private _clickStatus As String
    ''' <summary>
    ''' Storing a value also queues the command string "_mbqzb " on the active document. Every
    ''' assignment, even of an unchanged value, therefore runs that command once the current command
    ''' finishes, and the trailing space acts as Enter. The setter needs an active document: with
    ''' none, MdiActiveDocument is Nothing and the assignment throws after the value is already
    ''' stored.
    ''' </summary>
    Public Property ClickStatus() As String
        Get
            Return _clickStatus
        End Get
        Set(ByVal value As String)
            _clickStatus = value

            Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            doc.SendStringToExecute("_mbqzb ", True, False, True)
        End Set
    End Property
    Public PointSettings As pointsx
    Public hList As System.Collections.Generic.IList(Of Double)
    Public dhList As System.Collections.Generic.IList(Of String)
    Public dtzList As System.Collections.Generic.IList(Of String)
    Public fswList As System.Collections.Generic.IList(Of String)
    Public cList As System.Collections.Generic.IList(Of Boolean)
    Public qdmsList As System.Collections.Generic.IList(Of Double)
    Public zdmsList As System.Collections.Generic.IList(Of Double)
    Public CoordX As System.Collections.Generic.IList(Of Double)
    Public CoordY As System.Collections.Generic.IList(Of Double)
    Public CoordHeight As System.Collections.Generic.IList(Of Double)
    ''' <summary>
    ''' Created when the module is first used, so a single instance is shared by every caller until
    ''' it is replaced.
    ''' </summary>
    Public CoordinateFormInstance As New PointCoordinatePanel
    Public errfrm1 As New Errorfrm
    Public value As String
    Public aliasName As String
    Public isPoint As Boolean
    Public cgblj As String = ""
    ''' <summary>
    ''' The template paths are fixed when the module initializes, so moving the gxsystem folder
    ''' after load needs these fields reassigned.
    ''' </summary>
    Public cgbPath As String = syspath + "\gxsystem\cgbmb.xls"
    Public cgbPath1 As String = syspath + "\gxsystem\cgbmbxcdl.xls"
    Public cgbPath2 As String = syspath + "\gxsystem\cgbmbxcxl.xls"
    Public SummaryExportPath As String = syspath + "\总成果表.xls"
    Public cgbPath3 As String = syspath + "\gxsystem\cgbmb2.xls"
    '非完工验收表格
    Public zcgb As String = "1"
    Public fcgb As String = "0"
    Public xccgb As String = "1"
    Public xcdlcgb As String = "1"
    Public fswjgCGB As Boolean = False
    Public CheckString As String = ""
    Public DuplicateCheckText As String = "重复数据检查"
    Public ComprehensiveCheckFlag As String = "N"
    '单位信息
    Public drkeyzh As String = "1"

    Public dxmulu As String = ""
    Public gxmulu As String = ""
    Public cgtmulu As String = ""
    Public ProjectName As String = "地下管线普查工程"
    Public ProjectCode As String = "2016B00801"
    Public sunit As String = "T004"
    Public UnitNameText As String = "无"
    Public UnitNameCode As String = "无"
    Public PipeSlopeLimit As Double = 0.3
    Public PipeLengthTolerance As Double = 75.0
    ''' <summary>
    ''' Each value is an underscore-prefixed command string ending in a space, the same form
    ''' ClickStatus sends, so it can be queued on the command line as a complete command.
    ''' ComprehensiveCheckList chains many such strings, separated by their trailing spaces.
    ''' </summary>
    Public SewageCheckLayer As String = "_sjcfjc "
    Public RainCheckLayer As String = "_wfjljc "
    Public PowerCheckLayer As String = "_dljljc "
    Public GasCheckLayer As String = "_psdljc "
    Public HeatCheckLayer As String = "_gxdjjjc "
    Public TelecomCheckLayer As String = "_dtzfxsjc "
    Public MiscCheckLayer As String = "_wfjlyzxjc "
    Public TeeNodeCheckLayer As String = "_tdwdhjc "
    Public ManholeCheckLayer As String = "_sjwzxjc "
    Public ValveCheckLayer As String = "_sjgfxjc "
    Public ConnectionCheckLayer As String = "_sjhlxjc "
    Public CableCheckLayer As String = "_dtzjjjc "
    Public ComprehensiveCheckList As String = "_qcsycwb _sjcfjc _wfjljc _dljljc _psdljc _gxdjjjc _dtzfxsjc _wfjlyzxjc _tdwdhjc _sjwzxjc _sjgfxjc _sjhlxjc _dtzjjjc _sjzhxjc "
    Public BlockCount As Integer = 500
    Public ybzsdh As String = "0"
    Public dhdmgc As String = "0"
    Public dhjsd As String = "0"
    Public dndmcc As String = "0"
    Public dmcczl As String = "0"
    Public dmcccl As String = "0"
    Public xjctbz As String = "0"
    Public jzcsh As Boolean = True
    Public TopoMapFolder As String = "E:\深圳1000比例尺地形图"
    Public crdxtfs As String = "0"
    Public TopoMapCatalog As String = ""
    Public kwj As String = ""
    Public dxtlcml As String = ""
    Public tfhsx As String = "0"
    Public qzbwj As String = ""
    Public txtwj As String = ""
    Public PropertyGrid1 As PropertyGrid = pointsx.PropertyGrid1

    Public SelectedEntity As Object = Nothing

    Public SerialNumber As String = ""
    Public MainSerialNumber As String = ""
    Public RegistryPath As String = "SOFTWARE\Vauioje"
    Public RegistryPath2 As String = "SOFTWARE\Clinwer"
#Region "------成图设置----------------"
    Public IsLabelMode As Boolean = True
    Public ZoneCode As String = "1"
#End Region
    Public SerialNumberTable As New Dictionary(Of String, Integer)
    Public PSize As String = "750"
    Public Material As String = "1"

#Region "--- —— 外业规律"

    Public PointCount As Int64 = 0
    Public UsedPointCount As Int64 = 0
    Public CategoryCount As Int64 = 0

#End Region


#Region "电子档案设置"
    Public LegendBlockCount As Integer = 500
    Public LegendHeight As String = "100"
#End Region

#Region "地面信息--DMInfo.xml"
    Public DmPileNumber As String = "K2+460"
    Public dm_roadName As String = "深平大道"
    Public DmDrafter As String = "张三"
    Public DmInkChecker As String = "李四"
    Public DmInspector As String = "赵六"
    Public horizontalScale As Double = 200 '水平比例尺
    Public verticalScacle As Double = 200 '垂直比例尺
    Public rulerBottom As Double = 50  '标尺底高
    Public IsRulerDrawn As Boolean = True   '是否合并一个道路管线
    Public IsCrossingEnabled As Boolean = True   '横轴是从小向上到大
#End Region
    Public OtherSummaryFlag As String = "0"
    ''' <summary>
    ''' Because the field is declared WithEvents, assigning an instance connects the Draw* handlers
    ''' at the end of this module to that instance's events. Assigning another instance moves the
    ''' connection, and assigning Nothing disconnects it.
    ''' </summary>
    Public WithEvents RulerDrawerProperty As CrossSectionDrawer

    ''' <summary>
    ''' Copies one worksheet into a new table of an Access file using a single SQL statement on an
    ''' ACE OLE DB connection to the workbook, so no rows pass through .NET. HDR=Yes makes the first
    ''' sheet row supply column names, and IMEX=1 reads mixed-type columns as text. Exceptions from
    ''' Open or ExecuteNonQuery reach the caller.
    ''' </summary>
    Public Sub ExportExcelSheetToAccess(ByVal sSheetName As String, ByVal sExcelPath As String, ByVal sAccessTable As String, ByVal sAccessDBPath As String)
        Dim oConn As OleDbConnection = New OleDbConnection
        Dim oCommand As OleDbCommand
        Dim iRecordsAffected As Integer
        Dim oData As DataSet = New DataSet

        'Excel Connection String
        oConn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & _
                                sExcelPath & _
                                ";Extended Properties='Excel 8.0;HDR=Yes;IMEX=1'"
        oConn.Open()
        '# for Office 2007 Add 12.0 to Excel 8.0
        '# 如果是 Excel a.xls 的话，HDR=Yes， 表示第一行是列名
        '# 如果是 Excel a.xls 的话，IMEX=1 ，表示混合型 会有相应的转换，用“0”会丢失列数据

        Dim sSQL As String
        ' For sheet Sheet1 and table T1 this gives: Select * into [;database=x.mdb].T1 FROM
        ' [Sheet1$]. The $ suffix is how the Excel provider names a whole worksheet, and SELECT
        ' INTO creates the target table in the Access file.
        sSQL = "Select * into " & _
        "[;database=" & sAccessDBPath & "]." & sAccessTable & " FROM [" & _
                sSheetName & "$]"

        oCommand = New OleDbCommand(sSQL, oConn)
        iRecordsAffected = oCommand.ExecuteNonQuery()
        oConn.Close()
    End Sub

    Public Sub AddFile(ByVal finename As String)
    End Sub

    ''' <summary>
    ''' Appends ent to model space of HostApplicationServices.WorkingDatabase in its own committed
    ''' transaction and returns the new ObjectId. Because it targets the working database rather
    ''' than the active document, callers that switch drawings must set WorkingDatabase first, as
    ''' openfile does. addpoint, addline, addtext, addtextp and ADDCIR all route through here, and
    ''' ent must be a newly created entity that no database owns yet.
    ''' </summary>
    Public Function appendentity(ByRef ent As Object) As ObjectId
        Dim acCurDb As Database
        acCurDb = HostApplicationServices.WorkingDatabase
        Dim objid As ObjectId
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)

            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            objid = acBlkTblRec.AppendEntity(ent)
            ' Every object newly added inside a transaction must be registered like this, so that
            ' Commit finalizes it and an abort removes it again.
            acTrans.AddNewlyCreatedDBObject(ent, True)
            acBlkTbl.Dispose()
            acBlkTblRec.Dispose()
            acTrans.Commit()
        End Using
        Return objid
    End Function

    ''' <summary>
    ''' Inserts the whole DWG file into the working database as a block definition named after the
    ''' file without its extension. No reference is placed in any space. A missing file is skipped,
    ''' and On Error Resume Next turns any read or insert failure into a silent jump to the next
    ''' statement.
    ''' </summary>
    Public Sub copyfromotherdwg(ByVal filename As String)
        On Error Resume Next
        ' Both False arguments give an empty database with no default drawing and no document,
        ' ready for ReadDwgFile.
        Dim acSourceDb As New Database(False, False)
        If File.Exists(filename) Then
            ' FileShare.Read lets others keep reading the file while it is loaded, and True allows
            ' code-page conversion of older drawings.
            acSourceDb.ReadDwgFile(filename, _
                                   FileShare.Read, True, Nothing)
            'ACAD 2000 及以后 应打开 FileShare.Read
            ' 以只读状态打开图形文件
            acSourceDb.CloseInput(True)

            Dim acCurDb As Database = HostApplicationServices.WorkingDatabase
            ' 将源图形文件插入当前图形中
            ' 以文件名作为块名称
            acCurDb.Insert(Path.GetFileNameWithoutExtension(filename), _
                                acSourceDb, True)
        End If
        acSourceDb.Dispose()
    End Sub
    '导入一个dwg里的所有块表记录
    Public Sub importblocksfromdwg(ByVal destdb As Database, ByVal sourfilename As String)
        ' Copies every named, non-layout block definition from sourfilename into destdb's block
        ' table. The source is scanned in its own transaction, and cloning happens only after that
        ' transaction ends. Any exception, including a missing or unreadable file, is caught and
        ' dropped, so the caller gets no sign of failure.
        Try
            Dim sourcedb As New Database()
            sourcedb.ReadDwgFile(sourfilename, FileShare.Read, True, Nothing)

            'Create an ObjectIdCollection for the blocks that we'll clone.
            Dim idColl As New ObjectIdCollection()

            Dim tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager = sourcedb.TransactionManager
            Using myT As Transaction = tm.StartTransaction()
                Dim bT As BlockTable
                bT = tm.GetObject(sourcedb.BlockTableId, OpenMode.ForRead)

                'Check each block in the block table.
                For Each btrId As ObjectId In bT
                    Dim btr As BlockTableRecord
                    btr = tm.GetObject(btrId, OpenMode.ForRead, False)

                    'Only add named & non-layout blocks to the copy list.
                    If Not btr.IsAnonymous And Not btr.IsLayout Then
                        idColl.Add(btrId)
                    End If
                    btr.Dispose()
                Next
                bT.Dispose()
                myT.Commit()
            End Using
            ' Copy blocks from source to destination database.
            Dim mapping As New IdMapping()
            ' Replace makes a source definition overwrite a destination block of the same name.
            ' The final False asks for ID translation to be done immediately rather than deferred.
            sourcedb.WblockCloneObjects(idColl, destdb.BlockTableId, mapping, DuplicateRecordCloning.Replace, False)

            sourcedb.Dispose()
        Catch ex As System.Exception
            Dim msg1 As String = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Creates a DBPoint with the given thickness and adds it through appendentity. Any exception
    ''' yields ObjectId.Null instead of propagating.
    ''' </summary>
    Public Function addpoint(ByVal position As Point3d, ByVal thickness As Long) As ObjectId
        Try
            Dim Point_Rgn As New DBPoint()
            Point_Rgn.Position = position
            Point_Rgn.Thickness = thickness
            addpoint = appendentity(Point_Rgn)
        Catch ex As System.Exception
            Dim errstr As String = ex.Message
            addpoint = ObjectId.Null
        End Try
    End Function
    ''' <summary>
    ''' Returns the ObjectId of text style stylename in db, creating it with font file fontfilename
    ''' only when the style is absent; an existing style keeps its current font. If an exception is
    ''' caught, the function ends without a Return and yields the default ObjectId.
    ''' </summary>
    Public Function addtextstyle(ByVal db As Database, _
   ByVal stylename As String, ByVal fontfilename As String) As ObjectId
        ' 用该函数检查新文本样式是否存在，如果不存在，
        ' 则创建一个新文本样式并将其加入到文本样式表中
        Try
            Dim tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager = db.TransactionManager
            Using myT As Transaction = tm.StartTransaction()
                ' 打开文本样式表
                Dim acTxtSty As TextStyleTable
                acTxtSty = tm.GetObject(db.TextStyleTableId, _
                    OpenMode.ForRead)
                If acTxtSty.Has(stylename) = False Then
                    ' 创建新文本样式表记录
                    Dim acTxtStyTblRec As New TextStyleTableRecord()

                    ' 改变字体文件
                    acTxtStyTblRec.Name = stylename
                    acTxtStyTblRec.FileName = fontfilename

                    ' The table was opened ForRead, and UpgradeOpen switches it to write mode only
                    ' in the branch that actually adds a record.
                    acTxtSty.UpgradeOpen()

                    acTxtSty.Add(acTxtStyTblRec)

                    myT.AddNewlyCreatedDBObject(acTxtStyTblRec, True)
                End If

                myT.Commit()
                Return (acTxtSty.Item(stylename))
            End Using

        Catch ex As System.Exception
            Dim errstr As String = ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Builds the result by repeatedly finding the next oldStr, appending the text before it plus
    ''' newStr to resultStr, and continuing on the rest of searchStr. Example: ("a-b-c", "-", "+",
    ''' False) gives "a+b+c", and with True gives "a+b-c". If searchStr or oldStr is empty, the
    ''' function exits before assigning anything, so it returns Nothing rather than a string.
    ''' </summary>
    Public Function ReplaceStr(ByVal searchStr As String, _
    ByVal oldStr As String, ByVal newStr As String, _
    ByVal firstOnly As Boolean) As String
        If (searchStr = "") Then
            Exit Function
        End If
        If (oldStr = "") Then
            Exit Function
        End If
        Dim n As Integer = Len(oldStr)
        Dim resultStr As String = ""
        ' InStr and Mid are 1-based: pos - 1 characters precede the match, and Mid(searchStr, pos
        ' + n) restarts just past it. Replacement text is never searched again, so a newStr that
        ' contains oldStr cannot loop.
        Dim pos As Integer = InStr(searchStr, oldStr)
        Do While (pos > 0)
            resultStr = resultStr & Left(searchStr, pos - 1) & _
            newStr
            searchStr = Mid(searchStr, pos + n)
            pos = InStr(searchStr, oldStr)
            ' 如果pos =n 则表示在searchStr中找到了一个oldStr串；
            ' 将该oldStr串的左边部分加上newStr并追加到resultStr
            ' 中，如果firstOnly 为true，则不继续搜寻昕替换；
            ' 将searchStr截取，忽略已找到的oldStr串，从下一个字 ' 符继续搜寻oldStr字树。
            If (firstOnly) Then
                ' Reached only after the first replacement has been appended, so firstOnly gives
                ' exactly one replacement followed by the untouched remainder.
                ReplaceStr = resultStr & searchStr
                Exit Function
            End If
        Loop
        ReplaceStr = resultStr & searchStr
    End Function

    '复制   
    Public Function copyent(ByVal pt1 As Point3d, ByVal pt2 As Point3d, ByVal sourdb As Database, ByVal ed As Editor, ByVal copyfile As String) As ObjectId
        ' Selects the entities that cross the window pt1–pt2 through ed, writes them out with
        ' Wblock and saves the result as copyfile in AC1800 format. ed must belong to the document
        ' whose database is sourdb. A failed or cancelled selection writes nothing, and exceptions
        ' are shown in a message box.
        Dim tardb As New Database()
        Try
            Dim tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager = sourdb.TransactionManager
            Using transaction As Transaction = tm.StartTransaction()

                Dim pto As PromptSelectionResult = ed.SelectCrossingWindow(pt1, pt2)
                If pto.Status = PromptStatus.OK Then
                    Dim ps As SelectionSet = pto.Value
                    Dim objectids As New ObjectIdCollection(ps.GetObjectIds)
                    ' Wblock returns a new database holding copies of the selected entities and
                    ' what they depend on. Ucsorg becomes the new drawing's base point.
                    tardb = sourdb.Wblock(objectids, sourdb.Ucsorg)
                    tardb.SaveAs(copyfile, DwgVersion.AC1800)
                    tardb.Dispose()
                End If
                transaction.Commit()
            End Using
        Catch ex As System.Exception
            MsgBox(ex.Message)
        End Try
    End Function
    '新开一个图形
    Public Function openfile(ByVal filename As String) As ObjectId
        ' Opens filename as a new document, makes it both the active document and the working
        ' database, then writes the text "DDD" of height 2 at (100,100). The document is locked
        ' before writing because it is modified from application context. Errors are shown in a
        ' message box.
        Dim tardb As New Database()
        Try
            Dim opendoc As Document = Application.DocumentManager.Open(filename, False)
            Application.DocumentManager.MdiActiveDocument = opendoc
            tardb = opendoc.Database
            ' Needed because addtext writes through appendentity into
            ' HostApplicationServices.WorkingDatabase; without this the text would land in the
            ' previously working drawing.
            HostApplicationServices.WorkingDatabase = tardb
            Using docLock As DocumentLock = opendoc.LockDocument(), transaction As Transaction = tardb.TransactionManager.StartTransaction()

                Dim rp As New Point3d(100, 100, 0)
                addtext(rp, "DDD", 2, 0)

                transaction.Commit()
            End Using

        Catch ex As System.Exception
            MsgBox(ex.Message)
        End Try
    End Function
    '画圆
    Public Function ADDCIR() As ObjectId
        ' Adds a circle of radius 2.5 centred at (100,100). The outer transaction only wraps
        ' appendentity, which starts and commits its own nested transaction on the working
        ' database. Errors are shown in a message box.
        Dim ed As Editor = _
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Try
            Dim acCurDb As Database
            acCurDb = _
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
            Using tr As Transaction = acCurDb.TransactionManager.StartTransaction()
                Dim acCirc As Circle
                acCirc = New Circle()
                acCirc.Center = New Point3d(100, 100, 0)
                acCirc.Radius = 2.5
                Dim cirId As ObjectId = appendentity(acCirc)
                tr.Commit()
            End Using
        Catch ex As System.Exception
            MsgBox(ex.Message)
        End Try

    End Function
    '加线
    Public Function addline(ByVal startpt As Point3d, ByVal endpt As Point3d, ByVal thickness As Long) As ObjectId
        ' Creates a Line from startpt to endpt with the given thickness and returns its id from
        ' appendentity, or ObjectId.Null on any exception.
        Try
            Dim Line_First As New Line(startpt, endpt)
            Line_First.Thickness = thickness

            addline = appendentity(Line_First)
        Catch ex As System.Exception
            Dim errstr As String = ex.Message
            addline = ObjectId.Null
        End Try
    End Function
    '写文字
    Public Function addtext(ByVal position As Point3d, ByVal textstring As String, ByVal height As Double, ByVal oblique As Double) As ObjectId
        ' Adds single-line text at position. The oblique argument sets Rotation in radians, and
        ' the text's slant angle keeps its default. Returns ObjectId.Null on failure.
        Try
            Dim DText_First As New DBText()
            DText_First.Position = position
            DText_First.TextString = textstring
            DText_First.Height = height
            DText_First.Rotation = oblique
            addtext = appendentity(DText_First)
        Catch ex As System.Exception
            Dim errstr As String = ex.Message
            addtext = ObjectId.Null
        End Try
    End Function
    '加文字
    Public Function addtextp(ByVal position As Point3d, ByVal textstring As String, ByVal height As Double, ByVal oblique As Double) As ObjectId
        ' Same as addtext except that no Rotation is set, so the text stays horizontal in its
        ' plane.
        Try
            Dim DText_First As New DBText()
            DText_First.Position = position
            DText_First.TextString = textstring
            DText_First.Height = height
            addtextp = appendentity(DText_First)
        Catch ex As System.Exception
            Dim errstr As String = ex.Message
            addtextp = ObjectId.Null
        End Try
    End Function
    '插入块
    Public Function Insertblockref(ByVal blockname As String, ByVal point As Point3d, ByVal scale As Scale3d, ByVal rotateangle As Double) As ObjectId
        ' Inserts a reference to the existing block definition blockname at point, with the given
        ' scale and rotation in radians. It goes into the working database's current space, which
        ' may be a paper space layout, unlike appendentity, which always uses model space. If the
        ' name is missing or anything throws, nothing is committed and the function returns the
        ' default ObjectId.
        Dim acCurDb As Database = HostApplicationServices.WorkingDatabase
        Using myT As Transaction = acCurDb.TransactionManager.StartTransaction

            Try
                Dim bT As BlockTable = myT.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)
                Dim bTr As BlockTableRecord
                ' Only definitions already in the table can be referenced. Callers such as
                ' DrawRulerBlock and ChangeLine need their blocks to be present beforehand.
                If bT.Has(blockname) Then
                    bTr = myT.GetObject(bT.Item(blockname), OpenMode.ForWrite)

                    Dim bref As New BlockReference(point, bT.Item(blockname))
                    bref.ScaleFactors = scale
                    bref.Rotation = rotateangle
                    Dim acCurSpaceBlockTableRecord As BlockTableRecord
                    acCurSpaceBlockTableRecord = DirectCast(myT.GetObject(acCurDb.CurrentSpaceId, _
                                                    OpenMode.ForWrite), BlockTableRecord)

                    acCurSpaceBlockTableRecord.AppendEntity(bref)
                    myT.AddNewlyCreatedDBObject(bref, True)
                    myT.Commit()
                    ' The id was assigned at AppendEntity, so it stays valid after the Commit
                    ' above.
                    Insertblockref = bref.ObjectId
                End If
            Catch ex As System.Exception
            End Try
        End Using
    End Function
    '创建图层
    Public Function createlayer(ByVal tcm As String, ByVal re As Byte, ByVal gr As Byte, ByVal bo As Byte) As ObjectId

        ' Returns the id of layer tcm in the working database, creating the layer with true colour
        ' (re, gr, bo) when it does not exist. An existing layer keeps its own colour. Returns
        ' ObjectId.Null if creation throws, for example for a name containing characters that
        ' layer names forbid.
        Dim acCurDb As Database = HostApplicationServices.WorkingDatabase
        ' An open-close transaction opens objects directly instead of through a nested transaction
        ' stack, which suits a short table edit.
        Using myT As Transaction = acCurDb.TransactionManager.StartOpenCloseTransaction()
            ' The table is opened for write even when the layer already exists, and it stays open
            ' until the transaction ends.
            Dim acLyrTbl As LayerTable = DirectCast(myT.GetObject(acCurDb.LayerTableId, OpenMode.ForWrite), LayerTable)
            Dim layid As ObjectId
            Try
                If acLyrTbl.Has(tcm) = False Then
                    Dim acLyrTblRec As New LayerTableRecord()

                    acLyrTblRec.Name = tcm

                    Dim tyc As Color
                    tyc = Color.FromRgb(re, gr, bo)
                    acLyrTblRec.Color = tyc

                    ' Append the new layer to the Layer table and the transaction
                    layid = acLyrTbl.Add(acLyrTblRec)
                    myT.AddNewlyCreatedDBObject(acLyrTblRec, True)
                Else
                    layid = acLyrTbl(tcm)
                End If
            Catch ex As System.Exception
                Dim ex1 As String = ex.Message
                ' Returning inside the Using disposes the transaction without Commit, so a partly
                ' added layer is rolled back.
                Return ObjectId.Null
            End Try

            myT.Commit()
            Return layid
        End Using
    End Function

    ''' <summary>
    ''' Same flow as createlayer, but the new layer's colour is built from the colour index sehao
    ''' instead of RGB values.
    ''' </summary>
    Public Function createlayer1(ByVal tcm As String, ByVal sehao As Integer) As ObjectId

        Dim acCurDb As Database = HostApplicationServices.WorkingDatabase
        Using myT As Transaction = acCurDb.TransactionManager.StartOpenCloseTransaction()
            Dim acLyrTbl As LayerTable = DirectCast(myT.GetObject(acCurDb.LayerTableId, OpenMode.ForWrite), LayerTable)
            Dim layid As ObjectId
            Try
                If acLyrTbl.Has(tcm) = False Then
                    Dim acLyrTblRec As New LayerTableRecord()

                    acLyrTblRec.Name = tcm
                    Dim tyc As Color
                    tyc = Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByLayer, sehao)
                    acLyrTblRec.Color = tyc

                    layid = acLyrTbl.Add(acLyrTblRec)

                    ' Append the new layer to the Layer table and the transaction

                    myT.AddNewlyCreatedDBObject(acLyrTblRec, True)
                Else
                    layid = acLyrTbl(tcm)
                End If
            Catch ex As System.Exception
                Dim ex1 As String = ex.Message
                Return ObjectId.Null
            End Try

            myT.Commit()
            Return layid
        End Using
    End Function
    '根据施工证号码计算施工证的号码
    Public Function CalculateSerialNumber(ByVal sqh As String) As String
        ' Expects sqh to hold four numeric groups at characters 1–4, 6–9 and 11–14 and in the last
        ' four characters, as in "1234-5678-9012-3456". Each group converts implicitly to Integer,
        ' so a non-numeric group throws.
        Dim y1 As Integer = Left(sqh, 4)
        Dim y2 As Integer = Mid(sqh, 6, 4)
        Dim y3 As Integer = Mid(sqh, 11, 4)
        Dim m1 As Integer = Right(sqh, 4)
        Dim y4 As Integer
        Dim m2 As Integer
        Dim m3 As Integer
        Dim m4 As Integer
        ' y4, m2, m3 and m4 keep the original group values. y1 is overwritten before y2 is
        ' computed, and y2 before m1, so the formulas read these copies instead.
        y4 = Left(sqh, 4)
        m2 = Mid(sqh, 6, 4)
        m3 = Mid(sqh, 11, 4)
        m4 = Right(sqh, 4)
        ' Each group gains the floor of a sum built from itself and another group's last two
        ' digits, plus a fixed constant. For the sample above: (1234 + 4567) / 1000 = 5.801, 12 ×
        ' 10 = 120 and 1234 / 10 = 123.4, which sum to 249.201; Int gives 249, so y1 = 1234 + 249
        ' + 1265 = 2748.
        y1 = y1 + Int((y1 + 4567) / 1000 + (m3 Mod 100) * 10 + (y1 / 10)) + 1265
        y2 = y2 + Int((y2 + 1234) / 1000 + (y4 Mod 100) * 10 + (y2 / 10)) + 1325
        y3 = y3 + Int((y3 + 3456) / 1000 + (m4 Mod 100) * 10 + (y3 / 10)) + 1125
        m1 = m1 + Int((m1 + 2345) / 1000 + (m2 Mod 100) * 10 + (m1 / 10)) + 1225
        ' The four results are joined with hyphens, and a group can come out longer than four
        ' digits.
        CalculateSerialNumber = y1 & "-" & y2 & "-" & y3 & "-" & m1
    End Function
    ''' <summary>
    ''' Maps a 1-based index to a two-letter subtype code, 1 to "JS" through 34 to "BM". Any index
    ''' outside 1–34 keeps the initial "JS". The codes appear in the same groups that Getdalei uses
    ''' for categories.
    ''' </summary>
    Public Function GetPipeTypeCode(ByVal GXXH As Integer) As String
        Dim strzilei As String = "JS"
        If GXXH = 1 Then
            strzilei = "JS"
        ElseIf GXXH = 2 Then
            strzilei = "ZS"
        ElseIf GXXH = 3 Then
            strzilei = "OS"
        ElseIf GXXH = 4 Then
            strzilei = "HS"
        ElseIf GXXH = 5 Then
            strzilei = "YS"
        ElseIf GXXH = 6 Then
            strzilei = "WS"
        ElseIf GXXH = 7 Then
            strzilei = "AS"
        ElseIf GXXH = 8 Then
            strzilei = "GD"
        ElseIf GXXH = 9 Then
            strzilei = "SD"
        ElseIf GXXH = 10 Then
            strzilei = "FD"
        ElseIf GXXH = 11 Then
            strzilei = "LD"
        ElseIf GXXH = 12 Then
            strzilei = "ZX"
        ElseIf GXXH = 13 Then
            strzilei = "QD"

        ElseIf GXXH = 14 Then
            strzilei = "MQ"
        ElseIf GXXH = 15 Then
            strzilei = "YQ"
        ElseIf GXXH = 16 Then
            strzilei = "TQ"
        ElseIf GXXH = 17 Then
            strzilei = "DX"
        ElseIf GXXH = 18 Then
            strzilei = "YD"
        ElseIf GXXH = 19 Then
            strzilei = "LT"
        ElseIf GXXH = 20 Then
            strzilei = "TV"
        ElseIf GXXH = 21 Then
            strzilei = "GB"
        ElseIf GXXH = 22 Then
            strzilei = "EX"
        ElseIf GXXH = 23 Then
            strzilei = "JX"
        ElseIf GXXH = 24 Then
            strzilei = "JT"
        ElseIf GXXH = 25 Then
            strzilei = "KX"
        ElseIf GXXH = 26 Then
            strzilei = "SZ"
        ElseIf GXXH = 27 Then
            strzilei = "QT"


        ElseIf GXXH = 28 Then
            strzilei = "SY"
        ElseIf GXXH = 29 Then
            strzilei = "RL"
        ElseIf GXXH = 30 Then
            strzilei = "DQ"
        ElseIf GXXH = 31 Then
            strzilei = "FS"
        ElseIf GXXH = 32 Then
            strzilei = "QG"


        ElseIf GXXH = 33 Then
            strzilei = "ZH"

        ElseIf GXXH = 34 Then
            strzilei = "BM"
        End If
        GetPipeTypeCode = strzilei
    End Function
    ''' <summary>
    ''' Intersects segment (X1,Y1)–(X2,Y2) with segment (X3,Y3)–(x4,y4) and returns the point as
    ''' Str(X) + "," + Str(Y). It returns "" when the point falls outside either segment's extent or
    ''' a runtime error occurs. Str puts a leading space before non-negative numbers, so callers
    ''' parse the result with CDbl, as GetIntersection does.
    ''' </summary>
    Public Function JIAODIAN(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal X3 As Double, ByVal Y3 As Double, ByVal x4 As Double, ByVal y4 As Double) As String
        On Error GoTo 100
        Dim X As Double = 0
        Dim Y As Double = 0

        ' The second segment is horizontal, so Y is known and X comes from the first segment's
        ' line at that Y. The eight tests after it reject a point beyond either segment's X or Y
        ' range; because they use strict comparisons, a point exactly on an endpoint is accepted.
        If y4 = Y3 Then
            Y = y4
            X = X1 + (X2 - X1) * (Y - Y1) / (Y2 - Y1)
            If X > X1 And X > X2 Then GoTo 1
            If X < X1 And X < X2 Then GoTo 1
            If Y > Y1 And Y > Y2 Then GoTo 1
            If Y < Y1 And Y < Y2 Then GoTo 1
            If X > X3 And X > x4 Then GoTo 1
            If X < X3 And X < x4 Then GoTo 1
            If Y > Y3 And Y > y4 Then GoTo 1
            If Y < Y3 And Y < y4 Then GoTo 1

            JIAODIAN = Str(X) + "," + Str(Y)
            GoTo 200
        End If
        ' Same as above with the roles swapped: the first segment is horizontal and X is taken
        ' from the second segment's line.
        If Y2 = Y1 Then
            Y = Y2
            X = X3 + (x4 - X3) * (Y - Y3) / (y4 - Y3)
            If X > X1 And X > X2 Then GoTo 1
            If X < X1 And X < X2 Then GoTo 1
            If Y > Y1 And Y > Y2 Then GoTo 1
            If Y < Y1 And Y < Y2 Then GoTo 1
            If X > X3 And X > x4 Then GoTo 1
            If X < X3 And X < x4 Then GoTo 1
            If Y > Y3 And Y > y4 Then GoTo 1
            If Y < Y3 And Y < y4 Then GoTo 1
            JIAODIAN = Str(X) + "," + Str(Y)
            GoTo 200
        End If

        ' Vertical segments are handled next: X is known, so Y comes from the other segment. The
        ' general formula below divides by both segments' Y spans, which is why the horizontal
        ' cases were handled first.
        If x4 = X3 Then
            X = x4
            Y = Y1 + (Y2 - Y1) * (X - X1) / (X2 - X1)
            If X > X1 And X > X2 Then GoTo 1
            If X < X1 And X < X2 Then GoTo 1
            If Y > Y1 And Y > Y2 Then GoTo 1
            If Y < Y1 And Y < Y2 Then GoTo 1
            If X > X3 And X > x4 Then GoTo 1
            If X < X3 And X < x4 Then GoTo 1
            If Y > Y3 And Y > y4 Then GoTo 1
            If Y < Y3 And Y < y4 Then GoTo 1
            JIAODIAN = Str(X) + "," + Str(Y)
            GoTo 200
        End If
        If X2 = X1 Then
            X = X2
            Y = Y3 + (y4 - Y3) * (X - X3) / (x4 - X3)
            If X > X1 And X > X2 Then GoTo 1
            If X < X1 And X < X2 Then GoTo 1
            If Y > Y1 And Y > Y2 Then GoTo 1
            If Y < Y1 And Y < Y2 Then GoTo 1
            If X > X3 And X > x4 Then GoTo 1
            If X < X3 And X < x4 Then GoTo 1
            If Y > Y3 And Y > y4 Then GoTo 1
            If Y < Y3 And Y < y4 Then GoTo 1
            JIAODIAN = Str(X) + "," + Str(Y)
            GoTo 200
        End If
        ' General case: each line is written as X in terms of Y, and Y is solved where the two
        ' lines meet. Example: (0,0)–(10,10) against (0,10)–(10,0) gives numerator 10 and
        ' denominator 1 − (−1) = 2, so Y = 5; X = 0 + 10 × 5 / 10 = 5, and the result is " 5, 5".
        Y = (X3 - X1 - (x4 - X3) * Y3 / (y4 - Y3) + (X2 - X1) * Y1 / (Y2 - Y1)) / ((X2 - X1) / (Y2 - Y1) - (x4 - X3) / (y4 - Y3))
        X = X1 + (X2 - X1) * (Y - Y1) / (Y2 - Y1)
        If X > X1 And X > X2 Then GoTo 100
        If X < X1 And X < X2 Then GoTo 100
        If Y > Y1 And Y > Y2 Then GoTo 100
        If Y < Y1 And Y < Y2 Then GoTo 100
        If X > X3 And X > x4 Then GoTo 100
        If X < X3 And X < x4 Then GoTo 100
        If Y > Y3 And Y > y4 Then GoTo 100
        If Y < Y3 And Y < y4 Then GoTo 100

        JIAODIAN = Str(X) + "," + Str(Y)
        GoTo 200
1:
100:
        ' Labels 1 and 100 mark the same line, so every rejection and any error caught by On Error
        ' GoTo 100 returns the empty string.
        JIAODIAN = ""
200:
    End Function
    ''' <summary>
    ''' Groups a two-letter subtype code, case-insensitively, into its category code: GS, PS, DL,
    ''' RQ, TX or GY. Codes outside these lists, including ZH and BM, come back exactly as passed
    ''' and are not upper-cased. ConvertNewPointCode and GetManholeCode rely on ZH and BM passing
    ''' through this way.
    ''' </summary>
    Public Function Getdalei(ByVal zilei As String) As String
        Dim dalei As String = zilei.ToUpper()
        Select Case dalei
            Case "JS", "ZS", "OS"
                Return "GS"
            Case "HS", "WS", "YS", "AS"
                Return "PS"
            Case "GD", "SD", "FD", "LD", "ZX", "QD"
                Return "DL"
            Case "MQ", "YQ", "TQ"
                Return "RQ"
            Case "DX", "YD", "LT", "TV", "GB", "EX", "JX", "JT", "KX", "SZ", "QT"
                Return "TX"
            Case "SY", "RL", "DQ", "FS", "QG"
                Return "GY"
        End Select
        Return zilei
    End Function

    ''' <summary>
    ''' Turns off every layer of the active document whose name equals tcname under the = operator
    ''' and returns "ok", or "no" if anything throws. A name that matches no layer still returns
    ''' "ok". Each layer record is opened for write during the scan, not only the matching one.
    ''' </summary>
    Public Function closelayer(ByVal tcname As String) As String
        Try
            Dim opendoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim ed As Editor = opendoc.Editor
            Dim tardb As Database = opendoc.Database
            Using transaction As Transaction = tardb.TransactionManager.StartTransaction
                Dim layertable As LayerTable = _
                        transaction.GetObject(tardb.LayerTableId, OpenMode.ForWrite)
                Dim layerid As ObjectId
                Dim layername As LayerTableRecord
                For Each layerid In layertable
                    layername = transaction.GetObject(layerid, OpenMode.ForWrite)
                    If layername.Name.ToString = tcname Then
                        layername.IsOff = True
                    End If
                Next
                transaction.Commit()
            End Using
            Return "ok"
        Catch ex As System.Exception
            Return "no"
        End Try
    End Function
    ''' <summary>
    ''' Counterpart of closelayer: clears IsOff on layers named tcname, with the same "ok"/"no"
    ''' results.
    ''' </summary>
    Public Function openlayer(ByVal tcname As String) As String
        Try
            Dim opendoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim ed As Editor = opendoc.Editor
            Dim tardb As Database = opendoc.Database
            Using transaction As Transaction = tardb.TransactionManager.StartTransaction
                Dim layertable As LayerTable = _
                        transaction.GetObject(tardb.LayerTableId, OpenMode.ForWrite)
                Dim layerid As ObjectId
                Dim layername As LayerTableRecord
                For Each layerid In layertable
                    layername = transaction.GetObject(layerid, OpenMode.ForWrite)
                    If layername.Name.ToString = tcname Then
                        layername.IsOff = False
                    End If
                Next
                transaction.Commit()
            End Using
            Return "ok"
        Catch ex As System.Exception
            Return "no"
        End Try

    End Function
    ''' <summary>
    ''' Returns the angle in radians, between 0 and π, between the rays from (x0,y0) to (x1,y1) and
    ''' to (x2,y2). Each ray is first turned into a bearing measured clockwise from the +Y axis in
    ''' the range 0 to 2π. The two bearings are then subtracted, and the difference is folded so
    ''' that the smaller angle is returned.
    ''' </summary>
    Public Function GetIncludedAngle(ByVal x0 As Double, ByVal y0 As Double, _
                        ByVal x1 As Double, ByVal y1 As Double, _
                        ByVal x2 As Double, ByVal y2 As Double) As Double
        Dim a1 As Double = 0
        Dim a2 As Double = 0
        ' Quadrant branches: lower right gives π − atan, lower left gives π + atan, and upper left
        ' gives 2π − atan, where atan is the ray's angle away from the Y axis.
        If x1 >= x0 And y1 < y0 Then
            a1 = Math.PI - Math.Atan(Math.Abs((x0 - x1) / Math.Abs(y0 - y1)))
        ElseIf x1 < x0 And y1 < y0 Then
            a1 = Math.PI + Math.Atan(Math.Abs((x0 - x1) / Math.Abs(y0 - y1)))
        ElseIf x1 < x0 And y1 >= y0 Then
            a1 = 2 * Math.PI - Math.Atan(Math.Abs((x0 - x1) / Math.Abs(y0 - y1)))
        Else
            ' Upper-right case, including y1 = y0. There a non-zero dx divided by 0 gives
            ' infinity, and Atan returns π/2, so a ray along +X gets bearing π/2 without a special
            ' branch.
            a1 = Math.Atan(Math.Abs((x0 - x1) / Math.Abs(y0 - y1)))
        End If
        If x2 >= x0 And y2 < y0 Then
            a2 = Math.PI - Math.Atan(Math.Abs((x0 - x2) / Math.Abs(y0 - y2)))
        ElseIf x2 < x0 And y2 < y0 Then
            a2 = Math.PI + Math.Atan(Math.Abs((x0 - x2) / Math.Abs(y0 - y2)))
        ElseIf x2 < x0 And y2 >= y0 Then
            a2 = 2 * Math.PI - Math.Atan(Math.Abs((x0 - x2) / Math.Abs(y0 - y2)))
        Else
            a2 = Math.Atan(Math.Abs((x0 - x2) / Math.Abs(y0 - y2)))
        End If
        ' Example: rays to (1,1) and (−1,1) from the origin have bearings π/4 and 7π/4. The
        ' difference 3π/2 exceeds π, so 2π − 3π/2 = π/2 is returned.
        Dim a As Double = Math.Abs(a1 - a2)
        If a > Math.PI Then
            a = 2 * Math.PI - a
        End If
        GetIncludedAngle = a
    End Function
    '四舍五入保留指定位小数
    Public Function Round(ByVal d As Double, ByVal c As Integer) As Double
        ' Rounds d to c decimals, with a trailing 5 rounded away from zero. Math.Round alone
        ' rounds half to even and works on the binary value, so the digit text is inspected
        ' instead. When the digit just after the kept ones is 5, d is first moved 10^-(c+1) away
        ' from zero. Example: d = 2.345, c = 2: the digit is "5", delta is 0.001, d becomes 2.346,
        ' and the result is 2.35. A negative c returns d unchanged.
        If c >= 0 Then
            Dim numStr As String = d.ToString()
            Dim parts As String() = numStr.Split(".".ToCharArray())
            ' With no fractional part, or no more decimals than c, there is nothing to round, so d
            ' is returned as it is.
            If parts.Length = 1 Then
                Return d
            End If
            Dim intPart As String = parts(0)
            Dim decPart As String = parts(1)
            If decPart.Length <= c Then
                Return d
            End If
            Dim digit As String = decPart.Substring(c, 1)
            If digit = "5" Then
                ' delta starts at 0.1 and is divided by 10 c times, giving 10^-(c+1), one unit in
                ' the first dropped place.
                Dim delta As Double = 0.1
                For i As Integer = 0 To c - 1
                    delta = delta / 10
                Next
                If d > 0 Then
                    d = d + delta
                Else
                    d = d - delta
                End If
                Return Math.Round(d, c)
            End If
            Return Math.Round(d, c)
        End If
        Return d
    End Function
    ''' <summary>
    ''' Returns the Chinese name for a two-letter subtype code. The cases cover the same 34 codes
    ''' GetPipeTypeCode produces, matched case-sensitively, and any other value is returned
    ''' unchanged.
    ''' </summary>
    Public Function GetCNName(ByVal tp As String) As String
        Dim name As String = tp
        Select Case tp
            Case "JS"
                name = "给水"
            Case "ZS"
                name = "再生水"
            Case "OS"
                name = "原水"
            Case "HS"
                name = "雨污合流"
            Case "YS"
                name = "雨水"
            Case "WS"
                name = "污水"
            Case "AS"
                name = "暗渠化河道"
            Case "GD"
                name = "供电"
            Case "SD"
                name = "输电"
            Case "FD"
                name = "发电"
            Case "LD"
                name = "路灯"
            Case "ZX"
                name = "直流专用线路"
            Case "QD"
                name = "其他电力"
            Case "MQ"
                name = "煤气"
            Case "YQ"
                name = "液化气"
            Case "TQ"
                name = "天然气"
            Case "DX"
                name = "电信"
            Case "YD"
                name = "移动"
            Case "LT"
                name = "联通"
            Case "TV"
                name = "有线电视"
            Case "GB"
                name = "广播"
            Case "EX"
                name = "电力通讯"
            Case "JX"
                name = "军用光缆"
            Case "JT"
                name = "交通信号"
            Case "KX"
                name = "监控信号"
            Case "SZ"
                name = "市政信息管道"
            Case "QT"
                name = "其他通讯"
            Case "SY"
                name = "输油"
            Case "RL"
                name = "热力"
            Case "DQ"
                name = "氮气"
            Case "FS"
                name = "废水"
            Case "QG"
                name = "其他工业"
            Case "ZH"
                name = "综合管沟"
            Case "BM"
                name = "不明"
        End Select
        Return name
    End Function
    '创建带属性的块
    Public Function createblockwithattributes() As ObjectId
        ' Builds block "rmnum": a closed 36 by 12 rectangle centered on (0,0), with its base
        ' point at the upper-left corner (-18,6), plus three middle-centered attribute
        ' definitions of height 8. Returns ObjectId.Null when the block table already holds
        ' "rmnum".
        Dim blockId As ObjectId
        Dim db As Database = HostApplicationServices.WorkingDatabase
        blockId = ObjectId.Null
        ' The record is built before the transaction touches the block table. The entities
        ' appended to it become part of the definition only when bt.Add runs further down.
        Dim btr As New BlockTableRecord()
        btr.Name = "rmnum"
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim attNo As AttributeDefinition
            Dim attFeature As AttributeDefinition
            Dim attSubsid As AttributeDefinition
            Dim bt As BlockTable
            Dim pline As Polyline2d
            Dim pts As New Point3dCollection()
            pts.Add(New Point3d(-18, -6, 0))
            pts.Add(New Point3d(18, -6, 0))
            pts.Add(New Point3d(18, 6, 0))
            pts.Add(New Point3d(-18, 6, 0))
            ' Arguments are elevation 0, closed True, zero start and end widths and no bulges,
            ' giving a closed four-corner outline.
            pline = New Polyline2d(Poly2dType.SimplePoly, pts, 0, True, 0, 0, Nothing)
            btr.Origin = pts(3)
            btr.AppendEntity(pline)

            attNo = New AttributeDefinition()
            attNo.Position = New Point3d(0, 0, 0)
            attNo.Height = 8
            attNo.Rotation = 0
            attNo.HorizontalMode = TextHorizontalMode.TextMid
            attNo.VerticalMode = TextVerticalMode.TextVerticalMid
            attNo.Prompt = "管线点编号"
            ' Tag identifies the attribute in each block reference, Prompt is shown when
            ' inserting, and TextString is the default value.
            attNo.TextString = "JS151"
            attNo.Tag = "管线点号"
            attNo.Invisible = False
            attNo.Verifiable = False
            attNo.Preset = False
            attNo.Constant = False
            btr.Origin = pts(3)
            btr.AppendEntity(attNo)

            attFeature = New AttributeDefinition()
            attFeature.Position = New Point3d(0, 0, 0)
            attFeature.Height = 8
            attFeature.Rotation = 0
            attFeature.HorizontalMode = TextHorizontalMode.TextMid
            attFeature.VerticalMode = TextVerticalMode.TextVerticalMid
            attFeature.Prompt = "管线点特征"
            attFeature.TextString = "三通"
            attFeature.Tag = "点特征"
            attFeature.Invisible = False
            attFeature.Verifiable = False
            attFeature.Preset = False
            attFeature.Constant = False
            btr.Origin = pts(3)
            btr.AppendEntity(attFeature)

            attSubsid = New AttributeDefinition()
            attSubsid.Position = New Point3d(0, 0, 0)
            attSubsid.Height = 8
            attSubsid.Rotation = 0
            attSubsid.HorizontalMode = TextHorizontalMode.TextMid
            attSubsid.VerticalMode = TextVerticalMode.TextVerticalMid
            attSubsid.Prompt = "管线点附属物"
            attSubsid.TextString = "检查井"
            attSubsid.Tag = "附属物"
            attSubsid.Invisible = False
            attSubsid.Verifiable = False
            attSubsid.Preset = False
            attSubsid.Constant = False
            btr.Origin = pts(3)
            btr.AppendEntity(attSubsid)

            bt = tr.GetObject(db.BlockTableId, OpenMode.ForWrite)
            ' If "rmnum" is already defined, the Using block ends without Commit, so nothing is
            ' written to the database.
            If Not bt.Has("rmnum") Then
                blockId = bt.Add(btr)
                tr.AddNewlyCreatedDBObject(btr, True)
                tr.Commit()
            End If
        End Using
        Return blockId
    End Function
    '旧点号转换为新点号
    Public Function ConvertOldPointCode(ByVal oldDH As String) As String
        ' Rebuilds an old point number as category digit + subtype code + extra subtype letters +
        ' prefix letter + six-digit number + suffix. The category comes from the first of J, Y, W,
        ' L, D, R or G met scanning left to right, giving 1–7 and JS, YS, WS, GD, DX, TQ or SY.
        ' Example: "AJ12-1" yields "1JSA000012-1". Any parse failure returns "".
        Dim result As String = ""
        Try
            Dim mainPart As String
            Dim chars As Char()
            Dim daleiCode As String
            Dim suffix As String
            ' Everything from the first hyphen onward is kept verbatim as the suffix. Without a
            ' hyphen, the suffix is empty.
            Dim pos As Integer = oldDH.IndexOf("-")
            mainPart = oldDH
            suffix = ""
            If pos <> -1 Then
                mainPart = oldDH.Substring(0, pos)
                suffix = oldDH.Substring(pos, oldDH.Length - mainPart.Length)
            End If
            daleiCode = "1"
            Dim subType As String
            Dim i As Integer
            Dim j As Integer
            Dim numPart As String
            Dim prefix As String
            Dim num As Integer
            Dim zilei As String = "BM"
            j = 0
            chars = mainPart.ToCharArray()
            For j = 0 To mainPart.Length - 1
                Dim ch As Char = chars(j)
                If ch = "J"c Then
                    zilei = "JS"
                    daleiCode = "1"
                    Exit For
                End If
                If ch = "Y"c Then
                    zilei = "YS"
                    daleiCode = "2"
                    Exit For
                End If
                If ch = "W"c Then
                    zilei = "WS"
                    daleiCode = "3"
                    Exit For
                End If
                If ch = "L"c Then
                    zilei = "GD"
                    daleiCode = "4"
                    Exit For
                End If
                If ch = "D"c Then
                    zilei = "DX"
                    daleiCode = "5"
                    Exit For
                End If
                If ch = "R"c Then
                    zilei = "TQ"
                    daleiCode = "6"
                    Exit For
                End If
                If ch = "G"c Then
                    zilei = "SY"
                    daleiCode = "7"
                    Exit For
                End If
            Next
            prefix = ""
            ' Only the single character just before the type letter becomes the prefix, and
            ' characters further left are dropped. When the type letter comes first, there is no
            ' prefix.
            If j > 0 Then
                prefix = chars(j - 1).ToString()
            End If
            subType = ""
            i = j + 1
            ' Collects non-digit characters after the type letter into subType up to the first
            ' digit, leaving i at that digit for the Substring below. The test ch > "/" And ch <
            ' ":" is the character range '0' to '9'.
            For i = j + 1 To mainPart.Length - 1
                Dim ch As Char = chars(i)
                If ch > "/"c AndAlso ch < ":"c Then
                    Exit For
                End If
                subType &= ch.ToString()
            Next
            ' An L type whose extra letters start with D becomes LD, and that D is removed. For
            ' example, "LD5" gives daleiCode 4, LD, no extra letters, and "4LD000005".
            If zilei = "GD" AndAlso subType.Length > 0 AndAlso subType.Substring(0, 1) = "D" Then
                zilei = "LD"
                subType = subType.Substring(1)
            End If
            numPart = ""
            ' If no type letter was found, j equals mainPart.Length and i points past the end, so
            ' Substring throws and the result stays "". A tail that is not a number fails the same
            ' way in Convert.ToInt32.
            numPart = mainPart.Substring(i)
            num = Convert.ToInt32(numPart)
            ' "000000" pads to six digits, and values above 999999 simply print with more digits.
            numPart = num.ToString("000000")
            result = daleiCode & zilei & subType & prefix & numPart & suffix
        Catch ex As System.Exception
        End Try
        Return result
    End Function
    '点号按新规则转换
    Public Function ConvertNewPointCode(ByVal dh As String, ByVal zilei As String) As String
        ' Builds the new-style number from dh and its subtype zilei. The category digit comes from
        ' Getdalei: GS 1, PS 2, DL 3, RQ 4, TX 5, GY 6, ZH 7, anything else 8. Then follow zilei,
        ' the letters after it in dh, the character before it, the number padded to six digits,
        ' and the hyphen suffix. These digits are not those of ConvertOldPointCode: GD gives 3
        ' here but 4 there.
        Dim result As String = ""
        Try
            Dim dalei As String
            Dim mainPart As String
            Dim chars As Char()
            Dim daleiCode As String
            Dim suffix As String
            Dim pos As Integer = dh.IndexOf("-")
            mainPart = dh
            suffix = ""
            If pos <> -1 Then
                mainPart = dh.Substring(0, pos)
                suffix = dh.Substring(pos, dh.Length - mainPart.Length)
            End If
            dalei = Getdalei(zilei)
            If dalei = "GS" Then
                daleiCode = "1"
            ElseIf dalei = "PS" Then
                daleiCode = "2"
            ElseIf dalei = "DL" Then
                daleiCode = "3"
            ElseIf dalei = "RQ" Then
                daleiCode = "4"
            ElseIf dalei = "TX" Then
                daleiCode = "5"
            ElseIf dalei = "GY" Then
                daleiCode = "6"
            ElseIf dalei = "ZH" Then
                daleiCode = "7"
            Else
                daleiCode = "8"
            End If
            Dim subType As String
            Dim i As Integer
            Dim k As Integer = 0
            chars = mainPart.ToCharArray()
            Dim numPart As String
            Dim prefix As String
            Dim idx As Integer
            Dim num As Integer
            For k = 0 To mainPart.Length - 1
                Dim ch As Char = chars(mainPart.Length - k - 1)
                If ch > "@"c AndAlso ch < "{"c Then
                    Exit For
                End If
            Next
            prefix = ""
            ' zilei is searched for in dh. The single character just before its first occurrence
            ' becomes the prefix, and a match at position 0 gives no prefix.
            idx = dh.IndexOf(zilei)
            If idx > 0 Then
                prefix = chars(idx - 1).ToString()
            End If
            subType = ""
            ' When zilei is found, scanning starts two characters after it, on the assumption of a
            ' two-letter code. When it is not found, every leading non-digit character of mainPart
            ' becomes subType.
            i = idx + 2
            If idx <> -1 Then
                For i = idx + 2 To mainPart.Length - 1
                    Dim ch As Char = chars(i)
                    If ch > "/"c AndAlso ch < ":"c Then
                        Exit For
                    End If
                    subType &= ch.ToString()
                Next
            Else
                For i = 0 To mainPart.Length - 1
                    Dim ch As Char = chars(i)
                    If ch > "/"c AndAlso ch < ":"c Then
                        Exit For
                    End If
                    subType &= ch.ToString()
                Next
            End If
            numPart = ""
            ' i is left at the first digit, or at the end if none. Examples: "AJS12" with "JS"
            ' gives "1JSA000012", and "J7" with "JS" gives "1JSJ000007". A code that ends the
            ' string leaves an empty tail, Convert.ToInt32 throws, and "" is returned.
            numPart = mainPart.Substring(i)
            num = Convert.ToInt32(numPart)
            numPart = num.ToString("000000")
            result = daleiCode & zilei & subType & prefix & numPart & suffix
        Catch ex As System.Exception
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Guesses a subtype from letters anywhere in dh after upper-casing, testing J, Y, W, LD, L, D,
    ''' R and G in that order. The first hit wins, so "YLD3" gives "YS" while "LD3" gives "LD". No
    ''' hit gives "BM".
    ''' </summary>
    Public Function GetNewType(ByVal dh As String) As String
        Dim upperDh As String
        Dim tp As String = "BM"
        upperDh = dh.ToUpper()
        If upperDh.Contains("J") Then
            tp = "JS"
        ElseIf upperDh.Contains("Y") Then
            tp = "YS"
        ElseIf upperDh.Contains("W") Then
            tp = "WS"
        ElseIf upperDh.Contains("LD") Then
            tp = "LD"
        ElseIf upperDh.Contains("L") Then
            tp = "GD"
        ElseIf upperDh.Contains("D") Then
            tp = "DX"
        ElseIf upperDh.Contains("R") Then
            tp = "TQ"
        ElseIf upperDh.Contains("G") Then
            tp = "SY"
        End If
        Return tp
    End Function
    '材质代码转名称
    Public Function GetMaterial(ByVal v As String, ByVal dalei As String) As String
        ' Looks up material code v in the table for category dalei: GS, PS, RQ, DL, TX or GY. The
        ' same code means different materials in different categories; "1" is 钢塑复合 under GS but 砼
        ' under PS. Unknown codes or categories return v.
        Dim name As String
        If dalei = "GS" Then
            Select Case v
                Case "1"
                    name = "钢塑复合"
                Case "2"
                    name = "铝塑复合"
                Case "3"
                    name = "玻璃钢夹沙"
                Case "4"
                    name = "钢"
                Case "5"
                    name = "灰口铸铁"
                Case "6"
                    name = "球墨铸铁"
                Case "7"
                    name = "自应力混泥土"
                Case "8"
                    name = "预应力混泥土"
                Case "9"
                    name = "热镀锌钢"
                Case "10"
                    name = "不锈钢"
                Case "11"
                    name = "PVC"
                Case "12"
                    name = "PPR"
                Case "13"
                    name = "PE"
                Case "14"
                    name = "塑胶"
                Case "15"
                    name = "铁"
                Case "16"
                    name = "其它"
                Case Else
                    name = v
            End Select
        ElseIf dalei = "PS" Then
            Select Case v
                Case "1"
                    name = "砼"
                Case "2"
                    name = "PVC"
                Case "3"
                    name = "砖"
                Case "4"
                    name = "钢"
                Case "5"
                    name = "铸铁"
                Case "6"
                    name = "玻璃钢"
                Case "7"
                    name = "塑料"
                Case "8"
                    name = "陶瓷"
                Case "9"
                    name = "塑胶"
                Case "10"
                    name = "铁"
                Case "11"
                    name = "其它"
                Case Else
                    name = v
            End Select
        ElseIf dalei = "RQ" Then
            Select Case v
                Case "1"
                    name = "钢"
                Case "2"
                    name = "钢骨架"
                Case "3"
                    name = "灰口铸铁"
                Case "4"
                    name = "PE"
                Case "5"
                    name = "塑胶"
                Case "6"
                    name = "其它"
                Case Else
                    name = v
            End Select
        ElseIf dalei = "DL" Then
            Select Case v
                Case "1"
                    name = "砼"
                Case "2"
                    name = "PVC"
                Case "3"
                    name = "砖"
                Case "4"
                    name = "钢"
                Case "5"
                    name = "塑胶"
                Case "6"
                    name = "HDPE"
                Case "7"
                    name = "MPP"
                Case "8"
                    name = "其它"
                Case Else
                    name = v
            End Select
        ElseIf dalei = "TX" Then
            Select Case v
                Case "1"
                    name = "灰管"
                Case "2"
                    name = "PVC"
                Case "3"
                    name = "钢套塑"
                Case "4"
                    name = "塑胶"
                Case "5"
                    name = "其它"
                Case Else
                    name = v
            End Select
        ElseIf dalei = "GY" Then
            Select Case v
                Case "1"
                    name = "钢"
                Case "2"
                    name = "PVC"
                Case "3"
                    name = "PE"
                Case "4"
                    name = "塑胶"
                Case "5"
                    name = "铁"
                Case "6"
                    name = "其它"
                Case Else
                    name = v
            End Select
        Else
            name = v
        End If
        Return name
    End Function
    '点特征代码转名称
    Public Function GetFeature(ByVal v As String, ByVal tp As String) As String
        ' Every branch below assigns name, so this initial value is never returned. Unrecognized
        ' codes come back as v itself.
        Dim name As String = "直线点"
        ' tp "D" or "L" uses a shorter table where 3 and 4 mean start and end. Every other tp uses
        ' the table with junction counts at 3–6 and start and end at 7 and 8. So "3" gives 起始点
        ' here but 三通 below.
        If tp = "D" Or tp = "L" Then
            Select Case v
                Case "1"
                    name = "直线点"
                Case "2"
                    name = "拐点"
                Case "3"
                    name = "起始点"
                Case "4"
                    name = "终止点"
                Case "5"
                    name = "非普查区去向"
                Case "0"
                    name = "分支点"
                Case Else
                    name = v
            End Select
        Else
            Select Case v
                Case "1"
                    name = "直线点"
                Case "2"
                    name = "拐点"
                Case "3"
                    name = "三通"
                Case "4"
                    name = "四通"
                Case "5"
                    name = "五通"
                Case "6"
                    name = "多通"
                Case "7"
                    name = "起始点"
                Case "8"
                    name = "终止点"
                Case "9"
                    name = "非普查区去向"
                Case "0"
                    name = "分支点"
                Case Else
                    name = v
            End Select
        End If
        Return name
    End Function
    '旧附属物代码转名称
    Public Function GetOldSubsid(ByVal v As String, ByVal [type] As String) As String
        ' Decodes an old attachment code for the one-letter type. "0" maps to an empty string, and
        ' codes or types outside the tables return v. Y and W share one table, and R and G have
        ' identical tables.
        Dim name As String = v
        If [type] = "J" Then
            Select Case v
                Case "1"
                    name = "检修井"
                Case "2"
                    name = "阀门"
                Case "3"
                    name = "消火栓"
                Case "4"
                    name = "预留口"
                Case "5"
                    name = "水表"
                Case "0"
                    name = ""
            End Select
        ElseIf [type] = "Y" Or [type] = "W" Then
            Select Case v
                Case "1"
                    name = "检查井"
                Case "2"
                    name = "雨篦"
                Case "3"
                    name = "污篦"
                Case "4"
                    name = "预留口"
                Case "5"
                    name = "进出水口"
                Case "0"
                    name = ""
            End Select
        ElseIf [type] = "R" Then
            Select Case v
                Case "1"
                    name = "检修井"
                Case "2"
                    name = "阀门"
                Case "3"
                    name = "出入地"
                Case "4"
                    name = "预留口"
                Case "5"
                    name = "调压箱"
                Case "6"
                    name = "凝水缸"
                Case "0"
                    name = ""
            End Select
        ElseIf [type] = "L" Then
            Select Case v
                Case "1"
                    name = "检修井"
                Case "2"
                    name = "上杆"
                Case "3"
                    name = "出入地"
                Case "4"
                    name = "预留口"
                Case "5"
                    name = "配电箱"
                Case "6"
                    name = "控制柜"
                Case "7"
                    name = "路灯"
                Case "0"
                    name = ""
            End Select
        ElseIf [type] = "D" Then
            Select Case v
                Case "1"
                    name = "电信人孔"
                Case "2"
                    name = "电信手孔"
                Case "3"
                    name = "出入地"
                Case "4"
                    name = "预留口"
                Case "5"
                    name = "接线箱"
                Case "0"
                    name = ""
            End Select
        ElseIf [type] = "G" Then
            Select Case v
                Case "1"
                    name = "检修井"
                Case "2"
                    name = "阀门"
                Case "3"
                    name = "出入地"
                Case "4"
                    name = "预留口"
                Case "5"
                    name = "调压箱"
                Case "6"
                    name = "凝水缸"
                Case "0"
                    name = ""
            End Select
        End If
        Return name
    End Function
    ''' <summary>
    ''' Maps a two-letter layer name, whose second letter is L or T, back to its subtype; for
    ''' example, "RT" gives "TQ". Unknown names give "JS". For each of the seven mapped subtypes,
    ''' GetTypeName(GetLayerName_L(tp)) and GetTypeName(GetLayerName_T(tp)) return tp.
    ''' </summary>
    Public Function GetTypeName(ByVal tcm As String) As String
        Dim tp As String = "JS"
        If tcm = "JL" Or tcm = "JT" Then
            tp = "JS"
        ElseIf tcm = "YL" Or tcm = "YT" Then
            tp = "YS"
        ElseIf tcm = "WL" Or tcm = "WT" Then
            tp = "WS"
        ElseIf tcm = "LL" Or tcm = "LT" Then
            tp = "GD"
        ElseIf tcm = "DL" Or tcm = "DT" Then
            tp = "DX"
        ElseIf tcm = "RL" Or tcm = "RT" Then
            tp = "TQ"
        ElseIf tcm = "GL" Or tcm = "GT" Then
            tp = "SY"
        End If
        Return tp
    End Function
    ''' <summary>
    ''' Gives the layer name ending in L for one of seven subtypes; ChangeLine uses it as the active
    ''' layer before inserting flow blocks. Any other subtype falls back to "JL".
    ''' </summary>
    Public Function GetLayerName_L(ByVal tp As String) As String
        Dim layerName As String = "JL"
        If tp = "JS" Then
            layerName = "JL"
        ElseIf tp = "YS" Then
            layerName = "YL"
        ElseIf tp = "WS" Then
            layerName = "WL"
        ElseIf tp = "GD" Then
            layerName = "LL"
        ElseIf tp = "DX" Then
            layerName = "DL"
        ElseIf tp = "TQ" Then
            layerName = "RL"
        ElseIf tp = "SY" Then
            layerName = "GL"
        End If
        Return layerName
    End Function
    ''' <summary>
    ''' Same mapping as GetLayerName_L but ending in T. Unmapped subtypes get "JT".
    ''' </summary>
    Public Function GetLayerName_T(ByVal tp As String) As String
        Dim layerName As String = "JT"
        If tp = "JS" Then
            layerName = "JT"
        ElseIf tp = "YS" Then
            layerName = "YT"
        ElseIf tp = "WS" Then
            layerName = "WT"
        ElseIf tp = "GD" Then
            layerName = "LT"
        ElseIf tp = "DX" Then
            layerName = "DT"
        ElseIf tp = "TQ" Then
            layerName = "RT"
        ElseIf tp = "SY" Then
            layerName = "GT"
        End If
        Return layerName
    End Function
    '检查点号是否重复
    Public Function cfdh(ByVal dh As String, ByVal dbSource As String) As Boolean
        ' Reports whether table Point in the Access file dbSource has a row whose dh equals the
        ' given value. It tries the ACE provider first and falls back to Jet, returning False if
        ' neither opens. Query errors are swallowed and also give False, so False does not prove
        ' the number is unused.
        Dim cn As New OleDbConnection()
        cn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dbSource
        Try
            cn.Open()
        Catch ex As System.Exception
            cn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbSource
            Try
                cn.Open()
            Catch ex1 As System.Exception
                Return False
            End Try
        End Try
        Try
            Dim adap As OleDbDataAdapter
            Dim dt As System.Data.DataTable
            ' OleDb binds ? placeholders by position, so "@dh" is only a label. If(dh, "") sends
            ' an empty string when dh is Nothing.
            Dim sql As String = "select * from Point where dh = ?"
            adap = New OleDbDataAdapter(sql, cn)
            adap.SelectCommand.Parameters.AddWithValue("@dh", If(dh, ""))
            dt = New System.Data.DataTable()
            adap.Fill(dt)
            If dt.Rows.Count > 0 Then
                Return True
            End If
        Catch ex As System.Exception
        End Try
        Try
            cn.Close()
        Catch ex As System.Exception
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Same check on a connection the caller supplies and owns, and here query errors propagate. If
    ''' conn1 is closed, Fill opens it for the query and closes it again.
    ''' </summary>
    Public Function cfdh(ByVal dh As String, ByVal conn1 As OleDbConnection) As Boolean
        Dim adap As OleDbDataAdapter
        Dim dt As System.Data.DataTable
        Dim sql As String = "select * from Point where dh = ?"
        adap = New OleDbDataAdapter(sql, conn1)
        adap.SelectCommand.Parameters.AddWithValue("@dh", If(dh, ""))
        dt = New System.Data.DataTable()
        adap.Fill(dt)
        If dt.Rows.Count > 0 Then
            Return True
        End If
        Return False
    End Function
    '取得点的符号名
    Public Function GetManholeCode(ByVal dalei As String, ByVal zilei As String, ByVal fsw As String, ByVal dtz As String, ByVal conn1 As OleDbConnection) As String
        ' Chooses the symbol name for a point. Drainage (PS) points whose attachment is 检查井 or one
        ' of several other well kinds get PS_YSJ, PS_WSJ or PS_JCJ by subtype. Otherwise the
        ' attachment is looked up in gxdfsw for the category, then the feature in gxddtz, and the
        ' FHM of the first matching row is used. If nothing matches, the result is the category
        ' plus "_TCD", or "QT_TCD" for ZH and BM.
        Dim fhm As String = ""
        If fsw = "检查井" AndAlso dalei = "PS" Then
            If zilei = "YS" Then
                fhm = "PS_YSJ"
            ElseIf zilei = "WS" Then
                fhm = "PS_WSJ"
            Else
                fhm = "PS_JCJ"
            End If
        ElseIf (fsw = "沉泥井" OrElse fsw = "溢流井" OrElse fsw = "倒虹井" OrElse fsw = "泵井" OrElse fsw = "连接暗井") AndAlso dalei = "PS" Then
            If zilei = "YS" Then
                fhm = "PS_YSJ"
            ElseIf zilei = "WS" Then
                fhm = "PS_WSJ"
            Else
                fhm = "PS_JCJ"
            End If
        Else
            Dim adap As OleDbDataAdapter
            Dim dt As System.Data.DataTable
            Dim sql As String
            sql = "select * from gxdfsw where GXZL = ? and fsw = ?"
            adap = New OleDbDataAdapter(sql, conn1)
            ' The AddWithValue calls must stay in the order of the ? placeholders, since OleDb
            ' matches parameters by position, not by name.
            adap.SelectCommand.Parameters.AddWithValue("@GXZL", If(dalei, ""))
            adap.SelectCommand.Parameters.AddWithValue("@fsw", If(fsw, ""))
            dt = New System.Data.DataTable()
            adap.Fill(dt)
            If dt.Rows.Count > 0 Then
                Dim fswCode As String = dt.Rows(0)("FHM").ToString()
                fhm = fswCode
            Else
                ' The point-feature table is consulted only when no attachment row exists for this
                ' category.
                sql = "select * from gxddtz where GXZL = ? and DTZ = ?"
                adap = New OleDbDataAdapter(sql, conn1)
                adap.SelectCommand.Parameters.AddWithValue("@GXZL", If(dalei, ""))
                adap.SelectCommand.Parameters.AddWithValue("@DTZ", If(dtz, ""))
                dt = New System.Data.DataTable()
                adap.Fill(dt)
                If dt.Rows.Count > 0 Then
                    Dim dtzCode As String = dt.Rows(0)("FHM").ToString()
                    fhm = dtzCode
                End If
            End If
        End If
        ' Also reached when a matching row holds an empty FHM, because the test is on the
        ' resulting string.
        If fhm = "" Then
            If dalei = "ZH" OrElse dalei = "BM" Then
                fhm = "QT_TCD"
            Else
                fhm = dalei & "_TCD"
            End If
        End If
        Return fhm
    End Function
    '字段别名转字段名
    Public Function GetFieldName(ByVal aliasName As String) As String
        ' Maps a Chinese column alias to its database field name. An unrecognized alias, including
        ' one that is already a field name, passes through unchanged.
        Dim fieldName As String
        Select Case aliasName
            Case "探查方法"
                fieldName = "DataSource"
            Case "材质"
                fieldName = "Material"
            Case "管径"
                fieldName = "PSize"
            Case "行X列"
                fieldName = "HXL"
            Case "电缆数"
                fieldName = "CabNum"
            Case "总孔数"
                fieldName = "TotalHole"
            Case "已用孔数"
                fieldName = "UsedHole"
            Case "电压"
                fieldName = "Voltage"
            Case "压力"
                fieldName = "Pressure"
            Case "埋设方式"
                fieldName = "EmBed"
            Case "埋设日期"
                fieldName = "MDate"
            Case "备注"
                fieldName = "Note"
            Case "套管尺寸"
                fieldName = "PDS"
            Case "所属道路"
                fieldName = "Address"
            Case "权属单位"
                fieldName = "Belong"
            Case "探查日期"
                fieldName = "SDate"
            Case "使用状态"
                fieldName = "status"
            Case "管线位置"
                fieldName = "PointPosition"
            Case "点特征"
                fieldName = "Feature"
            Case "附属物"
                fieldName = "Subsid"
            Case "管偏"
                fieldName = "Offset"
            Case "附属物规格"
                fieldName = "Spec"
            Case "附属物类型"
                fieldName = "Model"
            Case "灯头数"
                fieldName = "LampNum"
            Case "灯杆度"
                fieldName = "PoleHigh"
            Case "井底深"
                fieldName = "WellDeep"
            Case "井盖尺寸"
                fieldName = "WellSize"
            Case "井盖形状"
                fieldName = "WellShape"
            Case "井盖材质"
                fieldName = "WellMaterial"
            Case "排水井内水深"
                fieldName = "WaterDeep"
            Case "排水井内泥深"
                fieldName = "MudDeep"
            Case Else
                fieldName = aliasName
        End Select
        Return fieldName
    End Function
    '线段是否有端点在区域内
    Public Function Line_Rgn(ByVal xx1 As Double, ByVal yy1 As Double, ByVal xx2 As Double, ByVal yy2 As Double, ByVal pointList As List(Of Double())) As Boolean
        ' True when at least one endpoint lies inside the polygon. A segment that crosses the
        ' polygon with both ends outside counts as outside.
        If Not Point_Rgn(xx1, yy1, pointList) AndAlso Not Point_Rgn(xx2, yy2, pointList) Then
            Return False
        End If
        Return True
    End Function
    '点是否在多边形内
    Public Function Point_Rgn(ByVal x As Double, ByVal y As Double, ByVal pointList As List(Of Double())) As Boolean
        ' Even-odd ray test: each edge that straddles the horizontal line through y toggles
        ' oddNodes when its crossing point lies left of x, so an odd count means inside. Each
        ' pointList entry is {x, y}. j trails i, so the first edge checked is the closing edge
        ' from the last vertex to the first. An empty list returns False.
        Dim i As Integer
        Dim j As Integer
        Dim oddNodes As Boolean
        Dim count As Integer = pointList.Count
        j = count - 1
        oddNodes = False
        For i = 0 To count - 1
            ' The half-open test (one end below y, the other at or above it) counts a vertex lying
            ' exactly on the scan line for only one of its two edges, avoiding a double toggle.
            If (pointList(i)(1) < y AndAlso pointList(j)(1) >= y) OrElse (pointList(j)(1) < y AndAlso pointList(i)(1) >= y) Then
                If pointList(i)(0) <= x OrElse pointList(j)(0) <= x Then
                    ' Example: square (0,0), (10,0), (10,10), (0,10) and point (5,5). Only the
                    ' edges x = 10 and x = 0 straddle y = 5. The x = 10 edge is skipped by the <=
                    ' x test, and the x = 0 edge crosses at 0 < 5 and toggles once, so the result
                    ' is True.
                    oddNodes = oddNodes Xor (pointList(i)(0) + (y - pointList(i)(1)) / (pointList(j)(1) - pointList(i)(1)) * (pointList(j)(0) - pointList(i)(0)) < x)
                End If
            End If
            j = i
        Next
        Return oddNodes
    End Function
    '给实体添加扩展数据
    Public Function AddPointExtensionData(ByVal entid As ObjectId, ByVal ppno As String, ByVal tx As String, ByVal ty As String, ByVal th As String, ByVal depth As String, ByVal pptt As String) As String
        ' Stores one row of six text values (piperef, X, Y, H, depth, pipetype) as a DataTable
        ' named "point" under key "point" in the entity's extension dictionary. Data is written
        ' only when the entity has no extension dictionary yet; if it has one, nothing is
        ' committed but "ok" is still returned. Only AutoCAD runtime exceptions give "no", and
        ' other exceptions propagate.
        Dim result As String
        Try
            Dim db As Database
            Dim doc As Document
            Dim dt As New Autodesk.AutoCAD.DatabaseServices.DataTable()
            dt.TableName = "point"
            dt.AppendColumn(Autodesk.AutoCAD.DatabaseServices.CellType.CharPtr, "piperef")
            dt.AppendColumn(Autodesk.AutoCAD.DatabaseServices.CellType.CharPtr, "X")
            dt.AppendColumn(Autodesk.AutoCAD.DatabaseServices.CellType.CharPtr, "Y")
            dt.AppendColumn(Autodesk.AutoCAD.DatabaseServices.CellType.CharPtr, "H")
            dt.AppendColumn(Autodesk.AutoCAD.DatabaseServices.CellType.CharPtr, "depth")
            dt.AppendColumn(Autodesk.AutoCAD.DatabaseServices.CellType.CharPtr, "pipetype")
            Dim ed As Editor
            Dim cellNo As DataCell
            Dim cellType As DataCell
            Dim cells As New DataCellCollection()
            cellNo = New DataCell()
            Dim cellH As DataCell
            Dim cellDepth As DataCell
            Dim cellX As New DataCell()
            Dim cellY As New DataCell()
            cellH = New DataCell()
            cellDepth = New DataCell()
            cellType = New DataCell()
            cellNo.SetString(ppno)
            cellX.SetString(tx)
            cellY.SetString(ty)
            cellH.SetString(th)
            cellDepth.SetString(depth)
            cellType.SetString(pptt)
            cells.Add(cellNo)
            cells.Add(cellX)
            cells.Add(cellY)
            cells.Add(cellH)
            cells.Add(cellDepth)
            cells.Add(cellType)
            ' The True argument makes AppendRow check the cells against the column types before
            ' adding the row.
            dt.AppendRow(cells, True)
            doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            db = doc.Database
            ed = doc.Editor
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                ' The third argument True allows an erased entity to be opened as well.
                Dim ent As Entity = tr.GetObject(entid, OpenMode.ForWrite, True)
                If ent.ExtensionDictionary = Nothing Then
                    ent.CreateExtensionDictionary()
                    Dim dict As DBDictionary = tr.GetObject(ent.ExtensionDictionary, OpenMode.ForWrite, False)
                    dict.SetAt("point", dt)
                    ' The table was created outside the transaction, so it is registered here once
                    ' SetAt has given it an owner.
                    tr.AddNewlyCreatedDBObject(dt, True)
                    tr.Commit()
                End If
            End Using
            result = "ok"
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            result = "no"
        End Try
        Return result
    End Function
    '移动管线端点并重画流向
    Public Sub ChangeLine(ByVal oldPoint As Double(), ByVal newPoint As Object, ByVal zilei As String)
        ' Moves every model-space line endpoint equal to oldPoint onto newPoint. For subtypes YS
        ' and WS it also inserts a PS_LX block at the line's new midpoint, rotated to point from
        ' start to end. oldPoint is ordered {y, x}: element 0 is compared with a point's Y and
        ' element 1 with its X, and the match is exact. It works through acaddoc, which must
        ' already be set.
        Dim obj As Object
        Dim entityName As String
        Dim startPt As Object
        Dim endPt As Object
        Dim startAngle As Double
        Dim startTextX As Double
        Dim startTextY As Double
        Dim startBlockAngle As Double
        Dim endAngle As Double
        Dim endTextX As Double
        Dim endTextY As Double
        Dim endBlockAngle As Double
        For Each obj In acaddoc.ModelSpace
            entityName = obj.EntityName
            If entityName = "AcDbLine" Then
                startPt = obj.StartPoint
                endPt = obj.EndPoint
                ' Exact Double equality, so an endpoint that differs from oldPoint by rounding
                ' noise is not moved.
                If startPt(1) = oldPoint(0) And startPt(0) = oldPoint(1) Then
                    obj.StartPoint = newPoint
                    startPt = newPoint
                    ' Block rotation follows the direction from start to end: 3π/2 or π/2 for
                    ' vertical lines, atan(dy/dx) going right, and atan + π going left. Example:
                    ' start (0,0), end (−1,1) gives atan(−1) + π = 3π/4. Str and CDbl round-trip
                    ' the constant through text.
                    If startPt(1) > endPt(1) And startPt(0) = endPt(0) Then
                        startAngle = CDbl(Trim(Str(PI * 3 / 2)))
                        startBlockAngle = CDbl(Trim(Str(PI * 3 / 2)))
                    End If
                    If startPt(1) < endPt(1) And startPt(0) = endPt(0) Then
                        startAngle = CDbl(Trim(Str(PI / 2)))
                        startBlockAngle = CDbl(Trim(Str(PI / 2)))
                    End If
                    If startPt(0) > endPt(0) Then
                        startAngle = Math.Atan((startPt(1) - endPt(1)) / (startPt(0) - endPt(0)))
                        startBlockAngle = Math.Atan((startPt(1) - endPt(1)) / (startPt(0) - endPt(0))) + PI
                    End If
                    If startPt(0) < endPt(0) Then
                        startAngle = Math.Atan((startPt(1) - endPt(1)) / (startPt(0) - endPt(0)))
                        startBlockAngle = Math.Atan((startPt(1) - endPt(1)) / (startPt(0) - endPt(0)))
                    End If
                    If startAngle > PI / 2 And startAngle <= PI * 3 / 2 Then
                        startTextX = (startPt(0) + endPt(0)) / 2 + 0.3 * Math.Sin(startAngle)
                        startTextY = (startPt(1) + endPt(1)) / 2 - 0.3 * Math.Cos(startAngle)
                    End If
                    If startAngle < PI / 2 Or startAngle > PI * 3 / 2 Then
                        startTextX = (startPt(0) + endPt(0)) / 2 - 0.3 * Math.Sin(startAngle)
                        startTextY = (startPt(1) + endPt(1)) / 2 + 0.3 * Math.Cos(startAngle)
                    End If
                    If zilei = "YS" Then
                        acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_L(zilei))
                        ' The midpoint uses the updated ends. The block is scaled 0.5 and inserted
                        ' by Insertblockref after the COM active layer is switched to the
                        ' subtype's L layer. That layer must already exist, or Layers.Item throws
                        ' and the loop stops.
                        Insertblockref("PS_LX", New Point3d((startPt(0) + endPt(0)) / 2, (startPt(1) + endPt(1)) / 2, 0), New Scale3d(0.5, 0.5, 0.5), startBlockAngle)
                    ElseIf zilei = "WS" Then
                        acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_L(zilei))
                        Insertblockref("PS_LX", New Point3d((startPt(0) + endPt(0)) / 2, (startPt(1) + endPt(1)) / 2, 0), New Scale3d(0.5, 0.5, 0.5), startBlockAngle)
                    End If
                End If
                ' A line whose two ends both equal oldPoint takes both branches, and this branch
                ' uses startPt as already updated.
                If endPt(1) = oldPoint(0) And endPt(0) = oldPoint(1) Then
                    obj.EndPoint = newPoint
                    endPt = newPoint
                    If startPt(1) > endPt(1) And startPt(0) = endPt(0) Then
                        endAngle = CDbl(Trim(Str(PI * 3 / 2)))
                        endBlockAngle = CDbl(Trim(Str(PI * 3 / 2)))
                    End If
                    If startPt(1) < endPt(1) And startPt(0) = endPt(0) Then
                        endAngle = CDbl(Trim(Str(PI / 2)))
                        endBlockAngle = CDbl(Trim(Str(PI / 2)))
                    End If
                    If startPt(0) > endPt(0) Then
                        endAngle = Math.Atan((startPt(1) - endPt(1)) / (startPt(0) - endPt(0)))
                        endBlockAngle = Math.Atan((startPt(1) - endPt(1)) / (startPt(0) - endPt(0))) + PI
                    End If
                    If startPt(0) < endPt(0) Then
                        endAngle = Math.Atan((startPt(1) - endPt(1)) / (startPt(0) - endPt(0)))
                        endBlockAngle = Math.Atan((startPt(1) - endPt(1)) / (startPt(0) - endPt(0)))
                    End If
                    If endAngle > PI / 2 And endAngle <= PI * 3 / 2 Then
                        endTextX = (startPt(0) + endPt(0)) / 2 + 0.3 * Math.Sin(endAngle)
                        endTextY = (startPt(1) + endPt(1)) / 2 - 0.3 * Math.Cos(endAngle)
                    End If
                    If endAngle < PI / 2 Or endAngle > PI * 3 / 2 Then
                        endTextX = (startPt(0) + endPt(0)) / 2 - 0.3 * Math.Sin(endAngle)
                        endTextY = (startPt(1) + endPt(1)) / 2 + 0.3 * Math.Cos(endAngle)
                    End If
                    If zilei = "YS" Then
                        acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_L(zilei))
                        Insertblockref("PS_LX", New Point3d((startPt(0) + endPt(0)) / 2, (startPt(1) + endPt(1)) / 2, 0), New Scale3d(0.5, 0.5, 0.5), endBlockAngle)
                    ElseIf zilei = "WS" Then
                        acaddoc.ActiveLayer = acaddoc.Layers.Item(GetLayerName_L(zilei))
                        Insertblockref("PS_LX", New Point3d((startPt(0) + endPt(0)) / 2, (startPt(1) + endPt(1)) / 2, 0), New Scale3d(0.5, 0.5, 0.5), endBlockAngle)
                    End If
                End If
                ' Runs for every line visited, whether or not an endpoint changed.
                obj.Update()
            End If
        Next
    End Sub
    '画矩形
    Public Sub Draw_Rectangle(ByVal top As Double, ByVal bottom As Double, ByVal left As Double, ByVal right As Double, ByVal wide As Double, ByVal r As Integer, ByVal g As Integer, ByVal b As Integer) Handles RulerDrawerProperty.DrawRectangle
        ' Handles the DrawRectangle event by adding a rectangle outline to model space of the
        ' active document through COM. acadapp and acaddoc are refreshed on every call, so code
        ' that reads them later sees the current document. An all-zero r, g, b leaves the default
        ' colour. On Error Resume Next turns any failure into a silent skip of that statement.
        On Error Resume Next
        acadapp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        acaddoc = acadapp.ActiveDocument
        Dim pline As AutoCAD.AcadPolyline
        Dim pts As Object
        Dim cmColor As AutoCAD.AcadAcCmColor
        ' AddPolyline takes a flat array of x, y, z triples. Repeating (left, bottom) as the fifth
        ' vertex closes the outline.
        pts = New Double() {left, bottom, 0, right, bottom, 0, right, top, 0, left, top, 0, left, bottom, 0}
        pline = acaddoc.ModelSpace.AddPolyline(pts)
        pline.TrueColor.ColorMethod = AutoCAD.AcColorMethod.acColorMethodByRGB
        If r <> 0 Or g <> 0 Or b <> 0 Then
            cmColor = New AutoCAD.AcadAcCmColor
            cmColor.ColorMethod = AutoCAD.AcColorMethod.acColorMethodByRGB
            cmColor.SetRGB(r, g, b)
            pline.TrueColor = cmColor
        End If
    End Sub
    '画圆
    Public Sub DrawCircle(ByVal CenterX As Double, ByVal CenterY As Double, ByVal radius As Double, ByVal wide As Double, ByVal r As Integer, ByVal g As Integer, ByVal b As Integer) Handles RulerDrawerProperty.DrawCircle
        ' Handles DrawCircle: adds a circle of the given radius at (CenterX, CenterY) through COM,
        ' coloured the same way as Draw_Rectangle.
        On Error Resume Next
        acadapp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        acaddoc = acadapp.ActiveDocument
        Dim circleObj As AutoCAD.AcadCircle
        Dim center As Double()
        Dim cmColor As AutoCAD.AcadAcCmColor
        center = New Double() {CenterX, CenterY, 0}
        circleObj = acaddoc.ModelSpace.AddCircle(center, radius)
        If r <> 0 Or g <> 0 Or b <> 0 Then
            cmColor = New AutoCAD.AcadAcCmColor
            cmColor.ColorMethod = AutoCAD.AcColorMethod.acColorMethodByRGB
            cmColor.SetRGB(r, g, b)
            circleObj.TrueColor = cmColor
        End If
    End Sub
    '画直线
    Public Sub DrawLine(ByVal sx As Double, ByVal sy As Double, ByVal ex As Double, ByVal ey As Double, ByVal wide As Double, ByVal r As Integer, ByVal g As Integer, ByVal b As Integer) Handles RulerDrawerProperty.DrawLine
        ' Handles DrawLine: adds a line from (sx, sy) to (ex, ey) at Z 0 through COM, with the
        ' same colour rule as Draw_Rectangle.
        On Error Resume Next
        acadapp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        acaddoc = acadapp.ActiveDocument
        Dim lineObj As AutoCAD.AcadLine
        Dim startPt As Double()
        Dim endPt As Double()
        Dim cmColor As AutoCAD.AcadAcCmColor
        startPt = New Double() {sx, sy, 0}
        endPt = New Double() {ex, ey, 0}
        lineObj = acaddoc.ModelSpace.AddLine(startPt, endPt)
        If r <> 0 Or g <> 0 Or b <> 0 Then
            cmColor = New AutoCAD.AcadAcCmColor
            cmColor.ColorMethod = AutoCAD.AcColorMethod.acColorMethodByRGB
            cmColor.SetRGB(r, g, b)
            lineObj.TrueColor = cmColor
        End If
    End Sub
    '写文字
    Public Sub DrawText(ByVal text As String, ByVal x As Double, ByVal y As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal size As Double, ByVal font As Object, ByVal rotation As Double, ByVal r As Integer, ByVal g As Integer, ByVal b As Integer) Handles RulerDrawerProperty.DrawText
        ' Handles DrawText: adds text of height size with its insertion point at (x, y) and Z 0
        ' through COM.
        On Error Resume Next
        acadapp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        acaddoc = acadapp.ActiveDocument
        Dim pt(2) As Double
        pt(0) = x
        pt(1) = y
        Dim textObj As AutoCAD.AcadText = acaddoc.ModelSpace.AddText(text, pt, size)
        ' rotation arrives in degrees and is converted to radians, so 90 becomes π/2.
        textObj.Rotation = rotation * Math.PI / 180
        If r <> 0 Or g <> 0 Or b <> 0 Then
            Dim cmColor As AutoCAD.AcadAcCmColor
            cmColor = New AutoCAD.AcadAcCmColor
            cmColor.ColorMethod = AutoCAD.AcColorMethod.acColorMethodByRGB
            cmColor.SetRGB(r, g, b)
            textObj.TrueColor = cmColor
        End If
    End Sub
    '插入标尺块
    Public Sub DrawRulerBlock(ByVal x As Double, ByVal y As Double, ByVal high As Double, ByVal wide As Double) Handles RulerDrawerProperty.DrawRulerBlock
        ' Handles DrawRulerBlock: inserts block "BC" at (x, y) with uniform scale wide and no
        ' rotation. If BC is not defined in the working database, Insertblockref adds nothing.
        Dim blockId As ObjectId
        Dim scaleValue As Double = wide
        Dim blockName As String = "BC"
        blockId = Insertblockref(blockName, New Point3d(x, y, 0), New Scale3d(scaleValue, scaleValue, scaleValue), 0)
    End Sub
    '求断面线与管线的交点
    Public Sub GetIntersection(ByVal sx As Double, ByVal sy As Double, ByVal ex As Double, ByVal ey As Double, ByRef pointInfoList As List(Of dmtPointInfo), ByRef road_Coordinates As IList(Of Double()))
        ' Finds where the section line (sx,sy)–(ex,ey) crosses the pipe segments in table Line of
        ' the database at SurveyDbPath. For each crossing it records the position, interpolated
        ' height, crown and bottom elevations, size and subtype, sorted along the section.
        ' road_Coordinates receives a profile: the section start, each crossing, then the section
        ' end. Both outputs are new lists, so a failed connection leaves only the start point.
        pointInfoList = New List(Of dmtPointInfo)
        road_Coordinates = New List(Of Double())
        ' Points are stored {second coordinate, first coordinate, height}, in the same swapped
        ' order in which JIAODIAN's result is read below. The start's height is filled in from the
        ' first crossing.
        road_Coordinates.Add(New Double() {sy, sx, 0})
        Dim cn As OleDbConnection
        Dim adap As OleDbDataAdapter
        Dim dt As System.Data.DataTable
        Dim sql As String
        Dim minX As Double
        Dim maxX As Double
        Dim minY As Double
        Dim maxY As Double
        Dim i As Integer
        Dim crossPoint As String
        Dim startX As Double
        Dim endX As Double
        Dim startY As Double
        Dim endY As Double
        Dim bottomHigh As Double
        Dim endBottom As Double
        Dim endH As Double
        Dim endCrow As Double
        Dim pointH As Double
        Dim distance As Double
        Dim pipeLength As Double
        Dim ratio As Double
        Dim info As dmtPointInfo
        Dim pSize As String
        Dim startBottom As Double
        Dim startH As Double
        Dim startCrow As Double
        Dim topHigh As Double
        Dim parts As String()
        Dim zilei As String
        Dim k As Integer
        Dim pt As Double()
        minX = sx
        minY = sy
        maxX = ex
        maxY = ey
        ' min and max form the section's bounding box for the query below.
        If minX > maxX Then
            minX = ex
            maxX = sx
        End If
        If minY > maxY Then
            minY = ey
            maxY = sy
        End If
        ' Tries the ACE provider first and falls back to Jet; if neither opens, the method returns
        ' with empty results.
        cn = New OleDbConnection()
        cn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
        Try
            cn.Open()
        Catch ex1 As System.Exception
            cn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
            Try
                cn.Open()
            Catch ex2 As System.Exception
                Return
            End Try
        End Try
        ' The filter drops segments lying wholly to one side of the section's box, so only
        ' possible crossings reach JIAODIAN. Only rows with Flowdir '+' are read.
        sql = "select * from Line where not ((startx<" & minX & " and endx <" & minX & ") or (startx>" & maxX & " and endx >" & maxX & ") or (starty<" & minY & " and endy <" & minY & ") or (starty>" & maxY & " and endy >" & maxY & "))  and Flowdir ='+'"
        adap = New OleDbDataAdapter(sql, cn)
        dt = New System.Data.DataTable()
        adap.Fill(dt)
        For i = 0 To dt.Rows.Count - 1
            startX = CDbl(dt.Rows(i)("startx"))
            startY = CDbl(dt.Rows(i)("starty"))
            endX = CDbl(dt.Rows(i)("endx"))
            endY = CDbl(dt.Rows(i)("endy"))
            crossPoint = JIAODIAN(sx, sy, ex, ey, startX, startY, endX, endY)
            If Not String.IsNullOrEmpty(crossPoint) Then
                info = New dmtPointInfo
                parts = crossPoint.Split(",".ToCharArray())
                ' JIAODIAN returns "X,Y". The first value goes to info.y and the second to info.x,
                ' the same swap as in road_Coordinates.
                info.x = CDbl(parts(1))
                info.y = CDbl(parts(0))
                pipeLength = Convert.ToDouble(dt.Rows(i)("PipeLength"))
                ' distance runs from the crossing to the pipe's start, and dividing it by the
                ' stored PipeLength gives the fraction of the way along the pipe. Example: start
                ' height 10, end height 12, length 50, crossing 20 from the start gives ratio 0.4
                ' and pointH = 10 + 2 × 0.4 = 10.8. The same ratio interpolates crown and bottom.
                distance = Math.Sqrt((CDbl(parts(1)) - startY) * (CDbl(parts(1)) - startY) + (CDbl(parts(0)) - startX) * (CDbl(parts(0)) - startX))
                ratio = distance / pipeLength
                startH = Convert.ToDouble(dt.Rows(i)("starth"))
                endH = Convert.ToDouble(dt.Rows(i)("endh"))
                pointH = startH + (endH - startH) * ratio
                info.h = pointH
                startCrow = Convert.ToDouble(dt.Rows(i)("startcrow"))
                endCrow = Convert.ToDouble(dt.Rows(i)("endcrow"))
                topHigh = startCrow + (endCrow - startCrow) * ratio
                info.topHigh = topHigh
                startBottom = Convert.ToDouble(dt.Rows(i)("startbottom"))
                endBottom = Convert.ToDouble(dt.Rows(i)("endbottom"))
                bottomHigh = startBottom + (endBottom - startBottom) * ratio
                info.bottomHigh = bottomHigh
                pSize = dt.Rows(i)("PSize").ToString()
                info.pSize = pSize
                zilei = dt.Rows(i)("Type").ToString()
                info.zilei = zilei
                pointInfoList.Add(info)
            End If
        Next
        ' The comparer depends on the section's direction: PointXCompare or PointXCompareDesc when
        ' sx < ex or sx > ex, and the Y comparers only when sx = ex, chosen by sy against ey.
        If sx < ex Then
            pointInfoList.Sort(New PointXCompare())
        ElseIf sx > ex Then
            pointInfoList.Sort(New PointXCompareDesc())
        ElseIf sy < ey Then
            pointInfoList.Sort(New PointYCompare())
        Else
            pointInfoList.Sort(New PointYCompareDesc())
        End If
        For k = 0 To pointInfoList.Count - 1
            pt = New Double(2) {}
            pt(0) = pointInfoList(k).x
            pt(1) = pointInfoList(k).y
            pt(2) = pointInfoList(k).h
            ' Only for the first crossing is its height copied into the start point, so the
            ' profile begins at that level.
            If road_Coordinates.Count = 1 Then
                road_Coordinates(0)(2) = pointInfoList(k).h
            End If
            road_Coordinates.Add(pt)
        Next
        If pointInfoList.Count > 0 Then
            ' The end point reuses the last crossing's height. With no crossings nothing is added,
            ' leaving only the start point with height 0.
            Dim endPt As Double() = New Double() {ey, ex, pointInfoList(pointInfoList.Count - 1).h}
            road_Coordinates.Add(endPt)
        End If
    End Sub
    Public Function jisuanzch(ByVal sqh As String) As String
        ' Same group parsing and formula shape as CalculateSerialNumber, but with different
        ' offsets and added constants, so the two functions give different results for the same
        ' sqh.
        Dim y1 As Integer = Left(sqh, 4)
        Dim y2 As Integer = Mid(sqh, 6, 4)
        Dim y3 As Integer = Mid(sqh, 11, 4)
        Dim m1 As Integer = Right(sqh, 4)
        Dim y4 As Integer
        Dim m2 As Integer
        Dim m3 As Integer
        Dim m4 As Integer
        y4 = Left(sqh, 4)
        m2 = Mid(sqh, 6, 4)
        m3 = Mid(sqh, 11, 4)
        m4 = Right(sqh, 4)
        ' Example for "1234-5678-9012-3456": (1234 + 3456) / 1000 = 4.69, plus 120 and 123.4,
        ' gives 248.09. Int gives 248, so y1 = 1234 + 248 + 1875 = 3357.
        y1 = y1 + Int((y1 + 3456) / 1000 + (m3 Mod 100) * 10 + (y1 / 10)) + 1875
        y2 = y2 + Int((y2 + 2345) / 1000 + (y4 Mod 100) * 10 + (y2 / 10)) + 1653
        y3 = y3 + Int((y3 + 4567) / 1000 + (m4 Mod 100) * 10 + (y3 / 10)) + 1386
        m1 = m1 + Int((m1 + 1234) / 1000 + (m2 Mod 100) * 10 + (m1 / 10)) + 1152
        jisuanzch = y1 & "-" & y2 & "-" & y3 & "-" & m1
    End Function
End Module
