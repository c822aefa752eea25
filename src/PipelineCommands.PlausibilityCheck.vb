' Runs a plausibility check as a drawing-editor command. It opens three Access databases: the
' survey database at SurveyDbPath, plus error.mdb and GXSJBZK_SZ.mdb under syspath's gxsystem
' folder. It then passes all three open connections to CheckAttributeValues and closes them
' afterwards. Each connection tries the Jet 4.0 OLE DB provider first and, if opening fails,
' retries with ACE 12.0. When ComprehensiveCheckFlag is "N", it then sets DuplicateCheckText and
' queues the _xsjcck command on the active document.
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.GraphicsInterface
Imports System
Imports System.Runtime.InteropServices
Imports System.Data.OleDb


Imports Autodesk.AutoCAD.DatabaseServices.TransactionManager
Imports Acad = Autodesk.AutoCAD.ApplicationServices.Application

Partial Public Class PipelineCommands
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication


    <CommandMethod("sjhlxjc")> _
    Public Sub sjhlxjc()
        ' If the survey database file is missing, the command ends without opening anything or
        ' showing a message.
        If System.IO.File.Exists(SurveyDbPath) = False Then
        Else
            Dim strCon As String
            strCon = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + SurveyDbPath
            Dim ACCESSConnection As New System.Data.OleDb.OleDbConnection
            ACCESSConnection.ConnectionString = strCon
            Try
                ' Any failure with the Jet provider falls through to the ACE provider instead of
                ' being reported.
                ACCESSConnection.Open()

            Catch ex As System.Exception

                strCon = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + SurveyDbPath
                ACCESSConnection.ConnectionString = strCon
                Try
                    ACCESSConnection.Open()

                Catch ex1 As System.Exception
                    ' If neither provider opens the survey database, the command stops silently;
                    ' no other connection is open yet.
                    Exit Sub
                End Try

            End Try
            Dim strCon1 As String
            strCon1 = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + syspath + "\gxsystem\error.mdb"
            Dim ACCESSConnection1 As New System.Data.OleDb.OleDbConnection

            ACCESSConnection1.ConnectionString = strCon1
            Try
                ACCESSConnection1.Open()
            Catch ex As System.Exception
                strCon1 = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + syspath + "\gxsystem\error.mdb"
                ACCESSConnection1.ConnectionString = strCon1
                Try
                    ACCESSConnection1.Open()
                Catch ex3 As System.Exception
                    ' Closes the already-open survey connection before returning, so a failure
                    ' here does not leave it open.
                    ACCESSConnection.Close()
                    Exit Sub
                End Try
            End Try


            Dim strCon2 As String
            strCon2 = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + syspath + "\gxsystem\GXSJBZK_SZ.mdb"
            Dim ACCESSConnection2 As New System.Data.OleDb.OleDbConnection

            ACCESSConnection2.ConnectionString = strCon2
            Try
                ACCESSConnection2.Open()
            Catch ex As System.Exception
                strCon2 = "provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + syspath + "\gxsystem\GXSJBZK_SZ.mdb"
                ACCESSConnection2.ConnectionString = strCon2
                Try
                    ACCESSConnection2.Open()
                Catch ex3 As System.Exception
                    ' Both earlier connections are open at this point and are closed before
                    ' returning.
                    ACCESSConnection.Close()
                    ACCESSConnection1.Close()
                    Exit Sub
                End Try
            End Try
            Try
                ' The Finally block closes all three connections even when CheckAttributeValues
                ' throws.
                CheckAttributeValues(ACCESSConnection, ACCESSConnection1, ACCESSConnection2)
            Finally
                Try
                    ACCESSConnection.Close()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception

                End Try
                Try
                    ACCESSConnection1.Close()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception

                End Try
                Try
                    ACCESSConnection2.Close()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception

                End Try
            End Try
            Try
                ' The trailing space in "_xsjcck " acts as Enter. SendStringToExecute queues the
                ' command, so it runs after this one returns. Any exception in this step is
                ' swallowed.
                If ComprehensiveCheckFlag = "N" Then
                    DuplicateCheckText = "管线合理性检查"
                    Dim doc As Document
                    doc = Application.DocumentManager.MdiActiveDocument
                    doc.SendStringToExecute("_xsjcck ", True, False, True)

                End If

            Catch ex As System.Exception

            End Try


        End If
    End Sub

End Class
