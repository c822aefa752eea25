' Fills an .xls results template with pipe point and line records read from an Access survey
' database, then writes the workbook back over the template file. The caller passes an Object
' array holding the template path, the survey database path and the header, footer and cover
' texts. Two OleDb connections stay open throughout: the survey database for Point and Line, and a
' standard database under Module1.syspath for the owner-name lookup. Each of 34 type sheets is
' filled, padded to whole 25-row pages, and its end row is stored in dic. The cover,
' responsibility and table-of-contents sheets are then filled, the page ranges coming from dic.
Imports Autodesk.AutoCAD.Runtime
Imports System.Data.OleDb
Imports System.IO
Imports NPOI.SS.UserModel
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.Util

Partial Public Class PipelineCommands
  Implements IExtensionApplication


    ''' <summary>
    ''' Builds the whole workbook in memory and saves it only at the end. Nothing returns to the
    ''' caller: a connection that cannot be opened ends the call silently, and an error while
    ''' filling is shown in a message box.
    ''' </summary>
    Public Sub ExportTotalResultTable(ByVal arg As Object)
        ' arg must be an Object array with at least 11 elements. Any other value throws here or on
        ' the next lines, before the template or any connection is opened, and no Try catches it.
        Dim ws As Object() = TryCast(arg, Object())
        Dim sourceMDB As String = ws(0).ToString
        Dim qsdm As String = ws(1).ToString
        Dim tkname As String = ws(2).ToString
        Dim dcDate As String = ws(3).ToString
        Dim s_meter As String = ""
        Dim isurvead As String = ws(4).ToString
        Dim ishead As String = ws(5).ToString
        Dim isend As String = ws(6).ToString
        Dim xmfzr As String = ws(7).ToString
        Dim dwmc As String = ws(8).ToString
        Dim sub_meter As String = ""
        Dim dth As String = ws(9).ToString
        Dim szbm As String = ws(10).ToString
        ' The template is read into memory and its stream closed at once. The same path is
        ' recreated with File.Create when the workbook is saved, so no handle to it may stay open.
        Dim fs As FileStream = File.OpenRead(sourceMDB)
        Dim Workbook As NPOI.SS.UserModel.IWorkbook
        Try
            Workbook = New NPOI.HSSF.UserModel.HSSFWorkbook(fs)
        Finally
            fs.Close()
        End Try
        ' Two shared styles: st has the two-decimal number format and is used for numeric cells;
        ' stnm has none and is the default for every cell created. Both use one 9-point font.
        Dim newFont As IFont
        newFont = Workbook.CreateFont
        newFont.FontHeightInPoints = 9
        newFont.FontName = "宋体"
        Dim st As ICellStyle
        st = Workbook.CreateCellStyle
        st.SetFont(newFont)
        st.VerticalAlignment = NPOI.SS.UserModel.VerticalAlignment.Center
        st.Alignment = NPOI.SS.UserModel.HorizontalAlignment.Center
        st.DataFormat = HSSFDataFormat.GetBuiltinFormat("0.00")
        st.BorderBottom = NPOI.SS.UserModel.BorderStyle.Thin
        st.BorderLeft = NPOI.SS.UserModel.BorderStyle.Thin
        st.BorderRight = NPOI.SS.UserModel.BorderStyle.Thin
        st.BorderTop = NPOI.SS.UserModel.BorderStyle.Thin
        st.ShrinkToFit = True
        Dim stnm As ICellStyle
        stnm = Workbook.CreateCellStyle
        stnm.SetFont(newFont)
        stnm.VerticalAlignment = NPOI.SS.UserModel.VerticalAlignment.Center
        stnm.Alignment = NPOI.SS.UserModel.HorizontalAlignment.Center
        stnm.BorderBottom = NPOI.SS.UserModel.BorderStyle.Thin
        stnm.BorderLeft = NPOI.SS.UserModel.BorderStyle.Thin
        stnm.BorderRight = NPOI.SS.UserModel.BorderStyle.Thin
        stnm.BorderTop = NPOI.SS.UserModel.BorderStyle.Thin
        stnm.ShrinkToFit = True

        ' The ACE 12.0 provider is tried first and Jet 4.0 only if opening fails. If both fail,
        ' the sub exits with no message, and the template on disk is left unchanged.
        Dim cnStr200 As String = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & qsdm
        Dim cn200 As New OleDbConnection
        cn200.ConnectionString = cnStr200
        Try
            cn200.Open()
        Catch
            cnStr200 = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & qsdm
            cn200.ConnectionString = cnStr200
            Try
                cn200.Open()
            Catch
                Exit Sub
            End Try
        End Try

        ' The second database is a fixed file under Module1.syspath. If it cannot be opened, the
        ' survey connection already open is closed before exiting.
        Dim fpath As String = Module1.syspath & "\gxsystem\" & "GXSJBZK_SZ" & ".mdb"
        Dim cnStr As String = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & fpath
        Dim cn As New OleDbConnection
        cn.ConnectionString = cnStr
        Try
            cn.Open()
        Catch
            cnStr = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & fpath
            cn.ConnectionString = cnStr
            Try
                cn.Open()
            Catch
                cn200.Close()
                Exit Sub
            End Try
        End Try
        Dim sql As String
        sql = "select * from Point"
        ' dt200 holds every Point row. Only its count is used, as the progress limit.
        Dim dt200 As New DataTable
        Dim sdd200 As New OleDbDataAdapter(sql, cn200)
        sdd200.Fill(dt200)

        '开始生成成果表
        Dim pm As New ProgressMeter
        pm.Start("生成总成果表")
        pm.SetLimit(dt200.Rows.Count)
        ' Set only by the outer Catch, and read in Finally to decide whether the workbook is
        ' written back.
        Dim exportFailed As Boolean = False
        Try
            Dim scsheet As NPOI.SS.UserModel.ISheet

            Dim itemrow As Integer

            Dim column As String
            Dim sdd As System.Data.OleDb.OleDbDataAdapter
            Dim dt As System.Data.DataTable


            ' Keyed by sheet name. The value is the row index after the sheet's last written or
            ' padded row. Because Add throws on a repeated key, two values of j giving the same
            ' code would fail the whole export.
            Dim dic As New Dictionary(Of String, Integer)  '定义一个字典,保存每种图层最后一行行号
            Dim j As Integer
            '开始循环成果表分类
            For j = 1 To 34
                ' The code GetPipeTypeCode returns for j serves as both the Type filter in the
                ' Point query and the template sheet name.
                Dim LayEn As String = GetPipeTypeCode(j)
                ' OleDb binds ? parameters by position, so the name given to AddWithValue has no
                ' effect. Ordering by Exp_No, PXDH, DH and ID fixes the order of point rows in the
                ' sheet.
                sql = "select * from Point where Type = ? order by Exp_No,PXDH,DH,ID"
                Dim dt20 As New DataTable
                Dim sdd20 As New OleDbDataAdapter(sql, cn200)
                sdd20.SelectCommand.Parameters.AddWithValue("?", LayEn)

                sdd20.Fill(dt20)
                ' A type with no points has its sheet removed and is skipped. It gets no dic entry
                ' and so no table-of-contents line.
                scsheet = Workbook.GetSheet(LayEn)
                If dt20.Rows.Count = 0 Then
                    Workbook.RemoveSheetAt(Workbook.GetSheetIndex(scsheet))
                    Continue For
                End If
                ' Template rows 0 to 2, columns 0 to 18, repeat on every printed page. Those three
                ' header rows are also why data starts at row 3.
                scsheet.RepeatingRows = New NPOI.SS.Util.CellRangeAddress(0, 2, 0, 18)
                '判断是哪个市县
                Dim sq As String = ""
                ' The owner shown in the header comes from the first point of this type, in PXDH,
                ' DH order, whose Belong is not blank, null or the excluded value.
                sql = "select * from Point where Type = ? and (Belong<>'' and Belong is not null and Belong<>'无') order by PXDH,DH"
                Dim sdd23 As OleDbDataAdapter
                Dim dt23 As DataTable
                sdd23 = New OleDbDataAdapter(sql, cn200)
                sdd23.SelectCommand.Parameters.AddWithValue("?", LayEn)
                dt23 = New DataTable
                sdd23.Fill(dt23)
                ' When no point qualifies, sq stays as initialised and is still used in the jsunit
                ' lookup below.
                If dt23.Rows.Count > 0 Then
                    sq = dt23.Rows(0)("Belong").ToString
                End If
                sdd23.Dispose()
                dt23.Dispose()

                ' The Belong code is looked up by bm in the standard database. If a row matches,
                ' its mingcheng replaces the code; otherwise the raw Belong value is shown.
                sql = "select * from jsunit where bm = ?"
                Dim sdd21 As OleDbDataAdapter
                Dim dt21 As DataTable
                sdd21 = New OleDbDataAdapter(sql, cn)
                sdd21.SelectCommand.Parameters.AddWithValue("?", sq)
                dt21 = New DataTable
                sdd21.Fill(dt21)
                If dt21.Rows.Count > 0 Then
                    sq = dt21.Rows(0)("mingcheng").ToString
                End If

                ' Reset for every sheet, so each sheet's rows start below its own three header
                ' rows.
                itemrow = 3
                ' Each point yields one row per line starting at it, then one row per line ending
                ' at it. A point with no lines adds no rows but still advances the meter.
                For i = 0 To dt20.Rows.Count - 1
                    Dim dh As String = dt20.Rows(i)("dh").ToString
                    ' adh is shown in column 0. The unstripped dh is still used to find the
                    ' point's lines.
                    Dim adh As String = dh
                    ' Strip a two-character suffix that starts with an underscore, so "A12_1"
                    ' becomes "A12". A dh shorter than two characters is kept as it is.
                    If dh.Length >= 2 AndAlso dh.Substring(dh.Length - 2, 1) = "_" Then
                        adh = dh.Substring(0, dh.Length - 2)
                    End If
                    ' Exp_No of at least 8 characters is shortened to its first 2 plus its last 6
                    ' characters: "AB12345678" gives "AB345678". A shorter Exp_No is replaced by
                    ' dh.
                    Dim qydm As String = dt20.Rows(i)("Exp_No").ToString
                    Dim qydm_str As String = ""
                    If qydm.Length < 8 Then
                        qydm_str = dh
                    Else
                        qydm_str = qydm.Substring(0, 2) + qydm.Substring(qydm.Length - 6)

                    End If


                    ' Counts the rows written for this point in both line loops. It is not reset
                    ' between them, so the point number and code appear only on the point's first
                    ' row.
                    Dim xhc As Integer = 0
                    ' Lines whose start point is this point, limited to Flowdir '+'. Column 2
                    ' shows each line's other end.
                    sql = "select * from Line where qdh = ? and Flowdir='+' order by E_Point,zdh,ID"
                    Dim sdd220 As OleDbDataAdapter
                    Dim dt220 As DataTable
                    sdd220 = New OleDbDataAdapter(sql, cn200)
                    sdd220.SelectCommand.Parameters.AddWithValue("?", dh)
                    dt220 = New DataTable
                    sdd220.Fill(dt220)
                    ' 斜杠
                    For t = 0 To dt220.Rows.Count - 1
                        ' All 19 cells, 0 to 18, are created in order with stnm, so Cells(n) below
                        ' always refers to column n and untouched cells still get borders.
                        Dim row As IRow = scsheet.CreateRow(itemrow)
                        row.HeightInPoints = 14.5
                        For tStyle = 0 To 18
                            row.CreateCell(tStyle).CellStyle = stnm
                        Next
                        If xhc = 0 Then
                            row.Cells(0).SetCellValue(adh)
                            row.Cells(1).SetCellValue(qydm_str)
                        End If

                        ' Feature, Subsid, X, Y and High come from the point, so they repeat on
                        ' each of its rows.
                        Dim code As String = dt20.Rows(i)("Feature").ToString
                        row.Cells(6).SetCellValue(code)
                        Dim zjz As String = dt20.Rows(i)("Subsid").ToString
                        row.Cells(7).SetCellValue(zjz)

                        ' A null or non-numeric X makes the implicit conversion throw; the empty
                        ' Catch leaves the cell blank. A value of 0 is also left blank.
                        Try            'X
                            Dim Jd As Double = dt20.Rows(i)("X")
                            If Jd <> 0 Then
                                With row.Cells(8)
                                    .SetCellValue(Jd)
                                    .CellStyle = st
                                End With
                            End If
                        Catch

                        End Try

                        Try              'Y
                            Dim Wd As Double = dt20.Rows(i)("Y")
                            If Wd <> 0 Then
                                With row.Cells(9)
                                    .SetCellValue(Wd)
                                    .CellStyle = st
                                End With
                            End If

                        Catch

                        End Try

                        ' TopH is kept outside the Try because the elevation below reuses it. It
                        ' stays 0 when High cannot be converted.
                        Dim TopH As Double = 0
                        Try              'TH
                            TopH = dt20.Rows(i)("High")
                            If TopH <> 0 Then
                                With row.Cells(10)
                                    .SetCellValue(TopH)
                                    .CellStyle = st
                                End With
                            End If

                        Catch

                        End Try


                        ' E_Point of at least 8 characters is shortened like Exp_No. A shorter one
                        ' is replaced by the line's zdh.
                        Dim Zdh As String = dt220.Rows(t)("E_Point").ToString
                        Dim zd_str As String = ""
                        If Zdh.Length < 8 Then
                            zd_str = dt220.Rows(t)("zdh").ToString
                        Else
                            zd_str = Zdh.Substring(0, 2) + Zdh.Substring(Zdh.Length - 6)
                        End If
                        row.Cells(2).SetCellValue(zd_str)

                        Dim dmds As String = dt220.Rows(t)("EmBed").ToString
                        row.Cells(3).SetCellValue(dmds)

                        Dim xz As String = dt220.Rows(t)("Material").ToString
                        row.Cells(4).SetCellValue(xz)

                        Dim cc As String = dt220.Rows(t)("PSize").ToString
                        row.Cells(5).SetCellValue(cc)

                        ' Unlike X, Y and High, a depth of 0 is still written to column 13. Only a
                        ' failed conversion leaves that cell blank.
                        Dim bottom As Double = 0
                        Try
                            bottom = dt220.Rows(t)("S_Deep")
                            With row.Cells(13)
                                .SetCellValue(bottom)
                                .CellStyle = st
                            End With
                        Catch
                        End Try


                        ' Elevation at this point's end of the line: rounded ground elevation
                        ' minus rounded depth. For example, High 12.35 and depth 1.20 give 11.15.
                        ' A null or non-numeric High or depth leaves the elevation blank.
                        Dim rls As Double = Round(TopH, 2) - Round(bottom, 2)
                        ' IsNumeric is checked on the raw fields: when the conversion above
                        ' failed, 0 would otherwise give a wrong elevation. An rls of 0 is never
                        ' written.
                        If Not IsNumeric(dt20.Rows(i)("High")) Or Not IsNumeric(dt220.Rows(t)("S_Deep")) Then rls = 0

                        ' The elevation goes to column 11 or column 12, depending on the group j
                        ' falls in. For j of 33 or 34 no case matches and both cells stay blank.
                        Select Case j
                            Case 1, 2, 3

                                Try                    '管道
                                    If rls <> 0 Then
                                        With row.Cells(11)
                                            .SetCellValue(rls)
                                            .CellStyle = st
                                        End With
                                    End If
                                Catch
                                End Try

                                Exit Select
                            Case 4, 5, 6, 7

                                Try       '一般管线
                                    If rls <> 0 Then
                                        With row.Cells(12)
                                            .SetCellValue(rls)
                                            .CellStyle = st
                                        End With
                                    End If
                                Catch
                                End Try


                                Exit Select
                            Case 8, 9, 10, 11, 12, 13

                                ' For these groups, the six listed EmBed values put the elevation
                                ' in column 12. Any other value, including blank, puts it in
                                ' column 11.
                                If dmds = "方沟" Or _
                                  dmds = "管沟" Or _
                                  dmds = "矩形管沟" Or _
                                  dmds = "圆形管沟" Or _
                                  dmds = "拱形管沟" Or _
                                    dmds = "小管沟" Then
                                    Try
                                        If rls <> 0 Then
                                            With row.Cells(12)
                                                .SetCellValue(rls)
                                                .CellStyle = st
                                            End With
                                        End If
                                    Catch
                                    End Try


                                Else
                                    Try
                                        If rls <> 0 Then
                                            With row.Cells(11)
                                                .SetCellValue(rls)
                                                .CellStyle = st
                                            End With
                                        End If


                                    Catch
                                    End Try

                                End If

                                Exit Select
                            Case 14, 15, 16
                                Try   '一般管线
                                    If rls <> 0 Then
                                        With row.Cells(11)
                                            .SetCellValue(rls)
                                            .CellStyle = st
                                        End With
                                    End If
                                Catch
                                End Try
                                Exit Select
                            Case 17, 18, 19, 20, 21, 22, 23, 24, 25    '一般埋深
                                If dmds = "方沟" Or _
                                   dmds = "管沟" Or _
                                   dmds = "矩形管沟" Or _
                                   dmds = "圆形管沟" Or _
                                   dmds = "拱形管沟" Or _
                                     dmds = "小管沟" Then
                                    Try
                                        If rls <> 0 Then
                                            With row.Cells(12)
                                                .SetCellValue(rls)
                                                .CellStyle = st
                                            End With
                                        End If
                                    Catch
                                    End Try


                                Else
                                    Try
                                        If rls <> 0 Then
                                            With row.Cells(11)
                                                .SetCellValue(rls)
                                                .CellStyle = st
                                            End With
                                        End If
                                    Catch
                                    End Try

                                End If
                            Case 26, 27, 28, 29, 30, 31, 32
                                Try        '接头深
                                    If rls <> 0 Then
                                        With row.Cells(11)
                                            .SetCellValue(rls)
                                            .CellStyle = st
                                        End With
                                    End If
                                Catch
                                End Try


                        End Select


                        ' Cable count goes to column 14 only for j 8 to 13 and 17 to 25. A null or
                        ' non-numeric CabNum, or 0, leaves it blank.
                        If j = 8 Or j = 9 Or j = 10 Or j = 11 Or j = 12 Or j = 13 Or j = 17 Or j = 18 Or j = 19 Or j = 20 Or j = 21 Or j = 22 Or j = 23 Or j = 24 Or j = 25 Then              '孔孔
                            Try  '孔孔
                                Dim kk As Integer = Convert.ToInt32(dt220.Rows(t)("CabNum"))
                                If kk <> 0 Then
                                    row.Cells(14).SetCellValue(kk)
                                End If

                            Catch
                            End Try
                        End If


                        If j = 8 Or j = 9 Or j = 10 Or j = 11 Or j = 12 Or j = 13 Or j = 17 Or j = 18 Or j = 19 Or j = 20 Or j = 21 Or j = 22 Or j = 23 Or j = 24 Or j = 25 Then
                            Try    'ydms/ydkgs
                                Dim ydms As String = dt220.Rows(t)("TotalHole").ToString
                                Dim ydkgs As String = dt220.Rows(t)("UsedHole").ToString
                                ' TotalHole must parse as an integer other than 0. For example, 6
                                ' total and 2 used show as "6/2". UsedHole is copied as text
                                ' without checking.
                                Dim totalHoles As Integer = Convert.ToInt32(ydms)
                                If totalHoles <> 0 Then
                                    row.Cells(15).SetCellValue(ydms & "/" & ydkgs)
                                End If


                            Catch
                            End Try
                        End If

                        ' For j 8 to 13, column 16 gets Voltage minus its last two characters.
                        ' Only values longer than 3 characters are used, so a 5-character value
                        ' keeps its first 3. A result of "0" is skipped. Every other j writes HXL
                        ' as it is.
                        If j = 8 Or j = 9 Or j = 10 Or j = 11 Or j = 12 Or j = 13 Then
                            Dim zyds As String = dt220.Rows(t)("Voltage").ToString
                            If zyds.Length > 3 Then
                                Dim zyds_New As String = zyds.Substring(0, zyds.Length - 2)
                                If zyds_New <> "0" Then
                                    row.Cells(16).SetCellValue(zyds_New)
                                End If
                            End If
                        Else
                            Dim lhxl As String = dt220.Rows(t)("HXL").ToString
                            row.Cells(16).SetCellValue(lhxl)
                        End If

                        Try 'tlp_rq
                            ' Convert.ToDateTime throws on a null or unparsable Mdate, leaving
                            ' column 17 blank. The date text follows the current culture's short
                            ' date format.
                            Dim dateted As DateTime = Convert.ToDateTime(dt220.Rows(t)("Mdate"))
                            Dim tlp_rq1 As String = dateted.ToShortDateString
                            row.Cells(17).SetCellValue(tlp_rq1)

                        Catch
                        End Try


                        ' Note is always written, even when empty.
                        Dim bz As String = dt220.Rows(t)("Note").ToString
                        row.Cells(18).SetCellValue(bz)
                        If bz.Length > 5 Then
                            row.Cells(18).CellStyle.ShrinkToFit = True
                        End If

                        ' Incremented once per line row, so it always points at the next free
                        ' sheet row.
                        itemrow = itemrow + 1
                        xhc = xhc + 1
                    Next
                    '反斜杠
                    sql = "select * from Line where zdh = ? and Flowdir='+' order by S_Point,qdh,ID"
                    Dim sdd221 As OleDbDataAdapter
                    Dim dt221 As DataTable
                    sdd221 = New OleDbDataAdapter(sql, cn200)
                    sdd221.SelectCommand.Parameters.AddWithValue("?", dh)
                    dt221 = New DataTable
                    sdd221.Fill(dt221)
                    For y = 0 To dt221.Rows.Count - 1
                        Dim row As IRow = scsheet.CreateRow(itemrow)
                        row.HeightInPoints = 14.5
                        For tStyle = 0 To 18
                            row.CreateCell(tStyle).CellStyle = stnm
                        Next

                        ' This is true only if the point had no outgoing lines, because xhc
                        ' carries over from the loop above.
                        If xhc = 0 Then
                            row.Cells(0).SetCellValue(adh)
                            row.Cells(1).SetCellValue(qydm_str)
                        End If

                        Dim code As String = dt20.Rows(i)("Feature").ToString
                        row.Cells(6).SetCellValue(code)
                        Dim zjz As String = dt20.Rows(i)("Subsid").ToString
                        row.Cells(7).SetCellValue(zjz)


                        Try            'X
                            Dim Jd As Double = dt20.Rows(i)("X")
                            If Jd <> 0 Then
                                With row.Cells(8)
                                    .SetCellValue(Jd)
                                    .CellStyle = st
                                End With
                            End If
                        Catch

                        End Try

                        Try              'Y
                            Dim Wd As Double = dt20.Rows(i)("Y")
                            If Wd <> 0 Then
                                With row.Cells(9)
                                    .SetCellValue(Wd)
                                    .CellStyle = st
                                End With
                            End If
                        Catch

                        End Try

                        Dim TopH As Double = 0
                        Try              'TH
                            TopH = dt20.Rows(i)("High")
                            If TopH <> 0 Then
                                With row.Cells(10)
                                    .SetCellValue(TopH)
                                    .CellStyle = st
                                End With
                            End If

                        Catch

                        End Try

                        ' S_Point of at least 8 characters is shortened to its first 2 plus last 6
                        ' characters. A shorter one is replaced by qdh.
                        Dim qsDH As String = dt221.Rows(y)("S_Point").ToString
                        Dim qs_str As String = ""
                        If qsDH.Length < 8 Then
                            qs_str = dt221.Rows(y)("qdh").ToString
                        Else
                            qs_str = qsDH.Substring(0, 2) + qsDH.Substring(qsDH.Length - 6)

                        End If
                        row.Cells(2).SetCellValue(qs_str)
                        Dim dmds As String = dt221.Rows(y)("EmBed").ToString
                        row.Cells(3).SetCellValue(dmds)
                        Dim xz As String = dt221.Rows(y)("Material").ToString
                        row.Cells(4).SetCellValue(xz)
                        Dim cc As String = dt221.Rows(y)("PSize").ToString
                        row.Cells(5).SetCellValue(cc)
                        Dim buttom As Double = 0


                        ' For an incoming line the depth is E_Deep, the end of the line that lies
                        ' at this point, not S_Deep.
                        Try
                            buttom = dt221.Rows(y)("E_Deep")
                            With row.Cells(13)
                                .SetCellValue(buttom)
                                .CellStyle = st
                            End With
                        Catch
                        End Try

                        ' The same elevation rule as for outgoing lines: rounded High minus
                        ' rounded E_Deep, left blank when either is non-numeric or the difference
                        ' is 0.
                        Dim rls As Double = Round(TopH, 2) - Round(buttom, 2)
                        If Not IsNumeric(dt20.Rows(i)("High")) Or Not IsNumeric(dt221.Rows(y)("E_Deep")) Then rls = 0

                        ' The column choice repeats the outgoing-line rules. A change to one
                        ' Select must be made in both loops to keep the columns consistent.
                        Select Case j
                            Case 1, 2, 3
                                Try      '管道
                                    If rls <> 0 Then
                                        With row.Cells(11)
                                            .SetCellValue(rls)
                                            .CellStyle = st
                                        End With
                                    End If
                                Catch
                                End Try

                                Exit Select
                            Case 4, 5, 6, 7

                                Try       '一般管线
                                    If rls <> 0 Then
                                        With row.Cells(12)
                                            .SetCellValue(rls)
                                            .CellStyle = st
                                        End With
                                    End If
                                Catch
                                End Try

                                Exit Select
                            Case 8, 9, 10, 11, 12, 13
                                If dmds = "方沟" Or _
                                 dmds = "管沟" Or _
                                 dmds = "矩形管沟" Or _
                                 dmds = "圆形管沟" Or _
                                 dmds = "拱形管沟" Or _
                                    dmds = "小管沟" Then
                                    Try     '一般管线
                                        If rls <> 0 Then
                                            With row.Cells(12)
                                                .SetCellValue(rls)
                                                .CellStyle = st
                                            End With
                                        End If

                                    Catch
                                    End Try

                                Else
                                    Try
                                        If rls <> 0 Then
                                            With row.Cells(11)
                                                .SetCellValue(rls)
                                                .CellStyle = st
                                            End With
                                        End If
                                    Catch
                                    End Try


                                End If

                                Exit Select
                            Case 14, 15, 16
                                Try      '管道
                                    If rls <> 0 Then
                                        With row.Cells(11)
                                            .SetCellValue(rls)
                                            .CellStyle = st
                                        End With
                                    End If
                                Catch
                                End Try


                                Exit Select
                            Case 17, 18, 19, 20, 21, 22, 23, 24, 25

                                If dmds = "方沟" Or _
                                    dmds = "管沟" Or _
                                    dmds = "矩形管沟" Or _
                                    dmds = "圆形管沟" Or _
                                    dmds = "拱形管沟" Or _
                                    dmds = "小管沟" Then
                                    Try     '一般管线
                                        If rls <> 0 Then
                                            With row.Cells(12)
                                                .SetCellValue(rls)
                                                .CellStyle = st
                                            End With
                                        End If
                                    Catch
                                    End Try


                                Else
                                    Try      '一般管线
                                        If rls <> 0 Then
                                            With row.Cells(11)
                                                .SetCellValue(rls)
                                                .CellStyle = st
                                            End With
                                        End If
                                    Catch
                                    End Try


                                End If

                            Case 26, 27, 28, 29, 30, 31, 32
                                Try '接头深
                                    If rls <> 0 Then
                                        With row.Cells(11)
                                            .SetCellValue(rls)
                                            .CellStyle = st
                                        End With
                                    End If

                                Catch
                                End Try

                        End Select

                        ' Same cable-count rule as for outgoing lines, read from the incoming
                        ' line's CabNum.
                        If j = 8 Or j = 9 Or j = 10 Or j = 11 Or j = 12 Or j = 13 Or j = 17 Or j = 18 Or j = 19 Or j = 20 Or j = 21 Or j = 22 Or j = 23 Or j = 24 Or j = 25 Then              '孔孔
                            Try
                                Dim kk As Integer = Convert.ToInt32(dt221.Rows(y)("CabNum"))
                                If kk <> 0 Then
                                    row.Cells(14).SetCellValue(kk)
                                End If

                            Catch
                            End Try

                        End If

                        ' Same "total/used" rule as above, from the incoming line's TotalHole and
                        ' UsedHole.
                        If j = 8 Or j = 9 Or j = 10 Or j = 11 Or j = 12 Or j = 13 Or j = 17 Or j = 18 Or j = 19 Or j = 20 Or j = 21 Or j = 22 Or j = 23 Or j = 24 Or j = 25 Then
                            Try
                                Dim ydms As String = dt221.Rows(y)("TotalHole").ToString
                                Dim ydkgs As String = dt221.Rows(y)("UsedHole").ToString
                                Dim totalHoles As Integer = Convert.ToInt32(ydms)
                                If totalHoles <> 0 Then
                                    row.Cells(15).SetCellValue(ydms & "/" & ydkgs)
                                End If


                            Catch
                            End Try
                        End If


                        ' Same Voltage trimming and HXL fallback as for outgoing lines.
                        If j = 8 Or j = 9 Or j = 10 Or j = 11 Or j = 12 Or j = 13 Then
                            Dim zyds As String = dt221.Rows(y)("Voltage").ToString
                            If zyds.Length > 3 Then
                                Dim zyds_New As String = zyds.Substring(0, zyds.Length - 2)
                                If zyds_New <> "0" Then
                                    row.Cells(16).SetCellValue(zyds_New)
                                End If


                            End If
                        Else
                            Dim lhxl As String = dt221.Rows(y)("HXL").ToString
                            row.Cells(16).SetCellValue(lhxl)
                        End If

                        ' A null or unparsable Mdate leaves column 17 blank here too.
                        Try
                            Dim dateted As DateTime = Convert.ToDateTime(dt221.Rows(y)("Mdate"))
                            Dim tlp_rq1 As String = dateted.ToShortDateString
                            row.Cells(17).SetCellValue(tlp_rq1)

                        Catch
                        End Try

                        Dim bz As String = dt221.Rows(y)("Note").ToString
                        row.Cells(18).SetCellValue(bz)
                        If bz.Length > 5 Then
                            row.Cells(18).CellStyle.ShrinkToFit = True
                        End If
                        itemrow = itemrow + 1
                        xhc = xhc + 1
                    Next
                    ' The meter advances once per point of this type. Its limit counts all Point
                    ' rows.
                    pm.MeterProgress()
                Next  '1图层结束
                ' Blank bordered rows are added to finish the last 25-row page. With 30 data rows,
                ' itemrow is 33, (33 - 3) Mod 25 is 5, so 20 rows are added and itemrow ends at
                ' 53. An exact multiple of 25 adds none.
                Dim mod_itemrow As Integer = (itemrow - 3) Mod 25
                If mod_itemrow > 0 Then
                    Dim add_itemrow As Integer = 25 - mod_itemrow
                    For padIndex = 0 To add_itemrow - 1
                        Dim row As IRow = scsheet.CreateRow(itemrow)
                        row.HeightInPoints = 14.5
                        For tStyle = 0 To 18
                            row.CreateCell(tStyle).CellStyle = stnm
                        Next
                        itemrow = itemrow + 1
                    Next
                End If

                '目录用前
                dic.Add(LayEn, itemrow)


                ' The template's row 0 must already hold cells up to index 16. GetRow returns
                ' Nothing for a missing row, and the resulting exception is caught below and fails
                ' the whole export.
                scsheet.GetRow(0).Cells(0).SetCellValue("测区：" & tkname)
                scsheet.GetRow(0).Cells(8).SetCellValue(s_meter)
                scsheet.GetRow(0).Cells(10).SetCellValue("权属单位：" & sq)
                scsheet.GetRow(0).Cells(16).SetCellValue("调查日期：" & dcDate)
                ' The four names are joined with fixed runs of spaces into one left-footer string,
                ' printed on every page of the sheet.
                Dim fcontent As String = " 制表：" & isurvead & _
             "               校对：" & ishead & "               检查：" & isend & _
             "               项目负责人：" & xmfzr
                Dim footer1 As NPOI.SS.UserModel.IHeaderFooter = scsheet.Footer
                footer1.Left = fcontent

            Next  '原始表结束

            Dim min_pm As String = ""
            Dim max_pm As String = ""
            ' MapCode bounds are taken over all points, including types whose sheets were removed.
            sql = "select max(MapCode) as a, min(MapCode) as b from Point"
            sdd = New OleDbDataAdapter(sql, cn200)
            dt = New DataTable
            sdd.Fill(dt)
            If dt.Rows.Count > 0 Then
                max_pm = dt.Rows(0)("a").ToString
                min_pm = dt.Rows(0)("b").ToString
            End If
            ' The same map-number range text goes on the cover sheet and on the table-of-contents
            ' sheet.
            column = "图幅号：" & min_pm & "-" & max_pm
            ' The cover, responsibility and contents sheets are found by name and written at fixed
            ' rows in column 0. Their cells must exist in the template.
            Dim scsheet_fm = Workbook.GetSheet("封面")
            scsheet_fm.GetRow(0).Cells(0).SetCellValue(dwmc)
            scsheet_fm.GetRow(4).Cells(0).SetCellValue(column)
            scsheet_fm.GetRow(6).Cells(0).SetCellValue(dth)
            scsheet_fm.GetRow(8).Cells(0).SetCellValue(szbm)

            Dim sheetzr = Workbook.GetSheet("责任表")
            sheetzr.GetRow(0).Cells(0).SetCellValue(dwmc)
            sheetzr.GetRow(9).Cells(0).SetCellValue("工程负责人：" & xmfzr)
            sheetzr.GetRow(11).Cells(0).SetCellValue("校　　  对：" & ishead)
            sheetzr.GetRow(13).Cells(0).SetCellValue("检　　  查：" & isend)
            sheetzr.GetRow(16).Cells(0).SetCellValue(dth)
            sheetzr.GetRow(18).Cells(0).SetCellValue(szbm)


            Dim sheet_ml = Workbook.GetSheet("目录")
            sheet_ml.GetRow(3).Cells(2).SetCellValue(column)

            ' pre_row holds the last page of the previous sheet, so numbering runs on across
            ' sheets in dic's enumeration order.
            Dim pre_row As Integer = 0
            For xx = 0 To dic.Count - 1
                Dim page_begin_total As Integer
                Dim page_end_total As Integer
                Dim row_total As Integer
                Dim CommonValue As String
                Dim str_ml As String
                ' Page ranges run on from one sheet to the next. A sheet of 75 padded rows after
                ' one ending on page 3 gives pages 4-6. A sheet with no rows written still takes
                ' one page.
                row_total = dic.ElementAt(xx).Value - 3
                page_begin_total = pre_row + 1
                page_end_total = page_begin_total + Math.Max(row_total \ 25 - 1, 0)
                str_ml = dic.ElementAt(xx).Key
                ' Dots are added so names of different lengths line up. A 2-character name gets 7
                ' dots, 3 gets 5, 4 gets 3, and any other length gets none.
                CommonValue = GetCNName(str_ml)

                If CommonValue.Length = 2 Then
                    str_ml = str_ml & "（" & CommonValue & "）......."
                ElseIf CommonValue.Length = 3 Then
                    str_ml = str_ml & "（" & CommonValue & "）....."
                ElseIf CommonValue.Length = 4 Then
                    str_ml = str_ml & "（" & CommonValue & "）..."
                Else
                    str_ml = str_ml & "（" & CommonValue & "）"
                End If


                ' Contents lines start at row 5, one row per sheet kept. The template must provide
                ' enough rows for every kept sheet.
                sheet_ml.GetRow(xx + 5).Cells(1).SetCellValue(str_ml)
                sheet_ml.GetRow(xx + 5).Cells(2).SetCellValue(".........................................................................")
                sheet_ml.GetRow(xx + 5).Cells(3).SetCellValue("第" & page_begin_total.ToString & "-" & page_end_total.ToString & "页")
                ' With 50 padded rows after a sheet ending on page 3, this entry reads pages 4-5
                ' and the next starts at page 6.
                pre_row = page_end_total
            Next

            ' Sets which sheet opens first by index. Because empty sheets were removed, these
            ' indexes may not exist, and any exception here is ignored so saving still happens.
            Try
                Workbook.SetActiveSheet(3)
                If Workbook.GetSheetAt(4).IsActive = True Then
                    Workbook.GetSheetAt(4).SetActive(False)
                End If
            Catch
            End Try


        Catch ex As System.Exception
            ' Any error from filling is shown, and the flag stops the template being overwritten
            ' with a partly filled workbook.
            exportFailed = True
            MsgBox(ex.Message)
        Finally
            ' The template is rewritten only when filling succeeded, and the finish message shows
            ' only if writing succeeds too. The connections are closed and the meter stopped
            ' either way.
            Try
                If Not exportFailed Then
                    ' The workbook is first written to memory. If NPOI throws, File.Create has not
                    ' run yet, so the template on disk is left intact; the empty Catch then hides
                    ' the error without a message.
                    Dim outBytes As Byte()
                    Using msOut As New MemoryStream
                        Workbook.Write(msOut)
                        outBytes = msOut.ToArray()
                    End Using
                    ' File.Create truncates the template path, and the bytes replace it whole.
                    Using fsOut As FileStream = File.Create(sourceMDB)
                        fsOut.Write(outBytes, 0, outBytes.Length)
                    End Using
                    MsgBox("导出总成果表完毕")
                End If
            Catch
            Finally
                ' Runs whether filling or saving failed, so both connections are closed and the
                ' progress meter is stopped in every case that gets past opening them.
                cn200.Close()
                cn.Close()
                pm.Stop()
            End Try
        End Try

    End Sub


End Class
