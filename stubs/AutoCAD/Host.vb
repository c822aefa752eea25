' Part of the AutoCAD stand-in (host program): stands in for AutoCAD's command line. acad.exe <add-in.dll>
' loads the add-in as NETLOAD does (its <CommandMethod>s, its IExtensionApplication), then runs the typed lines
' as commands. Modal forms shown while the add-in's code runs are printed and answered from the input lines
' (or by DialogHandler in tests); lines that start with "@" reach the open palettes and modeless forms (see Act).

Namespace AcadStandIn

    Public Module Host
        Public Input As IO.TextReader = Console.In
        Public Output As IO.TextWriter = Console.Out
        ' When set, gets every modal form first; True means it answered (and closed) the form.
        Public DialogHandler As Func(Of Form, Boolean)

        Private ReadOnly Commands As New Dictionary(Of String, Reflection.MethodInfo)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly Apps As New List(Of IExtensionApplication)
        Private ReadOnly Loaded As New HashSet(Of Reflection.Assembly)
        Private ReadOnly Queue As New Text.StringBuilder()
        Private ReadOnly Answering As New HashSet(Of Form)
        Private quitting As Boolean
        ' AutoCAD's own commands that the add-in sends; the stand-in does not rebuild them.
        Private ReadOnly AcadCommands As New HashSet(Of String)({"ZOOM", "Z", "TRIM", "ERASE", "COPYBASE", "PASTECLIP", "PASTEORIG", "SCALE", "AI_SELALL"}, StringComparer.OrdinalIgnoreCase)

        <STAThread>
        Public Sub Main(args As String())
            If args.Length = 0 Then
                Output.WriteLine("usage: acad.exe <add-in.dll>")
                Return
            End If
            Load(args(0))
            Do
                Dim line = ReadLine()
                If line Is Nothing Then
                    Quit()
                    Exit Do
                End If
                RunLine(line)
            Loop Until quitting
        End Sub

        ' Like NETLOAD, the add-in's own folder is searched for the assemblies it needs.
        Public Sub Load(addinPath As String)
            ' Mono's file dialogs fall back to the desktop folder, which a Windows session always has.
            IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop))
            Dim dir = IO.Path.GetDirectoryName(IO.Path.GetFullPath(addinPath))
            AddHandler AppDomain.CurrentDomain.AssemblyResolve,
                Function(s, e)
                    Dim f = IO.Path.Combine(dir, New Reflection.AssemblyName(e.Name).Name & ".dll")
                    Return If(IO.File.Exists(f), Reflection.Assembly.LoadFrom(f), Nothing)
                End Function
            Load(Reflection.Assembly.LoadFrom(addinPath))
        End Sub

        ' Registers the assembly's commands, then creates its IExtensionApplication class and calls Initialize.
        Public Sub Load(asm As Reflection.Assembly)
            If Not Loaded.Add(asm) Then Return
            Dim types As Type()
            Try
                types = asm.GetTypes()
            Catch ex As Reflection.ReflectionTypeLoadException
                types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
            End Try
            Const all = Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.DeclaredOnly
            For Each t In types
                For Each m In t.GetMethods(all)
                    For Each a As CommandMethodAttribute In m.GetCustomAttributes(GetType(CommandMethodAttribute), False)
                        Commands(a.GlobalName) = m
                    Next
                Next
            Next
            For Each t In types.Where(Function(x) x.IsClass AndAlso Not x.IsAbstract AndAlso GetType(IExtensionApplication).IsAssignableFrom(x))
                Execute(Sub()
                            Dim app = CType(Activator.CreateInstance(t, True), IExtensionApplication)
                            Apps.Add(app)
                            app.Initialize()
                        End Sub)
            Next
            Drain()
        End Sub

        ' Runs the commands of one typed line, then what they queued with SendStringToExecute / SendCommand.
        Public Sub RunLine(line As String)
            quitting = False
            Run(line)
            Drain()
        End Sub

        Public Sub Enqueue(text As String)
            Queue.Append(text)
        End Sub

        ' Calls Terminate, as AutoCAD does when it quits.
        Public Sub Quit()
            quitting = True
            For Each a In Apps
                Execute(AddressOf a.Terminate)
            Next
        End Sub

        ' Runs add-in code as a command runs: modal forms are answered, an exception is printed.
        Public Sub Execute(action As Action)
            Dim watcher = Watch()
            Try
                action()
            Catch ex As Reflection.TargetInvocationException When ex.InnerException IsNot Nothing
                Output.WriteLine("[Exception] " & ex.InnerException.ToString())
            Catch ex As System.Exception
                Output.WriteLine("[Exception] " & ex.ToString())
            Finally
                watcher.Dispose()
            End Try
        End Sub

        ' Shows a prompt and reads its answer; Nothing when cancelled (empty line, *Cancel*, end of input).
        Public Function Ask(prompt As String) As String
            Output.WriteLine(If(prompt, "").Trim())
            Dim s = ReadLine()
            If s Is Nothing OrElse s.Trim() = "" OrElse s.Trim().ToUpper() = "*CANCEL*" Then Return Nothing
            Return s
        End Function

        ' Reads the next typed line off this thread and pumps window messages meanwhile, so that open forms
        ' paint and stay live while the command line waits, as in AutoCAD.
        Private Function ReadLine() As String
            Dim t = Threading.Tasks.Task.Run(Function() Input.ReadLine())
            Do Until t.Wait(20)
                Application.DoEvents()
            Loop
            Return t.Result
        End Function

        Private Sub Drain()
            Do While Queue.Length > 0 AndAlso Not quitting
                Dim s = Queue.ToString()
                Queue.Clear()
                Run(s)
            Loop
        End Sub

        ' Space and Enter end a word, as on AutoCAD's command line; "_" and "." before a name are dropped.
        ' A line that starts with "@" acts on an open form or palette (see Act).
        Private Sub Run(text As String)
            If text.TrimStart().StartsWith("@") Then
                Execute(Sub() Act(text.Trim()))
                Return
            End If
            Dim words = text.Split({" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            Dim i = 0
            Do While i < words.Length AndAlso Not quitting
                Dim name = CommandName(words(i))
                i += 1
                If Commands.ContainsKey(name) Then
                    RunCommand(name)
                ElseIf name.ToUpper() = "SAVEAS" Then
                    SaveAs(String.Join(" ", words.Skip(i)))
                    Exit Do
                ElseIf name.ToUpper() = "QUIT" Then
                    Quit()
                ElseIf name.ToUpper() = "CLAYER" Then
                    Dim layer = If(i < words.Length, words(i), Ask("Enter new value for CLAYER"))
                    i += 1
                    If layer IsNot Nothing Then Execute(Sub() SetLayer(layer.Trim()))
                ElseIf AcadCommands.Contains(name) Then
                    Dim args As New List(Of String)
                    Do While i < words.Length AndAlso Not IsCommand(words(i))
                        args.Add(words(i))
                        i += 1
                    Loop
                    Output.WriteLine(("[AutoCAD command not rebuilt] " & name.ToUpper() & " " & String.Join(" ", args)).Trim())
                Else
                    Output.WriteLine("Unknown command """ & name.ToUpper() & """.")
                End If
            Loop
        End Sub

        Private Function CommandName(word As String) As String
            Return word.TrimStart("_"c, "."c)
        End Function

        Private Function IsCommand(word As String) As Boolean
            Dim n = CommandName(word)
            Return Commands.ContainsKey(n) OrElse AcadCommands.Contains(n) OrElse n.ToUpper() = "SAVEAS" OrElse n.ToUpper() = "QUIT"
        End Function

        ' AutoCAD makes one instance of a command's class per document, on the command's first use there.
        Private Sub RunCommand(name As String)
            Dim m = Commands(name)
            Dim doc = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
            Output.WriteLine("Command: " & name)
            Execute(Sub()
                        Dim target As Object = Nothing
                        If Not m.IsStatic AndAlso Not doc.CommandObjects.TryGetValue(m.DeclaringType, target) Then
                            target = Activator.CreateInstance(m.DeclaringType, True)
                            doc.CommandObjects(m.DeclaringType) = target
                        End If
                        m.Invoke(target, Nothing)
                    End Sub)
        End Sub

        Private Sub SaveAs(path As String)
            If path = "" Then path = Ask("File name")
            If path Is Nothing Then Return
            Dim doc = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
            Execute(Sub()
                        doc.Database.SaveAs(path.Trim(), Autodesk.AutoCAD.DatabaseServices.DwgVersion.AC1027)
                        doc.Rename(path.Trim())
                        Output.WriteLine("Saved " & path.Trim())
                    End Sub)
        End Sub

        ' The system variable CLAYER: an existing layer becomes the current one.
        Private Sub SetLayer(name As String)
            Dim db = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
            If db.Layers.Has(name) Then db.Clayer = db.Layers(name) Else Output.WriteLine("No layer " & name)
        End Sub

        ' Does to an open form or palette control what a user's mouse and keys do: @click FORM/NAME, @set FORM/NAME=VALUE,
        ' @prop FORM/PROPERTY=VALUE, @dots FORM/PROPERTY, @dblclick FORM/LIST=ITEM, @rclick FORM/LIST=ITEM, @close FORM.
        Private Sub Act(line As String)
            Dim verb = line.Split(" "c)(0).ToUpper()
            Dim rest = line.Substring(verb.Length).Trim()
            Dim eq = rest.IndexOf("="c)
            Dim value = If(eq < 0, "", rest.Substring(eq + 1))
            If eq >= 0 Then rest = rest.Substring(0, eq)
            Dim formName = rest.Split("/"c)(0)
            Dim name = rest.Substring(Math.Min(formName.Length + 1, rest.Length))
            Dim root = Window(formName)
            Dim target As Object = root
            If root Is Nothing Then
                Output.WriteLine("No open form " & formName)
                Return
            ElseIf verb = "@CLICK" Then
                target = Items(root).FirstOrDefault(Function(x) x.Name = name OrElse x.Text = name)
            ElseIf verb = "@PROP" OrElse verb = "@DOTS" Then
                target = All(root).OfType(Of PropertyGrid)().Select(Function(g) CType(Field(g, "root_grid_item"), GridItem)).Where(Function(g) g IsNot Nothing).
                    SelectMany(AddressOf GridItems).FirstOrDefault(Function(g) g.PropertyDescriptor IsNot Nothing AndAlso (g.PropertyDescriptor.Name = name OrElse g.Label = name))
            ElseIf verb = "@SET" OrElse verb = "@DBLCLICK" OrElse verb = "@RCLICK" Then
                target = If(Find(root, name), Items(root).OfType(Of ToolStripControlHost)().FirstOrDefault(Function(h) h.Name = name)?.Control)
            End If
            If target Is Nothing Then
                Output.WriteLine("No control " & name)
            ElseIf verb = "@CLOSE" Then
                root.FindForm().Close()
            ElseIf verb = "@CLICK" Then
                If TypeOf target Is ToolStripSplitButton Then target.PerformButtonClick() Else target.PerformClick()
            ElseIf verb = "@SET" Then
                SetValue(target, value)
                If TypeOf target Is ComboBox Then Raise(target, "OnSelectionChangeCommitted", EventArgs.Empty)
            ElseIf verb = "@PROP" Then
                Dim err As String = Nothing
                If Not target.SetValue(value, err) Then Output.WriteLine(If(err, name & " is read-only"))
            ElseIf verb = "@DOTS" Then
                target.EditValue(Field(Field(target, "property_grid"), "property_grid_view"))
            ElseIf verb = "@DBLCLICK" OrElse verb = "@RCLICK" Then
                SetValue(target, value)
                If target.SelectedIndex < 0 Then
                    Output.WriteLine("No item " & value)
                    Return
                End If
                Dim r As Drawing.Rectangle = target.GetItemRectangle(target.SelectedIndex)
                Dim e As New MouseEventArgs(If(verb = "@RCLICK", MouseButtons.Right, MouseButtons.Left), If(verb = "@RCLICK", 1, 2), r.X + r.Width \ 2, r.Y + r.Height \ 2, 0)
                If verb = "@RCLICK" Then Raise(target, "OnMouseDown", e) Else Raise(target, "OnDoubleClick", e)
            Else
                Output.WriteLine("Unknown command """ & verb & """.")
            End If
        End Sub

        ' An open form by Name or Text, else a control on an open palette by Name or type name.
        Private Function Window(name As String) As Control
            Dim forms = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).ToList()
            Return If(forms.LastOrDefault(Function(f) f.Name = name OrElse f.Text = name), forms.SelectMany(Function(f) f.Controls.Cast(Of Control)()).LastOrDefault(Function(c) c.Name = name OrElse c.GetType().Name = name))
        End Function

        Private Function All(parent As Control) As IEnumerable(Of Control)
            Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(All(c)))
        End Function

        ' The buttons of a form or palette control, and the tool-strip items (tool bars, drop-downs, context menus) its
        ' designer declares.
        Private Function Items(root As Control) As IEnumerable(Of Object)
            Return All(root).OfType(Of Button)().Cast(Of Object)().Concat({root}.Concat(All(root)).SelectMany(Function(c) c.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Select(Function(fi) fi.GetValue(c))).OfType(Of ToolStripItem)())
        End Function

        ' The rows of a property grid below item: its categories and their properties (Mono's GridEntry, the context the
        ' grid gives converters and editors).
        Private Function GridItems(item As GridItem) As IEnumerable(Of GridItem)
            Return item.GridItems.Cast(Of GridItem)().SelectMany(Function(g) {g}.Concat(GridItems(g)))
        End Function

        ' Raises a control's event through its protected On... method, as the control does for a user's action.
        Private Sub Raise(c As Control, method As String, e As EventArgs)
            c.GetType().GetMethod(method, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(c, {e})
        End Sub

        ' A timer on this thread ticks inside the message loop of any modal form and answers the topmost one;
        ' while it does, a fresh timer watches for forms that the answer opens in turn.
        Private Function Watch() As Timer
            Dim t As New Timer() With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   Dim f = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) x.Modal AndAlso x.Visible AndAlso Not Answering.Contains(x))
                                   If f Is Nothing Then Return
                                   t.Stop()
                                   Answering.Add(f)
                                   Dim inner = Watch()
                                   Try
                                       Answer(f)
                                   Catch ex As System.Exception
                                       Output.WriteLine("[Exception] " & ex.ToString())
                                   Finally
                                       inner.Dispose()
                                       Answering.Remove(f)
                                       t.Start()
                                   End Try
                               End Sub
            t.Start()
            Return t
        End Function

        Private Sub Answer(f As Form)
            Dim text = MessageText(f)
            If text IsNot Nothing Then Output.WriteLine("[MsgBox] " & text)
            Dim fd = FileDialogOf(f)
            If fd IsNot Nothing Then Output.WriteLine("[FileDialog] " & fd.Title & " (" & fd.Filter & ")")
            If DialogHandler IsNot Nothing AndAlso DialogHandler(f) Then Return
            Answer(f, Function() Input.ReadLine())
        End Sub

        ' The text of a message box; Nothing for any other form.
        Public Function MessageText(f As Form) As String
            Return TryCast(Field(f, "msgbox_text"), String)
        End Function

        ' The Open/Save file dialog that Mono shows in form f; Nothing for any other form.
        Public Function FileDialogOf(f As Form) As FileDialog
            Return TryCast(Field(f, "owner"), FileDialog)
        End Function

        ' A message box takes a button word (an empty line, or any line when it has one button: its first
        ' button); a file dialog takes a path (empty: Cancel), typed into it before its accept button is pressed;
        ' other forms take ControlName=value lines, then a button name, or OK / Cancel (Enter / Esc: the form's
        ' accept / cancel button, else that dialog result; an empty line or the end of input is Cancel).
        Private Sub Answer(f As Form, read As Func(Of String))
            If MessageText(f) IsNot Nothing Then
                Dim buttons = CType(Field(f, "buttons"), Button()).Where(Function(b) b IsNot Nothing).ToArray()
                Dim choices = "[" & String.Join("/", buttons.Select(Function(b) b.Text)) & "]"
                If buttons.Length > 1 Then Output.WriteLine(choices)
                Do
                    Dim a = If(read(), "").Trim()
                    Dim b = If(a = "" OrElse buttons.Length = 1, buttons(0), buttons.FirstOrDefault(Function(x) x.Text.Replace("&", "").Equals(a, StringComparison.OrdinalIgnoreCase)))
                    If b IsNot Nothing Then
                        b.PerformClick()
                        Return
                    End If
                    Output.WriteLine(choices)
                Loop
            End If
            Dim fd = FileDialogOf(f)
            If fd IsNot Nothing Then
                Dim path = If(read(), "").Trim()
                If path = "" Then
                    CType(Field(fd, "cancelButton"), Button).PerformClick()
                Else
                    CType(Field(fd, "fileNameComboBox"), ComboBox).Text = path
                    CType(Field(fd, "openSaveButton"), Button).PerformClick()
                End If
                Return
            End If
            Output.WriteLine("[Form] " & f.Name & " """ & f.Text & """")
            For Each c In Inputs(f)
                Output.WriteLine("  " & c.Name & " " & c.GetType().Name & If(TypeOf c Is Button, " """ & c.Text & """", "=" & Value(c)))
            Next
            Do
                Dim a = read()
                If a Is Nothing Then
                    f.DialogResult = DialogResult.Cancel
                    Return
                End If
                a = a.Trim()
                Dim eq = a.IndexOf("="c)
                Dim c = If(eq > 0, Find(f, a.Substring(0, eq)), Find(f, a))
                If eq > 0 AndAlso c IsNot Nothing Then
                    Try
                        SetValue(c, a.Substring(eq + 1))
                    Catch ex As System.Exception
                        Output.WriteLine(ex.Message)
                    End Try
                ElseIf TypeOf c Is Button Then
                    CType(c, Button).PerformClick()
                    Return
                ElseIf a.ToUpper() = "OK" Then
                    If f.AcceptButton IsNot Nothing Then f.AcceptButton.PerformClick() Else f.DialogResult = DialogResult.OK
                    Return
                ElseIf a = "" OrElse a.ToUpper() = "CANCEL" Then
                    If f.CancelButton IsNot Nothing Then f.CancelButton.PerformClick() Else f.DialogResult = DialogResult.Cancel
                    Return
                Else
                    Output.WriteLine("No control " & a)
                End If
            Loop
        End Sub

        Private Function Field(o As Object, name As String) As Object
            Dim t = o.GetType()
            Do While t IsNot Nothing
                Dim fi = t.GetField(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                If fi IsNot Nothing Then Return fi.GetValue(o)
                t = t.BaseType
            Loop
            Return Nothing
        End Function

        ' An unnamed control (as in InputBox) goes by its type name, e.g. TextBox=3.
        Private Function Find(f As Control, name As String) As Control
            If name = "" Then Return Nothing
            Return If(f.Controls.Find(name, True).FirstOrDefault(), Inputs(f).FirstOrDefault(Function(c) c.Name = "" AndAlso c.GetType().Name.Equals(name, StringComparison.OrdinalIgnoreCase)))
        End Function

        Private Function Inputs(parent As Control) As IEnumerable(Of Control)
            Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) If(TypeOf c Is TextBoxBase OrElse TypeOf c Is ListControl OrElse TypeOf c Is ButtonBase OrElse TypeOf c Is NumericUpDown OrElse TypeOf c Is DateTimePicker, {c}, Inputs(c)))
        End Function

        Private Function Value(c As Control) As String
            If TypeOf c Is CheckBox Then Return CStr(CType(c, CheckBox).Checked)
            If TypeOf c Is RadioButton Then Return CStr(CType(c, RadioButton).Checked)
            If TypeOf c Is ListBox Then Return """" & CType(c, ListBox).Text & """ (" & CType(c, ListBox).Items.Count & " items)"
            If TypeOf c Is ComboBox Then Return """" & c.Text & """ (" & CType(c, ComboBox).Items.Count & " items)"
            Return """" & c.Text & """"
        End Function

        Private Sub SetValue(c As Control, v As String)
            Dim yes = {"1", "TRUE", "YES", "Y"}.Contains(v.Trim().ToUpper())
            If TypeOf c Is CheckBox Then
                CType(c, CheckBox).Checked = yes
            ElseIf TypeOf c Is RadioButton Then
                CType(c, RadioButton).Checked = yes
            ElseIf TypeOf c Is NumericUpDown Then
                CType(c, NumericUpDown).Value = CDec(v)
            ElseIf TypeOf c Is DateTimePicker Then
                CType(c, DateTimePicker).Value = CDate(v)
            ElseIf TypeOf c Is ListBox Then
                CType(c, ListBox).SelectedIndex = CType(c, ListBox).FindStringExact(v)
            ElseIf TypeOf c Is ComboBox AndAlso CType(c, ComboBox).FindStringExact(v) >= 0 Then
                CType(c, ComboBox).SelectedIndex = CType(c, ComboBox).FindStringExact(v)
            Else
                c.Text = v
            End If
        End Sub
    End Module

End Namespace
