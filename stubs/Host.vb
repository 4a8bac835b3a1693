' Plain stand-in for AutoCAD's command line, written for this project (no AutoCAD code): loads the plug-in,
' runs typed commands, prints the drawing (DUMP) and lets typed lines drive modal dialogs.
Public Module Host
    Friend Inp As IO.TextReader = Console.In
    Friend Outp As IO.TextWriter = Console.Out
    Private ReadOnly Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

    <STAThread>
    Public Sub Main(args As String())
        Environment.ExitCode = Run(args(0), Console.In, Console.Out)
    End Sub

    ''' <summary>
    ''' Runs the typed lines on a new drawing, or on the given application's drawing as it is.
    ''' </summary>
    Public Function Run(pluginPath As String, input As IO.TextReader, output As IO.TextWriter, Optional app As AcadApplication = Nothing) As Integer
        Inp = input : Outp = output
        If app Is Nothing Then app = New AcadApplication
        Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication = app
        Dim exts As New List(Of IExtensionApplication), insts As New Dictionary(Of Type, Object)
        Dim cmds As New Dictionary(Of String, MethodInfo)
        For Each t In Assembly.LoadFrom(IO.Path.GetFullPath(pluginPath)).GetTypes()
            If t.IsClass AndAlso Not t.IsAbstract AndAlso GetType(IExtensionApplication).IsAssignableFrom(t) Then
                insts(t) = Activator.CreateInstance(t) : exts.Add(insts(t))
            End If
            For Each m In t.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
                For Each a As CommandMethodAttribute In m.GetCustomAttributes(GetType(CommandMethodAttribute), False)
                    cmds(a.GlobalName.ToUpperInvariant()) = m
                Next
            Next
        Next
        ' Ticks only while a modal loop runs, i.e. while a dialog or message box is shown.
        Dim tm As New Timer With {.Interval = 50}
        AddHandler tm.Tick, AddressOf Tick
        tm.Start()
        For Each e In exts : Guard(Sub() e.Initialize()) : Next
        Do
            Outp.Write("Command: ")
            Dim line = Inp.ReadLine()
            If line Is Nothing Then Outp.WriteLine() : Exit Do
            Outp.WriteLine(line)
            Dim c = line.Trim().ToUpperInvariant()
            ' QUIT only leaves the loop, so each extension's Terminate runs; nothing is saved and
            ' no prompt is shown.
            If c = "QUIT" Then Exit Do
            If c = "DUMP" Then
                Guard(Sub() Dump(app))
            ElseIf cmds.ContainsKey(c) Then
                Dim m = cmds(c), o As Object = Nothing
                If Not m.IsStatic AndAlso Not insts.TryGetValue(m.DeclaringType, o) Then
                    o = Activator.CreateInstance(m.DeclaringType) : insts(m.DeclaringType) = o
                End If
                Guard(Sub() m.Invoke(o, Nothing))
            ElseIf c <> "" Then
                Outp.WriteLine("Unknown command """ & line.Trim() & """.")
            End If
        Loop
        For Each e In exts : Guard(Sub() e.Terminate()) : Next
        tm.Dispose()
        Return 0
    End Function

    Private Sub Guard(a As Action)
        Try
            a()
        Catch ex As Exception
            If TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing Then ex = ex.InnerException
            Outp.WriteLine("Error: " & ex.Message)
        End Try
    End Sub

    ' Applies the next input line to the topmost modal form; does nothing when none is shown.
    Private Sub Tick(sender As Object, e As EventArgs)
        Dim f As Form = Nothing
        For Each o As Form In System.Windows.Forms.Application.OpenForms
            If o.Visible AndAlso o.Modal Then f = o
        Next
        If f Is Nothing Then Return
        Dim tm = CType(sender, Timer), box = f.GetType().Name = "MessageBoxForm"
        ' Mono's message box is a Form keeping its text in a private field.
        If box Then Outp.WriteLine("MSGBOX: " & CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
        ' Mono never re-enters a busy timer, so the line is applied after this handler returns: a dialog it
        ' opens then runs its own modal loop, where the restarted timer ticks again.
        tm.Stop()
        Dim s = Inp.ReadLine()
        f.BeginInvoke(New Action(Sub()
                                     tm.Start()
                                     If s Is Nothing Then f.DialogResult = DialogResult.Cancel Else Guard(Sub() Apply(f, s.Trim(), box))
                                 End Sub))
    End Sub

    Private Sub Apply(f As Form, s As String, box As Boolean)
        If box Then
            Dim r As DialogResult
            ' Any other line takes the box's default button.
            If [Enum].TryParse(s, True, r) AndAlso r <> DialogResult.None Then f.DialogResult = r Else f.AcceptButton.PerformClick()
        ElseIf s = "?" Then
            Outp.WriteLine("DIALOG """ & f.Text & """")
            Show(f, "  ")
        Else
            Dim k = s.IndexOf("="c), n = If(k < 0, s, s.Substring(0, k)).Trim(), c = f.Controls.Find(n, True)
            If c.Length = 0 Then Outp.WriteLine("No control " & n) : Return
            Dim x As Object = c(0), v = s.Substring(k + 1)
            ' The driven control takes the focus, as a click or typing would, so a box left behind gets its Leave.
            If c(0).CanSelect Then f.ActiveControl = c(0)
            If k < 0 Then
                If TypeOf x Is Button Then x.PerformClick() Else x.Checked = True
            ElseIf TypeOf x Is CheckBox OrElse TypeOf x Is RadioButton Then
                x.Checked = (v = "1")
            ElseIf TypeOf x Is ListControl AndAlso v.StartsWith("#") Then
                x.SelectedIndex = CInt(v.Substring(1))
            Else
                x.Text = v
            End If
        End If
    End Sub

    Private Sub Show(p As Control, ind As String)
        For Each c As Control In p.Controls
            Dim x As Object = c
            Dim s = ind & c.Name & ": " & c.GetType().Name & " """ & c.Text & """ " & If(c.Enabled, "enabled", "disabled") & If(c.Visible, " visible", " hidden")
            If TypeOf c Is CheckBox OrElse TypeOf c Is RadioButton Then s &= If(x.Checked, " checked", " unchecked")
            If TypeOf c Is ListControl Then
                s &= " index=" & x.SelectedIndex & " items:"
                For Each i In x.Items : s &= " """ & CType(c, ListControl).GetItemText(i) & """" : Next
            End If
            Outp.WriteLine(s)
            Show(c, ind & "  ")
        Next
    End Sub

    Private Function Num(v As Double) As String
        Dim s = Math.Round(v, 3).ToString("0.###", Inv)
        Return If(s = "-0", "0", s)
    End Function

    Private Function Pt(p As Object) As String
        Return "(" & Num(p(0)) & "," & Num(p(1)) & "," & Num(p(2)) & ")"
    End Function

    Private Function TV(o As Object) As String
        If o Is Nothing Then Return "Nothing"
        Return o.GetType().Name & ":" & If(TypeOf o Is Double OrElse TypeOf o Is Single, Num(o), Convert.ToString(o, Inv))
    End Function

    Private Sub DumpMenu(g As String, p As AcadPopupMenu)
        For Each i As AcadPopupMenuItem In p
            If i.Type = AcMenuItemType.acMenuSeparator Then Continue For
            Outp.WriteLine("MENU " & g & "/" & p.Name & ": " & i.TagString & " """ & i.Label & """ " & If(i.Enable, "enabled", "disabled") & If(i.Check, " checked", ""))
            If i.Type = AcMenuItemType.acMenuSubMenu Then DumpMenu(g, i.SubMenu)
        Next
    End Sub

    Private Sub Dump(app As AcadApplication)
        Dim d = app.ActiveDocument
        For Each l As AcadLayer In d.Layers : Outp.WriteLine("LAYER " & l.Name) : Next
        For Each dc As AcadDictionary In d.Dictionaries
            Outp.WriteLine("DICT " & dc.Name)
            For Each r As AcadXRecord In dc
                Dim t As Object = Nothing, v As Object = Nothing
                r.GetXRecordData(t, v)
                Outp.WriteLine("XREC " & dc.Name & "/" & r.Name & ": " & If(v Is Nothing, "", String.Join(" | ", CType(v, Object()).Select(Function(o) TV(o)))))
            Next
        Next
        For Each g As AcadMenuGroup In app.MenuGroups
            For Each p As AcadPopupMenu In g.Menus : DumpMenu(g.Name, p) : Next
            For Each tb As AcadToolbar In g.Toolbars
                For Each i As AcadToolbarItem In tb
                    Dim sm = "", lg = ""
                    i.GetBitmaps(sm, lg)
                    Outp.WriteLine("TOOLBAR " & tb.Name & ": " & i.TagString & " """ & i.Name & """ " & sm)
                Next
            Next
        Next
        For Each e As AcadEntity In d.ModelSpace
            Dim s = "ENT " & e.ObjectName & " layer=" & e.Layer
            If TypeOf e Is AcadBlockReference Then
                Dim b = CType(e, AcadBlockReference)
                s &= " name=" & b.Name & " at=" & Pt(b.InsertionPoint) & " rot=" & Num(b.Rotation * 180 / Math.PI) & " scale=(" & Num(b.XScaleFactor) & "," & Num(b.YScaleFactor) & "," & Num(b.ZScaleFactor) & ") normal=" & Pt(b.Normal) & " attrs:"
                For Each a As AcadAttributeReference In b.GetAttributes() : s &= " " & a.TagString & "=" & a.TextString : Next
            ElseIf TypeOf e Is Acad3DSolid Then
                Dim lo As Object = Nothing, hi As Object = Nothing
                e.GetBoundingBox(lo, hi)
                s &= " centroid=" & Pt(CType(e, Acad3DSolid).Centroid) & " size=(" & Num(hi(0) - lo(0)) & "," & Num(hi(1) - lo(1)) & "," & Num(hi(2) - lo(2)) & ") color=" & e.Color
            ElseIf TypeOf e Is AcadAttribute Then
                Dim a = CType(e, AcadAttribute)
                s &= " tag=" & a.TagString & " text=" & a.TextString & " at=" & Pt(a.InsertionPoint)
            End If
            Outp.WriteLine(s)
        Next
    End Sub
End Module
