''' <summary>
''' Scripts the tap-off and modular tap-off dialogs, the table editors and the reference and
''' dimension builders, then checks three things: the dialog dumps, the device array left in DlgVar,
''' and the drawing. Most tests build a run with NewRunLines and append commands. Typed returns
''' everything the session printed, and More returns only what its own lines print. Current skips
''' the dialog by writing a run record and making it current, because the table editors read the run
''' through CurrentRun. Col turns one column of a flat table into a comma list, so an edited column
''' compares as a single string.
''' </summary>
Public Class CatalogTests
    ''' <summary>
    ''' A run record of the product made current in a new drawing.
    ''' </summary>
    Private Sub Current(prod As String, rating As Short, pol As Short, opt As Short)
        ' Typed with no lines gives the fresh drawing the run record is written into.
        Typed()
        ' Fields follow the run record layout the run tests compare against: name, product,
        ' rating, polarity, option, an empty field and the layer name.
        AddXRecord("Run", "R", New Object() {"R", prod, rating, pol, opt, "", "L_R"})
        ' Adding the record does not make it current; SetRun does, so CurrentRun(2) and
        ' CurrentRun(3) hold this rating and polarity afterwards.
        SetRun("R")
    End Sub

    ''' <summary>
    ''' Column of a table: every step-th value from first, joined by commas.
    ''' </summary>
    Private Function Col(t As Object, first As Integer, stp As Integer) As String
        Dim s As New List(Of String)
        ' UBound bounds the walk, so a short last row is cut off rather than read past. With first
        ' 1 and step 9, the nine values checked after _Straights come from indexes 1, 10, ..., 73.
        For i As Integer = first To UBound(t) Step stp
            ' CStr gives decimal text, so a code written as &H1863S compares as "6243".
            s.Add(CStr(t(i)))
        Next
        ' No spaces after the commas, and a start past UBound gives an empty string.
        Return Join(s.ToArray(), ",")
    End Function

    Private Function TypedLf(ParamArray lines() As String) As String
        ' Dumps end lines with CRLF; removing every CR lets the assertions close item lists with
        ' vbLf alone.
        Return Typed(lines).Replace(vbCr, "")
    End Function

    <Fact>
    Public Sub TapOffOnKsShowsItsFamiliesRatingsTypesAndUnitsAndOkReturnsTheUnit()
        ' Product index #1 is KSC in the new-run product list.
        Dim lines As New List(Of String)(NewRunLines("A", "#1", "#0"))
        ' Each "?" prints the open dialog, and BtnCancel then closes it with no result.
        lines.AddRange({"TAPOFF", "?", "BtnCancel"})
        Dim out As String = TypedLf(lines.ToArray())
        ' KSC leaves out family &H7800; &H6400 (modular frames) is always left out.
        Assert.Contains("OptUtil7: RadioButton """ & GetMsg(1372) & """ enabled visible", out)
        ' Option slots the product does not use stay hidden under their placeholder captions.
        Assert.Contains("OptUtil8: RadioButton ""Util8"" enabled hidden", out)
        Assert.Contains("index=0 items: ""Fuse switch 22x58"" ""Fuse switch NH"" ""Fuse switch BS88"" ""Cylinder and NH fuses"" " &
                        """D-type and NH fuses"" ""BS88 fuses"" ""Up to 1250 A"" ""Up to 630 A""" & vbLf, out)
        Assert.Contains("CbTyp: ComboBox ""IP55  |  3L+N+PE"" enabled visible index=0 items: ""IP55  |  3L+N+PE"" ""IP55  |  3L+PEN""" & vbLf, out)
        Assert.Contains("OptTapOff1: RadioButton ""125 A  -  KSB160SDF4"" enabled visible checked", out)
        ' Cancel leaves DlgVar Nothing and inserts nothing, as the next assertion also checks.
        Assert.Null(DlgVar)
        Assert.Equal(0, ThisDrawing().ModelSpace.Count)
        ' More continues the same drawing. CbProp=#1 switches to the second family, "Fuse switch
        ' NH", and OK accepts the second unit.
        out = More("TAPOFF", "CbProp=#1", "?", "OptTapOff2", "BtnOK")
        Assert.Contains("OptTapOff3: RadioButton ""400 A  -  KSB400SDF4"" enabled visible", out)
        Assert.Contains("OptTapOff4: RadioButton ""TapOff4"" enabled hidden", out)
        ' The result is the unit code followed by id, value, flag triples: 210 carries the
        ' reference and 209 the block name.
        Assert.Equal(New Object() {16236S, 210S, "KSB250SDF4", 0, 209S, "KSB_12_250sdf4", 0}, DlgVar)
        ' OK, unlike Cancel, also inserts the unit, so model space is no longer empty.
        Assert.NotEqual(0, ThisDrawing().ModelSpace.Count)
    End Sub

    <Fact>
    Public Sub TapOffOnKtKeepsTheBitOfColumnThreeAndLabelsUnitsByTheirText()
        ' Product #3 is KTA.
        Dim lines As New List(Of String)(NewRunLines("T", "#3", "#5"))
        lines.AddRange({"TAPOFF", "OptUtil6", "?", "OptUtil2", "?", "OptTapOff2", "BtnOK"})
        ' Element 0 is the text before the first dump, so dialogs(1) is the dump after OptUtil6
        ' and dialogs(2) the dump after OptUtil2.
        Dim dialogs() As String = Split(TypedLf(lines.ToArray()), "DIALOG")
        Assert.Contains("CbProp: ComboBox """ & GetMsg(1346) & """", dialogs(1))
        Assert.Contains("OptTapOff2: RadioButton ""630 A  -  KTB0630SE4L(G)"" enabled visible", dialogs(2))
        ' Besides the KS-style 210 and 209 triples, a KT result carries a 211 triple with the
        ' value 2048.
        Assert.Equal(New Object() {17452S, 210S, "KTB0630SE4L(G)", 0, 209S, "KT_20_630se4L", 0, 211S, 2048S, 0}, DlgVar)
    End Sub

    <Fact>
    Public Sub TapOffOnItLeavesOutTheDeadRows()
        Dim lines As New List(Of String)(NewRunLines("I", "#2", "#0"))
        lines.AddRange({"TAPOFF", "?", "BtnOK"})
        Dim out As String = TypedLf(lines.ToArray())
        Assert.Contains("OptUtil2: RadioButton """ & GetMsg(1375) & """ enabled visible", out)
        Assert.Contains("OptUtil3: RadioButton ""Util3"" enabled hidden", out)
        ' Only three family items are listed, matching the three visible utility options.
        Assert.Contains("items: """ & GetMsg(1376) & """ """ & GetMsg(1378) & """ """ & GetMsg(1379) & """" & vbLf, out)
        ' With a single type in the list, the combo box is shown but disabled.
        Assert.Contains("CbTyp: ComboBox ""IP42  |  3L+N+PE"" disabled visible index=0 items: ""IP42  |  3L+N+PE""" & vbLf, out)
        Assert.Contains("OptTapOff1: RadioButton ""63 A  -  ITSM000E42EB1E"" enabled visible checked", out)
        Assert.Equal(New Object() {18468S, 210S, "ITSM000E42EB1E", 0, 209S, "IT_t63", 0, 211S, 2048S, 0}, DlgVar)
    End Sub

    <Fact>
    Public Sub TapOffOnKrIsRefusedBeforeTheDialog()
        ' Product #5 is KRA.
        Dim lines As New List(Of String)(NewRunLines("R", "#5", "#0"))
        lines.AddRange({"TAPOFF", "?"})
        Dim out As String = Typed(lines.ToArray())
        ' The run itself is enabled, so the refusal comes from the tap-off command and not from a
        ' disabled run.
        Assert.False(IsDisabled("Straight"))
        Assert.Contains(GetMsg(1910), out)
        Assert.DoesNotContain("DIALOG", out)
    End Sub

    <Fact>
    Public Sub ModularTapOffOffersOnlyTheChoicesItsRulesAllow()
        Dim lines As New List(Of String)(NewRunLines("A", "#0", "#0"))
        ' The dumps follow, in order: the frame and finish choice; CbProp2; CbProp5; CbProp6=#2;
        ' the move to Front with a breaker; CbProp2 back; Accessory; and the bottom double frame.
        ' That gives d(1) to d(8).
        lines.AddRange({"MODTAPOFF", "CbProp4=#1", "CbProp6=#1", "?", "CbProp2=#1", "?", "CbProp5=#1", "?", "CbProp6=#2", "?",
                        "CbProp13=#1", "CbProp4=#2", "?", "CbProp2=#0", "?", "CbProp13=#3", "?",
                        "CbProp1=#1", "CbProp3=#1", "?", "BtnCancel"})
        Dim d() As String = Split(TypedLf(lines.ToArray()), "DIALOG")
        ' Top, front single 270: sockets, panel cut-outs, 90x100 gives 1 or 2 outputs.
        Assert.Contains("CbProp13: ComboBox ""Top"" enabled visible index=0 items: ""Top"" ""Front"" ""Bottom"" ""Accessory""" & vbLf, d(1))
        Assert.Contains("items: ""None"" ""Sockets"" ""Connectors"" ""Blank""" & vbLf, d(1))
        Assert.Contains("CbProp6: ComboBox ""90x100"" enabled visible index=1 items: ""65x85"" ""90x100"" ""100x107""" & vbLf, d(1))
        Assert.Contains("CbProp7: ComboBox ""1"" enabled visible index=0 items: ""1"" ""2""" & vbLf, d(1))
        ' The label counts plates in the current configuration; it rises to 5 once the double
        ' frame is chosen.
        Assert.Contains("LbPlates: Label ""Plates 1 of 3""", d(1))
        Assert.Contains("items: ""1"" ""2"" ""3"" ""4""" & vbLf, d(2))
        Assert.Contains("CbProp6: ComboBox ""25 mm"" enabled visible index=0 items: ""25 mm"" ""32 mm"" ""40 mm"" ""50 mm""" & vbLf, d(3))
        Assert.Contains("items: ""1"" ""2"" ""3"" ""4"" ""5"" ""6""" & vbLf, d(3))
        Assert.Contains("CbProp7: ComboBox ""1"" enabled visible index=0 items: ""1""" & vbLf, d(4))
        ' Front takes a breaker; a blank finish gives 21 modules on 423, 8 or 12.5 on 270.
        Assert.Contains("items: ""None"" ""Sockets"" ""Breaker"" ""Connectors"" ""Blank""" & vbLf, d(5))
        Assert.Contains("CbProp7: ComboBox ""21"" enabled visible index=0 items: ""21""" & vbLf, d(5))
        Assert.Contains("CbProp7: ComboBox ""12.5"" enabled visible index=1 items: ""8"" ""12.5""" & vbLf, d(6))
        Assert.Contains("CbProp5: ComboBox ""0"" enabled visible index=0 items: ""0""" & vbLf, d(7))
        ' Bottom double: no top, rear and second rows; the hidden top's sockets no longer count; 3 rails with 1 bar.
        Assert.Contains("items: ""Front"" ""Front 2"" ""Bottom"" ""Rear"" ""Rear 2"" ""Accessory""" & vbLf, d(8))
        Assert.Contains("LbPlates: Label ""Plates 1 of 5""", d(8))
        Assert.Contains("CbProp4: ComboBox ""1"" enabled visible index=0 items: ""1"" ""2""" & vbLf, d(8))
        Assert.Contains("CbProp5: ComboBox ""0"" enabled visible index=0 items: ""0"" ""1"" ""2"" ""3""" & vbLf, d(8))
        ' Front breaker, top sockets, then a bottom frame hides top: front comes back with its breaker.
        ' A cut-out width past what a Short holds is taken and leaves the plate uncounted.
        Dim out As String = More("MODTAPOFF", "CbProp13=#1", "CbProp4=#2", "CbProp13=#0", "CbProp4=#1", "CbProp1=#1", "?",
                                 "CbProp3=#1", "CbProp13=#1", "CbProp4=#4", "EdtProp5=40000", "EdtProp6=50", "?", "BtnCancel").Replace(vbCr, "")
        ' d is reused for the second session, whose output had its CRs removed separately because
        ' More is not wrapped by TypedLf.
        d = Split(out, "DIALOG")
        Assert.Contains("CbProp13: ComboBox ""Front""", d(1))
        Assert.Contains("CbProp4: ComboBox ""Breaker""", d(1))
        ' The oversized width stays in the text box as typed instead of being rejected.
        Assert.Contains("EdtProp5: TextBox ""40000""", d(2))
        Assert.Contains("LbPlates: Label ""Plates 1 of 5""", d(2))
        ' An overflowing entry must not surface as an error anywhere in the output.
        Assert.DoesNotContain("Error", out)
    End Sub

    <Fact>
    Public Sub ModularTapOffNeedsABreakerAndASocketPlateAndReturnsTheFrame()
        Dim lines As New List(Of String)(NewRunLines("A", "#0", "#0"))
        ' Each "OK" answers a message box after a refused BtnOK, so three presses are refused
        ' before the fourth one, with the blank bottom plate, is accepted.
        lines.AddRange({"MODTAPOFF", "CbProp2=#1", "CbProp4=#1", "CbProp13=#1", "CbProp4=#4", "CbProp13=#2", "CbProp4=#3", "?",
                        "BtnOK", "OK", "CbProp13=#1", "CbProp4=#2", "CbProp5=#1", "BtnOK", "OK",
                        "CbProp13=#0", "CbProp4=#3", "BtnOK", "OK", "CbProp4=#1", "CbProp5=#1", "CbProp6=#3", "BtnOK"})
        Dim out As String = TypedLf(lines.ToArray())
        Assert.Contains("LbPlates: Label ""Plates 3 of 3""", out)
        Assert.Contains("BtnOK: Button ""OK"" enabled", out)
        ' The three refusal messages appear in this order and on consecutive lines.
        Assert.Contains("MSGBOX: " & GetMsg(2349) & vbLf & "MSGBOX: " & GetMsg(2351) & vbLf & "MSGBOX: " & GetMsg(2350) & vbLf, out)
        ' One slash-separated key=value block per plate, each closed by "|", with Config naming
        ' the position: top, front, then bottom.
        Dim cfg As String = "/FramePos=front/FrameW=423/FrameH=single/PlateType=sockets/SocketType=wander/SocketCutOut=50/NbOutputs=1/Color=9001/Config=top|" &
            "/FramePos=front/FrameW=423/FrameH=single/PlateType=breaker/BreakerType=nsxm/NbPoles=3/Color=9001/Config=front|" &
            "/FramePos=front/FrameW=423/FrameH=single/PlateType=blank/Color=9001/Config=bottom|"
        ' The whole configuration string is returned as the value of a 223 triple after the
        ' reference and block triples.
        Assert.Equal(New Object() {25602S, 210S, "KSD423MF41", 0, 209S, "KSD_423MF41", 0, 223S, cfg, 0}, DlgVar)
    End Sub

    <Fact>
    Public Sub TablesComeBackEditedAsTheDialogsAndTheInsertionReadThem()
        Current("KSC", 160, 4, 1)
        ' KVar and KVar2 are the inputs the executed editors read; here they are the run's rating
        ' and polarity slots.
        KVar = CurrentRun(2) : KVar2 = CurrentRun(3)
        ' _Straights edits KVar in place; its rows are nine values wide, so every column is read
        ' with step 9.
        Execute("_Straights")
        ' A -1 in the code column marks a row the current run does not offer; the last row here is
        ' such a row.
        Assert.Equal("6243,6275,5639,5636,6664,6659,7687,7684,-1", Col(KVar, 1, 9))
        Assert.Equal("3000,3000,3000,3000,2500,800,0,0,3000", Col(KVar, 2, 9))
        Assert.Equal("0,0,0,0,2000,0,0,0,0", Col(KVar, 3, 9))
        Assert.Equal("0,0,0,0,0,0,400,400,0", Col(KVar, 4, 9))
        Assert.Equal("1,1,4096,4096,1,1,4096,4096,4096", Col(KVar, 8, 9))
        Current("ITC", 250, 4, 2)
        KVar = CurrentRun(2) : KVar2 = CurrentRun(3)
        Execute("_Alims")
        ' _Alims rows are twelve values wide. At 250 A the third and fourth codes are live.
        Assert.Equal("2049,2050,4993,4994,5025,5026,-1,-1,3596,3595", Col(KVar, 1, 12))
        Current("ITC", 630, 5, 2)
        KVar = CurrentRun(2) : KVar2 = CurrentRun(3)
        Execute("_Alims")
        ' At 630 A with polarity 5 the same two rows become -1, so the edit depends on rating or
        ' polarity.
        Assert.Equal("2049,2050,-1,-1,5025,5026,-1,-1,3596,3595", Col(KVar, 1, 12))
    End Sub

    <Fact>
    Public Sub ModifMatchesByTheMaskOfItsCodeAndEditsTheRegisteredTable()
        ' Rows are three wide, with the code at index 1 and the editable value at index 2. The
        ' fifth row's code is -1S, and the sixth row starts with "X".
        Dim t() As Object = {0, &H1863S, 0, 0, &H1862S, 0, 0, &H1843S, 0, 0, &H7E05S, 0, 0, -1S, 0, "X", &H1861S, 0}
        ' Registers t with its first code at index 1 and a row stride of 3; later Modif calls with
        ' a code edit this table.
        Modif(t, 1, 3)
        ' The third argument is the offset from the code to the slot written, so 1 writes the
        ' value next to the code.
        Modif(&H1863S, "e", 1)
        Assert.Equal("e,0,0,0,0,0", Col(t, 2, 3))
        ' &H1860 reaches &H1863 and &H1862 but not &H1843.
        Modif(&H1860S, "v", 1)
        ' The row after the -1S code keeps 0 here and in every later check, although its code
        ' &H1861 shares the same high bits.
        Assert.Equal("v,v,0,0,0,0", Col(t, 2, 3))
        ' &H1800 also reaches &H1843.
        Modif(&H1800S, "s", 1)
        Assert.Equal("s,s,s,0,0,0", Col(t, 2, 3))
        Modif(&H7E00S, "n", 1)
        ' &H7E00 reaches &H7E05.
        Assert.Equal("s,s,s,n,0,0", Col(t, 2, 3))
        ' Cat_KR.vb:508-509: sub-number bits without variant bits match every variant.
        Dim k() As Object = {10820S, 0, 10788S, 0, 10821S, 0, 10849S, 0, 10881S, 0, 10850S, 0}
        ' Offset 0 writes into the code slot itself, so matched codes become -1.
        Modif(k, 0, 2)
        ' 10756 is &H2A04; it knocks out &H2A44 (10820) and &H2A24 (10788) but not &H2A45 (10821).
        Modif(10756S, -1S, 0)
        ' 10753 is &H2A01; it knocks out &H2A61 (10849) and &H2A81 (10881) but leaves &H2A62
        ' (10850).
        Modif(10753S, -1S, 0)
        Assert.Equal("-1,-1,10821,-1,-1,10850", Col(k, 0, 2))
        Dim z() As Object = {0}
        ' Registering at index 0 with stride 10 on a one-element table, then writing at offset 7,
        ' points past the array.
        Modif(z, 0, 10)
        Modif(0S, 5000, 7)
        Modif(z, 1, 12)
        Modif(0S, -1S, 0)
        ' Neither out-of-range write nor registration past UBound alters the table or raises an
        ' error.
        Assert.Equal(New Object() {0}, z)
    End Sub

    <Fact>
    Public Sub ParamsAreFoundSetAppendedAndRemovedByTriple()
        ' Index 0 is the code and the triples start at 1, so FindParam(200) skips the 200S code
        ' and the 200S value and matches the second triple.
        Dim p As Object = New Object() {200S, 201S, 200S, 9, 200S, 3000, 7}, v As Object = Nothing, x As Object = Nothing
        Assert.True(FindParam(200, p, v, x))
        Assert.Equal(3000, v)
        Assert.Equal(7, x)
        Assert.False(FindParam(202, p, v, x))
        p = New Object() {6243S, 200S, 3000, 0, 201S, 5, 0}
        ' An id already present has its value and flag replaced in place.
        UpdateParam(201, p, 7, 1)
        ' An absent id with a value is appended as a new triple at the end.
        UpdateParam(212, p, 1, 0)
        ' Nothing removes the triple, and the later triples move up, so 201 follows the code
        ' directly.
        UpdateParam(200, p, Nothing, 0)
        ' Removing an id that is not present leaves the array as it was.
        UpdateParam(205, p, Nothing, 0)
        Assert.Equal(New Object() {6243S, 201S, 7, 1, 212S, 1, 0}, p)
    End Sub

    <Fact>
    Public Sub KsReferencesTakeTheMostSpecificRowOrParam210()
        Current("KSAnew", 400, 4, 1)
        Dim st As Object = New Object() {6243S, 200S, 3000S, 0}
        Assert.Equal("KSA400ED4306", GetRef(st))
        Assert.Equal("A=3000", GetDim(st, False))
        ' A tap-off position 7= gets the rest of the length as Ya= right after it.
        KVar = "a=3000,7=1200,b=500" : KVar2 = st
        ' Trace: a=3000 gives A=3000; 7=1200 gives Xa=1200 and Ya=3000-1200=1800; b=500 gives
        ' B=500.
        Execute("__FinishDim")
        Assert.Equal("A=3000,Xa=1200,Ya=1800,B=500", KVar)
        ' A 210 value without placeholders comes back unchanged.
        Assert.Equal("KSB160SDF4", GetRef(New Object() {16204S, 210S, "KSB160SDF4", 0, 209S, "KSB_11_160sdf4", 0}))
        ' The placeholders in the 210 template are filled from the current run, giving the rating
        ' 400.
        Assert.Equal("KSA400ZJ4", GetRef(New Object() {&H5201S, 210S, "KSA?!ZJ4", 0}))
        ' &H987 has a row of its own, listed after the one of &H980.
        Assert.Equal("KSA400ABG4", GetRef(New Object() {&H987S}))
        Assert.Equal("KSA400AB4", GetRef(New Object() {&H981S}))
    End Sub

    <Fact>
    Public Sub KtReferencesFillOutletLengthRatingAndTheReciprocalMark()
        Current("KTA", 2500, 7, 5)
        Dim st As Object = New Object() {6179S, 200S, 4000S, 0}
        Assert.Equal("KTA2500ED7403G", GetRef(st))
        Assert.Equal("l=4000", GetDim(st, False))
        ' With 208, a length up to 4000 takes the widest letter code.
        Assert.Equal("KTA2500ET73FG", GetRef(New Object() {5639S, 200S, 4000S, 0, 208S, 1S, 0}))
        ' Brackets in the 210 value are dropped from the returned reference.
        Assert.Equal("KTB0630SE4LG", GetRef(New Object() {17452S, 210S, "KTB0630SE4L(G)", 0, 209S, "KT_20_630se4L", 0}))
        Assert.Equal("KTA2500YA7G", GetRef(New Object() {&H5201S, 210S, "KT???YA4_g", 0}))
    End Sub

    <Fact>
    Public Sub ItReferencesFillRatingPolarityHeightAndLength()
        Current("ITC", 250, 5, 2)
        Dim st As Object = New Object() {8723S, 200S, 3000S, 0}
        ' The reference ends with the length 3000 taken from parameter 200.
        Assert.Equal("ITSC250GS42ST3000E", GetRef(st))
        Assert.Equal("l=3000", GetDim(st, False))
        Assert.Equal("ITSM000E42EB1E", GetRef(New Object() {18468S, 210S, "ITSM000E42EB1E", 0, 209S, "IT_t63", 0}))
        Assert.Equal("ITSC250GS42JKE", GetRef(New Object() {20993S, 210S, "ITSC???S??JKE", 0}))
    End Sub

    <Fact>
    Public Sub KrSupportTokensHaveFourDigitsAndEachEndsInItsDirectionFlags()
        Current("KRA", 2500, 5, 1)
        ' CP level across, sloping down, Ha = 600 - 50 - 50 above 400.
        KVar = New Object() {"KRA2500CP530", 800S, "R", 600S, "U", 500S, 100S, 100S, -10S, 0S, 0S, 0S, Nothing}
        ' Execute replaces the KVar input array with the support token string.
        Execute("__Supports")
        Assert.Equal("S0800R+udL S0800RS0600^UDLR", KVar)
        ' LC sloping up with Ha = 1200 - 50 of 800 or more.
        KVar = New Object() {"KRA2500LC530", 1000S, "R", 1200S, "U", 0S, 0S, 100S, 10S, 0S, 0S, 0S, Nothing}
        Execute("__Supports")
        Assert.Equal("S1000RS0120+UDLRS1000RS0950+UDLR", KVar)
    End Sub

    <Fact>
    Public Sub KrReferencesFillPolarityLengthAndProfile()
        Current("KRA", 2500, 5, 1)
        Dim st As Object = New Object() {5639S, 200S, 3000S, 0}
        Assert.Equal("KRA2500ET530", GetRef(st))
        ' ET has no standard dimensions: the leg 200 comes as a=, which KR__FinishDim_ renames x=.
        Assert.Equal("n=3L+N+PE,x=3000", GetDim(st, False))
        ' An F type reads the shifted profile table: 2500 gives 380 and 120 / 10.
        Assert.Equal("KRB0380FM12", GetRef(New Object() {20994S, 210S, "KRB??FM??", 0}))
    End Sub
End Class
