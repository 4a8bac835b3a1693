' Supplies catalogue data and drawing steps for the KS range in its KSA and KSC variants. The
' catalogue routines exchange data through the shared Run.KVar and Run.KVar2, and read run
' settings from Run.CurrentRun and the KS_STEP property, so the caller loads Run.KVar before a
' call and reads it right after. Most KSC routines first run their KSA counterpart, and some then
' add further Modif calls. KS__FinishRef_, KS__FinishDim_ and KS__StdDims_ turn templates such as
' those in KS__Refs_ into finished references and dimension strings. The 3D routines place blocks
' by moving and rotating the current UCS, saving and restoring it with PUSH and POP around parts.
Imports Autodesk.AutoCAD.Interop.Common

Module Cat_KS


#Region "Caract Catalogue"

    '*************************
    '*
    '*  KS
    '*
    '*************************

    '*********************************************************************************
    '*
    '* PROFILES
    '*
    '*********************************************************************************
    Sub KS__ProfileMax_()
        ' The pair equals the largest second and third values in the KSA and KSC profile lists
        ' below, 113 and 146.
        Run.KVar = {113, 146}
    End Sub

    ''' <summary>
    ''' Profiles come in triples: a rating, then two values. KSA covers eight ratings from 100 to
    ''' 1000. The middle value steps from 54 to 113 between ratings 400 and 500, and the third value
    ''' stays 146 throughout.
    ''' </summary>
    Sub KSA_Profiles_()
        Run.KVar = {100, 54, 146, 160, 54, 146, 250, 54, 146, 400, 54, 146, 500, 113, 146, 630, 113, 146, 800, 113, 146, 1000, 113, 146}
    End Sub

    ''' <summary>
    ''' KSC keeps its own shorter list of five ratings from 160 to 800, in the same triple layout,
    ''' with the middle value stepping from 54 to 113 between 400 and 630.
    ''' </summary>
    Sub KSC_Profiles_()
        Run.KVar = {160, 54, 146, 250, 54, 146, 400, 54, 146, 630, 113, 146, 800, 113, 146}
    End Sub


    '*********************************************************************************
    '*
    '* POLARITIES
    '*
    '*********************************************************************************
    Sub KSA_Polarities_()
        ' KSC_Polarities_ calls this routine, so both variants always return the same two
        ' constants.
        Run.KVar = {TRIPE, TRINPE}
    End Sub
    Sub KSC_Polarities_()
        KSA_Polarities_()
    End Sub

    '*********************************************************************************
    '*
    '* OPTIONS
    '*
    '*********************************************************************************
    Sub KSA_Options_()
        ' A single NONE entry, which KSC_Options_ shares through delegation.
        Run.KVar = {NONE}
    End Sub
    Sub KSC_Options_()
        KSA_Options_()
    End Sub


    '*********************************************************************************
    '*
    '* CAPACITY
    '*
    '*********************************************************************************
    Sub KSA_Caps_()

        ' Seven category names, which KSC_Caps_ reuses unchanged. The first five correspond by
        ' name to the KSA_Alims_, KSA_Straights_, KSA_DirChgs_, KSA_Tapoffs_ and KSA_Accs_
        ' routines in this module.
        Run.KVar = {"Alim", "Straight", "DirChg", "TapOff", "Acc", "Line", "Rising"}

    End Sub
    Sub KSC_Caps_()
        KSA_Caps_()
    End Sub


    '*********************************************************************************
    '*
    '* SUPPLY CONDUCTORS
    '*
    '*********************************************************************************
    Sub KSA_Alims_()
        ' rating is taken from Run.KVar only when it holds a Short; any other type leaves 0 and
        ' selects the rating-250-and-under values.
        Dim In0 As Short, j1 As Short, j2 As Short, j3 As Short, j4 As Short, rating As Short

        If VarType(Run.KVar) = VariantType.Short Then
            rating = Run.KVar
        End If

        ' Two thresholds choose the values. Above 400 the j set starting with j1 = 172 is used,
        ' otherwise the set with j1 = 100, and In0 then splits again at 630 or 250. Ratings 250,
        ' 400, 630 and 800 give In0 585, 688, 1001 and 1101.
        If rating > 400 Then
            j1 = 172
            j2 = &H50S
            j3 = &HAB
            j4 = &HAB
            If rating > 630 Then
                In0 = 1101
            Else
                In0 = 1001
            End If
        Else
            j1 = 100
            j2 = &H5C3D
            j3 = &H5F
            j4 = &H61
            If rating > 250 Then
                In0 = 688
            Else
                In0 = 585
            End If
        End If


        ' Each row holds twelve values: a leading code, a number, a value column, eight more
        ' columns and a closing 1S. j3 and j4 fill the value column of their rows and In0 fills
        ' the row numbered 2560. j1 fills the value column of rows 513 and 514, and j2 sits in
        ' their ninth column. The last row keeps 0 in its value column.
        Run.KVar = {&H4C1, 2401S, 106, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                   &H4C1, 2402S, 106, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                   &H4C1, 2439S, j3, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                   &H4C1, 2442S, j3, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                   &H4C1, 2440S, j3, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                   &H4C1, 2441S, j3, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                   &H4C1, 2471S, j4, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                   &H4C1, 2474S, j4, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                   &H4C1, 2472S, j4, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                   &H4C1, 2473S, j4, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                   &H4C2, 2560S, In0, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                   &H4BE, 513S, j1, 0, 0, 0, 0, 0, j2, 0, 0, 1S,
                   &H4BE, 514S, j1, 0, 0, 0, 0, 0, j2, 0, 0, 1S,
                   &H4F3, 5095S, j3, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                   &H4F3, 5098S, j3, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                   &H4F3, 5096S, j3, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                   &H4F3, 5097S, j3, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                   &H4F3, 5063S, j3, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                   &H4F3, 5066S, j3, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                   &H4F3, 5064S, j3, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                   &H4F3, 5065S, j3, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                   &H4C4, 3584S, 0, 0, 0, 0, 0, 0, 0, 0, 0, 1S}


        ' The last argument, 12, equals the number of values per row in the table above. The
        ' conditional calls that follow depend only on rating.
        Modif(Run.KVar, 1, 12)

        '** STRAIGHT ONLY - NO ELBOW + NEUTRAL ON TOP
        If rating <> 100 Then Modif(&H960S, -1S, 0)

        '** OK CU
        If rating > 400 Then Modif(&H1200S, -1S, 0)

    End Sub
    Sub KSC_Alims_()
        Dim rating As Short

        ' rating must be read before KSA_Alims_ runs, because that call replaces Run.KVar with the
        ' table.
        If VarType(Run.KVar) = VariantType.Short Then
            rating = Run.KVar
        End If

        ' Run.KVar has not been touched yet and still holds the rating, so KSA_Alims_ reads the
        ' same value that was read here.
        KSA_Alims_()

        '*** BAR PLATED
        Modif(&H9A0S, -1S, 0)
        Modif(&H13E0S, -1S, 0)

        '*** SUPPRESSION DU CABLE ALI SEULEMENT
        If rating < 400 Then Modif(&HA00S, -1S, 0)


    End Sub


    '*********************************************************************************
    '*
    '* STRAIGHT PARVIS
    '*
    '*********************************************************************************
    Sub KSA_Straights_()
        Dim j1 As Short, j2 As Short, j3 As Short, j4 As Short, rating As Short
        Dim O1 As Object, Ds As Boolean

        ' As in the other catalogue routines, a rating is only taken when Run.KVar holds a Short.
        ' Otherwise rating stays 0, which passes every rating <= 400 test below.
        If VarType(Run.KVar) = VariantType.Short Then
            rating = Run.KVar
        End If


        ' Ds is True only when GetProp finds the run's KS_STEP property and its value equals 0. If
        ' the property is not found, Ds stays False. The routines below repeat the same test.
        If GetProp(Run.CurrentRun(0), "KS_STEP", O1) Then
            Ds = O1 = 0
        End If

        ' Ds selects the larger set of sizes: j1 450 instead of 400, j2 900 instead of 800, j3
        ' 2340 instead of 1900, and j4 1995 instead of 1900.
        If Ds Then
            j1 = 450
            j2 = 900
            j3 = 2340
            j4 = 1995
        Else
            j1 = 400
            j2 = 800
            j3 = 1900
            j4 = 1900
        End If


        ' Rows hold nine values: a leading code, a number, six value columns and a closing word
        ' (1S, &H1000S or &H5000S). j4 appears only in rows 5639 and 5636, and j1 to j3 only in
        ' rows 7687 and 7684.
        Run.KVar = {&H3F3, 6243S, 5000, 3000, 2000, 1500, 0, 0, 1S,
                &H3F3, 6275S, 5000, 3000, 0, 0, 0, 0, 1S,
                &H3F2, 5639S, 5000, 3000, 0, 0, 500, j4, &H5000S,
                &H3F2, 5636S, 0, 0, 0, 0, 500, j4, &H1000S,
                &H3F5, 6664S, 2500, 2000, 1500, 0, 0, 0, 1S,
                &H3F5, 6659S, 800, 0, 0, 0, 0, 0, 1S,
                &H3F7, 7687S, 0, 0, j1, j1, j2, j3, &H5000S,
                &H3F7, 7684S, 0, 0, j1, j1, j2, j3, &H1000S,
                &H3FB, 8723S, 3000, 0, 0, 0, 500, 2995, &H1000S}

        ' The width argument 9 matches the nine values per row above.
        Modif(Run.KVar, 1, 9)

        ' A rating of 0, which comes from a non-Short Run.KVar, also takes this branch.
        If rating <= 400 Then
            Modif(&H1A08S, 0, 3)
        End If

        ' Under Ds there is one extra call for ratings up to 400, then four more calls for every
        ' rating. KSC_Straights_ repeats the last two of these without testing Ds.
        If Ds Then
            If rating <= 400 Then
                Modif(&H1E07S, 2200, 6)
            End If
            Modif(&H1604S, -1S, 0)
            Modif(&H1E04S, -1S, 0)
            Modif(&H1600S, &H1000S, 7)
            Modif(&H1E00S, &H1000S, 7)
        End If

        ' Runs for every rating and for both KS_STEP settings.
        Modif(&H2200S, -1S, 0)

    End Sub
    Sub KSC_Straights_()
        ' The full KSA routine runs first, including its Ds-dependent calls, and the KSC calls
        ' follow. As a result, for KSC the &H1A08 and &H1600/&H1E00 calls apply whatever the
        ' rating or KS_STEP setting.
        KSA_Straights_()

        ' The same code receives several calls, each with a different value and a different last
        ' argument (1 to 4 here).
        Modif(&H1860S, 3000, 1)
        Modif(&H1860S, 0, 2)
        Modif(&H1860S, 0, 3)
        Modif(&H1860S, 0, 4)

        Modif(&H1880S, 3000, 1)
        Modif(&H1880S, 0, 2)

        Modif(&H1600S, 3000, 1)
        Modif(&H1600S, 0, 2)

        Modif(&H1A08S, 0, 3)

        Modif(&H1600S, &H1000S, 7)
        Modif(&H1E00S, &H1000S, 7)
    End Sub


    '*********************************************************************************
    '*
    '* DIR CHANGE KIT
    '*
    '*********************************************************************************
    Sub KSA_DirChgs_()
        Dim j1 As Short, j2 As Short, j3 As Short, j4 As Short, j5 As Short, rating As Short
        Dim j6 As Short, j7 As Short, j8 As Short, j9 As Short, j10 As Short, Mr As Short
        Dim O1 As Object, Ds As Boolean, wi As Short, Wmax As Short

        If VarType(Run.KVar) = VariantType.Short Then
            rating = Run.KVar
        End If


        If GetProp(Run.CurrentRun(0), "KS_STEP", O1) Then
            Ds = O1 = 0
        End If

        ' wi is computed before the increment, so wi = 4480 + 512 = 4992, and Mr ends at 4484. Mr
        ' + &H4000 then gives 20868 in the closing word of the first four rows.
        Mr = 4480
        wi = Mr + 512
        Mr += 4


        '*** PREMIER VALEUR = max d'encombrement

        If rating > 400 Then

            ' Above 400, sides A and B share 290 for their first two values. The third value is
            ' 785 under KS_STEP 0 and 800 otherwise.
            Wmax = 290                                          'WIDE MAX
            If Ds Then
                j1 = 290 : j2 = 290 : j3 = 785          'A
                j4 = 290 : j5 = 290 : j6 = 785          'B
            Else
                j1 = 290 : j2 = 290 : j3 = 800
                j4 = 290 : j5 = 290 : j6 = 800
            End If

        Else

            ' Up to 400 the sides differ: A uses 165 and 200, B uses 250 and 250. Under Ds their
            ' third values are 695 and 745; otherwise both are 750.
            Wmax = 165                                          'WIDE MAX
            If Ds Then
                j1 = 165 : j2 = 200 : j3 = 695          'A
                j4 = 250 : j5 = 250 : j6 = 745          'B
            Else
                j1 = 165 : j2 = 200 : j3 = 750
                j4 = 250 : j5 = 250 : j6 = 750
            End If

        End If

        ' These are the derived values for the middle groups. At rating 250 with Ds, j8 = 200 +
        ' 200 - 5 = 395, j9 = 200 + 250 - 5 = 445 and j10 = 250. Without Ds, j8 and j9 copy j3
        ' (750) and j10 copies j2 (200).
        If Ds Then
            j7 = 200
            j8 = j2 + j2 - 5
            j9 = j2 + j5 - 5
            j10 = j5
        Else
            j7 = 200
            j8 = j3
            j9 = j3
            j10 = j2
        End If


        ' Rows hold fifteen values: a leading code, a number, twelve values in four groups of
        ' three, and a closing word. The &H457 rows repeat side A or side B in two groups. The
        ' &H458 and &H45C rows use only Wmax. The &H459 and &H45A rows mix j7 to j10 into their
        ' middle group.
        Run.KVar = {&H457, 10838S, j1, j2, j3, j1, j2, j3, 0, 0, 0, 0, 0, 0, Mr + &H4000S,
                   &H457, 10806S, j1, j2, j3, j1, j2, j3, 0, 0, 0, 0, 0, 0, Mr + &H4000S,
                   &H457, 10904S, j4, j5, j6, j4, j5, j6, 0, 0, 0, 0, 0, 0, Mr + &H4000S,
                   &H457, 10871S, j4, j5, j6, j4, j5, j6, 0, 0, 0, 0, 0, 0, Mr + &H4000S,
                   &H458, 11353S, Wmax, 0, 0, Wmax, 0, 0, Wmax, 0, 0, 0, 0, 0, 1S,
                   &H458, 11321S, Wmax, 0, 0, Wmax, 0, 0, Wmax, 0, 0, 0, 0, 0, 1S,
                   &H459, 11866S, 0, j2, j3, 0, j7, j8, 0, j2, j3, 0, 0, 0, wi,
                   &H459, 11835S, 0, j2, j3, 0, j7, j8, 0, j2, j3, 0, 0, 0, wi,
                   &H459, 11932S, 0, j5, j6, 0, j7, j8, 0, j5, j6, 0, 0, 0, wi,
                   &H459, 11900S, 0, j5, j6, 0, j7, j8, 0, j5, j6, 0, 0, 0, wi,
                   &H45A, 12559S, 0, j10, j3, 0, j7, j9, 0, j5, j6, 0, 0, 0, wi,
                   &H45A, 12526S, 0, j10, j3, 0, j7, j9, 0, j5, j6, 0, 0, 0, wi,
                   &H45A, 12496S, 0, j10, j3, 0, j7, j9, 0, j5, j6, 0, 0, 0, wi,
                   &H45A, 12461S, 0, j10, j3, 0, j7, j9, 0, j5, j6, 0, 0, 0, wi,
                   &H45A, 12688S, 0, j5, j6, 0, j7, j9, 0, j10, j3, 0, 0, 0, wi,
                   &H45A, 12655S, 0, j5, j6, 0, j7, j9, 0, j10, j3, 0, 0, 0, wi,
                   &H45A, 12621S, 0, j5, j6, 0, j7, j9, 0, j10, j3, 0, 0, 0, wi,
                   &H45A, 12590S, 0, j5, j6, 0, j7, j9, 0, j10, j3, 0, 0, 0, wi,
                   &H45C, 13332S, Wmax, 0, 0, Wmax, 0, 0, Wmax, 0, 0, Wmax, 0, 0, 1S}

        ' 15 matches the row width above.
        Modif(Run.KVar, 1, 15)

        ' Under Ds, code &H2A00 gets one more call carrying Mr (4484) and position 13.
        If Ds Then Modif(&H2A00S, Mr, 13)

    End Sub
    Sub KSC_DirChgs_()
        ' After the KSA routine, KSC always makes the &H2A00 call with 4480, which is Mr's value
        ' before its increment, whatever the KS_STEP setting.
        KSA_DirChgs_()

        '*** EV ZINC

        Modif(&H2A00S, 4480S, 13)

        '*** PARTIE FIXE INV. Output
        Modif(&H2C00S, -1S, 0)
        Modif(&H2E00S, -1S, 0)
        Modif(&H3000S, -1S, 0)

        Modif(&H3400S, -1S, 0)

    End Sub


    '*********************************************************************************
    '*
    '* FORWARD SHEET
    '*
    '*********************************************************************************
    Sub KSA_Fb_()
        Dim j1 As Short, j2 As Short, j3 As Short, j4 As Short, j5 As Short, j6 As Short, j7 As Short, j8 As Short, j9 As Short, j10 As Short, rating As Short
        Dim j11 As Short, j12 As Short, j13 As Short, j14 As Short
        Dim O1 As Object = Nothing, Ds As Boolean

        If VarType(Run.KVar) = VariantType.Short Then
            rating = Run.KVar
        End If

        '*** SIZES
        If GetProp(Run.CurrentRun(0), "KS_STEP", O1) Then
            Ds = O1 = 0
        End If

        ' Sizes per side are j1/j2 for side A and j3/j4 for side B. Above 400 they are 290 with
        ' 785 or 800. Up to 400 they are 200 or 250, with 695 to 750.
        If rating > 400 Then
            If Ds Then
                j1 = 290 : j2 = 785          'A
                j3 = 290 : j4 = 785          'B
            Else
                j1 = 290 : j2 = 800
                j3 = 290 : j4 = 800
            End If
        Else
            If Ds Then
                j1 = 200 : j2 = 695          'A
                j3 = 250 : j4 = 745          'B
            Else
                j1 = 200 : j2 = 750
                j3 = 250 : j4 = 750
            End If
        End If


        ' Ds widens j6 to 450 and derives j8 and j9 as KSA_DirChgs_ does. For example, rating 400
        ' with Ds gives j8 = 395 and j9 = 445.
        If Ds Then
            j7 = 200
            j8 = j1 + j1 - 5
            j9 = j1 + j3 - 5
            j10 = j3
            j6 = 450
        Else
            j7 = 200
            j8 = j2
            j9 = j2
            j10 = j1
            j6 = 350
        End If

        ' j11 doubles j6, and j12 is what j6 leaves of 1200. At rating 250 without Ds, j6 = 350,
        ' j11 = 700, j12 = 850, j13 = 400 and j14 = 300. The groups then end with j5 - j14 = 900
        ' and j5 - j13 = 800.
        j11 = 2 * j6
        j5 = 1200
        j12 = j5 - j6
        If Ds Then
            j13 = j6
            j14 = j6
        Else
            j13 = 400
            j14 = 300
        End If


        ' Each of the six blocks holds 22 values: four codes (0 where a code is unused) and three
        ' groups of six. The codes are keys that also appear in KS__Refs_, for example &H2A40 and
        ' &H2A20 for the DLC templates. In the outer groups, j13 and j14 trade places. Unlike the
        ' other table builders, this routine makes no Modif call.
        Run.KVar = {&H2A20S, &H2A40S, 0, 0, j1, j2, j11, j5, j13, j5 - j14,
                 j1, j2, j11, j5, j14, j5 - j13, 0, 0, 0, 0, 0, 0,
                 &H2A60S, &H2A80S, 0, 0, j3, j4, j11, j5, j13, j5 - j14,
                 j3, j4, j11, j5, j14, j5 - j13, 0, 0, 0, 0, 0, 0,
                 &H2E20S, &H2E40S, 0, 0, j1, j2, j11, j5, j13, j5 - j14,
                 j7, j8, j11, j5, j6, j12, j1, j2, j11, j5, j14, j5 - j13,
                 &H2E60S, &H2E80S, 0, 0, j3, j4, j11, j5, j13, j5 - j14,
                 j7, j8, j11, j5, j6, j12, j3, j4, j11, j5, j14, j5 - j13,
                 &H30A0S, &H30C0S, &H30E0S, &H3100S, j10, j2, j11, j5, j13, j5 - j14,
                 j7, j9, j11, j5, j6, j12, j3, j4, j11, j5, j14, j5 - j13,
                 &H3120S, &H3140S, &H3160S, &H3180S, j3, j4, j11, j5, j13, j5 - j14,
                 j7, j9, j11, j5, j6, j12, j10, j2, j11, j5, j14, j5 - j13}

    End Sub
    Sub KSC_Fb_()
        ' KSC uses the KSA sizes unchanged.
        KSA_Fb_()
    End Sub


    '*********************************************************************************
    '*
    '* TAP OFF
    '*
    '*********************************************************************************
    Sub KSA_Tapoffs_()

        ' Rows vary in length. Each starts with five values: a code, a number, 55 or 20, then two
        ' zeros. One or more groups of five follow, each made of two strings, a number, a label
        ' string and a final number. The final number is 0 except in the &H520 rows. No Modif call
        ' follows, since rows of varying length have no single width to pass.
        Run.KVar = {&H51F, 16204S, 55, 0, 0, "KSB160SDF4", "KSB_11_160sdf4", 125, "22x58", 0,
                 &H51F, 16202S, 55, 0, 0, "KSB160SDF5", "KSB_11_160sdf4", 125, "22x58", 0,
                 &H51F, 16236S, 55, 0, 0, "KSB160SDF4", "KSB_11_160sdf4", 160, "NH000 / NH0", 0, "KSB250SDF4", "KSB_12_250sdf4", 250, "NH (0,1)", 0, "KSB400SDF4", "KSB_13_400sdf4", 400, "NH (0,1,2)", 0,
                 &H51F, 16234S, 55, 0, 0, "KSB160SDF5", "KSB_11_160sdf4", 160, "NH000 / NH0", 0, "KSB250SDF5", "KSB_12_250sdf4", 250, "NH (0,1)", 0, "KSB400SDF5", "KSB_13_400sdf4", 400, "NH (0,1,2)", 0,
                 &H51F, 16268S, 55, 0, 0, "KSB160SDF4", "KSB_11_160sdf4", 100, "A2 / A3 / A4", 0, "KSB160SDF4", "KSB_11_160sdf4", 160, "A2 / A3 / A4", 0, "KSB250SDF4", "KSB_12_250sdf4", 250, "B1 / B2 / B3", 0, "KSB400SDF4", "KSB_13_400sdf4", 400, "B1 / B2 / B3", 0,
                 &H51F, 16266S, 55, 0, 0, "KSB160SDF5", "KSB_11_160sdf4", 100, "A2 / A3 / A4", 0, "KSB160SDF5", "KSB_11_160sdf4", 160, "A2 / A3 / A4", 0, "KSB250SDF5", "KSB_12_250sdf4", 250, "B1 / B2 / B3", 0, "KSB400SDF5", "KSB_13_400sdf4", 400, "B1 / B2 / B3", 0,
                 &H51F, 15980S, 55, 0, 0, "KSB32CF5", "KSB_1_32cf5", 32, "10x38", 0, "KSB50SF4", "KSB_2_50sf4", 50, "14x51", 0, "KSB100SF4", "KSB_3_100sf4", 100, "22x58", 0, "KSB100SE4", "KSB_3_100sf4", 100, "00", 0, "KSB160SE4", "KSB_4_160se4", 160, "00", 0, "KSB160SF4", "KSB_4_160se4", 160, "0", 0, "KSB250SE4", "KSB_5_250se4", 250, "1", 0, "KSB400SE4", "KSB_6_400se4", 400, "2", 0,
                 &H51F, 15978S, 55, 0, 0, "KSB50SF5", "KSB_2_50sf4", 50, "14x51", 0, "KSB100SF5", "KSB_3_100sf4", 100, "22x58", 0, "KSB100SE5", "KSB_3_100sf4", 100, "00", 0, "KSB160SE5", "KSB_4_160se4", 160, "00", 0, "KSB160SF5", "KSB_4_160se4", 160, "0", 0, "KSB250SE5", "KSB_5_250se4", 250, "1", 0, "KSB400SE5", "KSB_6_400se4", 400, "2", 0,
                 &H51F, 16012S, 55, 0, 0, "KSB16CN5", "KSB_1_32cf5", 16, "Neozed E14", 0, "KSB25SD4", "KSB_2_50sf4", 25, "Diazed E27", 0, "KSB50SN4", "KSB_2_50sf4", 50, "Neozed E18", 0, "KSB63SD4", "KSB_3_100sf4", 63, "Diazed E33", 0, "KSB100SE4", "KSB_3_100sf4", 100, "00", 0, "KSB160SE4", "KSB_4_160se4", 160, "00", 0, "KSB250SE4", "KSB_5_250se4", 250, "1", 0, "KSB400SE4", "KSB_6_400se4", 400, "2", 0,
                 &H51F, 16010S, 55, 0, 0, "KSB25SD5", "KSB_2_50sf4", 25, "Diazed E27", 0, "KSB50SN5", "KSB_2_50sf4", 50, "Neozed E18", 0, "KSB63SD5", "KSB_3_100sf4", 63, "Diazed E33", 0, "KSB100SE5", "KSB_3_100sf4", 100, "00", 0, "KSB160SE5", "KSB_4_160se4", 160, "00", 0, "KSB250SE5", "KSB_5_250se4", 250, "1", 0, "KSB400SE5", "KSB_6_400se4", 400, "2", 0,
                 &H51F, 16044S, 55, 0, 0, "KSB20CG5", "KSB_1_32cf5", 20, "BS88A1", 0, "KSB32SG4", "KSB_2_50sf4", 32, "BS88A1", 0, "KSB80SG4", "KSB_3_100sf4", 80, "BS88A1/A3", 0, "KSB160SG4", "KSB_7_160sg4", 160, "BS88BA/B2", 0,
                 &H51F, 16330S, 20, 0, 0, "KSB125HD5", "KSB_3_100SV", 125, "", 0, "KSB125HD502", "KSB_3_100SV", 125, "", 0, "KSA25HD502", "KSA_25HD5", 250, "", 0, "KSB250HD502", "KSB_250HD502", 250, "", 0, "KSA40HD502", "KSA_25HD5", 400, "", 0, "KSB400HD502", "KSB_400HD502", 400, "", 0,
                 &H51F, 16300S, 55, 0, 0, "KSB630SE4", "KSB_630SE", 630, "3", 0,
                 &H51F, 16298S, 55, 0, 0, "KSB630SE5", "KSB_630SE", 630, "3", 0,
                 &H520, 16396S, 55, 0, 0, "KSB32CM55", "KSB_8_32cm55", 32, "", 5, "KSB63SM48", "KSB_9_63sm48", 63, "", 8, "KSB100SM412", "KSB_10_100sm412", 100, "", 12, "KSB160SM413", "KSB_11_160sm413", 160, "", 13, "KSB160SM424", "KSB_11_160sm413", 160, "", 24,
                 &H520, 16394S, 55, 0, 0, "KSB63SM58", "KSB_9_63sm48", 63, "", 8, "KSB100SM512", "KSB_10_100sm412", 100, "", 12, "KSB160SM513", "KSB_11_160sm413", 160, "", 13, "KSB160SM524", "KSB_11_160sm413", 160, "", 24,
                 &H521, 17004S, 55, 0, 0, "KSB160DC4", "KSB_11_160dc4", 160, "NS/NSX 100/160 N, H, L", 0, "KSB250DC4", "KSB_12_250dc4", 250, "NS/NSX 250 N, H, L", 0, "KSB400DC4", "KSB_13_400dc4", 400, "NS/NSX 400 N, H, L", 0,
                 &H521, 17002S, 55, 0, 0, "KSB160DC5", "KSB_11_160dc4", 160, "NS/NSX 100/160 N, H, L", 0, "KSB250DC5", "KSB_12_250dc4", 250, "NS/NSX 250 N, H, L", 0, "KSB400DC5", "KSB_13_400dc4", 400, "NS/NSX 400 N, H, L", 0,
                 &H521, 17036S, 55, 0, 0, "KSB160DM4", "KSB_160DM", 160, "", 0,
                 &H521, 17034S, 55, 0, 0, "KSB160DM5", "KSB_160DM", 160, "", 0,
                 &H521, 17068S, 55, 0, 0, "KSB160DB412", "KSB_12_250dc4", 160, "", 0, "KSB250DB412", "KSB_13_400dc4", 250, "", 0, "KSB400DB412", "KSB_13_400dc4", 400, "", 0,
                 &H521, 17066S, 55, 0, 0, "KSB160DB512", "KSB_12_250dc4", 160, "", 0, "KSB250DB512", "KSB_13_400dc4", 250, "", 0, "KSB400DB512", "KSB_13_400dc4", 400, "", 0,
                 &H521, 17100S, 55, 0, 0, "KSB250DC4SP", "KSB_12_250dc4", 250, "", 0, "KSB250SM428", "KSB_250sm428", 250, "", 0,
                 &H526, 18956S, 55, 0, 0, "KSB32CP11D", "KSB_14_32cp11d", 32, "2 x Schuko", 0, "KSB32CP11F", "KSB_14_32cp11d", 32, "2 x NF", 0, "KSB32CP15F", "KSB_14_32cp11d", 32, "1 x NF + 1 x 415V 5P", 0, "KSB32CP15D", "KSB_14_32cp11d", 32, "1 x Schuko + 1 x 415V 5P", 0, "KSB32CP35", "KSB_14_32cp11d", 32, "1 X 415V 5P + 1 X 230V 3P", 0, "KSB32CP", "KSB_14_32cp11d", 32, "-", 0,
                 &H527, 19468S, 55, 0, 0, "KSB250DC4TRE", "KSB_12_250dc4", 250, "", 0, "KSB400DC4TRE", "KSB_13_400dc4", 400, "", 0,
                 &H527, 19465S, 55, 0, 0, "KSB250DC5TRE", "KSB_12_250dc4", 250, "", 0, "KSB400DC5TRE", "KSB_13_400dc4", 400, "", 0,
                 &H53D, 20749S, 55, 0, 0, "KSBQPF", "KSB_8_QPF", 32, "TYP2-ICC6", 0, "KSBQPRD", "KSB_9_QPRD", 63, "TYP2-ICC25>6", 0,
                 &H53D, 20781S, 55, 0, 0, "KSBQPRD", "KSB_9_QPRD", 63, "TYP2-ICC25", 0,
                 &H54A, 30753S, 55, 0, 0, "KSB3X1P16XWS1XM", "KSB_3_100apc", 16, "MSG1368", 0, "KSB1X3P16XWS1XM", "KSB_3_100apc", 16, "MSG1369", 0, "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0,
                 &H54A, 30754S, 55, 0, 0, "KSB1X1P16AWS1XX", "KSB_8_32apc", 16, "MSG1365", 0, "KSB1X1P16BWS1XX", "KSB_8_32apc", 16, "MSG1366", 0, "KSB1X1P16CWS1XX", "KSB_8_32apc", 16, "MSG1367", 0, "KSB3X1P16XWS1XX", "KSB_9_63apc", 16, "MSG1368", 0, "KSB1X3P16XWS1XX", "KSB_8_32apc", 16, "MSG1369", 0, "KSB2X3P16XWS1XX", "KSB_9_63apc", 16, "MSG1370", 0, "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0,
                 &H54A, 30755S, 55, 0, 0, "KSB3X1P32XWS1XM", "KSB_3_100apc", 32, "MSG1368", 0, "KSB1X3P32XWS1XM", "KSB_3_100apc", 32, "MSG1369", 0, "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0,
                 &H54A, 30756S, 55, 0, 0, "KSB1X1P32AWS1XX", "KSB_8_32apc", 32, "MSG1365", 0, "KSB1X1P32BWS1XX", "KSB_8_32apc", 32, "MSG1366", 0, "KSB1X1P32CWS1XX", "KSB_8_32apc", 32, "MSG1367", 0, "KSB3X1P32XWS1XX", "KSB_9_63apc", 32, "MSG1368", 0, "KSB1X3P32XWS1XX", "KSB_8_32apc", 32, "MSG1369", 0, "KSB2X3P32XWS1XX", "KSB_9_63apc", 32, "MSG1370", 0, "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0,
                 &H54A, 30757S, 55, 0, 0, "KSB1X3P63XWS1XM", "KSB_3_100apc", 63, "MSG1369", 0, "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0,
                 &H54A, 30758S, 55, 0, 0, "KSB1X3P63XWS1XX", "KSB_9_63apc", 63, "MSG1369", 0, "KSB2X3P63XWS1XX", "KSB_9_63apc", 63, "MSG1370", 0, "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0,
                 &H54A, 30785S, 55, 0, 0, "KSB3X2P16XWS1RM", "KSB_3_100apc", 16, "MSG1368", 0, "KSB1X4P16XWS1RM", "KSB_3_100apc", 16, "MSG1369", 0, "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0,
                 &H54A, 30786S, 55, 0, 0, "KSB3X2P16XWS1RX", "KSB_10_100apc", 16, "MSG1368", 0, "KSB1X4P16XWS1RX", "KSB_9_63apc", 16, "MSG1369", 0, "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0,
                 &H54A, 30787S, 55, 0, 0, "KSB3X2P32XWS1RM", "KSB_3_100apc", 32, "MSG1368", 0, "KSB1X4P32XWS1RM", "KSB_3_100apc", 32, "MSG1369", 0, "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0,
                 &H54A, 30788S, 55, 0, 0, "KSB3X2P32XWS1RX", "KSB_10_100apc", 32, "MSG1368", 0, "KSB1X4P32XWS1RX", "KSB_9_63apc", 32, "MSG1369", 0, "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0,
                 &H54A, 30817S, 55, 0, 0, "KSB3X2P16XWS1XM", "KSB_3_100apc", 16, "MSG1368", 0, "KSB1X4P16XWS1XM", "KSB_3_100apc", 16, "MSG1369", 0, "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0,
                 &H54A, 30818S, 55, 0, 0, "KSB1X2P16AWS1XX", "KSB_8_32apc", 16, "MSG1365", 0, "KSB1X2P16BWS1XX", "KSB_8_32apc", 16, "MSG1366", 0, "KSB1X2P16CWS1XX", "KSB_8_32apc", 16, "MSG1367", 0, "KSB3X2P16XWS1XX", "KSB_9_63apc", 16, "MSG1368", 0, "KSB1X4P16XWS1XX", "KSB_8_32apc", 16, "MSG1369", 0, "KSB2X4P16XWS1XX", "KSB_9_63apc", 16, "MSG1370", 0, "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0,
                 &H54A, 30819S, 55, 0, 0, "KSB3X2P32XWS1XM", "KSB_3_100apc", 32, "MSG1368", 0, "KSB1X4P32XWS1XM", "KSB_3_100apc", 32, "MSG1369", 0, "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0,
                 &H54A, 30820S, 55, 0, 0, "KSB1X2P32AWS1XX", "KSB_8_32apc", 32, "MSG1365", 0, "KSB1X2P32BWS1XX", "KSB_8_32apc", 32, "MSG1366", 0, "KSB1X2P32CWS1XX", "KSB_8_32apc", 32, "MSG1367", 0, "KSB3X2P32XWS1XX", "KSB_9_63apc", 32, "MSG1368", 0, "KSB1X4P32XWS1XX", "KSB_8_32apc", 32, "MSG1369", 0, "KSB2X4P32XWS1XX", "KSB_9_63apc", 32, "MSG1370", 0, "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0,
                 &H54A, 30821S, 55, 0, 0, "KSB1X4P63XWS1XM", "KSB_3_100apc", 63, "MSG1369", 0, "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0,
                 &H54A, 30822S, 55, 0, 0, "KSB1X4P63XWS1XX", "KSB_9_63apc", 63, "MSG1369", 0, "KSB2X4P63XWS1XX", "KSB_9_63apc", 63, "MSG1370", 0, "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0,
                 &H55C, 31244S, 55, 0, 0, "KSB50SV4", "KSB_2_50SV", 50, "MSG1373", 0, "KSB100SV4", "KSB_3_100SV", 100, "MSG1373", 0, "KSB160SV4", "KSB_7_160SV", 160, "MSG1373", 0,
                 &H55C, 31242S, 55, 0, 0, "KSB50SV5", "KSB_2_50SV", 50, "MSG1373", 0, "KSB100SV5", "KSB_3_100SV", 100, "MSG1373", 0, "KSB160SV5", "KSB_7_160SV", 160, "MSG1373", 0,
                 &H8FC, 25600S, 0, 0, 0, "KSD270MF41", "KSD_270MF41", 0, "MSG2310", 0, "KSD270MF42", "KSD_270MF42", 0, "MSG2310", 0, "KSD270MF43", "KSD_270MF43", 0, "MSG2310", 0, "KSD423MF41", "KSD_423MF41", 0, "MSG2310", 0, "KSD423MF42", "KSD_423MF42", 0, "MSG2310", 0, "KSD423MF43", "KSD_423MF43", 0, "MSG2310", 0
        }


    End Sub
    Sub KSC_Tapoffs_()
        ' KSC shares the full KSA tap-off table.
        KSA_Tapoffs_()
    End Sub


    '*********************************************************************************
    '*
    '* ACCESOIRES / UDEV
    '*
    '*********************************************************************************
    Sub KSA_Accs_()

        ' Rows hold ten values: a key, three numbers, a reference pattern, a block name, two
        ' numbers, a zero and a closing word. Several keys repeat with different block names, told
        ' apart by the pair of numbers in columns seven and eight; for example, the joint rows use
        ' 0/400 and 500/1000. The &H5801 row names the KS_abcb block that KS__FinishDev_ looks up.
        Run.KVar = {&H5201S, 1411, 0, 0, "KSA?!ZJ4", "KS_joint250plus", 0, 400, 0, &H400S,
                 &H5201S, 1411, 0, 0, "KSA?!ZJ4", "KS_joint800plus", 500, 1000, 0, &H400S,
                 &H5401S, 1414, 0, 0, "KSB400ZB2", "KS_kitspk400", 0, 400, 0, &H2000S,
                 &H5401S, 1414, 0, 0, "KSB1000ZB2", "KS_kitspk1000", 500, 1000, 0, &H2000S,
                 &H5601S, 1440, 0, 1441, "KSA250ABZFL21", "KS_fl21ab250", 0, 250, 0, 0,
                 &H5601S, 1440, 0, 1441, "KSA400ABZFL21", "KS_fl21ab400", 400, 400, 0, 0,
                 &H5601S, 1440, 0, 1441, "KSA630ABZFL21", "KS_fl21ab630", 500, 630, 0, 0,
                 &H5601S, 1440, 0, 1441, "KSA1000ABZFL21", "KS_fl21ab1000", 800, 1000, 0, 0,
                 &H5602S, 1440, 0, 1442, "KSA250ABTZFL21", "KS_fl21abt250", 0, 250, 0, &H800S,
                 &H5602S, 1440, 0, 1442, "KSA400ABTZFL21", "KS_fl21abt400", 400, 400, 0, &H800S,
                 &H5602S, 1440, 0, 1442, "KSA630ABTZFL21", "KS_fl21abt630", 500, 630, 0, 0,
                 &H5602S, 1440, 0, 1442, "KSA1000ABTZFL21", "KS_fl21abt1000", 800, 1000, 0, 0,
                 &H5603S, 1440, 0, 1443, "KSA160SFZFL21", "KS_fl21sf160", 0, 0, 0, &H800S,
                 &H5604S, 1440, 0, 1444, "KSA250DCZFL21", "KS_fl21dc250", 0, 0, 0, 0,
                 &H5605S, 1440, 0, 1445, "KSA400DCZFL21", "KS_fl21dc400", 0, 0, 0, 0,
                 &H5801S, 1448, 0, 0, "KSA?!ABCB4", "KS_abcb", 0, 400, 0, 0,
                 &H5C01S, 0, 0, 0, "KSB1000ZV2", "KS_fixV", 0, 0, 0, &H400S,
                 &H5C02S, 0, 0, 0, "KSB250ZV1", "KS_fixV0", 100, 250, 0, &H400S,
                 &H5C02S, 0, 0, 0, "KSB400ZV1", "KS_fixV0", 400, 400, 0, &H400S,
                 &H5C02S, 0, 0, 0, "KSB1000ZV1", "KS_fixV0", 500, 1000, 0, &H400S,
                 &H5C03S, 0, 0, 0, "KSB1000ZV3", "KS_fixV3", 0, 0, 0, 0,
                 &H5C04S, 0, 0, 0, "KFBCA81200", "KS_fixVc200L", 0, 0, 0, 0,
                 &H5C05S, 0, 0, 0, "KFBCA81200", "KS_fixVc200R", 0, 0, 0, 0}

        ' Here the second argument is 0, where the other table calls pass 1; 10 is the row width.
        Modif(Run.KVar, 0, 10)

        Dim Lb As String
        ' Reads the ZFL21 entry of the KSA section in GaltaZo.CFG.
        Lb = GetParam("GaltaZo.CFG", "KSA", "ZFL21")
        ' KSC always clears Lb, so the &H5600 call below runs for every KSC run. KSA needs a
        ' non-blank ZFL21 entry in GaltaZo.CFG to skip it.
        If Run.CurrentRun(1) = "KSC" Then Lb = ""
        If Trim(Lb) = "" Then
            Modif(&H5600S, -1S, 0)
        End If


    End Sub
    Sub KSC_Accs_()
        KSA_Accs_()
        ' KSC makes one more call, for &H5400, after all of the KSA processing.
        Modif(&H5400S, -1S, 0)
    End Sub


    '*********************************************************************************
    '*
    '*  REFERENCES
    '*
    '*********************************************************************************

    Sub KS__Refs_()

        ' Entries are triples: a key, a number (400 in three entries, 0 otherwise) and a reference
        ' template. KS__FinishRef_ fills the placeholders: '?' or 'c' at position 3, '?' at
        ' position 4 followed by a marker letter, '?' at position 8, and a trailing 'll', 'a' or
        ' '_inv'. The last entry has no placeholders.
        Run.KVar = {&H1800S, 0, "KS???ED?ll",
                &H1600S, 0, "KS??tET4ll",
                &H1A08S, 0, "KS??vEV4ll",
                &H1A03S, 0, "KS??vED4ll",
                &H1E00S, 0, "KS??!ET4AF",
                &H2200S, 0, "KSc?!TR4ll",
                &H2A40S, 0, "KS??!DLC4a",
                &H2A20S, 0, "KS??!DLC4a_inv",
                &H2A80S, 0, "KS??!DLF4a",
                &H2A60S, 0, "KS??!DLE4a",
                &H2C40S, 0, "KSA?!DTC40",
                &H2C20S, 0, "KSA?!DTC40",
                &H3400S, 0, "KSA?!DXC40",
                &H2E40S, 0, "KSA?!DZCH4a",
                &H2E20S, 0, "KSA?!DZCG4a",
                &H2E80S, 0, "KSA?!DZE4a_inv",
                &H2E60S, 0, "KSA?!DZE4a",
                &H3100S, 0, "KSA?!DMCK4a_inv",
                &H30E0S, 0, "KSA?!DMCL4a_inv",
                &H30C0S, 0, "KSA?!DMBK4a_inv",
                &H30A0S, 0, "KSA?!DMBL4a_inv",
                &H3180S, 0, "KSA?!DMBK4a",
                &H3160S, 0, "KSA?!DMCK4a",
                &H3140S, 0, "KSA?!DMBL4a",
                &H3120S, 0, "KSA?!DMCL4a",
                &H960S, 0, "KSA100AB4",
                &H980S, 400, "KS??!AB4",
                &H987S, 0, "KS??!ABG4",
                &H989S, 0, "KS??!ABG4",
                &H988S, 0, "KS??!ABD4",
                &H98AS, 0, "KS??!ABD4",
                &H9A7S, 0, "KSA?!ABGD4",
                &H9A9S, 0, "KSA?!ABGD4",
                &H9A8S, 0, "KSA?!ABDD4",
                &H9AAS, 0, "KSA?!ABDD4",
                &HA00S, 0, "KS??!ABT4",
                &H200S, 0, "KS??!AE4",
                &H13C0S, 400, "KS??!AB4",
                &H13E0S, 400, "KSA??EGX1",
                &HE00S, 0, "MSG01220"
    }

    End Sub


    '*********************************************************************************
    '*
    '* FINISH REFERENCES
    '*
    '*********************************************************************************
    Sub KS__FinishRef_()
        Dim Lb As String, Sz As String, O1 As Object, params As Object, Dx As Short
        Dim rating As Short, J1 As Short, j3 As Short, typ As Short, J4 As Short
        Dim bal As Boolean, Neu As Boolean, hasLenCode As Boolean, O2 As Object, Ds As Boolean

        ' Lb and params are taken before Run.KVar is cleared, and both are written back at the end.
        Lb = Run.KVar
        params = Run.KVar2

        Run.KVar = ""

        '****************************************
        '**** SIZES
        '****************************************

        rating = Run.CurrentRun(2)
        ' rating and J1 come from the third and fourth entries of the current run. J1 may be
        ' raised to 4 in the tap-off step and is reassigned in the ACC step.
        J1 = Run.CurrentRun(3)

        '**** STANDARD
        If GetProp(Run.CurrentRun(0), "KS_STEP", O1) Then
            Ds = O1 = 0
        End If

        '**** NEUTRE
        Neu = Run.CurrentRun(1) <> "KSC" Or Mid(Lb, 3, 1) = "A"

        ' Neu is True unless the run is KSC and the template does not fix 'A' at position 3. A '?'
        ' at position 3 takes the run's third letter, so on a KSC run 'KS??!ET4AF' becomes
        ' 'KSC?!ET4AF'.
        If Mid(Lb, 3, 1) = "?" Then
            Lb = Left(Lb, 2) & Mid(Run.CurrentRun(1), 3, 1) & Mid(Lb, 4)
        End If

        ' A 'c' at position 3 forces the KSC prefix and sets Neu even on a KSC run. In KS__Refs_
        ' only 'KSc?!TR4ll' carries it.
        If Mid(Lb, 3, 1) = "c" Then
            Lb = "KSC" & Mid(Lb, 4)
            Neu = True
        End If


        '**** TAPOFF
        If Mid(Lb, 8, 1) = "?" Then
            ' A '?' at position 8 becomes the single digit of J1. A J1 of 3 is raised to 4 when
            ' the rating is 1000 or Neu is False, so 'KSA??ED?ll' with J1 = 3 at rating 1000 gives
            ' 'KSA??ED4ll'.
            If J1 = 3 And (rating = 1000 Or Not Neu) Then J1 = 4
            Lb = Left(Lb, 7) & Format(J1, "0") & Mid(Lb, 9)
        End If


        '*******************************************
        '  'ALIM, SUPP diam TETE DU CABLE ??!??tET4ll
        '*******************************************
        hasLenCode = Right(Lb, 2) = "ll"

        ' A template ending in 'll' gets a length code built from parameter 200 (Dx). j3 is the
        ' position just before 'll', and Left(Lb, j3) & Sz replaces the 'll'. Without parameter
        ' 200 the 'll' stays. Worked through: 'KSA??ED4ll' with Dx 3000, no parameter 208 and bal
        ' False gives Sz '306' and Lb 'KSA??ED4306'.
        If hasLenCode And FindParam(200, params, O1, O2) Then
            Dx = O1
            j3 = Len(Lb) - 2
            If FindParam(208, params, O1, O2) Then
                ' With parameter 208 the code is just 'A', or '3A' for TR templates.
                Sz = "A"
                If Mid(Lb, j3 - 2, 2) = "TR" Then Sz = "3A"
            Else
                ' Otherwise Sz starts with the first two digits of Dx, so 3000 gives '30' and 800
                ' gives '80'.
                Sz = Left(Format(Dx, "00"), 2)
                If Mid(Lb, j3 - 2, 2) = "ED" Then 'ALIM ??!ED4ll
                    ' For ED templates, bal decides the extra digits. Only lengths 3000 and 5000
                    ' can set it. When J1 is not 3 or the rating is 1000, bal comes from the &H1E0
                    ' bits of params(0) equalling &H80; otherwise it is True for ratings up to
                    ' 400.
                    If Dx = 3000 Or Dx = 5000 Then
                        If J1 <> 3 Or rating = 1000 Then
                            bal = (params(0) And &H1E0S) = &H80S
                        Else
                            bal = rating <= 400
                        End If
                    Else
                        bal = False
                    End If
                    ' With bal, 3000 gives '3012' up to 400, '3010' from 500 to 800, and '307' at
                    ' 1000. 5000 gives '5020', '5018' or '5011' in the same cases.
                    If bal Then
                        If rating < 1000 Then
                            If Dx = 5000 Then
                                If rating <= 400 Then Sz = Sz & "20" Else Sz = Sz & "18"
                            End If
                            If Dx = 3000 Then
                                If rating <= 400 Then Sz = Sz & "12" Else Sz = Sz & "10"
                            End If
                        Else
                            If Dx = 5000 Then Sz = Sz & "11"
                            If Dx = 3000 Then Sz = Sz & "7"
                        End If
                    Else
                        ' Without bal, 5000 gives '5010', 3000 gives '306', 2000 gives '208' or
                        ' '206', 1500 gives '156' or '154', and 800 gives '081'. For 2000 and
                        ' 1500, positions 5 to 8 are rewritten to '!ED4', which replaces the
                        ' marker letter and the tap-off digit.
                        If Dx = 5000 Then Sz = Sz & "10"
                        If Dx = 3000 Then Sz = Sz & "6"
                        If Dx = 2000 Then
                            If rating <= 400 Then Sz = Sz & "8" Else Sz = Sz & "6"
                            Lb = Left(Lb, 4) & "!ED4" & Mid(Lb, 9)
                        End If
                        If Dx = 1500 Then
                            If rating <= 400 Then Sz = Sz & "6" Else Sz = Sz & "4"
                            Lb = Left(Lb, 4) & "!ED4" & Mid(Lb, 9)
                        End If
                        If Dx = 800 Then Sz = "081"
                    End If
                End If

                ' EV templates add one digit: 2500 gives '254', while 2000 and 1500 give '203' and
                ' '153'.
                If Mid(Lb, j3 - 2, 2) = "EV" Then 'inv A1/B2 TD HT
                    If Dx = 2500 Then Sz = Sz & "4"
                    If Dx = 2000 Or Dx = 1500 Then Sz = Sz & "3"
                End If
            End If
            '** 2 CHAR FOUND
            Lb = Left(Lb, j3) & Sz
        End If


        ' On non-Ds runs where 'ET4A' occurs after position 0, the &H1F bits of params(0) choose
        ' 'CM4A' when they equal 4, and 'ET43A' otherwise.
        If Lb.IndexOf("ET4A") > 0 And Not Ds Then            'ALIM ??!tET4A
            If (params(0) And &H1FS) = &H4S Then
                Sz = "CM4A"
            Else
                Sz = "ET43A"
            End If
            Lb = Lb.Replace("ET4A", Sz)
            Lb = Lb.Replace("KS??t", "KS??!")
        End If


        '****************************************
        '**** PROFILE
        '****************************************
        If Mid(Lb, 4, 1) = "?" Then
            ' The letter at position 5 picks the TxtRating mode: 'v' gives 1, 't' gives 2, '!'
            ' gives 3, and anything else 0. Positions 4 and 5 are then replaced by the rating
            ' text, so 'KSA?tET4A' at rating 250 with no parameter 208 takes mode 2 and becomes
            ' 'KSA400ET4A'.
            j3 = 0 : Sz = Mid(Lb, 5, 1)
            If Sz = "v" Then j3 = 1   'vertical
            If Sz = "t" Then j3 = 2   'trapeze
            If Sz = "!" Then j3 = 3
            ' An ED3 family below rating 250 with a 3000 or 5000 length also takes mode 3. Dx is
            ' still 0 here when no length code was built.
            If Mid(Lb, 6, 3) = "ED3" And rating < 250 And (Dx = 3000 Or Dx = 5000) Then j3 = 3
            ' Parameter 208 can override the mode through three tests: a second value of 1 gives
            ' mode 1, a neutral run with 't' gives 3, and a non-neutral ET or CM family gives 4.
            ' Later tests overwrite earlier ones.
            If FindParam(208, params, O1, O2) Then
                If O2 = 1 Then j3 = 1
                If Neu And Sz = "t" Then j3 = 3
                If Not Neu And (Mid(Lb, 6, 2) = "ET" Or Mid(Lb, 6, 2) = "CM") Then j3 = 4
            End If

            Sz = TxtRating(j3, Neu)
            ' ED templates with the 800 length (code '081', so 'ED408') map the text 500 to 630,
            ' and 800 to 1000 when Neu is set.
            If Mid(Lb, 6, 5) = "ED408" Then
                If Sz = "500" Then Sz = "630"
                If Sz = "800" And Neu Then Sz = "1000"
            End If
            Lb = Left(Lb, 3) & Sz & Mid(Lb, 6)
        End If


        '***************************************************************
        '**** DEBUT, INVERSE, EXTENSION, ACCTP, CABLE, FIXATION
        '***************************************************************

        'INVERSE
        bal = Right(Lb, 4) = "_inv"
        ' A trailing '_inv' is cut off and reported to UpdateParam under 212 with value 1. bal
        ' keeps the inverse flag for the ACC step below.
        If bal Then
            Lb = Left(Lb, Len(Lb) - 4)
            UpdateParam(212, params, 1, 0)
        End If


        '***** ACC
        If Right(Lb, 1) = "a" Then
            ' j3 keeps the &H7E00 bits of params(0); the values 12288 (&H3000) and 10752 (&H2A00)
            ' get special handling below. The trailing 'a' marker is removed before any suffix is
            ' added.
            j3 = params(0) And &H7E00S

            Lb = Left(Lb, Len(Lb) - 1)
            'END
            If Not Ds And FindParam(208, params, O1, O2) Then
                ' J4 is 200 for typ 32 or 64 up to rating 400, 250 for any other typ up to 400,
                ' and 290 above 400. For j3 = 12288 with J4 = 250, the two values split as 200 and
                ' 250, swapped when inverted; in every other case J1 equals J4.
                typ = params(0) And &H1E0S
                If rating <= 400 Then
                    If typ = 32S Or typ = 64S Then J4 = 200 Else J4 = 250
                Else
                    J4 = 290
                End If

                If j3 = 12288 And J4 = 250 Then
                    If bal Then
                        J4 = 200 : J1 = 250
                    Else
                        J1 = 200
                    End If
                Else
                    J1 = J4
                End If

                ' The suffix digit defaults to '3'. It becomes '1' or '2' when the value of
                ' parameter 200, 201 or 202 matches J4 or J1.
                Sz = "3"

                '** Separ Inv
                If j3 = 10752 Then
                    ' This applies only to neutral runs without parameter 6, and a later 201 match
                    ' overrides a 200 match. And binds tighter than Or, so typ &H40 always renames
                    ' DLC to DLR, while typ &H20 does so only if Sz is still '3'. Otherwise typ
                    ' &H20 renames DLC to DLL and sends Nothing to UpdateParam 212.
                    If Neu And Not FindParam(6, params, O1, O2) Then
                        If FindParam(200, params, O1, O2) And O1 = J4 Then Sz = "1"
                        If FindParam(201, params, O1, O2) And O1 = J4 Then Sz = "2"
                        If typ = &H40S Or typ = &H20S And Sz = "3" Then
                            Lb = Lb.Replace("DLC", "DLR")
                        Else
                            If typ = &H20S Then Lb = Lb.Replace("DLC", "DLL") : UpdateParam(212, params, Nothing, 0)
                        End If
                    End If
                Else
                    ' '1' requires both parameter 200 equal to J4 and parameter 202 equal to J1.
                    If FindParam(200, params, O1, O2) And O1 = J4 Then
                        If FindParam(202, params, O1, O2) And O1 = J1 Then Sz = "1"
                    End If
                End If
                Lb = Lb & Sz
            End If

            'SECTION
            Dx = 0
            ' Dx is reused as a flag for parameters 128, 256 and 512, tested in that order; any of
            ' them appends 'CF' under Ds or 'F' otherwise. Failing those, parameter 6 appends 'B'
            ' and parameter 208 appends 'A'. The fallback is '0', or '01' on a non-Ds &H2A00 run.
            If FindParam(128, params, O1, O2) Then
                Dx = 1
            Else
                If FindParam(256, params, O1, O2) Then
                    Dx = 2
                Else
                    If FindParam(512, params, O1, O2) Then
                        Dx = 3
                    End If
                End If
            End If
            If Dx > 0 Then
                If Ds Then
                    Lb = Lb & "CF"
                Else
                    Lb = Lb & "F"
                End If
            Else
                'INT
                If FindParam(6, params, O1, O2) Then
                    Lb = Lb & "B"
                    ' This 212 update reverses the inverse step: Nothing when inverted, 1
                    ' otherwise.
                    If bal Then O1 = Nothing Else O1 = 1
                    UpdateParam(212, params, O1, 0)
                Else
                    If FindParam(208, params, O1, O2) Then
                        Lb = Lb & "A"
                    Else
                        If Ds Or j3 <> 10752 Then Lb = Lb & "0" Else Lb = Lb & "01"
                    End If
                End If
            End If
        End If

        '****************************************
        '******      EXTENSION               ****
        '****************************************
        If Not Ds And Neu And FindParam(16384, params, O1, O2) Then
            ' The extension step applies only to non-Ds neutral runs with parameter 16384. An
            ' &H2A00 DL reference ending 41A to 43A or 41F to 43F gets 'M', DLL and DLR revert to
            ' DLC, and the digit folds away. So 'KSA400DLR43A' becomes 'KSA400DLC4AM', and
            ' 'KSA400DLC42F' becomes 'KSA400DLC4CFM'.
            j3 = params(0) And &H7E00S
            If j3 = 10752 And Lb.IndexOf("DL") > 0 Then
                Sz = Right(Lb, 3)
                If Sz = "41A" Or Sz = "42A" Or Sz = "43A" Or Sz = "41F" Or Sz = "42F" Or Sz = "43F" Then
                    Lb = Lb & "M"
                    Lb = Lb.Replace("DLL", "DLC").Replace("DLR", "DLC")
                    Lb = Lb.Replace("41A", "4A").Replace("42A", "4A").Replace("43A", "4A")
                    Lb = Lb.Replace("41F", "4CF").Replace("42F", "4CF").Replace("43F", "4CF")
                End If
            End If
            ' &H1600 (5632) and &H1E00 (7680) runs only rewrite the endings, moving the M inside:
            ' 'ET43A' becomes 'ET4AM', and 'ET43AF' becomes 'ET4AFM'.
            If j3 = 5632 And Right(Lb, 5) = "ET43A" Then
                Lb = Lb.Replace("ET43A", "ET4AM")
            End If
            If j3 = 7680 And Right(Lb, 6) = "ET43AF" Then
                Lb = Lb.Replace("ET43AF", "ET4AFM")
            End If

        End If


        '*************************************************
        '  'aaa0ET430 aaa0ET450
        '*************************************************
        If (Lb = "KSA400ET430" Or Lb = "KSA400ET450" Or Lb = "KSC400ET430") And rating < 400 Then
            ' Only these exact three references change, dropping to 250 below rating 400; for
            ' example, 'KSA400ET430' at rating 250 becomes 'KSA250ET430'.
            Lb = Lb.Replace("400ET", "250ET")
        End If

        ' These three KSC250 DL references are raised to KSC400 at any rating.
        If Lb = "KSC250DLC4A" Or Lb = "KSC250DLE4A" Or Lb = "KSC250DLF4A" Then
            Lb = Lb.Replace("KSC250", "KSC400")
        End If

        ' params goes back through Run.KVar2, carrying any UpdateParam changes made above.
        Run.KVar = Lb
        Run.KVar2 = params

    End Sub


    '***************************************************
    '**** FINISH DIMENSIONS
    '***************************************************
    Sub KS__FinishDim_()
        Dim Ds As Boolean, Lb As String
        Dim O1 As Object, Sz As String
        Dim J1 As Short, J2 As Short, j3 As Short, j4 As Short

        '*** CHECK format simple
        If GetProp(Run.CurrentRun(0), "KS_STEP", O1) Then Ds = O1 = 0 'standard

        ' Run.KVar holds a comma-separated dimension string, such as the 'a=165,b=165' form built
        ' by KS__StdDims_.
        Lb = Run.KVar
        O1 = Run.KVar2
        ' Non-Ds runs capitalise the keys: 'l=' and 'a=' both become 'A=', 'b=' becomes 'B=' and
        ' 'c=' becomes 'C='. So 'a=3000' becomes 'A=3000'.
        If Not Ds Then Lb = Lb.Replace("l=", "A=").Replace("a=", "A=").Replace("b=", "B=").Replace("c=", "C=")
        J1 = InStr(1, Lb, "7=", 0)
        ' A '7=' key marks a tap-off entry. Under Ds only the '7' is replaced, giving 'x='.
        ' Otherwise '7=a', '7=b' and '7=c' become 'Xa=', 'Xb=' and 'Xc=', and a bare '7=' becomes
        ' 'Xa='.
        If J1 > 0 Then       'TAPOFF
            If Ds Then

                '** KS_STEP
                Lb = Left(Lb, J1 - 1) & "x" & Mid(Lb, J1 + 1)
            Else

                '** NOT KS_STEP
                Lb = Lb.Replace("7=a", "Xa=").Replace("7=b", "Xb=").Replace("7=c", "Xc=")
                Lb = Lb.Replace("7=", "Xa=")
                ' For each of A, B and C that has both a main value and an X value, a Y entry
                ' holding their difference goes right after the X value. 'A=3000,Xa=1200' becomes
                ' 'A=3000,Xa=1200,Ya=1800': J1 moves from the 'X' past 'a=' and the four digits of
                ' 1200, and Val reads each number up to its first non-digit.
                For J2 = 0 To 2
                    Sz = Chr(65 + J2) & "="
                    J1 = InStr(Lb, Sz)
                    If J1 > 0 Then
                        j3 = Val(Mid(Lb, J1 + 2))
                        Sz = "X" & Chr(97 + J2) & "="
                        J1 = InStr(Lb, Sz)
                        If J1 > 0 Then
                            j4 = Val(Mid(Lb, J1 + 3))
                            Sz = j4
                            J1 += 2 + Sz.Length
                            Sz = j3 - j4
                            Lb = Left(Lb, J1) & ",Y" & Chr(97 + J2) & "=" & Sz & Mid(Lb, J1 + 1)
                        End If
                    End If
                Next
            End If
        End If

        'PREFIX
        J1 = InStr(1, Lb, "W=", 0)
        Run.KVar = Lb

    End Sub


    ''' <summary>
    ''' Returns rating text for the modes used by KS__FinishRef_ and KS__Alim3D_, reading the rating
    ''' from Run.CurrentRun(2) rather than from an argument. Modes below 3 return the rating itself,
    ''' with Mid removing the leading space Str adds. Mode 1 lifts 160 to 250, and mode 2 lifts
    ''' anything under 400 to 400.
    ''' </summary>
    Private Function TxtRating(ByRef k As Short, ByVal bAlu As Boolean) As String
        Dim rating As Short, family As Object

        rating = Run.CurrentRun(2)
        If k < 3 Then
            TxtRating = Mid(Str(rating), 2)
            If k = 1 And rating = 160 Then TxtRating = "250"

            If k = 2 And rating < 400 Then TxtRating = "400"
            Exit Function
        End If

        ' Modes 3 and 4 map the rating onto the reference family. Mode 4 keeps "630" for 500/630
        ' even without bAlu. Mode 5 and up returns the family ("250" or "800"). Example: rating
        ' 630, bAlu False gives "800" for mode 3, "630" for mode 4, "800" for mode 5. Ratings
        ' outside the cases return Nothing.
        Select Case rating
            Case 100, 160, 250
                family = "250" : TxtRating = "250"
            Case 400
                family = "250" : TxtRating = "400"
            Case 500, 630
                family = "800" : If bAlu Or k = 4 Then TxtRating = "630" Else TxtRating = "800"
            Case 800, 1000
                family = "800" : If bAlu Then TxtRating = "1000" Else TxtRating = "800"
        End Select

        If k < 5 Then TxtRating = TxtRating Else TxtRating = family
    End Function


#End Region


#Region "3D"

    '******************************************************************
    '*
    '* BEGIN 3D - 3I retract
    '*
    '******************************************************************
    Sub KS_Begin3D(ByRef retract As Short, ByRef width As Short, ByRef begin As Boolean)
        ' Draws the start of a section at the current origin: a snap block, a joint block whose
        ' name ends in 250 up to rating 400 and in 800 above, and an ending block. The ByRef
        ' arguments are outputs, taken from Run.KVar and Run.KVar2(0) as they stand after the
        ' inserts. The origin then moves along X by retract before the caller continues.
        Dim nbJ As AcadBlockReference, Ts As String

        '**** SNAP POINT
        If begin Then
            ' begin = False selects the second snap, which KS__Alim3D_ uses when it starts from
            ' the far end.
            Ts = "devsnap1"
        Else
            Ts = "devsnap2"
        End If

        Insert(Ts, PT000, 30, 180)

        Ts = "KS_joint"
        If Run.CurrentRun(2) <= 400 Then
            Ts = Ts & "250"
        Else
            Ts = Ts & "800"
        End If
        nbJ = Insert(Ts, PT000, 1, 0)
        ExplodeStretch(nbJ, True, True, "0")

        '** KS_ending
        Ts = "KS_ending"
        nbJ = Insert(Ts, PT000, 1, 0)
        ExplodeStretch(nbJ, True, False, "0")


        '** RETURN INFOS
        retract = Run.KVar                  'Height
        width = Run.KVar2(0)

        UCS("TRANSX", retract, Nothing, Nothing)

    End Sub


    '******************************************************************
    '*
    '* END 3D
    '*
    '******************************************************************
    Sub KS_End3D()
        ' Reverses KS_Begin3D at the current origin: the ending block and joint are turned 180 and
        ' the second snap 0. Callers move the origin past the profile before calling it.
        Dim Ts As String, nbJ As AcadBlockReference

        Ts = "KS_ending"
        nbJ = Insert(Ts, PT000, 1, 180)
        ExplodeStretch(nbJ, True, True, "0")

        Ts = "KS_joint"
        If Run.CurrentRun(2) <= 400 Then
            Ts = Ts & "250"
        Else
            Ts = Ts & "800"
        End If
        nbJ = Insert(Ts, PT000, 1, 180)
        ExplodeStretch(nbJ, True, True, "0")
        Insert("devsnap2", PT000, 30, 0)

    End Sub

    '******************************************************************
    '*
    '* DEV 3D - STRAIGHT
    '*
    '******************************************************************
    Sub KS__Straight3D_()
        Dim Dx As Short, Ft As Short, Dy As Double, plugPos As Object, nbJ As AcadBlockReference
        Dim retract As Short, length As Short, nbE As Short, Lb As String, wie As Short, O1 As Object
        Dim O2 As Object, O3 As Object, vf As Boolean, narrow As Boolean
        Dim pt(2) As Double

        ' A rating up to 400 counts as narrow, which picks the 250-named plug blocks and the
        ' closer spacings below.
        narrow = Run.CurrentRun(2) <= 400               'width
        ' The parameter array is taken from Run.KVar before KS_Begin3D, which reads Run.KVar again
        ' for the retract. vf is True when the &H1E0 bits of its first word equal &H80.
        O1 = Run.KVar
        Ft = O1(0)
        vf = (Ft And &H1E0S) = &H80S

        ' Dx receives the width, which places plugs at -Dx/2 and +Dx/2.
        KS_Begin3D(retract, Dx, True)

        '** Dx  = width...
        FindParam(200, O1, O2, O3)
        ' Parameter 200 gives the overall length, and each end gives up retract to the joints. A
        ' length of 3000 therefore gets a profile of 3000 minus twice the retract.
        length = O2

        If (Ft And &H7E00S) = &H2200S Then        'Kit base
            '** neutral
            UCS("PUSH+TRANSX", 20, Nothing, Nothing)
            ' The kit base neutral is drawn 40 shorter and shifted 20, centring it inside the main
            ' profile. The main profile below loses the retract at each end.
            InsertProfile(length - retract - retract - 40, True, "TR")
            UCS("POP", Nothing, Nothing, Nothing)
        End If

        InsertProfile(length - retract - retract, False, "")
        ' The plug and snap positions below are negative X offsets from the origin reached after
        ' this move.
        UCS("TRANSX", retract, Nothing, Nothing)


        If (Ft And &H7E00S) = &H2200S Then        'Encoche
            If narrow Then
                ' Notch placement: snaps step back from -178 every 300 (600 when wider) and stop
                ' once less than 378 (3 × 126) remains, at 9 at most; one last snap sits at -Dy.
                ' For length = 3000 in the narrow case, snaps go at -178 … -2578 (9 of them), then at
                ' -2878.
                Dy = length - 157 + 35
            Else
                Dy = length - 230 + 35
            End If
            pt(0) = -178 : pt(1) = Dx / 2 : pt(2) = 0
            For nbE = 1 To 9
                Insert("plugsnap", pt, 20, -90)
                If narrow Then
                    pt(0) = pt(0) - 300
                Else
                    pt(0) = pt(0) - 600
                End If
                If length + pt(0) < 3 * 126 Then Exit For
            Next
            pt(0) = -Dy
            Insert("plugsnap", pt, 20, -90)
        End If

        ' plugPos stays Nothing for kinds other than &H1800 and &H1A00, and in that case no plugs
        ' are drawn.
        plugPos = Nothing

        'KS
        If (Ft And &H7E00S) = &H1800S Then
            Select Case length
                Case 3000, 5000
                    ' For TRIPE runs that are not KSC and not rated 1000, vf is replaced by
                    ' narrow. Narrow runs then take the dense vf layout, and wide runs the plain
                    ' layout.
                    If Run.CurrentRun(3) = TRIPE And Run.CurrentRun(1) <> "KSC" And Run.CurrentRun(2) <> 1000 Then vf = narrow
                    If vf Then
                        If narrow Then
                            ' plugPos holds pairs of offsets along -X: even index on the -Y side, odd
                            ' index on the +Y side. A 0 skips that side. Every array keeps an even
                            ' count.
                            plugPos = {365, 135, 865, 635, 1365, 1135, 1865, 1635, 2365, 2135, 2865, 2635, 3365, 3135, 3865, 3635, 4365, 4135, 4865, 4635}
                            ' ReDim Preserve keeps the first twelve entries, six pairs, for the
                            ' shorter length.
                            If length = 3000 Then ReDim Preserve plugPos(11) '** 7 canaux
                        Else
                            ' Wide vf runs below 1000 use the 250-step pairs: nine pairs for 5000
                            ' and five for 3000. Rating 1000 uses sparse layouts in which most -Y
                            ' entries are 0.
                            If Run.CurrentRun(2) < 1000 Then
                                If length = 5000 Then
                                    plugPos = {500, 250, 1000, 750, 1500, 1250, 2000, 1750, 2750, 2250, 3250, 3000, 3750, 3500, 4250, 4000, 4750, 4500}
                                Else
                                    plugPos = {500, 250, 1000, 750, 1750, 1250, 2250, 2000, 2750, 2500}
                                End If
                            Else
                                'TD HT
                                If length = 3000 Then plugPos = {1000, 250, 2750, 750, 0, 1250, 0, 1750, 0, 2250}
                                If length = 5000 Then plugPos = {1500, 250, 3500, 750, 0, 1250, 0, 1750, 0, 2250, 0, 2750, 0, 3250, 0, 3750, 0, 4250}
                            End If
                        End If
                    Else
                        If narrow Then
                            plugPos = {865, 135, 1865, 1135, 2865, 2135, 3865, 3135, 4865, 4135}
                        Else
                            plugPos = {750, 250, 1750, 1250, 2750, 2250, 3750, 3250, 4750, 4250}
                        End If
                        If length = 3000 Then
                            ' Upper bound 5 keeps three pairs for length 3000.
                            ReDim Preserve plugPos(5)
                        End If
                    End If


                Case 1500, 2000
                    If narrow Then
                        plugPos = {365, 135, 865, 635, 1365, 1135, 1865, 1635}
                    Else
                        plugPos = {500, 250, 1250, 750, 1750, 1500}
                    End If
                    If length = 1500 Then
                        ' Drops the last pair for length 1500, so four narrow pairs become three
                        ' and three wide pairs become two.
                        ReDim Preserve plugPos(UBound(plugPos) - 2)
                    End If

            End Select
        End If

        If (Ft And &H7E00S) = &H1A00S Then
            ' The low five bits pick the layout. Every case here puts plugs only on the +Y side,
            ' since its even entries are 0. Case 9 also sets wie = 2250 for the second room, which
            ' parameter 128 can override below.
            Select Case Ft And &H1F
                Case 8
                    If narrow Then
                        plugPos = {0, 135, 0, 635, 0, 1135, 0, 1635}
                        If Run.CurrentRun(2) = 400 Then
                            ' At rating 400 the first +Y plug moves from 135 to 150.
                            plugPos(1) = 150
                        End If
                    Else
                        plugPos = {0, 250, 0, 750, 0, 1250, 0, 1750}
                    End If
                    If length = 2000 Or length = 1500 Then
                        ReDim Preserve plugPos(5)
                    End If
                Case 3 : plugPos = {0, 250}
                Case 9 : plugPos = {0, 250, 0, 750, 0, 1250} : wie = 2250
            End Select
        End If

        '*** ROOM 1 plug
        If Not plugPos Is Nothing Then
            Lb = "KS_plug"
            If narrow Then
                Lb = Lb & "250"
            Else
                Lb = Lb & "800"
            End If

            ' Walks the array in pairs. An even entry places a plug at -Y turned -90, and an odd
            ' entry one at +Y turned 90, each followed by a snap; a 0 skips that side. On wide
            ' runs the snap moves 13 lower in X on the -Y side and 13 higher on the +Y side.
            For nbE = 0 To UBound(plugPos) Step 2
                If plugPos(nbE) > 0 Then
                    pt(0) = -plugPos(nbE) : pt(1) = -Dx / 2 : pt(2) = 0
                    Insert(Lb, pt, 1, -90)
                    If Not narrow Then
                        pt(0) = pt(0) - 10 - 3
                    End If
                    Insert("plugsnap", pt, 30, -90)
                End If
                If plugPos(nbE + 1) > 0 Then
                    pt(0) = -plugPos(nbE + 1) : pt(1) = Dx / 2 : pt(2) = 0
                    Insert(Lb, pt, 1, 90)
                    If Not narrow Then
                        pt(0) = pt(0) + 10 + 3
                    End If
                    Insert("plugsnap", pt, 30, 90)
                End If
            Next
        End If


        '*** ROOM 2
        If FindParam(128, O1, O2, O3) Then wie = length - O2    'Separator rate

        '** room 2
        If wie > 0 Then
            ' wie counts back from the origin. With parameter 128 it is length minus that
            ' parameter's value, so a length of 3000 with a value of 1000 puts KS_fb at -2000.
            pt(0) = -wie : pt(1) = 0 : pt(2) = 0
            nbJ = Insert("KS_fb", pt, 1, 0)
            ExplodeStretch(nbJ, True, True, "0")
        End If


        '** ending
        KS_End3D()

    End Sub


    '******************************************************************
    '*
    '* 3D - ELBOW
    '*
    '******************************************************************
    Sub KS__Elbow3D_()
        Dim Ft As Short, retract, nb As Short, O1, O2


        O1 = Run.KVar

        ' Ft keeps the &H7E00 bits; &H2C00 and &H3400 draw extra paths after the first.
        Ft = O1(0) And &H7E00S      'Kit base

        ' Only the first path gets KS_Begin3D, and every path reuses the retract it returns.
        KS_Begin3D(retract, nb, True)


        ' The frame left by KS_Begin3D is saved here, so each extra path restarts from it through
        ' POP+PUSH.
        UCS("PUSH", Nothing, Nothing, Nothing)
        ' GetPathFromParams builds path 1 with retract trimmed at both ends. &H3400 adds path 3,
        ' and both &H2C00 and &H3400 add path 2; each path ends with its own KS_End3D.
        O2 = GetPathFromParams(O1, retract, retract, 1)
        InsertProfile(O2, False, "")
        UCS("TRANSX", retract, Nothing, Nothing)

        '** ending
        KS_End3D()

        If Ft = &H3400S Then   'Inverse ou modifié PERI
            UCS("POP+PUSH", Nothing, Nothing, Nothing)
            O2 = GetPathFromParams(O1, retract, retract, 3)
            InsertProfile(O2, False, "")
            UCS("TRANSX", retract, Nothing, Nothing)

            '** ending
            KS_End3D()
        End If
        If Ft = &H2C00S Or Ft = &H3400S Then  'Inverse ou modifié SEPAR
            UCS("POP+PUSH", Nothing, Nothing, Nothing)
            O2 = GetPathFromParams(O1, retract, retract, 2)
            InsertProfile(O2, False, "")
            UCS("TRANSX", retract, Nothing, Nothing)

            '** ending
            KS_End3D()
        End If

        UCS("FORGET", Nothing, Nothing, Nothing)

    End Sub


    Sub KS__Alim3D_()
        Dim Ft As Short, dx As Short, rating As Short, nb As Short, section As Short, O1 As Object, O2 As Object, O3 As Object, Tit As String
        Dim bal As Boolean, dist As Short, nbJ As AcadBlockReference, pt(2) As Double
        Dim Bar(2) As Short, Hei(2) As Short, typ As Short, retract As Short, vf As Boolean

        ' O1 is the parameter array. section (the &H7E00 bits) picks the block family, Ft (the
        ' &H1E0 bits) picks the cable or close variant, and typ (the &H1F bits, read later)
        ' decides which end the section is drawn from.
        O1 = Run.KVar

        section = O1(0) And &H7E00S
        Ft = O1(0) And &H1E0S
        rating = Run.CurrentRun(2)

        If section = &H1200S Then section = &H800S 'OK CU

        dist = 0
        ' Each known section jumps to a label that sets Tit and the Bar and Hei sizes, and all
        ' labels meet at EndString. Any other section leaves the routine without drawing.
        Select Case section
            Case &H200S : GoTo String1      'alim
            Case &H800S : GoTo String2      'Cable
            Case &HA00S
                Tit = "KS_ctrl" & TxtRating(3, True)
                If vf Then Tit = Tit & "SE"
                GoTo EndString
            Case &HE00S : GoTo String3      'Close
        End Select

        Exit Sub


        '***********************************************
        'alim
        '***********************************************
String1:
        ' TxtRating mode 5 returns the family, '250' or '800'. For '250', Bar(1) = 294, Bar(2) =
        ' 81, and dist starts at Bar(0) = 5, which is subtracted again after parameter 200 is
        ' added. For '800', Tit is cleared, so only the bars are drawn.
        Tit = TxtRating(5, True)

        Bar(0) = 5
        If Tit = "250" Then
            Bar(1) = 294 : Bar(2) = 141 - 60
            Tit = "KS_alim250"
            dist = Bar(0)
            ' TRIPE runs use the alim block name with 'tri' appended.
            If Run.CurrentRun(3) = TRIPE Then Tit = Tit & "tri"     'alim trifaz
        End If


        If Tit = "500" Then
            Bar(1) = 370 : Bar(2) = 143 + 107
            Hei(0) = 143 : Hei(1) = 5 : Hei(2) = 37
            Tit = ""
        End If

        If Tit = "800" Then
            Bar(1) = 370 : Bar(2) = 166 + 124
            Hei(0) = 166 : Hei(1) = 5 : Hei(2) = 73
            Tit = ""
        End If
        GoTo EndString


        '***********************************************
        'cable d'alimentation
        '***********************************************
String2:
        ' Ft &H160 uses KS_cbl100. Other variants append TxtRating mode 3 text, with a 'd' first
        ' for Ft &H1A0, so rating 250 gives 'KS_cbl250' and rating 630 with Ft &H1A0 gives
        ' 'KS_cbld630'.
        If Ft = &H160S Then
            Tit = "KS_cbl100"
        Else
            Tit = "KS_cbl"
            If Ft = &H1A0S Then Tit = Tit & "d"
            Tit = Tit & TxtRating(3, True)
        End If
        GoTo EndString


        '*****************************
        '*** CLOSE ALUMINIUM
        '*****************************
String3:
        ' The close block follows the narrow/wide split at rating 400.
        If rating <= 400 Then Tit = "KS_close250" Else Tit = "KS_close800"
        GoTo EndString

EndString:

        '****************************************************
        '  SUITE
        '****************************************************
        bal = False
        ' dist becomes Bar(0) plus the value of parameter 200. When parameter 200 is absent, dist
        ' becomes 0 even if Bar(0) had been added.
        If FindParam(200, O1, O2, O3) Then
            dist += O2
        Else
            dist = 0
        End If

        If vf Then dist = 1144

        ' typ 1, 7 and 8 draw from the far end in the branch below; every other typ starts here
        ' with KS_Begin3D.
        typ = O1(0) And &H1FS
        If typ <> 1 And typ <> 7 And typ <> 8 Then
            If dist > 0 Then
                KS_Begin3D(retract, nb, True)
                ' For &HA00 the control block goes at dist/2 - retract. Run.CurrentRun(2) is set
                ' to 800 only while the block is exploded and is restored before KS_End3D reads it
                ' to pick its joint. The profiles on either side are dist/2 - retract - dx long
                ' and leave a gap of 2*dx, where dx is read from Run.KVar after the explode.
                If section = &HA00S Then
                    '** CTRL
                    pt(0) = dist / 2 - retract : pt(1) = 0 : pt(2) = 0
                    nbJ = Insert(Tit, pt, 1, 0)
                    Tit = ""
                    Run.CurrentRun(2) = 800
                    ExplodeStretch(nbJ, True, True, "0")
                    Run.CurrentRun(2) = rating

                    dx = Run.KVar
                    InsertProfile(dist / 2 - retract - dx, False, "")
                    UCS("TRANSX", dx + dx, Nothing, Nothing)

                    InsertProfile(dist / 2 - retract - dx, False, "")

                    UCS("TRANSX", retract, Nothing, Nothing)

                    KS_End3D()
                Else
                    ' Otherwise Bar(0) is subtracted from dist. A profile is drawn only when more
                    ' than the retract remains, and the origin then moves on by Bar(0).
                    dist -= Bar(0)
                    If dist > retract Then
                        InsertProfile(dist - retract, False, "")
                    End If
                    If Bar(0) > 0 Then UCS("TRANSX", Bar(0), Nothing, Nothing)
                End If
            Else
                Insert("devsnap1", PT000, 30, 180)
            End If
        Else
            If dist > 0 Then
                ' For the far end of an &H200 section, the origin first moves out by dist, less
                ' Bar(0) for KS_alim250. The frame is then turned 180 about Z, KS_Begin3D draws
                ' the second snap there, and a pushed frame brings the origin back by -dist.
                If section = &H200S Then
                    If Tit = "KS_alim250" Then   'ALIM TRI
                        UCS("TRANSX", -Bar(0), Nothing, Nothing)
                    End If
                    UCS("TRANSX", dist, Nothing, Nothing)
                End If
                '** position for barre
                UCS("PUSH+ROTZ", Nothing, 180, 0)

                'Start
                KS_Begin3D(retract, nb, False)
                UCS("POP", Nothing, Nothing, Nothing)

                UCS("PUSH+TRANSX", -dist, Nothing, Nothing)

                ' bal records that one pushed frame is still open; it is popped at the end of the
                ' routine.
                bal = True          'Pop to do after
                dist -= Bar(0)
                If dist > retract Then
                    UCS("PUSH", Nothing, Nothing, Nothing)

                    If Bar(0) > 0 Then
                        UCS("TRANSX", Bar(0), Nothing, Nothing)
                    End If

                    'gaine
                    InsertProfile(dist - retract, False, "")

                    UCS("POP", Nothing, Nothing, Nothing)
                End If
            Else
                ' With no length, only the second snap is drawn, but a frame is still pushed so
                ' that the final pop has a match.
                UCS("PUSH", Nothing, Nothing, Nothing)
                bal = True

                '*** CLOSE - PROF JOINT
                Insert("devsnap2", PT000, 30, 0)
            End If
            UCS("ROTZ", Nothing, 180, 0)
        End If


        '***********************
        '** BARRE
        '***********************
        If Bar(1) <> 0 Then           'BARRES
            ' Bars are drawn in a frame turned -90 about X, which is restored straight after. For
            ' the '800' family these bars are all that appears, because Tit was cleared.
            UCS("PUSH+ROTX", Nothing, -90, Nothing)
            MakeBars(O1, Bar, Hei, 2)
            UCS("POP", Nothing, Nothing, Nothing)
        End If

        '***********************
        '** PLUG D'ALIM
        '***********************
        If Tit <> "" Then
            ' Cable blocks on typ 7 or 9 are flipped 180 about X, and this extra frame is popped
            ' once the block and any close part are placed.
            If section = &H800S And (typ = 7 Or typ = 9) Then
                UCS("PUSH+ROTX", Nothing, 180, Nothing)
            End If
            nbJ = Insert(Tit, PT000, 1, 0)

            '*** CLOSE ALU
            If Ft = &H1E0S Then
                ' For close aluminium (Ft &H1E0), KS_abcb goes 203 along X, the frame turns -90
                ' about Z, and the block moves a further 150 (rating under 400) or 190, flipped
                ' for typ 7 or 9. KS__FinishDev_ uses the same 203 and 150/190 offsets for its end
                ' sheet.
                UCS("PUSH+TRANSX", 203.0, Nothing, Nothing)

                UCS("ROTZ", Nothing, -90, Nothing)      'for close & for cable / alim

                If rating < 400 Then
                    dist = 150
                Else
                    dist = 190
                End If
                UCS("TRANSX", dist, Nothing, Nothing)

                If typ = 7 Or typ = 9 Then UCS("ROTX", Nothing, 180, Nothing)

                Insert("KS_abcb", PT000, 1, 0)

                UCS("POP", Nothing, Nothing, Nothing)


            End If


            If section = &H800S And (typ = 7 Or typ = 9) Then
                UCS("POP", Nothing, Nothing, Nothing)
            End If

            ' Close blocks are exploded with '0' and the 'KS_alim250' name with '!W!H'; any other
            ' block stays as inserted.
            If section = &HE00S Then
                ExplodeStretch(nbJ, True, True, "0")
            End If

            If Tit = "KS_alim250" Then
                ExplodeStretch(nbJ, True, True, "!W!H")
            End If
        End If

        If bal Then UCS("POP", Nothing, Nothing, Nothing)

    End Sub

    Sub KS__Flex3D_()

    End Sub

    Sub KS__Insert3D_()
        ' Both this routine and KS__TapOff3D_ forward to Insert3D without arguments.
        Insert3D()
    End Sub
    Sub KS__TapOff3D_()
        Insert3D()
    End Sub


    Sub KS__FinishDev_()
        Dim ft As Short, O1 As Object, O2 As Object, O3 As Object, O4 As Object, af As Short, dx As Short
        Dim typ As Short, amp As Short
        Dim rl As String, Lb As String, rf As String, Sz As String, Lst As String         'Refs
        Dim tt As Short, tw As Short, rot As Short
        Dim ral As Short, Zon As Short
        Dim pt(2) As Double

        ' O1 is the parameter array, ft its first word, and typ the low five bits of ft.
        O1 = Run.KVar
        ft = O1(0)
        typ = ft And &H1F

        ' &H7FE0 bits equal to &H13C0 mark an end sheet. FindUdev is asked for the &H5801 device,
        ' the KS_abcb row of KSA_Accs_, and when it returns 0 that device is inserted. Before the
        ' insert, typ 7 and 8 turn the frame 180, the origin moves 203 past parameter 200, typ 7
        ' and 9 turn +90 (others -90), and the origin moves 150 or 190 by rating.
        If (ft And &H7FE0S) = &H13C0S Then            'END SHEET
            O3 = {&H5801S}
            If FindUdev(&H5801S, O3) = 0 Then
                If typ = 7 Or typ = 8 Then UCS("ROTZ", Nothing, 180, Nothing)
                FindParam(200, O1, O2, O4)
                dx = O2 + 203.0
                UCS("TRANSX", dx, Nothing, Nothing)
                If typ = 7 Or typ = 9 Then
                    dx = 90
                Else
                    dx = -90
                End If
                UCS("ROTZ", Nothing, dx, Nothing)
                If Run.CurrentRun(2) < 400 Then dx = 150 Else dx = 190
                UCS("TRANSX", dx, Nothing, Nothing)
                InsertDev3D(O3, False)
            End If
        End If

        ' Kind &H6400 with parameter 223 builds device frames. The parameter's value is a list of
        ' config strings separated by '|', and it is processed only when GetPropConfig finds a
        ' non-empty 'Config' value in it.
        If (ft And &H7E00S) = &H6400S And FindParam(223, O1, O2, O4) Then
            'support env NI
            Lst = O2
            If GetPropConfig("Config", Lst) <> "" Then

                ' Each pass takes the text before the next '|' as one config and keeps the rest.
                ' The loop ends when no '|' remains or the list starts with one, so text after the
                ' last '|' is never read.
                Do
                    af = Lst.IndexOf("|")
                    If af <= 0 Then Exit Do

                    Lb = Left(Lst, af) : Lst = Mid(Lst, af + 2)
                    tw = Val(GetPropConfig("FrameW", Lb))
                    ' Entries whose FrameW value is missing or 0 are skipped. tw then holds
                    ' FrameW, which the tests below compare with 270 and 423.
                    If tw = 0 Then Continue Do

                    Zon = 0
                    rf = ""
                    Sz = ""

                    '***************************
                    '** FIND SPECIFIC
                    '***************************
                    rl = GetPropConfig("PlateType", Lb)                       'Socket
                    '**** COLOR
                    ral = Val(GetPropConfig("Color", Lb))
                    ' &H2329 is the default colour. When a combination fails its checks, ral is
                    ' negated; it then differs from &H2329, so the 'X' suffix and a RAL entry are
                    ' added later, with the sign removed.
                    If ral = 0 Then
                        'defaut
                        ral = &H2329
                    End If

                    ' For sockets, NbOutputs defaults to 2. A panel keeps its short code only for
                    ' width 270 with 2 outputs and cut-out 6585 or 90100, or width 423 with 3
                    ' outputs and 90100. For example, 270 with 2 outputs and 6585 gives
                    ' 'PS2X6585'.
                    If rl = "sockets" Then
                        rl = GetPropConfig("SocketType", Lb)
                        'NbOutputs
                        af = Val(GetPropConfig("NbOutputs", Lb))
                        If af = 0 Then af = 2

                        If rl = "panel" Then
                            Sz = "PS"
                            rl = GetPropConfig("SocketCutOut", Lb)
                            If ral = &H2329 Then
                                'sockets std with inserts
                                If tw = 270 And af = 2 And (rl = "6585" Or rl = "90100") Or tw = 423 And af = 3 And rl = "90100" Then
                                    If af = 2 Then Sz = Sz & "2X" Else Sz = Sz & "3X"
                                    Sz = Sz & rl
                                Else
                                    ral = -ral
                                End If
                            End If
                            If ral <> &H2329 Then
                                ' Any colour other than the default records the output count and
                                ' cut-out in rf, for example 'N=2,S=6585'.
                                rf = "N=" & Format(af, "0") & ",S=" & rl
                            End If
                        End If
                        If rl = "wander" Then
                            Sz = "PG"
                            rl = GetPropConfig("SocketCutOut", Lb)
                            If ral = &H2329 Then
                                amp = Val(rl)
                                ' A wander socket passes with cut-out 25 or 32 on width 270 with 2
                                ' outputs, cut-out 25 on width 270 with 3 outputs, or either
                                ' cut-out on width 423 with 3 outputs.
                                If (amp = 25 Or amp = 32) And (tw = 270 And (af = 2 Or af = 3 And amp = 25) Or tw = 423 And af = 3) Then
                                    If af = 2 Then Sz = Sz & "2X" Else Sz = Sz & "3X"
                                    Sz = Sz & rl
                                Else
                                    ral = -ral
                                End If
                            End If
                            If ral <> &H2329 Then
                                rf = "N=" & Format(af, "0") & ",S=" & rl
                            End If
                        End If
                    ElseIf rl = "breaker" Then
                        rl = GetPropConfig("BreakerType", Lb)

                        'env breakers
                        If rl = "acti9" Then
                            Sz = "PM"                     'breaker
                            '** Module
                            rl = GetPropConfig("NbModules", Lb)                     'Modules
                            ' acti9 breakers with NbModules 8 or 12.5 on width 270, or 21 on width
                            ' 423, give 'PM08', 'PM12' or 'PM21'. Any colour other than the
                            ' default records 'M=' with the module value.
                            If ral = &H2329 Then
                                If rl = "8" And tw = 270 Then
                                    Sz = Sz & "08"
                                ElseIf rl = "12.5" And tw = 270 Then
                                    Sz = Sz & "12"
                                ElseIf rl = "21" And tw = 423 Then
                                    Sz = Sz & "21"
                                Else
                                    ral = -ral
                                End If
                            End If
                            If ral <> &H2329 Then rf = "M=" & rl
                        End If

                        '**** NSXM  PN12
                        If rl = "nsxm" Then
                            ' nsxm appends NbPoles directly, with no colour check. A BreakerType
                            ' other than acti9 or nsxm leaves Sz empty, so nothing is drawn for
                            ' that entry.
                            Sz = "PN"
                            rl = GetPropConfig("NbPoles", Lb)
                            Sz = Sz & rl
                        End If
                    ElseIf rl = "connectors" Then
                        Sz = "PC"
                    ElseIf rl = "blank" Then
                        Sz = "PB"
                    ElseIf rl = "cutout" Then
                        ' Cut-out plates always take the 'X' path, since ral is negated, and rf
                        ' collects A to D.
                        Sz = "PR"
                        ral = -ral
                        rl = GetPropConfig("A", Lb) : rf = "A=" & rl
                        rl = GetPropConfig("B", Lb) : rf = rf & ",B=" & rl
                        rl = GetPropConfig("C", Lb) : rf = rf & ",C=" & rl
                        rl = GetPropConfig("D", Lb) : rf = rf & ",D=" & rl
                    Else '**** INT, EXT, ZZ
                        ' Zon = 1 switches to zone mode, and the '??' code goes into the
                        ' reference.
                        Zon = 1 : Sz = "??"
                    End If

                    If Len(Sz) > 0 Then
                        ' The reference is 'KSD', the three-digit width and the code, for example
                        ' 'KSD270PS2X6585'. A non-default colour appends 'X' to it and adds 'RAL='
                        ' with the positive value to rf.
                        Sz = "KSD" & Format(tw, "000") & Sz
                        If ral <> &H2329 Then
                            Sz = Sz & "X"
                            If ral < 0 Then ral = -ral
                            rl = "RAL=" & Format(ral, "0")
                            If Len(rf) > 0 Then rf = rf & ","
                            rf = rf & rl
                        End If

                        'goto process
                        UCS("PUSH", Nothing, Nothing, Nothing)

                        ' tt packs the layout: +1 for a double FrameH, +2 for width 423, and +4
                        ' for a bottom FramePos, while zone mode forces -1. Values below 4 use the
                        ' first set of offsets and 4 and up the second, and bit 1 picks the taller
                        ' bottom offsets. pt(1) is 176.5 for width 423 and 100 otherwise.
                        tt = 0 : rot = 0

                        rl = GetPropConfig("FrameH", Lb)
                        If rl = "double" Then tt += 1
                        If tw = 423 Then
                            tt += 2
                            pt(1) = 353 / 2
                        Else
                            pt(1) = 100
                        End If

                        rl = GetPropConfig("FramePos", Lb)
                        If rl = "bottom" Then tt += 4

                        rl = GetPropConfig("Config", Lb)

                        If Zon > 0 Then         'EXT INT ZZ
                            tt = -1
                        End If

                        If tt < 4 Then
                            '** Support End NI
                            If rl = "top" Then
                                rot = 1
                                pt(0) = 109
                                pt(2) = 207 / 2
                            ElseIf rl = "front" Then
                                pt(0) = 425 / 2
                                pt(2) = 0
                            ElseIf rl = "front2" Then
                                pt(0) = 425 / 2
                                pt(2) = -364 / 2
                            ElseIf rl = "rear" Then
                                rot = 3
                                pt(0) = 3 / 2
                                pt(2) = 0
                            ElseIf rl = "rear2" Then
                                rot = 3
                                pt(0) = 3 / 2
                                pt(2) = -364 / 2
                            ElseIf rl = "bottom" Then
                                rot = 2
                                pt(0) = 109
                                If (tt And 1) = 1 Then pt(2) = -571 / 2 Else pt(2) = -207 / 2
                            Else
                                pt(0) = 100
                                pt(2) = 0
                            End If
                        Else
                            '*** PLATEAU NI
                            If rl = "top" Then
                                rot = 3
                                pt(0) = 3 / 2
                                pt(2) = 0
                            ElseIf rl = "front" Then
                                rot = 1
                                pt(0) = 109
                                pt(2) = 207 / 2
                            ElseIf rl = "front2" Then
                                rot = 1
                                pt(0) = 291
                                pt(2) = 207 / 2
                            ElseIf rl = "rear" Then
                                rot = 2
                                pt(0) = 109
                                pt(2) = -207 / 2
                            ElseIf rl = "rear2" Then
                                rot = 2
                                pt(0) = 291
                                pt(2) = -207 / 2
                            ElseIf rl = "bottom" Then
                                pt(2) = 0
                                If (tt And 1) = 1 Then pt(0) = 789 / 2 Else pt(0) = 425 / 2
                            Else
                                pt(0) = 100
                                pt(2) = 0
                            End If
                        End If

                        '*******  TRANSLATE
                        UCS("TRANSX", pt(0), Nothing, Nothing)
                        UCS("TRANSY", pt(1), Nothing, Nothing)
                        UCS("TRANSZ", pt(2), Nothing, Nothing)
                        '********


                        If rot = 1 Then UCS("ROTY", Nothing, 90, 0)
                        If rot = 2 Then
                            UCS("ROTY", Nothing, -90, 0)
                            UCS("ROTX", Nothing, 180, 0)
                        End If
                        If rot = 3 Then
                            UCS("ROTZ", Nothing, 180, 0)
                        End If


                        If Zon = 0 Then          '******* Normal zone
                            '** Receiver
                            rl = "KSD_" & Format(tw, "000") & Mid(Sz, 7, 2)
                            O3 = {&H5C09S, &HD2S, Sz, rf, &HD1S, rl, 0, &HD3S, 0, 0}
                            InsertDev3D(O3, False)
                        Else

                            ' Zone mode inserts RailBar - 1 'SB' devices, then Rail 'RS' devices
                            ' and LED 'LA' devices, stepping X by 1 after each one.
                            Sz = "KSD" & Format(tw, "000")

                            rl = "AddRef"
                            tw = Val(GetPropConfig("RailBar", Lb))
                            While tw > 1
                                O3 = {&H5C09S, &HD2S, Sz & "SB", 0, &HD1S, rl, 0, &HD3S, 0, 0}
                                InsertDev3D(O3, False)
                                tw -= 1
                                UCS("TRANSX", 1, Nothing, Nothing)
                            End While
                            tw = Val(GetPropConfig("Rail", Lb))
                            While tw > 0
                                O3 = {&H5C09S, &HD2S, Sz & "RS", 0, &HD1S, rl, 0, &HD3S, 0, 0}
                                InsertDev3D(O3, False)
                                tw -= 1
                                UCS("TRANSX", 1, Nothing, Nothing)
                            End While
                            tw = Val(GetPropConfig("LED", Lb))
                            While tw > 0
                                O3 = {&H5C09S, &HD2S, Sz & "LA", 0, &HD1S, rl, 0, &HD3S, 0, 0}
                                InsertDev3D(O3, False)
                                tw -= 1
                                UCS("TRANSX", 1, Nothing, Nothing)
                            End While
                        End If

                        ' Restores the frame pushed before the offsets, so each entry starts from
                        ' the same origin.
                        UCS("POP", Nothing, Nothing, Nothing)

                    End If
                Loop
            End If            '**** FIN ACCES ENV
        End If

    End Sub


    ''' <summary>
    ''' Reads one value from a config string laid out as '/key=value/key=value/'. The key must
    ''' follow a '/', and the value runs to the next '/' or the end. For config '/A=12/B=7/' and
    ''' prop 'B', the key is found at index 5, i moves to 8 (the first value character, 0-based), j
    ''' is 9, and the 1-based Mid returns '7'. A missing key or a Nothing config returns ''.
    ''' </summary>
    Function GetPropConfig(ByVal prop As String, ByVal config As String) As String
        Dim i As Short, j As Short, Key As String

        GetPropConfig = ""
        If config Is Nothing Then Exit Function

        Key = "/" & prop & "="
        i = config.IndexOf(Key)
        If i >= 0 Then
            i += Len(prop) + 2
            j = config.IndexOf("/", i)
            If j < 0 Then j = Len(config)
            GetPropConfig = Mid(config, i + 1, j - i)
        End If
    End Function

#End Region


    '************************************************************************************
    '  STANDARD DIMENSIONS
    '************************************************************************************
    Sub KS__StdDims_()

        Dim Lb As String, family As String, prefix As String
        Dim lenCode As String, I2 As Short
        Dim dims As String, famPos As Short
        '** format KSC100ET4A10
        '** format KSA100ET4A10x115
        '** format KSA1000v4l...

        Lb = Run.KVar : Run.KVar = ""

        ' Takes a finished reference from Run.KVar and returns its default dimensions there.
        ' Run.KVar is cleared first, so a reference that matches no rule returns ''.
        dims = ""
        Dim leg As Short
        ' prefix holds the three-letter range here and is later widened to range plus rating for
        ' the corner families.
        prefix = Mid(Lb, 1, 3) 'KSA
        If Mid(Lb, 4, 4) = "1000" Then famPos = 8 Else famPos = 7
        ' Splits a reference into its family and the two characters after it (lenCode). famPos is
        ' the first letter after the rating: 7, or 8 for the four-digit rating 1000. A digit at
        ' famPos+2 means a two-letter family, anything else (Val gives 0) a three-letter one. Example:
        ' "KSA400ED430" gives family "ED", lenCode "30"; "KSA400DLC40" gives "DLC", "0".
        If Val(Mid(Lb, famPos + 2, 1)) > 0 Then I2 = famPos + 3 Else I2 = famPos + 4
        family = Mid(Lb, famPos, I2 - famPos - 1) : lenCode = Mid(Lb, I2, 2)

        If (prefix = "KSA" Or prefix = "KSC") And family <> "" Then
            If family = "ET" Or family = "ED" Or family = "EV" Or family = "TR" Then
                ' And binds tighter than Or here, so "25" counts only with EV and "08" only with
                ' ED; the other lengths count for ET, ED, EV and TR. lenCode "30" yields "a=3000".
                If lenCode = "50" Or lenCode = "30" Or lenCode = "25" And family = "EV" Or lenCode = "20" Or lenCode = "15" Or lenCode = "08" And family = "ED" Then dims = "a=" & lenCode & "00"
            Else
                ' Corner families whose length code starts with '0' get equal legs. The value is
                ' 250 for 250 and 400 references, and 290 for KSA630, KSC800 and KSA1000. So
                ' 'KSA400DLC40' gives 'a=250,b=250', a DTC adds c, and a DXC adds c and d.
                If (family = "DLC" Or family = "DLE" Or family = "DLF" Or family = "DTC" Or family = "DXC") And Mid(lenCode, 1, 1) = "0" Then
                    prefix = Mid(Lb, 1, famPos - 1)
                    If Mid(family, 2, 1) = "C" Then
                        If prefix = "KSA250" Or prefix = "KSC250" Or prefix = "KSA400" Or prefix = "KSC400" Then
                            leg = 165
                        ElseIf prefix = "KSA630" Or prefix = "KSC800" Or prefix = "KSA1000" Then
                            leg = 290
                        End If
                    Else
                        If prefix = "KSA250" Or prefix = "KSC250" Or prefix = "KSA400" Or prefix = "KSC400" Then
                            leg = 250
                        ElseIf prefix = "KSA630" Or prefix = "KSC800" Or prefix = "KSA1000" Then
                            leg = 290
                        End If
                    End If
                    ' Ratings not in either list leave leg at 0, and the result stays "".
                    If leg > 0 Then
                        dims = "a=" & leg & ",b=" & leg
                        If family = "DTC" Then dims = dims & ",c=" & leg
                        If family = "DXC" Then dims = dims & ",c=" & leg & ",d=" & leg
                    End If
                End If
            End If
        End If

        Run.KVar = dims

    End Sub

End Module
