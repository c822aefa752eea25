' Runs pipeline data checks against an Access survey database, records findings in a separate
' error database, and shows them in a docked palette inside AutoCAD; it also plots survey points
' into the drawing. The angle check and the composite check cooperate through shared fields:
' ComprehensiveCheckFlag decides whether a single check opens the palette itself, and
' DuplicateCheckText selects which error category the palette's combo box loads. Findings for a
' category are deleted before a check re-inserts them, and the palette commands reuse one
' PaletteSet holding errfrm1 or build it on first use. Every database open tries one OLE DB
' provider and falls back to the other.
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports objAd = Autodesk.AutoCAD.DatabaseServices
Imports System.Windows
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Windows
Partial Public Class PipelineCommands
    Implements IExtensionApplication
    ''' <summary>
    ''' Compares the angle formed at each point by its two connected pipes with the point's Feature
    ''' value, and writes mismatches to the err table and a text log. It does nothing at all when
    ''' the file at SurveyDbPath is missing. The survey database is opened with Jet first and ACE as
    ''' the fallback; if both fail, a message is shown and the command stops.
    ''' </summary>
    <CommandMethod("dtzjjjc")> _
     Public Sub CheckPointFeatureAngles()
        If IO.File.Exists(SurveyDbPath) Then '''如果系统启动时，数据库不存在，则不执行 

        Dim StrConn As String
        '通过OleDbConnection对象连接数据库

        StrConn = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
        Dim ACAECN As New OleDb.OleDbConnection()
        ACAECN.ConnectionString = StrConn

        Try
            ACAECN.Open()
        Catch
            ACAECN.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
            Try
                ACAECN.Open()

            Catch
                MsgBox("没有打开数据库")
                Exit Sub
            End Try

        End Try
        ''''''''end of open sjk'''''''''''''''''''''''''''''''''


        Dim StrConn1 As String
        '通过OleDbConnection对象连接数据库

        StrConn1 = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & syspath & "\gxsystem\error.mdb"
        ' The error database lives under syspath\gxsystem; if neither provider opens it, the
        ' command ends without a message.
        Dim ACAECN1 As New OleDb.OleDbConnection()
        ACAECN1.ConnectionString = StrConn1

        Try
            ACAECN1.Open()
        Catch
            ACAECN1.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & syspath & "\gxsystem\error.mdb"
            Try
                ACAECN1.Open()

            Catch
                Exit Sub
            End Try

        End Try
        ''''''''end of open error.mdb'''''''''''''''''''''''''''''''''

        Dim ds As DataSet
        Dim StrSQL As String
        Dim CommS As OleDbCommand
        Try
            ' Removes only this check's earlier findings, so a rerun does not duplicate them while
            ' other checks' rows stay; a failure here is ignored and the check continues.
            StrSQL = "delete * from err where errtype='点特征与夹角问题'"

            CommS = New OleDbCommand(StrSQL, ACAECN1)
            CommS.ExecuteNonQuery()
        Catch err As System.Exception
        End Try
        StrSQL = "select * from Point"
        Dim da As OleDbDataAdapter

        ' All Point rows are loaded at once; the progress meter limit is that row count, and the
        ' meter advances once per row, skipped rows included.
        da = New OleDbDataAdapter(StrSQL, ACAECN)
        ds = New DataSet()
        da.Fill(ds)

        Dim pm As New ProgressMeter()
        pm.Start("夹角检查中..")
        pm.SetLimit(ds.Tables(0).Rows.Count)
        ' Numbers the findings across both rules; it is used in the log line and as the IID, so
        ' the first finding gets "001".
        Dim count As Long
        count = 0
        Try
            ' File number 1 is opened in append mode, so the log grows across runs; each run is
            ' framed by timestamp lines. If it cannot be opened, WriteCheckLog skips the log lines
            ' and the findings are still stored.
            FileOpen(1, datamulu & "\点特征夹角检查.txt", Microsoft.VisualBasic.OpenMode.Append)


            PrintLine(1, "")
            PrintLine(1, "**********" & Date.Now.ToString & "*********")
        Catch err As System.Exception
        End Try

        For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
            ' A point or pipe without coordinates gives no angle; that point is skipped.
            Try

            Dim dh As String = ""
            Dim ssbh As String = ""


            dh = ds.Tables(0).Rows(i).Item("dh").ToString
            ssbh = ds.Tables(0).Rows(i).Item("Feature").ToString
            ' Points lacking either the dh value or a Feature value are skipped without a finding.
            If dh = "" Or ssbh = "" Then

            Else
                ' Finds pipes that start or end at this point with FlowDir '+'; the same dh is
                ' bound twice because OLE DB fills the ? placeholders by position, not by the @
                ' names.
                StrSQL = "select * from line where (qdh =? or zdh =?) and FlowDir='+'"

                Dim DAX As OleDbDataAdapter

                DAX = New OleDbDataAdapter(StrSQL, ACAECN)
                DAX.SelectCommand.Parameters.AddWithValue("@qdh", dh)
                DAX.SelectCommand.Parameters.AddWithValue("@zdh", dh)
                Dim DSX As New DataSet()
                DAX.Fill(DSX)
                Dim jl As Integer
                jl = DSX.Tables(0).Rows.Count

                ' Only a point joined by exactly two such pipes has a single included angle;
                ' points with one pipe, or with three or more, are not checked.
                If jl = 2 Then

                    Dim xpoint As Double
                    Dim ypoint As Double
                    Dim xdx As Double
                    Dim ydx As Double

                    ' X and Y are read through implicit conversion; a null value throws, and the
                    ' outer Catch skips this point.
                    xpoint = ds.Tables(0).Rows(i).Item("X")
                    ypoint = ds.Tables(0).Rows(i).Item("Y")

                    Dim qdh1 As String

                    ' For each pipe the far end is taken: start coordinates by default, switched
                    ' to the end coordinates when the pipe starts at this point. For example, a
                    ' pipe with qdh=P1 and zdh=P2 checked at P1 yields P2's endx/endy.
                    qdh1 = DSX.Tables(0).Rows(0).Item("qdh").ToString()

                    xdx = Convert.ToDouble(DSX.Tables(0).Rows(0).Item("startx"))
                    ydx = Convert.ToDouble(DSX.Tables(0).Rows(0).Item("starty"))
                    If qdh1 = dh Then

                        qdh1 = DSX.Tables(0).Rows(0).Item("zdh").ToString()
                        xdx = Convert.ToDouble(DSX.Tables(0).Rows(0).Item("endx"))
                        ydx = Convert.ToDouble(DSX.Tables(0).Rows(0).Item("endy"))

                    End If
                    Dim qdh2 As String
                    qdh2 = DSX.Tables(0).Rows(1).Item("qdh").ToString()
                    Dim xdy As Double
                    Dim ydy As Double
                    xdy = Convert.ToDouble(DSX.Tables(0).Rows(1).Item("startx"))
                    ydy = Convert.ToDouble(DSX.Tables(0).Rows(1).Item("starty"))
                    If qdh2 = dh Then

                        qdh2 = DSX.Tables(0).Rows(1).Item("zdh").ToString()
                        xdy = Convert.ToDouble(DSX.Tables(0).Rows(1).Item("endx"))
                        ydy = Convert.ToDouble(DSX.Tables(0).Rows(1).Item("endy"))

                    End If
                    Dim js As Double '''夹角
                    ' The result is treated as radians below: it is formatted as radians and
                    ' multiplied by 57.2957... to give degrees.
                    js = GetIncludedAngle(xpoint, ypoint, xdx, ydx, xdy, ydy)
                    Dim strtext As String
                    Dim strerr As String
                    Dim errname As String

                    ' 3.0415926 is π minus 0.1, about 174.27°. An angle below it on a point whose
                    ' Feature is 直线点 is flagged; for example, 2.5 rad (143.24°) on a 直线点 point is
                    ' reported.
                    If js < 3.0415926 And ssbh = "直线点" Then
                        errname = "点特征与夹角问题"

                        strerr = "夹角(" & Format(js, "0.000") & "弧度/" & Format(js * 57.295780490442965, "0.00") & "度)，点特征不应为直线点"
                        strtext = strerr
                        count = count + 1
                        WriteCheckLog(count & " 点号 " & dh & " 点特征不合理： " & strtext)
                        StrSQL = "insert into err (Errtype,IID,QDH,STRERR) values(?,?,?,?)"
                        CommS = New OleDbCommand(StrSQL, ACAECN1)
                        CommS.Parameters.AddWithValue("@Errtype", errname)
                        ' IID is count padded to three digits, so 7 becomes "007"; past 999 the
                        ' number simply grows longer.
                        CommS.Parameters.AddWithValue("@IID", Format(count, "000"))
                        CommS.Parameters.AddWithValue("@QDH", dh)
                        CommS.Parameters.AddWithValue("@STRERR", strtext)
                        CommS.ExecuteNonQuery()

                    End If
                    ' Angles from π−0.1 up to π count as nearly straight, so any other Feature is
                    ' flagged; for example, 3.10 rad (177.62°) on a non-直线点 point is reported.
                    ' Angles above π match neither rule.
                    If js >= 3.0415926 And js <= 3.141592653589793 And ssbh <> "直线点" Then
                        errname = "点特征与夹角问题"

                        strerr = "夹角(" & Format(js, "0.000") & "弧度/" & Format(js * 57.295780490442965, "0.00") & "度)，点特征应改为直线点"
                        strtext = strerr
                        count = count + 1
                        WriteCheckLog(count & " 点号 " & dh & " 点特征不合理： " & strtext)
                        StrSQL = "insert into err (Errtype,IID,QDH,STRERR) values(?,?,?,?)"
                        CommS = New OleDbCommand(StrSQL, ACAECN1)
                        CommS.Parameters.AddWithValue("@Errtype", errname)
                        CommS.Parameters.AddWithValue("@IID", Format(count, "000"))
                        CommS.Parameters.AddWithValue("@QDH", dh)
                        CommS.Parameters.AddWithValue("@STRERR", strtext)
                        CommS.ExecuteNonQuery()

                    End If


                End If

            End If
            Catch err As System.Exception
            End Try
222:        pm.MeterProgress()
        Next
        Try
            ' Closes the run's timestamp frame; errors are swallowed in case the file was never
            ' opened.
            PrintLine(1, "**********" & Date.Now.ToString & "*********")
            FileClose(1)
        Catch err As System.Exception
        End Try


        Try
            ACAECN.Close()
        Catch
        End Try
        Try
            ACAECN1.Close()
        Catch
        End Try

        Try
            ' In standalone mode, the palette is pointed at this check's category and xsjcck is
            ' queued to refresh it. During a composite run the flag is "Y", and RunCompositeCheck
            ' queues the palette display instead. The trailing space in the command string acts as
            ' Enter.
            If ComprehensiveCheckFlag = "N" Then

                DuplicateCheckText = "点特征夹角检查"

                Dim adoc As Autodesk.AutoCAD.ApplicationServices.Document
                adoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                adoc.SendStringToExecute("_xsjcck ", True, False, True)

            End If
        Catch err As System.Exception
        End Try


        ' Reached only when the survey file exists and both databases opened.
        pm.Stop()
        MsgBox("检查完毕")
        End If
    End Sub
    ''' <summary>
    ''' Empties the whole err table across every category, and discards the palette so the next show
    ''' command rebuilds it. Unlike the check command, this tries the ACE provider before Jet.
    ''' </summary>
    <CommandMethod("qcsycwb")> _
   Public Sub ClearErrorTable()


        Dim StrConn As String

        StrConn = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & syspath & "\gxsystem\error.mdb"
        Dim ACAECN As New OleDb.OleDbConnection()
        ACAECN.ConnectionString = StrConn

        Try
            ACAECN.Open()
        Catch
            ACAECN.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & syspath & "\gxsystem\error.mdb"

            Try
                ACAECN.Open()

            Catch
                Exit Sub
            End Try

        End Try

        Dim CommS As OleDbCommand

        Try
            Dim StrSQL As String
            StrSQL = "delete * from err"

            CommS = New OleDbCommand(StrSQL, ACAECN)
            CommS.ExecuteNonQuery()
        Catch err As System.Exception
        End Try
        Try
            If Not SecondPalette Is Nothing Then
                SecondPalette.Visible = False
                ' Setting the field to Nothing after Close makes ShowErrorPalette and
                ' ShowCheckErrors take their creation branch next time.
                SecondPalette.Close()
                SecondPalette = Nothing

            End If

        Catch err As System.Exception
        End Try
        ' Lets Windows process pending messages so the closed palette is repainted away before the
        ' command returns.
        Forms.Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Starts a composite check: it refuses when no survey database path is set, marks composite
    ''' mode, then queues the configured command list followed by xsjcck.
    ''' </summary>
    <CommandMethod("gxzhxjc")> _
  Public Sub RunCompositeCheck()

        If SurveyDbPath = "" Then
            MsgBox("没有连接数据库!", 0 + 0, "管线")
            Return
        End If

        ' While the flag is "Y", CheckPointFeatureAngles does not queue its own palette display;
        ' the flag stays "Y" until SetCompositeCheckMode resets it.
        ComprehensiveCheckFlag = "Y"

        Try
            ' ComprehensiveCheckList is sent verbatim as command input, so it has to hold the
            ' command names with their own terminators.
            CheckString = ComprehensiveCheckList
            Dim adoc As Autodesk.AutoCAD.ApplicationServices.Document
            adoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            adoc.SendStringToExecute(CheckString, True, False, True)


        Catch err As System.Exception
        End Try

        Try
            Dim adoc As Autodesk.AutoCAD.ApplicationServices.Document
            adoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            ' Queued after the check list, so the palette opens once the queued commands have run,
            ' loading the category named by DuplicateCheckText at that time.
            adoc.SendStringToExecute("_xsjcck ", True, False, True)

        Catch err As System.Exception
        End Try
    End Sub
    ''' <summary>
    ''' Returns to standalone mode and points the palette at the composite-check category, so later
    ''' single checks queue their own palette display again.
    ''' </summary>
    <CommandMethod("sjzhxjc")> _
    Public Sub SetCompositeCheckMode()

        Try


            DuplicateCheckText = "管线综合性检查"
            ComprehensiveCheckFlag = "N"

        Catch ex As System.Exception
            MsgBox(ex.Message)

        End Try
    End Sub
    ''' <summary>
    ''' Toggles an existing palette's visibility and updates only the combo box text, without
    ''' calling the selection handler, so its list is not reloaded. On first use it creates and
    ''' docks the palette.
    ''' </summary>
    <CommandMethod("jcck")> _
     Public Sub ShowErrorPalette()
        Try

            If Not SecondPalette Is Nothing Then

                If Not (SecondPalette.Visible) Then

                    SecondPalette.Visible = True
                Else
                    SecondPalette.Visible = False

                End If


                errfrm1.ComboBox1.Text = DuplicateCheckText

            Else

                SecondPalette = New PaletteSet("管线检查错误")

                ' errfrm1 is added to the palette only when it is created. The handler is then
                ' called directly with placeholder arguments to load rows for DuplicateCheckText,
                ' rather than relying on the Text assignment alone.
                SecondPalette.Add("", errfrm1)
                errfrm1.ComboBox1.Text = DuplicateCheckText
                errfrm1.ComboBox1_SelectionChangeCommitted(New Object, New System.EventArgs)

                SecondPalette.Visible = True
                SecondPalette.Size = New System.Drawing.Size(180, 600)
                SecondPalette.Dock = DockSides.Left

            End If
        Catch ex As System.Exception
            MsgBox(ex.Message)

        End Try


    End Sub
    ''' <summary>
    ''' Works like ShowErrorPalette, but never hides the palette and always reloads the list for
    ''' DuplicateCheckText; the checks queue this command as xsjcck.
    ''' </summary>
    <CommandMethod("xsjcck")> _
  Public Sub ShowCheckErrors()
        Try

            If Not SecondPalette Is Nothing Then

                If Not (SecondPalette.Visible) Then

                    SecondPalette.Visible = True
                End If


                errfrm1.ComboBox1.Text = DuplicateCheckText

                errfrm1.ComboBox1_SelectionChangeCommitted(New Object, New System.EventArgs)

            Else
                SecondPalette = New PaletteSet("管线检查错误")

                SecondPalette.Add("", errfrm1)
                errfrm1.ComboBox1.Text = DuplicateCheckText
                errfrm1.ComboBox1_SelectionChangeCommitted(New Object, New System.EventArgs)

                SecondPalette.Visible = True
                SecondPalette.Size = New System.Drawing.Size(180, 600)
                SecondPalette.Dock = DockSides.Left

            End If
        Catch ex As System.Exception
            MsgBox(ex.Message)

        End Try


    End Sub
    ''' <summary>
    ''' Shows SettingsForm modally through AutoCAD, which parents it to the AutoCAD main window and
    ''' blocks until the form closes.
    ''' </summary>
    <CommandMethod("bjsz")> _
    Public Sub ShowSettingsDialog()
        Try
            Dim frm As New SettingsForm()
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frm)
        Catch ex As System.Exception
            MsgBox(ex.Message)

        End Try
    End Sub
    ''' <summary>
    ''' Plots each zb row with usable coordinates as a point, a label and a C_TGKZD block on layer
    ''' CL_DH, then zooms to extents.
    ''' </summary>
    <CommandMethod("clzdh")> _
    Public Sub PlotSurveyPoints()
        If SurveyDbPath = "" Then
            MsgBox("没有连接数据库!", 0 + 0, "管线")
            Return
        End If
        Dim db As Database
        db = HostApplicationServices.WorkingDatabase
        Dim adocEd As Editor
        Dim adoc As Autodesk.AutoCAD.ApplicationServices.Document

        adoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        adocEd = adoc.Editor
        acadapp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        acaddoc = acadapp.ActiveDocument
        Dim acadmodelspace As AutoCAD.AcadModelSpace
        acadmodelspace = acaddoc.ModelSpace
        Try
            ' Imports from gxsystem\BLOCK.dwg before any block is inserted; a failure is ignored
            ' and plotting continues.
            Call importblocksfromdwg(db, syspath & "\gxsystem\BLOCK.dwg")
        Catch err As System.Exception
        End Try

        Dim StrConn As String
        '通过OleDbConnection对象连接数据库

        StrConn = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
        Dim ACAECN As New OleDb.OleDbConnection()
        ACAECN.ConnectionString = StrConn
        Try
            ACAECN.Open()
        Catch err As System.Exception
            ACAECN.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath & ""
            Try
                ACAECN.Open()
            Catch er As System.Exception

                MsgBox(er.Message)
                Exit Sub
            End Try


        End Try
        Dim StrSQL As String
        '测点--图根控制点
        StrSQL = "select * from zb"

        Dim DA As OleDbDataAdapter

        DA = New OleDbDataAdapter(StrSQL, ACAECN)
        Dim DS As New DataSet()
        DA.Fill(DS)

        Dim count As Long
        count = DS.Tables(0).Rows.Count
        Dim pm As New ProgressMeter()
        Try
            ' With no rows, the command ends here with a message, before any text style, layer or
            ' transaction work.
            If count = 0 Then
                MsgBox("没有测点数据")
                Return
            End If

            pm.SetLimit(count)
            pm.Start("测量点展点")
        Catch err As System.Exception
            MsgBox(err.Message)
        End Try
        Forms.Application.DoEvents()
        Dim dhgao As Double = 0.5
        Dim blockparas As Double = 0.5
        Dim dhcolor As Double
        dhcolor = 500

        Try
            ' Text style FS uses the font 仿宋_GB2312 and falls back to 仿宋 when AutoCAD throws; the
            ' returned style becomes the database's current text style.
            db.Textstyle = addtextstyle(db, "FS", "仿宋_GB2312")
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            db.Textstyle = addtextstyle(db, "FS", "仿宋")
        Catch er As System.Exception
            MsgBox(er.Message)
        End Try
        Dim layernames As String = ""
        Dim layername As String = ""
        Dim layerr As Byte = 255
        Dim layerg As Byte = 255
        Dim layerb As Byte = 255

        Try

            ' Layer CL_DH is requested with RGB 255,255,255; any failure is ignored, and the
            ' lookup below still tries the layer.
            Call createlayer("CL_DH", layerr, layerg, layerb)
        Catch err As System.Exception
        End Try

        Dim trans As Transaction = db.TransactionManager.StartTransaction()
        Try
            Dim myLayerTable As LayerTable

            Dim tblrcd As New LayerTableRecord
            Try
                myLayerTable = trans.GetObject(db.LayerTableId, OpenMode.ForWrite)
                tblrcd = New LayerTableRecord
                layername = "CL_DH"
                ' Makes CL_DH the current layer so later entities go on it; if the layer is
                ' missing, the lookup throws and the current layer stays unchanged.
                tblrcd = trans.GetObject(myLayerTable.Item(layername), OpenMode.ForWrite)
                db.Clayer = tblrcd.ObjectId
            Catch ex As System.Exception

            End Try


            Dim dhang As Double = 0

            Dim zhi As Long = 0

            If DS.Tables(0).Rows.Count > 0 Then
                Dim dh As String = ""
                Dim ssbh As String = ""
                Dim pointfeature As String = ""
                For i As Long = 0 To count - 1
                    Try
                        Dim x As Double = 0
                        Dim y As Double = 0
                        Dim Height As Double = 0


                        ' Column Y becomes the drawing X and column X the drawing Y. Rows where
                        ' either value is 0, or where X, Y or H is null, are skipped.
                        y = DS.Tables(0).Rows(i).Item("Y")
                        x = DS.Tables(0).Rows(i).Item("X")
                        Height = DS.Tables(0).Rows(i).Item("H")

                        If y = 0 Or x = 0 Then

                        Else
                            Dim insertpoint As New Point3d(y, x, Height)
                            Call addpoint(insertpoint, zhi)

                            dhang = 0
                            ' The label is offset by 0.5*(500/1000) = 0.25 units in both
                            ' directions from the point, with text height 0.5 and rotation 0.
                            Dim insertpoint2 As New Point3d(y + 0.5 * (dhcolor / 1000), x + 0.5 * (dhcolor / 1000), Height)
                            dh = DS.Tables(0).Rows(i).Item("DH").ToString
                            Call addtext(insertpoint2, dh, dhgao, dhang)
                            ' pointfeature is reset to empty just before the test, so every
                            ' plotted point receives block C_TGKZD.
                            pointfeature = ""
                            If pointfeature = "" Then


                                pointfeature = "C_TGKZD"

                            End If

                            ' The block scale is 0.5 on all three axes, and rotation is 0.
                            Dim scaleparas As New Scale3d(blockparas, blockparas, blockparas)

                            Call Insertblockref(pointfeature, insertpoint, scaleparas, 0)
                        End If
                    Catch err As System.Exception
                    End Try
111:                pm.MeterProgress()

                Next
            End If
            ' Commit runs only after the loop. An exception outside the per-row Try skips it, and
            ' the Finally then disposes the uncommitted transaction, which discards its changes.
            trans.Commit()

        Finally
            If Not trans Is Nothing Then

                trans.Dispose()
            End If

        End Try

        Try
            DA.Dispose()

        Catch err As System.Exception
        Finally
            ' The connection is closed in Finally even if disposing the adapter fails.
            ACAECN.Close()
        End Try
        Try
            pm.Stop()

        Catch er As System.Exception

        End Try

        Dim adoc1 As Autodesk.AutoCAD.ApplicationServices.Document
        adoc1 = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        ' ZOOM E is queued and runs after this command finishes, fitting the view to the drawing
        ' extents.
        adoc1.SendStringToExecute("ZOOM E ", True, False, True)

        MsgBox("测点展点完成!")

    End Sub

End Class
