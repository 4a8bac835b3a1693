Module Helpers

    ''' <summary>
    ''' DlgVar carries data into and out of the dialogs. DlgRet is 1 for OK, 2 for cancel or a
    ''' failed load, 3 when closed and 5 for the modular tap-off button.
    ''' </summary>
    Public DlgVar As Object
    Public DlgRet As Short
    ''' <summary>
    ''' The plug-in's folder, with a trailing separator, and its menu group.
    ''' </summary>
    Public CanCADdir As String
    Public CanCADmg As AcadMenuGroup

    Private ItemData As New Dictionary(Of Object, Object())

    Public Function ThisDrawing() As AcadDocument
        ThisDrawing = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.ActiveDocument
    End Function

#Region " INI files "
    Public Function GetParam(ByVal file As String, ByVal section As String, ByVal key As String) As String
        Dim lines() As String = ReadIni(file)
        Dim i As Integer = FindKey(lines, section, key, 0)
        GetParam = ""
        If i >= 0 Then GetParam = Mid(lines(i), InStr(lines(i), "=") + 1).Trim()
    End Function

    Public Sub SaveParam(ByVal file As String, ByVal section As String, ByVal key As String, ByVal value As String)
        Dim lines As New List(Of String)(ReadIni(file))
        Dim sec As Integer
        Dim i As Integer = FindKey(lines.ToArray(), section, key, sec)
        If i >= 0 Then
            lines(i) = key & "=" & value
        ElseIf sec >= 0 Then
            lines.Insert(sec + 1, key & "=" & value)
        Else
            lines.Add("[" & section & "]")
            lines.Add(key & "=" & value)
        End If
        IO.File.WriteAllLines(CanCADdir & file, lines)
    End Sub

    Private Function ReadIni(ByVal file As String) As String()
        If Not IO.File.Exists(CanCADdir & file) Then Return New String() {}
        ReadIni = IO.File.ReadAllLines(CanCADdir & file)
    End Function

    ''' <summary>
    ''' Index of the key's line within the section, or -1. sec gets the section's header line, or -1.
    ''' </summary>
    Private Function FindKey(ByVal lines() As String, ByVal section As String, ByVal key As String, ByRef sec As Integer) As Integer
        Dim i As Integer, s As String, inSec As Boolean
        sec = -1
        For i = 0 To UBound(lines)
            s = lines(i).Trim()
            If s.StartsWith("[") Then
                inSec = (StrComp(s, "[" & section & "]", CompareMethod.Text) = 0)
                If inSec Then sec = i
            ElseIf inSec And InStr(s, "=") > 1 Then
                If StrComp(Left(s, InStr(s, "=") - 1).Trim(), key, CompareMethod.Text) = 0 Then Return i
            End If
        Next
        FindKey = -1
    End Function
#End Region

#Region " Records in the drawing "
    ''' <summary>
    ''' 0 when found, with xrec the stored array; 3 when the group or the record is missing.
    ''' </summary>
    Public Function GetXRecord(ByVal group As String, ByVal name As String, ByRef xrec As Object) As Short
        Dim rec As AcadXRecord = FindXRecord(group, name)
        If rec Is Nothing Then Return 3
        Dim types As Object = Nothing
        rec.GetXRecordData(types, xrec)
        GetXRecord = 0
    End Function

    ''' <summary>
    ''' 0 when added, 2 when the name is taken. The group is created on first use.
    ''' </summary>
    Public Function AddXRecord(ByVal group As String, ByVal name As String, ByVal xrec As Object) As Short
        If FindXRecord(group, name) IsNot Nothing Then Return 2
        StoreXRecord(ThisDrawing().Dictionaries.Add(group).AddXRecord(name), xrec)
        AddXRecord = 0
    End Function

    ''' <summary>
    ''' Stores xrec under the name in xrec(0), so a changed xrec(0) renames the record. 2 when that
    ''' name is taken by another record, 3 when the record is missing.
    ''' </summary>
    Public Function ModifyXRecord(ByVal group As String, ByVal name As String, ByVal xrec As Object) As Short
        Dim rec As AcadXRecord = FindXRecord(group, name)
        If rec Is Nothing Then Return 3
        Dim newName As String = xrec(0)
        If StrComp(newName, name, CompareMethod.Text) <> 0 Then
            If FindXRecord(group, newName) IsNot Nothing Then Return 2
            ThisDrawing().Dictionaries.Item(group).Rename(rec.Name, newName)
        End If
        StoreXRecord(rec, xrec)
        ModifyXRecord = 0
    End Function

    ''' <summary>
    ''' 0 when deleted, 3 when there was no such record.
    ''' </summary>
    Public Function DelXRecord(ByVal group As String, ByVal name As String) As Short
        Dim rec As AcadXRecord = FindXRecord(group, name)
        If rec Is Nothing Then Return 3
        ThisDrawing().Dictionaries.Item(group).Remove(rec.Name)
        DelXRecord = 0
    End Function

    Private Function FindXRecord(ByVal group As String, ByVal name As String) As AcadXRecord
        Dim dict As AcadDictionary, rec As AcadXRecord
        FindXRecord = Nothing
        For Each dict In ThisDrawing().Dictionaries
            If StrComp(dict.Name, group, CompareMethod.Text) = 0 Then
                For Each rec In dict
                    If StrComp(rec.Name, name, CompareMethod.Text) = 0 Then Return rec
                Next
            End If
        Next
    End Function

    Private Sub StoreXRecord(ByVal rec As AcadXRecord, ByVal xrec As Object)
        Dim i As Short, types(UBound(xrec)) As Short, data(UBound(xrec)) As Object
        For i = 0 To UBound(xrec)
            data(i) = xrec(i)
            ' DXF group codes by value type: text 1, real 40, 16-bit 70, 32-bit 90, boolean 290.
            Select Case VarType(xrec(i))
                Case VariantType.Double, VariantType.Single : types(i) = 40
                Case VariantType.Short : types(i) = 70
                Case VariantType.Integer, VariantType.Long : types(i) = 90
                Case VariantType.Boolean : types(i) = 290
                Case Else : types(i) = 1
            End Select
        Next
        rec.SetXRecordData(types, data)
    End Sub
#End Region

#Region " Entities of a run "
    ''' <summary>
    ''' Block references named kind whose RUN attribute is the run, or Nothing when there are none.
    ''' </summary>
    Public Function GetEntities(ByVal run As String, ByVal kind As String) As AcadSelectionSet
        Dim found As New List(Of Object), ent As Object
        For Each ent In ThisDrawing().ModelSpace
            If TypeOf ent Is AcadBlockReference Then
                If StrComp(ent.Name, kind, CompareMethod.Text) = 0 And GetAttRun(ent) = run Then found.Add(ent)
            End If
        Next
        If found.Count = 0 Then Return Nothing
        Dim sets As AcadSelectionSets = ThisDrawing().SelectionSets, ss As AcadSelectionSet
        For Each ss In sets
            If ss.Name = "GaltaZo_" & kind Then ss.Delete() : Exit For
        Next
        GetEntities = sets.Add("GaltaZo_" & kind)
        GetEntities.AddItems(found.ToArray())
    End Function

    Private Function GetAttRun(ByVal ent As AcadBlockReference) As String
        GetAttRun = Nothing
        For Each att As AcadAttributeReference In ent.GetAttributes()
            If att.TagString = "RUN" Then Return att.TextString
        Next
    End Function

    ''' <summary>
    ''' Writes the new run name into the RUN attribute of each entity of the set.
    ''' </summary>
    Public Sub UpdateAttRun(ByVal newName As String, ByVal ss As AcadSelectionSet, ByVal isLabel As Boolean)
        For Each ent As AcadBlockReference In ss
            For Each att As AcadAttributeReference In ent.GetAttributes()
                If att.TagString = "RUN" Then att.TextString = newName
            Next
        Next
    End Sub

    Public Sub UpdateRunLabel(ByVal newName As String, ByVal ss As AcadSelectionSet, ByVal b As Boolean)
        UpdateAttRun(newName, ss, True)
    End Sub

    Public Sub UpdateBOM(ByVal newName As String, ByVal ss As AcadSelectionSet)
        UpdateAttRun(newName, ss, False)
    End Sub
#End Region

#Region " Dialog helpers "
    ''' <summary>
    ''' Data for the item added last to the combo box.
    ''' </summary>
    Public Sub SetItemData(ByVal combo As ComboBox, ByVal data As Object)
        Dim list() As Object = Nothing
        ItemData.TryGetValue(combo, list)
        ReDim Preserve list(combo.Items.Count - 1)
        list(combo.Items.Count - 1) = data
        ItemData(combo) = list
    End Sub

    Public Function GetItemData(ByVal combo As ComboBox, ByVal index As Short) As Object
        Dim list() As Object = Nothing
        GetItemData = ""
        If index >= 0 And ItemData.TryGetValue(combo, list) Then
            If index <= UBound(list) Then GetItemData = list(index)
        End If
    End Function

    Public Sub Format1(ByRef s As String, ByVal a As String)
        s = Replace(s, "%1", a)
    End Sub

    Public Sub Format2(ByRef s As String, ByVal a As String, ByVal b As String)
        s = Replace(Replace(s, "%1", a), "%2", b)
    End Sub

    ''' <summary>
    ''' Replaces every find in s with repl.
    ''' </summary>
    Public Sub SubStr(ByRef s As String, ByVal repl As String, ByVal find As String)
        s = Replace(s, find, repl)
    End Sub

    ''' <summary>
    ''' Shows CanCADdir &amp; code &amp; ".bmp" when it exists, else a blank picture.
    ''' </summary>
    Public Sub UpdateImg(ByVal picture As PictureBox, ByVal code As Short, ByVal n As Short)
        Dim file As String = CanCADdir & Format(code, "0") & ".bmp"
        If IO.File.Exists(file) Then picture.Image = Image.FromFile(file) Else picture.Image = Nothing
    End Sub

    ''' <summary>
    ''' False, with the focus on it, when a visible text box of the form is empty.
    ''' </summary>
    Public Function VerifEdts(ByVal form As Control) As Boolean
        For Each ctl As Control In form.Controls
            If TypeOf ctl Is TextBox And ctl.Visible And ctl.Text.Trim() = "" Then
                ctl.Focus()
                Return False
            End If
            If Not VerifEdts(ctl) Then Return False
        Next
        VerifEdts = True
    End Function
#End Region

End Module
