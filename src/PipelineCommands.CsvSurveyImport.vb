' Imports survey point coordinates from a comma-separated file into an Access survey database over
' OLE DB, then recomputes the values that depend on those coordinates. Each CSV line replaces its
' point's earlier ZB rows. ZB is then rounded and copied into Point and into the start and end
' coordinates of Line. Line rows then get bearing angles, label positions, lengths, flow
' direction, end depths taken from reverse segments, and bottom and crown elevations, and selected
' points get visibility and rotation. One progress meter spans the file pass and the table passes,
' and the connection is reopened between the flow-direction pass and the elevation pass.
Imports System.Windows.Forms
Imports System
Imports System.IO
Imports System.Data.OleDb
Imports Acad = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Math
Imports accc = Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Geometry.CoordinateSystem3d
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Object
Imports Autodesk.AutoCAD.Windows
Imports System.Drawing

Imports System.Runtime.InteropServices
Imports System.Data
Imports System.Management
Imports System.Security.Cryptography
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.HSSF.Util
Imports System.Timers


Partial Public Class PipelineCommands
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

    ''' <summary>
    ''' Registers the clsjdr command. It works on the database named by SurveyDbPath, which must be
    ''' set before the command runs.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("clsjdr")> _
    Public Sub clsjdr()
        Dim ed As Editor = Acad.DocumentManager.MdiActiveDocument.Editor
        ' With no database path set, the command stops with a message before any dialog is shown.
        If SurveyDbPath = "" Then
            MsgBox("没有连接数据库!")
            Exit Sub
        End If
        Dim ftpseclxb As String
        Dim ofdFile As New System.Windows.Forms.OpenFileDialog()
        Dim fileName As String
        Dim cmdStr As String
        Dim strdwgPath As String
        Dim sLine As String
        ' strdwgPath is the folder of the running assembly. The chosen CSV is copied there as
        ' bb.csv, replacing any earlier copy, and both passes read that copy.
        strdwgPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
        ofdFile.Filter = "*.csv|*.csv"
        ofdFile.FileName = ""
        ofdFile.ShowDialog()
        fileName = ofdFile.FileName
        ' A cancelled dialog leaves FileName empty. Only names ending in csv, in any letter case,
        ' go on.
        If fileName = "" Or Microsoft.VisualBasic.Right(fileName, 3).ToLower <> "csv" Then Exit Sub
        FileCopy(fileName, strdwgPath & "\bb.csv")
        fileName = strdwgPath & "\bb.csv"
        Dim progressMeter_read As New Autodesk.AutoCAD.Runtime.ProgressMeter
        Dim cn As New OleDbConnection()
        '连接access的参数
        cn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + SurveyDbPath
        Dim nOK As Integer
        Try
            cn.Open()
        Catch ex As Exception
            cn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + SurveyDbPath
            Try
                cn.Open()
            Catch ex1 As Exception
                Exit Sub
            End Try
        End Try
        Dim dt As New System.Data.DataSet
        Dim myCmd As OleDb.OleDbCommand = Nothing
        Dim str_SQL As String
        myCmd = New System.Data.OleDb.OleDbCommand("select * from point", cn)

        nOK = myCmd.ExecuteNonQuery()
        ' ZB rows up to this ID come from earlier imports.
        Dim zbLastIdDs As New System.Data.DataSet
        ' The max is taken before any insert. The delete below then matches only IDs up to this
        ' value, so a row inserted during this run is never removed by it, even when the CSV
        ' repeats a point code.
        Dim zbLastIdAdpt As New OleDb.OleDbDataAdapter("select max(ID) as LastID from ZB", cn)
        zbLastIdAdpt.Fill(zbLastIdDs)
        ' An empty ZB table gives a null max, which is treated as 0. The delete then matches no
        ' rows.
        Dim zbLastId As Object = If(IsDBNull(zbLastIdDs.Tables(0).Rows(0)("LastID")), 0, zbLastIdDs.Tables(0).Rows(0)("LastID"))
        System.Windows.Forms.Application.DoEvents()
        Dim SQL_STR_qxjbxx As String = "select * from line"
        Dim data_qxjbxx As New OleDb.OleDbDataAdapter(SQL_STR_qxjbxx, cn)
        Dim showdata_qxjbxx As New System.Data.DataSet
        ' The first read of Line supplies numfeatures_qxjbxx. That count sizes the progress meter,
        ' gates the coordinate-derived updates and bounds the flow-direction loop.
        data_qxjbxx.Fill(showdata_qxjbxx)

        Dim numfeatures_qxjbxx As Long = showdata_qxjbxx.Tables(0).Rows.Count
        Dim Feature As Long
        Dim [Type] As String
        ' Only the row count of this point selection is used, and only to size the progress meter.
        ' SQL_STR is later reused to hold update commands.
        Dim SQL_STR As String = "select * from point where point.Feature='变径' or point.Feature='非普查区去向' or point.Feature='预留口' or point.Feature='管帽' or point.Feature='盖堵' or point.Subsid='预留口' or point.Subsid='管帽' or point.Subsid='盖堵' or point.Subsid='进水口' or point.Subsid='出水口'"

        Dim data As New OleDb.OleDbDataAdapter(SQL_STR, cn)
        Dim showdata As New System.Data.DataSet
        data.Fill(showdata)
        Dim numfeatures As Long = showdata.Tables(0).Rows.Count
        Dim ll As Long = 0
        Dim strBH As String = ""
        Dim lownum As Long = 0
        Try
            ' The first pass only counts lines, blank ones included, so that the meter limit
            ' covers every CSV line.
            FileOpen(1, fileName, Microsoft.VisualBasic.OpenMode.Input)
            While Not EOF(1)
                sLine = LineInput(1)
                lownum = lownum + 1
            End While

            FileClose(1)
        Catch ex As Exception
        End Try
        Try
            progressMeter_read.Start("导入测量数据及计算数据")
            ' The limit is CSV lines, plus twice the Line rows, plus the selected points. For
            ' example, 200 lines, 50 Line rows and 10 points give 310. The meter advances once per
            ' CSV line, once per Line row in each of the two loops, and once per rotated point.
            progressMeter_read.SetLimit(lownum + numfeatures_qxjbxx * 2 + numfeatures)
        Catch e As System.Exception
        End Try

        Try
            FileOpen(2, fileName, Microsoft.VisualBasic.OpenMode.Input)
            While Not EOF(2)
                Try
                    Dim strx As String = ""
                    Dim stry As String = ""
                    Dim strh As String = ""
                    Dim strdm As String = ""
                    Dim arr As Object


                    '得到行
                    sLine = LineInput(2)
                    ' On a blank line, Exit Try leaves the per-line Try. The database steps are
                    ' skipped, but the meter still advances for that line.
                    If sLine = "" Then Exit Try

                    Try
                        ' The columns are X, Y, H and point code, in that order. If a line has
                        ' fewer than four fields, arr(3) throws before any coordinate is read, so
                        ' all four values stay empty. Empty coordinates that were read become "0".
                        arr = Split(sLine, ",")
                        strdm = arr(3)

                        strx = arr(0)
                        stry = arr(1)
                        strh = arr(2)
                        If strx = "" Then
                            strx = "0"
                        End If
                        If stry = "" Then
                            stry = "0"
                        End If
                        If strh = "" Then
                            strh = "0"
                        End If
                    Catch ex As Exception
                    End Try
                    Dim tdms As String = ""

                    Try
                        Dim x_jdbj As Integer
                        Dim y_jdbj As Integer
                        ' The code is built from the Y column for the first three digits and from
                        ' the X column for the last two. For example, Y=81250.3 gives
                        ' Int(1250.3/500)=2, shown as "002", and X=9720 gives Int(1720/500)=3,
                        ' shown as "03", so tdms is "00203". Parsing uses the invariant culture,
                        ' so the decimal separator must be a period. On a parse failure tdms stays
                        ' empty.
                        x_jdbj = Int((Double.Parse(stry, Globalization.CultureInfo.InvariantCulture) - 80000.0#) / 500.0#)
                        y_jdbj = Int((Double.Parse(strx, Globalization.CultureInfo.InvariantCulture) - 8000.0#) / 500.0#)
                        tdms = Format(x_jdbj, "000") & Format(y_jdbj, "00")
                    Catch ex As Exception
                    End Try

                    Try
                        ' A point imported again loses its ZB rows from earlier imports, so the new
                        ' coordinates are the ones copied below.
                        str_SQL = "delete from ZB where DH=? and ID<=?"
                        myCmd = New System.Data.OleDb.OleDbCommand(str_SQL, cn)
                        myCmd.Parameters.AddWithValue("@DH", strdm)
                        myCmd.Parameters.AddWithValue("@ID", zbLastId)
                        nOK = myCmd.ExecuteNonQuery()
                        ' The coordinates are inserted as the strings read from the file. tfbh
                        ' receives the code built above and is later copied to Point.MapCode.
                        str_SQL = "insert into ZB (DH,X,Y,H,tfbh) values(?,?,?,?,?)"

                        myCmd = New System.Data.OleDb.OleDbCommand(str_SQL, cn)
                        myCmd.Parameters.AddWithValue("@DH", strdm)
                        myCmd.Parameters.AddWithValue("@X", strx)
                        myCmd.Parameters.AddWithValue("@Y", stry)
                        myCmd.Parameters.AddWithValue("@H", strh)
                        myCmd.Parameters.AddWithValue("@tfbh", tdms)
                        nOK = myCmd.ExecuteNonQuery()
                    Catch ex As Exception
                    End Try
                Catch ex As Exception
                End Try
111:            progressMeter_read.MeterProgress()
            End While
            FileClose(2)
        Catch ex As Exception
        End Try

            Try
                ' The rounding runs over the whole ZB table, not only the rows inserted by this
                ' run.
                str_SQL = "update ZB SET X=ROUND(X,3),Y=ROUND(Y,3),H=ROUND(H,3)"

                myCmd = New System.Data.OleDb.OleDbCommand(str_SQL, cn)
                nOK = myCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try

            Try
                ' This is a joined update. Every Point whose DH matches a ZB row takes its
                ' coordinates, elevation and code; points without a ZB row keep their values.
                str_SQL = "update Point,ZB set point.X=ZB.X,point.Y=ZB.Y,point.High=ZB.H,point.MapCode=ZB.tfbh where point.DH=ZB.DH"

                myCmd = New System.Data.OleDb.OleDbCommand(str_SQL, cn)
                nOK = myCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try

222:    If numfeatures_qxjbxx > 0 Then

            ' These coordinate-derived updates run only when the first read found Line rows. Start
            ' coordinates are matched through qdh and end coordinates through zdh.
            Try
                str_SQL = "update Line,ZB set Line.startx=zb.x,Line.starty=zb.y,Line.starth=zb.h where line.qdh=zb.dh"

                myCmd = New System.Data.OleDb.OleDbCommand(str_SQL, cn)
                nOK = myCmd.ExecuteNonQuery()
                str_SQL = "update Line,ZB set Line.endx=zb.x,Line.endy=zb.y,Line.endh=zb.h where line.zdh=zb.dh"

                myCmd = New System.Data.OleDb.OleDbCommand(str_SQL, cn)
                nOK = myCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try

            Try
                ' Str formats with a period decimal separator whatever the locale, so the number
                ' parses inside the SQL text. Equal Y values with falling X get 1.5π; equal Y
                ' values with rising X get π/2.
                str_SQL = "update line set BZJD=" & Trim(Str(1.5 * PI)) & ",LXJD=" & Trim(Str(1.5 * PI)) & " where STARTY=ENDY and STARTX>ENDX"

                myCmd = New System.Data.OleDb.OleDbCommand(str_SQL, cn)
                nOK = myCmd.ExecuteNonQuery()
                str_SQL = "update line set BZJD=" & Trim(Str(1.5707963)) & ",LXJD=" & Trim(Str(1.5707963)) & " where STARTY=ENDY and STARTX<ENDX"

                myCmd = New System.Data.OleDb.OleDbCommand(str_SQL, cn)
                nOK = myCmd.ExecuteNonQuery()

                ' Other lines get Atn of the X difference over the Y difference, and LXJD adds π
                ' where Y falls. For example, start X=100, Y=200 and end X=110, Y=190 give Atn(-1)
                ' = -0.7854 for BZJD and 2.3562 for LXJD. A zero-length line matches none of the
                ' four updates and keeps its stored angles.
                str_SQL = "update line set BZJD=Atn((STARTX - ENDX) / (STARTY - ENDY)),LXJD=Atn((STARTX - ENDX) / (STARTY - ENDY))+3.1415926  where STARTY>ENDY"
                myCmd = New System.Data.OleDb.OleDbCommand(str_SQL, cn)
                nOK = myCmd.ExecuteNonQuery()

                str_SQL = "update line set BZJD=Atn((STARTX - ENDX) / (STARTY - ENDY)),LXJD=Atn((STARTX - ENDX) / (STARTY - ENDY))  where STARTY<ENDY"
                myCmd = New System.Data.OleDb.OleDbCommand(str_SQL, cn)
                nOK = myCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try

            Try
                ' diaX and diaY are the midpoint, with Y and X in that order, shifted 0.3 along
                ' the sine and cosine of BZJD. The sign depends on the range of BZJD. Of the
                ' values set above, only 1.5π falls in the first range; every Atn result and π/2
                ' take the second.
                str_SQL = "update line set diaX=(startY+ENDY)/2+0.3*sin(BZJD),diaY=(startX+ENDX)/2-0.3*cos(BZJD)  where BZJD>3.1415926/2  And BZJD<=1.5*3.1415926  "
                myCmd = New System.Data.OleDb.OleDbCommand(str_SQL, cn)
                nOK = myCmd.ExecuteNonQuery()

                str_SQL = "update line set diaX=(startY+ENDY)/2-0.3*sin(BZJD),diaY=(startX+ENDX)/2+0.3*cos(BZJD)  where BZJD<=3.1415926/2  or BZJD>1.5*3.1415926  "
                myCmd = New System.Data.OleDb.OleDbCommand(str_SQL, cn)
                nOK = myCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try

            Try
                ' The length is planar, from X and Y only, rounded to two decimals. The elevation
                ' H is ignored.
                str_SQL = "update line set PipeLength=round(sqr((startx-endx)*(startx-endx)+(starty-endy)*(starty-endy)),2)"
                myCmd = New System.Data.OleDb.OleDbCommand(str_SQL, cn)
                nOK = myCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
        End If
        ' The lines are read again, so FlowDir below is decided from the coordinates just written.
        showdata_qxjbxx.Clear()
        data_qxjbxx.Fill(showdata_qxjbxx)
        Dim Type_qxjbxx As String = ""
        Dim Feature_qxjbxx As String = ""

        Try
            If showdata_qxjbxx.Tables(0).Rows.Count > 0 Then
                ' The loop bound is the count from the first read, while the rows come from the
                ' refill above.
                For i As Long = 0 To numfeatures_qxjbxx - 1
                    Try
                        Type_qxjbxx = ""
                        Type_qxjbxx = showdata_qxjbxx.Tables(0).Rows(i).Item("type")
                        Feature = showdata_qxjbxx.Tables(0).Rows(i).Item("ID")

                        Dim qdh As String = ""
                        Dim zdh As String = ""
                        qdh = showdata_qxjbxx.Tables(0).Rows(i).Item("qdh").ToString
                        zdh = showdata_qxjbxx.Tables(0).Rows(i).Item("zdh").ToString

                        Dim S_deep As Double = 0, E_deep As Double = 0, hasReverseDepth As Boolean = False
                        Try
                            Dim sql11 As String
                            ' The parameters are swapped on purpose. The query finds a reverse
                            ' segment, one that starts at this line's end and ends at its start.
                            ' Only its first row is read.
                            sql11 = "select qdh,zdh,s_deep from line where qdh=? and zdh=?"
                            Dim oleAdpt As New OleDb.OleDbDataAdapter(sql11, cn)
                            oleAdpt.SelectCommand.Parameters.AddWithValue("@qdh", zdh)
                            oleAdpt.SelectCommand.Parameters.AddWithValue("@zdh", qdh)
                            Dim oleDs As New System.Data.DataSet

                            oleAdpt.Fill(oleDs)
                            Dim n As Integer = 0
                            n = oleDs.Tables(0).Rows.Count
                            If n > 0 Then

                                ' When the reverse segment has a numeric S_Deep, that value
                                ' becomes this line's E_Deep, because this line's end point is the
                                ' reverse segment's start point.
                                hasReverseDepth = IsNumeric(oleDs.Tables(0).Rows(0).Item("S_Deep"))
                                If hasReverseDepth Then S_deep = oleDs.Tables(0).Rows(0).Item("S_Deep").ToString

                                oleDs.Clear()
                                oleAdpt.Dispose()
                            End If
                        Catch ex As Exception
                        End Try

                        Try
                            ' Without a reverse segment or its depth, the stored E_Deep is kept.
                            If Not hasReverseDepth Then Exit Try
                            SQL_STR = "update line set E_Deep=? where ID=" & Feature

                            myCmd = New System.Data.OleDb.OleDbCommand(SQL_STR, cn)
                            myCmd.Parameters.AddWithValue("@E_Deep", S_deep)
                            nOK = myCmd.ExecuteNonQuery()
                        Catch ex As Exception
                        End Try
                        ' Coordinates that are not numeric, including nulls, are taken as 0.
                        Dim startY As Double = 0, startX As Double = 0
                        If IsNumeric(showdata_qxjbxx.Tables(0).Rows(i).Item("startY")) Then startY = showdata_qxjbxx.Tables(0).Rows(i).Item("startY").ToString
                        If IsNumeric(showdata_qxjbxx.Tables(0).Rows(i).Item("startX")) Then startX = showdata_qxjbxx.Tables(0).Rows(i).Item("startX").ToString
                        Dim endy As Double = 0, endx As Double = 0
                        If IsNumeric(showdata_qxjbxx.Tables(0).Rows(i).Item("endY")) Then endy = showdata_qxjbxx.Tables(0).Rows(i).Item("endY").ToString
                        If IsNumeric(showdata_qxjbxx.Tables(0).Rows(i).Item("endX")) Then endx = showdata_qxjbxx.Tables(0).Rows(i).Item("endX").ToString


                        ' dy holds the X difference and dx the Y difference.
                        Dim dh_jsd As Double, dy_jsd As Double
                        Dim dx As Double = 0
                        Dim dy As Double = 0
                        dy = (endx) - (startx)
                        dx = (endy) - (starty)
                        Dim FlowDir As String = "+"
                        ' When dy is 0, a positive dx gives "+" and a negative dx gives "-". For a
                        ' zero-length line, the codes decide: qdh sorting at or after zdh gives
                        ' "-".
                        If dy = 0 Then
                            If dx > 0 Then
                                FlowDir = "+"
                            ElseIf dx = 0 Then
                                If StrComp(qdh, zdh) >= 0 Then

                                    FlowDir = "-"

                                Else

                                    FlowDir = "+"

                                End If

                            Else

                                FlowDir = "-"

                            End If
                        ElseIf dy > 0 And dx / dy >= -1 Or dy < 0 And dx / dy <= -1 Then
                            FlowDir = "+"

                        Else

                            FlowDir = "-"

                        End If
                        ' Lines of type YS, WS, HS or AS keep their stored FlowDir. Only the other
                        ' lines get the computed value.
                        If Type_qxjbxx = "YS" Or Type_qxjbxx = "WS" Or Type_qxjbxx = "HS" Or Type_qxjbxx = "AS" Then
                        Else
                            Try
                                SQL_STR = "update line set FlowDir='" & FlowDir & "' where ID=" & Feature

                                myCmd = New System.Data.OleDb.OleDbCommand(SQL_STR, cn)
                                nOK = myCmd.ExecuteNonQuery()
                            Catch ex As Exception
                            End Try
                        End If
                        dx = 0
                        dy = 0
                    Catch ex As Exception
                    End Try

333:                progressMeter_read.MeterProgress()
                Next
            End If
        Catch ex As Exception
        End Try

        Try
            showdata_qxjbxx.Clear()
            data_qxjbxx.Dispose()
        Catch ex As Exception
        End Try
        Try
            cn.Close()
        Catch ex As Exception
        End Try
        System.Windows.Forms.Application.DoEvents()

        ' The connection is opened again with the same provider order. If both providers fail, the
        ' command ends there without stopping the progress meter.
        cn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + SurveyDbPath
        Try
            cn.Open()
        Catch ex As Exception
            cn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + SurveyDbPath
            Try
                cn.Open()
            Catch ex1 As Exception
                Exit Sub
            End Try
        End Try
        Dim dt1 As New OleDb.OleDbDataAdapter
        SQL_STR = "select * from line"
        dt1 = New OleDb.OleDbDataAdapter(SQL_STR, cn)
        Dim ds1 As New System.Data.DataSet
        ' This fresh read of Line picks up the E_Deep values and coordinates written above.
        dt1.Fill(ds1)
        Dim numfeatures1 As Long = ds1.Tables(0).Rows.Count
        ' With no Line rows at this read, the elevation loop, the -99 cleanup, the visibility
        ' rules and the rotation pass are all skipped.
        If numfeatures1 > 0 Then
            For i As Long = 0 To numfeatures1 - 1
                Try
                    [Type] = ""
                    ' A null type or end code throws on assignment. The row's Try catches it, so
                    ' the row is skipped like one with an empty type.
                    [Type] = ds1.Tables(0).Rows(i).Item("type")
                    Feature = ds1.Tables(0).Rows(i).Item("ID")
                    If [Type] = "" Then
                        Exit Try
                    End If
                    Dim qdh As String = ""
                    Dim zdh As String = ""
                    qdh = ds1.Tables(0).Rows(i).Item("qdh")
                    zdh = ds1.Tables(0).Rows(i).Item("zdh")
                    Dim SizeType As String = ""
                    Dim Size As String = "0"
                    Dim m As String = "0"
                    Dim S_deep As String = "0"
                    Dim E_deep As String = "0"
                    Dim S_Bottom As String = "0"
                    Dim E_Bottom As String = "0"
                    Dim EmBed As String = "0"
                    Try
                        ' S_deep and E_deep hold the elevations (starth, endh), and S_Bottom and
                        ' E_Bottom hold the depths. The subtraction below therefore gives an
                        ' elevation. A depth of -99 (unreadable) counts as missing, as the null it
                        ' becomes below.
                        If IsNumeric(ds1.Tables(0).Rows(i).Item("starth")) Then S_deep = CDbl(ds1.Tables(0).Rows(i).Item("starth").ToString)
                        If IsNumeric(ds1.Tables(0).Rows(i).Item("endh")) Then E_deep = CDbl(ds1.Tables(0).Rows(i).Item("endh").ToString)
                        If IsNumeric(ds1.Tables(0).Rows(i).Item("S_Deep")) AndAlso ds1.Tables(0).Rows(i).Item("S_Deep") <> -99 Then S_Bottom = CDbl(ds1.Tables(0).Rows(i).Item("S_Deep").ToString)
                        If IsNumeric(ds1.Tables(0).Rows(i).Item("E_Deep")) AndAlso ds1.Tables(0).Rows(i).Item("E_Deep") <> -99 Then E_Bottom = CDbl(ds1.Tables(0).Rows(i).Item("E_Deep").ToString)
                    Catch ex As Exception
                    End Try
                    '读取管线断面规格
                    Dim StartBuried As String = "0"
                    Dim EndBuried As String = "0"
                    Dim S_crown As String = "0"
                    Dim E_crown As String = "0"
                    Try
                        EmBed = ds1.Tables(0).Rows(i).Item("EmBed")
                        SizeType = ds1.Tables(0).Rows(i).Item("PSize")
                    Catch ex As Exception
                    End Try
                    If SizeType = "" Then SizeType = "0"
                    Dim flag As String = "0"
                    Try
                        ' In the W X H form, the part after the first uppercase X is taken as the
                        ' height in millimetres. For example, "800X600" gives flag 4, Right of
                        ' 7-4=3 characters gives "600", and Size is 0.6. A plain "300" gives 0.3.
                        ' A value that is not numeric leaves Size at 0.
                        flag = InStr(SizeType, "X")
                        If flag > 0 Then
                            If Not IsNumeric(Microsoft.VisualBasic.Right(SizeType, Len(SizeType) - flag)) Then Exit Try
                            Try
                                Size = Microsoft.VisualBasic.Right(SizeType, Len(SizeType) - flag) / 1000
                            Catch ex As Exception
                            End Try

                        Else
                            If IsNumeric(SizeType) Then
                                Try
                                    Size = SizeType / 1000
                                Catch ex As Exception
                                End Try

                            End If

                        End If
                    Catch ex As Exception
                    End Try
                    Try
                        ' For types HS, YS, WS and AS, and for the listed EmBed values, elevation
                        ' minus depth is the lower value and Size is added on top. For all other
                        ' lines it is the upper value, and Size is subtracted below it. For
                        ' example, starth 12.5, S_Deep 1.2 and Size 0.6 on an ordinary pipe give
                        ' 10.7 and 11.3.
                        If [Type] = "HS" Or [Type] = "YS" Or [Type] = "WS" Or [Type] = "AS" Then
                            StartBuried = Trim(S_deep - S_Bottom)
                            EndBuried = Trim(S_deep - S_Bottom + Size)
                        Else

                            If EmBed = "方沟" Or EmBed = "管沟" Or EmBed = "矩形管沟" Then
                                StartBuried = Trim(S_deep - S_Bottom)
                                EndBuried = Trim(S_deep - S_Bottom + Size)
                            Else
                                StartBuried = Trim(S_deep - S_Bottom - Size)
                                EndBuried = Trim(S_deep - S_Bottom)
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                    ' The end of the line uses the same rule, with endh and E_Deep.
                    Try
                        If [Type] = "HS" Or [Type] = "YS" Or [Type] = "WS" Or [Type] = "AS" Then
                            S_crown = Trim(E_deep - E_Bottom)
                            E_crown = Trim(E_deep - E_Bottom + Size)
                        Else

                            If EmBed = "方沟" Or EmBed = "管沟" Or EmBed = "矩形管沟" Then
                                S_crown = Trim(E_deep - E_Bottom)
                                E_crown = Trim(E_deep - E_Bottom + Size)
                            Else
                                S_crown = Trim(E_deep - E_Bottom - Size)
                                E_crown = Trim(E_deep - E_Bottom)
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                    Try
                        ' The values map across as follows: start lower value to startbottom,
                        ' start upper to startcrow, end lower to endbottom, and end upper to
                        ' endcrow. They are written as quoted text, and the ID is concatenated
                        ' into the SQL.
                        SQL_STR = "update line set startbottom='" & StartBuried & "',endbottom='" & S_crown & "',startcrow='" & EndBuried & "',endcrow='" & E_crown & "' where ID=" & Feature
                        myCmd = New System.Data.OleDb.OleDbCommand(SQL_STR, cn)
                        nOK = myCmd.ExecuteNonQuery()
                    Catch ex As Exception
                    End Try
                Catch ex As Exception
                End Try
                progressMeter_read.MeterProgress()
            Next i
            Try
                ' The -99 markers are nulled only after the loop, which has already read them as a
                ' depth of 0.
                str_SQL = "update line set S_Deep=null WHERE S_Deep=-99"
                myCmd = New System.Data.OleDb.OleDbCommand(str_SQL, cn)
                nOK = myCmd.ExecuteNonQuery()

                str_SQL = "update line set E_Deep=null WHERE E_Deep=-99"
                myCmd = New System.Data.OleDb.OleDbCommand(str_SQL, cn)
                nOK = myCmd.ExecuteNonQuery()

                ' The visibility rules run in order. A point gets the first value if it has a
                ' Subsid or SurfBldg, if its Feature is one of the two listed values with ZType
                ' PS, or if a line reaches it with a depth of 0 at that end. The last update fills
                ' only empty or null values, so values set earlier, or already stored, are kept.
                str_SQL = "update Point set Visibility ='明显' where (Subsid <> '' and not Subsid is null) or (SurfBldg<>'' and not SurfBldg is null)"
                myCmd = New System.Data.OleDb.OleDbCommand(str_SQL, cn)
                myCmd.ExecuteNonQuery()
                str_SQL = "update Point set Visibility ='明显' where (Feature = '进水口' and ZType ='PS') or (Feature = '出水口' and ZType ='PS')"
                myCmd = New System.Data.OleDb.OleDbCommand(str_SQL, cn)
                myCmd.ExecuteNonQuery()
                str_SQL = "update Point,Line set Point.Visibility ='明显' where (line.S_Deep =0 and Point.dh =line.qdh)"
                myCmd = New System.Data.OleDb.OleDbCommand(str_SQL, cn)
                myCmd.ExecuteNonQuery()
                str_SQL = "update Point,Line set Point.Visibility ='明显' where (line.E_Deep =0 and Point.dh =line.zdh)"
                myCmd = New System.Data.OleDb.OleDbCommand(str_SQL, cn)
                myCmd.ExecuteNonQuery()
                str_SQL = "update Point set Visibility ='隐蔽' where Visibility = '' or Visibility is null"
                myCmd = New System.Data.OleDb.OleDbCommand(str_SQL, cn)
                myCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try

            ' Selected points take their rotation from LXJD of the lowest-ID line ending at them.
            ' If there is none, they use the lowest-ID line starting at them, and with neither the
            ' rotation is 0. The four listed grate subsidiaries add π/2.
            Dim sql_str1 As String = "select * from point where point.Feature='变径' or point.Feature='非普查区去向' or point.Feature='预留口' or point.Feature='管帽' or point.Feature='盖堵' or point.Feature='堵头' or point.Subsid='堵头' or point.Subsid='预留口' or point.Subsid='管帽' or point.Subsid='盖堵' or point.Subsid='进水口' or point.Subsid='出水口' or point.Subsid='雨篦' or point.Subsid='污篦' or point.Subsid='雨水篦' or point.Subsid='污水篦'"
            Dim data1 As New OleDb.OleDbDataAdapter(sql_str1, cn)
            Dim showdata1 As New System.Data.DataSet
            data1.Fill(showdata1)
            Dim subsid As String = ""
            If showdata1.Tables(0).Rows.Count > 0 Then
                For kkk As Integer = 0 To showdata1.Tables(0).Rows.Count - 1
                    Dim rot As Double = 0
                    Dim dm As String = showdata1.Tables(0).Rows(kkk).Item("dh").ToString
                    Dim dm1 As String = ""
                    subsid = ""
                    subsid = showdata1.Tables(0).Rows(kkk).Item("Subsid").ToString
                    Dim sqll As String = "select * from Line where zdh=? order by id"
                    Dim data_l1 As New OleDb.OleDbDataAdapter(sqll, cn)
                    data_l1.SelectCommand.Parameters.AddWithValue("@dh", dm)
                    Dim showdata_l1 As New System.Data.DataSet
                    data_l1.Fill(showdata_l1)
                    If showdata_l1.Tables(0).Rows.Count > 0 Then
                        Try
                            rot = Convert.ToDouble(showdata_l1.Tables(0).Rows(0).Item("lxjd"))
                        Catch ex As Exception
                        End Try
                    Else
                        sqll = "select * from Line where qdh=? order by id"
                        data_l1 = New OleDb.OleDbDataAdapter(sqll, cn)
                        data_l1.SelectCommand.Parameters.AddWithValue("@dh", dm)
                        showdata_l1 = New System.Data.DataSet
                        data_l1.Fill(showdata_l1)
                        If showdata_l1.Tables(0).Rows.Count > 0 Then
                            Try
                                rot = Convert.ToDouble(showdata_l1.Tables(0).Rows(0).Item("lxjd"))
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                    If subsid = "雨篦" Or subsid = "污篦" Or subsid = "雨水篦" Or subsid = "污水篦" Then
                        rot = rot + 1.5707963
                    End If
                    ' The rotation is wrapped into roughly ±π. For example, LXJD 2.3562 plus
                    ' 1.5708 gives 3.927, which becomes -2.356.
                    If rot > 3.14159 Then
                        rot -= 6.283
                    ElseIf rot < -3.14159 Then
                        rot += 6.283
                    End If
                    ' rot is passed as a value and rounded to four decimals by the database.
                    SQL_STR = "update point set rotation = round(?,4) where dh = ?"
                    myCmd = New System.Data.OleDb.OleDbCommand(SQL_STR, cn)
                    myCmd.Parameters.AddWithValue("@rot", rot)
                    ' Every Point row with this dh gets the same rotation.
                    myCmd.Parameters.AddWithValue("@dh", dm)
                    myCmd.ExecuteNonQuery()

                    progressMeter_read.MeterProgress()
                Next
            End If
        End If
        Try
            ds1.Clear()
            dt1.Dispose()
        Catch ex As Exception
        End Try
        Try
            cn.Close()
        Catch ex As Exception
        End Try
        ' The completion message appears only after the meter has stopped without error.
        Try
            progressMeter_read.Stop()
            MsgBox("测量数据导入完成!")
        Catch ex As Exception
        End Try
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
