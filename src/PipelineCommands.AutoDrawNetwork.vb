Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Data.OleDb


Partial Public Class PipelineCommands
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

    ''' <summary>
    ''' Draws the whole network from the survey database: layers first, then pipes with their
    ''' labels, then points with symbols and labels.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("gxct")> _
Public Sub gxct()
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        ' The database path must be set before the command runs.
        If SurveyDbPath = "" Then
            ' This check runs before the block import and before any connection is made, so an
            ' empty path leaves the drawing untouched.
            MsgBox("没有连接数据库!")
            Exit Sub
        End If
        ' The working database receives every layer, the text style and all entities in this
        ' command. Its current layer (Clayer) is switched before each add call below, so the layer
        ' chosen just before a call is the one in effect when that call runs.
        Dim adb As Database = HostApplicationServices.WorkingDatabase
        ' doc is used only to queue the zoom once drawing has finished.
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        ' i is the uniform scale for every inserted symbol block. It is set to 0.5 below and
        ' raised only for BlockCount 1000.
        Dim i As Double

        Try
            ' A failed import is ignored. Symbols then depend on the blocks already in the
            ' drawing.
            importblocksfromdwg(adb, syspath & "\gxsystem\BLOCK.dwg")
        Catch ex As Exception

        End Try

        ' One connection serves all four adapters below. It is opened once here and closed either
        ' on the empty-data exit or after the transaction has ended.
        Dim Connection As New OleDbConnection
        Dim ds As New DataSet
        ' The ACE provider is tried first, then Jet 4.0 below.
        Connection.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath

        Try
            ' Open is attempted with the ACE provider first. Any exception, such as a provider
            ' that is not installed, switches the connection string and tries once more.
            Connection.Open()
        Catch ex As Exception
            '如果Office2007打开失败,尝试Office2003的打开方式
            Connection.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
            Try
                ' This second Open is the last attempt. There is no third provider string.
                Connection.Open()
            Catch
                ' If neither provider opens the file, the command ends without a message.
                Exit Sub
            End Try
        End Try

        ' Command1 and Command2 are the two selects whose rows drive the point and pipe loops.
        ' Both run on the connection opened above.
        Dim Command1, Command2 As String
        ' All columns of every point row are loaded. The point loop later reads Type, Subsid,
        ' Feature, Rotation, ljm, X, Y, High, DH, Exp_No and WellDeep by name, and a column
        ' missing from the table makes that read throw inside the row's Try.
        Command1 = "select * from point"
        Dim da1 As New OleDbDataAdapter(Command1, Connection)
        Dim ds1 As New DataSet
        ' Fill runs on the connection that is already open and leaves it open, so the later
        ' adapters can reuse it. The rows land in the first table of ds1.
        da1.Fill(ds1)

        ' Only pipes with FlowDir '+' are drawn.
        Command2 = "select * from line where FlowDir='+'"
        ' A row whose FlowDir is null or holds any other value is not selected. Such a pipe is
        ' neither drawn nor counted in linenum.
        Dim da2 As New OleDbDataAdapter(Command2, Connection)
        Dim ds2 As New DataSet
        da2.Fill(ds2)
        ' pitnum and linenum are the row counts that bound the point and pipe loops. Both also
        ' feed the progress limit.
        Dim pitnum As Long = ds1.Tables(0).Rows.Count
        Dim linenum As Long = ds2.Tables(0).Rows.Count
        ' gs1 and gs3 hold the row counts of the two distinct-value queries below. Each is the
        ' number of passes one layer loop makes.
        Dim gs1 As Integer = 0
        Dim gs3 As Integer = 0
        Dim ds3, ds4 As DataSet
        ' xjctbz "0" builds layers per type code, such as JSPoint and JSLine. Any other value
        ' builds one layer pair per ztype group.
        If xjctbz = "0" Then
            ' DISTINCT also returns a single row for a null type. Its ToString is empty, so the
            ' layer loop skips that row but still advances the meter for it.
            Dim command3 As String = "select distinct type from point"
            Dim da3 As New OleDbDataAdapter(command3, Connection)
            ds3 = New DataSet
            da3.Fill(ds3)

            ' Line types come from the whole line table, not only from FlowDir '+' rows. Layers
            ' can therefore exist for types that have no drawn pipe.
            Dim Command4 As String = "select distinct type from line"
            Dim da4 As New OleDbDataAdapter(Command4, Connection)
            ds4 = New DataSet
            da4.Fill(ds4)
            ' In this scheme gs1 and gs3 generally differ, since they count the distinct types of
            ' two different tables.
            gs1 = ds3.Tables(0).Rows.Count
            gs3 = ds4.Tables(0).Rows.Count
        Else
            ' Points and pipes both use their group's line and text layers, so each loop below
            ' takes the groups of both tables, and every group gets its pair as zjgxtc makes them.
            Dim command3 As String = "select distinct ztype from point union select ztype from line"
            ' UNION drops duplicates, so both queries return the same set of ztype values,
            ' possibly in a different order, and gs1 equals gs3. For example, point ztypes GS and
            ' PS with line ztypes GS and DL give three rows in each result.
            Dim da3 As New OleDbDataAdapter(command3, Connection)
            ds3 = New DataSet
            da3.Fill(ds3)

            Dim Command4 As String = "select distinct ztype from line union select ztype from point"
            Dim da4 As New OleDbDataAdapter(Command4, Connection)
            ds4 = New DataSet
            da4.Fill(ds4)
            gs1 = ds3.Tables(0).Rows.Count
            gs3 = ds4.Tables(0).Rows.Count
        End If


        ' The meter is created unconditionally but is only started once the data is known to be
        ' non-empty.
        Dim pm As New Autodesk.AutoCAD.Runtime.ProgressMeter()
        Try
            ' An empty database ends the command here, before any layer or entity is created.
            If pitnum + linenum + gs1 + gs3 = 0 Then
                MsgBox("没有管线数据！")
                ' The connection is closed here because the method returns before reaching the
                ' normal close at the end.
                Connection.Close()
                Exit Sub
            End If
            ' The limit counts one step per point row, per pipe row, and per distinct point and
            ' line type. This matches the four loops below, each of which calls MeterProgress once
            ' per row.
            pm.SetLimit(pitnum + linenum + gs1 + gs3)
            pm.Start("绘制管线图")
        Catch ex As Exception

        End Try
        ' This lets the progress meter paint before the long transaction starts.
        System.Windows.Forms.Application.DoEvents()
        ' The text style is set before the transaction starts, so it is already in place when
        ' labels are added later.
        Try
            ' The text style is tried in this order: FS with simfang_0.ttf, then FS with
            ' simfang.ttf, then ST with simsun.ttf. A failure of the last attempt is not caught
            ' here.
            adb.Textstyle = addtextstyle(adb, "FS", "simfang_0.ttf")
        Catch ex As Exception
            Try
                ' Reached only when the first style attempt throws.
                adb.Textstyle = addtextstyle(adb, "FS", "simfang.ttf")
            Catch e As Exception
                ' This last attempt has no Try of its own. Its exception ends the command before
                ' the transaction starts and before any layer is created.
                adb.Textstyle = addtextstyle(adb, "ST", "simsun.ttf")
            End Try
        End Try


        ' scale is passed to addtext for every pipe and point label, while i scales the symbol
        ' blocks. Both get fixed values per BlockCount case below.
        Dim scale As Double = 1.0
        ' Any BlockCount other than 1000 leaves i at 0.5 from here on.
        i = 0.5
        Dim rotation1 As Double = 0
        Dim ljm As Long = 0  '序号

        ' Any other BlockCount value keeps the defaults, which equal the 500 case. At 1000 the
        ' text scale doubles to 2 and the block scale i doubles to 1.
        If BlockCount = 500 Then  '比例
            scale = 1
            i = 0.5
            rotation1 = 0
            ljm = 0
        ElseIf BlockCount = 1000 Then
            scale = 2
            i = 1
            rotation1 = 0
            ljm = 0
        End If

        ' Layer records opened below belong to this transaction and are committed once at the end.
        Using trans As Transaction = adb.TransactionManager.StartTransaction

            ' layertb is opened for write only after both layer loops have run, so its lookups
            ' happen once layer creation is done.
            Dim layertb As LayerTable
            Dim ltr As LayerTableRecord


            ' sdh holds a point's Subsid and texth its Feature. Together they pick the symbol
            ' block for the point.
            Dim sdh As String
            Dim zjg, diax, diay, pipelength As Double
            ' startx, starty and starth hold a pipe's start or a point's position, and endx, endy
            ' and endh a pipe's end. Each is reset per row before being read.
            Dim startdh, startcrow, startbottom, startx, starty, starth, enddh, endcrow, endbottom, endx, endy, endh As Double
            ' ftext is a pipe label and ftext1 a point label. texth holds the Feature text.
            Dim flx, flz, diameter, bzjd, lxjd, ftext, ftext1, ftext2, texth, cos As String
            ' ss is the layer name to look up and ss1 the Type of the current row. pst holds the
            ' type or ztype in the layer loops and later the Material text. blkname is the symbol
            ' block for a point.
            Dim ID, ss, ss1, strmod, pst, sty, blkname As String
            Dim startp, endp, startp1, p1, p2 As Point3d
            Dim co As New ObjectId
            Dim co2 As New ObjectId

            ' lineweight carries the pipe's ztype and FLAG its EmBed value. Both steer which
            ' elevation columns a pipe uses.
            Dim line, color, lineweight, hatch, FLAG As String
            ' r, g and b are the colour handed to createlayer, and num the colour index for
            ' createlayer1. x0, y0 and z0 are the pipe label position, and rotation2 the pipe
            ' label angle.
            Dim linescale, r, g, b, num, x0, y0, z0, rotation2, btlx As Double '线比例
            Dim startpoint1, endpoint1 As Point3d
            ss = ""

            ss1 = ""

            strmod = "0"

            sty = ""
            ' num starts at 7 and is set again before every createlayer1 call in the grouped
            ' branch.
            num = 7
            ' In the per-type scheme a layer name is the type code plus a suffix. In the grouped
            ' scheme each ztype group has fixed layer names.
            If xjctbz = "0" Then
                pst = ""
                Dim cno As ObjectId
                Dim ts As Integer = 0
                Dim gs As Integer = 0
                Try

                    ' Each distinct point type gets a Point and a Text layer coloured by its
                    ' group. r, g and b are not reset per row, so a type outside the lists takes
                    ' the colour of the previous row, or 0, 0, 0 for the first.
                    If ds3.Tables(0).Rows.Count > 0 Then
                        ' i3 visits each distinct row once, since gs1 is the row count tested just
                        ' above.
                        For i3 = 0 To gs1 - 1
                            pst = ""
                            pst = ds3.Tables(0).Rows(i3)("type").ToString
                            ' A null type reads as an empty string, so no layers are made for it.
                            ' The meter still steps for that row below.
                            If pst <> "" Then
                                ' Example: JS, ZS and OS all get blue 0, 0, 255, so JSPoint and
                                ' ZSPoint share a colour.
                                If pst = "JS" Or pst = "ZS" Or pst = "OS" Then
                                    r = 0
                                    g = 0
                                    b = 255
                                    ts = 5
                                ElseIf pst = "HS" Or pst = "YS" Or pst = "WS" Or pst = "AS" Then
                                    r = 127
                                    g = 0
                                    b = 0
                                    ts = 14
                                ElseIf pst = "GD" Or pst = "SD" Or pst = "FD" Or pst = "LD" Or pst = "ZX" Or pst = "QD" Then
                                    r = 255
                                    g = 0
                                    b = 0
                                    ts = 1
                                ElseIf pst = "MQ" Or pst = "YQ" Or pst = "TQ" Then
                                    r = 255
                                    g = 0
                                    b = 255
                                    ts = 6
                                ElseIf pst = "DX" Or pst = "YD" Or pst = "LT" Or pst = "TV" Or pst = "GB" Or pst = "EX" Or pst = "JX" Or pst = "JT" Or pst = "KX" Or pst = "SZ" Or pst = "QT" Then
                                    r = 0
                                    g = 255
                                    b = 0
                                    ts = 3
                                ElseIf pst = "SY" Or pst = "RL" Or pst = "DQ" Or pst = "FS" Or pst = "QG" Then
                                    r = 0
                                    g = 0
                                    b = 0
                                    ts = 7
                                ElseIf pst = "ZH" Then
                                    r = 9
                                    g = 0
                                    b = 38
                                    ts = 248
                                ElseIf pst = "BM" Then
                                    r = 191
                                    g = 0
                                    b = 255
                                    ts = 200
                                End If

                                ' Each type gets two layers. JS, for example, gives JSPoint,
                                ' looked up for symbols in the point loop, and JSText, looked up
                                ' for point labels. Both take the colour chosen above.
                                ss = pst & "Point"
                                cno = createlayer(ss, r, g, b)
                                ss = pst & "Text"
                                cno = createlayer(ss, r, g, b)
                            End If
                            ' The step happens for every distinct row, matching this loop's gs1
                            ' share of the limit.
                            pm.MeterProgress()
                        Next
                    End If
                Catch ex As Exception

                End Try
                Try
                    ' A failure in the point-type loop does not stop this one, because each loop
                    ' has its own Try.
                    If ds4.Tables(0).Rows.Count > 0 Then
                        ' Each distinct line type gets Line, ANNEXE and MARK layers, with the same
                        ' group colours as the point layers.
                        For i3 = 0 To gs3 - 1
                            pst = ""
                            pst = ds4.Tables(0).Rows(i3)("type").ToString
                            If pst <> "" Then
                                If pst = "JS" Or pst = "ZS" Or pst = "OS" Then
                                    r = 0
                                    g = 0
                                    b = 255
                                    ts = 5
                                ElseIf pst = "HS" Or pst = "YS" Or pst = "WS" Or pst = "AS" Then
                                    r = 127
                                    g = 0
                                    b = 0
                                    ts = 14
                                ElseIf pst = "GD" Or pst = "SD" Or pst = "FD" Or pst = "LD" Or pst = "ZX" Or pst = "QD" Then
                                    r = 255
                                    g = 0
                                    b = 0
                                    ts = 1
                                ElseIf pst = "MQ" Or pst = "YQ" Or pst = "TQ" Then
                                    r = 255
                                    g = 0
                                    b = 255
                                    ts = 6
                                ElseIf pst = "DX" Or pst = "YD" Or pst = "LT" Or pst = "TV" Or pst = "GB" Or pst = "EX" Or pst = "JX" Or pst = "JT" Or pst = "KX" Or pst = "SZ" Or pst = "QT" Then
                                    r = 0
                                    g = 255
                                    b = 0
                                    ts = 3
                                ElseIf pst = "SY" Or pst = "RL" Or pst = "DQ" Or pst = "FS" Or pst = "QG" Then
                                    r = 0
                                    g = 0
                                    b = 0
                                    ts = 7
                                ElseIf pst = "ZH" Then
                                    r = 9
                                    g = 0
                                    b = 38
                                    ts = 248
                                ElseIf pst = "BM" Then
                                    r = 191
                                    g = 0
                                    b = 255
                                    ts = 200
                                End If

                                ' Example: HS gives HSLine, HSANNEXE and HSMARK. The pipe loop
                                ' looks up the Line name for the pipe and the Mark name for its
                                ' label.
                                ss = pst & "Line"
                                cno = createlayer(ss, r, g, b)
                                ss = pst & "ANNEXE"
                                cno = createlayer(ss, r, g, b)
                                ss = pst & "MARK"
                                cno = createlayer(ss, r, g, b)

                            End If
                            ' As in the point-type loop, every row steps the meter whether or not
                            ' it made layers.
                            pm.MeterProgress()
                        Next
                    End If

                Catch ex As Exception

                End Try
                Try
                    r = 255
                    g = 255
                    b = 255
                    ' These layers are shared by all types: colour index 7, and 252 for DXT.
                    cno = createlayer1("TK", 7)
                    cno = createlayer1("ALLMARK", 7)
                    cno = createlayer1("FLAG", 7)
                    cno = createlayer1("DXT", 252)
                Catch ex As Exception
                End Try
            Else
                Dim cno As ObjectId

                Try

                    If ds3.Tables(0).Rows.Count > 0 Then
                        ' Each group row creates its layers directly, with no generic suffix. A
                        ' ztype outside the list creates nothing but still steps the meter.
                        For i3 = 0 To gs1 - 1
                            pst = ""
                            ' The column read here is ztype, not type, because layers in this
                            ' scheme belong to groups.
                            pst = ds3.Tables(0).Rows(i3)("ztype").ToString
                            If pst <> "" Then
                                ' Each ztype group gets one layer, except PS, which gets two: WT
                                ' and YT.
                                If pst = "GS" Then
                                    r = 0
                                    g = 0
                                    b = 255
                                    num = 5
                                    ss = "JT"
                                    ' Example: ztype GS creates layer JT with colour index 5. Its
                                    ' line layer JL comes from the second loop.
                                    cno = createlayer1(ss, num)
                                ElseIf pst = "PS" Then
                                    r = 0
                                    g = 255
                                    b = 255
                                    num = 4
                                    ss = "WT"
                                    ' PS is the only group with two text layers: WT with index 4
                                    ' and YT with index 40. These match the two drainage line
                                    ' layers, WL and YL.
                                    cno = createlayer1(ss, num)
                                    num = 40
                                    r = 255
                                    g = 191
                                    b = 0
                                    ss = "YT"
                                    cno = createlayer1(ss, num)
                                ElseIf pst = "DL" Then
                                    r = 255
                                    g = 0
                                    b = 0
                                    num = 1
                                    ' Layer LT belongs to group DL. Communications types go to DT
                                    ' and DL instead, so the layer named DL is not this group's
                                    ' layer.
                                    ss = "LT"
                                    cno = createlayer1(ss, num)
                                ElseIf pst = "RQ" Then
                                    r = 255
                                    g = 0
                                    b = 255
                                    num = 6
                                    ss = "RT"
                                    cno = createlayer1(ss, num)
                                ElseIf pst = "TX" Then
                                    r = 0
                                    g = 255
                                    b = 0
                                    num = 3
                                    ss = "DT"
                                    cno = createlayer1(ss, num)
                                ElseIf pst = "GY" Then
                                    r = 255
                                    g = 255
                                    b = 255
                                    num = 7
                                    ss = "GT"
                                    cno = createlayer1(ss, num)

                                ElseIf pst = "ZH" Then
                                    r = 9
                                    g = 0
                                    b = 38
                                    num = 248
                                    ss = "ZHT"
                                    cno = createlayer1(ss, num)

                                ElseIf pst = "BM" Then
                                    r = 191
                                    g = 0
                                    b = 255
                                    num = 200
                                    ss = "BMT"
                                    cno = createlayer1(ss, num)

                                End If
                            End If
                            pm.MeterProgress()
                        Next
                    End If

                Catch ex As Exception
                End Try
                Try
                    If ds4.Tables(0).Rows.Count > 0 Then
                        For i3 = 0 To gs3 - 1
                            pst = ""
                            pst = ds4.Tables(0).Rows(i3)("ztype").ToString
                            If pst <> "" Then
                                If pst = "GS" Then
                                    r = 0
                                    g = 0
                                    b = 255
                                    num = 5
                                    ' Line layers mirror the text layers. GS gives JL beside JT,
                                    ' DL gives LL beside LT, and so on for each group.
                                    ss = "JL"
                                    cno = createlayer1(ss, num)
                                ElseIf pst = "PS" Then
                                    r = 0
                                    g = 255
                                    b = 255
                                    num = 4
                                    ' PS again gets two layers here, WL and YL, with the same
                                    ' indices as WT and YT.
                                    ss = "WL"
                                    cno = createlayer1(ss, num)
                                    r = 255
                                    g = 191
                                    b = 0
                                    num = 40
                                    ss = "YL"
                                    cno = createlayer1(ss, num)
                                ElseIf pst = "DL" Then
                                    r = 255
                                    g = 0
                                    b = 0
                                    num = 1
                                    ss = "LL"
                                    cno = createlayer1(ss, num)
                                ElseIf pst = "RQ" Then
                                    r = 255
                                    g = 0
                                    b = 255
                                    num = 6
                                    ss = "RL"
                                    cno = createlayer1(ss, num)
                                ElseIf pst = "TX" Then
                                    r = 0
                                    g = 255
                                    b = 0
                                    num = 3
                                    ' Layer DL here is the line layer of group TX. The pipe and
                                    ' point loops send the communications type codes to it.
                                    ss = "DL"
                                    cno = createlayer1(ss, num)
                                ElseIf pst = "GY" Then
                                    r = 255
                                    g = 255
                                    b = 255
                                    num = 7
                                    ss = "GL"
                                    cno = createlayer1(ss, num)

                                ElseIf pst = "ZH" Then
                                    r = 9
                                    g = 0
                                    b = 38
                                    num = 248
                                    ss = "ZHL"
                                    cno = createlayer1(ss, num)

                                ElseIf pst = "BM" Then
                                    r = 191
                                    g = 0
                                    b = 255
                                    num = 200
                                    ss = "BML"
                                    cno = createlayer1(ss, num)
                                End If
                            End If
                            pm.MeterProgress()
                        Next
                    End If
                Catch ex As Exception
                    ' Only this layer loop shows its error in a message box; the other layer loops
                    ' end silently. The remaining rows of this loop are then not processed.
                    MsgBox(ex.Message)
                End Try
                ' These layers are shared by all groups in the grouped scheme.
                cno = createlayer1("BD", 7)
                cno = createlayer1("TK", 7)
                ' These three calls have no Try around them. A failure here leaves the Using
                ' block, whose disposal discards all changes made in the transaction.
                cno = createlayer1("DX", 252)
            End If

            ' The layer table indexer throws for a missing name. Every lookup below relies on the
            ' layers created above.
            layertb = trans.GetObject(adb.LayerTableId, OpenMode.ForWrite)
            ltr = New LayerTableRecord

            ' These defaults cover the first pipe. Each row reassigns them before use.
            rotation2 = 0
            ftext = ""
            FLAG = ""
            lineweight = ""

            Try
                ' Rows of ds2 are visited by index up to linenum - 1. Every iteration, drawn or
                ' not, ends at nextline.
                If ds2.Tables(0).Rows.Count > 0 Then
                    For i2 = 0 To linenum - 1
                        ' These defaults apply when the columns are null: type DX and ztype GS. An
                        ' untyped pipe is therefore treated as GS when its elevation is chosen.
                        ss1 = "DX"
                        lineweight = "GS"
                        ' A missing column throws here, and the Catch keeps the defaults for both
                        ' values.
                        Try
                            If Not IsDBNull(ds2.Tables(0).Rows(i2)("type")) Then
                                ss1 = ds2.Tables(0).Rows(i2)("type").ToString
                            End If
                            If Not IsDBNull(ds2.Tables(0).Rows(i2)("ztype")) Then
                                lineweight = ds2.Tables(0).Rows(i2)("ztype").ToString
                            End If

                        Catch ex As Exception

                        End Try
                        ' FLAG is cleared per pipe, so an EmBed value never carries over to the
                        ' next row.
                        FLAG = ""
                        Try
                            ' EmBed only matters for DL and TX pipes, where it decides between
                            ' bottom and crown elevation.
                            If Not IsDBNull(ds2.Tables(0).Rows(i2)("EmBed")) Then
                                FLAG = ds2.Tables(0).Rows(i2)("EmBed").ToString
                            End If
                        Catch ex As Exception

                        End Try
                        If xjctbz = "0" Then
                            Try
                                ' Example: type JS looks up JSLine, the layer made by the
                                ' line-type loop.
                                ss = ss1 & "Line"
                                ' The lookup fails for a type with no layer. The Catch then leaves
                                ' the current layer unchanged, so the pipe is drawn on whatever
                                ' layer was current.
                                ltr = trans.GetObject(layertb(ss), OpenMode.ForWrite)
                                adb.Clayer = ltr.ObjectId
                            Catch ex As Exception

                            End Try
                        Else
                            ' In the grouped scheme each group has one line layer. HS and WS go to
                            ' WL, and YS and AS go to YL, the two line layers created for PS.
                            If ss1 = "JS" Or ss1 = "ZS" Or ss1 = "OS" Then
                                ' Example: ZS goes to JL. ss is not cleared before this chain, so
                                ' a type code in none of the lists keeps the name left in ss by
                                ' the previous step.
                                ss = "JL"
                            ElseIf ss1 = "HS" Or ss1 = "WS" Then
                                ss = "WL"
                            ElseIf ss1 = "YS" Or ss1 = "AS" Then
                                ss = "YL"
                            ElseIf ss1 = "GD" Or ss1 = "SD" Or ss1 = "FD" Or ss1 = "LD" Or ss1 = "ZX" Or ss1 = "QD" Then
                                ' Layer LL is the DL group's line layer, so GD, SD and the other
                                ' power codes land there.
                                ss = "LL"
                            ElseIf ss1 = "MQ" Or ss1 = "YQ" Or ss1 = "TQ" Then
                                ss = "RL"
                            ElseIf ss1 = "DX" Or ss1 = "YD" Or ss1 = "LT" Or ss1 = "TV" Or ss1 = "GB" Or ss1 = "EX" Or ss1 = "JX" Or ss1 = "JT" Or ss1 = "KX" Or ss1 = "SZ" Or ss1 = "QT" Then
                                ' The communications codes use layer DL, which was created for
                                ' ztype TX.
                                ss = "DL"
                            ElseIf ss1 = "SY" Or ss1 = "RL" Or ss1 = "DQ" Or ss1 = "FS" Or ss1 = "QG" Then
                                ' RL appears here as a type code, which sends it to GL. It is also
                                ' the name of the MQ group's line layer.
                                ss = "GL"
                            ElseIf ss1 = "ZH" Then
                                ss = "ZHL"
                            ElseIf ss1 = "BM" Then
                                ss = "BML"
                            End If

                            Try
                                ' A missing layer name throws here, and the Catch leaves the
                                ' current layer as it was.
                                ltr = trans.GetObject(layertb(ss), OpenMode.ForWrite)
                                adb.Clayer = ltr.ObjectId
                            Catch ex As Exception

                            End Try
                        End If

                        ' These are reset for every row, so a failed read cannot leave the
                        ' previous pipe's coordinates in place. A zero left here then triggers the
                        ' skip below.
                        starty = 0 : startx = 0 : starth = 0
                        endy = 0 : endx = 0 : endh = 0
                        x0 = 0 : y0 = 0 : z0 = 0


                        Try
                            If Not IsDBNull(ds2.Tables(0).Rows(i2)("startY")) Then
                                ' The string is converted to Double implicitly. A non-numeric
                                ' value throws into the Catch below, and every later field in this
                                ' block keeps its reset value of zero.
                                starty = ds2.Tables(0).Rows(i2)("startY").ToString
                            End If
                            If Not IsDBNull(ds2.Tables(0).Rows(i2)("startX")) Then
                                startx = ds2.Tables(0).Rows(i2)("startX").ToString
                            End If
                            If Not IsDBNull(ds2.Tables(0).Rows(i2)("startH")) Then
                                starth = ds2.Tables(0).Rows(i2)("startH").ToString
                            End If

                            If Not IsDBNull(ds2.Tables(0).Rows(i2)("endY")) Then
                                endy = ds2.Tables(0).Rows(i2)("endY").ToString
                            End If
                            If Not IsDBNull(ds2.Tables(0).Rows(i2)("endX")) Then
                                endx = ds2.Tables(0).Rows(i2)("endX").ToString
                            End If
                            If Not IsDBNull(ds2.Tables(0).Rows(i2)("endH")) Then
                                endh = ds2.Tables(0).Rows(i2)("endH").ToString
                            End If

                            ' starth keeps startH unless the column for this ztype is non-null.
                            ' GS, RQ, GY and BM use crown and PS and ZH use bottom. DL and TX use
                            ' bottom only when EmBed is one of the listed trench kinds, otherwise
                            ' crown. Any other ztype uses bottom.
                            If lineweight = "GS" Or lineweight = "RQ" Or lineweight = "GY" Or lineweight = "BM" Then
                                ' Example: ztype GS with startH 12.0 and startcrow 11.2 gives
                                ' starth 11.2. A null startcrow leaves 12.0.
                                If Not IsDBNull(ds2.Tables(0).Rows(i2)("startcrow")) Then
                                    starth = ds2.Tables(0).Rows(i2)("startcrow").ToString
                                End If
                            ElseIf lineweight = "PS" Or lineweight = "ZH" Then
                                If Not IsDBNull(ds2.Tables(0).Rows(i2)("startbottom")) Then
                                    starth = ds2.Tables(0).Rows(i2)("startbottom").ToString
                                End If
                            ElseIf lineweight = "DL" Or lineweight = "TX" Then
                                If FLAG = "方沟" Or FLAG = "管沟" Or FLAG = "矩形管沟" Or FLAG = "小型管沟" Or FLAG = "圆形管沟" Or FLAG = "拱形管沟" Then
                                    If Not IsDBNull(ds2.Tables(0).Rows(i2)("startbottom")) Then
                                        starth = ds2.Tables(0).Rows(i2)("startbottom").ToString
                                    End If
                                Else
                                    If Not IsDBNull(ds2.Tables(0).Rows(i2)("startcrow")) Then
                                        starth = ds2.Tables(0).Rows(i2)("startcrow").ToString
                                    End If
                                End If
                            Else
                                ' Any ztype outside the lists above takes startbottom when it is
                                ' non-null. For example, startbottom 9.5 becomes the start
                                ' elevation.
                                If Not IsDBNull(ds2.Tables(0).Rows(i2)("startbottom")) Then
                                    starth = ds2.Tables(0).Rows(i2)("startbottom").ToString
                                End If
                            End If
                            ' The end elevation follows the same choice, so both ends of a pipe
                            ' always come from the same kind of column.
                            If lineweight = "GS" Or lineweight = "RQ" Or lineweight = "GY" Or lineweight = "BM" Then
                                If Not IsDBNull(ds2.Tables(0).Rows(i2)("endcrow")) Then
                                    endh = ds2.Tables(0).Rows(i2)("endcrow").ToString
                                End If
                            ElseIf lineweight = "PS" Or lineweight = "ZH" Then
                                If Not IsDBNull(ds2.Tables(0).Rows(i2)("endbottom")) Then
                                    endh = ds2.Tables(0).Rows(i2)("endbottom").ToString
                                End If
                            ElseIf lineweight = "DL" Or lineweight = "TX" Then
                                If FLAG = "方沟" Or FLAG = "管沟" Or FLAG = "矩形管沟" Or FLAG = "小型管沟" Or FLAG = "圆形管沟" Or FLAG = "拱形管沟" Then
                                    If Not IsDBNull(ds2.Tables(0).Rows(i2)("endbottom")) Then
                                        endh = ds2.Tables(0).Rows(i2)("endbottom").ToString
                                    End If
                                Else
                                    If Not IsDBNull(ds2.Tables(0).Rows(i2)("endcrow")) Then
                                        endh = ds2.Tables(0).Rows(i2)("endcrow").ToString
                                    End If
                                End If
                            Else
                                If Not IsDBNull(ds2.Tables(0).Rows(i2)("endbottom")) Then
                                    endh = ds2.Tables(0).Rows(i2)("endbottom").ToString
                                End If
                            End If
                            ljm = 0
                            ' ljm is passed to addline for this pipe. A null column leaves it at
                            ' 0.
                            If Not IsDBNull(ds2.Tables(0).Rows(i2)("ljm")) Then
                                ljm = ds2.Tables(0).Rows(i2)("ljm").ToString
                            End If
                        Catch ex As Exception

                        End Try
                        ' A zero coordinate counts as missing. The pipe is not drawn and gets no
                        ' label, but it still advances the meter.
                        If starty = 0 Or startx = 0 Or endy = 0 Or endx = 0 Then
                            ' The jump skips the line, the PS_LX symbol and the label together.
                            GoTo nextline
                        End If
                        ' Database Y becomes drawing X and database X becomes drawing Y, with the
                        ' elevation chosen above as Z. Swapping these would mirror the whole
                        ' network.
                        startp = New Point3d(starty, startx, starth)
                        endp = New Point3d(endy, endx, endh)

                        ' addline receives both end points, carrying the elevations chosen above,
                        ' together with the pipe's ljm.
                        co = addline(startp, endp, ljm)

                        Try
                            ' Only drainage types HS, YS, WS and AS get the PS_LX symbol on each
                            ' pipe.
                            If ss1 = "HS" Or ss1 = "YS" Or ss1 = "WS" Or ss1 = "AS" Then
                                ' lxjd is reset for every drainage pipe, so a null lxjd gives
                                ' rotation 0 rather than the previous pipe's angle.
                                lxjd = 0
                                If Not IsDBNull(ds2.Tables(0).Rows(i2)("lxjd")) Then
                                    lxjd = ds2.Tables(0).Rows(i2)("lxjd").ToString
                                End If
                                ' This is the midpoint of the segment: start (100, 200) and end
                                ' (110, 220) give (105, 210). The symbol is rotated by lxjd and
                                ' scaled by i, like the point symbols.
                                Dim p As Point3d = New Point3d((endy + starty) / 2, (endx + startx) / 2, (endh + starth) / 2)
                                ' With BlockCount 500 the symbol gets scale 0.5 on all three axes,
                                ' and 1 at 1000.
                                Dim st1 As New Scale3d(i, i, i)
                                ' A failed insert, for example when the PS_LX block is not in the
                                ' drawing, is caught. The pipe still keeps its line and may still
                                ' get its label.
                                co2 = Insertblockref("PS_LX", p, st1, lxjd)
                            End If
                        Catch ex As Exception

                        End Try

                        ' In the per-type scheme pipe labels go to the type's MARK layer, not to
                        ' its ANNEXE layer.
                        If xjctbz = "0" Then
                            Try
                                ' Symbol table names are case-insensitive, so "Mark" finds the
                                ' layer created as "MARK".
                                ss = ss1 & "Mark"
                                ltr = trans.GetObject(layertb(ss), OpenMode.ForWrite)
                                adb.Clayer = ltr.ObjectId
                            Catch ex As Exception

                            End Try
                        Else
                            If ss1 = "JS" Or ss1 = "ZS" Or ss1 = "OS" Then
                                ' In the grouped scheme pipe labels use the group's text layer.
                                ' HS, for example, goes to WT and GD goes to LT.
                                ss = "JT"
                            ElseIf ss1 = "HS" Or ss1 = "WS" Then
                                ss = "WT"
                            ElseIf ss1 = "YS" Or ss1 = "AS" Then
                                ss = "YT"
                            ElseIf ss1 = "GD" Or ss1 = "SD" Or ss1 = "FD" Or ss1 = "LD" Or ss1 = "ZX" Or ss1 = "QD" Then
                                ss = "LT"
                            ElseIf ss1 = "MQ" Or ss1 = "YQ" Or ss1 = "TQ" Then
                                ss = "RT"
                            ElseIf ss1 = "DX" Or ss1 = "YD" Or ss1 = "LT" Or ss1 = "TV" Or ss1 = "GB" Or ss1 = "EX" Or ss1 = "JX" Or ss1 = "JT" Or ss1 = "KX" Or ss1 = "SZ" Or ss1 = "QT" Then
                                ' Communications types go to DT, the text layer made for ztype TX.
                                ss = "DT"
                            ElseIf ss1 = "SY" Or ss1 = "RL" Or ss1 = "DQ" Or ss1 = "FS" Or ss1 = "QG" Then
                                ss = "GT"
                            ElseIf ss1 = "ZH" Then
                                ss = "ZHT"
                            ElseIf ss1 = "BM" Then
                                ss = "BMT"
                            End If

                            Try
                                ltr = trans.GetObject(layertb(ss), OpenMode.ForWrite)
                                adb.Clayer = ltr.ObjectId
                            Catch ex As Exception

                            End Try
                        End If


                        ' ftext is cleared per pipe. A row whose label columns all fail therefore
                        ' yields an empty label rather than the previous pipe's.
                        ftext = ""
                        Try
                            ' The label uses hole counts when TotalHole is neither "0" nor empty,
                            ' so 6 and 4 give "6/4". Otherwise it uses CabNum under the same test,
                            ' and otherwise PSize.
                            If ss1 = "GD" Or ss1 = "SD" Or ss1 = "FD" Or ss1 = "LD" Or ss1 = "ZX" Or ss1 = "QD" Or ss1 = "DX" Or ss1 = "TV" Or ss1 = "YD" Or ss1 = "LT" Or ss1 = "GB" Or ss1 = "EX" Or ss1 = "JX" Or ss1 = "JT" Or ss1 = "KX" Or ss1 = "SZ" Or ss1 = "QT" Then
                                ' A null TotalHole reads as an empty string and falls through to
                                ' CabNum. A null CabNum likewise falls through to PSize.
                                If ds2.Tables(0).Rows(i2)("TotalHole").ToString <> "0" And ds2.Tables(0).Rows(i2)("TotalHole").ToString <> "" Then
                                    ' A null UsedHole reads as empty, giving a label such as "6/".
                                    ftext = "" & ds2.Tables(0).Rows(i2)("TotalHole").ToString & "/" & ds2.Tables(0).Rows(i2)("UsedHole").ToString
                                ElseIf ds2.Tables(0).Rows(i2)("CabNum").ToString <> "0" And ds2.Tables(0).Rows(i2)("CabNum").ToString <> "" Then
                                    ftext = ds2.Tables(0).Rows(i2)("CabNum").ToString
                                ElseIf Not IsDBNull(ds2.Tables(0).Rows(i2)("PSize")) Then
                                    ftext = ds2.Tables(0).Rows(i2)("PSize").ToString
                                End If
                            Else
                                ' Types outside the cable list, such as JS or HS, are labelled by
                                ' PSize alone.
                                If Not IsDBNull(ds2.Tables(0).Rows(i2)("PSize")) Then
                                    ftext = ds2.Tables(0).Rows(i2)("PSize").ToString
                                End If
                            End If

                            ' Optional decorations are applied in this order. With dndmcc "1" a
                            ' numeric size 300 becomes "DN300". With dmcczl "1" the type is
                            ' prefixed, giving "JS DN300". With dmcccl "1" the material is
                            ' appended, giving "JS DN300 PE".
                            If dndmcc = "1" Then
                                ' IsNumeric accepts plain numbers such as 300 or 150.5. A size
                                ' such as 300x200 fails the test and gets no prefix.
                                If IsNumeric(ftext) Then
                                    ftext = "DN" & ftext
                                End If
                            End If
                            If dmcczl = "1" Then
                                ' The type is prefixed even when ftext is empty, giving "JS " for
                                ' a JS pipe with no size.
                                ftext = ss1 & " " & ftext
                            End If

                            ' If the Material column cannot be read, the Catch keeps the label
                            ' built so far.
                            pst = ds2.Tables(0).Rows(i2)("Material").ToString
                            ' A null Material reads as empty, so with dmcccl "1" the label gains
                            ' only a trailing space.
                            If dmcccl = "1" Then
                                ftext = ftext & " " & pst
                            End If
                        Catch ex As Exception
                        End Try

                        Try
                            If Not IsDBNull(ds2.Tables(0).Rows(i2)("diaX")) Then
                                ' x0 and y0 were reset to 0 together with the coordinates. A null
                                ' diaX or diaY therefore triggers the label skip below.
                                x0 = ds2.Tables(0).Rows(i2)("diaX").ToString
                            End If

                            If Not IsDBNull(ds2.Tables(0).Rows(i2)("diaY")) Then
                                y0 = ds2.Tables(0).Rows(i2)("diaY").ToString
                            End If

                        Catch ex As Exception

                        End Try
                        ' Labels sit at diaX, diaY in their own order, without the Y/X swap used
                        ' for pipe ends. A zero in either skips only the label, because the pipe
                        ' has already been drawn.
                        If x0 = 0 Or y0 = 0 Then
                            GoTo nextline
                        End If
                        ' z0 is only ever set to 0 in this method. Labels therefore lie at
                        ' elevation 0, while the pipe ends carry their elevations.
                        p2 = New Point3d(x0, y0, z0)
                        rotation2 = 0
                        Try
                            If Not IsDBNull(ds2.Tables(0).Rows(i2)("bzjd")) Then
                                ' rotation2 is reset to 0 before this read for each row, so a null
                                ' bzjd gives a horizontal label.
                                rotation2 = ds2.Tables(0).Rows(i2)("bzjd").ToString
                            End If
                        Catch ex As Exception

                        End Try
                        pipelength = 0
                        Try
                            If Not IsDBNull(ds2.Tables(0).Rows(i2)("PipeLength")) Then
                                ' A null PipeLength leaves 0, which fails the length test, so such
                                ' a pipe gets no label.
                                pipelength = ds2.Tables(0).Rows(i2)("PipeLength").ToString
                            End If
                        Catch ex As Exception

                        End Try
                        'annexetext....
                        Try
                            ' Short pipes get no size label. PipeLength is compared with
                            ' BlockCount / 1000 * 5, which is 2.5 at 500 and 5 at 1000.
                            If pipelength > BlockCount / 1000 * 5 Then
                                ' Example: with BlockCount 500, PipeLength 3.0 passes because 3.0
                                ' > 2.5, while exactly 2.5 does not. The new label's id comes back
                                ' in co2.
                                co2 = addtext(p2, ftext, scale, rotation2)
                                ' The label is reopened for write through this transaction so its
                                ' justification can change before the commit.
                                Dim t1 As DBText = trans.GetObject(co2, OpenMode.ForWrite)
                                ' With BaseCenter justification the text is placed by
                                ' AlignmentPoint. It must be set to p2 so the label centres on the
                                ' stored position.
                                t1.Justify = AttachmentPoint.BaseCenter
                                t1.AlignmentPoint = p2
                            End If

                        Catch ex As Exception

                        End Try

nextline:

                        ' Every pipe row reaches this call, including rows skipped by GoTo
                        ' nextline, so the meter ends at the limit set from pitnum + linenum + gs1
                        ' + gs3. Keep the label directly before it.
                        pm.MeterProgress()

                    Next
                End If

            Catch ex As Exception

            End Try

            ' These hold point values across the loop, and each is set again per row before use.
            ftext1 = ""
            sdh = ""
            texth = ""

            Try
                If ds1.Tables(0).Rows.Count > 0 Then
                    ' Each point row runs in two stages with separate Try blocks, the symbol first
                    ' and then the label. A failure in the first stage does not stop the second.
                    For i1 = 0 To pitnum - 1

                        Try
                            ' A null Type falls back to "GS", which matches none of the symbol
                            ' groups below.
                            ss1 = "GS"
                            ' A missing Type column throws to the Catch that ends this block.
                            If Not IsDBNull(ds1.Tables(0).Rows(i1)("Type")) Then
                                ss1 = ds1.Tables(0).Rows(i1)("Type").ToString
                            End If
                            ' Example: type HS looks up HSPoint, made by the point-type loop.
                            If xjctbz = "0" Then
                                Try
                                    ss = ss1 & "Point"
                                    ltr = trans.GetObject(layertb(ss), OpenMode.ForWrite)
                                    adb.Clayer = ltr.ObjectId
                                Catch ex As Exception

                                End Try
                            Else
                                ' In the grouped scheme each point goes on its group's line layer,
                                ' not on a separate point layer.
                                If ss1 = "JS" Or ss1 = "ZS" Or ss1 = "OS" Then
                                    ss = "JL"
                                ElseIf ss1 = "HS" Or ss1 = "WS" Then
                                    ss = "WL"
                                ElseIf ss1 = "YS" Or ss1 = "AS" Then
                                    ss = "YL"
                                ElseIf ss1 = "GD" Or ss1 = "SD" Or ss1 = "FD" Or ss1 = "LD" Or ss1 = "ZX" Or ss1 = "QD" Then
                                    ss = "LL"
                                ElseIf ss1 = "MQ" Or ss1 = "YQ" Or ss1 = "TQ" Then
                                    ss = "RL"
                                ElseIf ss1 = "DX" Or ss1 = "YD" Or ss1 = "LT" Or ss1 = "TV" Or ss1 = "GB" Or ss1 = "EX" Or ss1 = "JX" Or ss1 = "JT" Or ss1 = "KX" Or ss1 = "SZ" Or ss1 = "QT" Then
                                    ss = "DL"
                                ElseIf ss1 = "SY" Or ss1 = "RL" Or ss1 = "DQ" Or ss1 = "FS" Or ss1 = "QG" Then
                                    ss = "GL"
                                ElseIf ss1 = "ZH" Then
                                    ss = "ZHL"
                                ElseIf ss1 = "BM" Then
                                    ss = "BML"
                                End If

                                ' This lookup has no local Try. A missing name jumps to the Catch
                                ' that ends this block, so the reads and the symbol that follow
                                ' are skipped for this row.
                                ltr = trans.GetObject(layertb(ss), OpenMode.ForWrite)
                                adb.Clayer = ltr.ObjectId
                            End If

                            ' A null Subsid reads as an empty string here. That matches no listed
                            ' name and so leads to the group's default symbol.
                            sdh = ""
                            If Not IsDBNull(ds1.Tables(0).Rows(i1)("Type")) Then
                                sdh = ds1.Tables(0).Rows(i1)("Subsid").ToString
                            End If
                            texth = ""
                            If Not IsDBNull(ds1.Tables(0).Rows(i1)("Feature")) Then
                                ' texth is consulted only when Subsid gave the group's default
                                ' block.
                                texth = ds1.Tables(0).Rows(i1)("Feature").ToString
                            End If
                            rotation1 = 0
                            If Not IsDBNull(ds1.Tables(0).Rows(i1)("Rotation")) Then
                                ' rotation1 turns only the symbol. The label stage resets it to 0.
                                rotation1 = ds1.Tables(0).Rows(i1)("Rotation").ToString
                            End If
                            ljm = 0
                            If Not IsDBNull(ds1.Tables(0).Rows(i1)("ljm")) Then
                                ' ljm goes to addpoint for this point, and a null column leaves it
                                ' at 0.
                                ljm = ds1.Tables(0).Rows(i1)("ljm").ToString
                            End If

                            ' Resetting here keeps a null Y, X or High from reusing the previous
                            ' point's value.
                            starty = 0 : startx = 0 : starth = 0
                            If Not IsDBNull(ds1.Tables(0).Rows(i1)("Y")) Then
                                starty = ds1.Tables(0).Rows(i1)("Y").ToString
                            End If
                            If Not IsDBNull(ds1.Tables(0).Rows(i1)("X")) Then
                                startx = ds1.Tables(0).Rows(i1)("X").ToString
                            End If
                            If Not IsDBNull(ds1.Tables(0).Rows(i1)("High")) Then
                                starth = ds1.Tables(0).Rows(i1)("High").ToString
                            End If

                            ' A point with a zero coordinate gets neither a symbol nor a label.
                            If starty = 0 Or startx = 0 Then
                                GoTo skippit
                            End If


                            ' Points use the same Y/X swap as pipe ends, with High as Z.
                            p1 = New Point3d(starty, startx, starth)
                            ' addpoint receives the swapped position and the point's ljm.
                            co = addpoint(p1, ljm)

                            ' blkname is cleared per point, so a previous symbol name never
                            ' carries over.
                            blkname = ""

                            ' Subsid picks the block within the type group, and the first matching
                            ' branch wins. The order of branches therefore decides the symbol for
                            ' any value tested more than once.
                            If ss1 = "JS" Or ss1 = "ZS" Or ss1 = "OS" Then
                                ' Example: a JS point whose Subsid is not in this list gets
                                ' GS_TCD. The Feature check below may then refine it.
                                If sdh = "检修井" Then
                                    blkname = "GS_JXJ"
                                ElseIf sdh = "阀门井" Then
                                    blkname = "GS_FMJ_1"
                                ElseIf sdh = "水表井" Then
                                    blkname = "GS_SBJ"
                                ElseIf sdh = "消防井" Then
                                    blkname = "GS_XFJ"
                                ElseIf sdh = "排气阀" Then
                                    blkname = "GS_PQF"
                                ElseIf sdh = "排泥阀" Then
                                    blkname = "GS_PNF"
                                ElseIf sdh = "消防井" Then
                                    blkname = "GS_XFJ"
                                ElseIf sdh = "未知井" Then
                                    blkname = "GS_WZJ"
                                ElseIf sdh = "通风井" Then
                                    blkname = "GS_TFJ"
                                ElseIf sdh = "蝶阀" Then
                                    blkname = "GS_DF"
                                ElseIf sdh = "闸阀" Then
                                    blkname = "GS_ZF"
                                ElseIf sdh = "阀门" Then
                                    blkname = "GS_FM"
                                ElseIf sdh = "水表" Then
                                    blkname = "GS_SB"
                                ElseIf sdh = "消火栓" Or sdh = "消防栓" Then
                                    blkname = "GS_XHS"
                                ElseIf sdh = "排气阀" Then
                                    blkname = "GS_FM"
                                ElseIf sdh = "排泥阀" Then
                                    blkname = "GS_FM"
                                ElseIf sdh = "止回阀" Then
                                    blkname = "GS_FM"
                                ElseIf sdh = "闸阀" Then
                                    blkname = "GS_FM"
                                ElseIf sdh = "蝶阀" Then
                                    blkname = "GS_FM"
                                ElseIf sdh = "水鹤" Then
                                    blkname = "GS_JXJ"
                                ElseIf sdh = "流量计" Then
                                    blkname = "GS_SB"
                                ElseIf sdh = "预留口" Then
                                    blkname = "GS_YLK"
                                ElseIf sdh = "蒙板" Then
                                    blkname = "GS_TCD"
                                ElseIf sdh = "进水口" Then
                                    blkname = "GS_JSK"
                                ElseIf sdh = "出水口" Then
                                    blkname = "GS_CSK"
                                ElseIf sdh = "伸缩器" Then
                                    blkname = "GS_TCD"
                                ElseIf sdh = "出地点" Or sdh = "入地点" Or sdh = "出入地" Then
                                    blkname = "GS_CRD"
                                ElseIf sdh = "排气井" Then
                                    blkname = "GS_PQJ"
                                ElseIf sdh = "排沙井" Then
                                    blkname = "GS_JXJ"
                                ElseIf sdh = "窨井" Then
                                    blkname = "GS_JXJ"

                                ElseIf sdh = "泵站" Then
                                    blkname = "GS_BZ"
                                ElseIf sdh = "水池" Then
                                    blkname = "GS_SC"
                                ElseIf sdh = "水塔" Then
                                    blkname = "GS_ST"
                                ElseIf sdh = "水源井" Then
                                    blkname = "GS_SYJ"
                                Else
                                    blkname = "GS_TCD"
                                End If
                                ' Feature refines only the group's default symbol. A symbol chosen
                                ' from Subsid is never replaced by Feature.
                                If blkname = "GS_TCD" Then
                                    ' Example: an empty Subsid with a Feature in this list picks
                                    ' that Feature's block. Any other Feature keeps GS_TCD.
                                    If texth = "非普查区去向" Then
                                        blkname = "GS_FPCQX"
                                    ElseIf texth = "变径" Then
                                        blkname = "GS_BJ"
                                    ElseIf texth = "终止点" Then
                                        blkname = "GS_TCD"
                                    ElseIf texth = "裸露点" Then
                                        blkname = "GS_LLD"
                                    ElseIf texth = "管帽" Then
                                        blkname = "GS_GM"
                                    ElseIf texth = "预留口" Then
                                        blkname = "GS_YLK"
                                    End If
                                End If

                            ElseIf ss1 = "HS" Or ss1 = "YS" Or ss1 = "WS" Or ss1 = "AS" Then
                                ' The drainage group uses PS_ blocks. The chain tests for an
                                ' inspection well first.
                                If sdh = "检查井" Then
                                    ' For an inspection well the type itself picks the rain,
                                    ' sewage or generic symbol.
                                    If ss1 = "YS" Then
                                        blkname = "PS_YSJ"
                                    ElseIf ss1 = "WS" Then
                                        blkname = "PS_WSJ"
                                    Else
                                        blkname = "PS_JCJ"
                                    End If
                                ElseIf sdh = "雨水井" Then
                                    blkname = "PS_YSJ"
                                ElseIf sdh = "污水井" Then
                                    blkname = "PS_WSJ"
                                ElseIf sdh = "跌水井" Then
                                    blkname = "PS_DSJ"
                                ElseIf sdh = "水封井" Then
                                    blkname = "PS_JCJ"
                                ElseIf sdh = "冲洗井" Then
                                    blkname = "PS_CXJ"
                                ElseIf sdh = "排气井" Then
                                    blkname = "PS_PQJ"
                                ElseIf sdh = "沉泥井" Or sdh = "溢流井" Or sdh = "倒虹井" Or sdh = "泵井" Or sdh = "连接暗井" Then
                                    If ss1 = "YS" Then
                                        blkname = "PS_YSJ"
                                    ElseIf ss1 = "WS" Then
                                        blkname = "PS_WSJ"
                                    Else
                                        blkname = "PS_JCJ"
                                    End If
                                ElseIf sdh = "未知井" Then
                                    blkname = "PS_WZJ"
                                ElseIf sdh = "通风井" Then
                                    blkname = "PS_TFJ"
                                ElseIf sdh = "阀门" Then
                                    blkname = "PS_FM"
                                ElseIf sdh = "雨落口" Then
                                    blkname = "PS_JSK"
                                ElseIf sdh = "进水口" Then
                                    blkname = "PS_JSK"
                                ElseIf sdh = "出水口" Then
                                    blkname = "PS_CSK"
                                ElseIf sdh = "预留口" Then
                                    blkname = "PS_YLK"
                                ElseIf sdh = "化粪池" Then
                                    blkname = "PS_HFC"
                                ElseIf sdh = "隔油池" Then
                                    blkname = "PS_CDC"
                                ElseIf sdh = "沉淀池" Then
                                    blkname = "PS_CDC"
                                ElseIf sdh = "雨水篦" Or sdh = "雨篦" Or sdh = "污水篦" Or sdh = "污篦" Then
                                    blkname = "PS_YSB"
                                ElseIf sdh = "泵站" Then
                                    blkname = "PS_BZ"
                                Else
                                    blkname = "PS_TCD"
                                End If
                                ' As in the other groups, only the default PS_TCD is refined by
                                ' Feature.
                                If blkname = "PS_TCD" Then
                                    If texth = "非普查区去向" Then
                                        blkname = "PS_FPCQX"
                                    ElseIf texth = "变径" Then
                                        blkname = "PS_BJ"
                                    ElseIf texth = "裸露点" Then
                                        blkname = "PS_LLD"
                                    ElseIf texth = "进水口" Then
                                        blkname = "PS_JSK"
                                    ElseIf texth = "出水口" Then
                                        blkname = "PS_CSK"
                                    ElseIf texth = "预留口" Then
                                        blkname = "PS_YLK"
                                    End If
                                End If

                            ElseIf ss1 = "GD" Or ss1 = "SD" Or ss1 = "FD" Or ss1 = "LD" Or ss1 = "ZX" Or ss1 = "QD" Then
                                ' Power types use DL_ blocks, while their grouped-scheme layers
                                ' are LL and LT.
                                If sdh = "检修井" Then
                                    blkname = "DL_JXJ"
                                ElseIf sdh = "手孔井" Then
                                    blkname = "DL_SK"
                                ElseIf sdh = "人孔井" Then
                                    blkname = "DL_RK"
                                ElseIf sdh = "未知井" Then
                                    blkname = "DL_WZJ"
                                ElseIf sdh = "通风井" Then
                                    blkname = "DL_TFJ"
                                ElseIf sdh = "中间接头井" Then
                                    blkname = "DL_JXJ"
                                ElseIf sdh = "灯杆" Or sdh = "路灯" Then
                                    blkname = "DL_LD"
                                ElseIf sdh = "电线杆" Or sdh = "电杆" Then
                                    blkname = "DL_DXG"
                                ElseIf sdh = "配电房" Or sdh = "配电箱" Or sdh = "配电房箱" Then
                                    blkname = "DL_JXX"
                                ElseIf sdh = "杆上变压器" Then
                                    blkname = "DL_BYQ"
                                ElseIf sdh = "地面变压器" Then
                                    blkname = "DL_BYQ"
                                ElseIf sdh = "路灯专用变压器" Then
                                    blkname = "DL_BYQ"
                                ElseIf sdh = "低压开关柜" Then
                                    blkname = "DL_KZG"
                                ElseIf sdh = "电力盖板" Then
                                    blkname = "DL_JXJ"
                                ElseIf sdh = "接线箱" Or sdh = "分线箱" Or sdh = "景观灯" Or sdh = "景观灯" Or sdh = "灯箱" Or sdh = "照明分线盒" Then
                                    blkname = "DL_JXX"
                                ElseIf sdh = "控制柜" Then
                                    blkname = "DL_KZG"
                                ElseIf sdh = "红绿灯" Then
                                    blkname = "DL_HLD"
                                ElseIf sdh = "信号灯" Then
                                    blkname = "DL_JTXHD"
                                ElseIf sdh = "上杆" Then
                                    blkname = "DL_SG"
                                ElseIf sdh = "出地点" Or sdh = "入地点" Or sdh = "出入地" Then
                                    blkname = "DL_CRD"
                                ElseIf sdh = "预留口" Then
                                    blkname = "DL_YLK"
                                ElseIf sdh = "配电箱" Then
                                    blkname = "DL_PDX"
                                ElseIf sdh = "铁塔" Or sdh = "塔架" Then
                                    blkname = "DL_TT"
                                ElseIf sdh = "高压铁塔" Then
                                    blkname = "DL_GYTT"
                                ElseIf sdh = "射灯" Or sdh = "地灯" Then
                                    blkname = "DL_SD"
                                Else
                                    blkname = "DL_TCD"
                                End If
                                If blkname = "DL_TCD" Then
                                    If texth = "非普查区去向" Then
                                        blkname = "DL_FPCQX"
                                    ElseIf texth = "裸露点" Then
                                        blkname = "DL_LLD"
                                    ElseIf texth = "预留口" Then
                                        blkname = "DL_YLK"
                                    ElseIf texth = "上杆" Then
                                        blkname = "DL_SG"
                                    End If
                                End If

                            ElseIf ss1 = "DX" Or ss1 = "YD" Or ss1 = "LT" Or ss1 = "TV" Or ss1 = "GB" Or ss1 = "EX" Or ss1 = "JX" Or ss1 = "JT" Or ss1 = "KX" Or ss1 = "SZ" Or ss1 = "QT" Then
                                ' Communications types use TX_ blocks and, in the grouped scheme,
                                ' layers DL and DT.
                                If sdh = "手孔" Or sdh = "电信手孔" Or sdh = "手孔井" Then
                                    blkname = "TX_SK"
                                ElseIf sdh = "人孔" Or sdh = "电信人孔" Or sdh = "人孔井" Then
                                    blkname = "TX_RK"
                                ElseIf sdh = "接线箱" Or sdh = "分线箱" Or sdh = "杆上交接箱" Then
                                    blkname = "TX_JXX"
                                ElseIf sdh = "未知井" Then
                                    blkname = "TX_WZJ"
                                ElseIf sdh = "通风井" Then
                                    blkname = "TX_TFJ"
                                ElseIf sdh = "电话亭" Then
                                    blkname = "TX_DHT"
                                ElseIf sdh = "单车控制箱" Then
                                    blkname = "TX_JXX"
                                ElseIf sdh = "监控器" Or sdh = "监视器" Then
                                    blkname = "TX_JKQ"
                                ElseIf sdh = "出地点" Or sdh = "入地点" Or sdh = "出入地" Then
                                    blkname = "TX_CRD"
                                ElseIf sdh = "电杆" Then
                                    blkname = "TX_DXG"
                                ElseIf sdh = "喇叭" Then
                                    blkname = "TX_TCD"
                                ElseIf sdh = "预留口" Then
                                    blkname = "TX_YLK"
                                ElseIf sdh = "摄像头" Then
                                    blkname = "TX_SXT"
                                Else
                                    blkname = "TX_TCD"
                                End If
                                If blkname = "TX_TCD" Then
                                    If texth = "非普查区去向" Then
                                        blkname = "TX_FPCQX"
                                    ElseIf texth = "裸露点" Then
                                        blkname = "TX_LLD"
                                    ElseIf texth = "上杆" Then
                                        blkname = "TX_SG"
                                    ElseIf texth = "预留口" Then
                                        blkname = "TX_YLK"
                                    End If
                                End If

                            ElseIf ss1 = "MQ" Or ss1 = "YQ" Or ss1 = "TQ" Then
                                ' Gas types use RQ_ blocks and, in the grouped scheme, layers RL
                                ' and RT.
                                If sdh = "检修井" Then
                                    blkname = "RQ_JXJ"
                                ElseIf sdh = "阀门井" Then
                                    blkname = "RQ_FMJ"
                                ElseIf sdh = "未知井" Then
                                    blkname = "RQ_WZJ"
                                ElseIf sdh = "通风井" Then
                                    blkname = "RQ_TFJ"
                                ElseIf sdh = "阀门" Then
                                    blkname = "RQ_FM"
                                ElseIf sdh = "凝水缸" Then
                                    blkname = "RQ_NSG"
                                ElseIf sdh = "盖堵" Then
                                    blkname = "RQ_GM"
                                ElseIf sdh = "出地点" Or sdh = "入地点" Or sdh = "出入地" Then
                                    blkname = "RQ_CRD"
                                ElseIf sdh = "预留口" Then
                                    blkname = "RQ_YLK"
                                ElseIf sdh = "调压箱" Then
                                    blkname = "RQ_TYX"

                                Else
                                    blkname = "RQ_TCD"
                                End If
                                If blkname = "RQ_TCD" Then
                                    If texth = "非普查区去向" Then
                                        blkname = "RQ_FPCQX"
                                    ElseIf texth = "变径" Then
                                        blkname = "RQ_BJ"
                                    ElseIf texth = "裸露点" Then
                                        blkname = "RQ_LLD"
                                    ElseIf texth = "管帽" Then
                                        blkname = "RQ_GM"
                                    End If
                                End If

                            ElseIf ss1 = "SY" Or ss1 = "RL" Or ss1 = "DQ" Or ss1 = "FS" Or ss1 = "QG" Then
                                ' SY, RL, DQ, FS and QG use GY_ blocks and, in the grouped scheme,
                                ' layers GL and GT.
                                If sdh = "检修井" Then
                                    blkname = "GY_JXJ"
                                ElseIf sdh = "阀门井" Then
                                    blkname = "GY_JXJ"
                                ElseIf sdh = "未知井" Then
                                    blkname = "GY_WZJ"
                                ElseIf sdh = "通风井" Then
                                    blkname = "GY_TFJ"
                                ElseIf sdh = "排污装置" Then
                                    blkname = "GY_TYX"
                                ElseIf sdh = "排液装置" Then
                                    blkname = "GY_TYX"
                                ElseIf sdh = "盖堵" Then
                                    blkname = "GY_GM"
                                ElseIf sdh = "预留口" Then
                                    blkname = "GY_YLK"
                                ElseIf sdh = "凝水缸" Then
                                    blkname = "GY_NSG"
                                ElseIf sdh = "出地点" Or sdh = "入地点" Or sdh = "出入地" Then
                                    blkname = "GY_CRD"
                                ElseIf sdh = "调压箱" Then
                                    blkname = "GY_TYX"
                                ElseIf sdh = "燃气柜" Then
                                    blkname = "GY_RQG"
                                ElseIf sdh = "阀门" Then
                                    blkname = "GY_FM"
                                ElseIf sdh = "排气阀" Then
                                    blkname = "GY_FM"
                                Else
                                    blkname = "GY_TCD"
                                End If
                                If blkname = "GY_TCD" Then
                                    If texth = "变径" Then
                                        blkname = "GY_BJ"
                                    ElseIf texth = "非普查区去向" Then
                                        blkname = "GY_FPCQX"
                                    ElseIf texth = "变径" Then
                                        blkname = "GY_BJ"
                                    ElseIf texth = "裸露点" Then
                                        blkname = "GY_LLD"
                                    ElseIf texth = "管帽" Then
                                        blkname = "GY_GM"
                                    End If
                                End If

                            ElseIf ss1 = "ZH" Or ss1 = "BM" Then
                                ' ZH and BM share QT_ blocks, except that a valve uses GY_FM. In
                                ' the grouped scheme each keeps its own layers, ZHL and ZHT or BML
                                ' and BMT.
                                If sdh = "检修井" Or sdh = "检查井" Then
                                    blkname = "QT_JXJ"
                                ElseIf sdh = "阀门" Then
                                    blkname = "GY_FM"
                                ElseIf sdh = "窨井" Then
                                    blkname = "QT_YJ"
                                ElseIf sdh = "调压箱" Then
                                    blkname = "QT_TYX"
                                ElseIf sdh = "未知井" Then
                                    blkname = "QT_WZJ"
                                ElseIf sdh = "通风井" Then
                                    blkname = "QT_TFJ"
                                Else
                                    blkname = "QT_TCD"
                                End If
                                If blkname = "QT_TCD" Then
                                    If texth = "变径" Then
                                        blkname = "QT_BJ"
                                    ElseIf texth = "裸露点" Then
                                        blkname = "QT_LLD"
                                    ElseIf texth = "非普查区去向" Then
                                        blkname = "QT_FPCQX"
                                    End If
                                End If
                            End If


                            ' blkname is empty only when the type belongs to none of the groups
                            ' above, which includes the GS default used for a null Type.
                            If blkname = "" Then
                                ' Example: a null Type leaves ss1 as GS. No group matches, so the
                                ' point gets QT_TCD.
                                blkname = "QT_TCD"
                            End If
                            ' The symbol scale equals i: 0.5 at BlockCount 500 and 1 at 1000.
                            Dim st3 As New Scale3d(i, i, i)
                            ' Symbols rely on the block definitions imported from BLOCK.dwg at the
                            ' start. A failure here is caught and skips the symbol, but the label
                            ' is still drawn.
                            Dim co4 As ObjectId = Insertblockref(blkname, p1, st3, rotation1)

                        Catch ex As Exception

                        End Try


                        'annexetext....
                        If xjctbz = "0" Then
                            Try
                                ' Example: type JS sends its label to JSText.
                                ss = ss1 & "Text"
                                ltr = trans.GetObject(layertb(ss), OpenMode.ForWrite)
                                adb.Clayer = ltr.ObjectId
                            Catch ex As Exception

                            End Try
                        Else
                            ' Point labels go on the group's text layer, using the same mapping as
                            ' the pipe labels.
                            If ss1 = "JS" Or ss1 = "ZS" Or ss1 = "OS" Then
                                ss = "JT"
                            ElseIf ss1 = "HS" Or ss1 = "WS" Then
                                ss = "WT"
                            ElseIf ss1 = "YS" Or ss1 = "AS" Then
                                ss = "YT"
                            ElseIf ss1 = "GD" Or ss1 = "SD" Or ss1 = "FD" Or ss1 = "LD" Or ss1 = "ZX" Or ss1 = "QD" Then
                                ss = "LT"
                            ElseIf ss1 = "MQ" Or ss1 = "YQ" Or ss1 = "TQ" Then
                                ss = "RT"
                            ElseIf ss1 = "DX" Or ss1 = "YD" Or ss1 = "LT" Or ss1 = "TV" Or ss1 = "GB" Or ss1 = "EX" Or ss1 = "JX" Or ss1 = "JT" Or ss1 = "KX" Or ss1 = "SZ" Or ss1 = "QT" Then
                                ss = "DT"
                            ElseIf ss1 = "SY" Or ss1 = "RL" Or ss1 = "DQ" Or ss1 = "FS" Or ss1 = "QG" Then
                                ss = "GT"
                            ElseIf ss1 = "ZH" Then
                                ss = "ZHT"
                            ElseIf ss1 = "BM" Then
                                ss = "BMT"
                            End If


                            Try
                                ltr = trans.GetObject(layertb(ss), OpenMode.ForWrite)
                                adb.Clayer = ltr.ObjectId
                            Catch ex As Exception

                            End Try
                        End If
                        Try
                            ' Labels are always placed at angle 0, whatever Rotation was read for
                            ' the symbol.
                            rotation1 = 0
                            ' The label is offset up and right by 0.5 * BlockCount / 1000, which
                            ' is 0.25 at 500 and 0.5 at 1000, so it clears the symbol at the
                            ' point.
                            Dim p4 As Point3d = New Point3d(starty + 0.5 * (BlockCount / 1000), startx + 0.5 * (BlockCount / 1000), starth)

                            ' ybzsdh decides which source wins. "0" prefers DH and falls back to
                            ' Exp_No; any other value prefers Exp_No and falls back to DH.
                            ftext1 = ""
                            If ybzsdh = "0" Then
                                If Not IsDBNull(ds1.Tables(0).Rows(i1)("DH")) Then
                                    ' DH is used as stored, without the trimming applied to
                                    ' Exp_No.
                                    ftext1 = ds1.Tables(0).Rows(i1)("DH").ToString
                                ElseIf Not IsDBNull(ds1.Tables(0).Rows(i1)("Exp_No")) Then
                                    ftext1 = ds1.Tables(0).Rows(i1)("Exp_No").ToString
                                    ' The first two characters are kept, and the last six are read
                                    ' as a number to drop leading zeros, so "JS000123" becomes
                                    ' "JS123". A non-numeric tail throws, and the point then gets
                                    ' no label.
                                    ftext1 = Left(ftext1, 2) & Int(Right(ftext1, 6))
                                End If

                            Else
                                If Not IsDBNull(ds1.Tables(0).Rows(i1)("Exp_No")) Then
                                    ftext1 = ds1.Tables(0).Rows(i1)("Exp_No").ToString
                                    ' This is the same trimming as in the other branch, so
                                    ' "WS000045" becomes "WS45".
                                    ftext1 = Left(ftext1, 2) & Int(Right(ftext1, 6))
                                ElseIf Not IsDBNull(ds1.Tables(0).Rows(i1)("DH")) Then
                                    ' In this branch DH is used only when Exp_No is null.
                                    ftext1 = ds1.Tables(0).Rows(i1)("DH").ToString
                                End If
                            End If

                            ' With dhdmgc "1" the elevation is appended with two decimals, e.g.
                            ' "JS123/45.60". A zero elevation is left out.
                            If dhdmgc = "1" Then
                                ' The test reads the point's High, the same value used as the
                                ' symbol's Z.
                                If Not starth = 0 Then
                                    ' Format with "0.00" rounds to two places: 45.6 gives 45.60
                                    ' and 45.678 gives 45.68.
                                    ftext1 = ftext1 & "/" & Format(starth, "0.00")
                                End If
                            End If

                            Dim wd As Double = 0
                            ' wd is reset per point, so a null WellDeep yields 0 and nothing is
                            ' appended.
                            If Not IsDBNull(ds1.Tables(0).Rows(i1)("WellDeep")) Then
                                wd = ds1.Tables(0).Rows(i1)("WellDeep").ToString
                            End If
                            ' With dhjsd "1" WellDeep is appended the same way, e.g.
                            ' "JS123/45.60/1.80". A zero depth is left out.
                            If dhjsd = "1" Then
                                If Not wd = 0 Then
                                    ftext1 = ftext1 & "/" & Format(wd, "0.00")
                                End If
                            End If

                            ' The label uses the same text scale as the pipe labels, and the zero
                            ' rotation set above.
                            co = addtext(p4, ftext1, scale, rotation1)
                        Catch ex As Exception
                        End Try

skippit:
                        ' Skipped points jump here as well, so the meter still advances once per
                        ' point row.
                        pm.MeterProgress()
                    Next
                End If

            Catch ex As Exception

            End Try

            ' The commit runs once after both loops. Exceptions inside the loops are caught, so a
            ' bad row never prevents it.
            trans.Commit()
        End Using

        Try
            ' The meter is stopped even when some rows failed.
            pm.Stop()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try
        Try
            ' The zoom is queued and runs after this command returns, so the view fits everything
            ' drawn.
            doc.SendStringToExecute("ZOOM E ", True, False, True)
        Catch ex As Exception

        End Try
        Try
            ' Every row was already copied into the datasets before drawing began, so the
            ' connection is not needed after the fills and is closed only now.
            Connection.Close()
        Catch ex As Exception

        End Try
        ' DoEvents lets pending window messages be handled before the modal message box appears.
        System.Windows.Forms.Application.DoEvents()
        ' This message appears after the commit. Skipped or failed rows are not reported.
        MsgBox("管线图绘制完成!")


    End Sub

End Class
