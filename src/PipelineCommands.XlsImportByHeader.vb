' Reads a binary .xls survey workbook with NPOI and loads its rows into the point and line tables
' of an Access database over OleDb. ImportPipelineData opens the database, loads the workbook, and
' sizes a progress meter from the row counts of eight fixed sheets. For each sheet it maps header
' text to a column index and turns each data row into string fields that are reset for every row.
' It inserts a point for the first row of each run of rows sharing a point number, and a line for
' each row that names a connection point. Table-wide updates then assign group codes, copy
' addresses and project data, and turn the placeholder values written during the import into null
' or 0.
Imports System.IO
Imports NPOI
Imports NPOI.SS.UserModel
Imports NPOI.XSSF.UserModel
Imports System.Data.OleDb
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Runtime.InteropServices

Partial Public Class PipelineCommands
    Implements IExtensionApplication
    ''' <summary>
    ''' Sheets are found by fixed names and every field by its header text, so column order in a
    ''' sheet does not matter, but header spelling must match exactly. Each row is written by its
    ''' own command with no transaction, so rows inserted before a later failure stay in the
    ''' database.
    ''' </summary>
    Private Sub ImportPipelineData(ByVal filename As String)
        Dim conn As New OleDbConnection
        ' The ACE 12.0 provider is tried first because it opens both .mdb and .accdb files.
        conn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath '创建数据库连接 
        Try
            conn.Open()
        Catch
            ' Fallback for machines without ACE: Jet 4.0 opens only .mdb files. If this also
            ' fails, the method shows a message and returns before the workbook is read, so
            ' nothing is imported.
            conn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
            Try
                conn.Open()
            Catch
                MsgBox("连接数据库失败")
                Return
            End Try
        End Try
        ' These record a failure, also one caught for a row or a sheet, which is reported once at
        ' the end.
        Dim mistake As Boolean
        ' Each failure overwrites errmsg, so when several rows fail the closing message shows only
        ' the most recent text.
        Dim errmsg As String
        mistake = False
        errmsg = ""
        Dim fs As FileStream
        ' Progress limit, the sum of each sheet's LastRowNum. The header is row 0, so a sheet adds
        ' the number of row positions after it; for example, a header plus 10 rows adds 10.
        Dim pmsum As Integer = 0
        Dim Pm As ProgressMeter
        fs = File.OpenRead(filename) '工作表
        ' HSSFWorkbook reads only the binary .xls format; an .xlsx file makes this constructor
        ' throw.
        Dim wk As IWorkbook = New NPOI.HSSF.UserModel.HSSFWorkbook(fs)
        ' The constructor reads the whole file into memory, so the stream can be closed before any
        ' sheet is accessed.
        fs.Close()
        Try
            ' This first pass only counts rows. For a missing sheet GetSheet returns null and
            ' LastRowNum throws; the inner Catch swallows that, so the sheet adds nothing to the
            ' total.
            For i = 1 To 8
                Try
                    Dim Sheetname As String = ""
                    If i = 1 Then
                        Sheetname = "给水"
                    ElseIf i = 2 Then
                        Sheetname = "排水"
                    ElseIf i = 3 Then
                        Sheetname = "燃气"
                    ElseIf i = 4 Then
                        Sheetname = "电力"
                    ElseIf i = 5 Then
                        Sheetname = "电信"
                    ElseIf i = 6 Then
                        Sheetname = "工业"
                    ElseIf i = 7 Then
                        Sheetname = "综合管沟"
                    ElseIf i = 8 Then
                        Sheetname = "不明管线"
                    End If
                    Dim st As ISheet = wk.GetSheet(Sheetname)
                    pmsum += st.LastRowNum
                Catch
                End Try
            Next
        Catch
            MsgBox("读取Excel表格点数量失败")
            Return
        End Try
        Pm = New ProgressMeter()
        Pm.SetLimit(pmsum)

        ' If starting the meter fails, the error is ignored and the import still runs.
        Try
            Pm.Start("导入管线数据表")
        Catch ex As Exception
        End Try

        Try
            ' These row fields are declared outside both loops but cleared at the start of every
            ' row, so they carry nothing from one row to the next.
            Dim dh As String = ""
            Dim ajdh As String = ""

            Dim ccksd As String = "" '特征
            Dim cxx As String = "" '附属物
            Dim cscl As String = ""
            Dim csfzw As String = ""
            Dim cgsk As String = ""


            Dim bwz As String = ""
            Dim jjc As String = ""
            Dim ysbh As String = "" ' 压力等级


            Dim flowdirec As String = ""
            Dim flowdelt As String = ""
            Dim gd As String = ""
            Dim hxl As String = "" '行X列
            Dim djs As String = "" '灯头数
            Dim dgg As String = "" '灯杆高
            Dim sfkk As String = "" '井深

            Dim shbc As String = ""
            Dim zz As String = "" '附属物接口方式
            Dim djg As String = ""
            Dim djs4 As String = ""  '探查日期
            Dim cblh As String = "" '埋设日期
            Dim ysfs As String = "" '使用状态
            Dim msfs As String = "" '埋设方式
            Dim szl As String = "" '井盖形状
            Dim jgcc As String = "" '井盖尺寸
            Dim gxwz As String = "" '管线位置

            Dim fwdw As String = ""
            Dim zjkys As String = "" '总孔已用
            Dim dls As String = "" '电缆数

            Dim d4 As String = ""
            Dim s4 As String = ""

            Dim jd As String = ""
            Dim tcff As String = "" '探查方法
            Dim bz As String = ""

            ' chdh is never cleared. It holds the last point number written as a point and carries
            ' over across rows and sheets, so a blank point number on a sheet's first data row
            ' takes the last point of the previous sheet.
            Dim chdh As String = "" ' 上一个管线点号
            Dim chjg As String = ""
            Dim gxbh As String = ""

            ' No cell is ever read into endDeep. It is cleared each row and then defaulted, so
            ' E_Deep always receives -99.
            Dim endDeep As String = ""
            ' type picks the sheet and decides which optional columns are read and which insert
            ' layouts apply: 1 给水, 2 排水, 3 燃气, 4 电力, 5 电信, 6 工业, 7 综合管沟, 8 不明管线.
            For type = 1 To 8
                Try
                    Dim Sheetname As String = ""
                    Dim col As Dictionary(Of String, Integer)
                    Dim st As ISheet
                    Dim row As IRow
                    Dim Zdh As String = "" '连接点号


                    If type = 1 Then
                        Sheetname = "给水"
                    ElseIf type = 2 Then
                        Sheetname = "排水"
                    ElseIf type = 3 Then
                        Sheetname = "燃气"
                    ElseIf type = 4 Then
                        Sheetname = "电力"
                    ElseIf type = 5 Then
                        Sheetname = "电信"
                    ElseIf type = 6 Then
                        Sheetname = "工业"
                    ElseIf type = 7 Then
                        Sheetname = "综合管沟"
                    ElseIf type = 8 Then
                        Sheetname = "不明管线"
                    End If
                    ' For a missing sheet GetSheet gives null, so the GetRowEnumerator call on the
                    ' next line throws NullReferenceException.
                    st = wk.GetSheet(Sheetname)
                    st.GetRowEnumerator.Reset()
                    '列标题的字典
                    col = New Dictionary(Of String, Integer)
                    ' Builds the header map from row 0, from cell text to zero-based column index.
                    ' For example, 管线点号 in the third column maps to 2, and every later lookup goes
                    ' through col().
                    For i = 0 To st.GetRow(0).Cells.Count - 1
                        col.Add(st.GetRow(0).GetCell(i, NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue, i)
                    Next
                    st.GetRowEnumerator.MoveNext()

                    ' Rows are fetched by index starting at 1, so the header is never treated as
                    ' data. LastRowNum is the index of the last row, so positions that hold no row
                    ' object are visited too.
                    For i = 1 To st.LastRowNum
                        Dim sqlstring As String
                        Dim sqlvalues() As String = Nothing
                        Try
                            ' Clearing every field first means a column a sheet type does not read
                            ' is written as an empty string, not as the previous row's value. An
                            ' example is 附属物接口方式 for types 4 and 5.
                            dh = "" : ajdh = "" : ccksd = "" : cxx = "" : cscl = "" : csfzw = "" : cgsk = "" : zz = "" : sfkk = ""
                            szl = "" : shbc = "" : jgcc = "" : bwz = "" : jjc = "" : cblh = "" : djs4 = "" : ysfs = "" : gxwz = "" : fwdw = ""

                            Zdh = "" : flowdelt = "" : msfs = "" : gd = "" : jd = "" : bz = "" : ysbh = "" : djg = "" : hxl = "" : zjkys = ""
                            djs = "" : dgg = "" : chjg = "" : dls = "" : d4 = "" : s4 = "" : endDeep = "" : tcff = "" : flowdirec = "" : gxbh = ""

                            ' GetRow returns null for a position with no row object, so the first
                            ' GetCell call below throws.
                            row = st.GetRow(i)

                            ' Every column named here must exist in the sheet header, or col()
                            ' throws. That skips every row of the sheet, and is reported. Columns
                            ' read with StringCellValue only must hold text; a numeric cell there
                            ' throws and the whole row is skipped, and is reported.
                            dh = row.GetCell(col("管线点号"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim '管线点号
                            '根据管线种类加GS排序
                            If type = 1 And row.GetCell(col("管线种类"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue = "YS" Then
                                ' On the 给水 sheet only, a 管线种类 equal to YS before trimming is
                                ' stored with the prefix, giving GSYS. Every other value is
                                ' trimmed and stored as it is.
                                ajdh = "GS" & row.GetCell(col("管线种类"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim() '管线种类
                            Else
                                ajdh = row.GetCell(col("管线种类"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim() '管线种类
                            End If

                            ccksd = row.GetCell(col("特征"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim() '特征
                            cxx = row.GetCell(col("附属物"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim() '附属物
                            cscl = row.GetCell(col("材质"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim() '材质
                            ' 附属物规格 may be text or a number. A numeric cell becomes its default
                            ' Double text (600 gives "600"). Any other cell type, including a
                            ' blank cell, leaves the field empty.
                            If row.GetCell(col("附属物规格"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.STRING Then '附属物规格
                                csfzw = row.GetCell(col("附属物规格"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim()
                            ElseIf row.GetCell(col("附属物规格"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.NUMERIC Then
                                Dim v As Double = row.GetCell(col("附属物规格"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).NumericCellValue
                                csfzw = v.ToString
                            End If
                            cgsk = row.GetCell(col("附属物类型"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim() '附属物类型
                            '电力和电信没有这个附属物接口方式
                            If type <> 4 And type <> 5 Then
                                ' Read only for types other than 4 and 5, so those two sheets need
                                ' no 附属物接口方式 header.
                                zz = row.GetCell(col("附属物接口方式"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim() '附属物接口方式
                            End If
                            ' 井深 becomes text rounded to two decimals: numeric 1.236 gives "1.24"
                            ' and text "1.5" gives "1.5". Text that is not a number, or a blank
                            ' cell, gives an empty string, which becomes -99 just below.
                            If row.GetCell(col("井深"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.NUMERIC Then
                                Dim j As Double = Math.Round(row.GetCell(col("井深"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).NumericCellValue, 2)
                                sfkk = j.ToString
                            ElseIf row.GetCell(col("井深"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.STRING Then
                                sfkk = row.GetCell(col("井深"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue '井深
                                If IsNumeric(sfkk) Then
                                    Dim j As Double = Math.Round(Convert.ToDouble(sfkk), 2)
                                    sfkk = j.ToString
                                Else
                                    sfkk = ""
                                End If
                            End If
                            ' -99 marks an unknown well depth so the numeric WellDeep column
                            ' always receives a number. The update after the import turns -99 back
                            ' into null.
                            If sfkk = "" Then
                                sfkk = "-99"
                            End If
                            szl = row.GetCell(col("井盖形状"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim() '井盖形状
                            shbc = row.GetCell(col("井盖材质"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim() '井盖材质
                            If row.GetCell(col("井盖尺寸"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.STRING Then '井盖尺寸
                                jgcc = row.GetCell(col("井盖尺寸"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim()
                            ElseIf row.GetCell(col("井盖尺寸"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.NUMERIC Then
                                Dim v As Double = row.GetCell(col("井盖尺寸"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).NumericCellValue
                                jgcc = v.ToString
                            End If
                            bwz = row.GetCell(col("所属道路"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim() '所属道路
                            jjc = row.GetCell(col("权属单位"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim() '权属单位
                            Dim Col14_Date As Date
                            Try
                                ' DateCellValue works for cells Excel stores as date numbers. For
                                ' a text cell it throws, and the inner Try parses the text with
                                ' Convert.ToDateTime using the current culture. ToShortDateString
                                ' also formats with the current culture.
                                Col14_Date = row.GetCell(col("埋设日期"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).DateCellValue
                                cblh = Col14_Date.ToShortDateString()
                            Catch
                                Try
                                    ' Second attempt, for dates stored as text. If it fails too,
                                    ' cblh stays empty and receives the placeholder below.
                                    Col14_Date = Convert.ToDateTime(row.GetCell(col("埋设日期"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue)
                                    cblh = Col14_Date.ToShortDateString()
                                Catch

                                End Try
                            End Try
                            ' 2000-1-1 marks "no burial date" and is set to null at the end by
                            ' comparing MDate with CDate('2000-1-1'), which does not depend on the
                            ' system's date format. A real date equal to it is cleared as well.
                            If cblh = "" Then
                                cblh = "2000-1-1"
                            End If
                            Dim Col15_Date As Date
                            Try
                                Col15_Date = row.GetCell(col("探查日期"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).DateCellValue
                                djs4 = Col15_Date.ToShortDateString()
                            Catch
                                Try
                                    Col15_Date = Convert.ToDateTime(row.GetCell(col("探查日期"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue)
                                    djs4 = Col15_Date.ToShortDateString()
                                Catch

                                End Try
                            End Try
                            ' 2015-1-1 is the placeholder for a missing survey date. It is cleared
                            ' to null after the import the same way as the burial date, so a real
                            ' survey on that day is cleared too.
                            If djs4 = "" Then
                                djs4 = "2015-1-1"
                            End If
                            ' 使用状态 accepts text or a number; a number is written in its default
                            ' text form, so 1 gives "1".
                            If row.GetCell(col("使用状态"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.STRING Then  '使用状态
                                ysfs = row.GetCell(col("使用状态"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim()
                            ElseIf row.GetCell(col("使用状态"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.NUMERIC Then
                                Dim v As Double = row.GetCell(col("使用状态"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).NumericCellValue
                                ysfs = v.ToString
                            End If

                            If row.GetCell(col("管线位置"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.STRING Then
                                gxwz = row.GetCell(col("管线位置"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim()
                            ElseIf row.GetCell(col("管线位置"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.NUMERIC Then
                                Dim v As Double = row.GetCell(col("管线位置"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).NumericCellValue
                                gxwz = v.ToString
                            End If
                            '备注
                            fwdw = row.GetCell(col("备注"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue '备注
                            ' Only 排水 reads 水深 and 泥深, which go to WaterDeep and MudDeep. Text
                            ' that is not a number becomes -99 directly instead of passing through
                            ' an empty string, with the same result as for 井深.
                            If type = 2 Then '排水多水深、泥深
                                If row.GetCell(col("水深"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.NUMERIC Then
                                    Dim j As Double = Math.Round(row.GetCell(col("水深"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).NumericCellValue, 2)
                                    jd = j.ToString
                                ElseIf row.GetCell(col("水深"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.STRING Then
                                    jd = row.GetCell(col("水深"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue
                                    If IsNumeric(jd) Then
                                        ' Implicit String to Double conversion of text that
                                        ' IsNumeric has just accepted; for example, "0.456" rounds
                                        ' to 0.46.
                                        Dim kjd As Double = jd
                                        Dim j As Double = Math.Round(kjd, 2)
                                        jd = j.ToString
                                    Else
                                        jd = "-99"
                                    End If
                                End If
                                If jd = "" Then
                                    jd = "-99"
                                End If
                                If row.GetCell(col("泥深"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.NUMERIC Then
                                    Dim j As Double = Math.Round(row.GetCell(col("泥深"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).NumericCellValue, 2)
                                    bz = j.ToString
                                ElseIf row.GetCell(col("泥深"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.STRING Then
                                    bz = row.GetCell(col("泥深"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue
                                    If IsNumeric(bz) Then
                                        Dim kbz As Double = bz
                                        Dim j As Double = Math.Round(kbz, 2)
                                        bz = j.ToString
                                    Else
                                        bz = "-99"
                                    End If
                                End If
                                If bz = "" Then
                                    bz = "-99"
                                End If

                            End If
                            '电力和电信多灯头数、灯杆高
                            If type = 4 Or type = 5 Then
                                ' 灯头数 and 灯杆高 are read only for types 4 and 5 and are not rounded.
                                ' A number keeps its full Double text (7.5 stays "7.5"), and text
                                ' is kept untrimmed.
                                If row.GetCell(col("灯头数"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.NUMERIC Then
                                    Dim j As Double = row.GetCell(col("灯头数"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).NumericCellValue
                                    djs = j.ToString
                                ElseIf row.GetCell(col("灯头数"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.STRING Then
                                    djs = row.GetCell(col("灯头数"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue
                                End If
                                If djs = "" Then
                                    djs = "-99"
                                End If

                                If row.GetCell(col("灯杆高"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.NUMERIC Then
                                    Dim j As Double = row.GetCell(col("灯杆高"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).NumericCellValue
                                    dgg = j.ToString
                                ElseIf row.GetCell(col("灯杆高"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.STRING Then
                                    dgg = row.GetCell(col("灯杆高"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue
                                End If
                                If dgg = "" Then
                                    dgg = "-99"
                                End If
                            End If

                            ' 连接点号 decides whether this row also produces a line, and it is
                            ' written as the line's end point.
                            Zdh = row.GetCell(col("连接点号"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim() '连接点号
                            If row.GetCell(col("管径"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.STRING Then '管径
                                flowdelt = row.GetCell(col("管径"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim()
                            ElseIf row.GetCell(col("管径"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.NUMERIC Then
                                Dim v As Double = row.GetCell(col("管径"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).NumericCellValue
                                flowdelt = v.ToString
                            End If

                            ' PSize starts from 管径. For sheets other than 1 and 3, a non-blank 宽X高
                            ' replaces it; for example, 管径 600 and 宽X高 400X300 give PSize 400X300.
                            If type <> 1 And type <> 3 Then '非燃气和水
                                If Not row.GetCell(col("宽X高"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim() = "" Then
                                    flowdelt = row.GetCell(col("宽X高"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim()

                                End If
                            End If

                            msfs = row.GetCell(col("埋设方式"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim() '埋设方式
                            ' 埋深 becomes S_Deep under the same rules as 水深: rounded to two
                            ' decimals, and -99 for text that is not a number or for a blank cell.
                            If row.GetCell(col("埋深"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.NUMERIC Then
                                Dim j As Double = Math.Round(row.GetCell(col("埋深"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).NumericCellValue, 2)
                                gd = j.ToString
                            ElseIf row.GetCell(col("埋深"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.STRING Then
                                gd = row.GetCell(col("埋深"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue
                                If IsNumeric(gd) Then
                                    Dim kgd As Double = gd
                                    Dim j As Double = Math.Round(kgd, 2)
                                    gd = j.ToString
                                Else
                                    gd = "-99"
                                End If
                            End If
                            If gd = "" Then
                                gd = "-99"
                            End If
                            ' 压力 is read for types 3, 6, 7 and 8 and is used only by the line
                            ' insert for those types, in its Pressure column.
                            If type = 3 Or type = 6 Or type = 7 Or type = 8 Then  '燃气多压力
                                ysbh = row.GetCell(col("压力"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim() '压力

                            End If

                            ' Types 4 and 5 read 电压, 行X列, 电缆数 and 总孔已用孔数, which fill Voltage, HXL,
                            ' CabNum, TotalHole and UsedHole in the line insert.
                            If type = 4 Or type = 5 Then ' 电力和电信多电压、电缆数、孔数
                                djg = row.GetCell(col("电压"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim() '电压
                                hxl = row.GetCell(col("行X列"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim() '行X列
                                If row.GetCell(col("电缆数"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.NUMERIC Then
                                    Dim v As Double = row.GetCell(col("电缆数"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).NumericCellValue
                                    dls = v.ToString
                                ElseIf row.GetCell(col("电缆数"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.STRING Then
                                    dls = row.GetCell(col("电缆数"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim()
                                End If
                                If dls = "" Then
                                    dls = "-99"
                                End If

                                ' 总孔已用孔数 is expected as total/used, so "24/12" gives TotalHole 24
                                ' and UsedHole 12. With no slash, d4 gets the whole text, the
                                ' second index throws, and the Catch leaves s4 empty, so UsedHole
                                ' becomes -99 and later 0. A numeric cell is ignored, so both
                                ' become -99.
                                If row.GetCell(col("总孔已用孔数"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.STRING Then
                                    If Not row.GetCell(col("总孔已用孔数"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim() = "" Then
                                        Try
                                            zjkys = row.GetCell(col("总孔已用孔数"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim() '总孔已用
                                            Dim zjkyses = zjkys.Split("/".ToCharArray)
                                            d4 = zjkyses(0)
                                            s4 = zjkyses(1)

                                        Catch

                                        End Try

                                    End If
                                End If
                                If d4 = "" Then
                                    d4 = "-99"
                                End If
                                If s4 = "" Then
                                    s4 = "-99"
                                End If

                            End If


                            ' A blank point number marks a continuation row. Its line starts at
                            ' chdh, the last point written, and FlowDir gets "-" instead of "+".
                            ' No point is inserted for such a row, because the point insert below
                            ' needs a non-blank number.
                            If row.GetCell(col("管线点号"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim() = "" Then
                                dh = chdh
                                chjg = "-"
                            Else
                                chjg = "+"
                            End If

                            ' 探查方法 goes to DataSource for both points and lines; a number is
                            ' written in its default Double text.
                            If row.GetCell(col("探查方法"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.STRING Then '探查方法
                                tcff = row.GetCell(col("探查方法"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim()
                            ElseIf row.GetCell(col("探查方法"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).CellType = NPOI.SS.UserModel.CellType.NUMERIC Then
                                Dim v As Double = row.GetCell(col("探查方法"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).NumericCellValue
                                tcff = v.ToString
                            End If
                            ' Builds the sort key Pxdh (flowdirec) from the point number. CaoH is
                            ' the part before the first dash, and CHAO is the dash and everything
                            ' after it: "JS12-3" gives "JS12" and "-3". Without a dash, CaoH is
                            ' the whole number and CHAO is empty.
                            Dim CaoH As String
                            Dim CHAO As String
                            CaoH = dh
                            Try
                                If dh.IndexOf("-") <> -1 Then
                                    CaoH = Mid(dh, 1, CaoH.IndexOf("-"))
                                End If
                                CHAO = Right(dh, dh.Length - CaoH.Length)
                            Catch
                                CHAO = ""
                            End Try
                            Dim LetterArr() As Char
                            LetterArr = CaoH.ToCharArray
                            Dim n As Integer
                            ' Scans CaoH from the end and stops at the first character between @
                            ' and {, which covers ASCII letters and the six symbols between Z and
                            ' a. n ends as the number of characters after that letter: for "JS12"
                            ' the scan passes 2 and 1 and stops at S with n = 2. With no such
                            ' character, n equals the length of CaoH.
                            For n = 0 To CaoH.Length - 1
                                Dim m As Char
                                m = LetterArr(CaoH.Length - n - 1)
                                If m > "@"c And m < "{"c Then Exit For
                            Next
                            Dim Ddh As String
                            Dim xu As String
                            Try
                                ' Ddh is the prefix up to and including that letter, so "JS12"
                                ' gives "JS". A prefix that starts with a letter gets a leading 0,
                                ' giving "0JS".
                                Ddh = Mid(CaoH, 1, CaoH.Length - n)
                                If Left(Ddh, 1) > "@"c Then
                                    Ddh = "0" & Ddh
                                End If
                                ' Moves the first character to the end, so the added 0 ends up
                                ' after the letters: "0JS" becomes "JS0". A prefix starting with a
                                ' character below @, such as "1A", is only rotated, to "A1".
                                Ddh = Right(Ddh, Ddh.Length - 1) + Left(Ddh, 1)
                                ' xu is the part after the letter, left-padded with zeros so that
                                ' Ddh plus xu is 7 characters long: "12" after "JS0" becomes
                                ' "0012".
                                xu = Mid(CaoH, CaoH.Length - n + 1, n)
                                xu = Right("000000" + xu, 7 - Ddh.Length)
                                ' For "JS12-3" the result is "JS00012-3". If any step throws,
                                ' flowdirec keeps the empty value it got at the start of the row.
                                ' An example is a number with no letter, where Right gets a
                                ' negative length.
                                flowdirec = Ddh + xu + CHAO
                            Catch
                            End Try
                            ' Gxbh joins the start and end point numbers with no separator, so
                            ' "JS12" and "JS13" give "JS12JS13". For a continuation row, dh
                            ' already holds chdh here.
                            gxbh = dh & Zdh

                            If row.GetCell(col("管线点号"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim() <> "" Then

                                ' Consecutive rows with the same point number (one row per
                                ' outgoing segment) yield a single point, built from the first of
                                ' those rows. The same number on non-adjacent rows is inserted
                                ' again. The first data row, and a row after a missing (blank)
                                ' row, has no previous row to compare against, so it is always
                                ' inserted.
                                If i <> 1 AndAlso st.GetRow(i - 1) IsNot Nothing Then
                                    '与上个管线点号判断
                                    If row.GetCell(col("管线点号"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim() <> st.GetRow(i - 1).GetCell(col("管线点号"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim() Then

                                        sqlstring = ""
                                        ' The point layouts differ only in one type-specific pair
                                        ' of columns: 排水 adds WaterDeep and MudDeep, and types 4
                                        ' and 5 add LampNum and PoleHigh.
                                        If type = 1 Or type = 3 Or type = 6 Or type = 7 Or type = 8 Then

                                            ' OleDb binds ? placeholders by position, not by name,
                                            ' so sqlvalues must follow the column list exactly: 21
                                            ' columns and 21 values here, and 23 in each of the
                                            ' two variants below.
                                            sqlstring = "insert into point (DH,Type,Feature,Subsid,FeaMaterial,Spec,Model,Interface,WellDeep,WellShape,WellMaterial,WellSize,Address,Belong,[status],PointPosition,[Note],Mdate,Sdate,DataSource,Pxdh) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                                            sqlvalues = {dh, ajdh, ccksd, cxx, cscl, csfzw, cgsk, zz, sfkk, szl, shbc, jgcc, bwz, jjc, ysfs, gxwz, fwdw, cblh, djs4, tcff, flowdirec}
                                        ElseIf type = 2 Then
                                            sqlstring = "insert into point (DH,Type,Feature,Subsid,FeaMaterial,Spec,Model,Interface,WellDeep,WellShape,WellMaterial,WellSize,Address,Belong,[status],PointPosition,[Note],[WaterDeep],[MudDeep],Mdate,Sdate,DataSource,Pxdh) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                                            sqlvalues = {dh, ajdh, ccksd, cxx, cscl, csfzw, cgsk, zz, sfkk, szl, shbc, jgcc, bwz, jjc, ysfs, gxwz, fwdw, jd, bz, cblh, djs4, tcff, flowdirec}
                                        ElseIf type = 4 Or type = 5 Then
                                            sqlstring = "insert into point (DH,Type,Feature,Subsid,FeaMaterial,Spec,Model,Interface,WellDeep,WellShape,WellMaterial,WellSize,Address,Belong,[status],PointPosition,[Note],[LampNum],[PoleHigh],Mdate,Sdate,DataSource,Pxdh) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                                            sqlvalues = {dh, ajdh, ccksd, cxx, cscl, csfzw, cgsk, zz, sfkk, szl, shbc, jgcc, bwz, jjc, ysfs, gxwz, fwdw, djs, dgg, cblh, djs4, tcff, flowdirec}
                                        End If
                                        If sqlstring <> "" Then
                                            Dim comm As New OleDbCommand(sqlstring, conn)
                                            ' Every value is bound as a String, and the provider
                                            ' converts text such as "-99" or a short date to the
                                            ' column's type. A value it cannot convert makes
                                            ' ExecuteNonQuery throw, and the row is reported.
                                            For Each sqlvalue In sqlvalues
                                                comm.Parameters.AddWithValue("?", sqlvalue)
                                            Next
                                            comm.ExecuteNonQuery() '执行查询语句
                                        End If
                                        ' chdh is set only after the insert succeeds, so a row
                                        ' whose insert throws leaves chdh at the earlier point.
                                        chdh = row.GetCell(col("管线点号"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim()
                                    End If
                                Else
                                    ' Same three statement layouts as the branch above; a change
                                    ' to a column list or value order must be made in both
                                    ' branches.
                                    sqlstring = ""
                                    If type = 1 Or type = 3 Or type = 6 Or type = 7 Or type = 8 Then
                                        sqlstring = "insert into point (DH,Type,Feature,Subsid,FeaMaterial,Spec,Model,Interface,WellDeep,WellShape,WellMaterial,WellSize,Address,Belong,[status],PointPosition,[Note],Mdate,Sdate,DataSource,Pxdh) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                                        sqlvalues = {dh, ajdh, ccksd, cxx, cscl, csfzw, cgsk, zz, sfkk, szl, shbc, jgcc, bwz, jjc, ysfs, gxwz, fwdw, cblh, djs4, tcff, flowdirec}
                                    ElseIf type = 2 Then
                                        sqlstring = "insert into point (DH,Type,Feature,Subsid,FeaMaterial,Spec,Model,Interface,WellDeep,WellShape,WellMaterial,WellSize,Address,Belong,[status],PointPosition,[Note],[WaterDeep],[MudDeep],Mdate,Sdate,DataSource,Pxdh) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                                        sqlvalues = {dh, ajdh, ccksd, cxx, cscl, csfzw, cgsk, zz, sfkk, szl, shbc, jgcc, bwz, jjc, ysfs, gxwz, fwdw, jd, bz, cblh, djs4, tcff, flowdirec}
                                    ElseIf type = 4 Or type = 5 Then
                                        sqlstring = "insert into point (DH,Type,Feature,Subsid,FeaMaterial,Spec,Model,Interface,WellDeep,WellShape,WellMaterial,WellSize,Address,Belong,[status],PointPosition,[Note],[LampNum],[PoleHigh],Mdate,Sdate,DataSource,Pxdh) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                                        sqlvalues = {dh, ajdh, ccksd, cxx, cscl, csfzw, cgsk, zz, sfkk, szl, shbc, jgcc, bwz, jjc, ysfs, gxwz, fwdw, djs, dgg, cblh, djs4, tcff, flowdirec}
                                    End If
                                    If sqlstring <> "" Then
                                        Dim comm As New OleDbCommand(sqlstring, conn)
                                        For Each sqlvalue In sqlvalues
                                            comm.Parameters.AddWithValue("?", sqlvalue)
                                        Next
                                        comm.ExecuteNonQuery() '执行查询语句
                                    End If
                                    chdh = row.GetCell(col("管线点号"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim()
                                End If

                            End If
                            ' A line is inserted for every row with a non-blank 连接点号, whether or
                            ' not that row produced a point. So a run of rows sharing one point
                            ' number yields one point and one line per row.
                            If row.GetCell(col("连接点号"), NPOI.SS.UserModel.MissingCellPolicy.CREATE_NULL_AS_BLANK).StringCellValue.Trim() <> "" Then
                                If endDeep = "" Then
                                    endDeep = "-99"
                                End If
                                sqlstring = ""
                                If type = 1 Or type = 2 Then
                                    ' 给水 and 排水 share the base line layout. Types 3, 6, 7 and 8
                                    ' put Pressure before E_Deep, and types 4 and 5 put Voltage,
                                    ' HXL, CabNum, TotalHole and UsedHole there. Positional
                                    ' binding again requires the value order to follow the column
                                    ' order.
                                    sqlstring = "insert into line (qdh,zdh,type,Material,PSize,[Note],FlowDir,Interface,Belong,[status],EmBed,S_Deep,E_Deep,Mdate,Sdate,DataSource,Pxdh,Gxbh) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                                    sqlvalues = {dh, Zdh, ajdh, cscl, flowdelt, fwdw, chjg, zz, jjc, ysfs, msfs, gd, endDeep, cblh, djs4, tcff, flowdirec, gxbh}
                                ElseIf type = 3 Or type = 6 Or type = 7 Or type = 8 Then
                                    sqlstring = "insert into line (qdh,zdh,type,Material,PSize,[Note],FlowDir,Interface,Belong,[status],EmBed,S_Deep,Pressure,E_Deep,Mdate,Sdate,DataSource,Pxdh,Gxbh) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                                    sqlvalues = {dh, Zdh, ajdh, cscl, flowdelt, fwdw, chjg, zz, jjc, ysfs, msfs, gd, ysbh, endDeep, cblh, djs4, tcff, flowdirec, gxbh}
                                ElseIf type = 4 Or type = 5 Then
                                    sqlstring = "insert into line (qdh,zdh,type,Material,PSize,[Note],FlowDir,Interface,Belong,[status],EmBed,S_Deep,[Voltage],[HXL],[CabNum],[TotalHole],[UsedHole],E_Deep,Mdate,Sdate,DataSource,Pxdh,Gxbh) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                                    sqlvalues = {dh, Zdh, ajdh, cscl, flowdelt, fwdw, chjg, zz, jjc, ysfs, msfs, gd, djg, hxl, dls, d4, s4, endDeep, cblh, djs4, tcff, flowdirec, gxbh}
                                End If

                                If sqlstring <> "" Then
                                    Dim comm As New OleDbCommand(sqlstring, conn)
                                    For Each sqlvalue In sqlvalues
                                        comm.Parameters.AddWithValue("?", sqlvalue)
                                    Next
                                    comm.ExecuteNonQuery() '执行查询语句
                                End If
                            End If

                        Catch ex As System.Exception
                            ' A missing (blank) row is skipped quietly; any other failure is
                            ' reported at the end.
                            If row IsNot Nothing Then mistake = True : errmsg = ex.Message
                        End Try

                        ' Called once per row index whether the row was inserted, skipped or
                        ' failed, which keeps the meter in step with the first-pass count. A sheet
                        ' that fails at its header advances the meter by nothing.
                        Pm.MeterProgress()
                    Next
                Catch ex As System.Exception
                    ' A missing or empty sheet (no header row) is skipped quietly; any other
                    ' failure, such as duplicate or non-text headers, is reported at the end.
                    If Not TypeOf ex Is NullReferenceException Then mistake = True : errmsg = ex.Message
                End Try

            Next
            ' --- 增加类型排序---
            Dim sqlstring1 As String
            Dim comm1 As OleDbCommand

            ' These ZType updates run over the whole Point and Line tables, including rows from
            ' earlier imports. They map each Type code to a group code by exact match, and a Type
            ' in none of the lists keeps its ZType unchanged.
            sqlstring1 = "update Point set ZType='GS' WHERE Type='JS' OR Type='ZS' OR Type='OS'"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()
            ' YS rows from the 排水 sheet match here; a point stored as GSYS by the 给水 rule matches
            ' none of these lists.
            sqlstring1 = "update Point set ZType='PS' WHERE Type='HS' OR Type='YS' OR Type='WS' OR Type='AS'"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()
            sqlstring1 = "update Point set ZType='DL' WHERE Type='GD' OR Type='SD' OR Type='FD' OR Type='ZX' OR Type='QD' OR Type='LD'"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()
            sqlstring1 = "update Point set ZType='RQ' WHERE Type='MQ' OR Type='YQ' OR Type='TQ'"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()

            sqlstring1 = "update Point set ZType='TX' WHERE Type='DX' OR Type='YD' OR Type='LT' OR Type='TV' OR Type='GB' OR Type='EX' OR Type='JX' OR Type='JT' OR Type='KX' OR Type='SZ' OR Type='QT'"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()
            sqlstring1 = "update Point set ZType='GY' WHERE Type='SY' OR Type='RL' OR Type='DQ' OR Type='FS' OR Type='QG'"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()
            sqlstring1 = "update Point set ZType='ZH' WHERE Type='ZH'"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()
            sqlstring1 = "update Point set ZType='BM' WHERE Type='BM'"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()

            ' The same mapping is applied to Line, whose type column holds the same 管线种类 code as
            ' its start point.
            sqlstring1 = "update Line set ZType='GS' WHERE Type='JS' OR Type='ZS' OR Type='OS'"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()
            sqlstring1 = "update Line set ZType='PS' WHERE Type='HS' OR Type='YS' OR Type='WS' OR Type='AS'"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()
            sqlstring1 = "update Line set ZType='DL' WHERE Type='GD' OR Type='SD' OR Type='FD' OR Type='ZX' OR Type='QD' OR Type='LD'"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()
            sqlstring1 = "update Line set ZType='RQ' WHERE Type='MQ' OR Type='YQ' OR Type='TQ'"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()

            sqlstring1 = "update Line set ZType='TX' WHERE Type='DX' OR Type='YD' OR Type='LT' OR Type='TV' OR Type='GB' OR Type='EX' OR Type='JX' OR Type='JT' OR Type='KX' OR Type='SZ' OR Type='QT'"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()
            sqlstring1 = "update Line set ZType='GY' WHERE Type='SY' OR Type='RL' OR Type='DQ' OR Type='FS' OR Type='QG'"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()
            sqlstring1 = "update Line set ZType='ZH' WHERE Type='ZH'"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()
            sqlstring1 = "update Line set ZType='BM' WHERE Type='BM'"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()

            ' Access joined update: each line takes the Address of the point whose dh equals its
            ' start point qdh. The line inserts do not write Address, so this is where it is
            ' filled, and lines whose start point is not in Point keep their Address.
            sqlstring1 = "update Line,Point set Line.Address=Point.Address where Line.qdh =Point.dh"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()
            ' Power and telecom lines with no cable count get 0; the -99 placeholders that came
            ' from dls are set to 0 further down.
            sqlstring1 = "update Line set CabNum = 0 where CabNum is null and (ZType ='TX' or ZType ='DL')"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()
            ' Only an exactly empty Voltage in the DL group becomes 0kV; a null Voltage does not
            ' satisfy = ''.
            sqlstring1 = "update Line set Voltage = '0kV' where Voltage = '' and ZType ='DL'"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()


            '项目信息
            sqlstring1 = "update Point set Prj_No=?,Prj_Name =?,SUnit =?"
            comm1 = New OleDbCommand(sqlstring1, conn)
            ' Project code, name and unit go to every row of both tables. Appending "" binds a
            ' Nothing member as an empty string.
            comm1.Parameters.AddWithValue("?", ProjectCode & "")
            comm1.Parameters.AddWithValue("?", ProjectName & "")
            comm1.Parameters.AddWithValue("?", sunit & "")
            comm1.ExecuteNonQuery()
            sqlstring1 = "update line set Prj_No=?,Prj_Name =?,SUnit =?"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.Parameters.AddWithValue("?", ProjectCode & "")
            comm1.Parameters.AddWithValue("?", ProjectName & "")
            comm1.Parameters.AddWithValue("?", sunit & "")
            comm1.ExecuteNonQuery()

            ' Operator is copied from Belong, which holds 权属单位 from the sheet, on every line row
            ' and, below, every point row.
            sqlstring1 = "update line set Operator=belong" '产权性质
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()
            sqlstring1 = "update Point set Operator=belong" '产权性质
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()

            sqlstring1 = "update point set MDate= null where MDate =CDate('2000-1-1')"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()
            sqlstring1 = "update point set SDate= null where SDate =CDate('2015-1-1')"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()

            ' The point table's -99 placeholders become null. WellPipes is not written by the
            ' inserts here, so its update only affects values already stored.
            sqlstring1 = "update point set WellDeep= null where WellDeep =-99"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()
            sqlstring1 = "update point set WellPipes= null where WellPipes =-99"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()
            sqlstring1 = "update point set WaterDeep= null where WaterDeep =-99"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()
            sqlstring1 = "update point set MudDeep= null where MudDeep =-99"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()
            sqlstring1 = "update point set LampNum= null where LampNum =-99"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()
            sqlstring1 = "update point set PoleHigh= null where PoleHigh =-99"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()

            sqlstring1 = "update line set MDate= null where MDate =CDate('2000-1-1')"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()
            sqlstring1 = "update line set SDate= null where SDate =CDate('2015-1-1')"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()

            ' In the line table the -99 placeholders of CabNum, TotalHole and UsedHole become 0
            ' rather than null, while this method leaves -99 in S_Deep and E_Deep.
            sqlstring1 = "update line set CabNum= 0 where CabNum =-99"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()
            sqlstring1 = "update line set TotalHole= 0 where TotalHole =-99"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()
            sqlstring1 = "update line set UsedHole= 0 where UsedHole =-99"
            comm1 = New OleDbCommand(sqlstring1, conn)
            comm1.ExecuteNonQuery()
        Catch ex As System.Exception
            ' Reached for a failure outside the per-row and per-sheet handlers, such as a failing
            ' update. The updates after it do not run, and rows already inserted remain.
            mistake = True
            errmsg = ex.Message
        End Try
        ' Close sits in its own Try so that a failure here cannot stop the meter from being
        ' stopped or the result message from showing.
        Try
            conn.Close()
        Catch

        End Try
        ' The stream was already closed right after loading; closing and disposing a FileStream
        ' again has no further effect.
        fs.Close()
        fs.Dispose()
        wk = Nothing
        Pm.Stop()
        ' One message covers the whole import: any recorded row, sheet or final failure shows the
        ' last error text, and otherwise completion is reported.
        If mistake Then
            MsgBox("管线数据导入失败，原因：" & errmsg)
        Else
            MsgBox("管线数据导入完成")
        End If
    End Sub
End Class
