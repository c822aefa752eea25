' These commands work on pipeline survey data and the drawings made from it. bzgxbm1 loads every
' point and line row from the Access survey database. For each row it looks up a standard code in
' a second Access database and writes that code into the row's Code field. gxffxj, kb and nt drive
' the active drawing through the COM document object by sending command-line text, so each string
' must answer the prompts in order. gxff1 opens a fixed list of drawings and saves each one again
' in a chosen DWG format. The commands rely on SurveyDbPath, syspath, SheetNumber and strcom being
' set before they run.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Data.OleDb
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.Reflection
Imports AutoCAD

Partial Public Class PipelineCommands
    Implements IExtensionApplication

    <CommandMethod("bzgxbm")>
    Public Sub bzgxbm1()
        ' An empty SurveyDbPath means no survey database has been chosen, so the command stops
        ' before opening any connection.
        If SurveyDbPath = "" Then
            MsgBox("没有连接数据库!")
            Exit Sub
        End If
        Dim comm As OleDbCommand
        Dim cnn As New OleDbConnection
        Dim sql As String
        Dim rowcounts As Long
        Dim i As Long
        Dim k As Long
        Dim command_code, subsid, feature, ztype, pxdh As String
        Dim id As Long
        Dim code As String
        Dim j As Long
        Dim count As Integer
        Dim cnna As OleDbConnection
        Dim DA_gxdbm As OleDb.OleDbDataAdapter
        Dim DS_gxdbm As DataSet
        Dim sqlgxdbm As String
        Dim DA_gxdbm1 As OleDb.OleDbDataAdapter
        Dim DS_gxdbm1 As DataSet
        Dim sqlgxdbm1 As String
        Dim DA_dbm As OleDb.OleDbDataAdapter
        Dim DS_dbm As DataSet
        Dim DA_dbm1 As OleDb.OleDbDataAdapter
        Dim DS_dbm1 As DataSet
        Dim DA_gxbm As OleDb.OleDbDataAdapter
        Dim DS_gxbm As DataSet
        'PROGRESSMETER方式
        Dim progress_sum_rows As Long
        Dim pm As ProgressMeter
        Dim project_no As String
        'PROGRESSMETER方式
        '连接管线数据库文件
        Dim DS As New DataSet
        ' The ACE 12 provider is tried first and Jet 4.0 second. If neither opens, the command
        ' exits with no message.
        cnn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & SurveyDbPath
        Try
            cnn.Open()
        Catch ex As System.Exception
            cnn.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SurveyDbPath
            Try
                cnn.Open()
            Catch ex1 As System.Exception
                Exit Sub
            End Try
        End Try

        cnna = New OleDbConnection
        Dim DS_bzgxbm As New DataSet
        ' The standard code library sits under syspath\gxsystem and uses the same provider
        ' fallback. The already open survey connection is closed if neither provider works.
        cnna.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & syspath & "\gxsystem\GXSJBZK_SZ.MDB"
        Try
            cnna.Open()
        Catch ex As System.Exception
            cnna.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & syspath & "\gxsystem\GXSJBZK_SZ.MDB"
            Try
                cnna.Open()
            Catch ex1 As System.Exception
                cnn.Close()
                Exit Sub
            End Try
        End Try


        ' Both tables are read fully into DataSets before any update, so the UPDATE statements
        ' below never change the rows being iterated. Rows are processed in TYPE, Pxdh, ID order.
        pxdh = "select * from point order by TYPE,Pxdh,ID"
        DA_gxdbm = New OleDb.OleDbDataAdapter(pxdh, cnn)
        DS_gxdbm = New DataSet
        DA_gxdbm.Fill(DS_gxdbm)
        progress_sum_rows = DS_gxdbm.Tables(0).Rows.Count


        pxdh = "select * from line order by TYPE,Pxdh,ID"
        DA_gxdbm1 = New OleDb.OleDbDataAdapter(pxdh, cnn)
        DS_gxdbm1 = New DataSet
        DA_gxdbm1.Fill(DS_gxdbm1)
        rowcounts = DS_gxdbm1.Tables(0).Rows.Count


        pm = New ProgressMeter()
        Try
            pm.Start("编制正式编码")
            ' The limit is the number of points plus the number of lines, and each row advances
            ' the meter once. Errors while starting the meter are swallowed so that coding still
            ' runs.
            pm.SetLimit(progress_sum_rows + rowcounts) '有几个object就写几#如：1000
        Catch ex As System.Exception
        End Try
        System.Windows.Forms.Application.DoEvents()

        comm = New OleDbCommand
        ztype = ""
        code = ""
        j = 1
        command_code = ""
        project_no = "2015B00901"
        feature = ""
        subsid = ""
        pxdh = ""
        id = 1
        ' Any exception ends both loops. Rows already updated keep their new Code, because there
        ' is no transaction. The remaining rows keep their old value, and the error is shown
        ' instead of the completion message.
        Try
            For i = 0 To progress_sum_rows - 1 Step 1
                j = j + 1
                pxdh = ""
                feature = ""
                ztype = ""
                ' ID is converted to Long directly. A null or non-numeric ID throws and lands in
                ' the shared Catch below.
                id = DS_gxdbm.Tables(0).Rows(i)("ID")
                subsid = DS_gxdbm.Tables(0).Rows(i)("Subsid").ToString
                ztype = DS_gxdbm.Tables(0).Rows(i)("ztype").ToString
                feature = DS_gxdbm.Tables(0).Rows(i)("Feature").ToString

                ' The first lookup matches gxdbm.gxzl to ztype and gxdbm.dtzfsw to Subsid, and the
                ' first matching row's gxbm becomes the code. OleDb binds ? placeholders by
                ' position, so the parameters must be added in the same order as the question
                ' marks.
                If ztype <> "" And subsid <> "" Then
                    sqlgxdbm = "select * from gxdbm where gxzl=? and dtzfsw=?"
                    DA_dbm = New OleDb.OleDbDataAdapter(sqlgxdbm, cnna)
                    DA_dbm.SelectCommand.Parameters.AddWithValue("@gxzl", ztype)
                    DA_dbm.SelectCommand.Parameters.AddWithValue("@dtzfsw", subsid)
                    DS_dbm = New DataSet
                    DA_dbm.Fill(DS_dbm)
                    If DS_dbm.Tables(0).Rows.Count <> 0 Then
                        pxdh = DS_dbm.Tables(0).Rows(0)("gxbm").ToString
                    End If
                    DS_dbm.Clear()
                    DA_dbm.Dispose()
                End If

                ' Runs only when the Subsid lookup found nothing, and retries gxdbm with Feature
                ' in place of Subsid. For example, ztype "GS" with an empty Subsid and a non-empty
                ' Feature skips the first query and runs only this one.
                If pxdh = "" AndAlso (feature <> "" And ztype <> "") Then
                    sqlgxdbm1 = "select * from gxdbm where gxzl=? and dtzfsw=?"
                    DA_dbm1 = New OleDb.OleDbDataAdapter(sqlgxdbm1, cnna)
                    DA_dbm1.SelectCommand.Parameters.AddWithValue("@gxzl", ztype)
                    DA_dbm1.SelectCommand.Parameters.AddWithValue("@dtzfsw", feature)
                    DS_dbm1 = New DataSet
                    DA_dbm1.Fill(DS_dbm1)
                    If DS_dbm1.Tables(0).Rows.Count <> 0 Then
                        pxdh = DS_dbm1.Tables(0).Rows(0)("gxbm").ToString
                    End If
                    DS_dbm1.Clear()
                    DA_dbm1.Dispose()
                End If

                ' When neither lookup matched, a fixed code is chosen from the type; for example,
                ' "PS" gives "040601". Any type not listed leaves pxdh empty, so that point keeps
                ' its existing Code.
                If pxdh = "" Then
                    If ztype = "GS" Then
                        pxdh = "030601"
                    ElseIf ztype = "PS" Then
                        pxdh = "040601"
                    ElseIf ztype = "RQ" Then
                        pxdh = "050601"
                    ElseIf ztype = "DL" Then
                        pxdh = "010901"
                    ElseIf ztype = "TX" Then
                        pxdh = "020701"
                    ElseIf ztype = "GY" Then
                        pxdh = "070701"
                    ElseIf ztype = "ZH" Then
                        pxdh = "090200"
                    ElseIf ztype = "BM" Then
                        pxdh = "100200"
                    End If

                End If
                If pxdh <> "" And ztype <> "" Then
                    ' The code travels as a parameter, while id is appended as text; id comes from
                    ' a Long, so the clause stays numeric.
                    sql = "update point set Code=? where id=" & id
                    comm = New OleDbCommand(sql, cnn)
                    comm.Parameters.AddWithValue("@Code", pxdh)
                    count = comm.ExecuteNonQuery
                End If
                pm.MeterProgress()
            Next
            ' Lines are matched only on their type column against the gxbm table and have no
            ' fallback codes. A type absent from gxbm leaves that line's Code unchanged.
            For k = 0 To rowcounts - 1 Step 1
                j = j + 1
                pxdh = ""
                ztype = ""
                id = DS_gxdbm1.Tables(0).Rows(k)("ID")
                ztype = DS_gxdbm1.Tables(0).Rows(k)("type").ToString
                If ztype <> "" Then
                    sqlgxdbm = "select * from gxbm where gxzl=?"
                    DA_gxbm = New OleDb.OleDbDataAdapter(sqlgxdbm, cnna)
                    DA_gxbm.SelectCommand.Parameters.AddWithValue("@gxzl", ztype)
                    DS_gxbm = New DataSet
                    DA_gxbm.Fill(DS_gxbm)
                    If DS_gxbm.Tables(0).Rows.Count <> 0 Then
                        pxdh = DS_gxbm.Tables(0).Rows(0)("gxbm").ToString
                    End If
                    DS_gxbm.Clear()
                    DA_gxbm.Dispose()
                End If
                If pxdh <> "" Then
                    sql = "update line set Code=? where id=" & id
                    comm = New OleDbCommand(sql, cnn)
                    comm.Parameters.AddWithValue("@Code", pxdh)
                    count = comm.ExecuteNonQuery
                End If
                pm.MeterProgress()
            Next
        Catch ex As System.Exception
            cnn.Close()
            cnna.Close()
            pm.Stop()
            MsgBox(ex.Message)
            Exit Sub
        End Try
        ' This is reached only when both loops finish without an exception.
        DS_gxdbm.Clear()
        DA_gxdbm.Dispose()
        DS_gxdbm1.Clear()
        DA_gxdbm1.Dispose()
        cnn.Close()
        cnna.Close()
        System.Windows.Forms.Application.DoEvents()
        pm.Stop()
        MsgBox("编制管线编码完成!")
    End Sub
    ''' <summary>
    ''' Trims the drawing at the border of sheet SheetNumber, erases everything outside it and
    ''' inserts the TK1000 frame. Then it saves and closes the active drawing. Because of On Error
    ''' Resume Next, a failed step does not stop the rest, except that a SheetNumber that cannot be
    ''' converted ends the command without saving. With an empty SheetNumber the drawing is
    ''' still saved and closed.
    ''' </summary>
    <CommandMethod("gxffxj")>
    Public Sub gxffxj()
        On Error Resume Next
        Dim tfstr As String = SheetNumber
        Dim cdtfwz(2) As Double
        Dim cdtfwz1(2) As Double
        Dim res_com As String
        Dim jzd(9) As Double
        Dim bizstr As String
        acadapp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        acaddoc = acadapp.ActiveDocument
        If tfstr <> "" Then
            ' Clearing Err first makes the check after the two conversions reflect only those
            ' conversions.
            Err.Clear()
            ' The sheet's lower-left corner comes from the number: the first three characters plus
            ' 160, times 500, give X, and the last two plus 16, times 500, give Y. For example,
            ' "10020" gives (100+160)*500 = 130000 and (20+16)*500 = 18000.
            cdtfwz(0) = (CLng(Left(tfstr, 3)) + 160) * 500
            cdtfwz(1) = (CLng(Right(tfstr, 2)) + 16) * 500
            If Err.Number <> 0 Then Exit Sub
            cdtfwz(2) = 0.0
            cdtfwz1(0) = cdtfwz(0) + 500
            cdtfwz1(1) = cdtfwz1(0) + 500
            cdtfwz1(2) = 0.0

            acadapp.Update()
            ' Each SendCommand feeds the next prompt of the running TRIM. The corner point answers
            ' the edge selection, and the blank and return end it, so the fence inputs that follow
            ' pick the objects to cut.
            acaddoc.SendCommand("TRIM ")
            res_com = cdtfwz(0) & "," & cdtfwz(1) & " "
            acaddoc.SendCommand(res_com)
            acaddoc.SendCommand(" ")
            acaddoc.SendCommand(vbCr)
            acadapp.Update()
            ' The four fence lines run 0.02 outside the 500 by 500 square, so they cross anything
            ' extending past the border. With the origin 130000,18000, the first fence runs from
            ' 129999.98,17999.98 to 129999.98,18500.02.
            res_com = "F " & cdtfwz(0) - 0.02 & "," & cdtfwz(1) - 0.02 & " " & cdtfwz(0) - 0.02 & "," & cdtfwz(1) + 500.02 & " "
            acaddoc.SendCommand(res_com)
            res_com = "F " & cdtfwz(0) - 0.02 & "," & cdtfwz(1) + 500.02 & " " & cdtfwz(0) + 500.02 & "," & cdtfwz(1) + 500.02 & " "
            acaddoc.SendCommand(res_com)
            res_com = "F " & cdtfwz(0) + 500.02 & "," & cdtfwz(1) + 500.02 & " " & cdtfwz(0) + 500.02 & "," & cdtfwz(1) - 0.02 & " "
            acaddoc.SendCommand(res_com)
            res_com = "F " & cdtfwz(0) + 500.02 & "," & cdtfwz(1) - 0.02 & " " & cdtfwz(0) - 0.02 & "," & cdtfwz(1) - 0.02 & " "
            acaddoc.SendCommand(res_com)
            acaddoc.SendCommand(" ")
            acaddoc.SendCommand(vbCr)
            acadapp.Update()
            res_com = cdtfwz(0) & "," & cdtfwz(1) & " " & cdtfwz(0) & "," & cdtfwz(1) + 500 & " " & cdtfwz(0) + 500 & "," & cdtfwz(1) + 500 & " " & cdtfwz(0) + 500 & "," & cdtfwz(1) & " "
            ' ALL selects everything, then R with a crossing polygon through the four corners
            ' removes what lies inside or crosses the sheet. Only objects wholly outside it are
            ' erased.
            acaddoc.SendCommand("ERASE ALL R CP " & res_com)
            acaddoc.SendCommand(" ")
            acaddoc.SendCommand(vbCr)
            acadapp.Update()
            bizstr = ""
            If bizstr = "" Then
                bizstr = "C_TGKZD"
            End If
            Dim sizes As Point3d = New Point3d(cdtfwz(0), cdtfwz(1), 0)
            Dim sizess As Scale3d = New Scale3d(1, 1, 1)
            bizstr = syspath & "\gxsystem\bf\GXBLOCK\TK1000.dwg"
            ' The TK1000 block file is inserted at the sheet corner held in cdtfwz, at scale 1
            ' with rotation 0. The C_TGKZD value set just above is overwritten before use.
            acaddoc.ModelSpace.InsertBlock(cdtfwz, bizstr, 1, 1, 1, 0, Missing.Value)
            acadapp.Update()
            acaddoc.SendCommand("ZOOM E ")
        End If
        acaddoc.Save()
        acadapp.Update()
        ' Passing False closes without another save prompt, since the drawing was saved just
        ' before. acaddoc then refers to a closed document.
        acaddoc.Close(False, Missing.Value)
        acadapp.Update()

    End Sub

    ''' <summary>
    ''' The Session flag lets the command open documents and switch between them, which a command
    ''' running in document context cannot do.
    ''' </summary>
    <CommandMethod("gxff1", CommandFlags.Session)>
    Public Sub gxff1()
        Dim drawingDirectory() As String = {"D:\GX\GX\GX\bin\x64\Release\管线数据样式\06145.dwg",
                                             "D:\GX\GX\GX\bin\x64\Release\管线数据样式\06245.dwg"}

        For Each drawingFilePath As String In drawingDirectory

            ' opens each drawing
            Dim docOpened As Document = DocumentCollectionExtension.Open(Core.Application.DocumentManager, drawingFilePath, False)

            ' The working database right after Open is taken as the opened drawing. SaveAs to its
            ' own Filename overwrites that file in the DwgVersion.AC1027 format.
            Dim db As Database = HostApplicationServices.WorkingDatabase()

            ' A command running in session context must lock the document before writing its
            ' database.
            Dim doclock As DocumentLock = Core.Application.DocumentManager.MdiActiveDocument.LockDocument()
            Using doclock
                Using tr As Transaction = db.TransactionManager.StartTransaction()

                    db.SaveAs(db.Filename, True, DwgVersion.AC1027, db.SecurityParameters)
                    tr.Commit()

                End Using
                ' The database and the opened document are disposed after each file, before the
                ' next path is opened.
                db.Dispose()
            End Using
            docOpened.Dispose()
        Next
    End Sub
    <CommandMethod("kb")>
    Public Sub kb()
        acadapp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        acaddoc = acadapp.ActiveDocument
        ' strcom is sent unchanged, so its text, including any trailing spaces or returns, decides
        ' what runs and which prompts it answers.
        acaddoc.SendCommand(strcom)
    End Sub

    <CommandMethod("nt")>
    Public Sub nt()
        Dim acaddocnew As AcadDocument

        acadapp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        acaddocnew = acadapp.Documents.Add

        ' The new document is made active first so that pasteorig runs in it, pasting the
        ' clipboard contents at their original coordinates.
        acadapp.ActiveDocument = acaddocnew

        acaddocnew.SendCommand("pasteorig ")
    End Sub

End Class
