''' <summary>
''' Edits a "Run" record through cascading product, rating, polarity and option lists, then saves it
''' with AddXRecord or ModifyXRecord. The shared DlgVar picks the mode: an array copies a run under
''' the first free name (suffixed when needed), a non-empty string names a run to modify (a trailing
''' "?" unlocks its fixed fields), and an empty string creates a run with a suggested letter name.
''' Selecting a product fills the ratings, a rating fills the polarities and a polarity fills the
''' options, so Load must set the values in that order. DlgRet ends as 1 after a save and 2 on
''' cancel or when the stored values can't be shown, and DlgVar then holds the saved name.
''' </summary>
Friend Class DlgNewRun	

	''' <summary>
	''' Key of the run being modified, without its "?" suffix; it stays empty for new runs and
	''' copies, which makes BtnOK_Click add a record rather than modify one.
	''' </summary>
	Dim strModif As String
	''' <summary>
	''' Product of the run as loaded, used for the KT check box and to decide whether its RunProp
	''' record survives a product change.
	''' </summary>
	Dim strProd As String
    ''' <summary>
    ''' Product names in the same order as the CbProduct items, so a combo index maps straight to a
    ''' product name.
    ''' </summary>
    Dim product(20) As String
    ''' <summary>
    ''' When True, the selection handlers return at once; it is set around programmatic selections
    ''' to stop the cascade.
    ''' </summary>
    Dim bStop As Boolean
    ''' <summary>
    ''' True only while Load runs; it gates ChkPlus visibility in CbProduct_SelectedIndexChanged.
    ''' </summary>
    Dim bLoad As Boolean
	
	
	Private Sub DlgNewRun_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		Dim nProd As Short
        Dim nE As Short
        Dim sName As String
        Dim layer As Autodesk.AutoCAD.Interop.Common.AcadLayer
        Dim bUnlock As Boolean
        Dim bIsArray As Boolean
        Dim v1 As Object
        Dim v2 As Object

        sName = ""
        bStop = False
        bLoad = True
        ' Stays 3 unless Load gives up with 2 or a button sets it.
        DlgRet = 3

        'translate form
        Language.Translate(Me)

        'is we have array data
        bIsArray = ((VarType(DlgVar) And VariantType.Array) = VariantType.Array)
        If bIsArray Then
            'read data
            v1 = DlgVar
            ' DlgVar keeps the source run name, used later to read its KT_ED_STEP property; " "
            ' makes the modification branch below run even for an unnamed source.
            DlgVar = v1(0)
            bUnlock = False
            If DlgVar = "" Then DlgVar = " "
            ' Tries "Run1", then "Run1_001", "Run1_002" and so on, keeping the first name for
            ' which GetXRecord returns 3.
            For nE = 0 To 999
                sName = v1(0)
                If nE > 0 Then sName = sName & "_" & Format(nE, "000")
                If GetXRecord("Run", sName, v2) = 3 Then Exit For
            Next nE
            v1(0) = sName
        End If

        'product list
        nE = 0
        For nProd = 1 To 20
            ' A product is listed only if it has at least one rating; an empty name ends the scan.
            If GetProdRating(nProd, 1) > 0 Then
                sName = GetProdName(nProd, 0)
                If sName = "" Then Exit For
                ' Products are shown only when KVar2 is set or a copy is being made; product(nE)
                ' is filled in step with the combo so the indices match.
                If KVar2 Or bIsArray Then
                    product(nE) = sName
                    CbProduct.Items.Add(GetProdName(sName, 2))
                    nE = nE + 1
                End If
            End If
        Next nProd

        'layer list
        CbLayer.Items.Add("L_")
        ' Item 0, added just above, is a placeholder that EdtName_TextChanged overwrites with the
        ' layer derived from the name.
        For Each layer In ThisDrawing.Layers
            If layer.Name <> "DEVSNAP" And layer.Name <> "PLUGSNAP" Then CbLayer.Items.Add(layer.Name)
        Next

        'if modification
        If DlgVar <> "" Then

            'if we have data
            If bIsArray = False Then
                'read data
                strModif = DlgVar
                ' A trailing "?" on the key unlocks product, rating, polarity, option, layer and
                ' the KT box for editing.
                bUnlock = (Microsoft.VisualBasic.Right(strModif, 1) = "?")
                If bUnlock Then strModif = Microsoft.VisualBasic.Left(strModif, Len(strModif) - 1)
                ' Any nonzero result from GetXRecord ends Load with DlgRet 2.
                If GetXRecord("Run", strModif, v1) Then
                    DlgRet = 2
                    Exit Sub
                End If
                Me.Text = Language.GetMsg(601)
            End If

            'affichage des données
            EdtName.Text = v1(0)
            EdtComment.Text = v1(5)
            strProd = v1(1)
            ' Selecting the product rebuilds the rating list, and each following selection
            ' rebuilds the next list, so the order rating, polarity, option must be kept.
            For nProd = CbProduct.Items.Count - 1 To 0 Step -1
                If product(nProd) = v1(1) Then
                    CbProduct.SelectedIndex = nProd
                    Exit For
                End If
            Next nProd
            ' If the stored product isn't offered, nothing is selected and Load gives up with 2.
            If CbProduct.SelectedIndex < 0 Then
                DlgRet = 2
                Exit Sub
            End If
            CbProduct.Enabled = bUnlock
            ' Rating items are text such as " 630 A", compared through Val against the stored
            ' number.
            For nProd = CbRating.Items.Count - 1 To 0 Step -1
                If Val(CbRating.Items(nProd)) = v1(2) Then
                    CbRating.SelectedIndex = nProd
                    Exit For
                End If
            Next nProd
            If CbRating.SelectedIndex < 0 Then
                DlgRet = 2
                Exit Sub
            End If
            CbRating.Enabled = bUnlock
            ' Polarity and option lists are matched by the code stored as item data, not by the
            ' displayed text.
            For nProd = CbPolarity.Items.Count - 1 To 0 Step -1
                If Val(GetItemData(CbPolarity, nProd)) = v1(3) Then
                    CbPolarity.SelectedIndex = nProd
                    Exit For
                End If
            Next nProd
            If CbPolarity.SelectedIndex < 0 Then
                DlgRet = 2
                Exit Sub
            End If
            CbPolarity.Enabled = bUnlock
            For nProd = CbOption1.Items.Count - 1 To 0 Step -1
                If Val(GetItemData(CbOption1, nProd)) = v1(4) Then
                    CbOption1.SelectedIndex = nProd
                    Exit For
                End If
            Next nProd
            If CbOption1.SelectedIndex < 0 Then
                DlgRet = 2
                Exit Sub
            End If
            ' The option list stays locked when it has one item, even when the run is unlocked.
            CbOption1.Enabled = bUnlock And (CbOption1.Items.Count > 1)

            'special case KT
            If ChkPlus.Visible Then
                ChkPlus.Enabled = bUnlock
                If strProd.StartsWith("KT") Then
                    ' For a copy the property is read from the source run held in DlgVar; a stored
                    ' value of 2 checks the box, which is then read-only and shown only when
                    ' checked.
                    If GetProp(IIf(bIsArray, DlgVar, v1(0)), "KT_ED_STEP", v2) Then ChkPlus.Checked = (v2 = 2)
                    ChkPlus.Enabled = False
                    ChkPlus.Visible = ChkPlus.Checked
                End If
            End If

            ' Copies keep the layer derived from the new name.
            If bIsArray = False Then
                CbLayer.Text = v1(6)
                CbLayer.Enabled = bUnlock
                BtnOK.Enabled = True
            End If
        Else
            'on suggère le premier nom libre
            For nE = Asc("A") To Asc("Z")
                If GetXRecord("Run", Chr(nE), v1) = 3 Then Exit For
            Next nE
            If nE <= Asc("Z") Then
                EdtName.Text = Chr(nE)
                EdtName.SelectionStart = 0
                EdtName.SelectionLength = 50
            End If
        End If

        'end
        bLoad = False
        EdtName.Focus()
    End Sub
	
	
	Private Sub EdtName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EdtName.TextChanged
		
		' This local flag shadows the field and only stops recursion, since assigning EdtName.Text
		' below raises this event again.
		Static bStop As Boolean
		Dim sName As String
		Dim sLayer As String
		Dim nE As Short
		
		If bStop Then Exit Sub
		bStop = True
		
		'mise à jour du nom
		sName = LTrim(EdtName.Text)
		' Leading blanks are removed as typed; trailing blanks stay in the box but are ignored for
		' the layer and the OK button.
		EdtName.Text = sName
		
		'mise à jour du layer
		If CbLayer.Enabled Then
			sLayer = ""
			sName = RTrim(sName)
			If sName <> "" Then
				' Spaces become underscores, e.g. "Run 1" gives "L_Run_1"; the search restarts at
				' nE, where the replaced space was, to find the next one.
				sLayer = "L_" & sName
				nE = InStr(1, sLayer, " ")
				Do While nE > 0
					sLayer = Microsoft.VisualBasic.Left(sLayer, nE - 1) & "_" & Mid(sLayer, nE + 1)
					nE = InStr(nE, sLayer, " ")
				Loop 
			End If
			CbLayer.Text = sLayer
			' Keeps the placeholder list entry in step with the derived layer.
			CbLayer.Items.Item(0) = sLayer
		End If
		
		'validité du bouton OK
		BtnOK.Enabled = (sName <> "") And (CbProduct.SelectedIndex >= 0)
		bStop = False
		
	End Sub
	
	
	Private Sub CbProduct_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CbProduct.SelectedIndexChanged
		
		Dim nProd As Short
		Dim nE As Short
		Dim sName As String
		Dim nR As Short
		
		nProd = CbProduct.SelectedIndex
		If nProd < 0 Or bStop Then Exit Sub
		sName = product(nProd)
		
		' on vide les listes
		CbPolarity.Items.Clear()
		CbRating.Items.Clear()
		' Options are cleared here only for ITC; otherwise they are rebuilt when a polarity gets
		' selected.
		If sName = "ITC" Then CbOption1.Items.Clear()
		
		' la liste des assemblages
		For nE = 1 To 20
			' Ratings come from slots 1 to 20 until GetProdRating returns 0; Str adds a leading
			' blank, e.g. " 630 A".
			nR = GetProdRating(sName, nE)
			If nR = 0 Then Exit For
			CbRating.Items.Add(Str(nR) & " A")
		Next nE
		CbRating.Enabled = True
		' Selecting the first rating starts the polarity and option cascade.
		CbRating.SelectedIndex = 0
		ChkPlus.Visible = ((sName = "KTA") Or (sName = "KTC")) And bLoad
		If Not bLoad And ChkPlus.Visible And ChkPlus.Enabled Then ChkPlus.Checked = False
		BtnOK.Enabled = (EdtName.Text <> "")
	End Sub
	
	
	Private Sub CbRating_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CbRating.SelectedIndexChanged
		
		Dim nProd As Short
		Dim sName As String
		Dim nR, nSelP, nP, nD As Short
		
		nProd = CbProduct.SelectedIndex
		If nProd < 0 Or bStop Then Exit Sub
		sName = product(nProd)
		
		nProd = CbRating.SelectedIndex
		If nProd >= 0 Then
			' Val reads the leading number, so " 630 A" gives 630.
			nR = Val(CbRating.Items(nProd))
			nSelP = CbPolarity.SelectedIndex
			If nSelP >= 0 Then nSelP = Val(GetItemData(CbPolarity, nSelP))
			
			' on vide la liste
			nD = -1
			nP = TRINPE
			If sName = "ITC" Then nP = TRIN2PE
			CbPolarity.Items.Clear()
			
			' la nouvelle liste
			For nProd = 1 To 20
				Dim nPol As Short = GetProdPol(sName, nR, nProd)
				' 0 ends the list and GRAYED skips an entry.
				If nPol = 0 Then Exit For
                If nPol <> GRAYED Then
                    CbPolarity.Items.Add(GetPolName(nPol, sName))
                    SetItemData(CbPolarity, nPol)
                    ' The previously selected polarity wins wherever it appears; otherwise the
                    ' first default (TRINPE, or TRIN2PE for ITC) is used, and index 0 when neither
                    ' is offered.
                    If (nPol = nSelP) Or ((nPol = nP) And (nD < 0)) Then nD = CbPolarity.Items.Count - 1
                End If
            Next nProd
			CbPolarity.Enabled = True
			If nD < 0 Then nD = 0
			' Raises CbPolarity_SelectedIndexChanged, which rebuilds the options.
			CbPolarity.SelectedIndex = nD
		End If
		
	End Sub
	
	
	Private Sub CbPolarity_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CbPolarity.SelectedIndexChanged
		
		Dim nProd As Short
		Dim sName As String
		Dim nR, nPol, nSelO, nO, nD As Short
		
		nProd = CbProduct.SelectedIndex
		If nProd < 0 Or bStop Then Exit Sub
		sName = product(nProd)
		
		nProd = CbRating.SelectedIndex
		If nProd < 0 Then Exit Sub
		nR = Val(CbRating.Items(nProd))
		
		nProd = CbPolarity.SelectedIndex
		If nProd < 0 Then Exit Sub
        nPol = Val(GetItemData(CbPolarity, nProd))
		
		'anciennes options
		nSelO = CbOption1.SelectedIndex
		If nSelO >= 0 Then nSelO = Val(GetItemData(CbOption1, nSelO))
		nD = -1
		nO = -1
		If sName = "ITC" Then nO = IP42
		
		'on vide la liste
		CbOption1.Items.Clear()
		
		'la nouvelle liste
		For nProd = 1 To 20
			Dim nX As Short = GetProdOpt(sName, nR, nPol, nProd)
			If nX = 0 Then Exit For
            If nX <> GRAYED Then
                CbOption1.Items.Add(GetOptName(nX, sName))
                SetItemData(CbOption1, nX)
                ' As with polarity, the previous option wins, then IP42 for ITC, then the first
                ' item.
                If (nX = nSelO) Or ((nX = nO) And (nD < 0)) Then nD = CbOption1.Items.Count - 1
            End If
        Next nProd
		
		' A single option needs no choice.
		CbOption1.Enabled = CbOption1.Items.Count > 1
		If nD < 0 Then nD = 0
		CbOption1.SelectedIndex = nD
		
		'rating dynamique pour KTA et ITC
        If sName = "KTA" Or sName = "ITC" Then
            nSelO = nR
            nD = -1
            CbRating.Items.Clear()
            For nProd = 1 To 20
                nR = GetProdRating(sName, nProd)
                If nR = 0 Then Exit For
                If (nPol <> 6 Or nR = 2500 Or nR = 3200) And (nPol <> 8 Or nR = 2500) Then
                    If sName = "KTA" Or nPol <> 4 Or nR <> 630 Then
                        CbRating.Items.Add(Str(nR) & " A")
                        If nR = nSelO Then nD = CbRating.Items.Count - 1
                    End If
                End If
            Next nProd
            If nD < 0 Then nD = 0
            ' bStop keeps CbRating_SelectedIndexChanged from rebuilding the polarity list, which
            ' would discard the polarity just chosen and restart the cascade.
            bStop = True
            CbRating.SelectedIndex = nD
            bStop = False
        End If
    End Sub
	
	
	Private Sub BtnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOK.Click
		Dim strName As String
		Dim strCom As String
		strName = Trim(EdtName.Text)
		If strName = "" Then
			EdtName.Focus()
			Exit Sub
		End If
				
		Dim nProd As Short
		nProd = CbProduct.SelectedIndex
		If nProd < 0 Then
			CbProduct.Focus()
			Exit Sub
		End If
		
		strCom = Trim(EdtComment.Text)
		
		Dim sProd As String
		Dim nR As Short
		Dim nT As Short
		Dim nO1 As Short
		
		sProd = product(nProd)
		nProd = CbRating.SelectedIndex
		nR = Val(CbRating.Items(nProd))
		nProd = CbPolarity.SelectedIndex
		nT = Val(GetItemData(CbPolarity, nProd))
		nProd = CbOption1.SelectedIndex
		nO1 = Val(GetItemData(CbOption1, nProd))
		
		Dim sc As String
		Dim sCaract As String
		Dim sCaractPath As String
		Dim nI As Short
		Dim nJ As Short
		
		' Forbidden characters are < > / \ : ? * | , ` and the double quote.
		sCaractPath = "<>/\" & Chr(58) & "?*|," & "`" & Chr(34)
		sc = strName
		' Pass 0 checks the name and pass 1 the layer text; after the loop sc holds the trimmed
		' layer, which is stored as field 6.
		For nI = 0 To 1
			For nJ = Len(sCaractPath) To 1 Step -1
				sCaract = Mid(sCaractPath, nJ, 1)
				If InStr(1, sc, sCaract) <> 0 Then
					MsgBox(Language.GetMsg(691), MsgBoxStyle.OkOnly, "GaltaZo")
					If nI = 0 Then
						EdtName.Focus()
						EdtName.SelectionStart = 0
						EdtName.SelectionLength = 50
					Else
						CbLayer.Focus()
						CbLayer.SelectionStart = 0
						CbLayer.SelectionLength = 50
					End If
					Exit Sub
				End If
			Next nJ
			sc = Trim(CbLayer.Text)
		Next nI
		
		Dim v1 As Object
		Dim v2 As Object
		
		' The field order matches what Load reads: name, product, rating, polarity code, option
		' code, comment, layer.
		v1 = New Object() {strName, sProd, nR, nT, nO1, strCom, sc}
		If strModif = "" Then
            ' A new or copied run must not inherit RunProp data left under the same name.
            nI = AddXRecord("Run", strName, v1)
            If nI = 0 Then DelXRecord("RunProp", strName)
        Else
            nI = ModifyXRecord("Run", strModif, v1)
            If nI = 0 Then
                Dim oSS As Autodesk.AutoCAD.Interop.AcadSelectionSet
                ' Entities tagged with the old name get the new run name in their attributes,
                ' labels and bill of materials.
                oSS = GetEntities(strModif, "DEV")
                If Not oSS Is Nothing Then UpdateAttRun(strName, oSS, False)
                oSS = GetEntities(strModif, "DEVLABEL")
                If Not oSS Is Nothing Then UpdateAttRun(strName, oSS, True)
                oSS = GetEntities(strModif, "LABEL")
                If Not oSS Is Nothing Then UpdateRunLabel(strName, oSS, False)
                oSS = GetEntities(strModif, "BOM")
                If Not oSS Is Nothing Then UpdateBOM(strName, oSS)

                If strName <> strModif Then DelXRecord("Runprop", strName)
                ' Existing run properties are dropped when the product family (its first two
                ' letters) changes; otherwise they move to the new name by rewriting field 0.
                If GetXRecord("RunProp", strModif, v2) = 0 Then
                    If Microsoft.VisualBasic.Left(v1(1), 2) <> Microsoft.VisualBasic.Left(strProd, 2) Then
                        DelXRecord("RunProp", strModif)
                    ElseIf strName <> strModif Then
                        v2(0) = strName
                        ModifyXRecord("RunProp", strModif, v2)
                    End If
                End If

                ' Keeps the active run pointing at the renamed record.
                If Run.CurrentRun(0) = strModif Then SetRun(strName)
            End If
        End If

        ' A nonzero result leaves the dialog open: 2 shows message 690 and any other failure shows
        ' message 691.
        If nI Then
            If nI = 2 Then
                nI = 690
            Else
                nI = 691
            End If
            MsgBox(Language.GetMsg(nI), MsgBoxStyle.OkOnly, "GaltaZo")
            EdtName.Focus()
            EdtName.SelectionStart = 0
            EdtName.SelectionLength = 50
            Exit Sub
        End If

        ' KT_ED_STEP is stored as 2 when the box is checked and cleared with Nothing otherwise.
        If ChkPlus.Visible Then
            sCaract = ""
            If sProd.StartsWith("KT") Then sCaract = "KT_ED_STEP"
            If sCaract <> "" Then
                If ChkPlus.Checked Then
                    v2 = 2
                Else
                    v2 = Nothing
                End If
                SetProp(strName, sCaract, v2)
            End If
        End If
		' Hands the saved name back to the caller.
		DlgVar = strName
		DlgRet = 1
        Close()
    End Sub
	
	Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCancel.Click
		' 2 tells the caller that nothing was saved.
		DlgRet = 2
        Close()
    End Sub

    Private Sub BtnOK_PaddingChanged(sender As System.Object, e As System.EventArgs) Handles BtnOK.PaddingChanged

    End Sub
End Class
