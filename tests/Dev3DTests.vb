Public Class Dev3DTests
    ' A new run A of product and rating (dialog indexes), then the lines and DUMP.
    Private Shared Function InRun(prod As String, rating As String, ParamArray more() As String) As String
        Dim lines As New List(Of String)(NewRunLines("A", prod, rating))
        lines.AddRange(more)
        lines.Add("DUMP")
        Return Typed(lines.ToArray())
    End Function

    ' Each device list typed to DEV.
    Private Shared Function Devices(prod As String, rating As String, ParamArray devs() As String) As String
        Dim lines As New List(Of String)
        For Each d As String In devs
            lines.Add("DEV") : lines.Add(d)
        Next
        Return InRun(prod, rating, lines.ToArray())
    End Function

    Private Shared Sub Has(out As String, ParamArray parts() As String)
        For Each p As String In parts
            Assert.Contains(p, out)
        Next
    End Sub

    Private Shared Function Count(out As String, part As String) As Integer
        Return UBound(Split(out, part))
    End Function

    <Fact>
    Public Sub KsDevicesAreDrawnWhereCatKsPutsThemWithTheEndSheetAsADevOfItsOwn()
        ' KSA 100: profile 54 x 146 of the family's 113 x 146; blank blocks retract 0.
        Dim out As String = Devices("#0", "#0", "6243,200,3000,0", "10838,200,500,0,201,600,0", "5063,200,1000,0", "23554,209,KS_fixV0,0")
        Dim p() As Object = {6243S, 200S, 3000S, 0S}
        ' Straight: 4 poles, narrow: plugs at 3000 - {865, 1865, 2865} on -Y, 3000 - {135, 1135, 2135} on +Y.
        Has(out, "devsnap1 at=(0,0,0) rot=180", "centroid=(1500,0,0) size=(3000,54,146)", "devsnap2 at=(3000,0,0)",
            "KS_plug250 at=(2135,-27,0) rot=270", "KS_plug250 at=(1135,-27,0) rot=270", "KS_plug250 at=(135,-27,0) rot=270",
            "KS_plug250 at=(2865,27,0) rot=90", "KS_plug250 at=(1865,27,0) rot=90", "KS_plug250 at=(865,27,0) rot=90",
            "plugsnap at=(2135,-27,0) rot=270", "name=DEV at=(0,0,0) rot=0 scale=(1,1,1) normal=(0,0,1) attrs: RUN=A REF=" & GetRef(p) & " DIM=" & GetDim(p, False))
        Assert.Equal(6, Count(out, "KS_plug250"))
        ' Elbow &H40: a right turn after 500, 600 along -Y.
        Has(out, "centroid=(250,0,0) size=(500,54,146)", "centroid=(500,-300,0) size=(54,600,146)", "devsnap2 at=(500,-600,0) rot=270")
        ' Cable feeder type 7: drawn back from the origin, cable turned ROTZ 180 + ROTX 180.
        Has(out, "centroid=(-500,0,0) size=(1000,54,146)", "KS_cbl250 at=(-1000,0,0) rot=180 scale=(1,1,1) normal=(0,0,-1)")
        ' End sheet &H5801: ROTZ 180, 1000 + 203 along, ROTZ 90, 150 along.
        Has(out, "KS_abcb at=(-1203,-150,0) rot=270", "name=DEV at=(-1203,-150,0) rot=270")
        ' Accessory: block 209 at the origin, stretched 54/113 in Y.
        Has(out, "KS_fixV0 at=(0,0,0) rot=0 scale=(1,0.478,1)")
        Assert.Equal(5, Count(out, "name=DEV "))
    End Sub

    <Fact>
    Public Sub Kt5000IsDrawnAsTwoLayersAndGetsItsSupportsAsDevs()
        ' KTA 5000: two 2500 layers (140 x 244) 188 above and below.
        Dim out As String = Devices("#3", "#8", "6179,200,4000,0", "10850,200,500,0,201,600,0", "546,200,600,0", "21009,209,KT_jointplus,0")
        ' Straight: plugs on the upper layer at 4000 - {3550, 2670, 1790}, -122 in Y turned up by ROTX -90.
        Has(out, "centroid=(2000,0,188) size=(4000,140,244)", "centroid=(2000,0,-188) size=(4000,140,244)",
            "KT_plug at=(450,0,310)", "KT_plug at=(1330,0,310)", "KT_plug at=(2210,0,310)", "plugsnap at=(437,0,310)",
            "devsnap1 at=(0,0,0) rot=180", "devsnap2 at=(4000,0,0)")
        Assert.Equal(3, Count(out, "KT_plug "))
        ' Elbow &H60 (up): legs 312 / 412 on the upper layer, 688 / 788 on the lower one.
        Has(out, "centroid=(156,0,188) size=(312,140,244)", "centroid=(312,0,394) size=(244,140,412)",
            "centroid=(344,0,-188) size=(688,140,244)", "centroid=(688,0,206) size=(244,140,788)", "devsnap2 at=(500,0,600)")
        ' Feeder 546: 600 less 20 per layer, 4 bars 200 long from 20 back, first at -100 turned by ROTX 180.
        Has(out, "centroid=(290,0,188) size=(580,140,244)", "centroid=(290,0,-188) size=(580,140,244)",
            "centroid=(680,100,188) size=(200,6,240)", "centroid=(680,100,-188) size=(200,6,240)")
        Assert.Equal(8, Count(out, "size=(200,6,240)"))
        ' Accessory &H5200: drawn on both layers.
        Has(out, "KT_jointplus at=(0,0,188)", "KT_jointplus at=(0,0,-188)")
        ' Supports: straight at 320, 4000 - 320 and 2000; elbow at 320 and 320 before its path end; feeder at 320.
        For Each pt As String In {"(320,0,0)", "(3680,0,0)", "(2000,0,0)", "(500,0,280)"}
            Has(out, "KT_fixGS at=" & pt, "name=DEV at=" & pt)
        Next
        Assert.Equal(3, Count(out, "name=DEV at=(320,0,0)"))
        Assert.Equal(6, Count(out, "REF=KTA5000GS1 "))
    End Sub

    <Fact>
    Public Sub KrDevicesAreDrawnWhereCatKrPutsThemWithTheJointAsADevOfItsOwn()
        ' KRA 1600: profile 100 x 190, shifted table (bZF) 100 x 230.
        Dim out As String = Devices("#5", "#3", "5638,200,3000,0", "10849,200,500,0,201,600,0", "610,200,500,0,220,300,0,221,100,0,222,10,0", "20994,209,KR_jointFM,0")
        ' Straight sub 6: F profile from 150 to 2850 and the full length.
        Has(out, "centroid=(1500,0,0) size=(2700,100,230)", "centroid=(1500,0,0) size=(3000,100,230)", "devsnap2 at=(3000,0,0)")
        ' Elbow sub 1, &H60 (up): F path 150 in at both ends, then the main path.
        Has(out, "centroid=(325,0,0) size=(350,100,230)", "centroid=(500,0,225) size=(230,100,450)",
            "centroid=(250,0,0) size=(500,100,230)", "centroid=(500,0,300) size=(230,100,600)", "devsnap2 at=(500,0,600)")
        ' Feeder 512 / &H60: lead 500 - 156, bars 300 x 10 x 100 from 156 back, first at -50.
        Has(out, "centroid=(172,0,0) size=(344,100,190)", "centroid=(494,-50,0) size=(300,10,100)")
        Assert.Equal(4, Count(out, "size=(300,10,100)"))
        ' Joint FM stretched on the shifted table, then the plain joint 23553 as a DEV.
        Has(out, "KR_jointFM at=(0,0,0) rot=0 scale=(1,0.833,0.426)", "KR_joint at=(0,0,0) rot=0 scale=(1,0.833,0.426)")
        Assert.Equal(5, Count(out, "name=DEV "))
    End Sub

    <Fact>
    Public Sub ItDevicesAreDrawnWhereCatItPutsThem()
        ' ITC 250: profile 140 x 52 of the family's 140 x 59.
        Dim out As String = Devices("#2", "#0", "8723,200,3000,0", "10821,200,280,0,201,280,0", "2049,200,270,0", "20993,209,IT_joint,0")
        ' Rigid straight: TR profile 40 shorter shifted 20, plug snaps every 600 from 300, 26 below.
        Has(out, "centroid=(1500,0,0) size=(2960,140,52)", "centroid=(1500,0,0) size=(3000,140,52)",
            "plugsnap at=(300,0,-26)", "plugsnap at=(2700,0,-26)", "devsnap2 at=(3000,0,0)")
        Assert.Equal(5, Count(out, "plugsnap"))
        ' Elbow &H40: right turn.
        Has(out, "centroid=(140,0,0) size=(280,140,52)", "centroid=(280,-140,0) size=(140,280,52)", "devsnap2 at=(280,-280,0) rot=270")
        ' Cable feeder Tip 1: drawn back from the origin, cable at its far end turned 180.
        Has(out, "centroid=(-135,0,0) size=(270,140,52)", "IT_cbl400 at=(-270,0,0) rot=180")
        Has(out, "IT_joint at=(0,0,0) rot=0 scale=(1,1,0.881)")
        Assert.Equal(4, Count(out, "name=DEV "))
    End Sub

    <Fact>
    Public Sub ACodeNoTableHoldsIsRefusedAndNothingIsDrawn()
        ' ITC_Alims marks every section 512 row dead.
        Dim out As String = InRun("#2", "#0", "DEV", "513,200,270,0", "OK")
        Assert.Contains("MSGBOX: " & GetMsg(1900), out)
        Assert.DoesNotContain("ENT ", out)
    End Sub

    <Fact>
    Public Sub ATapOffChosenInTheDialogIsInsertedAtTheOrigin()
        Dim out As String = InRun("#0", "#0", "TAPOFF", "OptUtil3", "BtnOK")
        ' Breaker boxes: first item of row 17004, KSB160DC4 / KSB_11_160dc4.
        Has(out, "KSB_11_160dc4 at=(0,0,0) rot=0 scale=(1,0.478,1)", "name=DEV at=(0,0,0) rot=0 scale=(1,1,1) normal=(0,0,1) attrs: RUN=A REF=KSB160DC4 ")
        Assert.Equal(2, Count(out, "ENT "))
    End Sub

    <Fact>
    Public Sub UcsStacksFramesAndMovesAndTurnsAlongTheCurrentAxes()
        Typed(NewRunLines("A", "#0", "#0"))
        UCS("PUSH")
        UCS("TRANSX+ROTZ", 100, 90)         ' at (100,0,0), X along world Y
        UCS("PUSH+TRANSX", 50)              ' (100,50,0)
        UCS("ROTX", , 90)                   ' Y (world -X) toward Z: Y = world Z, Z = world X
        Insert("M1", New Double() {0, 10, 0}, 1, 0)
        MakeBox(PT000, 100, 10, 20, 1, 0)
        UCS("POPUSH")
        UCS("TRANSY", 5)                    ' Y is world -X
        Insert("M2", PT000, 1, 0)
        UCS("POP")
        UCS("PUSH+TRANSZ", 7)
        UCS("FORGET")
        Insert("M3", PT000, 1, 0)
        UCS("POP")
        Insert("M4", PT000, 2, 30)
        Has(More("DUMP"), "M1 at=(100,50,10) rot=90 scale=(1,1,1) normal=(1,0,0)", "centroid=(100,100,0) size=(20,100,10) color=1",
            "M2 at=(95,0,0) rot=90 ", "M3 at=(100,0,7) rot=90 ", "M4 at=(0,0,0) rot=30 scale=(2,2,2)")
    End Sub

    <Fact>
    Public Sub InsertProfileLeavesTheFrameAtThePathEndAndKeepsThePath()
        Typed(NewRunLines("A", "#0", "#0"))
        ' Elbow &H40 (right) legs 500 and 600, trimmed 40 at the start and 60 at the end.
        Dim path As Object = GetPathFromParams(New Object() {10838S, 200S, 500, 0, 201S, 600, 0}, 40, 60, 1)
        Dim kept As Object = path.Clone()
        UCS("PUSH")
        InsertProfile(path, False, "")
        Insert("M", PT000, 1, 0)
        UCS("POP")
        Assert.Equal(kept, path)
        Has(More("DUMP"), "centroid=(230,0,0) size=(460,54,146)", "centroid=(460,-270,0) size=(54,540,146)", "M at=(460,-540,0) rot=270")
    End Sub

    <Fact>
    Public Sub ExplodeStretchFitsTheRunProfileAndGivesTheExtentFromTheInsertionPoint()
        ' KRA 2000: 100 x 230 of the family's 120 x 540.
        Typed(NewRunLines("A", "#5", "#4"))
        ThisDrawing().Blocks.Add(PT000, "TB").AddBox(New Double() {100, 0, 0}, 300, 60, 108)
        UCS("PUSH")
        UCS("TRANSX+ROTZ", 1000, 90)
        ExplodeStretch(Insert("TB", New Double() {500, 0, 0}, 1, 0), True, True, "0")
        Dim k1 As Object = KVar, k2 As Object = KVar2
        ExplodeStretch(Insert("TB", PT000, 1, 0), True, True, "!W")
        UCS("POP")
        Assert.Equal(250.0, CDbl(k1))
        Assert.Equal(100.0, CDbl(k2(0)))
        Assert.Equal(230.0, CDbl(k2(1)))
        Dim out As String = More("DUMP")
        ' Frame Y (world -X) 60 * 100 / 120, frame Z 108 * 230 / 540; "!W" keeps the 60.
        Has(out, "centroid=(1000,600,0) size=(50,300,46)", "centroid=(1000,100,0) size=(60,300,46)")
        Assert.DoesNotContain("name=TB", out)
    End Sub

    <Fact>
    Public Sub FindUdevFillsAnAccessoryRowOnlyAtItsRatings()
        Dim u As Object = Nothing, v As Object = Nothing, x As Object = Nothing
        Typed(NewRunLines("A", "#0", "#0"))
        Assert.Equal(0, FindUdev(&H5801S, u))
        Assert.Equal(&H5801, CInt(u(0)))
        Assert.True(FindParam(209, u, v, x))
        Assert.Equal("KS_abcb", v)
        Assert.True(FindParam(210, u, v, x))
        Assert.Equal("KSA?!ABCB4", v)
        Assert.NotEqual(0, FindUdev(&H7E01S, u))
        ' The &H5801 row holds ratings up to 400.
        Typed(NewRunLines("A", "#0", "#4"))
        Assert.NotEqual(0, FindUdev(&H5801S, u))
    End Sub

    <Fact>
    Public Sub InsertDev3DDrawsInTheFrameAndLeavesFrameAndStackAsTheyWere()
        Typed(NewRunLines("A", "#0", "#0"))
        UCS("PUSH")
        UCS("TRANSX+ROTZ", 100, 90)
        UCS("PUSH+TRANSY", 20)              ' (80,0,0)
        InsertDev3D(New Object() {6243S, 200S, 3000, 0}, False)
        Insert("M1", PT000, 1, 0)
        UCS("POP")
        Insert("M2", PT000, 1, 0)
        UCS("POP")
        Has(More("DUMP"), "centroid=(80,1500,0) size=(54,3000,146)", "name=DEV at=(80,0,0) rot=90 ", "devsnap2 at=(80,3000,0)",
            "M1 at=(80,0,0) rot=90 ", "M2 at=(100,0,0) rot=90 ")
    End Sub
End Class
