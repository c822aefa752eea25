' Part of the Access stand-in (System.Data.OleDb over SQLite): the Jet SQL the add-in sends, rewritten
' where SQLite reads it differently or not at all; Jet's functions as SQLite functions; Jet's column types
' and date text; file names found whatever their case and slashes.

Namespace Global.System.Data.OleDb

    Friend NotInheritable Class JetSql
        Private Const Opt As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
        Private Shared ReadOnly InsertIn As New Regex("^\s*insert\s+into\s+(\[?\w+\]?\s*(\([^)]*\))?)\s*in\s+'((?:[^']|'')*)'\s*(select\b.*)$", Opt)
        Private Shared ReadOnly UpdateTwo As New Regex("^\s*update\s+(\w+)\s*,\s*(\w+)\s+set\s+(.+?)\s+where\s+(.+)$", Opt)
        ' a & b, where a and b are names or function calls: Jet joins them as text, Null as ''.
        Private Const Operand = "(\[[^\]]*\]|\w+(?:\s*\((?>[^()]+|\((?<d>)|\)(?<-d>))*(?(d)(?!))\))?)"
        Private Shared ReadOnly JoinText As New Regex(Operand & "\s*&\s*" & Operand, Opt)
        Private Shared ReadOnly AlterColumn As New Regex("^\s*alter\s+table\s+(\S+)\s+alter\s+column\s+(\S+)\s+(\w+)\s*(?:\(\s*(\d+)\s*\))?\s*$", Opt)

        Shared Sub New()
            For Each fn In {GetType(JCat), GetType(JLeft), GetType(JRight), GetType(JLen), GetType(JIsNumeric), GetType(JInStr), GetType(JCStr), GetType(JCInt), GetType(JCDate), GetType(JAtn), GetType(JSqr)}
                Mono.Data.Sqlite.SqliteFunction.RegisterFunction(fn)
            Next
        End Sub

        ' The path of file whatever the case of its parts; backslashes are separators. Throws if it is missing.
        Friend Shared Function FindFile(file As String) As String
            Dim path = IO.Path.GetFullPath(file.Replace("\"c, "/"c))
            Dim found = "/"
            For Each part In path.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries)
                Dim entries = If(IO.Directory.Exists(found), IO.Directory.GetFileSystemEntries(found), New String() {})
                Dim hit = entries.FirstOrDefault(Function(e) IO.Path.GetFileName(e) = part)
                If hit Is Nothing Then hit = entries.FirstOrDefault(Function(e) String.Equals(IO.Path.GetFileName(e), part, StringComparison.OrdinalIgnoreCase))
                If hit Is Nothing Then Throw New IO.FileNotFoundException("Could not find file '" & file & "'.", file)
                found = hit
            Next
            If Not IO.File.Exists(found) Then Throw New IO.FileNotFoundException("Could not find file '" & file & "'.", file)
            Return found
        End Function

        ' The target file of INSERT INTO t(...) IN 'file' SELECT ..., else Nothing.
        Friend Shared Function InsertInTarget(sql As String) As String
            Dim m = InsertIn.Match(sql)
            Return If(m.Success, m.Groups(3).Value.Replace("''", "'"), Nothing)
        End Function

        Friend Shared Function Translate(sql As String) As String
            Dim m = InsertIn.Match(sql)
            If m.Success Then sql = "insert into jetin." & m.Groups(1).Value & " " & m.Groups(4).Value
            m = UpdateTwo.Match(sql)
            If m.Success Then
                ' update a,b set a.x=b.y where ... -> update a set x=b.y from b where ...
                Dim sets = m.Groups(3).Value.Split(","c)
                Dim target = sets(0).Split("."c)(0).Trim()
                Dim other = If(String.Equals(target, m.Groups(1).Value, StringComparison.OrdinalIgnoreCase), m.Groups(2).Value, m.Groups(1).Value)
                For i = 0 To sets.Length - 1
                    sets(i) = Regex.Replace(sets(i), "^\s*\w+\.", "")
                Next
                sql = "update " & target & " set " & String.Join(",", sets) & " from " & other & " where " & m.Groups(4).Value
            End If
            m = AlterColumn.Match(sql)
            If m.Success Then
                ' SQLite keeps any type in a column: the change is made to the values, as Jet converts them.
                Dim t = m.Groups(1).Value, f = m.Groups(2).Value
                If m.Groups(4).Success Then
                    sql = "update " & t & " set " & f & "=substr(" & f & ",1," & m.Groups(4).Value & ")"
                ElseIf m.Groups(3).Value.ToLower() = "long" Then
                    sql = "update " & t & " set " & f & "=case when trim(" & f & ")='' then null else cast(" & f & " as integer) end"
                Else
                    ' Other types leave the values as they were. In every branch the declared
                    ' column type stays, so ColumnType and a later Fill still type the column by
                    ' its old declaration, where Jet would report the new type.
                    sql = "update " & t & " set " & f & "=" & f
                End If
            End If
            Dim top = Regex.Match(sql, "^\s*select\s+top\s+(\d+)\s", Opt)
            ' Jet's TOP n also returns rows tied with the last one in the ORDER BY, so it can give
            ' more than n rows. LIMIT n never returns more than n.
            If top.Success Then sql = "select " & sql.Substring(top.Length) & " limit " & top.Groups(1).Value
            ' The rest is rewritten outside the quoted literals only.
            Dim n = 0
            Return Regex.Replace(sql, "'(?:[^']|'')*'|[^']+", Function(part)
                                                                  If part.Value.StartsWith("'") Then Return part.Value
                                                                  Dim s = part.Value
                                                                  s = Regex.Replace(s, "^\s*delete\s+\*\s*from\b", "delete from", Opt)
                                                                  s = Regex.Replace(s, "\bleft\s*\(", "jleft(", Opt)
                                                                  s = Regex.Replace(s, "\bright\s*\(", "jright(", Opt)
                                                                  s = Regex.Replace(s, "\bqdh\s*\+\s*zdh\b", "qdh || zdh", Opt)
                                                                  Do While JoinText.IsMatch(s)
                                                                      s = JoinText.Replace(s, "jcat($1,$2)", 1)
                                                                  Loop
                                                                  ' Both sides of such a comparison go through the
                                                                  ' CDate function registered below, which returns
                                                                  ' date text rather than a date, so they compare as
                                                                  ' text. '2000-1-9' then sorts after '2000-1-10',
                                                                  ' which Jet, comparing dates, would not do; equality
                                                                  ' still holds.
                                                                  s = Regex.Replace(s, "([\w\.\[\]]+)\s*=\s*CDate\(", "CDate($1)=CDate(", Opt)
                                                                  Return Regex.Replace(s, "\?", Function(q)
                                                                                                     n += 1
                                                                                                     Return "@p" & (n - 1)
                                                                                                 End Function)
                                                              End Function)
        End Function

        ' Jet names a column that occurs twice in SELECT * FROM a, b by its table: a.qdh and b.qdh.
        Friend Shared Function ColumnNames(r As Data.Common.DbDataReader, sql As String) As String()
            Dim names(r.FieldCount - 1) As String
            For i = 0 To names.Length - 1
                names(i) = r.GetName(i)
            Next
            ' Only a comma list of tables is read here. With a JOIN the FROM part is a single
            ' entry, so two columns of one name keep the same name, where Jet still prefixes them
            ' with their tables.
            Dim from = Regex.Match(sql, "\bfrom\s+(.+?)(\s+where\b|\s+order\b|$)", Opt).Groups(1).Value.Split(","c)
            For i = 0 To names.Length - 1
                Dim name = names(i)
                Dim same = Enumerable.Range(0, names.Length).Where(Function(j) String.Equals(names(j), name, StringComparison.OrdinalIgnoreCase)).ToArray()
                If same.Length > 1 AndAlso same.Length <= from.Length Then
                    For k = 0 To same.Length - 1
                        names(same(k)) = from(k).Trim().Split(" "c).Last() & "." & name
                    Next
                End If
            Next
            Return names
        End Function

        ' The .NET type Jet gives for a declared SQLite column type; Object for expressions.
        Friend Shared Function ColumnType(decl As String) As Type
            decl = If(decl, "").ToUpperInvariant()
            If decl.Contains("INT") Then Return GetType(Integer)
            If decl.Contains("CHAR") OrElse decl.Contains("TEXT") Then Return GetType(String)
            If decl.Contains("REAL") OrElse decl.Contains("DOUB") OrElse decl.Contains("FLOA") Then Return GetType(Double)
            If decl.Contains("DATE") OrElse decl.Contains("TIME") Then Return GetType(Date)
            Return GetType(Object)
        End Function

        ' A stored value in the column's type. Dates are read from their text (Mono.Data.Sqlite reads only ISO dates).
        Friend Shared Function ColumnValue(r As Data.Common.DbDataReader, i As Integer, t As Type) As Object
            If r.IsDBNull(i) Then Return DBNull.Value
            If t Is GetType(Date) Then
                Dim d As Date?
                Try
                    d = ToDate(r.GetString(i))
                Catch ex As InvalidCastException
                    d = ToDate(r.GetDouble(i))
                End Try
                Return If(d.HasValue, CObj(d.Value), DBNull.Value)
            End If
            Dim v = r.GetValue(i)
            If TypeOf v Is Long AndAlso CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue Then v = CInt(v)
            If TypeOf v Is Single Then v = r.GetDouble(i) ' Mono.Data.Sqlite hands REAL columns out as Single
            If t Is GetType(Object) OrElse t Is v.GetType() Then Return v
            Return Convert.ChangeType(v, t)
        End Function

        Private Shared Function ToDate(v As Object) As Date?
            If TypeOf v Is Date Then Return CDate(v)
            If TypeOf v Is String Then
                Dim d As Date
                If Date.TryParse(CStr(v), d) OrElse Date.TryParse(CStr(v), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then Return d
                Return Nothing
            End If
            Return Date.FromOADate(Convert.ToDouble(v))
        End Function

        ' Jet's text for a date (CStr of a Date field), as the add-in compares it: '2000-1-1'.
        Private Shared Function DateText(d As Date) As String
            ' Jet's CStr of a date follows the system's regional short-date format. This text is
            ' always invariant, for instance 2000-1-9, or 2000-1-9 13:05:00 when there is a time
            ' part.
            Return d.ToString(If(d.TimeOfDay.Ticks = 0, "yyyy-M-d", "yyyy-M-d H:mm:ss"), Globalization.CultureInfo.InvariantCulture)
        End Function

        ' An error in a Jet function must not cross SQLite's native frames (under Mono the process then hangs at
        ' exit): the function keeps it and gives Null, and the statement throws it once SQLite has returned.
        <ThreadStatic> Private Shared Failure As System.Exception

        Friend Shared Sub ThrowFailure()
            Dim f = Failure
            Failure = Nothing
            If f IsNot Nothing Then Throw f
        End Sub

        ' Jet's functions. Null in gives Null out.
        Friend MustInherit Class JetFunction
            Inherits Mono.Data.Sqlite.SqliteFunction

            Public Overrides Function Invoke(args() As Object) As Object
                If args.Any(Function(a) a Is Nothing OrElse TypeOf a Is DBNull) Then Return DBNull.Value
                Try
                    Return Run(args)
                Catch ex As System.Exception
                    If Failure Is Nothing Then Failure = ex
                    Return DBNull.Value
                End Try
            End Function

            Protected Overridable Function Run(a() As Object) As Object
                Return Nothing
            End Function
        End Class

        <Mono.Data.Sqlite.SqliteFunction(Name:="jcat", Arguments:=2, FuncType:=Mono.Data.Sqlite.FunctionType.Scalar)>
        Friend Class JCat : Inherits JetFunction
            Public Overrides Function Invoke(args() As Object) As Object
                If args.All(Function(a) TypeOf a Is DBNull) Then Return DBNull.Value
                Return String.Concat(args.Select(Function(a) If(TypeOf a Is DBNull, "", Convert.ToString(a))))
            End Function
        End Class

        <Mono.Data.Sqlite.SqliteFunction(Name:="jleft", Arguments:=2, FuncType:=Mono.Data.Sqlite.FunctionType.Scalar)>
        Friend Class JLeft : Inherits JetFunction
            Protected Overrides Function Run(a() As Object) As Object
                Return Microsoft.VisualBasic.Strings.Left(Convert.ToString(a(0)), Convert.ToInt32(a(1)))
            End Function
        End Class

        <Mono.Data.Sqlite.SqliteFunction(Name:="jright", Arguments:=2, FuncType:=Mono.Data.Sqlite.FunctionType.Scalar)>
        Friend Class JRight : Inherits JetFunction
            Protected Overrides Function Run(a() As Object) As Object
                Return Microsoft.VisualBasic.Strings.Right(Convert.ToString(a(0)), Convert.ToInt32(a(1)))
            End Function
        End Class

        <Mono.Data.Sqlite.SqliteFunction(Name:="len", Arguments:=1, FuncType:=Mono.Data.Sqlite.FunctionType.Scalar)>
        Friend Class JLen : Inherits JetFunction
            Protected Overrides Function Run(a() As Object) As Object
                Return Convert.ToString(a(0)).Length
            End Function
        End Class

        <Mono.Data.Sqlite.SqliteFunction(Name:="IsNumeric", Arguments:=1, FuncType:=Mono.Data.Sqlite.FunctionType.Scalar)>
        Friend Class JIsNumeric : Inherits JetFunction
            Public Overrides Function Invoke(args() As Object) As Object
                Return If(Microsoft.VisualBasic.Information.IsNumeric(args(0)), 1, 0)
            End Function
        End Class

        ' InStr(start, text, find, compare): 0 compares binary, 1 as text.
        <Mono.Data.Sqlite.SqliteFunction(Name:="InStr", Arguments:=4, FuncType:=Mono.Data.Sqlite.FunctionType.Scalar)>
        Friend Class JInStr : Inherits JetFunction
            Protected Overrides Function Run(a() As Object) As Object
                Return Microsoft.VisualBasic.Strings.InStr(Convert.ToInt32(a(0)), Convert.ToString(a(1)), Convert.ToString(a(2)), If(Convert.ToInt32(a(3)) = 0, Microsoft.VisualBasic.CompareMethod.Binary, Microsoft.VisualBasic.CompareMethod.Text))
            End Function
        End Class

        ' CStr of a date held as text gives Jet's date text; anything else its plain text.
        <Mono.Data.Sqlite.SqliteFunction(Name:="CStr", Arguments:=1, FuncType:=Mono.Data.Sqlite.FunctionType.Scalar)>
        Friend Class JCStr : Inherits JetFunction
            Protected Overrides Function Run(a() As Object) As Object
                If TypeOf a(0) Is String AndAlso Not Microsoft.VisualBasic.Information.IsNumeric(a(0)) Then
                    Dim d = ToDate(a(0))
                    If d.HasValue Then Return DateText(d.Value)
                End If
                Return Convert.ToString(a(0))
            End Function
        End Class

        ' Jet's CInt is a 16-bit Integer, rounding half to even.
        <Mono.Data.Sqlite.SqliteFunction(Name:="CInt", Arguments:=1, FuncType:=Mono.Data.Sqlite.FunctionType.Scalar)>
        Friend Class JCInt : Inherits JetFunction
            Protected Overrides Function Run(a() As Object) As Object
                ' A value outside -32768 to 32767 overflows as in Jet, but the caller gets .NET's
                ' OverflowException once the statement ends, where Jet raises an OleDbException.
                Return CLng(Microsoft.VisualBasic.CompilerServices.Conversions.ToShort(a(0)))
            End Function
        End Class

        <Mono.Data.Sqlite.SqliteFunction(Name:="CDate", Arguments:=1, FuncType:=Mono.Data.Sqlite.FunctionType.Scalar)>
        Friend Class JCDate : Inherits JetFunction
            Protected Overrides Function Run(a() As Object) As Object
                Dim d = ToDate(a(0))
                If Not d.HasValue Then Throw New InvalidCastException("Data type mismatch in criteria expression.")
                Return DateText(d.Value)
            End Function
        End Class

        <Mono.Data.Sqlite.SqliteFunction(Name:="Atn", Arguments:=1, FuncType:=Mono.Data.Sqlite.FunctionType.Scalar)>
        Friend Class JAtn : Inherits JetFunction
            Protected Overrides Function Run(a() As Object) As Object
                Return Math.Atan(Convert.ToDouble(a(0)))
            End Function
        End Class

        <Mono.Data.Sqlite.SqliteFunction(Name:="sqr", Arguments:=1, FuncType:=Mono.Data.Sqlite.FunctionType.Scalar)>
        Friend Class JSqr : Inherits JetFunction
            Protected Overrides Function Run(a() As Object) As Object
                Return Math.Sqrt(Convert.ToDouble(a(0)))
            End Function
        End Class
    End Class

End Namespace
