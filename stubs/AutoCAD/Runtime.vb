' Part of the AutoCAD stand-in (acad.exe): stands in for Autodesk.AutoCAD.Runtime (command attributes,
' the extension-application interface, the progress meter and AutoCAD's exception).
Namespace Autodesk.AutoCAD.Runtime

    Public Enum CommandFlags
        Modal = 0
        Session = &H200000
    End Enum

    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Public Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String
        Public Sub New(name As String)
            GlobalName = name
        End Sub
        Public Sub New(name As String, flags As CommandFlags)
            GlobalName = name
        End Sub
    End Class

    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

    Public Class Exception
        Inherits System.Exception
        Public Sub New()
            MyBase.New("eInvalidInput")
        End Sub
        Friend Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    ' Prints the meter to the host's output: its caption at Start, every tenth of the way, and at Stop.
    Public Class ProgressMeter
        Private limit, pos, shown As Long
        Private caption As String = ""
        Public Sub Start()
            Start("")
        End Sub
        Public Sub Start(message As String)
            caption = message
            pos = 0
            shown = 0
            Out.WriteLine("[Progress] " & message)
        End Sub
        Public Sub SetLimit(max As Long)
            limit = max
        End Sub
        Public Sub MeterProgress()
            pos += 1
            If limit > 0 AndAlso pos * 10 \ limit > shown Then
                shown = pos * 10 \ limit
                Out.WriteLine("[Progress] " & caption & " " & Math.Min(100, shown * 10) & "%")
            End If
        End Sub
        Public Sub [Stop]()
            Out.WriteLine("[Progress] " & caption & " done (" & pos & ")")
        End Sub
        Private ReadOnly Property Out As IO.TextWriter
            Get
                Return Global.AcadStandIn.Host.Output
            End Get
        End Property
    End Class

End Namespace
