''' <summary>
''' Drives the run dialogs and the run record helpers through scripted input, then checks dialog
''' dumps, stored records and the current run. NEWRUN, EDITRUN and COPYRUN write "Run" records, and
''' SetRun and RUN choose which one is current, which enables or disables the Straight command. Run
''' properties live in "RunProp" records keyed by run name, so renames and product changes are
''' checked on both records. The record helpers answer with numeric codes that the later tests
''' depend on.
''' </summary>
Public Class RunTests
    <Fact>
    Public Sub NewRunSuggestsAFreeNameCascadesTheListsAndMakesTheRunCurrent()
        ' The second NEWRUN only types a name with a trailing space and cancels, to see the
        ' suggested name and layer.
        Dim out As String = Typed("NEWRUN", "?", "CbProduct=#3", "CbRating=#5", "CbPolarity=#3", "?", "BtnOK",
                                  "NEWRUN", "?", "EdtName=Run 2 ", "?", "BtnCancel", "DUMP")
        ' CRLF is normalised before splitting so item lists can be matched against vbLf.
        Dim dialogs() As String = Split(out.Replace(vbCrLf, vbLf), "DIALOG")
        Assert.Contains("EdtName: TextBox ""A""", dialogs(1))
        Assert.Contains("""KSA   Aluminium 100-1000 A"" ""KSC   Copper 160-800 A"" ""ITC   Copper 250-630 A""", dialogs(1))
        ' Polarity 6 leaves only 2500 and 3200 A on KTA.
        Assert.Contains("CbRating: ComboBox "" 2500 A"" enabled visible index=0 items: "" 2500 A"" "" 3200 A""" & vbLf, dialogs(2))
        ' Polarity index #3 is stored as 6, and the layer defaults to "L_" plus the name.
        Assert.Equal(New Object() {"A", "KTA", 2500S, 6S, 1S, "", "L_A"}, Record("Run", "A"))
        Assert.Equal("A", CurrentRun(0))
        ' Accepting a run enables the Straight command.
        Assert.Contains("ID_Straight_MSG00103 ""Straight length"" enabled", out)
        Assert.Contains("EdtName: TextBox ""B""", dialogs(3))
        ' The layer suggested for "Run 2 " is L_Run_2: the inner space becomes an underscore and
        ' the trailing space leaves no trace.
        Assert.Contains("CbLayer: ComboBox ""L_Run_2""", dialogs(4))
    End Sub

    <Fact>
    Public Sub NewRunRefusesBadCharactersAndTakenNames()
        Typed(NewRunLines("A", "#0", "#0"))
        SetProp("A", "KT_ED_STEP", 2S)
        ' Three refused OKs follow: the taken name A, a name containing "|", and a layer
        ' containing ":".
        Dim out As String = More("NEWRUN", "EdtName=A", "CbProduct=#1", "BtnOK", "OK", "EdtName=B|C", "BtnOK", "OK",
                                 "EdtName=B", "CbLayer=L:B", "BtnOK", "OK", "BtnCancel")
        Assert.Contains("MSGBOX: " & GetMsg(690), out)
        ' Two splits beyond the first mean two occurrences, one for the bad name and one for the
        ' bad layer.
        Assert.Equal(2, UBound(Split(out, "MSGBOX: " & GetMsg(691))))
        Assert.Equal("KSAnew", Record("Run", "A")(1))
        Assert.Null(Record("Run", "B"))
        ' The refused name keeps the properties of the run that holds it.
        Assert.Equal(2, Record("RunProp", "A")(2))
    End Sub

    <Fact>
    Public Sub EditRunLocksTheRunUnlessAskedAndARenameMovesItsPropertiesAndEntities()
        Dim lines As New List(Of String)(NewRunLines("A", "#3", "#0"))
        ' "A" opens the dialog locked because the run has a device; "A?" opens it unlocked.
        lines.AddRange({"DEV", "6243,200,3000,0", "EDITRUN", "A", "?", "BtnCancel",
                        "EDITRUN", "A?", "?", "EdtName=Z", "BtnOK", "DUMP"})
        Dim out As String = Typed(lines.ToArray())
        Dim dialogs() As String = Split(out, "DIALOG")
        Assert.Contains("CbProduct: ComboBox ""KTA   Aluminium 800-5000 A"" disabled", dialogs(1))
        Assert.Contains("CbLayer: ComboBox ""L_A"" disabled", dialogs(1))
        Assert.Contains("CbProduct: ComboBox ""KTA   Aluminium 800-5000 A"" enabled", dialogs(2))
        Assert.Null(Record("Run", "A"))
        Assert.Equal("Z", Record("Run", "Z")(0))
        Assert.Equal("Z", CurrentRun(0))
        ' The rename also rewrites the RUN attribute of the device drawn under A.
        Assert.Contains("RUN=Z", out)
        Assert.DoesNotContain("RUN=A", out)
    End Sub

    <Fact>
    Public Sub ARenameMovesTheRunPropertiesWhileTheFamilyStays()
        Typed(NewRunLines("A", "#3", "#0"))
        Assert.True(SetProp("A", "KT_ED_STEP", 2S))
        ' The rename moves the RunProp record from A to B.
        Assert.Contains("ChkPlus: CheckBox ""New version"" disabled visible checked", More("EDITRUN", "A?", "?", "EdtName=B", "BtnOK"))
        Assert.Null(Record("RunProp", "A"))
        Assert.Equal(2, Record("RunProp", "B")(2))
        ' Changing the product to #0 drops the run's properties.
        More("EDITRUN", "B?", "CbProduct=#0", "BtnOK")
        Assert.Equal("KSAnew", Record("Run", "B")(1))
        Assert.Null(Record("RunProp", "B"))
    End Sub

    <Fact>
    Public Sub EditRunWithAValueMissingFromTheListsClosesTheDialog()
        Typed(NewRunLines("A", "#0", "#0"))
        ' KHF matches no product in the lists.
        ModifyXRecord("Run", "A", New Object() {"A", "KHF", 100S, 4S, 1S, "", "L_A"})
        Dim out As String = More("EDITRUN", "A", "DUMP")
        Assert.DoesNotContain("DIALOG", out)
        ' The dialog closes before showing, with 2 returned and the record left untouched.
        Assert.Equal(2, DlgRet)
        Assert.Equal("KHF", Record("Run", "A")(1))
    End Sub

    <Fact>
    Public Sub CopyRunTakesTheFirstFreeNumberedNameAndTheSourceFields()
        Dim lines As New List(Of String)(NewRunLines("A", "#4", "#1"))
        ' The second COPYRUN skips the dump but still takes the next free number; "nothing" names
        ' no run.
        lines.AddRange({"COPYRUN", "A", "?", "BtnOK", "COPYRUN", "A", "BtnOK", "COPYRUN", "nothing"})
        Dim out As String = Typed(lines.ToArray())
        Assert.Contains("EdtName: TextBox ""A_001""", out)
        Assert.Equal(New Object() {"A_002", "KTC", 1350S, 4S, 1S, "", "L_A_002"}, Record("Run", "A_002"))
        Assert.Equal("KTC", Record("Run", "A_001")(1))
        Assert.Contains(GetMsg(1912), out)
    End Sub

    <Fact>
    Public Sub RunSetsAndClearsTheCurrentRunAndTheCaptionShowsIt()
        Dim lines As New List(Of String)(NewRunLines("A", "#0", "#0"))
        lines.AddRange(NewRunLines("B", "#5", "#0"))
        Typed(lines.ToArray())
        Assert.Equal("B", CurrentRun(0))
        Assert.Contains("DIALOG """ & GetMsg(1300) & "  -  KSA 100 A""", More("RUN", "A", "TAPOFF", "?", "BtnCancel", "RUN", ""))
        Assert.Equal("", CurrentRun(0))
        Assert.True(IsDisabled("Straight"))
    End Sub

    <Fact>
    Public Sub SetRunEnablesOnlyRunsTheCatalogueHolds()
        Typed()
        AddXRecord("Run", "T", New Object() {"T", "KTA", 1200S, 4S, 1S, "", "L_T"})
        AddXRecord("Run", "P", New Object() {"P", "KSAnew", 630S, 7S, 1S, "", "L_P"})
        AddXRecord("Run", "R", New Object() {"R", "KRA", 900S, 4S, 1S, "", "L_R"})
        Assert.True(SetRun("T"))
        ' The stored 1200 is read as 1250.
        Assert.Equal(1250S, CurrentRun(2))
        Assert.False(IsDisabled("Straight"))
        Assert.True(SetRun("P"))
        Assert.True(IsDisabled("Straight"))
        Assert.True(SetRun("R"))
        Assert.True(IsDisabled("Straight"))
        ' An option that the config does not list leaves the run disabled.
        SaveParam("GaltaZo.CFG", "KTA", "Option", "5")
        Try
            Assert.True(SetRun("T"))
            Assert.True(IsDisabled("Straight"))
        Finally
            ' Finally restores the config value so a failed assertion cannot leave option 5 set
            ' for other tests.
            SaveParam("GaltaZo.CFG", "KTA", "Option", "15")
        End Try
        Assert.False(SetRun("missing"))
        Assert.Equal("", CurrentRun(0))
        ' A failed SetRun also clears the current run and deletes the "Current" record.
        Assert.Null(Record("Current", "Run"))
    End Sub

    <Fact>
    Public Sub RecordsAnswerWithTheReturnCodesTheCallersTest()
        Typed()
        Dim xrec As Object = Nothing
        ' 3 means no such record.
        Assert.Equal(3, GetXRecord("Run", "A", xrec))
        Assert.Equal(0, AddXRecord("Run", "A", New Object() {"A", 1S}))
        ' 2 means the name exists; "a" collides with "A", so names compare without regard to case.
        Assert.Equal(2, AddXRecord("Run", "a", New Object() {"a", 2S}))
        Assert.Equal(0, AddXRecord("Run", "B", New Object() {"B", 3S}))
        ' 2 is returned when the new first field "b" matches the existing B without regard to
        ' case.
        Assert.Equal(2, ModifyXRecord("Run", "A", New Object() {"b", 4S}))
        ' Renaming to C, which no record holds, succeeds, so A is found afterwards only as C,
        ' through either case of the dictionary or key.
        Assert.Equal(0, ModifyXRecord("Run", "a", New Object() {"C", 5S}))
        Assert.Equal(0, GetXRecord("run", "c", xrec))
        Assert.Equal(New Object() {"C", 5S}, xrec)
        Assert.Equal(3, GetXRecord("Run", "A", xrec))
        Assert.Equal(0, DelXRecord("Run", "C"))
        Assert.Equal(3, DelXRecord("Run", "C"))
    End Sub

    <Fact>
    Public Sub BuildingDataNeedsEveryFieldButTheCountryAndIsShownAgain()
        Dim out As String = Typed("FE", "?", "edtCustomerName=Acme", "EdtBuildingName=Tower", "edtBuildingAddress=1 Road",
                                  "CbBuildingType=#1", "edtBuildingCode=12345", "?", "edtBuildingCity=Town", "?", "BtnOK",
                                  "FE", "?", "BtnCancel")
        Dim dialogs() As String = Split(out, "DIALOG")
        ' Every field is filled except the city, so OK stays disabled.
        Assert.Contains("BtnOK: Button ""OK"" disabled", dialogs(2))
        Assert.Contains("BtnOK: Button ""OK"" enabled", dialogs(3))
        Dim types() As String = Split(GetMsg(812) & "/" & GetMsg(813) & "/" & GetMsg(814), "/")
        Dim val As Object = Nothing
        Assert.True(GetProp("Global", "FEprop", "BuildingType", val))
        ' The stored building type is the text of the chosen item, not its index.
        Assert.Equal(types(1), val)
        Assert.True(GetProp("Global", "FEprop", "BuildingCountry", val))
        ' The country is stored empty, and OK was enabled without it.
        Assert.Equal("", val)
        Assert.Contains("edtBuildingCity: TextBox ""Town""", dialogs(4))
        Assert.Contains("BtnOK: Button ""OK"" enabled", dialogs(4))
    End Sub
End Class
