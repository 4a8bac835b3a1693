' Tracks the drawing's current run, a record read from the drawing's XRecords, and checks its
' product, rating, polarity and option against catalog tables. It also uses that result to enable
' or disable commands. Catalog data comes from Execute, which calls methods on the Cat_* types by
' name; those calls take inputs and return results through the shared KVar, KVar2 and KVar3
' variables. SetRun loads a run, stores its name under "Current"/"Run" and then calls IsDisabled
' to refresh command states. IsDisabled in turn reloads the run through SetRun when the active
' drawing has changed. The property helpers keep name/value pairs in a single XRecord array after
' a leading name element.
Imports Autodesk.AutoCAD.Interop

Module Run

    ''' <summary>
    ''' Run record in use: element 1 is the product, 2 the rating, 3 the polarity and 4 the option,
    ''' and an empty element 0 means no run (RunInCaption).
    ''' </summary>
    Public CurrentRun
    ''' <summary>
    ''' KVar is written before an Execute call and read back as the catalog method's result array.
    ''' KVar2 doubles as the config-filter flag set by GetProdName, and GetProdOpt swaps polarity
    ''' into it temporarily. KVar3 is set True before each _Profiles call.
    ''' </summary>
    Public KVar
    Public KVar2
    Public KVar3
    ''' <summary>
    ''' True only when the rating, polarity and option were each found in the catalog lists;
    ''' IsDisabled uses it for every command below level 5.
    ''' </summary>
    Private RunEnabled As Boolean
    ''' <summary>
    ''' Drawing the current state was loaded for; IsDisabled compares it with ThisDrawing() to
    ''' detect a document switch.
    ''' </summary>
    Private DrawingRun As AcadDocument

    ''' <summary>
    ''' GRAYED is what GetProdPol and GetProdOpt return for entries the config does not list;
    ''' GetOptName also accepts the negated option constants below (for example -N120 = -3).
    ''' </summary>
    Public Const GRAYED As Short = -1
    Public Const TRINPPE As Short = 1
    Public Const TRIPEN As Short = 2
    Public Const TRIPE As Short = 3
    Public Const TRINPE As Short = 4
    Public Const TRIN2PE As Short = 5
    Public Const TRINNPE As Short = 6
    Public Const LNPE As Short = 6
    Public Const TRINPER As Short = 7
    Public Const TRIPEN8 As Short = 8
    Public Const NONE As Short = 1
    Public Const IP42 As Short = 2
    Public Const IP54 As Short = 2
    Public Const N120 As Short = 3
    Public Const PEN As Short = 4
    Public Const RALG As Short = 5

    ''' <summary>
    ''' Returns True when the named run record loads, or when the name resolves to empty (no run).
    ''' An unknown name clears the state and returns False. "_CURRENT" resolves to element 1 of the
    ''' "Current"/"Run" record.
    ''' </summary>
    Public Function SetRun(ByVal name As String) As Boolean
        Dim res As Boolean = False

        If name = "_CURRENT" Then
            Dim xrec
            If GetXRecord("Current", "Run", xrec) = 0 Then
                name = xrec(1)
            Else
                name = ""
            End If
        End If

        If name <> "" Then
            Dim xrec
            If GetXRecord("Run", name, xrec) = 0 Then
                CurrentRun = xrec

                ' Remembers the run name so a later "_CURRENT" finds it, either by updating the
                ' existing pointer record or by creating {"Run", name}.
                If GetXRecord("Current", "Run", xrec) = 0 Then
                    xrec(1) = name
                    ModifyXRecord("Current", "Run", xrec)
                Else
                    xrec = New Object() {"Run", name}
                    AddXRecord("Current", "Run", xrec)
                End If

                Dim prod As String = CurrentRun(1)
                Dim rate As Short = CurrentRun(2)
                ' For products starting with "KT", a rating of 1200 is changed to 1250 in
                ' CurrentRun before validation.
                If Left(prod, 2) = "KT" Then
                    Select Case rate
                        Case 1200
                            rate = 1250
                            CurrentRun(2) = rate
                    End Select
                End If

                ' Validation is a chain: the rating must be among the first 21 profile ratings,
                ' the polarity in that rating's list, and the option in that polarity's list. A
                ' loop with no match leaves i at 22. A zero polarity or option jumps to nopol,
                ' leaving RunEnabled False while SetRun still succeeds.
                RunEnabled = False
                If Not (GetProdRating(prod, 1) = 0 Or rate = 0) Then
                    Dim i As Short
                    For i = 1 To 21
                        If GetProdRating(prod, i) = rate Then
                            Exit For
                        End If
                    Next
                    If i > 21 Or CurrentRun(3) = 0 Then GoTo nopol
                    For i = 1 To 21
                        If GetProdPol(prod, rate, i) = CurrentRun(3) Then
                            Exit For
                        End If
                    Next
                    If i > 21 Or CurrentRun(4) = 0 Then GoTo nopol
                    For i = 1 To 21
                        If GetProdOpt(prod, rate, CurrentRun(3), i) = CurrentRun(4) Then
                            Exit For
                        End If
                    Next
                    If i <= 21 Then RunEnabled = True
                End If
nopol:
                res = True
            End If
        End If

        If Not res Then
            CurrentRun = {"", "", 0, 0, 0, "", ""}

            DelXRecord("Current", "Run")
            RunEnabled = False

            ' An empty name counts as success: no run is selected and the state is cleared.
            res = (name = "")
        End If
        If res Then
            ' IsDisabled is called only for its side effect of refreshing command states for this
            ' drawing.
            DrawingRun = ThisDrawing()

            IsDisabled("")
        End If
        SetRun = res
    End Function

    ''' <summary>
    ''' Returns True when command func is disabled. Items are walked from last to first; level
    ''' starts at 5 and drops after each of "NewRun", "Run", "RunLabel", "Wizard" and "Dev". So the
    ''' cart and AllRuns items are always enabled, Run needs RunEnabled, and level 2 and lower also
    ''' need the product capability.
    ''' </summary>
    Public Function IsDisabled(ByRef func As String) As Boolean
        Dim dis, res As Boolean

        dis = True
        ' After a drawing switch, SetRun calls back into IsDisabled and updates the commands
        ' itself, so dis is cleared to skip a second update here.
        If DrawingRun IsNot ThisDrawing() Then
            SetRun("_CURRENT")
            dis = False
        End If

        Dim Item, cmd
        Dim i As Short, level As Short, stat As Boolean
        Item = New Object() {"Dev", "Alim", "Straight", "DirChg", "TapOff", "Acc", "Prop", "Wizard",
         "Line", "Rising", "RunLabel", "BOM", "NewBOM", "EditBOM",
         "DevLabel", "Supp", "Run", "NewRun", "AllRuns", "NewCart", "EditCart"}
        res = False
        level = 5
        Dim dev, prop As Boolean
        For i = UBound(Item) To 0 Step -1
            If level = 5 Then stat = True Else stat = RunEnabled
            If stat And level <= 2 Then
                If Item(i) <> "Prop" Then stat = GetProdCap(CurrentRun(1), CurrentRun(2), Item(i)) > 0
                ' prop collects whether Rising, Line or Wizard is enabled, and Wizard takes that
                ' value. dev collects whether any level-1 item, including the unchecked Prop, is
                ' enabled, and Dev takes that value.
                If stat And level = 2 Then prop = True
                If stat And level = 1 Then dev = True
            End If
            If Item(i) = "Wizard" Then stat = prop
            If Item(i) = "Dev" Then stat = dev
            If Item(i) = func Then res = stat

            ' Only items at level 3 or below are switched through ModifyCapItem; levels 4 and 5
            ' are never changed here.
            If dis And level <= 3 Then
                If stat Then cmd = "ENBL" Else cmd = "DSBL"
                Language.ModifyCapItem(Item(i), cmd)
            End If
            Select Case Item(i)
                Case "Run", "NewRun", "RunLabel", "Wizard", "Dev"
                    level -= 1
            End Select
        Next

        IsDisabled = Not res
    End Function

    ''' <summary>
    ''' vprod is either a Short (1-based index into Approd) or a String that must match an entry
    ''' exactly. fmt 0 gives the list name or "". fmt 1 drops a trailing "new" (index 1 gives
    ''' "KSAnew", shown as "KSA"), or falls back to vprod when not found. fmt 2 and above also
    ''' append a message and the first and last profile ratings. The call sets KVar2 as a side
    ''' effect.
    ''' </summary>
    Public Function GetProdName(ByVal vprod As Object, ByVal fmt As Short) As String
        Dim prod As Short, name As String
        Dim Approd
        Approd = New Object() {"KSAnew", "KSC", "", "ITC", "KHF", "KTA", "KTC", "KRA", "KRC"}
        name = ""
        If VarType(vprod) = VariantType.Short Then
            prod = vprod - 1
            If prod >= 0 And prod <= UBound(Approd) Then name = Approd(prod)
        End If
        If VarType(vprod) = vbString Then
            For prod = 0 To UBound(Approd)
                If Approd(prod) = vprod Then
                    name = vprod
                    Exit For
                End If
            Next
        End If
        Dim chg As Boolean
        chg = (name = "KSAold")
        If fmt > 0 Then
            If name = "" Then
                name = vprod
            Else
                Dim old As String
                Dim data, fr0, fr1
                old = name
                If Right(name, 3) = "new" Then name = Left(name, 3)
                If fmt > 1 Then
                    name += "   " + GetMsg(611 + prod)
                    data = KVar
                    KVar3 = True
                    Execute(old + "_Profiles")
                    fr0 = Format(KVar(0), "0")
                    ' Profiles come in triples, so the last rating is the first element of the
                    ' last triple, at UBound-2.
                    fr1 = Format(KVar(UBound(KVar) - 2), "0")
                    Format2(name, fr0, fr1)
                    KVar = data
                End If
            End If
        End If
        KVar2 = Not chg
        GetProdName = name
    End Function

    ''' <summary>
    ''' pol 3 to 8 maps to message 638+pol, with the product adjustments applied in order. For
    ''' example, KTA with pol 6 gives 645+1=646, and KRA with pol 3 gives 641-6=635. Values 41 and
    ''' 42 have fixed messages, and anything else gives "?".
    ''' </summary>
    Public Function GetPolName(ByVal pol As Short, ByVal prod As String) As String
        Dim i As Short, res As String
        Select Case pol
            Case 3 To 8
                i = 638 + pol
                If prod = "KHF" And pol = 4 Then i = 637
                If (prod = "KTA" Or prod = "KTC") AndAlso pol >= 5 Then i = 645 + pol - 5
                If prod = "KRA" Or prod = "KRC" Then i -= 6
                If prod = "ITC" Then i -= 9
                res = GetMsg(i)
            Case 41
                res = GetMsg(641)
            Case 42
                res = GetMsg(638)
            Case Else
                res = "?"
        End Select
        GetPolName = res
    End Function

    ''' <summary>
    ''' opt 1 to 6 maps to message 650+opt, and the negated constants give fixed labels. The final
    ''' ITC replacement affects every result, so -IP54 becomes "IP42" for ITC.
    ''' </summary>
    Public Function GetOptName(ByVal opt As Short, ByVal prod As String) As String
        Dim res As String
        Select Case opt
            Case 1 To 6
                If prod = "ITC" And opt = 1 Then
                    res = GetMsg(652).Replace("54", "20")
                Else
                    res = GetMsg(650 + opt)
                End If
            Case GRAYED
                If prod = "ITC" Then
                    res = "IP20"
                Else
                    res = ""
                End If
            Case -IP54
                res = "IP54"
            Case -N120
                res = "120mm2"
            Case -PEN
                res = "PEN(TNC)"
            Case -RALG
                res = "RAL7035"
            Case Else
                res = "?"
        End Select
        If prod = "ITC" Then res = res.Replace("54", "42")
        GetOptName = res
    End Function

    ''' <summary>
    ''' num is 1-based over rating triples: num=2 reads KVar(3). Out of range gives 0. With the
    ''' filter flag set, a product without a "Polarity" config entry reports 0 for num 1, which
    ''' SetRun treats as having no ratings.
    ''' </summary>
    Public Function GetProdRating(ByVal vprod As Object, ByVal num As Short) As Short
        Dim res As Short = 0, prodf As String
        prodf = GetProdName(vprod, 0)

        If CBool(KVar2) Then
            If num = 1 And GetParam("GaltaZo.CFG", prodf, "Polarity") = "" Then prodf = ""
        End If
        If prodf <> "" Then
            KVar3 = True
            Execute(prodf + "_Profiles")
            num = (num - 1) * 3
            If num >= 0 And num <= UBound(KVar) Then res = KVar(num)
        End If
        GetProdRating = res
    End Function

    ''' <summary>
    ''' The rating is passed to _Polarities in KVar, and entry num is read back. With the filter
    ''' set, values of 40 and above are looked up as "4" by substring match in the Polarity config
    ''' string. A value that is not found comes back as GRAYED.
    ''' </summary>
    Public Function GetProdPol(ByVal vprod As Object, ByVal rating As Short, ByVal num As Short) As Short
        Dim res As Short = 0, prodf As String
        prodf = GetProdName(vprod, 0)
        If prodf <> "" Then
            KVar = rating
            Execute(prodf + "_Polarities")
            num -= 1
            If num >= 0 And num <= UBound(KVar) Then
                res = KVar(num)
                If CBool(KVar2) Then
                    Dim i As Short
                    i = res
                    If i >= 40 Then i = 4
                    If InStr(1, GetParam("GaltaZo.CFG", prodf, "Polarity"), CStr(i)) = 0 Then res = GRAYED
                End If
            End If
        End If
        GetProdPol = res
    End Function

    Public Function GetProdOpt(ByVal vprod As Object, ByVal rating As Short, ByVal pol As Short, ByVal num As Short) As Short
        Dim res As Short = 0, prodf As String
        prodf = GetProdName(vprod, 0)
        If prodf <> "" Then
            KVar = rating
            ' Polarity travels to _Options in KVar2, and the old value is restored so the filter
            ' check below still sees the flag.
            Dim data : data = KVar2 : KVar2 = pol
            Execute(prodf + "_Options")
            KVar2 = data
            num -= 1
            If num >= 0 And num <= UBound(KVar) Then
                res = KVar(num)
                If CBool(KVar2) Then
                    ' An option that the config does not list comes back as GRAYED.
                    If InStr(1, GetParam("GaltaZo.CFG", prodf, "Option"), CStr(res)) = 0 Then res = GRAYED
                End If
            End If
        End If
        GetProdOpt = res
    End Function

    ''' <summary>
    ''' Returns 1 when cap appears anywhere in the _Caps list for this rating, otherwise 0.
    ''' </summary>
    Public Function GetProdCap(ByVal vprod As Object, ByVal rating As Short, ByVal cap As String) As Short
        Dim res As Short = 0, prodf As String, i As Short
        prodf = GetProdName(vprod, 0)
        If prodf <> "" Then
            KVar = rating
            Execute(prodf + "_Caps")
            For i = UBound(KVar) To 0 Step -1
                If KVar(i) = cap Then
                    res = 1
                    Exit For
                End If
            Next
        End If
        GetProdCap = res
    End Function

    Public Sub RunInCaption(ByRef dlg)
        Dim txt As String

        If CurrentRun(0) <> "" Then
            ' Str puts a leading space before a positive number, so a rating of 250 shows as "KSA
            ' 250 A".
            txt = GetProdName(CurrentRun(1), 1) + Str(CurrentRun(2)) + " A"
            dlg.Text += "  -  " + txt
        End If
    End Sub


#Region " Run properties access "
    Public Function SetProp(ByVal name As String, ByVal prop As String, ByVal val As Object) As Boolean
        SetProp = SetProp("RunProp", name, prop, val)
    End Function
    ''' <summary>
    ''' The record layout is {name, prop1, val1, prop2, val2, ...}. A value of Nothing deletes the
    ''' property, and Ninv=0 is also stored as a deletion because GetProp reports 0 for a missing
    ''' Ninv. Setting an unchanged value (same type, equal) writes nothing and returns False. For
    ''' example, {"R1","Ninv",3} plus Color=5 becomes {"R1","Ninv",3,"Color",5}.
    ''' </summary>
    Public Function SetProp(ByVal group As String, ByVal name As String, ByVal prop As String, ByVal val As Object) As Boolean
Retry:
        If val Is Nothing Then Return DelProp(group, name, prop)

        If prop = "Ninv" AndAlso val = 0 Then
            val = Nothing
            GoTo Retry
        End If

        Dim res As Boolean = False, xrec
        If GetXRecord(group, name, xrec) <> 0 Then
            xrec = {name, prop, val}
            res = (AddXRecord(group, name, xrec) = 0)
        Else
            Dim sz, i As Short
            sz = UBound(xrec)
            For i = sz - 1 To 1 Step -2
                If xrec(i) = prop Then
                    res = (VarType(val) <> VarType(xrec(i + 1)))
                    If Not res Then res = (val <> xrec(i + 1))
                    If Not res Then GoTo Fin
                    xrec(i + 1) = val
                    ' Setting i to -10 ends the loop (Next makes it -12) and marks the property as
                    ' found, so the append below is skipped.
                    i = -10
                End If
            Next
            If i > -10 Then
                ReDim Preserve xrec(sz + 2)
                xrec(sz + 1) = prop
                xrec(sz + 2) = val
            End If
            res = (ModifyXRecord(group, name, xrec) = 0)
        End If
Fin:
        SetProp = res
    End Function
    Public Function GetProp(ByVal name As String, ByVal prop As String, ByRef val As Object) As Boolean
        GetProp = GetProp("RunProp", name, prop, val)
    End Function
    ''' <summary>
    ''' A backward search returns the last matching pair. A missing Ninv sets val to 0 but still
    ''' returns False, and KT_ED_STEP counts as True only when its stored value equals 2.
    ''' </summary>
    Public Function GetProp(ByVal group As String, ByVal name As String, ByVal prop As String, ByRef val As Object) As Boolean
        Dim res As Boolean = False, xrec
        If GetXRecord(group, name, xrec) = 0 Then
            For i As Short = UBound(xrec) - 1 To 1 Step -2
                If xrec(i) = prop Then
                    val = xrec(i + 1)
                    res = True
                    i = -10
                End If
            Next
        End If
        Select Case prop
            Case "Ninv"
                If Not res Then val = 0
            Case "KT_ED_STEP"
                If res Then res = (val = 2)
        End Select
        GetProp = res
    End Function
    Public Function DelProp(ByVal name As String, ByVal prop As String) As Boolean
        DelProp = DelProp("RunProp", name, prop)
    End Function
    ''' <summary>
    ''' Later pairs are shifted down two slots and the array is shrunk. For example, deleting "A"
    ''' from {"R1","A",1,"B",2} leaves {"R1","B",2}. Removing the only pair deletes the whole
    ''' record.
    ''' </summary>
    Public Function DelProp(ByVal group As String, ByVal name As String, ByVal prop As String) As Boolean
        Dim res As Boolean = False, xrec
        If GetXRecord(group, name, xrec) = 0 Then
            Dim i, sz As Short
            sz = UBound(xrec)
            For i = sz - 1 To 1 Step -2
                If xrec(i) = prop Then
                    If sz = 2 Then
                        res = (DelXRecord(group, name) = 0)
                    Else
                        Dim j As Short
                        For j = i To sz - 3
                            xrec(j) = xrec(j + 2)
                            xrec(j + 1) = xrec(j + 3)
                        Next
                        ReDim Preserve xrec(sz - 2)
                        res = (ModifyXRecord(group, name, xrec) = 0)
                    End If
                    i = -10
                End If
            Next
        End If
        DelProp = res
    End Function
#End Region


    ''' <summary>
    ''' Resolves cmd to a public method on a catalog type and invokes it with no arguments, so all
    ''' data moves through the KVar variables. A leading "_" prefixes the current product. The first
    ''' two characters of the product choose the type, and "new_" is folded away. For example,
    ''' "KSAnew_Profiles" becomes method "KSA_Profiles_" on Cat_KS.
    ''' </summary>
    Public Sub Execute(ByVal cmd As String)
        'check reference
        Dim ref As String = "", func As String, i As Short
        If Left(cmd, 1) = "_" Then
            ref = CurrentRun(1)
            cmd = ref + cmd
        ElseIf Left(cmd, 1) = "K" Or Left(cmd, 2) = "IT" Then
            i = InStr(cmd, "_")
            ref = Left(cmd, i - 1)
        End If
        func = ""
        If ref <> "" Then
            func = Left(ref, 2)
            func = "Cat_" + func
        End If
        If func <> "" Then
            ' A double underscore is collapsed by dropping the command's third character.
            If InStr(cmd, "__") > 0 Then
                cmd = Left(cmd, 2) + Mid(cmd, 4)
            End If
            If Right(cmd, 1) <> "_" Then
                cmd += "_"
            End If
            cmd = Replace(cmd, "new_", "_")
        End If
        Dim tp As Type
        Select Case func
            Case "Cat_KS" : tp = GetType(Cat_KS)
            Case "Cat_KT" : tp = GetType(Cat_KT)
            Case "Cat_KR" : tp = GetType(Cat_KR)
            Case "Cat_IT" : tp = GetType(Cat_IT)
            Case "Cat_KH" : tp = GetType(Cat_KHF)
            ' An unknown prefix or a missing method returns silently, leaving KVar unchanged.
            Case Else : Exit Sub
        End Select
        Dim met As Reflection.MethodInfo = tp.GetMethod(cmd)
        If met IsNot Nothing Then met.Invoke(Nothing, Nothing)
    End Sub

End Module
