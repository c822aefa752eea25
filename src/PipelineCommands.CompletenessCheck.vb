' Checks a pipeline survey database for missing attribute values and records each gap found in
' both a text log and an error table. The command opens the survey database and a separate error
' database, and deletes earlier rows of this check type from the err table. It then loads the
' point and line tables fully into memory. It walks the point rows and then the line rows, testing
' fields in a fixed order; each gap bumps one shared counter, writes a numbered line through
' WriteCheckLog to the log opened on file number 1, and inserts a matching err row. At the end it
' closes the log and both connections, stops the progress meter and, depending on a shared flag,
' queues a follow-up command.
Imports System.Data.OleDb
Imports System.Data

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Internal
Partial Public Class PipelineCommands
    Implements IExtensionApplication
    ''' <summary>
    ''' Registers sjwzxjc as an AutoCAD command. It takes no arguments and reports only through the
    ''' log file, the err table, message boxes and the command line.
    ''' </summary>
    <CommandMethod("sjwzxjc")> _
     Public Sub sjwzxjc()
        ' SurveyDbPath is shared state set elsewhere; an empty path stops the command before any
        ' connection or file is opened.
        If SurveyDbPath = "" Then
            MsgBox("没有连接数据库!", MsgBoxStyle.OkOnly, "管线")
            Exit Sub
        End If

        Dim strsql As String
        Dim mycmd As OleDbCommand
        Dim mydataconn As New OleDbConnection
        Dim mydataset As New DataSet
        ' Tries the ACE provider first and falls back to the Jet 4.0 provider on the same path; if
        ' both fail, the command ends without a message and nothing has been written anywhere.
        mydataconn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
        Try
            mydataconn.Open()
        Catch
            mydataconn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
            Try
                mydataconn.Open()
            Catch
                Exit Sub
            End Try
        End Try
        Dim Yydataconn As New OleDbConnection  '连接数据库
        Dim Yydataset As New DataSet
        ' The second connection targets error.mdb under syspath\gxsystem, with the same provider
        ' fallback; its err table receives one row per gap found.
        Yydataconn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & syspath & "\gxsystem\error.mdb"
        Try
            Yydataconn.Open()
        Catch
            Yydataconn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & syspath & "\gxsystem\error.mdb"
            Try
                Yydataconn.Open()
            Catch
                ' The survey connection is already open at this point, so it is closed before
                ' leaving when the error database cannot be reached.
                mydataconn.Close()
                Exit Sub
            End Try
        End Try
        Try
            ' Removes only rows left by an earlier run of this same check, so rerunning does not
            ' pile up duplicates while other error types stay. A failure here is ignored and the
            ' check still runs.
            strsql = "delete * from err where errtype='数据完整性'"
            mycmd = New OleDb.OleDbCommand(strsql, Yydataconn)
            mycmd.ExecuteNonQuery()

        Catch ex As System.Exception

        End Try
        ' These row counts set both loop bounds and the progress meter limit.
        Dim cntqdh, cntzdh As Long  '管点数量和管线数量
        Dim strselect As String = "select * from point"
        ' Both tables are read completely into DataSets over the survey connection, so every check
        ' below runs on in-memory rows, not on live records.
        Dim pointdataadp As New System.Data.OleDb.OleDbDataAdapter(strselect, mydataconn)

        Dim pointtable As New DataSet  '井管点的表
        Try
            pointdataadp.Fill(pointtable)   '把表中数据读到dataset中
        Catch
            ' A failed read closes both connections and rethrows to the caller. This happens
            ' before the log is opened or the meter started, so neither needs cleanup.
            mydataconn.Close()
            Yydataconn.Close()
            Throw
        End Try
        cntqdh = pointtable.Tables(0).Rows.Count '获取数据行数 
        ' The line table is read second, with the same close-and-rethrow handling on failure.
        Dim strlineselect As String = "select * from line"
        Dim lineadp As New System.Data.OleDb.OleDbDataAdapter(strlineselect, mydataconn)
        Dim linetable As New DataSet  '井管线的表
        Try
            lineadp.Fill(linetable)   '把表中数据读到dataset中
        Catch
            mydataconn.Close()
            Yydataconn.Close()
            Throw
        End Try
        cntzdh = linetable.Tables(0).Rows.Count '获取数据行数 

        Dim zxgc, zxdxgc, zxdh, zxlx As String
        Dim zxdyadd, zxcable, zxmsfs, zxdsize, zxdzdw, zxdmrq, zxccrq, zxdsjly, zhxpoint As String
        Dim intcnt As Integer
        Dim xqdh, xzdh As String
        Dim qdX, qdY, qdgc As Double
        ' Start and SetLimit are wrapped so that a meter failure never blocks the checks
        ' themselves.
        Dim mymeter As New ProgressMeter
        Try
            mymeter.Start("管线检查")
            ' The limit is points plus lines because each loop calls MeterProgress once per row;
            ' e.g. 120 points and 80 lines give 200 steps.
            mymeter.SetLimit(CInt(cntqdh + cntzdh))
        Catch ex As System.Exception

        End Try


        ' Lets pending window messages run so the meter can paint before the long loops start.
        System.Windows.Forms.Application.DoEvents()
        xqdh = ""
        ' xzdh stays empty for the whole point phase, so point errors are stored with an empty ZDH
        ' column.
        xzdh = ""
        ' intcnt numbers every reported gap across both phases and is not reset between them, so
        ' line errors continue the sequence after the last point error.
        intcnt = 0
        zxlx = ""
        zxdh = ""
        zxdzdw = ""
        zxgc = ""
        zxdxgc = ""
        zhxpoint = ""
        zxdmrq = ""
        zxccrq = ""
        zxdsjly = ""
        ' The outer Try spans the log, both loops and cleanup, so its Finally closes the log, the
        ' connections and the meter however the checks end.
        Try
            Try

                ' Append mode keeps earlier runs in the same file. Each run is framed by a blank
                ' line and a start timestamp here and an end timestamp in Finally. WriteCheckLog
                ' writes to this same file number 1, and an open failure is ignored, so logging
                ' then simply drops out.
                FileOpen(1, datamulu & "\管线完整性检查.txt", Microsoft.VisualBasic.OpenMode.Append)
                PrintLine(1, "")
                PrintLine(1, "**********" & System.DateTime.Now.ToString & "*********")
            Catch ex As System.Exception

            End Try

            ' cntqdh is a Long and i an Integer; with zero point rows the loop body never runs.
            For i As Integer = 0 To cntqdh - 1
                ' Coordinates are reset per row so a value left over from the previous point
                ' cannot hide a missing one.
                qdX = 0
                qdY = 0
                qdgc = 0
                xqdh = ""
                ' Column reads outside an inner Try, like this one, send an absent column to the
                ' outer Catch, which ends the whole check.
                xqdh = pointtable.Tables(0).Rows(i)("dh").ToString
                Try
                    ' All three fields must be non-null before any is read. If one is null, none
                    ' is assigned and the row counts as having no coordinates. A value that cannot
                    ' convert to Double throws into the empty Catch, leaving the later fields at
                    ' 0.
                    If Not IsDBNull(pointtable.Tables(0).Rows(i)("x")) And Not IsDBNull(pointtable.Tables(0).Rows(i)("y")) And Not IsDBNull(pointtable.Tables(0).Rows(i)("High")) Then
                        qdX = pointtable.Tables(0).Rows(i)("x")
                        qdY = pointtable.Tables(0).Rows(i)("y")
                        qdgc = pointtable.Tables(0).Rows(i)("High")
                    End If
                Catch ex As System.Exception

                End Try
                Try
                    ' Zero is the missing marker, so a stored coordinate or height of exactly 0 is
                    ' reported too. E.g. x=500.2, y=0, High=12.3 yields a single 没有坐标 entry, not
                    ' one per field.
                    If qdX = 0 Or qdY = 0 Or qdgc = 0 Then
                        intcnt = intcnt + 1
                        ' Every gap follows the same steps: increment intcnt, log a numbered line,
                        ' then insert an err row carrying that same number.
                        WriteCheckLog(intcnt & " 点号 " & xqdh & " 没有坐标")
                        Dim err As String = "数据完整性"
                        Dim errstr As String = "没有坐标"
                        ' OleDb binds ? placeholders by position, not by name, so the five
                        ' AddWithValue calls must stay in the column order Errtype, IID, QDH, ZDH,
                        ' STRERR.
                        strsql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                        mycmd = New OleDb.OleDbCommand(strsql, Yydataconn)
                        mycmd.Parameters.AddWithValue("@Errtype", err)
                        ' IID is the counter padded to at least three digits: 7 becomes 007, while
                        ' 1234 stays 1234.
                        mycmd.Parameters.AddWithValue("@IID", Format(intcnt, "000"))
                        mycmd.Parameters.AddWithValue("@QDH", xqdh)
                        mycmd.Parameters.AddWithValue("@ZDH", xzdh)
                        mycmd.Parameters.AddWithValue("@STRERR", errstr)
                        mycmd.ExecuteNonQuery()
                    End If
                Catch ex As System.Exception

                End Try

                zxgc = ""
                ' DBNull.ToString returns an empty string, so a null Feature and an empty one are
                ' both reported as missing.
                zxgc = pointtable.Tables(0).Rows(i)("Feature").ToString
                Try
                    If zxgc = "" Then
                        intcnt = intcnt + 1
                        WriteCheckLog(intcnt & " 点号 " & xqdh & " 没有点特征")
                        Dim err As String = "数据完整性"
                        Dim errstr As String = "没有点特征"
                        strsql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                        mycmd = New OleDb.OleDbCommand(strsql, Yydataconn)
                        mycmd.Parameters.AddWithValue("@Errtype", err)
                        mycmd.Parameters.AddWithValue("@IID", Format(intcnt, "000"))
                        mycmd.Parameters.AddWithValue("@QDH", xqdh)
                        mycmd.Parameters.AddWithValue("@ZDH", xzdh)
                        mycmd.Parameters.AddWithValue("@STRERR", errstr)
                        mycmd.ExecuteNonQuery()
                    End If
                Catch ex As System.Exception

                End Try

                zxdxgc = ""
                ' Address and PointPosition below follow the same empty-string rule as Feature,
                ' and each gives its own entry.
                zxdxgc = pointtable.Tables(0).Rows(i)("Address").ToString
                Try
                    If zxdxgc = "" Then
                        intcnt = intcnt + 1
                        WriteCheckLog(intcnt & " 点号 " & xqdh & " 没有道路名称")
                        Dim err As String = "数据完整性"
                        Dim errstr As String = "没有道路名称"
                        strsql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                        mycmd = New OleDb.OleDbCommand(strsql, Yydataconn)
                        mycmd.Parameters.AddWithValue("@Errtype", err)
                        mycmd.Parameters.AddWithValue("@IID", Format(intcnt, "000"))
                        mycmd.Parameters.AddWithValue("@QDH", xqdh)
                        mycmd.Parameters.AddWithValue("@ZDH", xzdh)
                        mycmd.Parameters.AddWithValue("@STRERR", errstr)
                        mycmd.ExecuteNonQuery()
                    End If
                Catch ex As System.Exception

                End Try

                zhxpoint = ""
                zhxpoint = pointtable.Tables(0).Rows(i)("PointPosition").ToString
                Try
                    If zhxpoint = "" Then
                        intcnt = intcnt + 1
                        WriteCheckLog(intcnt & " 点号 " & xqdh & " 没有管线位置")
                        Dim err As String = "数据完整性"
                        Dim errstr As String = "没有管线位置"
                        strsql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                        mycmd = New OleDb.OleDbCommand(strsql, Yydataconn)
                        mycmd.Parameters.AddWithValue("@Errtype", err)
                        mycmd.Parameters.AddWithValue("@IID", Format(intcnt, "000"))
                        mycmd.Parameters.AddWithValue("@QDH", xqdh)
                        mycmd.Parameters.AddWithValue("@ZDH", xzdh)
                        mycmd.Parameters.AddWithValue("@STRERR", errstr)
                        mycmd.ExecuteNonQuery()
                    End If
                Catch ex As System.Exception

                End Try
                Dim sonstr As String = ""
                sonstr = pointtable.Tables(0).Rows(i)("Subsid").ToString
                Dim wellshape, wellsize, wellmaterial As String
                Dim wellDeep As Double
                wellshape = ""
                wellsize = ""
                wellmaterial = ""
                wellDeep = 0.0
                ' A point is treated as a well when Subsid contains 井 or 孔 anywhere in the text;
                ' only then are the well fields read and checked.
                If InStrRev(sonstr, "井") > 0 Or InStrRev(sonstr, "孔") > 0 Then
                    wellshape = pointtable.Tables(0).Rows(i)("WellShape").ToString
                    wellsize = pointtable.Tables(0).Rows(i)("WellSize").ToString
                    wellmaterial = pointtable.Tables(0).Rows(i)("WellMaterial").ToString
                    Try
                        ' One entry covers all three cover fields: if any of shape, size or
                        ' material is empty, a single 是井，但没有井盖相关参数 row is written.
                        If wellshape = "" Or wellsize = "" Or wellmaterial = "" Then
                            intcnt = intcnt + 1
                            WriteCheckLog(intcnt & " 点号 " & xqdh & " 是井，但没有井盖相关参数")
                            Dim err As String = "数据完整性"
                            Dim errstr As String = "是井，但没有井盖相关参数"
                            strsql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                            mycmd = New OleDb.OleDbCommand(strsql, Yydataconn)
                            mycmd.Parameters.AddWithValue("@Errtype", err)
                            mycmd.Parameters.AddWithValue("@IID", Format(intcnt, "000"))
                            mycmd.Parameters.AddWithValue("@QDH", xqdh)
                            mycmd.Parameters.AddWithValue("@ZDH", xzdh)
                            mycmd.Parameters.AddWithValue("@STRERR", errstr)
                            mycmd.ExecuteNonQuery()
                        End If
                        ' A null WellDeep leaves wellDeep at 0 and is reported. Both well checks
                        ' share one Try, so a failed insert above or a depth that cannot convert
                        ' skips the depth report for this row.
                        If Not IsDBNull(pointtable.Tables(0).Rows(i)("WellDeep")) Then
                            wellDeep = pointtable.Tables(0).Rows(i)("WellDeep")
                        End If
                        ' Example: a well row whose WellDeep is null or 0 gets 井没有井深度 even when
                        ' its cover fields are complete.
                        If wellDeep = 0.0 Then
                            intcnt = intcnt + 1
                            WriteCheckLog(intcnt & " 点号 " & xqdh & " 井没有井深度")
                            Dim err As String = "数据完整性"
                            Dim errstr As String = "井没有井深度"
                            strsql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                            mycmd = New OleDb.OleDbCommand(strsql, Yydataconn)
                            mycmd.Parameters.AddWithValue("@Errtype", err)
                            mycmd.Parameters.AddWithValue("@IID", Format(intcnt, "000"))
                            mycmd.Parameters.AddWithValue("@QDH", xqdh)
                            mycmd.Parameters.AddWithValue("@ZDH", xzdh)
                            mycmd.Parameters.AddWithValue("@STRERR", errstr)
                            mycmd.ExecuteNonQuery()
                        End If
                    Catch ex As System.Exception

                    End Try
                End If

                ' Progress advances once per point row, however many gaps that row produced.
                mymeter.MeterProgress()
            Next
            '检查完管点，检查管线
            zxdsize = ""
            zxmsfs = ""
            zxdyadd = ""
            zxcable = ""
            ' Line rows are checked the same way, but each entry carries both end point numbers in
            ' QDH and ZDH.
            For i As Integer = 0 To cntzdh - 1
                qdX = 0
                qdY = 0
                qdgc = 0
                xqdh = ""
                ' Both end numbers are reset and read for each row, so the QDH and ZDH columns
                ' always belong to the current line.
                xqdh = linetable.Tables(0).Rows(i)("qdh").ToString
                xzdh = ""
                xzdh = linetable.Tables(0).Rows(i)("zdh").ToString
                Try
                    Try
                        ' Either end missing yields one 点编号不全 entry, and the remaining field
                        ' checks still run for the row.
                        If xqdh = "" Or xzdh = "" Then
                            intcnt = intcnt + 1
                            WriteCheckLog(intcnt & " 点号 " & xqdh & " -> " & xzdh & " 点编号不全")
                            Dim err As String = "数据完整性"
                            Dim errstr As String = "点编号不全"
                            strsql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                            mycmd = New OleDb.OleDbCommand(strsql, Yydataconn)
                            mycmd.Parameters.AddWithValue("@Errtype", err)
                            mycmd.Parameters.AddWithValue("@IID", Format(intcnt, "000"))
                            mycmd.Parameters.AddWithValue("@QDH", xqdh)
                            mycmd.Parameters.AddWithValue("@ZDH", xzdh)
                            mycmd.Parameters.AddWithValue("@STRERR", errstr)
                            mycmd.ExecuteNonQuery()
                        End If
                    Catch ex As System.Exception

                    End Try

                    zxlx = ""
                    ' The Type code read here also decides which of the next two checks apply.
                    zxlx = linetable.Tables(0).Rows(i)("Type").ToString
                    Try
                        If zxlx = "" Then
                            intcnt = intcnt + 1
                            WriteCheckLog(intcnt & " 点号 " & xqdh & " -> " & xzdh & " 没有管线类别")
                            Dim err As String = "数据完整性"
                            Dim errstr As String = "没有管线类别"
                            strsql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                            mycmd = New OleDb.OleDbCommand(strsql, Yydataconn)
                            mycmd.Parameters.AddWithValue("@Errtype", err)
                            mycmd.Parameters.AddWithValue("@IID", Format(intcnt, "000"))
                            mycmd.Parameters.AddWithValue("@QDH", xqdh)
                            mycmd.Parameters.AddWithValue("@ZDH", xzdh)
                            mycmd.Parameters.AddWithValue("@STRERR", errstr)
                            mycmd.ExecuteNonQuery()
                        End If
                    Catch ex As System.Exception

                    End Try

                    zxdyadd = ""
                    zxdyadd = linetable.Tables(0).Rows(i)("Voltage").ToString
                    Try
                        ' Voltage is required only for these six Type codes; any other code,
                        ' including an empty one, skips this check.
                        If zxlx = "GD" Or zxlx = "SD" Or zxlx = "FD" Or zxlx = "LD" Or zxlx = "ZX" Or zxlx = "QD" Then
                            If zxdyadd = "" Then
                                intcnt = intcnt + 1
                                WriteCheckLog(intcnt & " 点号 " & xqdh & " -> " & xzdh & " 电力管线没有电压")
                                Dim err As String = "数据完整性"
                                Dim errstr As String = "电力管线没有电压"
                                strsql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                                mycmd = New OleDb.OleDbCommand(strsql, Yydataconn)
                                mycmd.Parameters.AddWithValue("@Errtype", err)
                                mycmd.Parameters.AddWithValue("@IID", Format(intcnt, "000"))
                                mycmd.Parameters.AddWithValue("@QDH", xqdh)
                                mycmd.Parameters.AddWithValue("@ZDH", xzdh)
                                mycmd.Parameters.AddWithValue("@STRERR", errstr)
                                mycmd.ExecuteNonQuery()
                            End If
                        End If
                    Catch ex As System.Exception

                    End Try
                    zxcable = ""
                    zxcable = linetable.Tables(0).Rows(i)("CabNum").ToString
                    Try
                        ' Cable count is required for these seventeen codes, which include the six
                        ' voltage codes. E.g. Type DX with an empty CabNum gets a 管线没有电缆数 entry
                        ' but no voltage entry, while Type GD with both fields empty gets both
                        ' entries.
                        If zxlx = "GD" Or zxlx = "SD" Or zxlx = "FD" Or zxlx = "LD" Or zxlx = "ZX" Or zxlx = "QD" Or zxlx = "DX" Or zxlx = "YD" Or zxlx = "LT" Or zxlx = "TV" Or zxlx = "GB" Or zxlx = "EX" Or zxlx = "JX" Or zxlx = "JT" Or zxlx = "KX" Or zxlx = "SZ" Or zxlx = "QT" Then
                            If zxcable = "" Then
                                intcnt = intcnt + 1
                                WriteCheckLog(intcnt & " 点号 " & xqdh & " -> " & xzdh & " 管线没有电缆数")
                                Dim err As String = "数据完整性"
                                Dim errstr As String = "管线没有电缆数"
                                strsql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                                mycmd = New OleDb.OleDbCommand(strsql, Yydataconn)
                                mycmd.Parameters.AddWithValue("@Errtype", err)
                                mycmd.Parameters.AddWithValue("@IID", Format(intcnt, "000"))
                                mycmd.Parameters.AddWithValue("@QDH", xqdh)
                                mycmd.Parameters.AddWithValue("@ZDH", xzdh)
                                mycmd.Parameters.AddWithValue("@STRERR", errstr)
                                mycmd.ExecuteNonQuery()
                            End If
                        End If
                    Catch ex As System.Exception

                    End Try

                    zxdh = ""
                    ' zxdh holds the Material field in this loop.
                    zxdh = linetable.Tables(0).Rows(i)("Material").ToString
                    Try
                        If zxdh = "" Then   '没有管线材料
                            intcnt = intcnt + 1
                            WriteCheckLog(intcnt & " 点号 " & xqdh & " -> " & xzdh & " 没有管线材料")
                            Dim err As String = "数据完整性"
                            Dim errstr As String = "没有管线材料"
                            strsql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                            mycmd = New OleDb.OleDbCommand(strsql, Yydataconn)
                            mycmd.Parameters.AddWithValue("@Errtype", err)
                            mycmd.Parameters.AddWithValue("@IID", Format(intcnt, "000"))
                            mycmd.Parameters.AddWithValue("@QDH", xqdh)
                            mycmd.Parameters.AddWithValue("@ZDH", xzdh)
                            mycmd.Parameters.AddWithValue("@STRERR", errstr)
                            mycmd.ExecuteNonQuery()
                        End If
                    Catch ex As System.Exception

                    End Try
                    zxmsfs = ""
                    ' EmBed, PSize and Belong are each checked on their own, so a line missing all
                    ' three gets three consecutive numbers.
                    zxmsfs = linetable.Tables(0).Rows(i)("EmBed").ToString
                    Try
                        If zxmsfs = "" Then
                            intcnt = intcnt + 1
                            WriteCheckLog(intcnt & " 点号 " & xqdh & " -> " & xzdh & " 没有埋设方式")
                            Dim err As String = "数据完整性"
                            Dim errstr As String = "没有埋设方式"
                            strsql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                            mycmd = New OleDb.OleDbCommand(strsql, Yydataconn)
                            mycmd.Parameters.AddWithValue("@Errtype", err)
                            mycmd.Parameters.AddWithValue("@IID", Format(intcnt, "000"))
                            mycmd.Parameters.AddWithValue("@QDH", xqdh)
                            mycmd.Parameters.AddWithValue("@ZDH", xzdh)
                            mycmd.Parameters.AddWithValue("@STRERR", errstr)
                            mycmd.ExecuteNonQuery()
                        End If
                    Catch ex As System.Exception

                    End Try

                    zxdsize = ""
                    zxdsize = linetable.Tables(0).Rows(i)("PSize").ToString
                    Try
                        If zxdsize = "" Then
                            intcnt = intcnt + 1
                            WriteCheckLog(intcnt & " 点号 " & xqdh & " -> " & xzdh & " 没有断面尺寸")
                            Dim err As String = "数据完整性"
                            Dim errstr As String = "没有断面尺寸"
                            strsql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                            mycmd = New OleDb.OleDbCommand(strsql, Yydataconn)
                            mycmd.Parameters.AddWithValue("@Errtype", err)
                            mycmd.Parameters.AddWithValue("@IID", Format(intcnt, "000"))
                            mycmd.Parameters.AddWithValue("@QDH", xqdh)
                            mycmd.Parameters.AddWithValue("@ZDH", xzdh)
                            mycmd.Parameters.AddWithValue("@STRERR", errstr)
                            mycmd.ExecuteNonQuery()
                        End If
                    Catch ex As System.Exception

                    End Try

                    zxdzdw = ""
                    zxdzdw = linetable.Tables(0).Rows(i)("Belong").ToString
                    Try
                        If zxdzdw = "" Then   '没有权属单位
                            intcnt = intcnt + 1
                            WriteCheckLog(intcnt & " 点号 " & xqdh & " -> " & xzdh & " 没有权属单位")
                            Dim err As String = "数据完整性"
                            Dim errstr As String = "没有权属单位"
                            strsql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                            mycmd = New OleDb.OleDbCommand(strsql, Yydataconn)
                            mycmd.Parameters.AddWithValue("@Errtype", err)
                            mycmd.Parameters.AddWithValue("@IID", Format(intcnt, "000"))
                            mycmd.Parameters.AddWithValue("@QDH", xqdh)
                            mycmd.Parameters.AddWithValue("@ZDH", xzdh)
                            mycmd.Parameters.AddWithValue("@STRERR", errstr)
                            mycmd.ExecuteNonQuery()
                        End If
                    Catch ex As System.Exception

                    End Try
                    Try
                        zxdmrq = ""
                        ' Only a null or empty-string date is reported; any non-null value
                        ' converts to a non-empty string and passes, whatever its content.
                        If Not IsDBNull(linetable.Tables(0).Rows(i)("MDate")) Then


                            zxdmrq = linetable.Tables(0).Rows(i)("MDate").ToString
                        End If
                        Try
                            If zxdmrq = "" Then   '没有埋设日期
                                intcnt = intcnt + 1
                                WriteCheckLog(intcnt & " 点号 " & xqdh & " -> " & xzdh & " 没有埋设日期")
                                Dim err As String = "数据完整性"
                                Dim errstr As String = "没有埋设日期"
                                strsql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                                mycmd = New OleDb.OleDbCommand(strsql, Yydataconn)
                                mycmd.Parameters.AddWithValue("@Errtype", err)
                                mycmd.Parameters.AddWithValue("@IID", Format(intcnt, "000"))
                                mycmd.Parameters.AddWithValue("@QDH", xqdh)
                                mycmd.Parameters.AddWithValue("@ZDH", xzdh)
                                mycmd.Parameters.AddWithValue("@STRERR", errstr)
                                mycmd.ExecuteNonQuery()
                            End If
                        Catch ex As System.Exception

                        End Try
                        zxccrq = ""
                        ' SDate follows the same null-or-empty rule as MDate.
                        If Not IsDBNull(linetable.Tables(0).Rows(i)("SDate")) Then


                            zxccrq = linetable.Tables(0).Rows(i)("SDate").ToString
                        End If
                        Try
                            If zxccrq = "" Then   '没有调查日期
                                intcnt = intcnt + 1
                                WriteCheckLog(intcnt & " 点号 " & xqdh & " -> " & xzdh & " 没有调查日期")
                                Dim err As String = "数据完整性"
                                Dim errstr As String = "没有调查日期"
                                strsql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                                mycmd = New OleDb.OleDbCommand(strsql, Yydataconn)
                                mycmd.Parameters.AddWithValue("@Errtype", err)
                                mycmd.Parameters.AddWithValue("@IID", Format(intcnt, "000"))
                                mycmd.Parameters.AddWithValue("@QDH", xqdh)
                                mycmd.Parameters.AddWithValue("@ZDH", xzdh)
                                mycmd.Parameters.AddWithValue("@STRERR", errstr)
                                mycmd.ExecuteNonQuery()
                            End If
                        Catch ex As System.Exception

                        End Try
                    Catch ex As System.Exception
                        ' Errors outside the two inner Trys of the date block are shown in a
                        ' message box, and the row moves on to the DataSource check.
                        MsgBox(ex.Message)
                    End Try
                    zxdsjly = ""
                    zxdsjly = linetable.Tables(0).Rows(i)("DataSource").ToString
                    Try
                        If zxdsjly = "" Then   '没有探测方法
                            intcnt = intcnt + 1
                            WriteCheckLog(intcnt & " 点号 " & xqdh & " -> " & xzdh & " 没有探测方法")
                            Dim err As String = "数据完整性"
                            Dim errstr As String = "没有探测方法"
                            strsql = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                            mycmd = New OleDb.OleDbCommand(strsql, Yydataconn)
                            mycmd.Parameters.AddWithValue("@Errtype", err)
                            mycmd.Parameters.AddWithValue("@IID", Format(intcnt, "000"))
                            mycmd.Parameters.AddWithValue("@QDH", xqdh)
                            mycmd.Parameters.AddWithValue("@ZDH", xzdh)
                            mycmd.Parameters.AddWithValue("@STRERR", errstr)
                            mycmd.ExecuteNonQuery()
                        End If

                    Catch ex As System.Exception

                    End Try
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ' This handler catches only AutoCAD runtime exceptions. Any other exception
                    ' from a field read in this row, such as an absent column, reaches the outer
                    ' Catch, which ends the line loop and goes to Finally.
                    MsgBox(ex.Message)
                End Try

                ' Advances once per line row, so the meter reaches the limit set at the start
                ' unless a row ended a loop early.
                mymeter.MeterProgress()
            Next
            Try
                ' Releases the in-memory tables and adapters once both loops are done.
                pointtable.Clear()
                pointdataadp.Dispose()
                linetable.Clear()
                lineadp.Dispose()
            Catch ex As System.Exception

            End Try
            Try
                ' Connections are closed here and again in Finally. A second Close on a closed
                ' OleDbConnection has no effect, and the Finally copy covers runs that left
                ' through the outer Catch.
                mydataconn.Close()
                Yydataconn.Close()
            Catch ex As System.Exception

            End Try
        Catch ex As System.Exception
            ' Any exception not handled inside the loops stops the remaining checks, shows its
            ' message, then falls through to Finally.
            MsgBox(ex.Message)
        Finally
            Try

                ' Writes the closing timestamp and releases file number 1; if the log never
                ' opened, both calls throw and are ignored.
                PrintLine(1, "**********" & System.DateTime.Now.ToString & "*********")
                FileClose(1)

            Catch ex As System.Exception

            End Try
            Try
                mydataconn.Close()
                Yydataconn.Close()
            Catch ex As System.Exception

            End Try
            Try
                ' Stops the meter even when the checks ended early.
                mymeter.Stop()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception

            End Try
            Try
                ' Reports completion on the command line of the active document.
                Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
                ed.WriteMessage("管线检查完成!" & Environment.NewLine)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox(ex.Message)
            End Try
            Try
                ' Only when ComprehensiveCheckFlag is N does the command set DuplicateCheckText
                ' and queue _xsjcck. SendStringToExecute runs the queued text after this command
                ' returns, and the trailing space acts as Enter.
                If ComprehensiveCheckFlag = "N" Then
                    DuplicateCheckText = "管线完整性检查"
                    Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                    doc.SendStringToExecute("_xsjcck ", True, False, True)
                End If
            Catch ex As System.Exception

            End Try
        End Try
        ' Gives the UI one more pass over pending messages before control returns to AutoCAD.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ' Writes one line to the check log; a log that could not be opened is skipped.
    Private Shared Sub WriteCheckLog(ByVal text As String)
        ' Depends on the caller having opened file number 1 first and closing it afterwards. The
        ' method is Shared, so it touches no instance state.
        Try
            PrintLine(1, text)
        Catch ex As System.Exception

        End Try
    End Sub


End Class
