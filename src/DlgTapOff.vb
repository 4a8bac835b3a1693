' Shows a modal dialog where the user picks a tap-off part in three linked steps, and returns the
' choice through DlgVar and DlgRet. Load reads five-value records from CurrentRun(2) into dims. A
' numeric record is a header whose Short code holds a family in bits &H7E00, a property in bits
' &H1E0 and a type in bits &H1F. The string records after a header are the parts under it.
' Checking a family radio fills CbProp, selecting a property fills CbTyp, and selecting a type
' shows up to eight part radios. Each step narrows the shared index to a header row of dims, and
' BtnOK turns that header and the checked part row into DlgVar.
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Friend Class DlgTapOff
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Rows copied from KVar. Header rows keep KVar(ind+1) to KVar(ind+4) in columns 0 to 3, so
	''' column 0 is the Short code and column 1 is shown as an IP value. Part rows keep all five
	''' values: column 0 is the part name, column 2 a current and column 3 a label.
	''' </summary>
	Dim dims(,) As Object
	''' <summary>
	''' Index of the last filled row of dims, or -1 when nothing was stored. Every scan runs from 0
	''' To ndims.
	''' </summary>
	Dim ndims As Short
	''' <summary>
	''' Row of dims for the current selection, or -1 when a step matched nothing, which makes the
	''' later handlers and BtnOK exit at once. OptUtil sets it to the family's first header, CbProp
	''' to the first header with the chosen property, and CbTyp to the exact header.
	''' </summary>
	Dim index As Short
	Dim bRecurs As Boolean
	
	Private Sub DlgTapOff_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Closing by any other means than the three buttons leaves this value 3.
		DlgRet = 3
		Language.Translate(Me)
		Run.RunInCaption(Me)

		KVar = CurrentRun(2)
		KVar2 = CurrentRun(3)
        Run.Execute("_Tapoffs")
        Dim nVal As Short = 5

        Dim i, dim0, ind, n, p2, p3 As Short
        Dim lastp1, wMsg As Short
        Dim Ctr As String
        Dim Wmax As Single
        Dim ctl As System.Windows.Forms.RadioButton

        ' One row per five values is enough, because each record fills at most one row.
        dim0 = (UBound(KVar) + 1) \ nVal
        ReDim dims(dim0 - 1, nVal - 1)
        Wmax = 3
        ndims = -1
        i = 1
        lastp1 = 0
        ' A record whose first value is not a string is a header, and its first value is a message
        ' id for the family caption.
        For ind = 0 To UBound(KVar) Step nVal
            If VarType(KVar(ind)) <> VariantType.String Then
                p2 = KVar(ind + 1)
                n = 0
                ' Headers of family &H7800 under KSC, and of family &H6400 always, become -1. This
                ' also drops the part records under them through the ElseIf below.
                If (p2 And &H7E00S) = &H7800S And CurrentRun(1) = "KSC" Then p2 = -1
                If (p2 And &H7E00S) = &H6400S Then p2 = -1
                If p2 <> -1 Then
                    p2 = p2 And &H7E00S
                    ' A new radio is made only when the family differs from the previous header's,
                    ' so headers of one family must be adjacent to share one radio.
                    If p2 <> lastp1 Then
                        ' Only eight family radios exist, so a ninth family stops reading and
                        ' drops it and every later record.
                        If i > 8 Then Exit For
                        Ctr = "OptUtil" & Format(i, "0")
                        ctl = CType(Frame1.Controls(Ctr), System.Windows.Forms.RadioButton)
                        ctl.Text = GetMsg(CShort(KVar(ind)))
                        ' Str gives a leading space for positive numbers, which Val ignores when
                        ' OptUtil reads the Tag back.
                        ctl.Tag = Str(p2)
                        ctl.Visible = True
                        lastp1 = p2
                        i = i + 1
                        ' Family &H5000 forces Wmax to 8, which keeps the full-height part list.
                        If p2 = &H5000S Then Wmax = 8
                    End If
                    ndims += 1
                    ' Copies KVar(ind+1) to KVar(ind+4), so the message id is not stored and
                    ' column 4 of a header row stays empty.
                    For p3 = 0 To nVal - 2
                        dims(ndims, p3) = KVar(ind + p3 + 1)
                    Next p3
                End If
            ElseIf p2 <> -1 Then
                ' p2 still holds the last header's family, or -1 if that header was dropped. Part
                ' records before any header see p2 = 0 and are kept.
                ndims += 1
                For p3 = 0 To nVal - 1
                    dims(ndims, p3) = KVar(ind + p3)
                Next p3
                ' n restarts at each header, so Wmax ends as the largest part count under one
                ' header, never below 3.
                n += 1
                If n > Wmax Then Wmax = n
            End If
        Next ind

        If Strings.Left(CurrentRun(1), 2) = "KS" And 0 Then
            BtnModularTapoff.Visible = True
            If OptUtil8.Visible Then
                Dim h As Single
                h = OptUtil2.Top - OptUtil1.Top
                Frame1.Height += h
                BtnModularTapoff.Top += h
                Frame2.Top += h
                Frame3.Top += h
                Frame4.Top += h
                BtnOK.Top += h
                BtnCancel.Top += h
                Me.Height += h
            End If
        End If

        Dim dw As Single
        dw = 0
        ' For Wmax 5 or 6, OptTapOff4 moves into OptTapOff5's slot and 5 and 6 move up one slot,
        ' freeing one row. For 3 or 4, radios 3 and 4 take the slots of 5 and 6, freeing two rows.
        ' For 7 or more the layout stays as designed.
        Select Case Wmax
            Case 5, 6   ' possible to view max. 7 TapOff
                OptTapOff4.Left = OptTapOff5.Left
                OptTapOff4.Top = OptTapOff5.Top
                OptTapOff5.Top = OptTapOff6.Top
                OptTapOff6.Top = OptTapOff7.Top
                dw = 1
            Case 3, 4   ' possible to view max. 5 TapOff
                OptTapOff3.Left = OptTapOff5.Left
                OptTapOff3.Top = OptTapOff5.Top
                OptTapOff4.Left = OptTapOff6.Left
                OptTapOff4.Top = OptTapOff6.Top
                dw = 2
            Case 1, 2   ' possible to view max. 3 TapOff
                OptTapOff2.Left = OptTapOff5.Left
                OptTapOff2.Top = OptTapOff5.Top
                dw = 3
        End Select
        If dw > 0 Then
            ' Turns freed rows into pixels using the pitch between the first two radios. For
            ' example, a pitch of 20 with dw 2 shortens the frame and form by 40.
            dw *= (OptTapOff2.Top - OptTapOff1.Top)
            Frame4.Height -= dw
            BtnOK.Top -= dw
            BtnCancel.Top -= dw
            Me.Height -= dw
        End If

        ' Cleared so that a dialog closed without OK leaves no earlier result.
        DlgVar = Nothing

        ' Starts the chain: OptUtil fills CbProp, CbProp fills CbTyp, and CbTyp fills the part
        ' radios.
        OptUtil1.Checked = True

	End Sub

	''' <summary>
	''' Fills CbProp with the properties found in header rows of the family held in radio n's Tag.
	''' </summary>
	Private Sub OptUtil(ByRef n As Short)

        Dim ctl As System.Windows.Forms.RadioButton
        Dim Groupname, Ctr As String
        Dim i, elt, lastp1, p1, p2, p3 As Short
        Dim wMsg As Short

        Ctr = "OptUtil" & Format(n, "0")
        ctl = CType(Frame1.Controls(Ctr), System.Windows.Forms.RadioButton)
        p1 = CShort(Val(ctl.Tag))

        index = -1
        lastp1 = 0
        i = 0
        wMsg = 0


        CbProp.Items.Clear()
        For elt = 0 To ndims
            If VarType(dims(elt, 0)) = VariantType.Short Then
                p2 = CShort(dims(elt, 0))
                If (p2 And &H7E00S) = p1 Then
                    If index < 0 Then index = elt
                    ' Example: code &H4A45 is family &H4A00, property &H40 and type 5. Here 64\32
                    ' = 2 selects message 1322 under the default base 1320.
                    p3 = p2 And &H1E0S
                    ' Only consecutive repeats are skipped, so headers sharing a property must be
                    ' adjacent or it is listed twice.
                    If (p3 > 0) And (p3 <> lastp1) Then
                        Select Case p1
                            Case &H4E00S
                                wMsg = 1345
                            Case Else
                                wMsg = 1320
                        End Select
                        If p1 = &H7800S Then wMsg = 1354
                        If p1 = &H4200S Then wMsg = 1332
                        ' Under ITC these two bases replace every base chosen above.
                        If CurrentRun(1) = "ITC" Then
                            If p1 = &H4A00S Or p1 = &H7E00S Then
                                wMsg = 1381
                            Else
                                wMsg = 1375
                            End If
                        End If
                        CbProp.Items.Add(GetMsg(wMsg + (p3 \ 32)))
                        ' The item data carries the raw property bits, which
                        ' CbProp_SelectedIndexChanged adds back to the family.
                        SetItemData(CbProp, p3)
                        i = i + 1
                        lastp1 = p3
                    End If
                End If
            End If
        Next elt
        ' The placeholder has data 0, so the next step matches headers whose property bits are
        ' zero.
        If i = 0 Then
            CbProp.Items.Add(GetMsg(1060))
            SetItemData(CbProp, 0)
        End If
        CbProp.Enabled = (i > 1)
        ' wMsg keeps the last base used, so 1305 is chosen only for family &H7800 outside ITC.
        ' When nothing was listed, wMsg is still 0 and 1303 is used.
        If wMsg = 1354 Then
            wMsg = 1305
        Else
            wMsg = 1303
        End If
        Frame3.Text = GetMsg(wMsg)
        TxtRisk.Visible = (p1 = &H5000S)
        ' Clear left SelectedIndex at -1, so setting 0 always raises CbProp_SelectedIndexChanged.
        CbProp.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The handlers do not test Checked, so OptUtil runs both for the button being set and for the
    ''' one being cleared.
    ''' </summary>
    Private Sub OptUtil1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptUtil1.CheckedChanged
        OptUtil(1)
    End Sub

    Private Sub OptUtil2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptUtil2.CheckedChanged
        OptUtil(2)
    End Sub

    Private Sub OptUtil3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptUtil3.CheckedChanged
        OptUtil(3)
    End Sub

    Private Sub OptUtil4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptUtil4.CheckedChanged
        OptUtil(4)
    End Sub

    Private Sub OptUtil5_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptUtil5.CheckedChanged
        OptUtil(5)
    End Sub

    Private Sub OptUtil6_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptUtil6.CheckedChanged
        OptUtil(6)
    End Sub

    Private Sub OptUtil7_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptUtil7.CheckedChanged
        OptUtil(7)
    End Sub

    Private Sub OptUtil8_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptUtil8.CheckedChanged
        OptUtil(8)
    End Sub

    Private Sub CbProp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CbProp.SelectedIndexChanged

        Dim elt, i, lastp, typ, typ2, ntyp2, p, p2 As Short
        Dim wMsg As Short
        Dim s As Object
        Dim first As Boolean

        If index < 0 Then Exit Sub

        ' p becomes family plus chosen property, which is compared with bits &H7FE0 (&H7E00 Or
        ' &H1E0). For example, &H4A00 + &H40 gives &H4A40.
        p = CShort(dims(index, 0)) And &H7E00S
        i = CbProp.SelectedIndex
        If i >= 0 Then
            p = p + CShort(Val(GetItemData(CbProp, i)))
        End If


        ' Conductor labels indexed by type. Family &H7800 uses localized messages 1359 to 1364
        ' instead.
        s = New Object() {"3L+Np+PE", "3L+PEN", "3L+PE", "3L+N+PE", "3L+N+PE/3L+PE(N)", "L+N+PE"}
        If ((p And &H7E00S) = &H7800S) Then
            s = New Object() {1359, 1360, 1361, 1362, 1363, 1364}
            For i = 0 To 5
                s(i) = GetMsg(s(i))
            Next i
        End If

        index = -1
        lastp = 0
        ntyp2 = 0
        CbTyp.Items.Clear()
        For elt = 0 To ndims
            If VarType(dims(elt, 0)) = VariantType.Short Then
                typ2 = CShort(dims(elt, 0))
                If (typ2 And &H7FE0S) = p Then
                    If index < 0 Then index = elt
                    ' Headers with type 0 get no CbTyp entry.
                    typ = typ2 And &H1FS
                    If typ > 0 Then
                        ' The item starts blank and is then rewritten in place, so lastp is its
                        ' position.
                        CbTyp.Items.Add("    ")
                        p2 = CShort(dims(elt, 1))
                        If p2 > 0 Then
                            ' The default is the first IP54 item past item 0, or IP42 under ITC,
                            ' when CurrentRun(4) is IP54. Otherwise item 0 is selected.
                            If ntyp2 = 0 And _
                                ((CurrentRun(4) = IP54) And (p2 = 54 Or _
                                (p2 = 42 And CurrentRun(1) = "ITC"))) Then
                                ntyp2 = lastp
                            End If
                            CbTyp.Items(lastp) = "IP" & Format(p2, "0")
                        End If
                        ' Bit 3 is cleared before the label is chosen. Type 13 gives 13 And &HFFF7
                        ' = 5, so i = 4 and the label is "3L+N+PE/3L+PE(N)". Types 8 or above 14
                        ' get no label.
                        i = CShort((typ And &HFFF7S) - 1)
                        If (i >= 0) And (i <= UBound(s)) Then
                            CbTyp.Items(lastp) += "  |  " + s(i)
                        End If
                        ' Packs type and IP value, for example type 5 with IP 54 gives 5405. Types
                        ' stay below 32, so division by 100 separates them again.
                        SetItemData(CbTyp, typ + 100 * p2)
                        lastp = lastp + 1
                    End If
                End If
            End If
        Next elt
        If lastp = 0 Then
            CbTyp.Items.Add(GetMsg(1060))
            SetItemData(CbTyp, 0)
        End If
        CbTyp.Enabled = (lastp > 1)
        ' Setting the default index raises CbTyp_SelectedIndexChanged.
        CbTyp.SelectedIndex = ntyp2
    End Sub

    Private Sub CbTyp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CbTyp.SelectedIndexChanged

        Dim elt, i, index2, q, r, p, n As Short
        Dim s As String
        Dim sLabel, S1, S2, ctlName As String
        Dim col, first As Boolean
        Dim ctl As System.Windows.Forms.RadioButton

        If index < 0 Then Exit Sub

        p = CShort(dims(index, 0)) And &H7FE0S
        i = CbTyp.SelectedIndex
        If i >= 0 Then
            q = CShort(Val(GetItemData(CbTyp, i)))
            ' Example: 5405 splits into r = 54 and q = 5. Below 100, r stays 0 and only matches
            ' header rows whose column 1 is 0.
            If q >= 100 Then
                r = q \ 100
                q = q Mod 100
            End If
            p = p + q
        End If

        index = -1
        For elt = 0 To ndims
            If VarType(dims(elt, 0)) = VariantType.Short Then
                ' Code and IP value must both match, so types that share a code but differ in IP
                ' stay apart.
                If dims(elt, 0) = p And dims(elt, 1) = r Then
                    index = elt
                    Exit For
                End If
            End If
        Next elt
        If index >= 0 Then
            elt = CShort(dims(index, 0))
            UpdateImg(Me.Img, elt, 0)
            first = True
            col = False
            ' Names the control whose width radios 1 to 3 copy. It is TxtRisk for family &H5000
            ' and OptTapOff8 otherwise.
            s = IIf((elt And &H7E00S) = &H5000S, "TxtRisk", "OptTapOff8")
            For i = 1 To 8
                ctlName = "OptTapOff" + Format(i, "0")
                ctl = CType(Frame4.Controls(ctlName), System.Windows.Forms.RadioButton)
                ' A header's parts are the rows right after it, so radio i shows row index+i.
                q = index + i
                ' Once the end of dims is passed, or after a KSB63EGX1 row, this radio and all
                ' later ones are hidden.
                If q > ndims Or col Then first = False
                If first Then
                    If VarType(dims(q, 0)) = VariantType.String Then
                        If (dims(index, 0) And &H7E00S) = &H5000S Then
                            Dim k, k2 As Short
                            sLabel = ""
                            S1 = CStr(dims(q, 3))
                            ' The number after TYP goes into message 1343.
                            n = InStr(S1, "TYP")
                            If n > 0 Then
                                n = CShort(Val(Mid(S1, n + 3)))
                                sLabel = GetMsg(1343)
                                Format1(sLabel, CStr(n))
                                SubStr(sLabel, "", ":")
                            End If
                            n = InStr(S1, "ICC")
                            If n > 0 Then
                                ' k is the number after the first ">" following ICC, raised to 0
                                ' if negative.
                                k = InStr(n, S1, ">")
                                k = CShort(Val(Mid(S1, k + 1)))
                                If k < 0 Then k = 0
                                n = CShort(Val(Mid(S1, n + 3)))
                                S2 = GetMsg(1344)
                                Format2(S2, CStr(n), CStr(k))
                                ' Trims message 1344 between its first two colons. For "A:B:C", k
                                ' = 0 gives "A:B", and any other k gives "A:C".
                                n = InStr(S2, ":")
                                k2 = InStr(n + 1, S2, ":")
                                If k2 > 0 Then
                                    If k = 0 Then
                                        S2 = Strings.Left(S2, k2 - 1)
                                    Else
                                        S2 = Strings.Left(S2, n - 1) + Mid(S2, k2)
                                    End If
                                End If
                                SubStr(S2, "", ":")
                                If Len(sLabel) > 0 Then sLabel = sLabel + ", "
                                sLabel = sLabel + S2
                            End If
                            s = "TxtRisk"
                        Else
                            ' KSB63EGX1 uses two slots: its own radio is hidden and its label goes
                            ' on the next one, and col then hides the rest. The i < 8 test keeps a
                            ' next radio available.
                            If dims(q, 0) = "KSB63EGX1" And i < 8 Then
                                ctl.Visible = False
                                i = i + 1
                                ctlName = "OptTapOff" + Format(i, "0")
                                ctl = CType(Frame4.Controls(ctlName), System.Windows.Forms.RadioButton)
                                col = True
                            End If
                            ' A current in column 2 gives, for example, "63 A". Otherwise the
                            ' column 3 text is used only if it already ends with " A".
                            n = dims(q, 2)
                            If n > 0 Then
                                sLabel = Format(n, "0") & " A"
                            Else
                                sLabel = CStr(dims(q, 3))
                                If Strings.Right(sLabel, 2) <> " A" Then
                                    sLabel = ""
                                End If
                            End If
                            s = "OptTapOff8"
                        End If
                        ' The part name goes last, which BtnOK relies on when it reads the last
                        ' nine characters.
                        sLabel &= "  -  " + dims(q, 0)
                        ctl.Text = sLabel
                    Else
                        first = False
                    End If
                End If
                If (i < 4) And (ctl.Width <> Frame4.Controls(s).Width) Then
                    ctl.Width = Frame4.Controls(s).Width
                End If
                ctl.Visible = first
            Next i

            ' Always preselects the first part.
            OptTapOff1.Checked = True
        End If
    End Sub

    Private Sub OptTapOff(ByRef n As Short)

    End Sub

    Private Sub OptTapOff1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptTapOff1.CheckedChanged
        OptTapOff(1)
    End Sub

    Private Sub OptTapOff2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptTapOff2.CheckedChanged
        OptTapOff(2)
    End Sub

    Private Sub OptTapOff3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptTapOff3.CheckedChanged
        OptTapOff(3)
    End Sub

    Private Sub OptTapOff4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptTapOff4.CheckedChanged
        OptTapOff(4)
    End Sub

    Private Sub OptTapOff5_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptTapOff5.CheckedChanged
        OptTapOff(5)
    End Sub

    Private Sub OptTapOff6_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptTapOff6.CheckedChanged
        OptTapOff(6)
    End Sub

    Private Sub OptTapOff7_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptTapOff7.CheckedChanged
        OptTapOff(7)
    End Sub

    Private Sub OptTapOff8_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptTapOff8.CheckedChanged
        OptTapOff(8)
    End Sub

    Private Sub BtnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOK.Click

        Dim elt, i As Short
        Dim S, sRefs, S1 As String
        Dim ctl As System.Windows.Forms.RadioButton

        ' VerifEdts(Me) returning False keeps the dialog open.
        If index < 0 Or Not VerifEdts(Me) Then Exit Sub

        elt = CShort(dims(index, 0))
        For i = 1 To 8
            S = "OptTapOff" + Format(i, "0")

            ctl = CType(Frame4.Controls(S), System.Windows.Forms.RadioButton)
            If ctl.Visible And ctl.Checked Then
                ' Undoes the slot shift made for KSB63EGX1, so i again points at the part's row.
                If (Strings.Right(ctl.Text, 9) = "KSB63EGX1") And i > 1 Then
                    S = "OptTapOff" + Format(i - 1, "0")
                    If Not Frame4.Controls(S).Visible Then
                        i = i - 1
                    End If
                End If
                Exit For
            End If
        Next i
        ' The loop ran past 8 only when no visible radio is checked.
        If i > 8 Then Exit Sub
        i += index
        S1 = CStr(dims(i, 0))
        ' Holds the header code, then triples of key, value and 0. Key 210 holds the part name,
        ' key 209 the part row's column 1, and key 211 a flag.
        DlgVar = New Object() {elt, 210S, S1, 0, 209S, dims(i, 1), _
        0, 211S, 0, 0}
        ' Bit &H800 of the header's column 3. When it is clear, the array is cut to seven entries,
        ' which drops the 211 triple. Otherwise 2048 fills slot 8.
        i = CShort(dims(index, 3) And &H800S)
        If i = 0 Then
            ReDim Preserve DlgVar(6)
        Else
            DlgVar(8) = i
        End If
        ' Splits at "+": "ABC + FP" gives S1 "ABC" and S "  FP ". The padding lets " FP " match
        ' only a whole word.
        i = S1.IndexOf("+")
        If i > 0 Then
            S = " " + Mid(S1, i + 2) + " "
            S1 = Strings.Left(S1, i)
            S1 = S1.Trim()
            DlgVar(2) = S1
            If Strings.Left(S1, 4) = "ITSM" Then
                If S.IndexOf(" FP ") >= 0 Then
                    ' Example: S1 "ITSMABCDEFGH" adds "|ITSMA63DEFFP".
                    sRefs = sRefs + "|" + Strings.Left(S1, 5) + "63" + Mid(S1, 8, 3) + "FP"
                End If
            End If
        End If
        ' An unset sRefs is Nothing, which equals "" here, so no reference triple is added.
        If sRefs <> "" Then
            ' Appends one more triple with key 223. Its third slot is left Nothing rather than 0.
            i = UBound(DlgVar)
            ReDim Preserve DlgVar(i + 3)
            DlgVar(i + 1) = 223S
            DlgVar(i + 2) = "/Refs=" + sRefs
        End If

        ' DlgRet 1 tells the caller to read DlgVar.
        DlgRet = 1
        Close()

	End Sub
	
	Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCancel.Click
		' DlgRet 2 reports a cancel, and DlgVar stays Nothing from Load.
		DlgRet = 2
		Close()
	End Sub
	
	Private Sub BtnModularTapOff_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnModularTapoff.Click
		' DlgRet 5 reports the modular tap-off button, and DlgVar stays Nothing.
		DlgRet = 5
		Close()
	End Sub

End Class
