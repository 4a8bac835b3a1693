Module Cat_KR

#Region "_Profiles"

    ''' <summary>
    ''' Read only by KRA_Profiles_ and KRC_Profiles_, where it picks the shifted eight-row table.
    ''' Each routine here that sets it clears it again before returning, so it is True only while
    ''' KR__FinishRef_, KR__Straight3D_, KR__Elbow3D_ or KR__Insert3D_ is running.
    ''' </summary>
    Private bZF As Boolean = False

    ''' <summary>
    ''' Stores a fixed pair of values in KVar and reads no input; KR_RT__ProfileMax_ returns the
    ''' same pair by calling this routine.
    ''' </summary>
    Public Sub KR__ProfileMax_()
        KVar = New Object() {120, 540}
    End Sub

    ''' <summary>
    ''' Builds the KRA profile table as a flat list of triples: rating, middle value, last value.
    ''' Readers such as TxtRating, KR__FinishDim_ and the 3D routines scan it backwards in steps of
    ''' three and stop at the first row they reach whose rating equals the run rating, so with a
    ''' duplicate rating the later row wins.
    ''' </summary>
    Public Sub KRA_Profiles_()
        Dim iVConst As Short
        ' CurrentRun(3) is the polarity code, and only polarity 5 lifts the middle column from 100
        ' to 120. Codes 41 and 42 are not folded into 4 here, so they get 100.
        If CurrentRun(3) = 5 Then
            iVConst = 120
        Else
            iVConst = 100
        End If
        ' With bZF set the list drops the 5000 row, and each rating takes the last value that the
        ' next larger rating has in the plain list. For example, 800 gets 110 instead of 90 and
        ' 4000 gets 540 instead of 460. The 800 row also uses iVConst in place of the fixed 90.
        If bZF Then
            KVar = New Object() {800, iVConst, 110, 1000, iVConst, 130, 1250, iVConst, 190,
                1600, iVConst, 230, 2000, iVConst, 270, 2500, iVConst, 380,
                3200, iVConst, 460, 4000, iVConst, 540}
        Else
            ' The plain list has nine rows ending with the 5000 row, whose last value sits at
            ' index 26; the RT variants below add to that index.
            KVar = New Object() {800, 90, 90, 1000, iVConst, 110, 1250, iVConst, 130,
                1600, iVConst, 190, 2000, iVConst, 230, 2500, iVConst, 270,
                3200, iVConst, 380, 4000, iVConst, 460, 5000, iVConst, 540}
        End If
    End Sub

    ''' <summary>
    ''' Holds the same values as KRA_Profiles_ but keyed by KRC ratings, which pair with the KRA
    ''' ratings row for row exactly as in the KRC2KRA table (1000 with 800, 1350 with 1000, up to
    ''' 6300 with 5000).
    ''' </summary>
    Public Sub KRC_Profiles_()
        Dim iVConst As Short
        If CurrentRun(3) = 5 Then
            iVConst = 120
        Else
            iVConst = 100
        End If
        If bZF Then
            KVar = New Object() {1000, iVConst, 110, 1350, iVConst, 130, 1600, iVConst, 190,
                2000, iVConst, 230, 2500, iVConst, 270, 3200, iVConst, 380,
                4000, iVConst, 460, 5000, iVConst, 540}
        Else
            KVar = New Object() {1000, 90, 90, 1350, iVConst, 110, 1600, iVConst, 130,
                2000, iVConst, 190, 2500, iVConst, 230, 3200, iVConst, 270,
                4000, iVConst, 380, 5000, iVConst, 460, 6300, iVConst, 540}
        End If
    End Sub

    ''' <summary>
    ''' Stores a fixed pair for the FLNG profile family and reads no rating or polarity input.
    ''' </summary>
    Public Sub KR_FLNG__ProfileMax_()
        KVar = New Object() {590, 620}
    End Sub

    ''' <summary>
    ''' Polarity codes of 40 and above (41 and 42) count as 4, so the middle value is polarity × 100
    ''' + 80: 380 for 3, 480 for 4 and 580 for 5. This table always has nine rows and does not
    ''' depend on bZF.
    ''' </summary>
    Public Sub KRA_FLNG_Profiles_()
        Dim polarity As Short = CurrentRun(3)
        If polarity >= 40 Then
            polarity = 4
        End If
        Dim iVConst As Short = CShort((polarity * 100) + 80)
        KVar = New Object() {800, iVConst, 170, 1000, iVConst, 190, 1250, iVConst, 210,
            1600, iVConst, 270, 2000, iVConst, 310, 2500, iVConst, 350,
            3200, iVConst, 460, 4000, iVConst, 540, 5000, iVConst, 620}
    End Sub

    ''' <summary>
    ''' Builds the KRA table first and then overwrites only the rating column (indices 0, 3, … 24)
    ''' with KRC ratings, so both tables share their middle and last values. The call must come
    ''' first because it replaces KVar.
    ''' </summary>
    Public Sub KRC_FLNG_Profiles_()
        Call KRA_FLNG_Profiles_()
        KVar(0) = 1000
        KVar(3) = 1350
        KVar(6) = 1600
        KVar(9) = 2000
        KVar(12) = 2500
        KVar(15) = 3200
        KVar(18) = 4000
        KVar(21) = 5000
        KVar(24) = 6300
    End Sub

    ''' <summary>
    ''' Stores a fixed pair for the DB profile family.
    ''' </summary>
    Public Sub KR_DB__ProfileMax_()
        KVar = New Object() {314, 540}
    End Sub

    ''' <summary>
    ''' The middle value is 314 for polarity 5 and 269 otherwise, with 41 and 42 handled as 4.
    ''' </summary>
    Public Sub KRA_DB_Profiles_()
        Dim polarity As Short = CurrentRun(3)
        If polarity >= 40 Then
            polarity = 4
        End If
        Dim iVConst As Short
        If polarity = 5 Then
            iVConst = 314
        Else
            iVConst = 269
        End If

        KVar = New Object() {800, iVConst, 120, 1000, iVConst, 140, 1250, iVConst, 155,
            1600, iVConst, 220, 2000, iVConst, 260, 2500, iVConst, 300,
            3200, iVConst, 406, 4000, iVConst, 490, 5000, iVConst, 566}
        ' Row k of the nine triples starts at index 3k, so indices 19 and 20 belong to the 3200
        ' row and 22 and 23 to the 4000 row. Polarity 4 turns the 3200 row into {3200, 255, 425}.
        ' Polarity 5 turns it into {3200, 300, 425} and turns the 4000 row into {4000, 286, 505}.
        If polarity = 4 Then
            KVar(19) = 255
            KVar(20) = 425
        End If
        If polarity = 5 Then
            KVar(19) = 300
            KVar(20) = 425
            KVar(22) = 286
            KVar(23) = 505
        End If
    End Sub

    ''' <summary>
    ''' Overwrites the rating column in the same way as KRC_FLNG_Profiles_, after the polarity
    ''' overrides, so those overrides stay in the rows that now carry KRC 4000 and 5000.
    ''' </summary>
    Public Sub KRC_DB_Profiles_()
        Call KRA_DB_Profiles_()
        KVar(0) = 1000
        KVar(3) = 1350
        KVar(6) = 1600
        KVar(9) = 2000
        KVar(12) = 2500
        KVar(15) = 3200
        KVar(18) = 4000
        KVar(21) = 5000
        KVar(24) = 6300
    End Sub


    ''' <summary>
    ''' The RT family uses the same maximum pair as the plain family.
    ''' </summary>
    Public Sub KR_RT__ProfileMax_()
        Call KR__ProfileMax_()
    End Sub

    ''' <summary>
    ''' Index 26 is the last value of the final row of the nine-row table, so the 5000 row goes from
    ''' 540 to 640 and every other row matches KRA_Profiles_.
    ''' </summary>
    Public Sub KRA_RT_Profiles_()
        Call KRA_Profiles_()
        KVar(26) += 100
    End Sub

    ''' <summary>
    ''' Makes the same +100 change to the KRC table, where index 26 belongs to the 6300 row.
    ''' </summary>
    Public Sub KRC_RT_Profiles_()
        Call KRC_Profiles_()
        KVar(26) += 100
    End Sub

    ''' <summary>
    ''' Looks up a rating in a flat list of (KRC, KRA) pairs. With bKRC True the scan starts at the
    ''' last KRC entry (index 16) and returns the entry after the match; with False it starts at the
    ''' last KRA entry (index 17) and returns the entry before it. For example, 1350 with True
    ''' returns 1000 and 5000 with False returns 6300. A rating that is not in the list yields 0.
    ''' </summary>
    Private Function KRC2KRA(rating As Short, ByRef bKRC As Boolean) As Short
        Dim KR_KRC As Object
        Dim iV As Short
        'rating : KRC or KRA rating , bKRC : True = KRC -> KRA / False = KRA -> KRC
        KR_KRC = New Object() {1000, 800, 1350, 1000, 1600, 1250, 2000, 1600, 2500, 2000,
            3200, 2500, 4000, 3200, 5000, 4000, 6300, 5000}
        KRC2KRA = 0
        iV = UBound(KR_KRC)
        If bKRC Then
            iV -= 1
        End If
        ' The step of -2 keeps the scan on one column, so a value that appears in both columns,
        ' such as 1000 or 2500, is matched only as the kind the flag requests.
        For iV = iV To 0 Step -2
            If KR_KRC(iV) = rating Then
                If bKRC Then
                    KRC2KRA = KR_KRC(iV + 1)
                Else
                    KRC2KRA = KR_KRC(iV - 1)
                End If
                Exit For
            End If
        Next
    End Function

#End Region

#Region "_Polarities"

    ''' <summary>
    ''' Lists the five polarity codes. Other routines here fold 41 and 42 into 4, while
    ''' KR__FinishDim_ spells them out as 3L+PE and 3L+PEN.
    ''' </summary>
    Public Sub KRA_Polarities_()
        KVar = New Object() {CShort(3), 41, 42, CShort(4), CShort(5)}
    End Sub

    Public Sub KRC_Polarities_()
        KRA_Polarities_()
    End Sub

#End Region

#Region "_Options"

    ''' <summary>
    ''' KVar holds a single NONE entry, and the KRC routine returns the same list.
    ''' </summary>
    Public Sub KRA_Options_()
        KVar = New Object() {NONE}
    End Sub

    Public Sub KRC_Options_()
        KRA_Options_()
    End Sub

#End Region

#Region "_Caps"

    ''' <summary>
    ''' Returns the six capability names; the KRC range reuses the same list.
    ''' </summary>
    Public Sub KRA_Caps_()
        KVar = New Object() {"Alim", "Straight", "DirChg", "Acc", "Line", "Supp"}
    End Sub

    Public Sub KRC_Caps_()
        KRA_Caps_()
    End Sub

#End Region

#Region "_Alims"

    ''' <summary>
    ''' Reads the rating from KVar and the polarity from KVar2, each only when it is a Short. It
    ''' then replaces KVar with records of twelve fields each, where the second field is the Short
    ''' code, and calls Modif for selected codes depending on polarity and rating.
    ''' </summary>
    Public Sub KRA_Alims_()
        Dim rating As Short, polarity As Short
        ' A non-Short input leaves rating or polarity at 0. Polarity 0 fails every keep test
        ' below, so Modif is then called for 4256, 4288 and 4320 alike.
        If VarType(KVar) = VariantType.Short Then
            rating = KVar
        End If
        If VarType(KVar2) = VariantType.Short Then
            polarity = KVar2
        End If
        KVar = New Object() {1224, 609S, 300, 300, 500, 0, 0, 0, 115, 1, 800, 1S,
            1224, 610S, 300, 300, 500, 0, 0, 0, 115, 1, 800, 1S,
            1224, 673S, 0, 1, 500, 0, 0, 0, 0, 1, 1200, 1S,
            1224, 674S, 0, 1, 500, 0, 0, 0, 0, 1, 1200, 1S,
            1224, 801S, 0, 1, 700, 0, 0, 0, 0, 1, 2200, 1S,
            1224, 802S, 0, 1, 700, 0, 0, 0, 0, 1, 2200, 1S,
            1225, 5316S, 0, 1, 500, 0, 0, 0, 0, 1, 800, 1S,
            1225, 5315S, 0, 1, 500, 0, 0, 0, 0, 1, 800, 1S,
            1225, 5318S, 0, 1, 500, 0, 0, 0, 0, 1, 800, 1S,
            1225, 5317S, 0, 1, 500, 0, 0, 0, 0, 1, 800, 1S,
            1225, 5348S, 0, 1, 500, 0, 0, 0, 0, 1, 1200, 1S,
            1225, 5347S, 0, 1, 500, 0, 0, 0, 0, 1, 1200, 1S,
            1225, 5350S, 0, 1, 500, 0, 0, 0, 0, 1, 1200, 1S,
            1225, 5349S, 0, 1, 500, 0, 0, 0, 0, 1, 1200, 1S,
            1225, 5384S, 0, 1, 700, 0, 0, 0, 0, 1, 1200, 1S,
            1225, 5383S, 0, 1, 700, 0, 0, 0, 0, 1, 1200, 1S,
            1225, 5386S, 0, 1, 700, 0, 0, 0, 0, 1, 1200, 1S,
            1225, 5385S, 0, 1, 700, 0, 0, 0, 0, 1, 1200, 1S,
            1226, 1640S, 300, 200, 500, 0, 0, 0, 115, 1, 800, 1S,
            1226, 1639S, 300, 200, 500, 0, 0, 0, 115, 1, 800, 1S,
            1226, 1642S, 300, 200, 500, 0, 0, 0, 115, 1, 800, 1S,
            1226, 1641S, 300, 200, 500, 0, 0, 0, 115, 1, 800, 1S,
            1226, 1860S, 0, 200, 500, 0, 0, 0, 0, 1, 800, 1S,
            1226, 1859S, 0, 200, 500, 0, 0, 0, 0, 1, 800, 1S,
            1226, 1862S, 0, 200, 500, 0, 0, 0, 0, 1, 800, 1S,
            1226, 1861S, 0, 200, 500, 0, 0, 0, 0, 1, 800, 1S,
            1226, 1700S, 0, 200, 500, 0, 0, 0, 0, 1, 800, 1S,
            1226, 1699S, 0, 200, 500, 0, 0, 0, 0, 1, 800, 1S,
            1226, 1702S, 0, 200, 500, 0, 0, 0, 0, 1, 800, 1S,
            1226, 1701S, 0, 200, 500, 0, 0, 0, 0, 1, 800, 1S,
            1226, 1732S, 0, 200, 500, 0, 0, 0, 0, 1, 2200, 1S,
            1226, 1731S, 0, 200, 500, 0, 0, 0, 0, 1, 2200, 1S,
            1226, 1734S, 0, 200, 500, 0, 0, 0, 0, 1, 2200, 1S,
            1226, 1733S, 0, 200, 500, 0, 0, 0, 0, 1, 2200, 1S,
            1216, 2401S, 300, 0, 0, 0, 0, 0, 100, 0, 0, 1S,
            1216, 2402S, 300, 0, 0, 0, 0, 0, 100, 0, 0, 1S,
            1229, 4257S, 600, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
            1229, 4258S, 600, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
            1229, 4289S, 600, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
            1229, 4290S, 600, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
            1229, 4321S, 600, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
            1229, 4322S, 600, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
            1220, 3584S, 0, 0, 0, 0, 0, 0, 0, 0, 0, 1S}
        ' The 12 matches the number of fields in each record of the list above.
        Modif(KVar, 1, 12)


        ' Polarity is used raw here, so 41 and 42 are told apart. The 4256 call is skipped only
        ' for 3 and 41, the 4288 call only for 4, 42 and 5, and the 4320 call only for 5. These
        ' three codes are the table codes 4257/4258, 4289/4290 and 4321/4322 with their low five
        ' bits cleared.
        If polarity <> 3 And polarity <> 41 Then
            Modif(4256S, -1S, 0)
        End If

        ' 3+N + PEN
        If polarity <> 4 And polarity <> 42 And polarity <> 5 Then
            Modif(4288S, -1S, 0)
        End If
        ' 3+N+PE
        If polarity <> 5 Then
            Modif(4320S, -1S, 0)
        End If
        ' Only a rating of exactly 5000 triggers the 4096 call; KR__Refs_ gives 4096 the RT
        ' pattern.
        If rating = 5000 Then
            Modif(4096S, -1S, 0)
        End If
    End Sub

    ''' <summary>
    ''' Converts a KRC rating to its KRA pair before reusing the KRA list, and the literal 1 passed
    ''' for the ByRef Boolean becomes True. An unknown KRC rating becomes 0, which matches none of
    ''' the rating tests in KRA_Alims_. KVar2 is passed through untouched.
    ''' </summary>
    Public Sub KRC_Alims_()
        If VarType(KVar) = VariantType.Short Then
            KVar = KRC2KRA(CShort(KVar), 1)
        End If
        KRA_Alims_()
    End Sub

#End Region

#Region "_Bars"

    ''' <summary>
    ''' Replaces a Short rating in KVar with a flat list of value pairs for that rating: four pairs
    ''' for 800, 1000, 2000 and 5000, and five for the others. A rating that is not listed, or a
    ''' non-Short KVar, leaves KVar as it was.
    ''' </summary>
    Public Sub KRA_Bars_()
        Dim rating As Short
        If VarType(KVar) = VariantType.Short Then
            rating = KVar
        End If
        Select Case rating
            Case 800
                KVar = New Object() {60, 6, 60, 6, 50, 10, 40, 12}
            Case 1000
                KVar = New Object() {80, 6, 80, 10, 60, 10, 50, 20}
            Case 1250
                KVar = New Object() {100, 6, 100, 10, 80, 10, 60, 20, 50, 20}
            Case 1600
                KVar = New Object() {160, 6, 120, 10, 100, 10, 80, 20, 60, 20}
            Case 2000
                KVar = New Object() {200, 6, 120, 20, 100, 20, 80, 20}
            Case 2500
                KVar = New Object() {240, 6, 200, 10, 160, 10, 120, 20, 100, 30}
            Case 3200
                KVar = New Object() {320, 6, 200, 20, 160, 20, 120, 30, 100, 40}
            Case 4000
                KVar = New Object() {400, 6, 200, 20, 160, 30, 120, 40, 100, 50}
            Case 5000
                KVar = New Object() {480, 6, 200, 30, 160, 40, 120, 50}
        End Select
    End Sub

    ''' <summary>
    ''' Converts the rating as KRC_Alims_ does, so a KRC 2500 returns the KRA 2000 pairs.
    ''' </summary>
    Public Sub KRC_Bars_()
        If VarType(KVar) = VariantType.Short Then
            KVar = KRC2KRA(CShort(KVar), 1)
        End If
        KRA_Bars_()
    End Sub

#End Region

#Region "_Straights"

    ''' <summary>
    ''' Builds nine-field straight records, taking the polarity from KVar2 with 41 and 42 folded
    ''' into 4. Modif is then called for 7264 unless the polarity is 4 or 5, and for 5638 and 7520
    ''' when the rating is 5000.
    ''' </summary>
    Public Sub KRA_Straights_()
        Dim rating As Short
        If VarType(KVar) = VariantType.Short Then
            rating = KVar
        End If
        Dim polarity As Short
        If VarType(KVar2) = VariantType.Short Then
            polarity = KVar2
        End If
        If polarity >= 40 Then
            polarity = 4
        End If
        KVar = New Object() {1010, 5639S, 0, 0, 0, 0, 300, 3000, 1S,
            1010, 5638S, 0, 0, 0, 0, 500, 3000, 1S,
            1014, 7200S, 1000, 0, 0, 0, 0, 0, 1S,
            1014, 7264S, 1000, 0, 0, 0, 0, 0, 1S,
            1014, 7296S, 1000, 0, 0, 0, 0, 0, 1S,
            1014, 7456S, 1000, 0, 0, 0, 0, 0, 1S,
            1014, 7521S, 1000, 0, 0, 0, 0, 0, 1S,
            1014, 7522S, 1000, 0, 0, 0, 0, 0, 1S}
        Modif(KVar, 1, 9)

        '3+N + PEN
        If polarity <> 4 And polarity <> 5 Then
            Modif(7264S, -1S, 0)
        End If
        '5000 small line
        If rating = 5000 Then
            Modif(5638S, -1S, 0)
            Modif(7520S, -1S, 0)
        End If
    End Sub

    ''' <summary>
    ''' Converts the KRC rating to its KRA pair and then reuses the KRA list.
    ''' </summary>
    Public Sub KRC_Straights_()
        If VarType(KVar) = VariantType.Short Then
            KVar = KRC2KRA(CShort(KVar), 1)
        End If
        KRA_Straights_()
    End Sub

#End Region

#Region "_DirChgs"

    ''' <summary>
    ''' Builds fifteen-field direction-change records, some of whose cells come from
    ''' rating-dependent lengths. Ratings up to 2500 take the first set of aL*, r1 and R2 lengths
    ''' and larger ratings take the second set, while R3 has one value per listed rating.
    ''' </summary>
    Public Sub KRA_DirChgs_()
        Dim aL0 As Short, aL1 As Short, aL2 As Short, aL3 As Short
        Dim r1 As Short, R2 As Short, R3 As Short

        Dim rating As Short
        If VarType(KVar) = VariantType.Short Then
            rating = KVar
        End If
        Dim polarity As Short
        If VarType(KVar2) = VariantType.Short Then
            polarity = KVar2
        End If
        If polarity >= 40 Then
            polarity = 4
        End If
        If rating <= 2500 Then
            aL0 = 350
            aL1 = 1150
            aL2 = 1000
            aL3 = 700
            r1 = 500
            R2 = 1400
        Else
            aL0 = 500
            aL1 = 1000
            aL2 = 1500
            aL3 = 1000
            r1 = 700
            R2 = 2000
        End If
        ' A rating that is not in the list leaves R3 at 0.
        Select Case rating
            Case 800
                R3 = 90
            Case 1000
                R3 = 105
            Case 1250
                R3 = 115
            Case 1600
                R3 = 145
            Case 2000
                R3 = 165
            Case 2500
                R3 = 185
            Case 3200
                R3 = 240
            Case 4000
                R3 = 280
            Case 5000
                R3 = 320
        End Select
        ' Polarity 5 adds 10 to every R3 except the 800 one, because 90 is not above 90: 1600
        ' gives 155, while 800 stays 90.
        If R3 > 90 And polarity = 5 Then
            R3 += 10
        End If

        ' The rows keyed 1111 mix fixed 300 and 500 lengths with the aL* lengths, so only some
        ' cells follow the rating. Rows keyed 1114 carry R3 in their seventh field.
        KVar = New Object() {1111, 10821S, 300, 300, 1200, 300, 300, 1200, 0, 0, 0, 0, 1000, 1500, 1S,
            1111, 10820S, 300, 300, 1200, 300, 300, 1200, 0, 0, 0, 0, 1000, 1500, 1S,
            1111, 10789S, 300, 300, 1200, 300, 300, 1200, 0, 0, 0, 0, 1000, 1500, 1S,
            1111, 10788S, 300, 300, 1200, 300, 300, 1200, 0, 0, 0, 0, 1000, 1500, 1S,
            1111, 10882S, aL0, aL0, aL1, aL0, aL0, aL1, 0, 0, 0, 0, aL2, 1500, 1S,
            1111, 10881S, 500, 500, 1000, 500, 500, 1000, 0, 0, 0, 0, 1500, 1500, 1S,
            1111, 10850S, aL0, aL0, aL1, aL0, aL0, aL1, 0, 0, 0, 0, aL2, 1500, 1S,
            1111, 10849S, 500, 500, 1000, 500, 500, 1000, 0, 0, 0, 0, 1500, 1500, 1S,
            1112, 11331S, aL0, aL0, aL1, aL0, aL0, r1, aL0, aL0, aL1, 0, 0, 2000, 1S,
            1112, 11299S, aL0, aL0, aL1, aL0, aL0, r1, aL0, aL0, aL1, 0, 0, 2000, 1S,
            1112, 11400S, aL0, aL0, aL1, aL0, aL0, r1, aL0, aL0, aL1, 0, 0, 2000, 1S,
            1112, 11368S, aL0, aL0, aL1, aL0, aL0, r1, aL0, aL0, aL1, 0, 0, 2000, 1S,
            1113, 11857S, 0, 300, 700, 0, 1, 700, 0, 300, 700, 0, 0, 1200, 1S,
            1113, 11825S, 0, 300, 700, 0, 1, 700, 0, 300, 700, 0, 0, 1200, 1S,
            1113, 11922S, 0, aL0, 700, 0, 10, aL3, 0, aL0, 700, 0, 0, R2, 1S,
            1113, 11890S, 0, aL0, 700, 0, 10, aL3, 0, aL0, 700, 0, 0, R2, 1S,
            1114, 12554S, 0, 300, 700, 0, R3, aL3, 0, aL0, aL3, 0, 0, R2, 1S,
            1114, 12521S, 0, 300, 700, 0, R3, aL3, 0, aL0, aL3, 0, 0, R2, 1S,
            1114, 12489S, 0, 300, 700, 0, R3, aL3, 0, aL0, aL3, 0, 0, R2, 1S,
            1114, 12458S, 0, 300, 700, 0, R3, aL3, 0, aL0, aL3, 0, 0, R2, 1S,
            1114, 12681S, 0, aL0, aL3, 0, R3, aL3, 0, 300, 700, 0, 0, R2, 1S,
            1114, 12650S, 0, aL0, aL3, 0, R3, aL3, 0, 300, 700, 0, 0, R2, 1S,
            1114, 12618S, 0, aL0, aL3, 0, R3, aL3, 0, 300, 700, 0, 0, R2, 1S,
            1114, 12585S, 0, aL0, aL3, 0, R3, aL3, 0, 300, 700, 0, 0, R2, 1S}
        Modif(KVar, 1, 15)

        '5000 small line
        If rating = 5000 Then
            Modif(10756S, -1S, 0)
            Modif(10753S, -1S, 0)
        End If
    End Sub

    ''' <summary>
    ''' Converts the KRC rating to its KRA pair and then reuses the KRA list.
    ''' </summary>
    Public Sub KRC_DirChgs_()
        If VarType(KVar) = VariantType.Short Then
            KVar = KRC2KRA(CShort(KVar), 1)
        End If
        KRA_DirChgs_()
    End Sub

#End Region

#Region "_TapOffs"

    ''' <summary>
    ''' The tap-off list is a single 0 for both ranges.
    ''' </summary>
    Public Sub KRA_Tapoffs_()
        KVar = New Object() {0}
    End Sub

    Public Sub KRC_Tapoffs_()
        KRA_Tapoffs_()
    End Sub

#End Region

#Region "_Accs"

    ''' <summary>
    ''' Builds ten-field accessory records whose fifth field is a reference pattern in the
    ''' placeholder form that KR__FinishRef_ completes. In the second pattern, the !! pair makes
    ''' KR__FinishRef_ insert the next larger rating instead of the run rating.
    ''' </summary>
    Public Sub KRA_Accs_()
        KVar = New Object() {20993S, 1411, 1411, 0, "KR???YA?", "KR_joint", 0, 0, 0, 1024S,
            23553S, 1411, 1411, 0, "KR?!!YA?", "KR_joint", 0, 4000, 0, 1024S,
            20994S, 1411, 1410, 0, "KRB??FM??", "KR_jointFM", 0, 4000, 0, 1024S,
            22529S, 1446, 0, 0, "KRB??CF??", "KR_cf", 0, 0, 0, 1024S}
        Modif(KVar, 0, 10)
    End Sub

    ''' <summary>
    ''' Reuses the KRA list and then calls Modif with 5000 and 7 for codes 23553 and 20994, the two
    ''' records that hold 4000 in their eighth field.
    ''' </summary>
    Public Sub KRC_Accs_()
        KRA_Accs_()
        Modif(23553S, 5000, 7)
        Modif(20994S, 5000, 7)
    End Sub

#End Region

#Region "_Refs"

    ''' <summary>
    ''' Lists (code, 0, pattern) triples, and KR__FinishRef_ resolves the placeholders in each
    ''' pattern. A ? at position 3 becomes the range letter, a ? at position 8 the polarity digit,
    ''' and the ?? or !! pair at positions 4-5 a rating text. A trailing ll becomes a length class,
    ''' 0x a variant digit, and a trailing _inv is stripped.
    ''' </summary>
    Public Sub KR__Refs_()
        KVar = New Object() {5639S, 0, "KR???ET?ll", 5638S, 0, "KR???FT?ll",
            7200S, 0, "KR???DB?", 7264S, 0, "KR???TN?", 7296S, 0, "KR???TP?",
            7456S, 0, "KR???TO?", 7520S, 0, "KR???RU?",
            10757S, 0, "KR???LP?ll", 10756S, 0, "KR???FP?ll", 10754S, 0, "KR???LC?ll",
            10753S, 0, "KR???FC?ll", 11267S, 0, "KR???TD?ll", 11272S, 0, "KR???TC?ll",
            11793S, 0, "KR???ZP?", 11794S, 0, "KR???ZC?",
            12544S, 0, "KR???CP?2", 12512S, 0, "KR???CP?1",
            12480S, 0, "KR???CP?1", 12448S, 0, "KR???CP?2",
            12672S, 0, "KR???CP?1_inv", 12640S, 0, "KR???CP?2_inv",
            12608S, 0, "KR???CP?2_inv", 12576S, 0, "KR???CP?1_inv",
            512S, 0, "KR???ER?0x", 5120S, 0, "KR???ER?0x",
            1536S, 0, "KR???EL?0x", 2048S, 0, "KR???ER?9",
            4096S, 0, "KR???RT?0x", 3584S, 0, "KRB??FA??"}
    End Sub

    ''' <summary>
    ''' Turns the pattern in KVar into a finished reference, using the device parameters in KVar2
    ''' and the run values in CurrentRun. The reference goes back into KVar and the parameter list
    ''' into KVar2. The length and variant steps address positions 9 and 10, which holds only before
    ''' the two-character rating placeholder at 4-5 grows to four characters, so the rating step has
    ''' to run after them.
    ''' </summary>
    Public Sub KR__FinishRef_()
        Dim ref As String = KVar
        Dim carac2 As String = Nothing
        Dim sParam As Object = Nothing
        Dim vParams As Object = KVar2
        ' The pattern is already copied to ref. KVar is reused as scratch by the profile lookup
        ' inside TxtRating and receives the result only at the end.
        KVar = ""
        Dim iparam As Object = Nothing
        Dim Vref, sng1 As Short
        Dim rating As Short = CurrentRun(2)
        Dim polarity As Short = CurrentRun(3)
        If polarity >= 40 Then
            polarity = 4
        End If
        ' Example: with CurrentRun(1) "KRA" and polarity 41, "KR???ET?ll" becomes "KRA??ET?ll" and
        ' then "KRA??ET4ll".
        If Mid(ref, 3, 1) = "?" Then
            ref = Left(ref, 2) & Right(CurrentRun(1), 1) & Mid(ref, 4)
        End If
        If Mid(ref, 8, 1) = "?" Then
            ref = Left(ref, 7) & Format(polarity, "0") & Mid(ref, 9)
        End If
        ' Only patterns with ll at positions 9-10 get a length class, and only when parameter 200
        ' is present; otherwise the ll stays in the reference.
        Dim bbar As Boolean = (Mid(ref, 9, 2) = "ll")
        Dim sng2 As Short
        Const sIntAcc As Short = 200
        If bbar And FindParam(sIntAcc, vParams, sParam, iparam) Then
            Vref = sParam
            ' A nonzero iparam whose magnitude is below parameter 200 replaces it, so the smaller
            ' of the two lengths is used.
            If iparam <> 0 And Math.Abs(iparam) < Vref Then
                Vref = Math.Abs(iparam)
            End If
            Const sIntFR As Short = 201
            ' With parameter 201 present, its value is added and the class is a single letter: A
            ' without parameter 208, otherwise B when the summed length stays within a limit and C
            ' above it.
            If FindParam(sIntFR, vParams, sParam, iparam) Then
                Vref += sParam
                Const sfp As Short = 208
                If FindParam(sfp, vParams, sParam, iparam) Then
                    ' The limit is 1000, raised to 1500 for FC and for LC above 2500 (KRA) or 3200
                    ' (KRC), and to 2000 for TC and TD; iparam is reused as a Boolean for the
                    ' rating test. Example: KRA 3200 LC with a length of 1200 gives B.
                    sng1 = 1000
                    carac2 = Mid(ref, 6, 2)
                    If CurrentRun(1) = "KRA" Then
                        iparam = rating > 2500
                    Else
                        iparam = rating > 3200
                    End If
                    If (carac2 = "LC" And iparam) Or carac2 = "FC" Then
                        sng1 = 1500
                    End If
                    If carac2 = "TC" Or carac2 = "TD" Then
                        sng1 = 2000
                    End If
                    If Vref <= sng1 Then
                        carac2 = "B"
                    Else
                        carac2 = "C"
                    End If
                Else
                    carac2 = "A"
                End If
            Else
                Const sfp As Short = 208
                ' Without parameter 201 but with 208, the class rounds the length up to the
                ' nearest of 10, 15, 20, 25 or 30 hundreds, so 1800 gives 20 and 900 gives 10.
                If FindParam(sfp, vParams, sParam, iparam) Then
                    If Vref <= 3000 Then
                        carac2 = "30"
                    End If
                    If Vref <= 2500 Then
                        carac2 = "25"
                    End If
                    If Vref <= 2000 Then
                        carac2 = "20"
                    End If
                    If Vref <= 1500 Then
                        carac2 = "15"
                    End If
                    If Vref <= 1000 Then
                        carac2 = "10"
                    End If
                Else
                    ' Otherwise the class is the length in whole hundreds as two digits, so 1234
                    ' gives 12 and 350 gives 03.
                    carac2 = Left(Format(Vref \ 100, "00"), 2)
                End If
            End If
            ' Positions 9-10 are replaced by the class, so a two-character class keeps the length
            ' and a one-letter class shortens the reference by one.
            ref = Left(ref, 8) & carac2 & Mid(ref, 11)
        End If

        ' For the variant placeholder, the section is the code under 32256 and the digit is the
        ' code under 480 divided by 32, minus 2. Code 736 (512 + 224) gives section 512 and digit
        ' 5.
        If Mid(ref, 9, 2) = "0x" Then
            sParam = vParams(0) And 32256S
            Vref = CShort(vParams(0) And 480S) / 32 - 2
            ' Digit 1 in sections 512 and 1536 becomes 2 when parameter 208 is present.
            If Vref = 1 And (sParam = 512 Or sParam = 1536) Then
                Const sfp As Short = 208
                If FindParam(sfp, vParams, sParam, iparam) Then
                    Vref = 2
                End If
            End If
            ' Digit 7 in section 512 or digit 4 in section 1536 may step up by one. sng2 takes
            ' parameter 219 for polarity 5, or 206 or 207 for polarity 3 or 4, and is subtracted
            ' from parameter 204, then parameter 221 is added. A result above 1100 steps the
            ' digit. Example: 204 = 1500, 207 = 500 and 221 = 200 give 1200, so 7 becomes 8.
            If (sParam = 512 And Vref = 7) Or (sParam = 1536 And Vref = 4) Then
                If polarity = 5 Then
                    sng2 = 219
                Else
                    sng2 = 206 + polarity - 3
                End If
                If FindParam(sng2, vParams, sParam, iparam) Then
                    sng2 = sParam
                End If
                Const sRatE As Short = 204
                If FindParam(sRatE, vParams, sParam, iparam) Then
                    sng2 = sParam - sng2
                End If
                Const sRatV As Short = 221
                If FindParam(sRatV, vParams, sParam, iparam) Then
                    sng2 += sParam
                End If
                If sng2 > 1100 Then
                    Vref += 1
                End If
            End If
            ' A digit of 8 paired with the value 1536 in sParam is folded back to 3.
            If Vref = 8 And sParam = 1536 Then
                Vref = 3
            End If
            ' The two-character 0x is replaced by one digit, so the reference shrinks by one:
            ' "KRA??ER40x" with digit 5 becomes "KRA??ER45".
            ref = Left(ref, 8) & Format(Vref, "0") & Mid(ref, 11)

            ' Section 4096 with a digit of 8 or more is replaced outright by a fixed 2500 RT
            ' reference whose rating positions are already filled, so the rating step below leaves
            ' it alone. Variant bits 320, which KR__Alim3D_ sets for a KRA 5000 run, give 320/32 −
            ' 2 = 8.
            If sParam = 4096 And Vref >= 8 Then
                ref = "KRA2500RT55" & Mid(ref, 10)
            End If
        End If

        ' Vref is reused as the TxtRating selector. -1 leaves positions 4-5 alone, 0 inserts the
        ' run rating for ??, 1 the last profile value for KRB references, and 2 the next larger
        ' rating for !!.
        Vref = -1
        If Mid(ref, 4, 2) = "??" Then
            If Left(ref, 3) = "KRB" Then
                Vref = 1
            Else
                Vref = 0
            End If
        End If
        If Mid(ref, 4, 2) = "!!" Then
            Vref = 2
        End If
        If Vref >= 0 Then
            ' A reference whose type starts with F but is not FA is expanded with bZF raised, so
            ' TxtRating's profile lookup sees the shifted table. The flag is lowered right after.
            If Mid(ref, 6, 1) = "F" And Mid(ref, 7, 1) <> "A" Then
                bZF = True
            End If
            ' The two-character placeholder becomes four characters and pushes every later
            ' position right by two. Example: "KRA??ET430" at rating 1000 becomes "KRA1000ET430".
            ref = Left(ref, 3) & TxtRating(Vref) & Mid(ref, 6)

            ' A KRB reference that still ends in ? at position 11 is cut to nine characters and
            ' given the middle profile value divided by 10, which drops the polarity digit.
            ' "KRB0130FM4?" becomes "KRB0130FM" followed by two digits such as 10.
            If Vref = 1 And Mid(ref, 11, 1) = "?" Then
                ref = Left(ref, 9) & TxtRating(10)
            End If
            bZF = False
        End If

        ' A trailing _inv is removed, and UpdateParam is called on the parameter list with code
        ' 212 and value 1 before that list is written back to KVar2.
        If Right(ref, 4) = "_inv" Then
            ref = Left(ref, Len(ref) - 4)
            Const sfi As Short = 212
            UpdateParam(sfi, vParams, 1, 0)
        End If

        KVar = ref
        KVar2 = vParams
    End Sub

    ''' <summary>
    ''' Derives a product code from a finished reference and its parameters. The result is the first
    ''' seven characters plus S or F, the polarity digit and G68, then a dash and a size group KR1
    ''' to KR3 joined to the normalised type and a variant digit, then a dash and the dimension
    ''' pairs taken from GetDim.
    ''' </summary>
    Private Function KR_ProductCode(ByVal ref As String, ByVal params As Object) As Object
        Dim sKref() As String = {"CP", "DB", "EL", "ER", "ET", "FC", "FP", "FT", "LC",
            "LP", "RT", "RU", "TC", "TD", "TN", "TO", "TP", "ZC", "ZP"}
        Dim pos As Short
        Dim sPar As String = Nothing

        Dim L1 As Integer = Len(ref)
        Dim P1 As String = Left(ref, 3)
        Dim nV As Integer = Val(Mid(ref, 4, 4))
        Dim P2 As String = Mid(ref, 8, 2)
        Dim P3 As String = ""

        ' In VB, And binds tighter than Or, so each line is a separate reason to return the
        ' reference unchanged: too short, wrong prefix, no rating at positions 4-7, or a type not
        ' in sKref.
        If L1 < 10 Or
          P1 <> "KRA" And P1 <> "KRC" Or
          nV = 0 Or
          Not sKref.Contains(P2) Then
            KR_ProductCode = ref
        Else
            ' F-types fold onto their base type (FC to LC, FP to LP, FT to ET). Only CP, ER, EL
            ' and RT take the variant character at position 11, TO takes 1, and the rest take 0.
            P3 = "0"
            If P2 = "FC" Then
                P2 = "LC"
            End If
            If P2 = "FP" Then
                P2 = "LP"
            End If
            If P2 = "FT" Then
                P2 = "ET"
            End If
            If P2 = "CP" Or P2 = "ER" Or
                P2 = "EL" Or P2 = "RT" Then
                P3 = Mid(ref, 11, 1)
            End If
            If P2 = "TO" Then
                P3 = "1"
            End If
            P2 = P2 & P3

            ' The size group comes from the rating: KR1 up to 1250, KR2 up to 2500 and KR3 above.
            ' KRC 1600 counts as KR1 and KRC 3200 as KR2.
            P3 = Mid(ref, 3, 1)
            If nV <= 1250 Or P3 = "C" And nV = 1600 Then
                P3 = "KR1"
            ElseIf nV <= 2500 Or P3 = "C" And nV = 3200 Then
                P3 = "KR2"
            Else
                P3 = "KR3"
            End If
            P2 = P3 & P2

            ' Position 8 is the first letter of the unfolded type, so F-types give F and all
            ' others S; position 10 is the polarity digit.
            P3 = Left(ref, 7)
            If Mid(ref, 8, 1) = "F" Then
                P3 = P3 & "F"
            Else
                P3 = P3 & "S"
            End If
            P3 = P3 & Mid(ref, 10, 1) & "G68"

            'parameters
            Dim pV1 As Short, pV2 As Short
            Dim flag As Boolean = False
            ' Scans the GetDim text for each =, taking the key back to the previous comma or space
            ' (or the start) and the value forward to the next comma, space or the end. The key is
            ' appended in upper case, directly followed by the value, with no separator.
            Dim dims As String = GetDim(params, flag)
            ' IndexOf is zero-based and Mid is one-based, so after pos += 1, pos is the one-based
            ' position of the =, and the next IndexOf from pos starts just past it. An = at the
            ' very start gives 0 and ends the loop.
            pos = dims.IndexOf("=")
            While pos > 0
                pos += 1
                pV1 = pos - 1
                While pV1 >= 0
                    If pV1 = 0 OrElse (Mid(dims, pV1, 1) = "," Or Mid(dims, pV1, 1) = " ") Then
                        Exit While
                    End If
                    pV1 -= 1
                End While
                pV2 = pos + 1
                While pV2 <= 10000
                    If pV2 > Len(dims) OrElse (Mid(dims, pV2, 1) = "," Or Mid(dims, pV2, 1) = " ") Then
                        Exit While
                    End If
                    pV2 += 1
                End While
                ' Pairs with an empty key or an empty value are skipped.
                If pos - pV1 > 1 And pV2 - pos > 1 Then
                    sPar &= Mid(dims, pV1 + 1, pos - pV1 - 1).ToUpper
                    sPar &= Mid(dims, pos + 1, pV2 - pos - 1)
                End If
                pos = dims.IndexOf("=", pos)
            End While
            If Len(sPar) > 0 Then
                sPar = "-" & sPar
            End If
            ' Example: "KRA1000ET430" with dimensions "x=500,y=300" gives
            ' "KRA1000S4G68-KR1ET0-X500Y300".
            KR_ProductCode = P3 & "-" & P2 & sPar
        End If
    End Function

    ''' <summary>
    ''' Rewrites the dimension text in KVar for the device whose parameters are in KVar2. It renames
    ''' keys to x, y and z, recomputes the z value for some section 5120 variants, and prefixes the
    ''' polarity option n=.
    ''' </summary>
    Public Sub KR__FinishDim_()
        Dim ref As String = KVar
        Dim vParams As Object = KVar2
        Dim vVal As Object = Nothing, iparam As Object = Nothing
        Dim posC, pos As Short
        Dim width As Short

        Dim section As Short = vParams(0) And 32256

        ' Each replacement keeps the text length the same, so posC, found before the swaps below,
        ' still points at the former c=.
        ref = Replace(ref, "l=", "x=")
        ref = Replace(ref, "a=", "x=")
        ref = Replace(ref, "b=", "y=")
        ' When c= exists, y (the old b) is renamed z and c is renamed y, and the z segment is
        ' moved to the end: "x=100,y=200,c=300" becomes "x=100,y=300,z=200". The cut starts at the
        ' character before z= and runs up to y=, so z= needs to come before c= and not at the very
        ' start.
        posC = InStr(1, ref, "c=")
        Dim RatV As String
        If posC > 0 Then
            ref = Replace(ref, "y=", "z=")
            ref = Replace(ref, "c=", "y=")
            pos = InStr(1, ref, "z=")
            RatV = Mid(ref, pos - 1, posC - pos)
            ref = Left(ref, pos - 1) & Mid(ref, posC) & RatV
        End If

        ' These sections use z for the length. For section 5120 the z value is then recomputed
        ' from the variant bits, using the same widths as DimBar(2) in KR__Alim3D_.
        If section = 512 Or section = 1536 Or section = 5120 Then
            ref = Replace(ref, "x=", "z=")
            If section = 5120 Then
                Dim polarity As Short = CurrentRun(3)
                If polarity >= 40 Then
                    polarity = 4
                End If
                Dim variantBits As Object = vParams(0) And 480
                If variantBits = 192 Then
                    Const sRatV As Short = 221
                    If Not FindParam(sRatV, vParams, vVal, iparam) Then
                        vVal = 0
                    End If
                    width = 95 + vVal
                ElseIf variantBits = 224 Then
                    Const sRatV As Short = 222
                    If Not FindParam(sRatV, vParams, vVal, iparam) Then
                        vVal = 0
                    End If
                    width = 100 + vVal
                    If polarity = 5 Then
                        width += 40
                    End If
                ElseIf variantBits = 256 Then
                    Const sRatV As Short = 222
                    If Not FindParam(sRatV, vParams, vVal, iparam) Then
                        vVal = 0
                    End If
                    ' Takes the last value of the run rating's profile row, or the first row's
                    ' value when no row matches. Example: a last value of 230 with parameter 222 =
                    ' 50 gives 230 + 50 + 140 = 420, and anything above 480 is capped at 480.
                    Run.Execute("_Profiles")
                    width = KVar(2)
                    pos = UBound(KVar) - 2
                    While pos >= 0
                        If CurrentRun(2) = KVar(pos) Then
                            width = KVar(pos + 2)
                            Exit While
                        End If
                        pos -= 3
                    End While
                    width = width + vVal + 140
                    If width > 480 Then
                        width = 480
                    End If
                End If
                Const sparam As Short = 200
                ' Parameter 200 is added to the width, which then replaces the text between z= and
                ' the next comma: "z=100,y=50" with a width of 320 becomes "z=320,y=50". No width
                ' is written when the variant matched none of the three cases.
                If width > 0 And FindParam(sparam, vParams, vVal, iparam) Then
                    width = width + vVal
                    pos = InStr(1, ref, "z=")
                    posC = InStr(pos, ref, ",")
                    If posC = 0 Then
                        RatV = ""
                    Else
                        RatV = Mid(ref, posC)
                    End If
                    ref = Left(ref, pos + 1) & Format(width, "0") & RatV
                End If
            End If
        End If
        ' ref is Nothing when KVar held no text. Making it empty lets the polarity prefix below be
        ' written without a trailing comma.
        If ref Is Nothing Then
            ref = ""
        End If
        'add the polarity option
        RatV = "n="
        ' The prefix is left off for section 3584 and for sections 20992 to 23552, except codes
        ' 20993 and 23553, so among the codes in KRA_Accs_ only those two get it.
        If section = 3584 Then
            RatV = ""
        End If
        If (section = 20992 Or section = 21504 Or section = 22016 Or section = 22528 Or section = 23040 Or section = 23552) AndAlso
            (vParams(0) <> 20993 And vParams(0) <> 23553) Then
            RatV = ""
        End If
        If RatV <> "" Then
            ' The raw polarity code is used, so 41 and 42 give distinct texts. Example: 42 with
            ' "x=500" gives "n=3L+PEN,x=500".
            Select Case CurrentRun(3)
                Case 3
                    RatV &= "3L"
                Case 41
                    RatV &= "3L+PE"
                Case 42
                    RatV &= "3L+PEN"
                Case 4
                    RatV &= "3L+N"
                Case 5
                    RatV &= "3L+N+PE"
                Case Else
                    RatV &= "?"
            End Select
            If ref <> "" Then
                RatV &= ","
            End If
            ref = RatV & ref
        End If
        KVar = ref
    End Sub

    ''' <summary>
    ''' Returns a rating text for the selector k. Below 1 it is the run rating as four digits.
    ''' Otherwise it fetches the profile table, finds the run rating's row and returns the row's
    ''' last value for 1, the next row's rating for 2, and the middle value divided by 10 as two
    ''' digits for anything else. With the plain KRA table at rating 1000, k = 1 gives 0110, k = 2
    ''' gives 1250 and k = 10 gives 10.
    ''' </summary>
    Private Function TxtRating(ByRef k As Short) As String
        Dim sref As String
        Dim ratV As Short
        Dim rating As Short = CurrentRun(2)
        Dim p1 As Short
        Dim txT As Short

        If k < 1 Then
            sref = Format(rating, "0000")
        Else
            Run.Execute("_Profiles")

            ' These are the results used when no row matches: the first row's last value, and a
            ' middle value of 0.
            ratV = KVar(2)
            p1 = UBound(KVar) - 2
            While p1 >= 0
                If rating = KVar(p1) Then
                    txT = KVar(p1 + 1)
                    ratV = KVar(p1 + 2)
                    Exit While
                End If
                p1 -= 3
            End While

            ' For the last row there is no next rating, so the run rating itself is returned. When
            ' no row matched, p1 ends at -3 and the first row's rating is returned.
            If k = 2 Then
                If p1 + 3 <= UBound(KVar) Then
                    rating = KVar(p1 + 3)
                End If
                sref = Format(rating, "0000")
            ElseIf k = 1 Then
                sref = Format(ratV, "0000")
            Else
                sref = Format(txT \ 10, "00")
            End If
        End If
        TxtRating = sref
    End Function

#End Region

#Region "Commun_3D.beg"

    ''' <summary>
    ''' Starts a 3D piece. It places a snap marker chosen by binv, inserts and explodes the
    ''' KR_ending block, reads retract and height back, and moves the UCS along X by retract, so the
    ''' profile a caller inserts next starts that far along.
    ''' </summary>
    Public Sub KR_Begin3D(ByRef retract As Short, ByRef height As Short,
        begin As Boolean, binv As Boolean)
        'inversion of the plane of view for the connection if necessary
        If begin Then
            ' binv is passed ByVal, so this flip changes only the marker choice here and not the
            ' caller's flag.
            binv = Not binv
        End If
        'insertion of the connection
        Dim bloc As Autodesk.AutoCAD.Interop.Common.AcadBlockReference

        If binv Then
            Insert("devsnap1", PT000, 50, 180)
        Else
            Insert("devsnap2", PT000, 50, 180)
        End If
        bloc = Insert("KR_ending", PT000, 1, 0)
        Call ExplodeStretch(bloc, True, False, "0")
        ' retract and height are read from KVar and KVar2(1) straight after ExplodeStretch, so any
        ' call in between that wrote KVar would change them.
        retract = KVar
        height = KVar2(1)
        Call UCS("TRANSX", retract, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Closing counterpart of KR_Begin3D: the ending block is placed turned by 180, the marker uses
    ''' 0 instead of 180, and the UCS is not moved.
    ''' </summary>
    Public Sub KR_End3D(binv As Boolean)
        Dim bloc As Autodesk.AutoCAD.Interop.Common.AcadBlockReference
        bloc = Insert("KR_ending", PT000, 1, 180)
        Call ExplodeStretch(bloc, True, True, "0")
        If binv Then
            Insert("devsnap1", PT000, 50, 0)
        Else
            Insert("devsnap2", PT000, 50, 0)
        End If
    End Sub

#End Region

#Region "_Straight3D"

    ''' <summary>
    ''' Draws a straight piece from the parameter list in KVar, with the width taken from parameter
    ''' 200 and inversion from parameter 218 &gt; 0. Ordinary sections get one profile of width − 2
    ''' × retract between the start and end pieces. Section 7168 (codes 7200 to 7522) gets a fitting
    ''' block at mid-length with a profile half on each side.
    ''' </summary>
    Public Sub KR__Straight3D_()
        'line - direct line
        Dim code As Short
        Dim vParams As Object
        Dim Lr As Short, retract As Short, width As Short, height As Short, subNo As Short, shift As Short
        Dim vParam As Object = Nothing, iparam As Object = Nothing
        Dim bl As Autodesk.AutoCAD.Interop.Common.AcadBlockReference
        Dim feature As String, chMat As String = Nothing, sau As String
        Dim BarP(2) As Double
        vParams = KVar
        code = vParams(0)
        Dim bInv As Boolean = False
        Dim bInv2, bThr As Boolean
        If FindParam(218, vParams, vParam, iparam) AndAlso vParam > 0 Then
            bInv = True
        End If
        bThr = bInv
        ' Code 7200 is 7168 + 32, and 7522 is 7168 + 354, so all the straight codes from 7200 to
        ' 7522 share this section.
        Dim sctn As Integer = code And 32256
        bInv2 = False
        subNo = code And 31
        ' Sub-number 6 and code 7522 start with bZF raised; the RU case below raises it again for
        ' every RU code.
        If subNo = 6 Or code = 7522 Then
            bZF = True
        End If

        FindParam(200, vParams, vParam, iparam)
        width = vParam

        Call KR_Begin3D(retract, height, True, bInv)

        ' With bZF set, a second profile marked F is drawn starting at 150 instead of retract and
        ' 300 shorter. It sits inside a UCS push and pop so the main profile still starts at the
        ' same point.
        If sctn <> 7168 Then
            If bZF Then
                Call UCS("PUSH", Nothing, Nothing, Nothing)
                Call UCS("TRANSX", 150 - retract, Nothing, Nothing)
                Call InsertProfile(width - 300, bThr, "F")
                Call UCS("POP", Nothing, Nothing, Nothing)
            End If
            Call InsertProfile(width - retract - retract, bThr, "")
        Else
            'full profile
            BarP(0) = width / 2 - retract
            BarP(1) = 0
            BarP(2) = 0

            sau = CurrentRun(1)
            ' The variant bits pick the fitting: 96 (7264) TN, 128 (7296) TP, 288 (7456) TO, 352
            ' (7520-7522) RU, and anything else, such as 32 (7200), DB. Example: 7521 is 7168 +
            ' 352 + 1, an RU fitting with sub-number 1, so shift is 100.
            Select Case code And 480
                Case 96
                    feature = "KR_atn"
                    bInv2 = True
                Case 128
                    feature = "KR_atp"
                Case 288
                    feature = "KR_ato"
                Case 352
                    feature = "KR_aru"
                    bZF = True
                    If subNo = 1 Then
                        shift = 100
                    Else
                        shift = -100
                    End If
                Case Else 'default DB
                    feature = "KR_adb"
                    chMat = "_DB"
            End Select

            ' The fitting point is half the width past the current origin, which is already
            ' retract along, moved by shift for RU fittings.
            BarP(0) += shift

            bl = Insert(feature, BarP, 1, 0)
            ' While the fitting is exploded, CurrentRun(1) carries the _DB suffix in the default
            ' case (chMat is Nothing otherwise). Taking the left three characters trims it again.
            If bl IsNot Nothing And Right(feature, 1) <> "0" Then
                CurrentRun(1) += chMat
                Call ExplodeStretch(bl, True, False, "0")
                CurrentRun(1) = Left(CurrentRun(1), 3)
            End If

            ' Restores the range name saved before the Select.
            CurrentRun(1) = sau
            ' For code 7521, bZF is off during the first half and on during the second; 7522 does
            ' the reverse, and 7520 keeps it on for both.
            If code = 7521 Then
                bZF = False
            End If
            ' Lr is read from KVar as ExplodeStretch of the fitting left it. The UCS later jumps 2
            ' × Lr over the fitting, and each half is shortened by Lr.
            Lr = KVar

            ' The two halves use +shift and −shift, so together with the 2 × Lr step the total stays
            ' width − 2 × retract. Example: width 3000, retract 50, Lr 200, shift 100 gives 1350 +
            ' 400 + 1150 = 2900.
            Call InsertProfile(width / 2 - retract - Lr + shift, bThr, "")

            Call UCS("TRANSX", Lr + Lr, Nothing, Nothing)

            If code = 7521 Then
                bZF = True
            End If
            If code = 7522 Then
                bZF = False
            End If

            ' For TN (bInv2) the second half is drawn from the far end: move to the end, turn 180
            ' about Z, add a new start piece, draw the half, then turn back and move to the end
            ' again. The closing end piece is then skipped.
            If bInv2 Then
                'second direction of reversed flow
                Call UCS("TRANSX", width / 2 - Lr, Nothing, Nothing)
                Call UCS("ROTZ", Nothing, 180, 0)
                Call KR_Begin3D(retract, height, True, bInv)
                Call InsertProfile(width / 2 - retract - Lr, bThr, "")

                Call UCS("ROTZ", Nothing, 180, 0)
                Call UCS("TRANSX", width / 2 - retract - Lr, Nothing, Nothing)
            Else
                Call InsertProfile(width / 2 - retract - Lr - shift, bThr, "")
            End If
        End If

        ' This is the final retract step before the end piece, and bZF is cleared last whatever
        ' the code.
        Call UCS("TRANSX", retract, Nothing, Nothing)
        If Not bInv2 Then
            Call KR_End3D(bInv)
        End If
        bZF = False
    End Sub


#End Region

#Region "_Elbow3d"

    ''' <summary>
    ''' Draws a direction-change piece: one path (GetPathFromParams with 1) with an end piece, and
    ''' for section 11264 (11 &lt;&lt; 10) a second branch (with 2) from the same pushed origin.
    ''' Sub-numbers 1 and 4 add a parallel F profile that starts at 150, as KR__Straight3D_ does.
    ''' </summary>
    Public Sub KR__Elbow3D_()
        'elbow - directional change
        Dim section, subNo, variantBits As Short
        Dim vParams As Object
        Dim retract As Short, height As Short, Lo As Short
        Dim vParam As Object = Nothing, pLng As Object, iparam As Object = Nothing
        Dim bInv, bThr As Boolean
        Dim BarP(2) As Double

        vParams = KVar
        section = vParams(0) And 32256
        variantBits = vParams(0) And 480
        bInv = False
        Dim bl As Autodesk.AutoCAD.Interop.Common.AcadBlockReference
        If FindParam(218, vParams, vParam, iparam) AndAlso vParam > 0 Then
            bInv = True
        End If
        bThr = bInv
        subNo = vParams(0) And 31
        If subNo = 1 Or subNo = 4 Then
            bZF = True
        End If
        Call KR_Begin3D(retract, height, True, bInv)

        If bZF Then
            Call UCS("PUSH", Nothing, Nothing, Nothing)
            Call UCS("TRANSX", 150 - retract, Nothing, Nothing)
            pLng = GetPathFromParams(vParams, 150, 150, 1)
            Call InsertProfile(pLng, bThr, "F")
            Call UCS("POP", Nothing, Nothing, Nothing)
        End If

        Call UCS("PUSH", Nothing, Nothing, Nothing)
        pLng = GetPathFromParams(vParams, retract, retract, 1)
        Call InsertProfile(pLng, bThr, "")

        Call UCS("TRANSX", retract, Nothing, Nothing)

        KR_End3D(bInv)

        ' Codes 11267 and 11272 (TD and TC in KR__Refs_) and 11299 to 11400 fall in this section.
        ' POP+PUSH discards the first branch's UCS moves so the second branch starts at the pushed
        ' origin.
        If section = 11 << 10 Then
            Call UCS("POP+PUSH", Nothing, Nothing, Nothing)
            pLng = GetPathFromParams(vParams, retract, retract, 2)
            Call InsertProfile(pLng, bThr, "")

            Call UCS("TRANSX", retract, Nothing, Nothing)
            KR_End3D(bInv)

            ' Sub-number 3 adds a KR_td block placed from the middle value of the run rating's
            ' profile row and parameter 202. Example: a middle value of 100 and parameter 202 =
            ' 300 give BarP(0) = -350 and BarP(1) = -25. With no matching row, Lo stays 0.
            If subNo = 3 Then
                Call Run.Execute("_Profiles")
                'find the height of the bar
                For lign As Integer = UBound(KVar) - 2 To 0 Step -3
                    If KVar(lign) = CurrentRun(2) Then
                        Lo = KVar(lign + 1)
                        Exit For
                    End If
                Next

                Call FindParam(202, vParams, vParam, iparam)

                BarP(0) = -vParam - Lo / 2
                BarP(1) = (Lo - 150) / 2
                BarP(2) = 0

                ' Variant bits 32 flip the block about X before insertion.
                If variantBits = 32 Then
                    Call UCS("ROTX", Nothing, 180, Nothing)
                End If

                bl = Insert("KR_td", BarP, 1, 0)
                Call ExplodeStretch(bl, True, False, "!W")
            End If
        End If
        ' FORGET is called on the UCS still pushed for the main path, and bZF is cleared last.
        Call UCS("FORGET", Nothing, Nothing, Nothing)
        bZF = False
    End Sub

#End Region

#Region "_Alim3d"

    ''' <summary>
    ''' Draws a feed or end unit whose code in KVar(0) splits into section, variant bits and
    ''' sub-number. Section 3584 is a single KR_close block. Section 4096 is an RT transition
    ''' finished with the KT range. Other sections size bars (DimBar, BarP) from the profile row and
    ''' parameters 220 to 222 and then call MakeBars.
    ''' </summary>
    Public Sub KR__Alim3D_()
        'feed unit
        Dim section, variantBits, subNo As Short
        Dim vParams As Object
        Dim runRating, height, retract, EnHM, pos, bh, Lr, barFlags As Short
        Dim DimBar(2) As Short
        Dim BarP(4) As Double

        vParams = KVar
        section = vParams(0) And 32256
        variantBits = vParams(0) And 480
        subNo = vParams(0) And 31
        runRating = CurrentRun(2)
        Dim sLh, iRating As Short
        Dim polarity As Short = CurrentRun(3)
        If polarity >= 40 Then
            polarity = 4
        End If
        Dim vParam As Object = Nothing, iparam As Object = Nothing
        Dim sau As String = Nothing
        Dim dVal As Double
        Dim bThr2 As Boolean
        Dim bThr As Boolean = False
        Dim bInv, sHV, bTherm, bInv2 As Boolean
        Dim bl As Autodesk.AutoCAD.Interop.Common.AcadBlockReference
        If FindParam(218, vParams, vParam, iparam) AndAlso vParam > 0 Then
            bThr = True
        End If
        ' bInv starts equal to bThr; both come from parameter 218.
        bInv = bThr

        If section = 3584 Then
            bl = Insert("KR_close", PT000, 1, 0)
            If bl IsNot Nothing Then
                Call ExplodeStretch(bl, True, False, "0")
            End If

        ElseIf section <> 4096 Then
            ' BarP(0), BarP(1) and BarP(2) take parameters 220, 222 and 221 when present, and
            ' otherwise stay 0.
            If FindParam(220, vParams, vParam, iparam) Then
                BarP(0) = vParam
            End If
            If FindParam(222, vParams, vParam, iparam) Then
                BarP(1) = vParam
            End If
            If FindParam(221, vParams, vParam, iparam) Then
                BarP(2) = vParam
            End If
            ' vParam here is whatever the three FindParam calls above left in it. Above 240,
            ' BarP(2) is halved and BarP(3) is set to -30.
            If vParam > 240 Then
                BarP(2) = BarP(2) / 2
                BarP(3) = -30
            End If

            ' Lr is the middle value and bh the last value of the run rating's profile row, and
            ' both stay 0 when no row matches.
            Call Run.Execute("_Profiles")
            For pos = UBound(KVar) - 2 To 0 Step -3
                If runRating = KVar(pos) Then
                    Lr = KVar(pos + 1)
                    bh = KVar(pos + 2)
                    Exit For
                End If
            Next

            DimBar(1) = -50
            DimBar(2) = bh

            ' Without parameter 208, sHV is set and a block is chosen: KR_flng for sections 512
            ' and 1536, or for section 2048 KR_cbl plus a size from bh. Up to 90 gives 400, up to
            ' 150 gives 600, up to 270 gives 800, and anything larger gives 900, so bh 230 gives
            ' KR_cbl800.
            If Not FindParam(208, vParams, vParam, iparam) Then
                sHV = True
                If section = 512 Or section = 1536 Then
                    sau = "KR_flng"
                ElseIf section = 2048 Then
                    sau = "KR_cbl"
                    If bh <= 90 Then
                        sau &= "400"
                    ElseIf bh <= 150 Then
                        sau &= "600"
                    ElseIf bh <= 270 Then
                        sau &= "800"
                    Else
                        sau &= "900"
                    End If
                End If
            End If

            ' Sections 512 and 2048 pick DimBar(0) by variant. Variant 288 also derives DimBar(2)
            ' from the polarity: polarity 4 with BarP(1) = 0 gives 3 × 42 + 80 = 206. Variants 160
            ' and 288 set bTherm.
            If section = 512 Or section = 2048 Then
                If variantBits = 160 Then
                    If polarity < 5 Then
                        dVal = 85 + BarP(1)
                    Else
                        dVal = 125 + BarP(1)
                    End If
                ElseIf variantBits = 288 Then
                    dVal = bh + 100
                    If dVal > 370 Then
                        dVal = 370
                    End If
                    DimBar(2) = (polarity - 1) * 42 + (polarity - 2) * BarP(1) + 80
                Else
                    dVal = 156
                End If
                DimBar(0) = dVal
                sLh = dVal
                bTherm = variantBits = 160 Or variantBits = 288
            End If

            ' In section 1536, variant 96 sets DimBar(0) to Lr plus 50 with sHV or 80 without. For
            ' variants 160 and 320, Lr 100 and BarP(2) 0 give DimBar(2) 140 and BarP(4) = 70 − 40
            ' = 30, negated for 160.
            If section = 1536 Then
                If variantBits = 96 Then
                    If sHV Then
                        dVal = 50
                    Else
                        dVal = 80
                    End If
                    DimBar(0) = Lr + dVal
                Else
                    DimBar(0) = bh + 50
                    If variantBits = 160 Or variantBits = 320 Then
                        dVal = BarP(2) + 40
                        DimBar(2) = Lr + dVal
                        BarP(4) = (DimBar(2) - BarP(2)) / 2 - 40
                        If variantBits = 160 Then
                            BarP(4) = -BarP(4)
                        End If
                    Else
                        DimBar(2) = (polarity - 1) * 36 + (polarity - 2) * BarP(1) + 80
                        dVal = (bh - Lr) / 2
                    End If
                End If
                bTherm = variantBits = 192
            End If

            ' Section 5120 widths match the z value that KR__FinishDim_ writes. BarP(4) is 40 −
            ' DimBar(2)/2 plus half of BarP(1) when bTherm, or half of BarP(2) otherwise, and is
            ' negated for variant 256.
            If section = 5120 Then
                If variantBits = 256 Then
                    DimBar(0) = (polarity - 1) * 42 + (polarity - 2) * BarP(1) + 80
                    dVal = bh + BarP(1) + 140
                    If dVal > 480 Then
                        dVal = 480
                    End If
                    DimBar(2) = dVal
                Else
                    DimBar(0) = bh + 50
                    If variantBits = 192 Then
                        dVal = 95 + BarP(2)
                    Else
                        dVal = 100 + BarP(1)
                        If polarity = 5 Then
                            dVal = dVal + 40
                        End If
                    End If
                    DimBar(2) = dVal
                End If
                bTherm = variantBits = 224 Or variantBits = 256
                dVal = 40
                dVal = dVal - DimBar(2) / 2
                If bTherm Then
                    BarP(4) = BarP(1) / 2 + dVal
                Else
                    BarP(4) = BarP(2) / 2 + dVal
                End If
                If variantBits = 256 Then
                    BarP(4) = -BarP(4)
                End If
            End If

            ' Without sHV, DimBar(1) moves from -50 by half of BarP(2) when bTherm, or half of
            ' BarP(1) otherwise.
            If Not sHV Then
                If bTherm Then
                    DimBar(1) = DimBar(1) - BarP(2) / 2
                Else
                    DimBar(1) = DimBar(1) - BarP(1) / 2
                End If
            End If

        Else
            ' In section 4096, DimBar(1) is 0, so the bar block below is skipped.
            DimBar(0) = 0
            DimBar(1) = 0

            ' iRating, the KRA-equivalent rating, is set only in this branch; in other sections it
            ' stays 0, so the 5000 handling below applies only to section 4096.
            If CurrentRun(1) = "KRC" Then
                iRating = KRC2KRA(runRating, True)
            Else
                iRating = runRating
            End If

            ' A KRA 5000 run is drawn as 2500 raised by 188. The code is rewritten with variant
            ' bits 320, and because vParams refers to the same array as KVar it sees the new code
            ' too. The UCS pushed here is taken off by the final POP for variant 320.
            If CurrentRun(1) = "KRA" And iRating = 5000 Then
                variantBits = 320
                KVar(0) = section + variantBits + subNo
                CurrentRun(2) = 2500
                iRating = 2500
                Call UCS("PUSH+TRANSZ", 188, Nothing, Nothing)
            End If
            sLh = 180
        End If

        If FindParam(200, vParams, vParam, iparam) Then
            EnHM = vParam
        Else
            EnHM = 0
        End If

        ' bThr2 is False for sub-numbers 1, 3, 4, 7 and 8, which draw the profile from the other
        ' side after a turn about Z.
        bThr2 = subNo <> 1 And subNo <> 3 And subNo <> 4 And subNo <> 7 And subNo <> 8
        If bThr2 Then
            If EnHM > 0 Then
                Call KR_Begin3D(retract, height, True, bThr)
                vParam = GetPathFromParams(vParams, retract, sLh, 1)

                ' At iRating 5000, which only a KRC 6300 run reaches, the first path length is
                ' split: 35 is drawn with the plain range, then the rest with _RT appended to the
                ' range name. A first length of 1000 gives 35 and 965.
                If iRating = 5000 Then
                    EnHM = vParam(0) - 35
                    vParam(0) = 35
                End If

                Call InsertProfile(vParam, bInv, "")
                If iRating = 5000 Then
                    vParam(0) = EnHM
                    CurrentRun(1) += "_RT"
                    Call InsertProfile(vParam, bInv, "")
                    CurrentRun(1) = Left(CurrentRun(1), 3)
                End If
            Else
                Insert("devsnap1", PT000, 50, 180)
            End If

        Else
            ' Sections 4096 and 512 first move along X by EnHM before turning, and KR_Begin3D is
            ' then called with begin False.
            If section = 4096 Or section = 512 Then
                Call UCS("TRANSX", EnHM, 0, 0)
            End If
            Call UCS("ROTZ", Nothing, 180, 0)

            If EnHM > 0 Then
                Call KR_Begin3D(retract, height, False, bThr)
                vParam = GetPathFromParams(vParams, sLh, retract, 1)

                If iRating = 5000 Then
                    EnHM = vParam(0) - 35
                    vParam(0) = 35
                End If

                Call InsertProfile(vParam, Not bInv, "")

                If iRating = 5000 Then
                    vParam(0) = EnHM
                    CurrentRun(1) += "_RT"
                    Call InsertProfile(vParam, Not bInv, "")
                    CurrentRun(1) = Left(CurrentRun(1), 3)
                End If
            Else
                Insert("devsnap2", PT000, 50, 180)
            End If
        End If

        ' Bars are drawn only when DimBar(1) is nonzero, which excludes sections 3584 and 4096.
        If DimBar(1) <> 0 Then

            If bThr2 Then
                Call UCS("PUSH+ROTX", Nothing, 180, Nothing)
            End If
            barFlags = 0
            If section = 512 Or section = 2048 Then
                Call UCS("TRANSX", DimBar(0), Nothing, Nothing)

                If variantBits = 288 Then
                    Call UCS("ROTX", Nothing, 90, 0)
                End If
                If Not bThr Then
                    Call UCS("ROTX", Nothing, 180, 0)
                End If
            End If

            If section = 1536 Then
                ' In section 1536, the offset is -DimBar(1) plus parameter 204. Sub-numbers 8, 10,
                ' 3 and 6 turn +90 about Z and set bit 8; the others turn -90 and flip about X.
                pos = -DimBar(1)
                If FindParam(204, vParams, vParam, iparam) Then
                    pos = pos + vParam
                End If
                Call UCS("TRANSX", pos, Nothing, Nothing)

                If subNo = 8 Or subNo = 10 Or subNo = 3 Or subNo = 6 Then
                    Call UCS("ROTZ", Nothing, 90, 0)
                    barFlags += 8
                Else
                    Call UCS("ROTZ", Nothing, -90, 0)
                    Call UCS("ROTX", Nothing, 180, 0)
                End If

                If variantBits = 96 Then
                    Call UCS("TRANSX", DimBar(0) - Lr / 2, Nothing, Nothing)
                Else
                    dVal = (DimBar(2) - Lr) / 2
                    If variantBits = 320 Or variantBits = 192 Then
                        dVal = -dVal
                        ' Bit 8 of barFlags is toggled for each mirroring, so two mirrorings cancel.
                        ' Bit 4 marks bTherm. The value is passed to MakeBars.
                        If (barFlags And 8) <> 0 Then
                            barFlags -= 8
                        Else
                            barFlags += 8
                        End If
                    End If
                    If variantBits <> 192 Then
                        Call UCS("TRANSX", dVal, Nothing, Nothing)
                    End If
                    Call UCS("TRANSZ", DimBar(0) - bh / 2, Nothing, Nothing)
                    Call UCS("ROTY", Nothing, 90, 0)
                End If
                If bThr Then
                    If (barFlags And 8) <> 0 Then
                        barFlags -= 8
                    Else
                        barFlags += 8
                    End If
                End If
            End If

            If section = 5120 Then
                Call UCS("TRANSX", DimBar(2) / 2, Nothing, Nothing)
                If variantBits <> 256 Then
                    If subNo = 3 Or subNo = 6 Then
                        Call UCS("ROTY", Nothing, 90, 0)
                    Else
                        Call UCS("ROTY", Nothing, -90, 0)
                        Call UCS("ROTX", Nothing, 180, 0)
                        barFlags += 8
                    End If
                    Call UCS("TRANSX", DimBar(0) - bh / 2, Nothing, Nothing)
                    Call UCS("ROTX", Nothing, 180, 0)
                Else
                    If subNo = 8 Or subNo = 10 Then
                        Call UCS("ROTY", Nothing, -90, 0)
                    Else
                        Call UCS("ROTY", Nothing, 90, 0)
                        Call UCS("ROTX", Nothing, 180, 0)
                        barFlags += 8
                    End If
                    Call UCS("ROTZ", Nothing, 90, 0)
                    Call UCS("TRANSX", DimBar(0) - Lr / 2, Nothing, Nothing)
                End If
                If bThr Then
                    If (barFlags And 8) <> 0 Then
                        barFlags -= 8
                    Else
                        barFlags += 8
                    End If
                End If
            End If

            If bTherm Then
                barFlags += 4
            End If
            Call MakeBars(vParams, DimBar, BarP, barFlags)

            ' The flange or cable block chosen earlier is inserted and exploded with _FLNG
            ' appended to the range name, which is trimmed back to three characters afterwards.
            If sau IsNot Nothing Then
                bl = Insert(sau, PT000, 1, 0)
                CurrentRun(1) += "_FLNG"
                If bl IsNot Nothing Then
                    Call ExplodeStretch(bl, True, False, "0")
                End If
                CurrentRun(1) = Left(CurrentRun(1), 3)
            End If

            If bThr2 Then
                Call UCS("POP", Nothing, Nothing, Nothing)
            End If
        End If

        ' Section 4096 ends with the KT part. It moves by sLh (180), turns, and draws with
        ' CurrentRun(1) set to KTA and CurrentRun(2) set to the KRA-equivalent rating, then
        ' restores both. iRating is reused as the KT_Begin3D mode: 1 for a 5000 equivalent, drawn
        ' on two levels 188 apart with modes 1 and 2, and 0 otherwise.
        If section = 4096 Then
            Call UCS("TRANSX", sLh, Nothing, Nothing)
            Call UCS("PUSH+ROTZ", Nothing, 180, 0)

            sau = CurrentRun(1)
            CurrentRun(1) = "KTA"
            If iRating = 5000 Then
                CurrentRun(2) = 2500
                iRating = 1
            Else
                CurrentRun(2) = iRating
                iRating = 0
            End If
            If bThr2 Then
                bInv2 = bInv
            Else
                bInv2 = Not bInv
            End If
            If iRating = 1 Then
                Call UCS("PUSH+TRANSZ", 188, Nothing, Nothing)
            End If
            Call KT_Begin3D(retract, height, Not bThr2, iRating)
            Call InsertProfile(sLh - retract, bInv2, "RT")
            If iRating = 1 Then
                Call UCS("POP", Nothing, Nothing, Nothing)
                Call UCS("TRANSZ", -188, Nothing, Nothing)
                Call KT_Begin3D(retract, height, Not bThr2, 2)
                Call InsertProfile(sLh - retract, bInv2, "RT")
                Call UCS("TRANSZ", 188, Nothing, Nothing)
            End If
            CurrentRun(1) = sau
            CurrentRun(2) = runRating
            Call UCS("POP", Nothing, Nothing, Nothing)
            ' This POP matches the PUSH+TRANSZ made for a KRA 5000 run.
            If variantBits = 320 Then
                Call UCS("POP", Nothing, Nothing, Nothing)
            End If
        End If
    End Sub

#End Region

#Region "_Insert3d"

    ''' <summary>
    ''' Raises bZF around Dev_3D.Insert3D for the joint codes 20994 and 23553, the two whose records
    ''' KRC_Accs_ changes, and clears it afterwards.
    ''' </summary>
    Public Sub KR__Insert3D_()
        Dim code As Short = KVar(0)
        If code = 20994 Or code = 23553 Then
            bZF = True
        End If
        Dev_3D.Insert3D()
        bZF = False
    End Sub

    ''' <summary>
    ''' Tap-offs go straight to Dev_3D.Insert3D without touching bZF.
    ''' </summary>
    Public Sub KR__TapOff3D_()
        Dev_3D.Insert3D()
    End Sub

#End Region

#Region "_FinishDev"

    ''' <summary>
    ''' Adds extra devices after a device is drawn. For code 20994 it adds device 23553 when
    ''' FindUdev returns 0. For section 4096 with variant bits 320, the KRA 5000 case set up by
    ''' KR__Alim3D_, it adds a device with code 4448 + subNo placed 188 lower at rating 2500.
    ''' Inversion comes from parameter 218.
    ''' </summary>
    Public Sub KR__FinishDev_()
        Dim code As Short
        Dim vParams As Object = KVar
        code = vParams(0)
        Dim sctn As Short = code And 32256
        Dim variantBits As Short = code And 480
        Dim vDev As Object, vParam As Object = Nothing, iparam As Object = Nothing
        Dim bInv2 As Boolean = False
        If FindParam(218, vParams, vParam, iparam) AndAlso vParam > 0 Then
            bInv2 = True
        End If

        If code = 20994 Then
            ' conversion KR_jointFM to KR_joint -> insert
            code = 23553
            vDev = New Object() {code}
            If FindUdev(code, vDev) = 0 Then
                Call InsertDev3D(vDev, bInv2)
            End If
        End If


        If sctn = 4096 And variantBits = 320 Then
            ' 4448 is section 4096 with variant bits 352. Afterwards CurrentRun(2) is set to 5000,
            ' the run rating whenever this variant is set.
            vDev = New Object() {CShort(4448 + (code And 31)), 200S, 600, 0}
            Call UCS("PUSH+TRANSZ", -188, Nothing, Nothing)
            CurrentRun(2) = 2500
            Call InsertDev3D(vDev, bInv2)

            CurrentRun(2) = 5000
            Call UCS("POP", Nothing, Nothing, Nothing)
        End If
    End Sub

#End Region

#Region "_Supports"

    ''' <summary>
    ''' Builds a support string from the run description in KVar: the type at positions 8-9 of
    ''' KVar(0), lengths sLg and sHM, directions caract and caract2, widths Lp and Lc, and the
    ''' values Vv, Vh and Vz, each counted as level between -10 and 10. Each placement is S with a
    ''' four-digit distance and a five-character side code, +UDLR by default. KVar ends as Nothing
    ''' when no rule applies.
    ''' </summary>
    Public Sub KR__Supports_()
        'selects the supports according to the end of the run
        Dim fin As String = Mid(KVar(0), 8, 2)
        Dim caract, caract2 As String
        Dim sLg As Short = KVar(1)
        caract = KVar(2)
        Dim sHM As Short = KVar(3)
        caract2 = KVar(4)
        Dim Lj As Short = KVar(5)
        Dim Lp As Short = KVar(6)
        Dim Lc As Short = KVar(7)
        Dim Vv As Short = KVar(8)
        Dim Vh As Short = KVar(9)
        Dim Vz As Short = KVar(10)
        Dim cor2 As Short = KVar(11)
        Dim L1, Ha, Lz As Short
        Dim sSup As String = Nothing
        Dim sEnd As String = "+UDLR"

        ' A level straight from 501 to 1000 gets one support at mid-length. Longer ones get two,
        ' 250 from each end up to 2000 and (sLg − 1500)/2 from each end above that: 1800 gives
        ' S0250 and S1550, and 3000 gives S0750 and S2250. Sloped pieces of 2000 or more get one
        ' support 700 from the end chosen by the sign of Vv.
        If (fin = "ET" Or fin = "FT") And sLg > 0 Then
            If Math.Abs(Vv) < 10 Then
                If sLg > 500 And sLg <= 1000 Then
                    sSup = "S" & Format(sLg / 2, "0000") & sEnd
                ElseIf sLg > 1000 Then
                    If sLg <= 2000 Then
                        Lj = 250
                    Else
                        Lj = (sLg - 1500) / 2
                    End If
                    sSup = "S" & Format(Lj, "0000") & sEnd & "S" & Format(sLg - Lj, "0000") & sEnd
                End If
            ElseIf sLg >= 2000 Then
                If Vv > 0 Then
                    Lj = sLg - 700
                Else
                    Lj = 700
                End If
                sSup = "S" & Format(Lj, "0000") & sEnd
            End If
        End If

        ' A level RU piece gets one support at mid-length, shifted by KVar(12)(5) × 30 when
        ' KVar(12)(3) and KVar(12)(4) differ by less than 1. The other fitting types get the Bcwh
        ' code.
        If (fin = "DB" Or fin = "TN" Or fin = "TP" Or fin = "TO" Or fin = "RU") And sLg > 0 Then
            If Math.Abs(Vv) < 10 Then
                If fin = "RU" Then
                    Lj = sLg / 2
                    If Math.Abs(KVar(12)(3) - KVar(12)(4)) < 1 Then
                        Lj = Lj + KVar(12)(5) * 30
                    End If
                    sSup = "S" & Format(Lj, "0000") & sEnd
                Else
                    sSup = "Bcwh " & sEnd
                End If
            End If
        End If

        ' A level LP or FP elbow gets a corner support when a leg beyond half the width exceeds
        ' 300 or Lc exceeds 190, pointing by the first letter of caract. It then gets S0250 when
        ' L1 reaches 800 and a support at sHM − 250 on the second leg when Ha does. Example: sLg
        ' 900, sHM 400, Lp 200 and caract R give S0900>UDLR then S0250+UDLR. LC and FC use 350 and
        ' 700 instead.
        If (fin = "LP" Or fin = "LC" Or fin = "FP" Or fin = "FC") And sLg > 0 And sHM > 0 Then
            If Math.Abs(Vv) < 10 And Math.Abs(Vh) < 10 Then
                If fin = "LP" Or fin = "FP" Then
                    L1 = sLg - Lp / 2
                    Ha = sHM - Lp / 2
                    If L1 > 300 Or Ha > 300 Or Lc > 190 Then
                        sSup = "S" & Format(sLg, "0000")
                        If Left(caract, 1) = "R" Then
                            sSup &= ">UDLR"
                        Else
                            sSup &= "<UDLR"
                        End If
                    End If
                    If L1 >= 800 Then
                        sSup = sSup & "S0250" & sEnd
                    End If
                    If Ha >= 800 Then
                        sSup = sSup & "S" & Format(sLg, "0000") & caract & "S" & Format(sHM - 250, "0000") & sEnd
                    End If
                Else
                    L1 = sLg - Lc / 2
                    Ha = sHM - Lc / 2
                    If L1 > 350 Or Ha > 350 Or Lc > 190 Then
                        sSup = "S" & Format(sLg, "0000")
                        If Left(caract, 1) = "U" Then
                            sSup &= "^UDLR"
                        Else
                            sSup &= "vUDLR"
                        End If
                    End If
                    If L1 >= 700 Then
                        sSup = sSup & "S0250" & sEnd
                    End If
                    If Ha >= 700 Then
                        sSup = sSup & "S" & Format(sLg, "0000") & caract & "S" & Format(sHM - 250, "0000") & sEnd
                    End If
                End If
            ElseIf fin = "LP" Or fin = "FP" Then
                ' For a sloped LP or FP, Vh <= -10 puts a support 70 short of L1 and Vv >= 10 puts
                ' one on the second leg at Lp/2 + 70. Vh >= 10 or Vv <= -10 then replaces the
                ' string with a corner support using lowercase side letters.
                L1 = sLg - Lp / 2
                Ha = sHM - Lp / 2
                If Vh <= -10 Then
                    sSup = "S" & Format(L1 - 70, "0000") & sEnd
                    If L1 > 800 Then
                        sSup = sSup & "S0250" & sEnd
                    End If
                ElseIf Vv >= 10 Then
                    sSup = "S" & Format(sLg, "0000") & caract & "S" & Format(Lp / 2 + 70, "0000") & sEnd
                    If Ha > 800 Then
                        sSup = sSup & "S" & Format(sLg, "0000") & caract & "S" & Format(sHM - 300, "0000") & sEnd
                    End If
                End If
                If Vh >= 10 Then
                    sSup = "S" & Format(sLg, "0000")
                    If Left(caract, 1) = "R" Then
                        sSup &= "+udL "
                    Else
                        sSup &= "+ud R"
                    End If
                    If L1 >= 800 Then
                        sSup = sSup & "S0250" & sEnd
                    End If
                ElseIf Vv <= -10 Then
                    sSup = "S" & Format(sLg, "0000") & caract
                    If Left(caract, 1) = "R" Then
                        sSup &= "+udL "
                    Else
                        sSup &= "+ud R"
                    End If
                    If Ha >= 800 Then
                        sSup = sSup & "S" & Format(sLg, "0000") & caract & "S" & Format(sHM - 250, "0000") & sEnd
                    End If
                End If
            Else
                ' Sloped LC or FC follow the same pattern with offsets of 30 below 800 and 70 from
                ' 800 on, and extra supports from 700.
                L1 = sLg - Lc / 2
                Ha = sHM - Lc / 2
                If Vh <= -10 Then
                    If L1 < 800 Then
                        sSup = "S" & Format(L1 - 30, "0000") & sEnd
                    Else
                        sSup = "S0250" & sEnd & "S" & Format(L1 - 70, "0000") & sEnd
                    End If
                ElseIf Vv >= 10 Then
                    If Ha < 800 Then
                        sSup = "S" & Format(sLg, "0000") & caract & "S" & Format(Lc / 2 + 30, "0000") & sEnd
                    Else
                        sSup = "S" & Format(sLg, "0000") & caract & "S" & Format(Lc / 2 + 70, "0000") & sEnd &
                            "S" & Format(sLg, "0000") & caract & "S" & Format(sHM - 250, "0000") & sEnd
                    End If
                End If
                If Vh >= 10 Then
                    sSup = "S" & Format(sLg, "0000")
                    If Left(caract, 1) = "U" Then
                        sSup &= "+ Dlr"
                    Else
                        sSup &= "+U lr"
                    End If
                    If L1 >= 700 Then
                        sSup = sSup & "S0250" & sEnd
                    End If
                ElseIf Vv <= -10 Then
                    sSup = "S" & Format(sLg, "0000") & caract
                    If Left(caract, 1) = "U" Then
                        sSup &= "+ Dlr"
                    Else
                        sSup &= "+U lr"
                    End If
                    If Ha >= 700 Then
                        sSup = sSup & "S" & Format(sLg, "0000") & caract & "S" & Format(sHM - 250, "0000") & sEnd
                    End If
                End If
            End If
        End If

        Dim sDir As String
        ' TC and TD need a positive Lj. Level pieces get a corner support whose side code follows
        ' the first letter of caract. With Vh <= -10, TD places it at sLg − Lc/2 − 30 and TC at
        ' sLg + Lc/2 + 70.
        If (fin = "TC" Or fin = "TD") And sLg > 0 And sHM > 0 And Lj > 0 Then
            sDir = Left(caract, 1)
            sSup = "S" & Format(sLg, "0000")
            If Math.Abs(Vv) < 10 And Math.Abs(Vh) < 10 Then
                If sDir = "L" Then
                    sSup &= "+ D!R"
                End If
                If sDir = "R" Then
                    sSup &= "+ DL "
                End If
                If sDir = "U" Then
                    sSup &= "^ DLR"
                End If
                If sDir = "D" Then
                    sSup &= "vU LR"
                End If
            ElseIf Vh <= -10 Then
                If fin = "TD" Then
                    sSup = "S" & Format(sLg - Lc / 2 - 30, "0000") & sEnd
                Else
                    sSup = "S" & Format(sLg + Lc / 2 + 70, "0000") & sEnd
                End If
            ElseIf Vh >= 10 Then
                If sDir = "U" Then
                    sSup &= "+ Dlr"
                End If
                If sDir = "D" Then
                    sSup &= "+U lr"
                End If
                If sDir = "R" Then
                    sSup &= "+udL "
                End If
                If sDir = "L" Then
                    sSup &= "+ud R"
                End If
            End If
        End If

        ' For ZP and ZC, Ha is sHM minus the full Lp or Lc. When Vh is out of level, Vv <= -10 or
        ' Vz >= 10, one support goes at sLg or after the second leg, and it is dropped when Vh is
        ' level and Ha is negative. Otherwise a support goes at sHM/2, with a pointing code when
        ' Ha is below 100.
        If (fin = "ZP" Or fin = "ZC") And sLg > 0 And sHM > 0 And Lj > 0 Then
            If fin = "ZP" Then
                Ha = sHM - Lp
            Else
                Ha = sHM - Lc
            End If
            sSup = "S" & Format(sLg, "0000")
            If Math.Abs(Vh) >= 10 Or Vv <= -10 Or Vz >= 10 Then
                If Vh <= -10 Or Vh < 10 And Vz >= 10 Then
                    sSup = sSup & caract & "S" & Format(sHM, "0000")
                    sDir = caract2
                Else
                    sDir = caract
                End If
                If Vh <= -10 Then
                    sSup &= caract2
                ElseIf Vh < 10 And Vv <= -10 Then
                    sSup &= caract
                End If
                sDir = Left(sDir, 1)
                If sDir = "U" Then
                    sSup &= "+ Dlr"
                End If
                If sDir = "D" Then
                    sSup &= "+U lr"
                End If
                If sDir = "R" Then
                    sSup &= "+udL "
                End If
                If sDir = "L" Then
                    sSup &= "+ud R"
                End If
                If Math.Abs(Vh) < 10 And Ha < 0 Then
                    sSup = Nothing
                End If
            Else
                sSup = sSup & caract & "S" & Format(sHM / 2, "0000")
                If Ha < 100 Then
                    sDir = Left(caract, 1)
                    If sDir = "U" Then
                        sSup &= "^RDUL"
                    End If
                    If sDir = "D" Then
                        sSup &= "vRDUL"
                    End If
                    If sDir = "R" Then
                        sSup &= ">RDUL"
                    End If
                    If sDir = "L" Then
                        sSup &= "<RDUL"
                    End If
                Else
                    sSup &= sEnd
                End If
            End If
        End If

        ' For CP, L1 and Lz are the first and third legs less half the matching widths, chosen by
        ' whether caract starts with R or L, and Ha is the middle leg less half of both widths.
        If fin = "CP" And sLg > 0 And sHM > 0 And Lj > 0 Then
            Ha = sHM - Lp / 2 - Lc / 2
            sDir = Left(caract, 1)
            If sDir = "R" Or sDir = "L" Then
                L1 = sLg - Lp / 2
                Lz = Lj - Lc / 2
            Else
                L1 = sLg - Lc / 2
                Lz = Lj - Lp / 2
            End If
            sSup = "S" & Format(sLg, "0000")
            If Math.Abs(Vh) >= 10 Then
                If Vh <= -10 Then
                    sSup = sSup & caract & "S" & Format(sHM, "0000") & caract2
                    sDir = Left(caract2, 1)
                End If
                If sDir = "U" Then
                    sSup &= "+ Dlr"
                End If
                If sDir = "D" Then
                    sSup &= "+U lr"
                End If
                If sDir = "R" Then
                    sSup &= "+udL "
                End If
                If sDir = "L" Then
                    sSup &= "+ud R"
                End If
                ' An extra support goes 250 from the start when L1 exceeds 600 and either Lz is at
                ' most 600 or Vh <= -10; otherwise, when Lz exceeds 600, one goes 250 short of the
                ' third leg's end.
                If L1 > 600 And (Lz <= 600 Or Vh <= -10) Then
                    sSup = sSup & "S0250" & sEnd
                ElseIf Lz > 600 Then
                    sSup = sSup & "S" & Format(sLg, "0000") & caract & "S" & Format(sHM, "0000") & caract2 &
                        "S" & Format(Lj - 250, "0000") & sEnd
                End If
            ElseIf Vz >= 10 Or Vz > -10 And Vv <= -10 Then
                If Vz >= 10 Then
                    sSup = sSup & caract & "S" & Format(sHM, "0000")
                    sDir = Left(caract2, 1)
                Else
                    sSup &= caract
                End If
                If sDir = "U" Then
                    sSup &= "+ Dlr"
                End If
                If sDir = "D" Then
                    sSup &= "+U lr"
                End If
                If sDir = "R" Then
                    sSup &= "+udL "
                End If
                If sDir = "L" Then
                    sSup &= "+ud R"
                End If
                If Ha > 400 Then
                    sSup = sSup & "S" & Format(sLg, "0000")
                    If Vz < 10 Then
                        sSup = sSup & caract & "S" & Format(sHM, "0000")
                        sDir = caract2
                    Else
                        sDir = caract
                    End If
                    sDir = Left(sDir, 1)
                    If sDir = "U" Then
                        sSup &= "^UDLR"
                    End If
                    If sDir = "D" Then
                        sSup &= "vUDLR"
                    End If
                    If sDir = "R" Then
                        sSup &= ">UDLR"
                    End If
                    If sDir = "L" Then
                        sSup &= "<UDLR"
                    End If
                End If
            ElseIf Vz <= -10 Or Vz < 10 And Vv >= 10 Then
                If Ha <= 50 Or Ha > 400 Then
                    If Vz > -10 Then
                        sSup = sSup & caract & "S" & Format(sHM, "0000")
                        sDir = Left(caract2, 1)
                    End If
                    If sDir = "U" Then
                        sSup &= "^UDLR"
                    End If
                    If sDir = "D" Then
                        sSup &= "vUDLR"
                    End If
                    If sDir = "R" Then
                        sSup &= ">UDLR"
                    End If
                    If sDir = "L" Then
                        sSup &= "<UDLR"
                    End If
                Else
                    sSup = Nothing
                End If
                ' For Ha above 50, a further support goes on the second leg. With Vz <= -10, Ha
                ' grows by sLg − L1 − 25; otherwise it becomes sLg − L1 + 25, so sLg 1000 with L1
                ' 900 gives 125.
                If Ha > 50 Then
                    sSup = sSup & "S" & Format(sLg, "0000") & caract
                    If Vz <= -10 Then
                        Ha = Ha + (sLg - L1 - 25)
                    Else
                        Ha = sLg - L1 + 25
                    End If
                    sSup = sSup & "S" & Format(Ha, "0000") & sEnd
                End If
            End If
        End If

        ' For ER, the variant digit at position 11 of the reference is read. Digits 6 to 8 add the
        ' prefix U0090R0090D0090, sloped pieces add U0090, and the result is one left and one
        ' right support, each with that prefix.
        If fin = "ER" And sLg > 0 Then
            Lj = Val(Mid(KVar(0), 11, 1))
            If Lj >= 6 And Lj <= 8 Then
                sDir = "U0090R0090D0090"
            Else
                sDir = ""
            End If
            If Math.Abs(Vv) >= 10 Then
                sDir &= "U0090"
            End If
            sSup = sDir & "Blwh W0000+  L " & sDir & "Brwh W0000+   R"
        End If

        ' For EL, pieces of 300 or more get a support 250 from the start, followed by R0090, U0090
        ' when Vv is out of level, and a left support.
        If fin = "EL" And sLg > 0 Then
            If sLg >= 300 Then
                sSup = "S0250" & sEnd
            End If
            sSup &= "R0090"
            If Math.Abs(Vv) >= 10 Then
                sSup &= "U0090"
            End If
            sSup &= "Blwh W0000+  L "
        End If

        ' sSup is still Nothing when the type matched no rule or its length tests failed.
        KVar = sSup
    End Sub

#End Region

#Region "_StdDims"

    ''' <summary>
    ''' Returns the default dimension text for a finished reference in KVar, reading the prefix at
    ''' positions 1-3, the type at 8-9 and the variant at 11, as laid out by KR__FinishRef_ after
    ''' the rating expansion. References it does not handle, including ET and FT, give an empty
    ''' string.
    ''' </summary>
    Public Sub KR__StdDims_()
        Dim ref As String = KVar
        KVar = ""
        Dim sType, sVar, sPre As String
        Dim sDims As String = ""
        sPre = Mid(ref, 1, 3)
        sType = Mid(ref, 8, 2)
        sVar = Mid(ref, 11, 1)
        Dim iDim As Short
        If (sPre = "KRA" Or sPre = "KRC") And sType <> "" AndAlso Not (sType = "ET" Or sType = "FT") Then
            ' For variant A elbows and tees, LP and FP get 300. LC, TC and TD get 350 up to KRA
            ' 2500 or KRC 3200 and 500 above, and FC gets 500 at any listed rating; TC and TD add
            ' z. Example: KRA3200LC4A gives x=500,y=500.
            If (sType = "LC" Or sType = "FC" Or sType = "LP" Or sType = "FP" Or sType = "TC" Or sType = "TD") And sVar = "A" Then
                If Mid(sType, 2, 1) = "P" Then
                    iDim = 300
                Else
                    sPre = Mid(ref, 1, 7)
                    If sPre = "KRA0800" Or sPre = "KRC1000" Then
                        iDim = 350
                    ElseIf sPre = "KRA1000" Or sPre = "KRC1350" Then
                        iDim = 350
                    ElseIf sPre = "KRA1250" Or sPre = "KRC1600" Then
                        iDim = 350
                    ElseIf sPre = "KRA1600" Or sPre = "KRC2000" Then
                        iDim = 350
                    ElseIf sPre = "KRA2000" Or sPre = "KRC2500" Then
                        iDim = 350
                    ElseIf sPre = "KRA2500" Or sPre = "KRC3200" Then
                        iDim = 350
                    ElseIf sPre = "KRA3200" Or sPre = "KRC4000" Then
                        iDim = 500
                    ElseIf sPre = "KRA4000" Or sPre = "KRC5000" Then
                        iDim = 500
                    ElseIf sPre = "KRA5000" Or sPre = "KRC6300" Then
                        iDim = 500
                    End If
                End If
                ' iDim stays 0 for a rating prefix that is not listed, which leaves the text empty
                ' even for FC.
                If iDim > 0 Then
                    If sType = "FC" Then
                        iDim = 500
                    End If
                    sDims = "x=" & CStr(iDim) & ",y=" & CStr(iDim)
                    If sType = "TC" Or sType = "TD" Then
                        sDims = sDims & ",z=" & CStr(iDim)
                    End If
                End If
            ElseIf sType = "ER" And (sVar = "1" Or sVar = "9") Or sType = "EL" And sVar = "1" Then
                ' For ER variants 1 and 9 and EL variant 1, p and q are always written, r unless
                ' the polarity digit at position 10 is 3, s only when it is 5, then u, and v from
                ' the rating. Example: KRA1000ER41 gives z=300,p=115,q=115,r=115,u=150,v=80.
                Dim iDim2 As Short
                If sVar = "9" Then
                    iDim2 = 100
                    iDim = 70
                Else
                    iDim2 = 115
                    iDim = 150
                End If
                sDims = "z=300,p=" & CStr(iDim2) & ",q=" & CStr(iDim2)
                If Mid(ref, 10, 1) <> "3" Then
                    sDims = sDims & ",r=" & CStr(iDim2)
                End If
                If Mid(ref, 10, 1) = "5" Then
                    sDims = sDims & ",s=" & CStr(iDim2)
                End If
                sDims = sDims & ",u=" & CStr(iDim)
                sPre = Mid(ref, 1, 7)
                If sPre = "KRA0800" Or sPre = "KRC1000" Then
                    iDim = 60
                ElseIf sPre = "KRA1000" Or sPre = "KRC1350" Then
                    iDim = 80
                ElseIf sPre = "KRA1250" Or sPre = "KRC1600" Then
                    iDim = 100
                ElseIf sPre = "KRA1600" Or sPre = "KRC2000" Then
                    iDim = 160
                ElseIf sPre = "KRA2000" Or sPre = "KRC2500" Then
                    iDim = 200
                ElseIf sPre = "KRA2500" Or sPre = "KRC3200" Then
                    iDim = 240
                ElseIf sPre = "KRA3200" Or sPre = "KRC4000" Then
                    iDim = 350
                ElseIf sPre = "KRA4000" Or sPre = "KRC5000" Then
                    iDim = 430
                ElseIf sPre = "KRA5000" Or sPre = "KRC6300" Then
                    iDim = 510
                End If
                sDims = sDims & ",v=" & CStr(iDim)
            End If
        End If
        KVar = sDims
    End Sub

#End Region

End Module
