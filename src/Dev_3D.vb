''' <summary>
''' The 3D engine. It keeps its own frame (world-from-frame matrix and a stack of saved frames)
''' and applies it to what it adds to model space. Profiles run along +X of the frame, centred on
''' the X axis, the run's first profile dimension along Y and the second along Z.
''' </summary>
Module Dev_3D

    Public ReadOnly PT000() As Double = {0, 0, 0}

    Private Frm(,) As Double = Tr(0, 0, 0)
    Private Saved As New List(Of Double(,))

    Private ReadOnly Tables() As String = {"Alims", "Straights", "DirChgs", "Tapoffs", "Accs"}
    Private ReadOnly Routines() As String = {"Alim3D", "Straight3D", "Elbow3D", "TapOff3D", "Insert3D"}
    Private ReadOnly RowLen() As Integer = {12, 9, 15, 5, 10}

#Region "Frame"

    Private Function Tr(ByVal x As Double, ByVal y As Double, ByVal z As Double, Optional ByVal sy As Double = 1, Optional ByVal sz As Double = 1) As Double(,)
        Dim m(3, 3) As Double
        m(0, 0) = 1 : m(1, 1) = sy : m(2, 2) = sz : m(3, 3) = 1
        m(0, 3) = x : m(1, 3) = y : m(2, 3) = z
        Return m
    End Function

    Private Function Mul(ByVal a(,) As Double, ByVal b(,) As Double) As Double(,)
        Dim m(3, 3) As Double, i As Integer, j As Integer, k As Integer
        For i = 0 To 3
            For j = 0 To 3
                For k = 0 To 3
                    m(i, j) += a(i, k) * b(k, j)
                Next
            Next
        Next
        Return m
    End Function

    ' Inverse of a frame (rotation and translation only).
    Private Function Inv(ByVal a(,) As Double) As Double(,)
        Dim m(3, 3) As Double, i As Integer, j As Integer
        For i = 0 To 2
            For j = 0 To 2
                m(i, j) = a(j, i)
                m(i, 3) -= a(j, i) * a(j, 3)
            Next
        Next
        m(3, 3) = 1
        Return m
    End Function

    Private Function Ap(ByVal m(,) As Double, ByVal p As Object) As Double()
        Dim r(2) As Double, i As Integer
        For i = 0 To 2
            r(i) = m(i, 0) * p(0) + m(i, 1) * p(1) + m(i, 2) * p(2) + m(i, 3)
        Next
        Return r
    End Function

    ' ROTX turns Y toward Z, ROTY X toward Z (the supports of Cat_KS turn X up with ROTY 90, and
    ' KT_ajust_L123 shortens the upper layer of a ROTY 90 turn), ROTZ X toward Y.
    Private Function Rot(ByVal ax As Integer, ByVal deg As Double) As Double(,)
        Dim m(,) As Double = Tr(0, 0, 0), p As Integer = If(ax = 0, 1, 0), q As Integer = If(ax = 2, 1, 2)
        Dim c As Double = Math.Round(Math.Cos(deg * Math.PI / 180), 14), s As Double = Math.Round(Math.Sin(deg * Math.PI / 180), 14)
        m(p, p) = c : m(q, p) = s : m(p, q) = -s : m(q, q) = c
        Return m
    End Function

    ''' <summary>
    ''' Tokens joined by "+": PUSH, POP, POPUSH, FORGET, TRANSX/Y/Z by dist, ROTX/Y/Z by angle
    ''' degrees. The arguments are left as they came.
    ''' </summary>
    Public Sub UCS(ByVal cmd As String, Optional ByVal dist As Object = Nothing, Optional ByVal angle As Object = Nothing, Optional ByVal x As Object = Nothing)
        Dim t As String, ax As Integer
        For Each t In Split(UCase(cmd), "+")
            ax = Asc(Right(t, 1)) - 88
            Select Case t
                Case "PUSH" : Saved.Add(Frm)
                Case "POP" : Frm = Saved(Saved.Count - 1) : Saved.RemoveAt(Saved.Count - 1)
                Case "POPUSH" : Frm = Saved(Saved.Count - 1)
                Case "FORGET" : Saved.RemoveAt(Saved.Count - 1)
                Case "TRANSX", "TRANSY", "TRANSZ"
                    Dim v(2) As Double
                    v(ax) = CDbl(dist)
                    Frm = Mul(Frm, Tr(v(0), v(1), v(2)))
                Case "ROTX", "ROTY", "ROTZ" : Frm = Mul(Frm, Rot(ax, CDbl(angle)))
            End Select
        Next
    End Sub

#End Region

#Region "Drawing"

    Private Sub OnLayer(ByVal e As AcadEntity)
        Dim l As String = CurrentRun(6)
        If l <> "" Then ThisDrawing().Layers.Add(l) : e.Layer = l
    End Sub

    ' A box solid centred at (x, y, z) of the frame, edges along the frame axes.
    Private Sub Box(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal lx As Double, ByVal ly As Double, ByVal lz As Double, ByVal color As Integer)
        Dim s As Acad3DSolid = ThisDrawing().ModelSpace.AddBox(PT000, Math.Abs(lx), Math.Abs(ly), Math.Abs(lz))
        s.TransformBy(Mul(Frm, Tr(x, y, z)))
        s.Color = color
        OnLayer(s)
    End Sub

    ''' <summary>
    ''' The block at pt of the frame, scaled, turned rotDeg about the frame's Z.
    ''' </summary>
    Public Function Insert(ByVal name As String, ByVal pt As Object, ByVal scale As Double, ByVal rotDeg As Double) As AcadBlockReference
        Dim br As AcadBlockReference = ThisDrawing().ModelSpace.InsertBlock(PT000, name, scale, scale, scale, rotDeg * Math.PI / 180)
        br.TransformBy(Mul(Frm, Tr(pt(0), pt(1), pt(2))))
        OnLayer(br)
        Return br
    End Function

    ' The run's profile {along Y, along Z}, or the family's largest; KVar and KVar2 kept.
    Private Function Profile(ByVal max As Boolean) As Double()
        Dim k1 As Object = KVar, k2 As Object = KVar2, r(1) As Double, i As Integer
        Execute("__ProfileMax")
        r(0) = KVar(0) : r(1) = KVar(1)
        If Not max Then
            Execute("_Profiles")
            For i = 0 To UBound(KVar) - 2 Step 3
                If KVar(i) = CurrentRun(2) Then r(0) = KVar(i + 1) : r(1) = KVar(i + 2) : Exit For
            Next
        End If
        KVar = k1 : KVar2 = k2
        Return r
    End Function

    ''' <summary>
    ''' Explodes br (or keeps it when explode is False), stretches the result along the frame's Y
    ''' and Z from the family's largest profile to the run's ("!W" / "!H" in spec keep the width /
    ''' height), puts it on the layer spec names ("0": as exploded). KVar = its extent along +X
    ''' from br's insertion point, KVar2 = the run's profile.
    ''' </summary>
    Public Sub ExplodeStretch(ByVal br As AcadBlockReference, ByVal explode As Boolean, ByVal flag As Boolean, ByVal spec As String)
        Dim pr() As Double = Profile(False), mx() As Double = Profile(True), back(,) As Double = Inv(Frm)
        Dim lay As String = Replace(Replace(spec, "!W", ""), "!H", ""), sy As Double = 1, sz As Double = 1
        Dim ents As New List(Of Object), e As Object, p As Object, lo As Object = Nothing, hi As Object = Nothing
        Dim i As Integer, x0 As Double, ext As Double
        If InStr(spec, "!W") = 0 Then sy = pr(0) / mx(0)
        If InStr(spec, "!H") = 0 Then sz = pr(1) / mx(1)
        Dim s(,) As Double = Mul(Mul(Frm, Tr(0, 0, 0, sy, sz)), back)
        x0 = Ap(back, br.InsertionPoint)(0)
        If explode Then
            For Each e In br.Explode()
                ents.Add(e)
            Next
            br.Delete()
        Else
            ents.Add(br)
        End If
        For Each e In ents
            If lay <> "" And lay <> "0" Then e.Layer = lay
            e.TransformBy(s)
            If TypeOf e Is Acad3DSolid Then
                p = e.Vertices
            Else
                e.GetBoundingBox(lo, hi)
                p = New Object() {lo(0), lo(1), lo(2), hi(0), hi(1), hi(2)}
            End If
            For i = 0 To UBound(p) Step 3
                ext = Math.Max(ext, Ap(back, New Object() {p(i), p(i + 1), p(i + 2)})(0) - x0)
            Next
        Next
        KVar = Math.Round(ext, 6)
        KVar2 = New Object() {pr(0), pr(1)}
    End Sub

    ' Legs at 0, 3, 6...; between two legs the turn as axis (0 X, 1 Y, 2 Z) and angle.
    Private Sub Walk(ByVal path As Object, ByVal sec() As Double)
        Dim p As Object = path, i As Integer
        If Not IsArray(p) Then p = New Object() {path}
        For i = 0 To UBound(p) Step 3
            If sec IsNot Nothing AndAlso p(i) > 0 Then Box(p(i) / 2, 0, 0, p(i), sec(0), sec(1), 256)
            UCS("TRANSX", p(i))
            If i + 2 <= UBound(p) Then UCS("ROT" & Chr(88 + CInt(p(i + 1))), , p(i + 2))
        Next
    End Sub

    ''' <summary>
    ''' The casing, a box of the run's profile per leg of a length or a path, from the frame's
    ''' origin along +X; the frame is left at the end, X along the last leg.
    ''' </summary>
    Public Sub InsertProfile(ByVal lenOrPath As Object, ByVal flag As Boolean, ByVal kind As String)
        Walk(lenOrPath, Profile(False))
    End Sub

    Public Sub UCSProfile(ByVal path As Object)
        Walk(path, Nothing)
    End Sub

    Private Function Pick(ByVal lst As String, ByVal i As Integer) As String
        Dim s() As String = Split(lst, ",")
        If i >= 0 And i <= UBound(s) Then Pick = s(i) Else Pick = ""
    End Function

    ''' <summary>
    ''' Path pathIdx of a device from its legs 200 to 203: 1 the main one (straight through a tee or
    ''' a cross), 2 a tee's branch or a cross's left branch, 3 a cross's right branch, 0 the main one
    ''' up to the end of its second leg. Turns (L/R about Z, U/D about Y) follow the variant bits.
    ''' </summary>
    Public Function GetPathFromParams(ByVal params As Object, ByVal beginTrim As Object, ByVal endTrim As Object, ByVal pathIdx As Object) As Object
        Dim c As Integer = params(0), sec As Integer = c And &H7E00, v As Integer = (c And &H1E0) \ 32
        Dim g(3) As Double, x As Object = Nothing, y As Object = Nothing, i As Integer
        Dim lg As New List(Of Double), tn As String = ""
        For i = 0 To 3
            If FindParam(200 + i, params, x, y) Then g(i) = x
        Next
        lg.Add(g(0))
        Select Case sec
            Case &H2A00 : lg.Add(g(1)) : tn = Pick(",L,R,U,D", v)
            Case &H2E00 : lg.Add(g(1)) : lg.Add(g(2)) : tn = Pick(",LR,RL,UD,DU", v)
            Case &H3000 : lg.Add(g(1)) : lg.Add(g(2)) : tn = Pick(",,,,,LU,LD,RU,RD,UR,UL,DR,DL", v)
            Case &H2C00, &H3400
                Select Case CInt(pathIdx)
                    Case 2 : lg.Add(g(2)) : tn = If(sec = &H3400, "L", Pick(",L,R,U,D", v))
                    Case 3 : lg.Add(g(3)) : tn = "R"
                    Case Else : lg(0) += g(1)
                End Select
            Case Else
                If g(1) > 0 Then lg.Add(g(1)) : tn = Pick(",,,L,R,U,D,L,R,U,D", v)
        End Select
        If CInt(pathIdx) = 0 And lg.Count > 2 Then lg.RemoveRange(2, lg.Count - 2)
        Dim r(3 * lg.Count - 3) As Double
        For i = 0 To lg.Count - 1
            r(3 * i) = lg(i)
            If i < lg.Count - 1 Then
                Select Case Mid(tn, i + 1, 1)
                    Case "L" : r(3 * i + 1) = 2 : r(3 * i + 2) = 90
                    Case "R" : r(3 * i + 1) = 2 : r(3 * i + 2) = -90
                    Case "U" : r(3 * i + 1) = 1 : r(3 * i + 2) = 90
                    Case "D" : r(3 * i + 1) = 1 : r(3 * i + 2) = -90
                End Select
            End If
        Next
        r(0) -= beginTrim
        r(UBound(r)) -= endTrim
        Return r
    End Function

    ''' <summary>
    ''' The conductors, one per pole of the run: boxes dists(0) long from X = -bars(0), dists(1)
    ''' thick (Y) and dists(2) wide (Z), the first centred at Y = bars(1), the others spread over
    ''' bars(2) away from the axis; dists(3) and dists(4), when given, shift them along Z and Y.
    ''' flags: 4 thermal (thickness and width swapped), 8 mirrored (Y negated).
    ''' </summary>
    Public Sub MakeBars(ByVal params As Object, ByVal bars As Object, ByVal dists As Object, ByVal flags As Integer)
        Dim n As Integer = CurrentRun(3), i As Integer, t As Double = dists(1), w As Double = dists(2)
        Dim y As Double, dy As Double, dz As Double, sg As Integer = If(bars(1) < 0, -1, 1)
        If n >= 40 Then n = 4
        If n > 5 Then n = 5
        If (flags And 4) <> 0 Then y = t : t = w : w = y
        If UBound(dists) >= 3 Then dz = dists(3)
        If UBound(dists) >= 4 Then dy = dists(4)
        If t = 0 Or w = 0 Or dists(0) = 0 Then Exit Sub
        For i = 0 To n - 1
            y = bars(1) + dy
            If n > 1 Then y += sg * i * (bars(2) - t) / (n - 1)
            If (flags And 8) <> 0 Then y = -y
            Box(dists(0) / 2 - bars(0), y, dz, dists(0), t, w, 256)
        Next
    End Sub

    ''' <summary>
    ''' One box solid dx along +X from pt of the frame, centred on pt in Y and Z.
    ''' </summary>
    Public Sub MakeBox(ByVal pt As Object, ByVal dx As Double, ByVal dy As Double, ByVal dz As Double, ByVal color As Integer, ByVal x As Object)
        Box(pt(0) + dx / 2, pt(1), pt(2), dx, dy, dz, color)
    End Sub

    ''' <summary>
    ''' The block of param 209 of the device in KVar at the frame origin, stretched to the run's
    ''' profile (Cat_KR sets bZF for it); KVar as ExplodeStretch leaves it.
    ''' </summary>
    Public Sub Insert3D()
        Dim nm As Object = Nothing, x As Object = Nothing
        If FindParam(209, KVar, nm, x) Then ExplodeStretch(Insert(nm, PT000, 1, 0), False, True, "0")
    End Sub

#End Region

#Region "Devices"

    ' The table (index in Tables) holding a live row of code: that code at the run's rating when
    ' exact, else any code of its section; tb and i give the row. -1 when none.
    Private Function FindRow(ByVal code As Integer, ByVal exact As Boolean, ByRef tb As Object, ByRef i As Integer) As Integer
        Dim k1 As Object = KVar, k2 As Object = KVar2, k As Integer, c As Integer, col As Integer, rating As Integer = CurrentRun(2)
        FindRow = -1
        For k = 0 To 4
            KVar = CurrentRun(2) : KVar2 = CurrentRun(3)
            Execute("_" & Tables(k))
            tb = KVar
            If IsArray(tb) Then
                col = If(k = 4, 0, 1)
                For i = 0 To UBound(tb) - col Step RowLen(k)
                    If VarType(tb(i)) <> VariantType.String Then
                        c = tb(i + col)
                        If exact Then
                            ' Accessory rows hold a rating range (0: no limit).
                            If c = code AndAlso (k < 4 OrElse (tb(i + 6) = 0 Or rating >= tb(i + 6)) And (tb(i + 7) = 0 Or rating <= tb(i + 7))) Then FindRow = k : Exit For
                        ElseIf c >= 0 And (c And &H7E00) = (code And &H7E00) Then
                            FindRow = k : Exit For
                        End If
                    End If
                Next
            End If
            If FindRow >= 0 Then Exit For
        Next
        KVar = k1 : KVar2 = k2
    End Function

    ''' <summary>
    ''' 0 when code has a live row at the run's rating, udev then {code, 210, reference, 0, 209,
    ''' block, 0} for accessories and tap-offs (first item), else {code} with legs 200.. from the
    ''' row (each standard value, else its minimum); 1 otherwise.
    ''' </summary>
    Public Function FindUdev(ByVal code As Short, ByRef udev As Object) As Short
        Dim tb As Object = Nothing, i As Integer, j As Integer, k As Integer = FindRow(code, True, tb, i), x As Object
        Dim last() As Integer = {1, 0, 3}
        FindUdev = 1
        If k < 0 Then Exit Function
        If k = 4 Then
            udev = New Object() {code, 210S, tb(i + 4), 0, 209S, tb(i + 5), 0}
        ElseIf k = 3 Then
            udev = New Object() {code, 210S, tb(i + 5), 0, 209S, tb(i + 6), 0}
        Else
            Dim u As New List(Of Object) From {code}
            For j = 0 To last(k)
                x = tb(i + 2 + 3 * j)
                If x <= 0 Then x = tb(i + If(k = 1, 6, 3 + 3 * j))
                If x > 0 Then u.AddRange(New Object() {CShort(200 + j), x, 0})
            Next
            udev = u.ToArray()
        End If
        FindUdev = 0
    End Function

    ''' <summary>
    ''' Draws a device of the current run at the frame through its family routine, adds its DEV
    ''' block (RUN, REF, DIM) at the device origin, then runs __FinishDev. The frame and its stack
    ''' come back as they were.
    ''' </summary>
    Public Sub InsertDev3D(ByVal udev As Object, ByVal bOuter As Boolean)
        Dim params As Object = udev, tb As Object = Nothing, i As Integer, k As Integer, a As Object
        Dim f0(,) As Double = Frm, s0 As New List(Of Double(,))(Saved), d As AcadDocument = ThisDrawing()
        If bOuter Then UpdateParam(218, params, 1S, 0)
        k = FindRow(params(0), False, tb, i)
        If k < 0 Then
            MsgBox(GetMsg(1900), MsgBoxStyle.OkOnly, "GaltaZo")
            Exit Sub
        End If
        KVar = params
        Execute("__" & Routines(k))
        Frm = f0 : Saved = New List(Of Double(,))(s0)

        If d.Blocks.Add(PT000, "DEV").Count = 0 Then
            For Each a In New String() {"RUN", "REF", "DIM"}
                d.Blocks.Item("DEV").AddAttribute(10, 0, a, PT000, a, "")
            Next
        End If
        Dim br As AcadBlockReference = d.ModelSpace.InsertBlock(PT000, "DEV", 1, 1, 1, 0)
        br.TransformBy(Frm)
        OnLayer(br)
        For Each a In br.GetAttributes()
            Select Case a.TagString
                Case "RUN" : a.TextString = CurrentRun(0)
                Case "REF" : a.TextString = GetRef(params)
                Case "DIM" : a.TextString = GetDim(params, False)
            End Select
        Next

        KVar = params
        Execute("__FinishDev")
        Frm = f0 : Saved = s0
    End Sub

#End Region

End Module
