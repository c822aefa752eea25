''' <summary>
''' The function panel of the "KEY管线成图系统" palette: one button per entry of the menu that
''' Initialize builds, sending the same macro; a submenu name stands above its entries as a label.
''' </summary>
Public Class PaletteControl
    ''' <summary>(label, macro) in menu order; an empty macro is a submenu heading.</summary>
    Private Shared ReadOnly Entries As String(,) = {
        {"管线项目", ""}, {"项目设置", "_xmsz "}, {"新建项目_mdb", "_xjxm "}, {"打开项目_mdb", "_dkxm "},
        {"管线成图", ""}, {"管线成图设置", "_ctsz "}, {"管线数据导入_xls", "_gxsjdr "}, {"测量数据导入_csv", "_clsjdr "}, {"管线自动绘图", "_gxct "},
        {"管线检查", ""}, {"管线检查设置", "_jcsz "}, {"数据重复检查", "_sjcfjc "}, {"往返记录检查", "_wfjljc "}, {"记录对流检查", "_dljljc "},
        {"排水倒流检查", "_psdljc "}, {"管线点间距检查", "_gxdjjjc "}, {"点特征方向数检查", "_dtzfxsjc "}, {"往返记录一致性检查", "_wfjlyzxjc "},
        {"同点位点号检查", "_tdwdhjc "}, {"数据完整性检查", "_sjwzxjc "}, {"数据规范性检查", "_sjgfxjc "}, {"数据合理性检查", "_sjhlxjc "},
        {"点特征夹角检查", "_dtzjjjc "}, {"管线综合性检查", "_gxzhxjc "}, {"显示隐藏检查窗口", "_jcck "},
        {"管线编辑", ""}, {"管线编辑设置", "_bjsz "}, {"管线属性查询编辑", "_gxsxcx "}, {"管线编辑处理工具", "_bjcq "}, {"管线插入地形图", "_crdxt "},
        {"批量插入地形图", "_plcrdxt "}, {"测量展点位及点号", "_clzdh "}, {"测量展点位及高程", "_clzgc "}, {"深圳分幅网格图号", "_hztfwgsz "},
        {"图形取坐标数据", "_qzb "}, {"图形批量编辑处理", "_txplclck "}, {"绘制坐标图号网格", "_hzzbthwg "},
        {"管线成果", ""}, {"管线属性代号", "_gxsxdh "}, {"管线点线正式编号", "_bzzsdxh "}, {"管线点线连接码", "_bzdxljm "}, {"编制管线信息编码", "_bzgxbm "},
        {"图形分幅整饰", "_gxff _gxffzs "}, {"管线综合成果图", "_zscgtck "}, {"编制管线成果表", "_cgb "}, {"管线工作量统计", "_gxgzl "},
        {"编制管线断面图", "_hdm "}, {"编制信息入库文件", "_scrkwj "}, {"管线数据库转换", "_sjkzh "},
        {"管线管理", ""}, {"管线项目存档", "_gxxmcd "}, {"管线项目查询", "_gxxmcx "}, {"管线项目输出", "_gxxmsc "},
        {"管线帮助", ""}, {"KEY管线成图使用手册", "_aboutme "}, {"KEY管线系统认证检测", "_gxzc "}, {"关于KEY管线成图系统", "_aboutme "},
        {"显示隐藏功能面板", "_xsgnmb "}}

    Public Sub New()
        InitializeComponent()
        For i As Integer = 0 To Entries.GetLength(0) - 1
            Dim c As System.Windows.Forms.Control
            If Entries(i, 1) = "" Then
                c = New System.Windows.Forms.Label()
            Else
                c = New System.Windows.Forms.Button()
                AddHandler c.Click, AddressOf Entry_Click
            End If
            c.Name = Entries(i, 0)
            c.Text = Entries(i, 0)
            c.Tag = Entries(i, 1)
            c.Width = 150
            FlowLayoutPanel1.Controls.Add(c)
        Next
    End Sub

    ''' <summary>Queues the button's macro in the active document, as a menu pick would.</summary>
    Private Sub Entry_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute(CStr(CType(sender, System.Windows.Forms.Control).Tag), True, False, True)
    End Sub

End Class
