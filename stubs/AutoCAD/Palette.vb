' Part of the AutoCAD stand-in (host program): stands in for Autodesk.AutoCAD.Windows.PaletteSet, AutoCAD's
' dockable palette window, as a plain form that shows the controls added to it while Visible.
Namespace Autodesk.AutoCAD.Windows

    Public Enum DockSides
        None = 0
        Left = &H1000
    End Enum

    Public Class PaletteSet
        Private ReadOnly form As New System.Windows.Forms.Form() With {.ShowInTaskbar = False}

        Public Property Dock As DockSides
        Public Property KeepFocus As Boolean

        Public Sub New(name As String)
            form.Text = name
            form.Name = name
            ' Closing the window hides it, as AutoCAD's close button does; the palette set stays for the session.
            AddHandler form.FormClosing, Sub(s, e)
                                             e.Cancel = e.CloseReason = System.Windows.Forms.CloseReason.UserClosing
                                             If e.Cancel Then form.Hide()
                                         End Sub
        End Sub

        Public Sub Add(name As String, control As System.Windows.Forms.Control)
            control.Dock = System.Windows.Forms.DockStyle.Fill
            form.Controls.Add(control)
        End Sub

        Public Property Visible As Boolean
            Get
                Return form.Visible
            End Get
            Set(value As Boolean)
                form.Visible = value
            End Set
        End Property

        Public Property Size As System.Drawing.Size
            Get
                Return form.Size
            End Get
            Set(value As System.Drawing.Size)
                form.Size = value
            End Set
        End Property

        Public Sub Close()
            form.Hide()
        End Sub
    End Class

End Namespace
