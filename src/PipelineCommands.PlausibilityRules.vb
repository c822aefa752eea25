' Checks the coded attribute values of surveyed pipeline points and line segments against
' dictionary tables, and records each feature whose value has no dictionary entry.
' CheckAttributeValues runs a series of checks, and most share one pattern: read the distinct
' values of one or more columns from Point or Line on conn1, look each value up in a dictionary
' table on conn3, and, only when that lookup returns no row, re-read the features holding that
' value from conn1 and insert one err row per feature on conn2. The last check works the other way
' round: the dictionary table qtmjz on conn3 names which Line columns to test and which values
' they allow. All findings share the Errtype text in mtitle and a running counter num1 that
' becomes their IID, and earlier rows with that Errtype are deleted before the first check runs.
' An AutoCAD progress meter is advanced between the checks and stopped at the end.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Data.OleDb
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors

Partial Public Class PipelineCommands
    Implements IExtensionApplication

    ''' <summary>
    ''' 数据合理性
    ''' </summary>
    Private Sub CheckAttributeValues(ByVal conn1 As OleDbConnection, ByVal conn2 As OleDbConnection, ByVal conn3 As OleDbConnection)
        ' mtitle has two jobs: it is the Errtype of every inserted finding and the key of the
        ' delete below. If this text changes, rows written under the old text are no longer
        ' removed on the next run.
        Dim mtitle As String = "数据合理性"

        ' ConStrErr is rebuilt for every finding from a fixed label plus the offending value, so
        ' it never carries text over from one check to the next.
        Dim ConStrErr As String

        ' This is the AutoCAD progress meter. SetLimit gives the number of steps the bar is spread
        ' over, and MeterProgress is called once before each later check and once after the last
        ' one, so the bar moves as each check finishes.
        Dim oMeter As New ProgressMeter
        oMeter.Start("属性值检查中..")
        oMeter.SetLimit(21)

        Dim num = 0
        ' num1 counts findings across all checks and is never reset between them, so IIDs continue
        ' from one check to the next. For example, if the first check writes three rows, the first
        ' finding of the second check gets IID 004.
        Dim num1 = 0                   '记录数err

        Dim sqlstr As String
        Dim sqlcmd As OleDbCommand
        ' Earlier findings of this check are removed first, as the other checks do.
        sqlcmd = New OleDbCommand("delete * from err where Errtype = ?", conn2)
        ' OleDb binds parameters by position, not by name, so every "?" here and below is matched
        ' only by the order of the AddWithValue calls. Reordering those calls silently compares
        ' values against the wrong columns.
        sqlcmd.Parameters.AddWithValue("?", mtitle)
        ' ExecuteNonQuery needs conn2 to be open already. DataAdapter.Fill, by contrast, opens a
        ' closed connection and closes it again. The caller owns all three connections, and this
        ' method never closes any of them.
        sqlcmd.ExecuteNonQuery()

        ' Point feature check. Because of DISTINCT, the dictionary is queried once per
        ' ZType/Feature combination rather than once per point, which keeps the number of lookups
        ' small when many points share a combination.
        sqlstr = "select distinct ZType,Feature from Point"
        Dim da1 = New OleDbDataAdapter(sqlstr, conn1)
        Dim res1 = New System.Data.DataTable()
        da1.Fill(res1)
        ' An empty result table means the loop body never runs, so an empty Point table produces
        ' no findings for this check.
        For i = 0 To res1.Rows.Count - 1

            Dim Feature = res1.Rows(i).Item("Feature").ToString
            Dim ZType = res1.Rows(i).Item("ZType").ToString

            ' A dictionary row counts only when its BZ is 'new'. A pair that appears only in rows
            ' with another BZ value is still reported as an error.
            sqlstr = "select * from gxddtz where DTZ = ? and GXZL = ? and BZ ='new'"
            Dim da3 = New OleDbDataAdapter(sqlstr, conn3)
            ' These parameters go in the order Feature, then ZType, to match DTZ = ? then GXZL = ?
            ' in the lookup. The re-query below needs the opposite order.
            da3.SelectCommand.Parameters.AddWithValue("?", Feature)
            da3.SelectCommand.Parameters.AddWithValue("?", ZType)
            Dim res3 = New System.Data.DataTable()
            da3.Fill(res3)
            ' Only an empty lookup triggers the rescan. One matching dictionary row or several
            ' both count as valid, so duplicate dictionary entries do no harm.
            If res3.Rows.Count = 0 Then
                ' The points holding the rejected pair are re-read so that each one gets its own
                ' finding. A pair used by 40 points therefore adds 40 err rows and raises num1 by
                ' 40.
                sqlstr = "select * from Point where ZType = ? and Feature = ?"
                Dim da2 = New OleDbDataAdapter(sqlstr, conn1)
                da2.SelectCommand.Parameters.AddWithValue("?", ZType)
                da2.SelectCommand.Parameters.AddWithValue("?", Feature)
                Dim res2 = New System.Data.DataTable()
                da2.Fill(res2)
                For j = 0 To res2.Rows.Count - 1
                    ' Points have a single identifier, dh. It is written into the QDH column, and
                    ' the point inserts leave ZDH out.
                    Dim QDH1 As String = res2.Rows(j).Item("dh").ToString
                    ' The message joins the check label, the ZType and the value with a comma. For
                    ' example, ZType A and Feature B give 点特征错误:A,B.
                    ConStrErr = "点特征错误:" & ZType & "," & Feature
                    num1 = num1 + 1
                    sqlstr = "insert into err (Errtype,IID,QDH,STRERR) values(?,?,?,?)"
                    sqlcmd = New OleDbCommand(sqlstr, conn2)
                    sqlcmd.Parameters.AddWithValue("?", mtitle)
                    ' Format with "000" pads the counter to at least three digits and never cuts
                    ' it: 7 becomes 007, 42 becomes 042, and 1234 stays 1234.
                    sqlcmd.Parameters.AddWithValue("?", Format(num1, "000"))
                    sqlcmd.Parameters.AddWithValue("?", QDH1)
                    sqlcmd.Parameters.AddWithValue("?", ConStrErr)
                    ' Each insert is executed on its own, with no surrounding transaction. If an
                    ' exception is raised later, the rows already written stay in err, and nothing
                    ' outside the final check catches it.
                    sqlcmd.ExecuteNonQuery()
                Next
            End If
        Next
        oMeter.MeterProgress()
        ' Subsid check. The <>'' filter drops empty values. Under SQL comparison rules it also
        ' drops rows where Subsid is null, so points with no Subsid value are never looked up
        ' here.
        sqlstr = "select distinct ZType,Subsid from Point where subsid<>''"
        da1 = New OleDbDataAdapter(sqlstr, conn1)
        res1 = New System.Data.DataTable()
        da1.Fill(res1)
        For i = 0 To res1.Rows.Count - 1

            Dim zcw = res1.Rows(i).Item("Subsid").ToString
            Dim ZType = res1.Rows(i).Item("ZType").ToString
            ' This follows the same pattern as the feature check. The dictionary table gxdfsw is
            ' matched on both the value and GXZL, and only rows marked BZ ='new' count, so a value
            ' valid for one ZType can still be rejected for another.
            sqlstr = "select * from gxdfsw where FSW = ? and GXZL = ? and BZ ='new'"
            Dim da3 = New OleDbDataAdapter(sqlstr, conn3)
            da3.SelectCommand.Parameters.AddWithValue("?", zcw)
            da3.SelectCommand.Parameters.AddWithValue("?", ZType)
            Dim res3 = New System.Data.DataTable()
            da3.Fill(res3)
            If res3.Rows.Count = 0 Then
                ' The re-query uses the same pair as the distinct row. Each point therefore
                ' appears in exactly one iteration and is reported at most once by this check.
                sqlstr = "select * from Point where ZType = ? and Subsid = ?"
                Dim da2 = New OleDbDataAdapter(sqlstr, conn1)
                da2.SelectCommand.Parameters.AddWithValue("?", ZType)
                da2.SelectCommand.Parameters.AddWithValue("?", zcw)
                Dim res2 = New System.Data.DataTable()
                da2.Fill(res2)
                For j = 0 To res2.Rows.Count - 1
                    Dim QDH As String = res2.Rows(j).Item("dh").ToString
                    ConStrErr = "附属物错误:" & ZType & "," & zcw
                    num1 = num1 + 1
                    sqlstr = "insert into err (Errtype,IID,QDH,STRERR) values(?,?,?,?)"
                    sqlcmd = New OleDbCommand(sqlstr, conn2)
                    sqlcmd.Parameters.AddWithValue("?", mtitle)
                    sqlcmd.Parameters.AddWithValue("?", Format(num1, "000"))
                    sqlcmd.Parameters.AddWithValue("?", QDH)
                    sqlcmd.Parameters.AddWithValue("?", ConStrErr)
                    sqlcmd.ExecuteNonQuery()
                Next
            End If
        Next

        oMeter.MeterProgress()
        ' Line material check. It has no empty-value filter and no BZ condition, so an empty
        ' Material is also looked up in gxcl, and any gxcl row with the same GXCL and GXZL accepts
        ' it.
        sqlstr = "select distinct ZType,Material from Line"
        da1 = New OleDbDataAdapter(sqlstr, conn1)
        res1 = New System.Data.DataTable()
        da1.Fill(res1)
        For i = 0 To res1.Rows.Count - 1
            Dim GXCL = res1.Rows(i).Item("Material").ToString
            Dim ZType = res1.Rows(i).Item("ZType").ToString
            sqlstr = "select * from gxcl where GXCL = ? and GXZL = ?"
            Dim da3 = New OleDbDataAdapter(sqlstr, conn3)
            da3.SelectCommand.Parameters.AddWithValue("?", GXCL)
            da3.SelectCommand.Parameters.AddWithValue("?", ZType)
            Dim res3 = New System.Data.DataTable()
            da3.Fill(res3)
            If res3.Rows.Count = 0 Then
                ' The placeholders are ZType then Material, and the parameter order just below
                ' follows them. This order is the reverse of the gxcl lookup.
                sqlstr = "select * from Line where ZType = ? and Material = ?"
                Dim da2 = New OleDbDataAdapter(sqlstr, conn1)
                da2.SelectCommand.Parameters.AddWithValue("?", ZType)
                da2.SelectCommand.Parameters.AddWithValue("?", GXCL)
                Dim res2 = New System.Data.DataTable()
                da2.Fill(res2)
                For j = 0 To res2.Rows.Count - 1
                    ' Line rows carry both a start identifier and an end identifier, qdh and zdh.
                    ' Line findings therefore fill both QDH and ZDH, unlike point findings.
                    Dim QDH As String = res2.Rows(j).Item("qdh").ToString
                    Dim ZDH As String = res2.Rows(j).Item("zdh").ToString
                    ConStrErr = "管线材料错误:" & ZType & "," & GXCL
                    num1 = num1 + 1
                    sqlstr = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                    sqlcmd = New OleDbCommand(sqlstr, conn2)
                    sqlcmd.Parameters.AddWithValue("?", mtitle)
                    sqlcmd.Parameters.AddWithValue("?", Format(num1, "000"))
                    sqlcmd.Parameters.AddWithValue("?", QDH)
                    sqlcmd.Parameters.AddWithValue("?", ZDH)
                    sqlcmd.Parameters.AddWithValue("?", ConStrErr)
                    sqlcmd.ExecuteNonQuery()
                Next
            End If
        Next

        oMeter.MeterProgress()

        ' The well shape is checked on its own and not per ZType, so a shape listed once in
        ' gxdjgxz is accepted for every pipe type. Empty shapes, and under SQL rules null ones,
        ' are skipped.
        sqlstr = "select distinct WellShape from Point where WellShape<>''"
        da1 = New OleDbDataAdapter(sqlstr, conn1)
        res1 = New System.Data.DataTable()
        da1.Fill(res1)
        For i = 0 To res1.Rows.Count - 1
            Dim WellShape = res1.Rows(i).Item("WellShape").ToString
            ' There is no second lookup column in this check, so the value must match JGXZ exactly
            ' to count as valid.
            sqlstr = "select * from gxdjgxz where JGXZ = ?"
            Dim da3 = New OleDbDataAdapter(sqlstr, conn3)
            da3.SelectCommand.Parameters.AddWithValue("?", WellShape)
            Dim res3 = New System.Data.DataTable()
            da3.Fill(res3)
            If res3.Rows.Count = 0 Then
                sqlstr = "select * from Point where WellShape = ?"
                Dim da2 = New OleDbDataAdapter(sqlstr, conn1)
                da2.SelectCommand.Parameters.AddWithValue("?", WellShape)
                Dim res2 = New System.Data.DataTable()
                da2.Fill(res2)
                For j = 0 To res2.Rows.Count - 1
                    Dim QDH As String = res2.Rows(j).Item("dh").ToString
                    ConStrErr = "井盖形状错误:" & WellShape
                    num1 = num1 + 1
                    sqlstr = "insert into err (Errtype,IID,QDH,STRERR) values(?,?,?,?)"
                    sqlcmd = New OleDbCommand(sqlstr, conn2)
                    sqlcmd.Parameters.AddWithValue("?", mtitle)
                    sqlcmd.Parameters.AddWithValue("?", Format(num1, "000"))
                    sqlcmd.Parameters.AddWithValue("?", QDH)
                    sqlcmd.Parameters.AddWithValue("?", ConStrErr)
                    sqlcmd.ExecuteNonQuery()
                Next
            End If
        Next

        oMeter.MeterProgress()

        ' The well material check works like the well shape check: a distinct non-empty value is
        ' looked up in gxdjgcl by JGCL alone, and every point holding a rejected value is
        ' reported.
        sqlstr = "select distinct WellMaterial from Point where WellMaterial<>''"
        da1 = New OleDbDataAdapter(sqlstr, conn1)
        res1 = New System.Data.DataTable()
        da1.Fill(res1)
        For i = 0 To res1.Rows.Count - 1
            Dim WellMaterial = res1.Rows(i).Item("WellMaterial").ToString
            sqlstr = "select * from gxdjgcl where JGCL = ?"
            Dim da3 = New OleDbDataAdapter(sqlstr, conn3)
            da3.SelectCommand.Parameters.AddWithValue("?", WellMaterial)
            Dim res3 = New System.Data.DataTable()
            da3.Fill(res3)
            If res3.Rows.Count = 0 Then
                sqlstr = "select * from Point where WellMaterial = ?"
                Dim da2 = New OleDbDataAdapter(sqlstr, conn1)
                da2.SelectCommand.Parameters.AddWithValue("?", WellMaterial)
                Dim res2 = New System.Data.DataTable()
                da2.Fill(res2)
                For j = 0 To res2.Rows.Count - 1
                    Dim QDH As String = res2.Rows(j).Item("dh").ToString
                    ConStrErr = "井盖材料错误:" & WellMaterial
                    num1 = num1 + 1
                    sqlstr = "insert into err (Errtype,IID,QDH,STRERR) values(?,?,?,?)"
                    sqlcmd = New OleDbCommand(sqlstr, conn2)
                    sqlcmd.Parameters.AddWithValue("?", mtitle)
                    sqlcmd.Parameters.AddWithValue("?", Format(num1, "000"))
                    sqlcmd.Parameters.AddWithValue("?", QDH)
                    sqlcmd.Parameters.AddWithValue("?", ConStrErr)
                    sqlcmd.ExecuteNonQuery()
                Next
            End If
        Next

        oMeter.MeterProgress()
        ' Line burial-method check. It has no filter, so every distinct EmBed value, including an
        ' empty one, is looked up in gxmsfs by MSFS alone.
        sqlstr = "select distinct EmBed from Line"
        da1 = New OleDbDataAdapter(sqlstr, conn1)
        res1 = New System.Data.DataTable()
        da1.Fill(res1)
        For i = 0 To res1.Rows.Count - 1
            Dim EmBed = res1.Rows(i).Item("EmBed").ToString
            sqlstr = "select * from gxmsfs where MSFS = ?"
            Dim da3 = New OleDbDataAdapter(sqlstr, conn3)
            da3.SelectCommand.Parameters.AddWithValue("?", EmBed)
            Dim res3 = New System.Data.DataTable()
            da3.Fill(res3)
            If res3.Rows.Count = 0 Then
                sqlstr = "select * from Line where EmBed = ?"
                Dim da2 = New OleDbDataAdapter(sqlstr, conn1)
                da2.SelectCommand.Parameters.AddWithValue("?", EmBed)
                Dim res2 = New System.Data.DataTable()
                da2.Fill(res2)
                For j = 0 To res2.Rows.Count - 1
                    Dim QDH As String = res2.Rows(j).Item("qdh").ToString
                    Dim ZDH As String = res2.Rows(j).Item("zdh").ToString
                    ConStrErr = "埋设方式错误:" & EmBed
                    num1 = num1 + 1
                    sqlstr = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                    sqlcmd = New OleDbCommand(sqlstr, conn2)
                    sqlcmd.Parameters.AddWithValue("?", mtitle)
                    sqlcmd.Parameters.AddWithValue("?", Format(num1, "000"))
                    sqlcmd.Parameters.AddWithValue("?", QDH)
                    sqlcmd.Parameters.AddWithValue("?", ZDH)
                    sqlcmd.Parameters.AddWithValue("?", ConStrErr)
                    sqlcmd.ExecuteNonQuery()
                Next
            End If
        Next

        oMeter.MeterProgress()
        ' Line Interface check. Unlike the earlier checks, it tries two dictionary columns in
        ' turn: mingcheng first, then bm, both limited to the same gxzl as the line's ZType.
        sqlstr = "select distinct ZType,Interface from Line where Interface<>''"
        da1 = New OleDbDataAdapter(sqlstr, conn1)
        res1 = New System.Data.DataTable()
        da1.Fill(res1)
        For i = 0 To res1.Rows.Count - 1
            Dim Inter = res1.Rows(i).Item("Interface").ToString
            Dim ZType = res1.Rows(i).Item("ZType").ToString
            ' A value is accepted when it matches either mingcheng or bm for this gxzl. Either
            ' form of the entry is therefore valid data.
            sqlstr = "select * from jkfs where mingcheng = ? and gxzl = ?"
            Dim da3 = New OleDbDataAdapter(sqlstr, conn3)
            da3.SelectCommand.Parameters.AddWithValue("?", Inter)
            da3.SelectCommand.Parameters.AddWithValue("?", ZType)
            Dim res3 = New System.Data.DataTable()
            da3.Fill(res3)
            If res3.Rows.Count = 0 Then
                ' This second query runs only when the mingcheng lookup is empty. da3 and res3 are
                ' replaced rather than added to, so the test below sees only the bm result.
                sqlstr = "select * from jkfs where bm = ? and gxzl = ?"
                da3 = New OleDbDataAdapter(sqlstr, conn3)
                da3.SelectCommand.Parameters.AddWithValue("?", Inter)
                da3.SelectCommand.Parameters.AddWithValue("?", ZType)
                res3 = New System.Data.DataTable()
                da3.Fill(res3)
                ' A finding is written only when both lookups came back empty. A hit in either
                ' column skips the rescan entirely.
                If res3.Rows.Count = 0 Then
                    ' Here the placeholder order is Interface then Ztype, and the two AddWithValue
                    ' calls below follow that same order.
                    sqlstr = "select * from Line where Interface = ? and Ztype = ?"
                    Dim da2 = New OleDbDataAdapter(sqlstr, conn1)
                    da2.SelectCommand.Parameters.AddWithValue("?", Inter)
                    da2.SelectCommand.Parameters.AddWithValue("?", ZType)
                    Dim res2 = New System.Data.DataTable()
                    da2.Fill(res2)
                    For j = 0 To res2.Rows.Count - 1
                        Dim QDH As String = res2.Rows(j).Item("qdh").ToString
                        Dim ZDH As String = res2.Rows(j).Item("zdh").ToString
                        ConStrErr = "接口方式错误:" & ZType & "," & Inter
                        num1 = num1 + 1
                        sqlstr = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                        sqlcmd = New OleDbCommand(sqlstr, conn2)
                        sqlcmd.Parameters.AddWithValue("?", mtitle)
                        sqlcmd.Parameters.AddWithValue("?", Format(num1, "000"))
                        sqlcmd.Parameters.AddWithValue("?", QDH)
                        sqlcmd.Parameters.AddWithValue("?", ZDH)
                        sqlcmd.Parameters.AddWithValue("?", ConStrErr)
                        sqlcmd.ExecuteNonQuery()
                    Next
                End If
            End If
        Next

        oMeter.MeterProgress()
        ' Point Interface check. It uses the same jkfs lookups and the same message label as the
        ' line check. Its err rows differ from the line ones by having no ZDH and by taking their
        ' identifier from dh.
        sqlstr = "select distinct ZType,Interface from Point where Interface<>''"
        da1 = New OleDbDataAdapter(sqlstr, conn1)
        res1 = New System.Data.DataTable()
        da1.Fill(res1)
        For i = 0 To res1.Rows.Count - 1
            Dim Inter = res1.Rows(i).Item("Interface").ToString
            Dim ZType = res1.Rows(i).Item("ZType").ToString
            sqlstr = "select * from jkfs where mingcheng = ? and gxzl = ?"
            Dim da3 = New OleDbDataAdapter(sqlstr, conn3)
            da3.SelectCommand.Parameters.AddWithValue("?", Inter)
            da3.SelectCommand.Parameters.AddWithValue("?", ZType)
            Dim res3 = New System.Data.DataTable()
            da3.Fill(res3)
            If res3.Rows.Count = 0 Then
                sqlstr = "select * from jkfs where bm = ? and gxzl = ?"
                da3 = New OleDbDataAdapter(sqlstr, conn3)
                da3.SelectCommand.Parameters.AddWithValue("?", Inter)
                da3.SelectCommand.Parameters.AddWithValue("?", ZType)
                res3 = New System.Data.DataTable()
                da3.Fill(res3)
                If res3.Rows.Count = 0 Then
                    sqlstr = "select * from Point where Interface = ? and Ztype = ?"
                    Dim da2 = New OleDbDataAdapter(sqlstr, conn1)
                    da2.SelectCommand.Parameters.AddWithValue("?", Inter)
                    da2.SelectCommand.Parameters.AddWithValue("?", ZType)
                    Dim res2 = New System.Data.DataTable()
                    da2.Fill(res2)
                    For j = 0 To res2.Rows.Count - 1
                        Dim QDH As String = res2.Rows(j).Item("dh").ToString
                        ConStrErr = "接口方式错误:" & ZType & "," & Inter
                        num1 = num1 + 1
                        sqlstr = "insert into err (Errtype,IID,QDH,STRERR) values(?,?,?,?)"
                        sqlcmd = New OleDbCommand(sqlstr, conn2)
                        sqlcmd.Parameters.AddWithValue("?", mtitle)
                        sqlcmd.Parameters.AddWithValue("?", Format(num1, "000"))
                        sqlcmd.Parameters.AddWithValue("?", QDH)
                        sqlcmd.Parameters.AddWithValue("?", ConStrErr)
                        sqlcmd.ExecuteNonQuery()
                    Next
                End If
            End If
        Next

        oMeter.MeterProgress()
        ' Line owner check against jsunit. It uses the same two-column lookup, mingcheng then bm,
        ' without any pipe-type condition.
        sqlstr = "select distinct Belong from Line"
        da1 = New OleDbDataAdapter(sqlstr, conn1)
        res1 = New System.Data.DataTable()
        da1.Fill(res1)
        For i = 0 To res1.Rows.Count - 1
            Dim Belong = res1.Rows(i).Item("Belong").ToString
            ' Only the exact text 无 is skipped before the lookup. Features holding it never
            ' produce a finding even though jsunit may not list it, while a value with extra
            ' spaces still goes to the lookup.
            If Belong = "无" Then
                Continue For
            End If
            ' jsunit also serves the Operator checks below, so one list of organisations decides
            ' both the owner and the operator columns for lines and points alike.
            sqlstr = "select * from jsunit where mingcheng = ?"
            Dim da3 = New OleDbDataAdapter(sqlstr, conn3)
            da3.SelectCommand.Parameters.AddWithValue("?", Belong)
            Dim res3 = New System.Data.DataTable()
            da3.Fill(res3)
            If res3.Rows.Count = 0 Then
                sqlstr = "select * from jsunit where bm = ?"
                da3 = New OleDbDataAdapter(sqlstr, conn3)
                da3.SelectCommand.Parameters.AddWithValue("?", Belong)
                res3 = New System.Data.DataTable()
                da3.Fill(res3)
                If res3.Rows.Count = 0 Then
                    sqlstr = "select * from Line where Belong = ?"
                    Dim da2 = New OleDbDataAdapter(sqlstr, conn1)
                    da2.SelectCommand.Parameters.AddWithValue("?", Belong)
                    Dim res2 = New System.Data.DataTable()
                    da2.Fill(res2)
                    For j = 0 To res2.Rows.Count - 1
                        Dim QDH As String = res2.Rows(j).Item("qdh").ToString
                        Dim ZDH As String = res2.Rows(j).Item("zdh").ToString
                        ConStrErr = "权属单位错误:" & Belong
                        num1 = num1 + 1
                        sqlstr = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                        sqlcmd = New OleDbCommand(sqlstr, conn2)
                        sqlcmd.Parameters.AddWithValue("?", mtitle)
                        sqlcmd.Parameters.AddWithValue("?", Format(num1, "000"))
                        sqlcmd.Parameters.AddWithValue("?", QDH)
                        sqlcmd.Parameters.AddWithValue("?", ZDH)
                        sqlcmd.Parameters.AddWithValue("?", ConStrErr)
                        sqlcmd.ExecuteNonQuery()
                    Next
                End If
            End If
        Next

        oMeter.MeterProgress()
        ' Line operator check. It is the same as the owner check, including the 无 skip and the
        ' mingcheng-then-bm lookup in jsunit; only the column and the message label differ.
        sqlstr = "select distinct Operator from Line"
        da1 = New OleDbDataAdapter(sqlstr, conn1)
        res1 = New System.Data.DataTable()
        da1.Fill(res1)
        For i = 0 To res1.Rows.Count - 1
            Dim Operator1 = res1.Rows(i).Item("Operator").ToString
            If Operator1 = "无" Then
                Continue For
            End If
            sqlstr = "select * from jsunit where mingcheng = ?"
            Dim da3 = New OleDbDataAdapter(sqlstr, conn3)
            da3.SelectCommand.Parameters.AddWithValue("?", Operator1)
            Dim res3 = New System.Data.DataTable()
            da3.Fill(res3)
            If res3.Rows.Count = 0 Then
                sqlstr = "select * from jsunit where bm = ?"
                da3 = New OleDbDataAdapter(sqlstr, conn3)
                da3.SelectCommand.Parameters.AddWithValue("?", Operator1)
                res3 = New System.Data.DataTable()
                da3.Fill(res3)
                If res3.Rows.Count = 0 Then
                    sqlstr = "select * from Line where Operator = ?"
                    Dim da2 = New OleDbDataAdapter(sqlstr, conn1)
                    da2.SelectCommand.Parameters.AddWithValue("?", Operator1)
                    Dim res2 = New System.Data.DataTable()
                    da2.Fill(res2)
                    For j = 0 To res2.Rows.Count - 1
                        Dim QDH As String = res2.Rows(j).Item("qdh").ToString
                        Dim ZDH As String = res2.Rows(j).Item("zdh").ToString
                        ConStrErr = "运营单位错误:" & Operator1
                        num1 = num1 + 1
                        sqlstr = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                        sqlcmd = New OleDbCommand(sqlstr, conn2)
                        sqlcmd.Parameters.AddWithValue("?", mtitle)
                        sqlcmd.Parameters.AddWithValue("?", Format(num1, "000"))
                        sqlcmd.Parameters.AddWithValue("?", QDH)
                        sqlcmd.Parameters.AddWithValue("?", ZDH)
                        sqlcmd.Parameters.AddWithValue("?", ConStrErr)
                        sqlcmd.ExecuteNonQuery()
                    Next
                End If
            End If
        Next

        oMeter.MeterProgress()
        ' Point owner check. It uses the same lookups as the line owner check, but findings carry
        ' only the point identifier dh.
        sqlstr = "select distinct Belong from Point"
        da1 = New OleDbDataAdapter(sqlstr, conn1)
        res1 = New System.Data.DataTable()
        da1.Fill(res1)
        For i = 0 To res1.Rows.Count - 1
            Dim Belong = res1.Rows(i).Item("Belong").ToString
            If Belong = "无" Then
                Continue For
            End If
            sqlstr = "select * from jsunit where mingcheng = ?"
            Dim da3 = New OleDbDataAdapter(sqlstr, conn3)
            da3.SelectCommand.Parameters.AddWithValue("?", Belong)
            Dim res3 = New System.Data.DataTable()
            da3.Fill(res3)
            If res3.Rows.Count = 0 Then
                sqlstr = "select * from jsunit where bm = ?"
                da3 = New OleDbDataAdapter(sqlstr, conn3)
                da3.SelectCommand.Parameters.AddWithValue("?", Belong)
                res3 = New System.Data.DataTable()
                da3.Fill(res3)
                If res3.Rows.Count = 0 Then
                    sqlstr = "select * from Point where Belong = ?"
                    Dim da2 = New OleDbDataAdapter(sqlstr, conn1)
                    da2.SelectCommand.Parameters.AddWithValue("?", Belong)
                    Dim res2 = New System.Data.DataTable()
                    da2.Fill(res2)
                    For j = 0 To res2.Rows.Count - 1
                        Dim QDH As String = res2.Rows(j).Item("dh").ToString
                        ConStrErr = "权属单位错误:" & Belong
                        num1 = num1 + 1
                        sqlstr = "insert into err (Errtype,IID,QDH,STRERR) values(?,?,?,?)"
                        sqlcmd = New OleDbCommand(sqlstr, conn2)
                        sqlcmd.Parameters.AddWithValue("?", mtitle)
                        sqlcmd.Parameters.AddWithValue("?", Format(num1, "000"))
                        sqlcmd.Parameters.AddWithValue("?", QDH)
                        sqlcmd.Parameters.AddWithValue("?", ConStrErr)
                        sqlcmd.ExecuteNonQuery()
                    Next
                End If
            End If
        Next

        oMeter.MeterProgress()
        ' Point operator check. It mirrors the line version, with the 无 skip and both jsunit
        ' lookups, and writes point-style findings without ZDH.
        sqlstr = "select distinct Operator from Point"
        da1 = New OleDbDataAdapter(sqlstr, conn1)
        res1 = New System.Data.DataTable()
        da1.Fill(res1)
        For i = 0 To res1.Rows.Count - 1
            Dim Operator1 = res1.Rows(i).Item("Operator").ToString
            If Operator1 = "无" Then
                Continue For
            End If
            sqlstr = "select * from jsunit where mingcheng = ?"
            Dim da3 = New OleDbDataAdapter(sqlstr, conn3)
            da3.SelectCommand.Parameters.AddWithValue("?", Operator1)
            Dim res3 = New System.Data.DataTable()
            da3.Fill(res3)
            If res3.Rows.Count = 0 Then
                sqlstr = "select * from jsunit where bm = ?"
                da3 = New OleDbDataAdapter(sqlstr, conn3)
                da3.SelectCommand.Parameters.AddWithValue("?", Operator1)
                res3 = New System.Data.DataTable()
                da3.Fill(res3)
                If res3.Rows.Count = 0 Then
                    sqlstr = "select * from Point where Operator = ?"
                    Dim da2 = New OleDbDataAdapter(sqlstr, conn1)
                    da2.SelectCommand.Parameters.AddWithValue("?", Operator1)
                    Dim res2 = New System.Data.DataTable()
                    da2.Fill(res2)
                    For j = 0 To res2.Rows.Count - 1
                        Dim QDH As String = res2.Rows(j).Item("dh").ToString
                        ConStrErr = "运营单位错误:" & Operator1
                        num1 = num1 + 1
                        sqlstr = "insert into err (Errtype,IID,QDH,STRERR) values(?,?,?,?)"
                        sqlcmd = New OleDbCommand(sqlstr, conn2)
                        sqlcmd.Parameters.AddWithValue("?", mtitle)
                        sqlcmd.Parameters.AddWithValue("?", Format(num1, "000"))
                        sqlcmd.Parameters.AddWithValue("?", QDH)
                        sqlcmd.Parameters.AddWithValue("?", ConStrErr)
                        sqlcmd.ExecuteNonQuery()
                    Next
                End If
            End If
        Next

        oMeter.MeterProgress()

        ' Point position check against the PointPosition dictionary. There is neither an empty
        ' filter nor a 无 skip here, so every distinct value, empty included, goes through both
        ' lookups.
        sqlstr = "select distinct PointPosition from Point"
        da1 = New OleDbDataAdapter(sqlstr, conn1)
        res1 = New System.Data.DataTable()
        da1.Fill(res1)
        For i = 0 To res1.Rows.Count - 1
            Dim PointPosition = res1.Rows(i).Item("PointPosition").ToString
            sqlstr = "select * from PointPosition where mingcheng = ?"
            Dim da3 = New OleDbDataAdapter(sqlstr, conn3)
            da3.SelectCommand.Parameters.AddWithValue("?", PointPosition)
            Dim res3 = New System.Data.DataTable()
            da3.Fill(res3)
            If res3.Rows.Count = 0 Then
                sqlstr = "select * from PointPosition where bm = ?"
                da3 = New OleDbDataAdapter(sqlstr, conn3)
                da3.SelectCommand.Parameters.AddWithValue("?", PointPosition)
                res3 = New System.Data.DataTable()
                da3.Fill(res3)
                If res3.Rows.Count = 0 Then
                    sqlstr = "select * from Point where PointPosition = ?"
                    Dim da2 = New OleDbDataAdapter(sqlstr, conn1)
                    da2.SelectCommand.Parameters.AddWithValue("?", PointPosition)
                    Dim res2 = New System.Data.DataTable()
                    da2.Fill(res2)
                    For j = 0 To res2.Rows.Count - 1
                        Dim QDH = res2.Rows(j).Item("dh").ToString
                        ConStrErr = "位置错误:" & PointPosition
                        num1 = num1 + 1
                        sqlstr = "insert into err (Errtype,IID,QDH,STRERR) values(?,?,?,?)"
                        sqlcmd = New OleDbCommand(sqlstr, conn2)
                        sqlcmd.Parameters.AddWithValue("?", mtitle)
                        sqlcmd.Parameters.AddWithValue("?", Format(num1, "000"))
                        sqlcmd.Parameters.AddWithValue("?", QDH)
                        sqlcmd.Parameters.AddWithValue("?", ConStrErr)
                        sqlcmd.ExecuteNonQuery()
                    Next
                End If
            End If
        Next

        oMeter.MeterProgress()
        ' Point status check against the status dictionary, using mingcheng and then bm. The same
        ' dictionary is used for the line status check that follows.
        sqlstr = "select distinct status from Point"
        da1 = New OleDbDataAdapter(sqlstr, conn1)
        res1 = New System.Data.DataTable()
        da1.Fill(res1)
        For i = 0 To res1.Rows.Count - 1
            Dim status = res1.Rows(i).Item("status").ToString
            sqlstr = "select * from status where mingcheng = ?"
            Dim da3 = New OleDbDataAdapter(sqlstr, conn3)
            da3.SelectCommand.Parameters.AddWithValue("?", status)
            Dim res3 = New System.Data.DataTable()
            da3.Fill(res3)
            If res3.Rows.Count = 0 Then
                sqlstr = "select * from status where bm = ?"
                da3 = New OleDbDataAdapter(sqlstr, conn3)
                da3.SelectCommand.Parameters.AddWithValue("?", status)
                res3 = New System.Data.DataTable()
                da3.Fill(res3)
                If res3.Rows.Count = 0 Then
                    sqlstr = "select * from Point where status = ?"
                    Dim da2 = New OleDbDataAdapter(sqlstr, conn1)
                    da2.SelectCommand.Parameters.AddWithValue("?", status)
                    Dim res2 = New System.Data.DataTable()
                    da2.Fill(res2)
                    For j = 0 To res2.Rows.Count - 1
                        Dim QDH = res2.Rows(j).Item("dh").ToString
                        ConStrErr = "使用状态错误:" & status
                        num1 = num1 + 1
                        sqlstr = "insert into err (Errtype,IID,QDH,STRERR) values(?,?,?,?)"
                        sqlcmd = New OleDbCommand(sqlstr, conn2)
                        sqlcmd.Parameters.AddWithValue("?", mtitle)
                        sqlcmd.Parameters.AddWithValue("?", Format(num1, "000"))
                        sqlcmd.Parameters.AddWithValue("?", QDH)
                        sqlcmd.Parameters.AddWithValue("?", ConStrErr)
                        sqlcmd.ExecuteNonQuery()
                    Next
                End If
            End If
        Next

        oMeter.MeterProgress()

        ' Line status check. The message label is the same as for points, so a status value
        ' rejected in both tables shows up once per point and once per line under identical text.
        sqlstr = "select distinct status from Line"
        da1 = New OleDbDataAdapter(sqlstr, conn1)
        res1 = New System.Data.DataTable()
        da1.Fill(res1)
        For i = 0 To res1.Rows.Count - 1
            Dim status = res1.Rows(i).Item("status").ToString
            sqlstr = "select * from status where mingcheng = ?"
            Dim da3 = New OleDbDataAdapter(sqlstr, conn3)
            da3.SelectCommand.Parameters.AddWithValue("?", status)
            Dim res3 = New System.Data.DataTable()
            da3.Fill(res3)
            If res3.Rows.Count = 0 Then
                sqlstr = "select * from status where bm = ?"
                da3 = New OleDbDataAdapter(sqlstr, conn3)
                da3.SelectCommand.Parameters.AddWithValue("?", status)
                res3 = New System.Data.DataTable()
                da3.Fill(res3)
                If res3.Rows.Count = 0 Then
                    sqlstr = "select * from Line where status = ?"
                    Dim da2 = New OleDbDataAdapter(sqlstr, conn1)
                    da2.SelectCommand.Parameters.AddWithValue("?", status)
                    Dim res2 = New System.Data.DataTable()
                    da2.Fill(res2)
                    For j = 0 To res2.Rows.Count - 1
                        ' qdh and zdh are lower-case locals here, but they feed the same QDH and
                        ' ZDH columns as in the other line checks.
                        Dim qdh = res2.Rows(j).Item("qdh").ToString
                        Dim zdh = res2.Rows(j).Item("zdh").ToString
                        ConStrErr = "使用状态错误:" & status
                        num1 = num1 + 1
                        sqlstr = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                        sqlcmd = New OleDbCommand(sqlstr, conn2)
                        sqlcmd.Parameters.AddWithValue("?", mtitle)
                        sqlcmd.Parameters.AddWithValue("?", Format(num1, "000"))
                        sqlcmd.Parameters.AddWithValue("?", qdh)
                        sqlcmd.Parameters.AddWithValue("?", zdh)
                        sqlcmd.Parameters.AddWithValue("?", ConStrErr)
                        sqlcmd.ExecuteNonQuery()
                    Next
                End If
            End If
        Next

        oMeter.MeterProgress()
        ' Line survey-unit check against tcunit, a different dictionary from the jsunit list used
        ' for owner and operator. Values equal to 无 are skipped before any lookup.
        sqlstr = "select distinct SUnit from Line"
        da1 = New OleDbDataAdapter(sqlstr, conn1)
        res1 = New System.Data.DataTable()
        da1.Fill(res1)
        For i = 0 To res1.Rows.Count - 1
            Dim SUnit = res1.Rows(i).Item("SUnit").ToString
            If SUnit = "无" Then
                Continue For
            End If
            sqlstr = "select * from tcunit where mingcheng = ?"
            Dim da3 = New OleDbDataAdapter(sqlstr, conn3)
            da3.SelectCommand.Parameters.AddWithValue("?", SUnit)
            Dim res3 = New System.Data.DataTable()
            da3.Fill(res3)
            If res3.Rows.Count = 0 Then
                sqlstr = "select * from tcunit where bm = ?"
                da3 = New OleDbDataAdapter(sqlstr, conn3)
                da3.SelectCommand.Parameters.AddWithValue("?", SUnit)
                res3 = New System.Data.DataTable()
                da3.Fill(res3)
                If res3.Rows.Count = 0 Then
                    sqlstr = "select * from Line where SUnit = ?"
                    Dim da2 = New OleDbDataAdapter(sqlstr, conn1)
                    da2.SelectCommand.Parameters.AddWithValue("?", SUnit)
                    Dim res2 = New System.Data.DataTable()
                    da2.Fill(res2)
                    For j = 0 To res2.Rows.Count - 1
                        Dim QDH As String = res2.Rows(j).Item("qdh").ToString
                        Dim ZDH As String = res2.Rows(j).Item("zdh").ToString
                        ConStrErr = "勘察单位错误:" & SUnit
                        num1 = num1 + 1
                        sqlstr = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                        sqlcmd = New OleDbCommand(sqlstr, conn2)
                        sqlcmd.Parameters.AddWithValue("?", mtitle)
                        sqlcmd.Parameters.AddWithValue("?", Format(num1, "000"))
                        sqlcmd.Parameters.AddWithValue("?", QDH)
                        sqlcmd.Parameters.AddWithValue("?", ZDH)
                        sqlcmd.Parameters.AddWithValue("?", ConStrErr)
                        sqlcmd.ExecuteNonQuery()
                    Next
                End If
            End If
        Next

        oMeter.MeterProgress()
        ' Point survey-unit check. It uses the same tcunit lookups and the same 无 skip as the line
        ' version, and writes point findings keyed by dh.
        sqlstr = "select distinct SUnit from Point"
        da1 = New OleDbDataAdapter(sqlstr, conn1)
        res1 = New System.Data.DataTable()
        da1.Fill(res1)
        For i = 0 To res1.Rows.Count - 1
            Dim SUnit = res1.Rows(i).Item("SUnit").ToString
            If SUnit = "无" Then
                Continue For
            End If
            sqlstr = "select * from tcunit where mingcheng = ?"
            Dim da3 = New OleDbDataAdapter(sqlstr, conn3)
            da3.SelectCommand.Parameters.AddWithValue("?", SUnit)
            Dim res3 = New System.Data.DataTable()
            da3.Fill(res3)
            If res3.Rows.Count = 0 Then
                sqlstr = "select * from tcunit where bm = ?"
                da3 = New OleDbDataAdapter(sqlstr, conn3)
                da3.SelectCommand.Parameters.AddWithValue("?", SUnit)
                res3 = New System.Data.DataTable()
                da3.Fill(res3)
                If res3.Rows.Count = 0 Then
                    sqlstr = "select * from Point where SUnit = ?"
                    Dim da2 = New OleDbDataAdapter(sqlstr, conn1)
                    da2.SelectCommand.Parameters.AddWithValue("?", SUnit)
                    Dim res2 = New System.Data.DataTable()
                    da2.Fill(res2)
                    For j = 0 To res2.Rows.Count - 1
                        Dim QDH As String = res2.Rows(j).Item("dh").ToString
                        ConStrErr = "勘察单位错误:" & SUnit
                        num1 = num1 + 1
                        sqlstr = "insert into err (Errtype,IID,QDH,STRERR) values(?,?,?,?)"
                        sqlcmd = New OleDbCommand(sqlstr, conn2)
                        sqlcmd.Parameters.AddWithValue("?", mtitle)
                        sqlcmd.Parameters.AddWithValue("?", Format(num1, "000"))
                        sqlcmd.Parameters.AddWithValue("?", QDH)
                        sqlcmd.Parameters.AddWithValue("?", ConStrErr)
                        sqlcmd.ExecuteNonQuery()
                    Next
                End If
            End If
        Next

        oMeter.MeterProgress()
        ' Point data-source check against the DataSource dictionary, using mingcheng then bm. No
        ' values are skipped or filtered beforehand.
        sqlstr = "select distinct DataSource from Point"
        da1 = New OleDbDataAdapter(sqlstr, conn1)
        res1 = New System.Data.DataTable()
        da1.Fill(res1)
        For i = 0 To res1.Rows.Count - 1
            Dim DataSource = res1.Rows(i).Item("DataSource").ToString
            sqlstr = "select * from DataSource where mingcheng = ?"
            Dim da3 = New OleDbDataAdapter(sqlstr, conn3)
            da3.SelectCommand.Parameters.AddWithValue("?", DataSource)
            Dim res3 = New System.Data.DataTable()
            da3.Fill(res3)
            If res3.Rows.Count = 0 Then
                sqlstr = "select * from DataSource where bm = ?"
                da3 = New OleDbDataAdapter(sqlstr, conn3)
                da3.SelectCommand.Parameters.AddWithValue("?", DataSource)
                res3 = New System.Data.DataTable()
                da3.Fill(res3)
                If res3.Rows.Count = 0 Then
                    sqlstr = "select * from Point where DataSource = ?"
                    Dim da2 = New OleDbDataAdapter(sqlstr, conn1)
                    da2.SelectCommand.Parameters.AddWithValue("?", DataSource)
                    Dim res2 = New System.Data.DataTable()
                    da2.Fill(res2)
                    For j = 0 To res2.Rows.Count - 1
                        Dim QDH As String = res2.Rows(j).Item("dh").ToString
                        ConStrErr = "数据来源错误:" & DataSource
                        num1 = num1 + 1
                        sqlstr = "insert into err (Errtype,IID,QDH,STRERR) values(?,?,?,?)"
                        sqlcmd = New OleDbCommand(sqlstr, conn2)
                        sqlcmd.Parameters.AddWithValue("?", mtitle)
                        sqlcmd.Parameters.AddWithValue("?", Format(num1, "000"))
                        sqlcmd.Parameters.AddWithValue("?", QDH)
                        sqlcmd.Parameters.AddWithValue("?", ConStrErr)
                        sqlcmd.ExecuteNonQuery()
                    Next
                End If
            End If
        Next

        oMeter.MeterProgress()
        ' Line data-source check. It mirrors the point version and reports both end identifiers of
        ' each line.
        sqlstr = "select distinct DataSource from Line"
        da1 = New OleDbDataAdapter(sqlstr, conn1)
        res1 = New System.Data.DataTable()
        da1.Fill(res1)
        For i = 0 To res1.Rows.Count - 1
            Dim DataSource = res1.Rows(i).Item("DataSource").ToString
            sqlstr = "select * from DataSource where mingcheng = ?"
            Dim da3 = New OleDbDataAdapter(sqlstr, conn3)
            da3.SelectCommand.Parameters.AddWithValue("?", DataSource)
            Dim res3 = New System.Data.DataTable()
            da3.Fill(res3)
            If res3.Rows.Count = 0 Then
                sqlstr = "select * from DataSource where bm = ?"
                da3 = New OleDbDataAdapter(sqlstr, conn3)
                da3.SelectCommand.Parameters.AddWithValue("?", DataSource)
                res3 = New System.Data.DataTable()
                da3.Fill(res3)
                If res3.Rows.Count = 0 Then
                    sqlstr = "select * from Line where DataSource = ?"
                    Dim da2 = New OleDbDataAdapter(sqlstr, conn1)
                    da2.SelectCommand.Parameters.AddWithValue("?", DataSource)
                    Dim res2 = New System.Data.DataTable()
                    da2.Fill(res2)
                    For j = 0 To res2.Rows.Count - 1
                        Dim QDH As String = res2.Rows(j).Item("qdh").ToString
                        Dim ZDH As String = res2.Rows(j).Item("zdh").ToString
                        ConStrErr = "数据来源错误:" & DataSource
                        num1 = num1 + 1
                        sqlstr = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                        sqlcmd = New OleDbCommand(sqlstr, conn2)
                        sqlcmd.Parameters.AddWithValue("?", mtitle)
                        sqlcmd.Parameters.AddWithValue("?", Format(num1, "000"))
                        sqlcmd.Parameters.AddWithValue("?", QDH)
                        sqlcmd.Parameters.AddWithValue("?", ZDH)
                        sqlcmd.Parameters.AddWithValue("?", ConStrErr)
                        sqlcmd.ExecuteNonQuery()
                    Next
                End If
            End If
        Next

        oMeter.MeterProgress()
        ' Point specification check. Rows are grouped by the triple of ZType, Spec and Feature,
        ' but validity depends on Spec alone. Empty Spec values, and under SQL rules null ones,
        ' are not checked.
        sqlstr = "select distinct ZType,Spec,Feature from Point where Spec<>''"
        da1 = New OleDbDataAdapter(sqlstr, conn1)
        res1 = New System.Data.DataTable()
        da1.Fill(res1)
        For i = 0 To res1.Rows.Count - 1
            Dim Spec = res1.Rows(i).Item("Spec").ToString
            Dim Feature = res1.Rows(i).Item("Feature").ToString
            Dim ZType = res1.Rows(i).Item("ZType").ToString
            ' gxdpjgg is searched by PJGG only. An invalid Spec that occurs under two
            ' Feature/ZType combinations is therefore looked up twice, once per combination.
            sqlstr = "select * from gxdpjgg where PJGG = ?"
            Dim da3 = New OleDbDataAdapter(sqlstr, conn3)
            da3.SelectCommand.Parameters.AddWithValue("?", Spec)
            Dim res3 = New System.Data.DataTable()
            da3.Fill(res3)
            If res3.Rows.Count = 0 Then
                ' Restricting the re-query to the full triple means each point is reported exactly
                ' once. For example, a bad Spec S used by two points with (F1, Z1) and one point
                ' with (F2, Z1) gives two iterations that write two rows and one row, with no
                ' point repeated.
                sqlstr = "select * from Point where Spec = ? and Feature = ? and Ztype = ?"
                Dim da2 = New OleDbDataAdapter(sqlstr, conn1)
                da2.SelectCommand.Parameters.AddWithValue("?", Spec)
                da2.SelectCommand.Parameters.AddWithValue("?", Feature)
                da2.SelectCommand.Parameters.AddWithValue("?", ZType)
                Dim res2 = New System.Data.DataTable()
                da2.Fill(res2)
                For j = 0 To res2.Rows.Count - 1
                    Dim QDH As String = res2.Rows(j).Item("dh").ToString
                    ConStrErr = "配件规格错误:" & Spec
                    num1 = num1 + 1
                    sqlstr = "insert into err (Errtype,IID,QDH,STRERR) values(?,?,?,?)"
                    sqlcmd = New OleDbCommand(sqlstr, conn2)
                    sqlcmd.Parameters.AddWithValue("?", mtitle)
                    sqlcmd.Parameters.AddWithValue("?", Format(num1, "000"))
                    sqlcmd.Parameters.AddWithValue("?", QDH)
                    sqlcmd.Parameters.AddWithValue("?", ConStrErr)
                    sqlcmd.ExecuteNonQuery()
                Next
            End If
        Next

        oMeter.MeterProgress()
        ' Line pressure check. A non-empty Pressure must appear in gxyl for the same pipe type, so
        ' a pressure valid for one ZType is still reported on lines of another.
        sqlstr = "select distinct ZType,Pressure from Line where Pressure<>''"
        da1 = New OleDbDataAdapter(sqlstr, conn1)
        res1 = New System.Data.DataTable()
        da1.Fill(res1)
        For i = 0 To res1.Rows.Count - 1
            Dim Pressure = res1.Rows(i).Item("Pressure").ToString
            Dim ZType = res1.Rows(i).Item("ZType").ToString
            sqlstr = "select * from gxyl where YL = ? and GXZL = ?"
            Dim da3 = New OleDbDataAdapter(sqlstr, conn3)
            da3.SelectCommand.Parameters.AddWithValue("?", Pressure)
            da3.SelectCommand.Parameters.AddWithValue("?", ZType)
            Dim res3 = New System.Data.DataTable()
            da3.Fill(res3)
            If res3.Rows.Count = 0 Then
                ' The placeholders are Pressure then Ztype, and the parameters below follow that
                ' order.
                sqlstr = "select * from Line where Pressure = ?  and Ztype = ?"
                Dim da2 = New OleDbDataAdapter(sqlstr, conn1)
                da2.SelectCommand.Parameters.AddWithValue("?", Pressure)
                da2.SelectCommand.Parameters.AddWithValue("?", ZType)
                Dim res2 = New System.Data.DataTable()
                da2.Fill(res2)
                For j = 0 To res2.Rows.Count - 1
                    Dim QDH As String = res2.Rows(j).Item("qdh").ToString
                    Dim ZDH As String = res2.Rows(j).Item("zdh").ToString
                    ConStrErr = "压力填写错误:" & Pressure
                    num1 = num1 + 1
                    sqlstr = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                    sqlcmd = New OleDbCommand(sqlstr, conn2)
                    sqlcmd.Parameters.AddWithValue("?", mtitle)
                    sqlcmd.Parameters.AddWithValue("?", Format(num1, "000"))
                    sqlcmd.Parameters.AddWithValue("?", QDH)
                    sqlcmd.Parameters.AddWithValue("?", ZDH)
                    sqlcmd.Parameters.AddWithValue("?", ConStrErr)
                    sqlcmd.ExecuteNonQuery()
                Next
            End If
        Next


        oMeter.MeterProgress()

        ' Generic check driven by the dictionary on conn3. Each distinct zd in qtmjz is used as a
        ' column name of Line, and the qtmjz rows for that zd supply the allowed mingcheng and bm
        ' values.
        sqlstr = "select distinct zd from qtmjz"
        da1 = New OleDbDataAdapter(sqlstr, conn3)
        res1 = New System.Data.DataTable()
        da1.Fill(res1)
        For i = 0 To res1.Rows.Count - 1
            ' The Try covers one zd at a time. If anything fails, such as a zd that is not a Line
            ' column, that zd is abandoned and the loop moves on to the next one. Any findings
            ' already inserted for it, and the num1 increments, are kept.
            Try
                Dim zd = res1.Rows(i).Item("zd").ToString
                sqlstr = "select *  from qtmjz where zd = ?"
                Dim da2 = New OleDbDataAdapter(sqlstr, conn3)
                da2.SelectCommand.Parameters.AddWithValue("?", zd)
                Dim res2 = New System.Data.DataTable()
                da2.Fill(res2)
                ' strsql collects one pair of not-equal conditions per allowed entry, and values
                ' collects the matching parameter values in the same order.
                Dim strsql As New StringBuilder
                Dim values As New List(Of String)
                For j As Integer = 0 To res2.Rows.Count - 1
                    Dim mc = res2.Rows(j).Item("mingcheng").ToString
                    Dim bm = res2.Rows(j).Item("bm").ToString
                    ' zd is concatenated into the SQL because OleDb parameters can carry only
                    ' values, not column names. The allowed values themselves still travel as
                    ' parameters.
                    strsql.Append(zd & "<>? and " & zd & "<>? and ")
                    values.Add(mc)
                    values.Add(bm)
                Next
                ' This removes the trailing " and ", which is five characters. For example, two
                ' qtmjz rows build "X<>? and X<>? and X<>? and X<>? and ", which becomes "X<>? and
                ' X<>? and X<>? and X<>?". If no rows were read, the length would go negative and
                ' the exception would be swallowed below.
                strsql.Length = strsql.Length - 5
                sqlstr = "select distinct " & zd & " from Line where " & strsql.ToString
                da2 = New OleDbDataAdapter(sqlstr, conn1)
                ' Parameters are added in the order mingcheng1, bm1, mingcheng2, bm2 and so on,
                ' which is exactly the left-to-right order of the placeholders built above.
                For Each value As String In values
                    da2.SelectCommand.Parameters.AddWithValue("?", value)
                Next
                res2 = New System.Data.DataTable()
                ' The result holds every distinct value of the column that equals none of the
                ' allowed entries. A null fails every <> comparison, so blank values are never
                ' returned or reported by this check.
                da2.Fill(res2)
                For j As Integer = 0 To res2.Rows.Count - 1
                    ' The column is read back by the same name that was selected, so zd must match
                    ' the Line column name as the provider returns it.
                    Dim zj = res2.Rows(j).Item(zd).ToString
                    ' The label is the raw zd text itself. For example, zd ABC with the value 9
                    ' gives ABC填写错误:9.
                    Dim xx = zd & "填写错误:" & zj
                    ' Every line holding the rejected value is re-read so that each one gets its
                    ' own finding with both end identifiers.
                    sqlstr = "select * from Line where " & zd & " = ?"
                    Dim da3 = New OleDbDataAdapter(sqlstr, conn1)
                    da3.SelectCommand.Parameters.AddWithValue("?", zj)
                    Dim res3 = New System.Data.DataTable()
                    da3.Fill(res3)
                    For k As Integer = 0 To res3.Rows.Count - 1
                        Dim qdh As String = res3.Rows(k).Item("qdh").ToString
                        Dim zdh As String = res3.Rows(k).Item("zdh").ToString
                        ' num1 keeps counting from the earlier checks, so these IIDs follow on
                        ' directly after the pressure findings.
                        num1 = num1 + 1
                        sqlstr = "insert into err (Errtype,IID,QDH,ZDH,STRERR) values(?,?,?,?,?)"
                        sqlcmd = New OleDbCommand(sqlstr, conn2)
                        sqlcmd.Parameters.AddWithValue("?", mtitle)
                        sqlcmd.Parameters.AddWithValue("?", Format(num1, "000"))
                        sqlcmd.Parameters.AddWithValue("?", qdh)
                        sqlcmd.Parameters.AddWithValue("?", zdh)
                        sqlcmd.Parameters.AddWithValue("?", xx)
                        sqlcmd.ExecuteNonQuery()
                    Next
                Next
            Catch ex As System.Exception
            End Try
        Next
        ' This last step marks the end of the generic check before the meter is stopped.
        oMeter.MeterProgress()
        oMeter.Stop()
        ' DoEvents processes pending Windows messages, such as the repaint after the meter closes,
        ' before control returns to the caller.
        System.Windows.Forms.Application.DoEvents()

    End Sub
End Class
