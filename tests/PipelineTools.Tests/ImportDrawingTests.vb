' Data import and automatic drawing (issue 8): gxsjdr, gxsjdrj, clsjdr, gxct, clzdh, clzgc, zjgxtc, hzgx, hzgx1, hzlg, clljgx.
Public Module ImportTestData
    Private ReadOnly Common As String() = {"管线点号", "连接点号", "管线种类", "特征", "附属物", "材质", "管径", "埋深", "埋设方式",
        "埋设日期", "探查日期", "探查方法", "权属单位", "所属道路", "使用状态", "管线位置", "备注", "井深", "井盖尺寸", "井盖形状",
        "井盖材质", "附属物规格", "附属物类型", "附属物接口方式"}

    ' Writes an .xls with one sheet per name; each sheet: header row, then rows of cells (a number where the text parses).
    Public Function Workbook(sheets As Dictionary(Of String, String()()), header As Boolean) As String
        Dim wb As New NPOI.HSSF.UserModel.HSSFWorkbook()
        For Each kv In sheets
            Dim st = wb.CreateSheet(kv.Key)
            Dim r = 0
            If header Then
                Dim h = Headers(kv.Key)
                Dim hr = st.CreateRow(0)
                For c = 0 To h.Length - 1
                    hr.CreateCell(c).SetCellValue(h(c))
                Next
                r = 1
            End If
            For Each cells In kv.Value
                Dim row = st.CreateRow(r)
                For c = 0 To cells.Length - 1
                    Dim d As Double
                    If Double.TryParse(cells(c), d) Then row.CreateCell(c).SetCellValue(d) Else row.CreateCell(c).SetCellValue(cells(c))
                Next
                r += 1
            Next
        Next
        Dim file = Path.Combine(datamulu, "survey" & sheets.Count & If(header, "", "old") & ".xls")
        Using fs = IO.File.Create(file)
            wb.Write(fs)
        End Using
        Return file
    End Function

    ' The import's header names for a sheet: the common ones plus the sheet's own.
    Public Function Headers(sheet As String) As String()
        Dim extra As String() = {}
        Select Case sheet
            Case "排水" : extra = {"水深", "泥深", "宽X高"}
            Case "电力", "电信" : extra = {"灯头数", "灯杆高", "宽X高", "电压", "行X列", "电缆数", "总孔已用孔数"}
            Case "燃气" : extra = {"压力"}
            Case "给水" : extra = {}
            Case Else : extra = {"压力", "宽X高"}
        End Select
        Return Common.Concat(extra).ToArray()
    End Function

    ' A row by header name: point, connected point, type, feature, fitting, material, size, depth.
    Public Function Row(sheet As String, dh As String, zdh As String, type As String, feature As String, fitting As String, size As String, depth As String) As String()
        Dim h = Headers(sheet)
        Dim cells(h.Length - 1) As String
        For c = 0 To h.Length - 1
            cells(c) = ""
        Next
        cells(Array.IndexOf(h, "管线点号")) = dh
        cells(Array.IndexOf(h, "连接点号")) = zdh
        cells(Array.IndexOf(h, "管线种类")) = type
        cells(Array.IndexOf(h, "特征")) = feature
        cells(Array.IndexOf(h, "附属物")) = fitting
        cells(Array.IndexOf(h, "材质")) = "砼"
        cells(Array.IndexOf(h, "管径")) = size
        cells(Array.IndexOf(h, "埋深")) = depth
        cells(Array.IndexOf(h, "埋设方式")) = "直埋"
        cells(Array.IndexOf(h, "所属道路")) = "人民路"
        cells(Array.IndexOf(h, "权属单位")) = "水务"
        Return cells
    End Function

    ' The survey workbook: water JS1-JS2-JS3 (with the reverse records), rain YS1-YS2, power GD1-GD2.
    Public Function SurveyWorkbook() As String
        Dim s As New Dictionary(Of String, String()())
        s("给水") = {Row("给水", "JS1", "JS2", "JS", "", "阀门井", "200", "1.2"),
                     Row("给水", "JS2", "JS1", "JS", "三通", "", "200", "1.3"),
                     Row("给水", "JS2", "JS3", "JS", "三通", "", "150", "1.3"),
                     Row("给水", "JS3", "JS2", "JS", "", "消防栓", "150", "1.1")}
        s("排水") = {Row("排水", "YS1", "YS2", "YS", "", "雨水检修井", "400", "2.0"),
                     Row("排水", "YS2", "YS1", "YS", "出水口", "", "400", "2.4")}
        s("电力") = {Row("电力", "GD1", "GD2", "GD", "", "人孔井", "400X300", "0.8"),
                     Row("电力", "GD2", "GD1", "GD", "直线点", "", "400X300", "0.9")}
        Return Workbook(s, True)
    End Function

    ' The coordinates of those points as X,Y,H,point lines (and a blank line).
    Public Function SurveyCsv() As String
        Dim file = Path.Combine(datamulu, "zb.csv")
        IO.File.WriteAllLines(file, {"2500000.000,500000.000,10.5,JS1", "2500000.000,500020.000,10.6,JS2", "",
            "2500015.000,500020.000,10.4,JS3", "2500005.000,500000.000,10.2,YS1", "2500005.000,500030.000,10.1,YS2",
            "2500010.000,500000.000,10.3,GD1", "2500010.000,500010.000,10.3,GD2"})
        Return file
    End Function

    ' A project with the workbook and the coordinates imported.
    Public Function ImportedProject() As String
        Dim db = NewProject()
        Run("_gxsjdr ", SurveyWorkbook(), "")
        Run("_clsjdr ", SurveyCsv(), "")
        Return db
    End Function
End Module

Public Class ImportDrawingTests
    <Fact>
    Public Sub GxsjdrImportsPointsAndLinesFromTheSheets()
        Dim db = NewProject()
        Dim out = Run("_gxsjdr ", SurveyWorkbook(), "")
        Assert.Contains("管线数据导入完成", out)
        Dim pts = Query(db, "select DH,Type,ZType,Subsid,Pxdh,Prj_No from Point order by Pxdh")
        Assert.Equal({"GD1", "GD2", "JS1", "JS2", "JS3", "YS1", "YS2"}, pts.Rows.Cast(Of System.Data.DataRow).Select(Function(r) r("DH").ToString).ToArray())
        Assert.Equal("GS", Query(db, "select ZType from Point where DH='JS1'").Rows(0)(0))
        Dim lines = Query(db, "select qdh,zdh,Type,PSize,S_Deep,FlowDir from Line order by ID")
        Assert.Equal(8, lines.Rows.Count)
    End Sub
End Class
