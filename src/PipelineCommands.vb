' Registers an AutoCAD plug-in that, on load, builds a pull-down menu whose items send command
' macros, opens a docked tool palette and runs a two-stage license check. The command methods
' share module state: SurveyDbPath, SurveyDbName and datamulu name the connected project database,
' ProjectCode, ProjectName and sunit hold its header, SerialNumberTable holds the next point
' serial per pipe type, and MainPalette holds the palette. Creating or opening a project sets this
' state from an Access .mdb file plus the library database GXSJBZK_SZ.mdb. Merging projects
' refuses to run until SurveyDbPath is set.
Imports System.Reflection
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput

Partial Public Class PipelineCommands
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication
    Dim LicenseToken As String
    Dim randomCode As String
    Private codepath As String = "SOFTWARE\\evlavo\\gx_cad"
    Friend SoftwareInfo As String = "EvlaVo_CAD_V1.0.0.0_2016"
    Private SurveyCode As String = ""
    Private OperatorName As String = ""
    Public SheetNumber As String = ""
    Public dalj As String = ""
    ''' <summary>
    ''' A VB array bound of 2 gives three elements, indices 0 to 2.
    ''' </summary>
    Public PtCorner01(2) As Double
    Public PtCorner02(2) As Double

    ''' <summary>
    ''' AutoCAD calls this once when the assembly loads, through IExtensionApplication. The editor
    ''' is fetched first so that the license messages at the end can write to the command line.
    ''' </summary>
    Public Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim acapp As AutoCAD.AcadApplication
        Dim cd As AutoCAD.AcadPopupMenu
        Dim t As AutoCAD.AcadPopupMenuItem
        Dim sub_cd As AutoCAD.AcadPopupMenu
        Dim sub_cd0 As AutoCAD.AcadPopupMenu
        Dim sub_cd_1 As AutoCAD.AcadPopupMenu
        Dim sub_cd_2 As AutoCAD.AcadPopupMenu
        Dim sub_cd_3 As AutoCAD.AcadPopupMenu
        Dim sub_cd_4 As AutoCAD.AcadPopupMenu
        Dim sub_cd_5 As AutoCAD.AcadPopupMenu
        Try

            acapp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
            ' A new pop-up menu is added to the menu group at index 1. Each AddSubMenu,
            ' AddMenuItem and AddSeparator call passes the position at which the entry is
            ' inserted.
            cd = acapp.MenuGroups.Item(1).Menus.Add("KEY管线成图系统")
            '管线项目 ***********************
            sub_cd = cd.AddSubMenu(1, "管线项目")

            ' The trailing space in each macro acts as Enter, so picking the item runs the command
            ' at once. The leading underscore asks for the global command name.
            t = sub_cd.AddMenuItem(1, "项目设置", "_xmsz ")
            sub_cd.AddSeparator(2)
            t = sub_cd.AddMenuItem(3, "新建项目_mdb", "_xjxm ")
            t = sub_cd.AddMenuItem(4, "打开项目_mdb", "_dkxm ")
            sub_cd.AddSeparator(5)
            '管线成图 **********************************
            sub_cd0 = cd.AddSubMenu(2, "管线成图")
            t = sub_cd0.AddMenuItem(1, "管线成图设置", "_ctsz ")
            sub_cd0.AddSeparator(2)
            t = sub_cd0.AddMenuItem(3, "管线数据导入_xls", "_gxsjdr ")
            t = sub_cd0.AddMenuItem(4, "测量数据导入_csv", "_clsjdr ")
            sub_cd0.AddSeparator(5)
            t = sub_cd0.AddMenuItem(6, "管线自动绘图", "_gxct ")
            sub_cd0.AddSeparator(8)
            cd.AddSeparator(3)
            '管线检查 ******************************
            sub_cd_1 = cd.AddSubMenu(4, "管线检查")

            t = sub_cd_1.AddMenuItem(1, "管线检查设置", "_jcsz ")
            sub_cd_1.AddSeparator(2)
            t = sub_cd_1.AddMenuItem(3, "数据重复检查", "_sjcfjc ")
            t = sub_cd_1.AddMenuItem(4, "往返记录检查", "_wfjljc ")
            t = sub_cd_1.AddMenuItem(5, "记录对流检查", "_dljljc ")
            t = sub_cd_1.AddMenuItem(6, "排水倒流检查", "_psdljc ")
            sub_cd_1.AddSeparator(7)
            t = sub_cd_1.AddMenuItem(8, "管线点间距检查", "_gxdjjjc ")
            t = sub_cd_1.AddMenuItem(9, "点特征方向数检查", "_dtzfxsjc ")
            t = sub_cd_1.AddMenuItem(10, "往返记录一致性检查", "_wfjlyzxjc ")
            t = sub_cd_1.AddMenuItem(11, "同点位点号检查", "_tdwdhjc ")
            sub_cd_1.AddSeparator(12)
            t = sub_cd_1.AddMenuItem(13, "数据完整性检查", "_sjwzxjc ")
            t = sub_cd_1.AddMenuItem(14, "数据规范性检查", "_sjgfxjc ")
            t = sub_cd_1.AddMenuItem(15, "数据合理性检查", "_sjhlxjc ")
            sub_cd_1.AddSeparator(16)
            t = sub_cd_1.AddMenuItem(17, "点特征夹角检查", "_dtzjjjc ")
            sub_cd_1.AddSeparator(18)
            t = sub_cd_1.AddMenuItem(19, "管线综合性检查", "_gxzhxjc ")
            t = sub_cd_1.AddMenuItem(20, "显示隐藏检查窗口", "_jcck ")
            sub_cd_1.AddSeparator(21)
            '管线编辑*************************************
            sub_cd_2 = cd.AddSubMenu(5, "管线编辑")

            t = sub_cd_2.AddMenuItem(1, "管线编辑设置", "_bjsz ")
            t = sub_cd_2.AddMenuItem(2, "管线属性查询编辑", "_gxsxcx ")
            t = sub_cd_2.AddMenuItem(3, "管线编辑处理工具", "_bjcq ")
            t = sub_cd_2.AddMenuItem(4, "管线插入地形图", "_crdxt ")
            t = sub_cd_2.AddMenuItem(5, "批量插入地形图", "_plcrdxt ")
            sub_cd_2.AddSeparator(6)
            t = sub_cd_2.AddMenuItem(7, "测量展点位及点号", "_clzdh ")
            t = sub_cd_2.AddMenuItem(8, "测量展点位及高程", "_clzgc ")
            t = sub_cd_2.AddMenuItem(9, "深圳分幅网格图号", "_hztfwgsz ")
            t = sub_cd_2.AddMenuItem(10, "图形取坐标数据", "_qzb ")
            sub_cd_2.AddSeparator(11)
            t = sub_cd_2.AddMenuItem(12, "图形批量编辑处理", "_txplclck ")
            t = sub_cd_2.AddMenuItem(13, "绘制坐标图号网格", "_hzzbthwg ")
            sub_cd_2.AddSeparator(14)
            cd.AddSeparator(6)
            '管线成果 *****
            sub_cd_3 = cd.AddSubMenu(7, "管线成果")
            t = sub_cd_3.AddMenuItem(1, "管线属性代号", "_gxsxdh ")
            t = sub_cd_3.AddMenuItem(2, "管线点线正式编号", "_bzzsdxh ")
            t = sub_cd_3.AddMenuItem(3, "管线点线连接码", "_bzdxljm ")
            t = sub_cd_3.AddMenuItem(4, "编制管线信息编码", "_bzgxbm ")
            sub_cd_3.AddSeparator(5)
            ' This macro holds two commands. The space after _gxff ends the first one, and _gxffzs
            ' then runs right after it.
            t = sub_cd_3.AddMenuItem(6, "图形分幅整饰", "_gxff _gxffzs ")
            t = sub_cd_3.AddMenuItem(7, "管线综合成果图", "_zscgtck ")
            t = sub_cd_3.AddMenuItem(8, "编制管线成果表", "_cgb ")
            sub_cd_3.AddSeparator(9)
            t = sub_cd_3.AddMenuItem(10, "管线工作量统计", "_gxgzl ")
            t = sub_cd_3.AddMenuItem(11, "编制管线断面图", "_hdm ")
            t = sub_cd_3.AddMenuItem(12, "编制信息入库文件", "_scrkwj ")
            t = sub_cd_3.AddMenuItem(13, "管线数据库转换", "_sjkzh ")
            sub_cd_3.AddSeparator(14)
            '管线管理
            sub_cd_4 = cd.AddSubMenu(8, "管线管理")

            t = sub_cd_4.AddMenuItem(1, "管线项目存档", "_gxxmcd ")
            sub_cd_4.AddSeparator(2)
            t = sub_cd_4.AddMenuItem(3, "管线项目查询", "_gxxmcx ")
            t = sub_cd_4.AddMenuItem(4, "管线项目输出", "_gxxmsc ")
            sub_cd_4.AddSeparator(5)

            '管线帮助***********************************
            cd.AddSeparator(9)
            sub_cd_5 = cd.AddSubMenu(10, "管线帮助")
            ' This item and the "about" item below both send _aboutme.
            t = sub_cd_5.AddMenuItem(1, "KEY管线成图使用手册", "_aboutme ")
            sub_cd_5.AddSeparator(2)
            t = sub_cd_5.AddMenuItem(3, "KEY管线系统认证检测", "_gxzc ")
            t = sub_cd_5.AddMenuItem(4, "关于KEY管线成图系统", "_aboutme ")
            sub_cd_5.AddSeparator(5)

            cd.AddSeparator(11)
            t = cd.AddMenuItem(12, "显示隐藏功能面板", "_xsgnmb ")
            ' Passing the current menu-bar count plus one puts the new menu after every existing
            ' menu. The empty Catch means that a failure anywhere above leaves whatever was
            ' already built and moves on to the palette and license steps.
            cd.InsertInMenuBar(acapp.MenuBar.Count + 1)

        Catch ex As System.Exception

        End Try


        Try
            ' The palette set is created only when MainPalette is Nothing, so a second load does
            ' not stack another palette. ToggleFunctionPanel uses the same size and docking.
            If (MainPalette Is Nothing) Then '如果不存在，则创建面板工具栏 
                MainPalette = New Autodesk.AutoCAD.Windows.PaletteSet("KEY管线成图系统") '创建悬浮面板工具栏 
                MainPalette.Add("", New PaletteControl())
                MainPalette.Visible = True '显示可视化工具栏
                MainPalette.Size = New System.Drawing.Size(180, 600) '设置工具栏面板的大小
                MainPalette.Dock = DockSides.Left '设置工具栏的停靠位置
            End If
        Catch ex As System.Exception
        End Try
        '-----------
        CheckRegistryLicense()
        ' The registry check runs first. Only when IsCheckPassed is not True does CheckLicense
        ' run, and only then is IsMainline read to choose between the ready message and the
        ' contact prompt. When the registry check passes, nothing is printed.
        If IsCheckPassed = True Then
        Else
            CheckLicense()

            If IsMainline = True Then
                ed.WriteMessage(Environment.NewLine + "KEY管线成图系统已经加载并通过检测可以使用！" + Environment.NewLine)
            Else
                ed.WriteMessage(Environment.NewLine + "KEY管线成图系统需要授权加密锁开启" + Environment.NewLine)
                ed.WriteMessage("请联系注册：示例科技有限公司" + Environment.NewLine)
                ed.WriteMessage("联系：010-55550100,13800000000,王先生" + Environment.NewLine)
                MsgBox("KEY管线成图系统需要授权加密锁开启" & Environment.NewLine & "请联系注册：示例科技有限公司" & Environment.NewLine & "联系：010-55550100,13800000000,王先生" & Environment.NewLine)
            End If
        End If

666:
    End Sub

    ''' <summary>
    ''' AutoCAD calls this on shutdown. If an ACAD.lsp exists in the AutoCAD install folder, it is
    ''' deleted; errors such as access denied are swallowed.
    ''' </summary>
    Public Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate


        Try
            Dim keyLspPath As String = "C:\Program Files\KEY管线成图系统\ACAD.lsp"
            Dim acadLspPath As String = "C:\Program Files\Autodesk\AutoCAD 2014\ACAD.lsp"
            If File.Exists(acadLspPath) Then
                File.Delete(acadLspPath)
            End If
        Catch ex As System.Exception
        End Try

        ' Pending Windows messages are processed before the plug-in unloads.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Test command. It creates layer 111 with color index 127, places text "aaa" at the origin
    ''' through addtext, then adds a second text through addtextp and rotates it inside a
    ''' transaction.
    ''' </summary>
    <CommandMethod("hello")> _
    Public Sub hello()
        createlayer("111", 127, 0, 0)
        Dim cp As New Point3d(0, 0, 0)
        addtext(cp, "aaa", 2, -0.387627290079687)
        acadapp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        acaddoc = acadapp.ActiveDocument
        Dim modelspace1 As AutoCAD.AcadModelSpace
        modelspace1 = acaddoc.ModelSpace

        Dim db As Database = HostApplicationServices.WorkingDatabase

        '获取ACAD的全局变量
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        '开始事务处理
        Dim trans As Transaction = db.TransactionManager.StartTransaction()
        Dim p0 As New Point3d(0, 0, 0)


        ' addtextp returns the new text's ObjectId, which is then opened for write through this
        ' transaction.
        Dim tid As ObjectId = addtextp(p0, "100∅", 2, 0)

        Dim txt As DBText = trans.GetObject(tid, OpenMode.ForWrite)
        ' Rotation is in radians. -1.18316903671521 rad × 57.2958 gives about -67.8°, which turns
        ' the text clockwise.
        txt.Rotation = -1.18316903671521

        '事务提交
        trans.Commit()
    End Sub

    <CommandMethod("ABY")> _
    Public Sub CreateBlockWithAttributes()

        ' The work is delegated to Module1.createblockwithattributes.
        Module1.createblockwithattributes()

    End Sub
    <CommandMethod("ABY1")> _
    Public Sub OpenTestDrawing()

        Dim file1 As String = "D:\test1.dwg"
        ' Opens a drawing at a fixed path through openfile.
        openfile(file1)

    End Sub

    <CommandMethod("xmsz")> _
    Public Sub ShowProjectSettings()
        Dim xmsz As xmsz
        xmsz = New xmsz
        ' The form receives the project path as it stands when it is shown. It opens modeless, so
        ' the command returns at once.
        xmsz.dbSource = SurveyDbPath
        xmsz.Show()
    End Sub
    ''' <summary>
    ''' Creates a new project by copying the template NewData.mdb to a path the user picks. It then
    ''' seeds the project header through the library database and resets every pipe-type serial to
    ''' 1.
    ''' </summary>
    <CommandMethod("xjxm")>
    Public Sub CreateProject()
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        CheckRegistryLicense()
        If IsCheckPassed = True Then '
        Else


            ' Same license gate as Initialize, but here a failed check ends the command. If
            ' CheckLicense throws, the message is shown and the command carries on.
            Try
                CheckLicense()

                If IsMainline = False Then
                    ed.WriteMessage(Environment.NewLine + "KEY管线成图系统需要授权加密锁开启" + Environment.NewLine)
                    ed.WriteMessage("请联系注册：示例科技有限公司" + Environment.NewLine)
                    ed.WriteMessage("联系：010-55550100,13800000000,王先生" + Environment.NewLine)
                    MsgBox("KEY管线成图系统需要授权加密锁开启" & Environment.NewLine & "请联系注册：示例科技有限公司" & Environment.NewLine & "联系：010-55550100,13800000000,王先生" & Environment.NewLine)
                    Exit Sub
                End If
            Catch ex As System.Exception
                MsgBox(ex.Message)
            End Try
        End If
666:
        Try
            Dim saveFile As System.Windows.Forms.SaveFileDialog = New System.Windows.Forms.SaveFileDialog()
            Dim dataDir As String
            Dim dataSourcePath As String
            Dim dataPath1 As String
            ' The template comes from the gxsystem folder next to the plug-in assembly. The
            ' library database below is located through syspath instead.
            dataDir = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            saveFile.Filter = "*.mdb|*.mdb"
            saveFile.FileName = ""
            saveFile.Title = "新建一个mdb数据库"
            saveFile.ShowDialog()
            dataSourcePath = saveFile.FileName
            ' Cancelling the dialog leaves FileName empty, which ends the command before any file
            ' is touched.
            If dataSourcePath = "" Then
                Exit Sub
            End If
            dataPath1 = dataDir & "\gxsystem\" & "NewData.mdb"
            FileCopy(dataPath1, dataSourcePath)
            ' The new file becomes the connected project. Later commands read SurveyDbPath,
            ' SurveyDbName and datamulu.
            SurveyDbPath = dataSourcePath
            SurveyDbName = Path.GetFileName(SurveyDbPath)
            datamulu = Path.GetDirectoryName(SurveyDbPath)
            ed.WriteMessage("新建项目数据库完成!" & SurveyDbPath & "连接成功!")
        Catch ex As System.Exception
            MsgBox(ex.Message)
        End Try

        ' If the copy failed, SurveyDbPath still holds the previously connected project, if there
        ' was one, and the steps below use it.
        If SurveyDbPath = "" Then
        Else
            Dim conn As New OleDb.OleDbConnection
            Dim conn1 As New OleDb.OleDbConnection
            Dim dss As New DataSet()
            Dim dataPath As String
            dataPath = syspath & "\gxsystem\" & "GXSJBZK_SZ.mdb"
            ' The ACE 12.0 provider is tried first and Jet 4.0 is the fallback, so the .mdb opens
            ' on machines that have either provider. If neither works, the command ends without a
            ' message.
            conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dataPath
            Try
                conn.Open()
            Catch
                conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dataPath
                Try
                    conn.Open()
                Catch
                    Exit Sub
                End Try
            End Try

            ' Opening the new project file acts as a check. If it fails, the library connection is
            ' closed and the command stops before anything is written.
            conn1.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
            Try
                conn1.Open()
            Catch
                conn1.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
                Try
                    conn1.Open()
                Catch
                    conn.Close()
                    Exit Sub
                End Try
            End Try
            Dim sqlstr As String
            Dim comm As OleDb.OleDbCommand
            Try
                ' Access SQL INSERT ... IN writes into the project file's ProjectInfo table while
                ' running on the library connection. Single quotes in the path are doubled so they
                ' stay inside the literal. jsdwDM maps to JSUnit and dwmcDM maps to TCUnit.
                sqlstr = "INSERT INTO ProjectInfo ([Prj_No],[Area],[PCoord],[ECoord],[JSUnit],[KCUnit],[SJUnit],[SGUnit],[TCUnit],[StartDate],[FinishDate],[Principal],[Surveyor],[Checker],[SuperUnit],[Supervisor]) IN '" & SurveyDbPath.Replace("'", "''") & "' SELECT [Prj_No],[Area],[PCoord],[ECoord],[jsdwDM],[KCUnit],[SJUnit],[SGUnit],[dwmcDM],[StartDate],[FinishDate],[Principal],[Surveyor],[Checker],[SuperUnit],[Supervisor] FROM LastPRJInfo"
                comm = New OleDb.OleDbCommand(sqlstr, conn)
                comm.ExecuteNonQuery()
            Catch ex As System.Exception

            End Try
            Try
                sqlstr = "select * from LastPRJInfo"
                Dim oleda As New OleDb.OleDbDataAdapter(sqlstr, conn)
                Dim dt As New System.Data.DataTable()
                oleda.Fill(dt)
                ' The first LastPRJInfo row supplies the shared project code, name and sunit,
                ' taking sunit from TCUnit. When the table is empty, the previous values stay.
                If dt.Rows.Count > 0 Then
                    ProjectCode = dt.Rows.Item(0).Item("Prj_No").ToString
                    ProjectName = dt.Rows.Item(0).Item("Prj_Name").ToString
                    sunit = dt.Rows.Item(0).Item("TCUnit").ToString
                End If
            Catch ex As System.Exception

            End Try
            Try
                Dim typeIndex As Integer
                ' A new project has no points yet. So for type indexes 1 to 34, the code from
                ' GetPipeTypeCode gets its numbering restarted at 1.
                For typeIndex = 1 To 34
                    Dim lstr As String = GetPipeTypeCode(typeIndex)
                    SerialNumberTable(lstr) = 1
                Next

            Catch ex As System.Exception

            End Try
            Try
                ' One Try covers both Close calls, so if the first throws, the second is skipped.
                conn.Close()
                conn1.Close()
            Catch ex As System.Exception

            End Try
        End If

    End Sub
    ''' <summary>
    ''' Connects an existing project .mdb. It fills the project header from its points or from the
    ''' library, and sets each pipe type's next serial number from the highest one already used.
    ''' </summary>
    <CommandMethod("dkxm")> _
    Public Sub OpenProject()
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        CheckRegistryLicense()
        If IsCheckPassed = True Then '
        Else


            ' Only Autodesk.AutoCAD.Runtime.Exception is caught here, so other exception types
            ' from CheckLicense propagate out of the command.
            Try
                CheckLicense()

                If IsMainline = False Then
                    ed.WriteMessage(Environment.NewLine + "KEY管线成图系统需要授权加密锁开启" + Environment.NewLine)
                    ed.WriteMessage("请联系注册：示例科技有限公司" + Environment.NewLine)
                    ed.WriteMessage("联系：010-55550100,13800000000,王先生" + Environment.NewLine)
                    MsgBox("KEY管线成图系统需要授权加密锁开启" & Environment.NewLine & "请联系注册：示例科技有限公司" & Environment.NewLine & "联系：010-55550100,13800000000,王先生" & Environment.NewLine)
                    Exit Sub
                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox(ex.Message)
            End Try
        End If
666:
        ' If the dialog step throws, the message is shown and the code below runs against the
        ' previous SurveyDbPath.
        Try
            Dim openfile As New System.Windows.Forms.OpenFileDialog
            Dim dataDir, dataSourcePath As String
            dataDir = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            openfile.Filter = "*.mdb|*.mdb"
            openfile.FileName = ""
            openfile.Title = "打开一个mdb数据库"
            openfile.ShowDialog()
            dataSourcePath = openfile.FileName
            If dataSourcePath = "" Then
                Exit Sub
            End If
            SurveyDbPath = dataSourcePath
            SurveyDbName = Path.GetFileName(SurveyDbPath)
            datamulu = Path.GetDirectoryName(SurveyDbPath)
            ed.WriteMessage("连接项目数据库" & SurveyDbPath & "成功!")
        Catch ex As System.Exception
            MsgBox(ex.Message)
        End Try
        Dim conn As New OleDb.OleDbConnection
        Dim conn1 As New OleDb.OleDbConnection
        Dim dss As New DataSet()
        Dim dataPath As String
        dataPath = syspath & "\gxsystem\" & "GXSJBZK_SZ.mdb"
        conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dataPath
        Try
            conn.Open()
        Catch
            conn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dataPath
            Try
                conn.Open()
            Catch
                Exit Sub
            End Try
        End Try

        conn1.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
        Try
            conn1.Open()
        Catch
            conn1.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
            Try
                conn1.Open()
            Catch
                conn.Close()
                Exit Sub
            End Try
        End Try

        Try
            Dim sqlstr As String
            Dim oleda As OleDb.OleDbDataAdapter
            Dim dt As System.Data.DataTable
            ' Any point row whose Prj_No, Prj_Name and SUnit are all non-empty supplies the
            ' header. Otherwise the library's LastPRJInfo is used, where the unit comes from
            ' TCUnit.
            sqlstr = "select top 1 * from Point where Prj_No<>'' and  Prj_No is not null and Prj_Name<>'' and  Prj_Name is not null and SUnit<>'' and  SUnit is not null"
            oleda = New OleDb.OleDbDataAdapter(sqlstr, conn1)
            dt = New System.Data.DataTable
            oleda.Fill(dt)
            If dt.Rows.Count > 0 Then
                ProjectCode = dt.Rows.Item(0).Item("Prj_No").ToString
                ProjectName = dt.Rows.Item(0).Item("Prj_Name").ToString
                sunit = dt.Rows.Item(0).Item("SUnit").ToString
            Else
                sqlstr = "select * from LastPRJInfo"
                oleda = New OleDb.OleDbDataAdapter(sqlstr, conn)
                dt = New System.Data.DataTable
                oleda.Fill(dt)
                If dt.Rows.Count > 0 Then
                    ProjectCode = dt.Rows.Item(0).Item("Prj_No").ToString
                    ProjectName = dt.Rows.Item(0).Item("Prj_Name").ToString
                    sunit = dt.Rows.Item(0).Item("TCUnit").ToString
                End If
            End If
        Catch

        End Try

        ' For each of the 34 type codes, the point whose dh has the largest numeric tail is found,
        ' and the next serial is set one higher. Any exception abandons the remaining types,
        ' because the Catch sits outside the loop.
        Try
            Dim lx As Integer
            For lx = 1 To 34
                Dim lxn As String = GetPipeTypeCode(lx)
                Dim sqls As String
                ' The tail starts after ZoneCode plus two characters, or plus one in label mode.
                ' For example, a 2-character ZoneCode gives nums = 4, so a dh of 8 characters
                ' yields right(dh, 4).
                Dim nums As Integer = ZoneCode.Length + 2
                If IsLabelMode = True Then
                    nums = ZoneCode.Length + 1
                End If
                ' cint in the ORDER BY makes the sort numeric, so a tail of 12 ranks above 9.
                ' IsNumeric keeps out rows whose tail cannot be converted.
                sqls = "select top 1 * from Point where Type='" & lxn & "' and IsNumeric(right(dh,len(dh)-" & nums.ToString & ")) order by cint(right(dh,len(dh)-" & nums.ToString & ")) desc"
                Dim oleda As OleDb.OleDbDataAdapter
                Dim dt As System.Data.DataTable
                oleda = New OleDb.OleDbDataAdapter(sqls, conn1)
                dt = New System.Data.DataTable
                oleda.Fill(dt)
                If dt.Rows.Count > 0 Then

                    Dim mdh As String = dt.Rows.Item(0).Item("dh").ToString
                    ' Substring(nums) in .NET is zero-based, so it returns the same len(dh) - nums
                    ' trailing characters that right() selected in SQL. For example, a tail of
                    ' "0012" gives 12, and the next serial becomes 13.
                    Dim intm As Integer = Convert.ToInt32(mdh.Substring(nums))
                    SerialNumberTable(lxn) = intm + 1
                Else
                    ' A type with no numbered points starts at 1.
                    SerialNumberTable(lxn) = 1

                End If
            Next
        Catch

        End Try

        ' Each connection is closed in its own Try, so a failure on one still lets the other
        ' close.
        Try
            conn.Close()
        Catch

        End Try
        Try
            conn1.Close()
        Catch

        End Try
    End Sub
    <CommandMethod("XSGNMB")>
    Public Sub ToggleFunctionPanel()
        Try
            ' An existing palette just has its visibility flipped. A missing one is created
            ' visible, with the same settings as in Initialize.
            If (MainPalette IsNot Nothing) Then '如果已经实现了面板设置，则切换可见状态 
                If MainPalette.Visible = False Then
                    MainPalette.Visible = True
                Else
                    MainPalette.Visible = False
                End If
            Else '如果不存在，则创建面板工具栏 
                MainPalette = New Autodesk.AutoCAD.Windows.PaletteSet("KEY管线成图系统") '创建悬浮面板工具栏 
                MainPalette.Add("", New PaletteControl())
                MainPalette.Visible = True '显示可视化工具栏
                MainPalette.Size = New System.Drawing.Size(180, 600) '设置工具栏面板的大小
                MainPalette.Dock = DockSides.Left '设置工具栏的停靠位置
            End If

        Catch ex As System.Exception
            MsgBox(ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Copies tables from one or more chosen .mdb files into the connected project. A project must
    ''' be connected first.
    ''' </summary>
    <CommandMethod("hbxm")> _
    Public Sub MergeProjects()
        If SurveyDbPath = "" Then
            MsgBox("没有连接数据库!")
            Exit Sub
        End If
        Dim openfile As New System.Windows.Forms.OpenFileDialog

        openfile.Multiselect = True
        openfile.Title = "选择项目"
        openfile.Filter = "MDB数据库|*.mdb"
        If openfile.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Dim sfilen() As String
            sfilen = openfile.FileNames
            Dim i As String
            For Each i In sfilen
                ' The connected project's own file is skipped, so it is never copied into itself.
                ' The comparison is on the exact path string.
                If i <> SurveyDbPath Then
                    CopyTablesFromFile(i)
                End If
            Next
            ' The completion message appears once, after all chosen files are processed. Nothing
            ' is shown if the dialog is cancelled.
            MsgBox("导入完毕")
        End If


    End Sub

End Class
