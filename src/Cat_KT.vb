' Supplies catalogue tables and the finishing and 3D drawing steps for KTA and KTC runs, passing
' most inputs and results through the shared KVar and KVar2 variables. Catalogue routines read a
' rating or outlet from KVar or KVar2 when it is a Short, then overwrite KVar with a flat table.
' KT__Refs_ gives reference patterns that KT__FinishRef_ completes from CurrentRun: 0 is the
' object holding KT_ED_STEP, 1 the run type, 2 the rating, 3 the outlet, and 4 is compared with
' RALG. For KTA 5000 and KTC 6300, most 3D routines draw two layers at half rating, at +188 and
' -188 in Z, and then restore CurrentRun(2). Several KTC_ routines reuse the KTA_ ones and convert
' the rating with KTC2KTA where the table is keyed on KTA ratings.
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Module Cat_KT

    Public Sub KT__ProfileMax_()
        KVar = New Object() {140, 404}
    End Sub

    ''' <summary>
    ''' Flat triplets of rating, a constant 140 and a size value. TxtRating and KT__Alim3D scan them
    ''' backwards three at a time and read the third value of the matching rating, e.g. 2500 gives
    ''' 244.
    ''' </summary>
    Public Sub KTA_Profiles_()
        KVar = New Object() {800, 140, 74, 1000, 140, 104, 1250, 140, 124, 1600, 140, 164, 2000, 140, 204, 2500, 140, 244, 3200, 140, 324, 4000, 140, 404, 5000, 140, 618}
    End Sub

    ''' <summary>
    ''' Same triplet layout keyed on KTC ratings. Each row carries the size of the KTA row one step
    ''' lower, e.g. KTC 3200 and KTA 2500 both give 244.
    ''' </summary>
    Public Sub KTC_Profiles_()
        KVar = New Object() {1000, 140, 74, 1350, 140, 104, 1600, 140, 124, 2000, 140, 164, 2500, 140, 204, 3200, 140, 244, 4000, 140, 324, 5000, 140, 404, 6300, 140, 618}
    End Sub

    ''' <summary>
    ''' Converts between the two rating scales using t, a list of (KTC, KTA) pairs. With bKTC True
    ''' the even slots are searched for a KTC rating and the KTA partner after it is returned. With
    ''' bKTC False the odd slots are searched for a KTA rating and the KTC partner before it is
    ''' returned. Example: KTC2KTA(2500, True) walks 6300, 5000, 4000, 3200, 2500 and returns 2000.
    ''' KTC2KTA(2500, False) walks 5000, 4000, 3200, 2500 and returns 3200. An unknown rating
    ''' returns 0.
    ''' </summary>
    Private Function KTC2KTA(rating As Short, ByRef bKTC As Boolean) As Short
        ' determine KTA rating from KTC rating
        Dim j As Short, index As Short
        Dim t As Object = New Object() {1000, 800, 1350, 1000, 1600, 1250, 2000, 1600, 2500, 2000, 3200, 2500, 4000, 3200, 5000, 4000, 6300, 5000}
        KTC2KTA = 0
        index = UBound(t)
        ' Starting one slot earlier keeps j on even indices. Because 1000 appears both as a KTC
        ' and as a KTA value, the parity decides which column is matched.
        If bKTC Then
            index = index - 1
        End If
        j = index
        Do While j >= 0
            If t(j) = rating Then
                If bKTC Then
                    KTC2KTA = t(j + 1)
                Else
                    KTC2KTA = t(j - 1)
                End If
                Exit Do
            End If
            j = j - 2
        Loop
    End Function

    ''' <summary>
    ''' The rating is read from KVar only when it holds a Short. Otherwise rating stays 0, and both
    ''' conditional entries below are greyed.
    ''' </summary>
    Public Sub KTA_Polarities_()
        Dim rating As Short
        If VarType(KVar) = VariantType.Short Then
            rating = KVar
        End If
        ' pos,barre a gauche (1), barre a droite (-1)
        KVar = New Object() {TRIPE, TRINPE, TRIN2PE, TRINNPE, TRINPER, TRIPEN8}
        ' Entry 3 stays selectable only for ratings 2500 and 3200, entry 5 only for 2500.
        If rating <> 2500 And rating <> 3200 Then KVar(3) = GRAYED
        If rating <> 2500 Then KVar(5) = GRAYED
    End Sub

    Public Sub KTC_Polarities_()
        KVar = New Object() {TRIPE, TRINPE, TRIN2PE, TRINPER}
    End Sub

    ''' <summary>
    ''' RALG is offered beside NONE only for rating 2500 with a polarity from 6 to 8. KT__FinishRef_
    ''' tests CurrentRun(4) against RALG.
    ''' </summary>
    Public Sub KTA_Options_()
        Dim rating As Short, polarity As Short
        If VarType(KVar) = VariantType.Short Then
            rating = KVar
        End If
        If VarType(KVar2) = VariantType.Short Then
            polarity = KVar2
        End If
        If rating = 2500 And polarity >= 6 And polarity <= 8 Then
            KVar = New Object() {NONE, RALG}
        Else
            KVar = New Object() {NONE}
        End If
    End Sub

    Public Sub KTC_Options_()
        KVar = New Object() {NONE}
    End Sub

    ''' <summary>
    ''' Category names; KTC_Caps_ returns this same list for KTC runs.
    ''' </summary>
    Public Sub KTA_Caps_()
        KVar = New Object() {"Alim", "Straight", "DirChg", "TapOff", "Acc", "Line", "Rising", "Supp"}
    End Sub

    Public Sub KTC_Caps_()
        KTA_Caps_()
    End Sub

    ''' <summary>
    ''' Builds the table for the Alim category from a KTA rating in KVar and an outlet in KVar2;
    ''' either falls back to 0 when it is not a Short. Rating-dependent values i, d, j and box are
    ''' folded into the rows before Modif receives them. The conditional Modif calls that follow
    ''' pass -1 for groups of codes depending on rating, outlet and run type.
    ''' </summary>
    Public Sub KTA_Alims_()
        Dim rating As Short, box As Short, d As Short, i As Short, outlet As Short, j As Short
        If VarType(KVar) = VariantType.Short Then
            rating = KVar
        End If
        If VarType(KVar2) = VariantType.Short Then
            outlet = KVar2
        End If
        ' A rating not listed leaves i at 0, which makes d -100 and j 234 in the rows below.
        Select Case rating
            Case 800
                i = 275
            Case 1000
                i = 290
            Case 1200, 1250
                i = 300
            Case 1600
                i = 320
            Case 2000
                i = 340
            Case 2500
                i = 360
            Case 3000, 3200
                i = 400
            Case 4000
                i = 440
            Case 5000
                i = 548
        End Select
        'aabb= diametre aigu
        'ccdd= diametre plat
        d = i - 100
        ' d and j derive from i. For 2500, i = 360 gives d = 260 and j = 594. These land in the
        ' 1213 rows with codes 1217, 1218, 1185 and 1186, in swapped order within each pair.
        j = d + 334
        ' Ratings above 1250 put 470 into every 1260 row; lower ones put 390.
        If rating > 1250 Then
            box = 470
        Else
            box = 390
        End If
        ' Rows of twelve values: a group number, a Short code, nine numbers and a trailing 1S. The
        ' width must stay twelve to match the Modif call below.
        KVar = New Object() {1212, 545S, 235, 235, 734, 0, 0, 0, 115, 80, 250, 1S,
            1212, 546S, 235, 235, 734, 0, 0, 0, 115, 80, 250, 1S,
            1212, 577S, 0, 235, 734, 0, 0, 0, 0, 160, 600, 1S,
            1212, 578S, 0, 235, 734, 0, 0, 0, 0, 160, 600, 1S,
            1213, 1153S, 0, 200, 534, 0, 300, 300, 0, 80, 250, 1S,
            1213, 1154S, 0, 300, 300, 0, 200, 534, 0, 80, 250, 1S,
            1213, 1121S, 0, 200, 534, 0, 300, 300, 0, 80, 250, 1S,
            1213, 1122S, 0, 300, 300, 0, 200, 534, 0, 80, 250, 1S,
            1213, 1217S, 0, d, j, 0, i, i, 0, 80, 250, 1S,
            1213, 1218S, 0, i, i, 0, d, j, 0, 80, 250, 1S,
            1213, 1185S, 0, d, j, 0, i, i, 0, 80, 250, 1S,
            1213, 1186S, 0, i, i, 0, d, j, 0, 80, 250, 1S,
            1260, 1633S, 0, 220, 220, 0, 0, 0, 0, box, 700, 1S,
            1260, 1634S, 0, 220, 220, 0, 0, 0, 0, box, 700, 1S,
            1260, 1665S, 0, 220, 220, 0, 0, 0, 0, box, 700, 1S,
            1260, 1666S, 0, 220, 220, 0, 0, 0, 0, box, 700, 1S,
            1260, 1697S, 0, 260, 260, 0, 0, 200, 0, box, 700, 1S,
            1260, 1698S, 0, 260, 260, 0, 0, 200, 0, box, 700, 1S,
            1260, 1729S, 0, 260, 260, 0, 0, 200, 0, box, 700, 1S,
            1260, 1730S, 0, 260, 260, 0, 0, 200, 0, box, 700, 1S,
            1260, 1761S, 0, 235, 235, 0, 0, 0, 0, box, 700, 1S,
            1260, 1762S, 0, 235, 235, 0, 0, 0, 0, box, 700, 1S,
            1227, 2209S, 548, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
            1227, 2146S, 548, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
            1227, 2241S, 548, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
            1227, 2178S, 548, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
            1449, 4257S, 235, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
            1449, 4322S, 235, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
            1449, 4289S, 235, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
            1449, 4354S, 235, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
            1228, 5123S, 228, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
            1228, 5124S, 279, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
            1228, 5125S, 228, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
            1228, 5126S, 279, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
            1220, 3584S, 0, 0, 0, 0, 0, 0, 0, 0, 0, 1S
            }
        Modif(KVar, 1, 12)

        ' And binds tighter than Or, so the test reads: the rating is not 2500, or the outlet is
        ' none of 6, 7 and 8, or the run is not KTA. Codes 2048, 4096 and 5120 are not row codes
        ' themselves. Rows 2146 to 2241, 4257 to 4354 and 5123 to 5126 share their &H7E00 bits.
        If rating <> 2500 Or outlet <> 6 And outlet <> 7 And outlet <> 8 Or CurrentRun(1) <> "KTA" Then
            Modif(2048S, -1S, 0)
            Modif(4096S, -1S, 0)
            Modif(5120S, -1S, 0)
        End If
        If rating = 5000 Then
            Modif(576S, -1S, 0)
            Modif(1696S, -1S, 0)
            Modif(1728S, -1S, 0)
        End If
    End Sub

    ''' <summary>
    ''' The table is keyed on KTA ratings, so a Short rating in KVar is first mapped to its KTA
    ''' partner, e.g. KTC 3200 becomes 2500; an unknown rating becomes 0. The run-type test inside
    ''' KTA_Alims_ still sees KTC, so the KTA-only groups get -1.
    ''' </summary>
    Public Sub KTC_Alims_()
        If VarType(KVar) = VariantType.Short Then
            KVar = KTC2KTA(KVar, True)
        End If
        KTA_Alims_()
    End Sub

    ''' <summary>
    ''' Builds the straight-element table from the rating in KVar and the outlet in KVar2. It then
    ''' adjusts the table through Modif according to rating, outlet, run type and the KT_ED_STEP
    ''' property of CurrentRun(0).
    ''' </summary>
    Public Sub KTA_Straights_()
        Dim rating As Short, outlet As Short
        If VarType(KVar) = VariantType.Short Then
            rating = KVar
        End If
        If VarType(KVar2) = VariantType.Short Then
            outlet = KVar2
        End If
        Dim ED_STEP As Object, external As Boolean
        Dim first_busbar As Boolean
        ' Without the property, external stays True and first_busbar stays False. ED_STEP 0 sets
        ' first_busbar, and ED_STEP 2 clears external.
        external = True
        If GetProp(CurrentRun(0), "KT_ED_STEP", ED_STEP) Then
            If ED_STEP = 0 Then
                first_busbar = True
            End If
            If ED_STEP = 2 Then
                external = False
            End If
        End If
        ' Rows of nine values: group, Short code, six numbers and 1S, matching the width passed to
        ' Modif.
        KVar = New Object() {1010, 5639S, 4000, 2000, 0, 0, 500, 3999, 1S,
            1010, 5638S, 4000, 2000, 0, 0, 500, 3999, 1S,
            1012, 6181S, 4000, 2000, 0, 0, 0, 0, 1S,
            1012, 6309S, 4000, 0, 0, 0, 0, 0, 1S,
            1012, 6210S, 4000, 2000, 0, 0, 0, 0, 1S,
            1013, 6757S, 2000, 0, 0, 0, 2500, 3500, 1S,
            1013, 6853S, 2000, 0, 0, 0, 2500, 3500, 1S,
            1014, 7200S, 1000, 0, 0, 0, 0, 0, 1S,
            1014, 7264S, 1000, 0, 0, 0, 0, 0, 1S,
            1014, 7296S, 1000, 0, 0, 0, 0, 0, 1S,
            1014, 7328S, 2000, 0, 0, 0, 0, 0, 1S,
            1014, 7360S, 2000, 0, 0, 0, 0, 0, 1S,
            1014, 7393S, 2000, 0, 0, 0, 0, 0, 1S,
            1014, 7394S, 2000, 0, 0, 0, 0, 0, 1S,
            1014, 7424S, 1000, 0, 0, 0, 0, 0, 1S,
            1042, 7552S, 1000, 0, 0, 0, 0, 0, 1S,
            1014, 7232S, 0, 0, 0, 0, 290, 590, 1S,
            1018, 8819S, 4000, 2000, 0, 0, 0, 0, 1S,
            1018, 8883S, 4000, 0, 0, 0, 0, 0, 1S
        }
        Modif(KVar, 1, 9)

        ' Code 7328 escapes the -1 only for ratings 1000 to 3200, and 7360 only for 1000 to 1600.
        ' Neither escapes it on outlets 6 or 8.
        If rating < 1000 Or rating > 3200 Or outlet = 6 Or outlet = 8 Then
            Modif(7328S, -1S, 0)
        End If
        If rating < 1000 Or rating > 1600 Or outlet = 6 Or outlet = 8 Then
            Modif(7360S, -1S, 0)
        End If
        ' 7264 and 7296 escape the -1 only for outlet 4, or for outlet 6 at rating 2500.
        If outlet <> 4 And (outlet <> 6 Or rating <> 2500) Then
            Modif(7264S, -1S, 0)
            Modif(7296S, -1S, 0)
        End If
        ' Same precedence as in KTA_Alims_: this branch runs unless the run is KTA at rating 2500
        ' with outlet 6, 7 or 8. Code 8800 is paired with 8723 instead of -1. In the excluded
        ' case, 6304 still gets -1 when first_busbar is set.
        If rating <> 2500 Or outlet <> 6 And outlet <> 7 And outlet <> 8 Or CurrentRun(1) <> "KTA" Then
            Modif(7392S, -1S, 0)
            Modif(7424S, -1S, 0)
            Modif(8800S, 8723S, 0)
            Modif(8864S, -1S, 0)
            Modif(6304S, -1S, 0)
        ElseIf first_busbar Then
            Modif(6304S, -1S, 0)
        End If
        If first_busbar Then
            Modif(6848S, -1S, 0)
        End If
        ' Only KTA 3200 on outlet 6 with first_busbar not set takes this path.
        If rating = 3200 And outlet = 6 And CurrentRun(1) = "KTA" And Not first_busbar Then
            Modif(6144S, -1S, 0)
            Modif(6656S, 0, 1)
        End If
        ' Rating 6300 can only arrive from a KTC run, because KTC_Straights_ passes the KTC rating
        ' through unconverted.
        If rating = 6300 Or (rating = 5000 And CurrentRun(1) = "KTA") Then
            Modif(6848S, -1S, 0)
            Modif(6656S, 0, 5)
            Modif(6656S, 0, 6)
            Modif(8704S, -1S, 0)
        Else
            Modif(7552S, -1S, 0)
        End If
        Modif(7232S, -1S, 0)
        ' For external steps, each listed code is paired with the code two below it, e.g. 6181
        ' with 6179.
        If external Then
            Modif(6181S, 6179S, 0)
            Modif(6309S, 6307S, 0)
            Modif(6757S, 6755S, 0)
            Modif(6853S, 6851S, 0)
        End If
    End Sub

    ''' <summary>
    ''' Unlike KTC_Alims_ and KTC_DirChgs_, this does not convert the rating in KVar, so
    ''' KTA_Straights_ tests KTC ratings directly.
    ''' </summary>
    Public Sub KTC_Straights_()
        KTA_Straights_()
    End Sub


    ''' <summary>
    ''' Builds the direction-change table from the rating in KVar. i, distRef and e come from the
    ''' rating, and a, b, c, d and f are derived from i before the rows are built.
    ''' </summary>
    Public Sub KTA_DirChgs_()
        Dim i As Short, rating As Short
        Dim a As Short, b As Short, c As Short, d As Short, e As Short, f As Short, distRef As Short
        If VarType(KVar) = VariantType.Short Then
            rating = KVar
        End If
        'aabbb0ccdd
        'aa= diametre aigu
        'bbb=distance
        'ccdd= diametre plat
        Select Case rating
            Case 800
                i = 275
                distRef = 1000
                e = 745
            Case 1000
                i = 290
                distRef = 1000
                e = 730
            Case 1200, 1250
                i = 300
                distRef = 1000
                e = 720
            Case 1600
                i = 320
                distRef = 1100
                e = 700
            Case 2000
                i = 340
                distRef = 1100
                e = 680
            Case 2500
                i = 360
                distRef = 1100
                e = 660
            Case 3000, 3200
                i = 400
                distRef = 1400
                e = 620
            Case 4000
                i = 440
                distRef = 1400
                e = 580
            Case 5000
                i = 548
                distRef = 1047
                e = 0
        End Select
        ' Worked example for 2500: i = 360 gives a = 361, b = 859, d = 719, c = 280 and f = 659. A
        ' rating not listed leaves i, distRef and e at 0, giving a = 1, b = 499, d = -1, c = -80
        ' and f = 299.
        a = i + 1
        b = i + 499
        d = i + i - 1
        c = i - 80
        f = c + 379
        ' For 5000, d would be 1095; it is pinned at 719, the value that 2500 yields.
        If rating = 5000 Then
            d = 719
        End If

        'aa=straight
        'bb=confo
        'cc= fixation
        KVar = New Object() {1111, 10822S, 300, 301, distRef, 300, 301, distRef, 0, 0, 600, 0, 0, 799, 10242S,
            1111, 10820S, 300, 301, distRef, 300, 301, distRef, 0, 0, 600, 0, 0, 799, 10240S,
            1111, 10789S, 300, 301, distRef, 300, 301, distRef, 0, 0, 600, 0, 0, 799, 10242S,
            1111, 10788S, 300, 301, distRef, 300, 301, distRef, 0, 0, 600, 0, 0, 799, 10240S,
            1111, 10882S, i, a, distRef, i, a, distRef, 0, 0, e, 0, 0, b, 10240S,
            1111, 10881S, i, a, distRef, i, a, distRef, 0, 0, e, 0, 0, b, 10240S,
            1111, 10850S, i, a, distRef, i, a, distRef, 0, 0, e, 0, 0, b, 10240S,
            1111, 10849S, i, a, distRef, i, a, distRef, 0, 0, e, 0, 0, b, 10240S,
            1112, 11400S, i, 0, 0, i, 0, 0, i, 0, 0, 0, 0, 0, 1S,
            1112, 11368S, i, 0, 0, i, 0, 0, i, 0, 0, 0, 0, 0, 1S,
            1113, 11857S, 0, 300, 300, 0, 130, 599, 0, 300, 300, 0, 0, 0, 1S,
            1113, 11825S, 0, 300, 300, 0, 130, 599, 0, 300, 300, 0, 0, 0, 1S,
            1113, 11922S, 0, i, i, 0, 90, d, 0, i, i, 0, 0, 0, 1S,
            1113, 11891S, 0, i, i, 0, 90, d, 0, i, i, 0, 0, 0, 1S,
            1114, 12556S, 0, 300, 300, 0, c, f, 0, i, i, 0, 0, 0, 1S,
            1114, 12522S, 0, 300, 300, 0, c, f, 0, i, i, 0, 0, 0, 1S,
            1114, 12489S, 0, 300, 300, 0, c, f, 0, i, i, 0, 0, 0, 1S,
            1114, 12459S, 0, 300, 300, 0, c, f, 0, i, i, 0, 0, 0, 1S,
            1114, 12682S, 0, i, i, 0, c, f, 0, 300, 300, 0, 0, 0, 1S,
            1114, 12651S, 0, i, i, 0, c, f, 0, 300, 300, 0, 0, 0, 1S,
            1114, 12620S, 0, i, i, 0, c, f, 0, 300, 300, 0, 0, 0, 1S,
            1114, 12585S, 0, i, i, 0, c, f, 0, 300, 300, 0, 0, 0, 1S
        }
        ' Rows of fifteen values: group, code, twelve numbers and a trailing code or 1S, matching
        ' the width given to Modif.
        Modif(KVar, 1, 15)

        ' Counting the code as position 0, positions 3 and 6 of the 1111 rows hold distRef, and
        ' position 13 holds the 10240/10242 value. The 5000 calls pass 1100 and 2048 with those
        ' positions. Codes 10816, 10784, 10880 and 10848 sit just below the row codes 10820/10822,
        ' 10788/10789, 10881/10882 and 10849/10850.
        If rating = 5000 Then
            Modif(10816S, 1100, 3)
            Modif(10816S, 1100, 6)
            Modif(10784S, 1100, 3)
            Modif(10784S, 1100, 6)
            Modif(10880S, 2048S, 13)
            Modif(10848S, 2048S, 13)
            Modif(11264S, -1S, 0)
        End If
    End Sub

    ''' <summary>
    ''' The table is keyed on KTA ratings, so a KTC rating is mapped first, e.g. 4000 becomes 3200.
    ''' </summary>
    Public Sub KTC_DirChgs_()
        If VarType(KVar) = VariantType.Short Then
            KVar = KTC2KTA(KVar, True)
        End If
        KTA_DirChgs_()
    End Sub


    ''' <summary>
    ''' Tap-off records of variable length. Each has a header of group number, Short code, a number,
    ''' 0 and 2048S, followed by five-value entries: reference, second name, a number, label text
    ''' and a final number. Records hold from two to six entries, so they have no fixed stride.
    ''' </summary>
    Public Sub KTA_Tapoffs_()
        KVar = New Object() {1311, 15980S, 55, 0, 2048S,
            "KTB100SF4", "KSB_3_100sf4", 100, "22x58", 0,
            "KTB100SE4", "KSB_3_100sf4", 100, "00", 0,
            "KSB160SE4", "KSB_4_160se4", 160, "00", 0,
            "KSB160SF4", "KSB_4_160se4", 160, "0", 0,
            "KSB250SE4", "KSB_5_250se4", 250, "1", 0,
            "KSB400SE4", "KSB_6_400se4", 400, "2", 0,
            1311, 15978S, 55, 0, 2048S,
            "KTB100SF5", "KSB_3_100sf4", 100, "22x58", 0,
            "KTB100SE5", "KSB_3_100sf4", 100, "00", 0,
            "KSB160SE5", "KSB_4_160se4", 160, "00", 0,
            "KSB160SF5", "KSB_4_160se4", 160, "0", 0,
            "KSB250SE5", "KSB_5_250se4", 250, "1", 0,
            "KSB400SE5", "KSB_6_400se4", 400, "2", 0,
            1311, 16012S, 55, 0, 2048S,
            "KTB100SE4", "KSB_3_100sf4", 100, "00", 0,
            "KSB160SE4", "KSB_4_160se4", 160, "00", 0,
            "KSB250SE4", "KSB_5_250se4", 250, "1", 0,
            "KSB400SE4", "KSB_6_400se4", 400, "2", 0,
            1311, 16010S, 55, 0, 2048S,
            "KTB100SE5", "KSB_3_100sf4", 100, "00", 0,
            "KSB160SE5", "KSB_4_160se4", 160, "00", 0,
            "KSB250SE5", "KSB_5_250se4", 250, "1", 0,
            "KSB400SE5", "KSB_6_400se4", 400, "2", 0,
            1311, 16044S, 55, 0, 2048S,
            "KTB80SG4", "KSB_3_100sf4", 80, "BS88A1/A3", 0,
            "KSB160SG4", "KSB_7_160sg4", 160, "BS88BA/B2", 0,
            1340, 17452S, 55, 0, 2048S,
            "KTB0630SD4", "KT_20_630sd4", 0, "630 A", 0,
            "KTB0630SE4L(G)", "KT_20_630se4L", 0, "630 A", 0,
            "KTB0630SE4R(G)", "KT_20_630se4R", 0, "630 A", 0,
            1340, 17450S, 55, 0, 2048S,
            "KTB0630SD5", "KT_20_630sd4", 0, "630 A", 0,
            "KTB0630SE5L(G)", "KT_20_630se4L", 0, "630 A", 0,
            "KTB0630SE5R(G)", "KT_20_630se4R", 0, "630 A", 0,
            1340, 17484S, 31, 0, 2048S,
            "KTB0630HF4", "KT_18_630hf4", 0, "630 A", 0,
            "KTB1000HF4", "KT_19_1000hf4", 0, "1000 A", 0,
            1340, 17482S, 31, 0, 2048S,
            "KTB0630HF5", "KT_18_630hf4", 0, "630 A", 0,
            "KTB1000HF5", "KT_19_1000hf4", 0, "1000 A", 0,
            1340, 17483S, 31, 0, 2048S,
            "KTB0630HF3", "KT_18_630hf4", 0, "630 A", 0,
            "KTB1000HF3", "KT_19_1000hf4", 0, "1000 A", 0,
            1312, 16396S, 55, 0, 2048S,
            "KTB100SM412", "KSB_10_100sm412", 100, "", 12,
            "KSB160SM413", "KSB_11_160sm413", 160, "", 13,
            "KSB160SM424", "KSB_11_160sm413", 160, "", 24,
            1312, 16394S, 55, 0, 2048S,
            "KTB100SM512", "KSB_10_100sm412", 100, "", 12,
            "KSB160SM513", "KSB_11_160sm413", 160, "", 13,
            "KSB160SM524", "KSB_11_160sm413", 160, "", 24,
            1313, 16940S, 55, 0, 2048S,
            "KSB160DC4", "KSB_11_160dc4", 160, "NS/NSX 100/160 N, H, L", 0,
            "KSB250DC4", "KSB_12_250dc4", 250, "NS/NSX 250 N, H, L", 0,
            "KSB400DC4", "KSB_13_400dc4", 400, "NS/NSX 400 N, H, L", 0,
            "KTB0630DC4", "KT_20_630dc4", 630, "NS/NSX 630 N, H, L", 0,
            1313, 16938S, 55, 0, 2048S,
            "KSB160DC5", "KSB_11_160dc4", 160, "NS/NSX 100/160 N, H, L", 0,
            "KSB250DC5", "KSB_12_250dc4", 250, "NS/NSX 250 N, H, L", 0,
            "KSB400DC5", "KSB_13_400dc4", 400, "NS/NSX 400 N, H, L", 0,
            "KTB0630DC5", "KT_20_630dc4", 630, "NS/NSX 630 N, H, L", 0,
            1313, 16972S, 54, 0, 2048S,
            "KTB0630CB4", "KT_15_630cb4", 0, "400...630 A", 0,
            "KTB1000CB4", "KT_16_1000cb4", 0, "800...1000 A", 0,
            "KTB1250CB4", "KT_17_1250cb4", 0, "1250 A", 0,
            1313, 16970S, 54, 0, 2048S,
            "KTB0630CB5", "KT_15_630cb4", 0, "400...630 A", 0,
            "KTB1000CB5", "KT_16_1000cb4", 0, "800...1000 A", 0,
            "KTB1250CB5", "KT_17_1250cb4", 0, "1250 A", 0,
            1313, 16971S, 54, 0, 2048S,
            "KTB0630CB3", "KT_15_630cb4", 0, "400...630 A", 0,
            "KTB1000CB3", "KT_16_1000cb4", 0, "800...1000 A", 0,
            "KTB1250CB3", "KT_17_1250cb4", 0, "1250 A", 0,
            1319, 19468S, 55, 0, 2048S,
            "KSB250DC4TRE", "KSB_12_250dc4", 250, "", 0,
            "KSB400DC4TRE", "KSB_13_400dc4", 400, "", 0,
            1319, 19466S, 55, 0, 2048S,
            "KSB250DC5TRE", "KSB_12_250dc4", 250, "", 0,
            "KSB400DC5TRE", "KSB_13_400dc4", 400, "", 0,
            1345, 20012S, 31, 0, 2048S,
            "KH025SD541", "KH_t25sd5", 250, "NS/NSX 250 N, H, L", 0,
            "KH063SD541", "KH_t63sd5", 630, "NS/NSX 630 N, H, L", 0,
            1345, 20010S, 31, 0, 2048S,
            "KH025SD551", "KH_t25sd5", 250, "NS/NSX 250 N, H, L", 0,
            "KH063SD551", "KH_t63sd5", 630, "NS/NSX 630 N, H, L", 0,
            1345, 20204S, 55, 0, 2048S,
            "KHB0250SE4", "KT_21_250se4", 0, "250 A", 0,
            "KHB0630SE4L(G)", "KT_20_630se4L", 0, "630 A", 0,
            "KHB0630SE4R(G)", "KT_20_630se4R", 0, "630 A", 0,
            1345, 20202S, 55, 0, 2048S,
            "KHB0250SE5", "KT_21_250se4", 0, "250 A", 0,
            "KHB0630SE5L(G)", "KT_20_630se4L", 0, "630 A", 0,
            "KHB0630SE5R(G)", "KT_20_630se4R", 0, "630 A", 0,
            1345, 20138S, 43, 0, 2048S,
            "KH040SD9502(G)", "KH_t40sd9", 400, "2", 0,
            "KH063SD9502(G)", "KH_t63sd9", 630, "2", 0
        }
    End Sub

    ''' <summary>
    ''' KTC runs get the identical tap-off table.
    ''' </summary>
    Public Sub KTC_Tapoffs_()
        KTA_Tapoffs_()
    End Sub

    ''' <summary>
    ''' Accessory rows of ten values: a Short code, three numbers, a reference pattern, a second
    ''' name, two values on the rating scale, a signed number and a flag word. &amp;H5A01 and
    ''' &amp;H5C01 are the codes that KT__FinishDev_ works with.
    ''' </summary>
    Public Sub KTA_Accs_()
        KVar = New Object() {&H5201S, 1411, 0, 0, "KT???YA3", "KT_jointplus", 0, 0, 3S, &H400S,
            &H5201S, 1411, 0, 0, "KT???YA4_g", "KT_jointplus", 0, 0, -3S, &H400S,
            &H5202S, 1409, 0, 0, "KT???FJ3", "KT_jointplus", 0, 0, 3S, &H400S,
            &H5202S, 1409, 0, 0, "KT???FJ4_g", "KT_jointplus", 0, 0, -3S, &H400S,
            &H5401S, 1413, 0, 0, "KTB0230BC01", "KT_cbl1250", 0, 1250, 0, 0,
            &H5401S, 1413, 0, 0, "KTB0350BC01", "KT_cbl2500", 1600, 2500, 0, 0,
            &H5401S, 1413, 0, 0, "KTB0510BC01", "KT_cbl4000", 3200, 4000, 0, 0,
            &H5C01S, 0, 0, 0, "KTB0164ZA51", "KT_fixV1600", 0, 1600, 0, 0,
            &H5C01S, 0, 0, 0, "KTB0204ZA51", "KT_fixV2000", 2000, 2000, 0, 0,
            &H5C01S, 0, 0, 0, "KTB0244ZA51", "KT_fixV2500", 2500, 2500, 0, 0,
            &H5C01S, 0, 0, 0, "KTB0324ZA51", "KT_fixV3200", 3200, 3200, 0, 0,
            &H5C01S, 0, 0, 0, "KTB0404ZA51", "KT_fixV4000", 4000, 4000, 0, 0,
            &H5C01S, 0, 0, 0, "KTB0244ZA51", "KT_fixV2500", 5000, 5000, 0, 0,
            &H5601S, 1415, 1415, 1416, "KTB0350HT01", "KT_ht2500kh", 1000, 1600, 0, 0,
            &H5602S, 1415, 1415, 1417, "KTB0350HT02", "KT_ht2500kh", 2500, 2500, 0, 0,
            &H5604S, 1415, 1415, 1419, "KTB0510HT02", "KT_ht4000kh", 4000, 4000, 0, 0,
            &H5603S, 1415, 1415, 1418, "KTB0510HT01", "KT_ht4000kh", 3200, 4000, 0, 0,
            &H5C02S, 1415, 0, 1416, "KTB0350HT01", "KT_ht2500", 1000, 1600, 0, 0,
            &H5C03S, 1415, 0, 1417, "KTB0350HT02", "KT_ht2500", 2500, 2500, 0, 0,
            &H5C04S, 1415, 0, 1418, "KTB0510HT01", "KT_ht4000", 3200, 4000, 0, 0,
            &H5C05S, 1415, 0, 1419, "KTB0510HT02", "KT_ht4000", 4000, 4000, 0, 0,
            &H5801S, 1446, 0, 0, "KTB??CF6", "KT_cf6", 800, 5000, 0, &H400S,
            &H5A01S, 1454, 0, 0, "KTA5000GS1", "KT_fixGS", 5000, 5000, 0, 0
        }
    End Sub

    ''' <summary>
    ''' Same layout as the KTA table, with the rating values moved up the scale through the KTC2KTA
    ''' pairs (1250 to 1600, 2500 to 3200, 4000 to 5000). It adds the &amp;H5605 and &amp;H5C06 rows
    ''' and separate CF7 and CF9 rows.
    ''' </summary>
    Public Sub KTC_Accs_()
        KVar = New Object() {&H5201S, 1411, 0, 0, "KT???YA3", "KT_jointplus", 0, 0, 3S, &H400S,
            &H5201S, 1411, 0, 0, "KT???YA4_g", "KT_jointplus", 0, 0, -3S, &H400S,
            &H5202S, 1409, 0, 0, "KT???FJ3", "KT_jointplus", 0, 0, 3S, &H400S,
            &H5202S, 1409, 0, 0, "KT???FJ4_g", "KT_jointplus", 0, 0, -3S, &H400S,
            &H5401S, 1413, 0, 0, "KTB0230BC01", "KT_cbl1250", 0, 1600, 0, 0,
            &H5401S, 1413, 0, 0, "KTB0350BC01", "KT_cbl2500", 2000, 3200, 0, 0,
            &H5401S, 1413, 0, 0, "KTB0510BC01", "KT_cbl4000", 4000, 5000, 0, 0,
            &H5C01S, 0, 0, 0, "KTB0164ZA51", "KT_fixV1600", 0, 2000, 0, 0,
            &H5C01S, 0, 0, 0, "KTB0204ZA51", "KT_fixV2000", 2500, 2500, 0, 0,
            &H5C01S, 0, 0, 0, "KTB0244ZA51", "KT_fixV2500", 3200, 3200, 0, 0,
            &H5C01S, 0, 0, 0, "KTB0324ZA51", "KT_fixV3200", 4000, 4000, 0, 0,
            &H5C01S, 0, 0, 0, "KTB0404ZA51", "KT_fixV4000", 5000, 5000, 0, 0,
            &H5C01S, 0, 0, 0, "KTB0244ZA51", "KT_fixV2500", 6300, 6300, 0, 0,
            &H5601S, 1415, 1415, 1416, "KTB0350HT01", "KT_ht2500kh", 1600, 1600, 0, 0,
            &H5602S, 1415, 1415, 1417, "KTB0350HT02", "KT_ht2500kh", 3200, 3200, 0, 0,
            &H5604S, 1415, 1415, 1419, "KTB0510HT02", "KT_ht4000kh", 5000, 5000, 0, 0,
            &H5603S, 1415, 1415, 1418, "KTB0510HT01", "KT_ht4000kh", 4000, 4000, 0, 0,
            &H5605S, 1415, 1415, 1420, "KTB0510HT03", "KT_ht4000kh", 5000, 5000, 0, 0,
            &H5C02S, 1415, 0, 1416, "KTB0350HT01", "KT_ht2500", 1600, 1600, 0, 0,
            &H5C03S, 1415, 0, 1417, "KTB0350HT02", "KT_ht2500", 3200, 3200, 0, 0,
            &H5C04S, 1415, 0, 1418, "KTB0510HT01", "KT_ht4000", 4000, 4000, 0, 0,
            &H5C05S, 1415, 0, 1419, "KTB0510HT02", "KT_ht4000", 5000, 5000, 0, 0,
            &H5C06S, 1415, 0, 1420, "KTB0510HT03", "KT_ht4000", 5000, 5000, 0, 0,
            &H5801S, 1446, 0, 0, "KTB??CF6", "KT_cf6", 800, 1600, 0, &H400S,
            &H5801S, 1446, 0, 0, "KTB??CF7", "KT_cf7", 2000, 3200, 0, &H400S,
            &H5801S, 1446, 0, 0, "KTB??CF9", "KT_cf9", 4000, 5000, 0, &H400S,
            &H5801S, 1446, 0, 0, "KTB??CF7", "KT_cf7", 6300, 6300, 0, &H400S,
            &H5A01S, 1454, 0, 0, "KTC6300GS1", "KT_fixGS", 6300, 6300, 0, 0
        }
    End Sub

    ''' <summary>
    ''' Maps each Short code to a reference pattern, in triplets of code, 0 and pattern.
    ''' KT__FinishRef_ fills the placeholders: ? or c in position 3 becomes the run letter, and ??
    ''' or ?! in positions 4–5 becomes rating text. ? in position 8 becomes the outlet, and ll or 0x
    ''' in positions 9–10 becomes a length type. The _g, (G) and _inv suffixes mark a reciprocal
    ''' part or set parameter 212.
    ''' </summary>
    Public Sub KT__Refs_()
        KVar = New Object() {5639S, 0, "KT???ET?ll_g",
            5638S, 0, "KT???FT?ll_g",
            6176S, 0, "KT???ED?ll_g",
            6304S, 0, "KT???ED?ll_g",
            8704S, 0, "KT???EH?ll_g",
            6208S, 0, "KT???EB?ll",
            6752S, 0, "KT???ED?ll_g",
            6848S, 0, "KT???ED?ll_g",
            7200S, 0, "KT???DB?10_g",
            7232S, 0, "KTc??FK?",
            7264S, 0, "KT???TN?10_g",
            7296S, 0, "KT???TP?10_g",
            7552S, 0, "KT???HC?10",
            7328S, 0, "KT???SL?1",
            7360S, 0, "KT???PL?1",
            7393, 0, "KT???RL?1_g",
            7394, 0, "KT???RL?2_g",
            7424S, 0, "KT???GK?10_g",
            10822S, 0, "KT???LP?ll2_g",
            10789S, 0, "KT???LP?ll1_g",
            10850S, 0, "KT???LC?ll_g",
            10882S, 0, "KT???LC?ll_inv_g",
            10820S, 0, "KT???FP?ll2_g",
            10788S, 0, "KT???FP?ll1_g",
            10849S, 0, "KT???FC?ll_g",
            10881S, 0, "KT???FC?ll_inv_g",
            11360S, 0, "KT???TC?_g",
            11392S, 0, "KT???TC?_g",
            11840S, 0, "KT???ZP?_g",
            11808S, 0, "KT???ZP?_inv_g",
            11904S, 0, "KT???ZC?1_g",
            11872S, 0, "KT???ZC?2_g",
            12544S, 0, "KT???CP?4_g",
            12512S, 0, "KT???CP?2_g",
            12480S, 0, "KT???CP?1_g",
            12448S, 0, "KT???CP?3_g",
            12672S, 0, "KT???CP?2_inv_g",
            12640S, 0, "KT???CP?3_inv_g",
            12608S, 0, "KT???CP?4_inv_g",
            12576S, 0, "KT???CP?1_inv_g",
            544S, 0, "KT???ER?0x_g",
            576S, 0, "KT???ER?7",
            1153S, 0, "KT???ER?4",
            1154S, 0, "KT???ER?4_inv",
            1121S, 0, "KT???ER?3",
            1122S, 0, "KT???ER?3_inv",
            1217S, 0, "KT???ER?5",
            1218S, 0, "KT???ER?6_inv",
            1185S, 0, "KT???ER?6",
            1186S, 0, "KT???ER?5_inv",
            1281S, 0, "KT0?!ER?9",
            1282S, 0, "KT0?!ER?9_inv",
            1249S, 0, "KT0?!ER?8",
            1250S, 0, "KT0?!ER?8_inv",
            1345S, 0, "KT0?!ER?10",
            1346S, 0, "KT0?!ER?11_inv",
            1313S, 0, "KT0?!ER?3D11_a",
            1314S, 0, "KT0?!ER?10_inv",
            1632S, 0, "KT???EL?1",
            1664S, 0, "KT???EL?2",
            1696S, 0, "KT???EL?3",
            1728S, 0, "KT???EL?4",
            1760S, 0, "KT???EL?5",
            2144S, 0, "KT???QL?1_g",
            2176S, 0, "KT???QL?2_g",
            2208S, 0, "KT???QL?3_g",
            2240S, 0, "KT???QL?4_g",
            4256S, 0, "KTB?!HT?3_g",
            4288S, 0, "KTB?!HT?4_g",
            4320S, 0, "KTB?!HT?5_g",
            4352S, 0, "KTB?!HT?6_g",
            5120S, 0, "KT???ES??_g",
            3584S, 0, "KTB??FA"
        }
    End Sub


    ''' <summary>
    ''' Turns the pattern in KVar into a concrete reference using the parameter array in KVar2 and
    ''' CurrentRun. It writes the reference to KVar and the possibly updated parameters to KVar2.
    ''' The order matters because each test reads character positions that earlier steps fill or
    ''' shift. Example: KT???ED?ll_g on a KTA 2500 run with outlet 6 and ED_STEP 0, parameter 200 =
    ''' 4000, 208 present, no 201, and params(0) matching none of the masks, gives KTA2500ED64BSP
    ''' with the reciprocal flag cleared.
    ''' </summary>
    Public Sub KT__FinishRef_()
        Dim value As Short, bReciprocal As Boolean, bExternal As Boolean, bConvert As Boolean
        Dim ED_STEP As Object, ref As Object
        Dim db As String
        Dim params As Object, restriction As Object
        Dim ref_type As String
        ' Inputs are copied out first because TxtRating runs Execute("_Profiles") and then reads
        ' KVar as a profile table.
        db = KVar
        params = KVar2
        KVar = ""
        Dim rating As Short
        rating = CurrentRun(2)
        Dim outlet As Short
        outlet = CurrentRun(3)

        ' Here external means ED_STEP 0 only, while KTA_Straights_ and KT__FinishDim_ treat every
        ' step other than 2 as external. With no property, bExternal is False.
        If GetProp(CurrentRun(0), "KT_ED_STEP", ED_STEP) Then
            bExternal = ED_STEP = 0
        End If
        'test reciprocal
        If Right(db, 3) = "(G)" Then db = Replace(db, "(G)", "_g")
        ' A (G) suffix is normalised to _g first, so both spellings mark a reciprocal part. The
        ' marker is stripped before the positional edits below.
        bReciprocal = Right(db, 2) = "_g"
        If bReciprocal Then db = Left(db, Len(db) - 2)

        ' A ? in position 3 takes the last letter of the run type, e.g. KT???ED?ll becomes
        ' KTA??ED?ll on a KTA run.
        If Mid(db, 3, 1) = "?" Then db = Left(db, 2) & Right(CurrentRun(1), 1) & Mid(db, 4)
        ' A lower-case c forces a KTC reference. On a KTA run, bConvert later makes TxtRating
        ' translate the rating, e.g. KTc??FK? on KTA 2500 ends as KTC3200FK followed by the outlet
        ' digit.
        If Mid(db, 3, 1) = "c" Then
            db = Left(db, 2) & "C" & Mid(db, 4)
            If Right(CurrentRun(1), 1) <> "C" Then
                bConvert = True
            End If
        End If

        'override Outlet if recovery cables
        If outlet = 8 And Mid(db, 6, 2) <> "EH" Then
            ' Outlet 8 is treated as 6, except for EH families and for ED families when the step
            ' is not external.
            If bExternal Or Mid(db, 6, 2) <> "ED" Then outlet = 6
        End If
        ' For YA4 patterns, outlet 5 or 7 replaces the 4 in position 8, e.g. KTA??YA4 on outlet 7
        ' becomes KTA??YA7.
        If (outlet = 5 Or outlet = 7) And Mid(db, 6, 3) = "YA4" Then
            db = Left(db, 7) & Format(outlet, "0") & Mid(db, 9)
        End If
        ' Elements whose params(0) section bits equal &H1000 use outlet digit 1 when the outlet is
        ' 7, and 0 otherwise.
        If (params(0) And &H7E00S) = &H1000S Then
            If outlet = 7 Then
                outlet = 1
            Else
                outlet = 0
            End If
        End If
        ' For the &H1C40 code (masked with &H7FE0), outlet 7 maps to 5, and outlets 6 and 8 map to
        ' 4.
        If (params(0) And &H7FE0S) = &H1C40S Then
            If outlet = 7 Then outlet = 5
            If outlet = 8 Or outlet = 6 Then outlet = 4
        End If
        ' The outlet, after these remappings, fills a ? in position 8.
        If Mid(db, 8, 1) = "?" Then db = Left(db, 7) & Format(outlet, "0") & Mid(db, 9)
        ' An ll length placeholder is replaced by a code derived from parameter 200, kept in
        ' value. With parameter 201 present the code is a letter chosen by parameters 208 and 6.
        ' Otherwise it comes from the threshold tables or from the two leading digits of value.
        If Mid(db, 9, 2) = "ll" And FindParam(200S, params, ref, restriction) Then
            'calcul reference from max width
            value = ref
            If FindParam(201S, params, ref, restriction) Then
                If FindParam(208S, params, ref, restriction) Then
                    ref_type = "B"
                    If ref = 2 Then ref_type = "D"
                    If ref = 3 Then ref_type = "E"
                Else
                    ref_type = "A"
                End If
                If FindParam(6S, params, ref, restriction) Then
                    ref_type = "C"
                End If
            Else
                ' The 208 branch is skipped at length 2000, which falls through to the two-digit
                ' form 20.
                If FindParam(208S, params, ref, restriction) And value <> 2000 Then
                    If Mid(db, 6, 2) = "ED" Then
                        If bExternal Then
                            ' The tests run from the largest threshold down, so the last true one
                            ' wins. 2800 ends as 3ASP, 3200 as 4ASP and 3800 as 4BSP; above 4000,
                            ' ref_type stays empty and only SP remains.
                            If value <= 4000 Then ref_type = "4B"
                            If value <= 3500 Then ref_type = "4A"
                            If value <= 3000 Then ref_type = "3A"
                            ref_type = ref_type & "SP"
                        Else
                            If value <= 3000 Then
                                ref_type = "30"
                            Else
                                ref_type = "35"
                            End If
                        End If
                    Else
                        ' The same descending cascade applies to other families: 2300 gives 2C and
                        ' 1200 gives 1A. Above 4000, ref_type stays empty.
                        If value <= 4000 Then ref_type = "3F"
                        If value <= 3500 Then ref_type = "3E"
                        If value <= 3000 Then ref_type = "3D"
                        If value <= 2500 Then ref_type = "2C"
                        If value <= 2000 Then ref_type = "2B"
                        If value <= 1500 Then ref_type = "1A"
                    End If
                Else
                    ' Integer division by 100 and two-digit formatting give the hundreds, e.g.
                    ' 4000 gives 40 and 1500 gives 15. Left keeps two characters once value
                    ' reaches 10000.
                    ref_type = Left(Format(value \ 100, "00"), 2)
                    If value = 4000 And Mid(db, 6, 2) = "EH" And (params(0) And &H1E0S) = &HA0S Then
                        ref_type = "44"
                    End If
                End If

                ' ED patterns get a further suffix. Low bits 5 switch the family to EP. Only
                ' internal steps with codes 20, 30, 35 or 40 stay reciprocal, and they get a third
                ' digit. Example: internal 3000 with variant bits neither &HA0 nor &HC0 becomes
                ' 302, and 4000 with &HA0 becomes 404.
                If Mid(db, 6, 2) = "ED" Then
                    If (params(0) And &H1FS) = 5S Then db = db.Replace("ED", "EP")
                    If bExternal Or ref_type <> "20" And ref_type <> "40" And ref_type <> "30" And ref_type <> "35" Then
                        bReciprocal = False
                    ElseIf value = 4000 And (params(0) And &H1E0S) = &HA0S Then
                        ref_type = ref_type & "4"
                    ElseIf (value = 2000 Or (value >= 2500 And value <= 3500)) And (params(0) And &H1E0S) = &HC0S Then
                        ref_type = ref_type & "1"
                    ElseIf ref_type = "30" Then
                        ref_type = ref_type & "2"
                    Else
                        ref_type = ref_type & "3"
                    End If
                    ' Outlet 8 survives only for 403, 404 and 201; otherwise ED8 becomes ED6. If
                    ' the family was switched to EP above, no ED8 is left to replace.
                    If Mid(db, 8, 1) = "8" And ref_type <> "403" And ref_type <> "404" And ref_type <> "201" Then db = db.Replace("ED8", "ED6")
                End If
            End If
            ' The slot in positions 9–10 is replaced by ref_type whatever its length, so every
            ' later character shifts with it.
            db = Left(db, 8) & ref_type & Mid(db, 11)
        End If
        ' A 0x slot becomes 2 when parameter 208 exists, which also drops the reciprocal flag, and
        ' 1 otherwise.
        If Mid(db, 9, 2) = "0x" Then
            If FindParam(208S, params, ref, restriction) Then
                ref_type = "2"
                bReciprocal = False
            Else
                ref_type = "1"
            End If
            db = Left(db, 8) & ref_type & Mid(db, 11)
        End If

        ' -1 marks that there is no rating placeholder. ?? asks TxtRating for the rating itself
        ' (KT and KTC prefixes) or for the profile size (KTB prefix); 10 asks for the converted
        ' KTC rating, and ?! asks for the collapsed size.
        value = -1
        If Mid(db, 4, 2) = "??" Then
            If Left(db, 3) = "KTB" Then
                value = 1
            Else
                value = 0
            End If
            If bConvert Then value = 10
        End If
        If Mid(db, 4, 2) = "?!" Then value = 2

        ' Positions 4–5 grow into four digits and move every later character two places right. For
        ' example, KTB?!HT?3_g on KTA 2500 with outlet 6 becomes KTB0350HT63.
        If value >= 0 Then db = Left(db, 3) & TxtRating(value) & Mid(db, 6)

        ' An _inv suffix is dropped and recorded instead as value 1 of parameter 212.
        If Right(db, 4) = "_inv" Then
            db = Left(db, Len(db) - 4)
            UpdateParam(212S, params, 1, 0)
        End If

        ' For section &H1400, a KTA2500 prefix becomes KTC3200. A ? left in position 11 becomes 2
        ' for low bits 4 or 6 and 1 otherwise. Example: KT???ES??_g on KTA 2500, outlet 6, low
        ' bits 4 gives KTC3200ES62.
        If (params(0) And &H7E00S) = &H1400S Then
            If Left(db, 7) = "KTA2500" Then
                db = "KTC3200" & Mid(db, 8)
            End If
            If Mid(db, 11, 1) = "?" Then
                value = params(0) And &H1FS
                If value = 4 Or value = 6 Then ref_type = "2" Else ref_type = "1"
                db = Left(db, 10) & ref_type & Mid(db, 12)
            End If
        End If

        ' A reciprocal part gets a trailing "G" only when CurrentRun(4) is RALG.
        If CurrentRun(4) = RALG And bReciprocal Then db = db & "G"
        ' KVar2 returns params, which may now carry parameter 212.
        KVar = db
        KVar2 = params
    End Sub

    ''' <summary>
    ''' Builds a product code from a finished reference and its parameters. The reference comes back
    ''' unchanged when it is under ten characters, is not KTA or KTC, has no numeric rating in
    ''' positions 4–7, or has a family in positions 8–9 that is not listed. Example: KTA2500ET640,
    ''' with GetDim returning a=360,b=360, gives KTA2500S6W55-KT2ET0-A360B360.
    ''' </summary>
    Private Function KT_ProductCode(ref As String, params As Object) As Object
        Dim Family() As String = {"CP", "DB", "EB", "ED", "EH", "EL", "ER", "ET", "FC", "FP", "FT", "LC", "LP", "TC", "TN", "TP", "ZC", "ZP"}
        Dim length As Integer, typer As String, rating As Integer, family_r As String, sel As String, output As String, dimensions As String
        length = Len(ref)
        typer = Left(ref, 3)
        rating = Val(Mid(ref, 4, 4))
        family_r = Mid(ref, 8, 2)
        If length >= 10 And (typer = "KTA" Or typer = "KTC") And rating <> 0 And Family.Contains(family_r) Then
            typer = "0"
            If family_r = "FC" Then family_r = "LC"
            If family_r = "FP" Then family_r = "LP"
            If family_r = "FT" Then family_r = "ET"
            ' The type digit comes from a family-specific position: 11 for CP, ER, EL and ZC, 12
            ' for LP (which includes FP), and 13 for ED. EB and EH derive it from positions 11–12,
            ' and other families use 0.
            If family_r = "CP" Or family_r = "ER" Or family_r = "EL" Or family_r = "ZC" Then typer = Mid(ref, 11, 1)
            If family_r = "LP" Then typer = Mid(ref, 12, 1)
            If family_r = "EB" Then
                If Mid(ref, 11, 1) = "2" Then
                    typer = "1"
                Else
                    typer = "2"
                End If
            End If
            If family_r = "EH" Then
                If Mid(ref, 11, 1) = "2" Then
                    typer = "2"
                ElseIf Mid(ref, 12, 1) = "4" Then
                    typer = "4"
                Else
                    typer = "3"
                End If
            End If
            If family_r = "ED" Then typer = Mid(ref, 13, 1)
            family_r = family_r & typer
            typer = Mid(ref, 3, 1)
            ' Series by rating: KTA up to 2000 and KTC up to 2500 give KT1, KTA up to 4000 and KTC
            ' up to 5000 give KT2, and higher ratings give KT3.
            If rating <= 2000 Or (typer = "C" And rating = 2500) Then
                typer = "KT1"
            ElseIf rating <= 4000 Or (typer = "C" And rating = 5000) Then
                typer = "KT2"
            Else
                typer = "KT3"
            End If
            family_r = typer & family_r
            sel = Left(ref, 7)
            If Mid(ref, 8, 1) = "F" Then
                sel = sel & "F"
            Else
                sel = sel & "S"
            End If
            typer = Mid(ref, 10, 1)
            ' A 5 in position 10 of a KTC reference is written as 7.
            If typer = "5" And Mid(ref, 3, 1) = "C" Then typer = "7"
            sel = sel & typer
            If Right(ref, 1) = "G" Then
                sel = sel & "G55"
            Else
                sel = sel & "W55"
            End If
            Dim e As Short, a As Short, i As Short
            dimensions = GetDim(params, False)
            ' IndexOf is zero-based and Mid is one-based, so e + 1 is the one-based position of
            ' each =. a and i then scan back and forward to the nearest comma, space or string
            ' end. In a=360,b=360 the first pass finds a = 0 and i = 6 and appends A360; the
            ' second appends B360. A pair with an empty name or value is skipped.
            e = dimensions.IndexOf("=")
            Do While e > 0
                e = e + 1
                a = e - 1
                Do While a >= 0
                    If a = 0 OrElse Mid(dimensions, a, 1) = "," OrElse Mid(dimensions, a, 1) = " " Then Exit Do
                    a = a - 1
                Loop
                i = e + 1
                Do While i <= 10000
                    If i > Len(dimensions) OrElse Mid(dimensions, i, 1) = "," Or Mid(dimensions, i, 1) = " " Then Exit Do
                    i = i + 1
                Loop
                If e - a > 1 And i - e > 1 Then
                    output = output & Mid(dimensions, a + 1, e - a - 1).ToUpper
                    output = output & Mid(dimensions, e + 1, i - e - 1)
                End If
                e = dimensions.IndexOf("=", e)
            Loop
            If Len(output) > 0 Then output = "-" & output
            KT_ProductCode = sel & "-" & family_r & output
        Else
            KT_ProductCode = ref
        End If
    End Function

    ''' <summary>
    ''' Appends (new) to the dimension text in KVar for ED_STEP 2 on sections &amp;H1600, &amp;H1800
    ''' and &amp;H1A00 with low bits 3, 5, 6 or 7. Two spaces separate it from existing text, e.g.
    ''' l=4000 becomes l=4000  (new).
    ''' </summary>
    Public Sub KT__FinishDim_()
        Dim str As String, l As Short, ED_STEP As Object, params As Object, bExternal As Boolean
        str = KVar
        params = KVar2
        l = InStr(1, str, "W=")
        bExternal = True
        If GetProp(CurrentRun(0), "KT_ED_STEP", ED_STEP) Then
            If ED_STEP = 2 Then bExternal = False
        End If
        If bExternal = False Then
            l = params(0) And &H7E00S
            If l = &H1600S Or l = &H1800S Or l = &H1A00S Then
                l = params(0) And &H1FS
                If l = 5 Or l = 3 Or l = 7 Or l = 6 Then
                    If str <> "" Then str = str & "  "
                    str = str & "(new)"
                End If
            End If
        End If
        KVar = str
    End Sub


    ''' <summary>
    ''' Returns four-digit rating text for KT__FinishRef_. k below 1 gives CurrentRun(2) itself, and
    ''' k = 10 gives its KTC partner through KTC2KTA(rating, False). k = 1 or 2 gives the size from
    ''' the profile triplets read from KVar after Execute, and k = 2 collapses it to 230, 350, 510
    ''' or 726. On KTA 2500, k = 0 gives 2500, k = 1 gives 0244 and k = 2 gives 0350.
    ''' </summary>
    Private Function TxtRating(ByRef k As Short) As String
        Dim outstr As String, j As Short, size As Short
        Dim rating As Short
        rating = CurrentRun(2)
        If k < 1 Or k = 10 Then
            If k = 10 Then rating = KTC2KTA(rating, False)
            outstr = Format(rating, "0000")
        Else
            Execute("_Profiles")
            ' Without a matching rating, the size of the first triplet is used. 618 is reported as
            ' 622.
            size = KVar(2)
            For j = UBound(KVar) - 2 To 0 Step -3
                If rating = KVar(j) Then
                    size = KVar(j + 2)
                    If size = 618 Then
                        size = 622
                    End If
                    Exit For
                End If
            Next
            ' Collapsing rules: sizes above 244 give 510, or 726 from 618 (stored as 622) upward.
            ' Otherwise sizes above 124 give 350, and 124 or less give 230.
            If k = 2 Then
                If size > 244 Then
                    If size < 618 Then
                        size = 510
                    Else
                        size = 726
                    End If
                Else
                    If size > 124 Then
                        size = 350
                    Else
                        size = 230
                    End If
                End If
            End If
            outstr = Format(size, "0000")
        End If
        TxtRating = outstr
    End Function

    ''' <summary>
    ''' Draws the start of an element: an optional snap, then the joint and ending blocks. retract
    ''' and height are returned through the ByRef arguments, and the UCS moves along X by retract.
    ''' dbl is the layer depth: 0 for a single layer, 1 for the first of two layers (UCS raised
    ''' 188), and 2 for the second layer, which gets no snap. begin picks devsnap1 or devsnap2.
    ''' </summary>
    Public Sub KT_Begin3D(ByRef retract As Short, ByRef height As Short, ByRef begin As Boolean, ByVal dbl As Integer)
        Dim ent As AcadBlockReference
        If dbl = 0 Or dbl = 1 Then 'rebouclage conducteurs
            If dbl = 1 Then
                ' At depth 1 the snap goes on the base level: the UCS drops 188 and is raised
                ' again afterwards.
                UCS("TRANSZ", -188)
            End If
            If begin Then
                Insert("devsnap1", GaltaZo.PT000, 50, 180)
            Else
                Insert("devsnap2", GaltaZo.PT000, 50, 180)
            End If
            If dbl = 1 Then
                UCS("TRANSZ", 188)
            End If
        End If
        ' Both blocks go in at the UCS origin without rotation. The joint is exploded with a
        ' different second flag from the ending.
        ent = Insert("KT_joint", GaltaZo.PT000, 1, 0)
        ExplodeStretch(ent, True, True, "0")
        ent = Insert("KT_ending", GaltaZo.PT000, 1, 0)
        ExplodeStretch(ent, True, False, "0")

        ' retract and height are read from KVar and KVar2 after the two inserts.
        retract = KVar
        height = KVar2(1)
        UCS("TRANSX", retract)
    End Sub

    ''' <summary>
    ''' Mirror of KT_Begin3D for the far end. The ending and joint are turned 180 degrees and
    ''' inserted in reverse order, then a devsnap2 snap is added on depths 0 and 1 only.
    ''' </summary>
    Public Sub KT_End3D(ByVal dbl As Integer)
        Dim ent As AcadBlockReference
        ent = Insert("KT_ending", GaltaZo.PT000, 1, 180)
        ExplodeStretch(ent, True, True, "0")
        ent = Insert("KT_joint", GaltaZo.PT000, 1, 180)
        ExplodeStretch(ent, True, True, "0")
        If dbl = 0 Or dbl = 1 Then 'rebouclage conducteurs
            If dbl = 1 Then
                UCS("TRANSZ", -188)
            End If
            Insert("devsnap2", GaltaZo.PT000, 50, 0)
            If dbl = 1 Then
                UCS("TRANSZ", 188)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws a straight element from the parameter array in KVar: start blocks, profiles around an
    ''' optional central device, plugs for some sections, and end blocks. For KTA 5000 and KTC 6300
    ''' the element is drawn twice at half rating, first raised 188 and then 188 below the original
    ''' level with depth 2. CurrentRun(2) and db(0) are restored after the loop leaves through Exit
    ''' Do.
    ''' </summary>
    Public Sub KT__Straight3D_()
        Dim db As Object, value As Object, ret As Object
        Dim offset As Short, height As Short, restriction As Short, rating As Short, depth As Short, first_code As Short
        Dim code As Short, total As Short, section As Short, subNo As Short, ind As Short
        Dim objet As String, run_type As String
        Dim canal(2) As Double
        Dim ent As AcadBlockReference
        Dim bFirstNode As Boolean, bLastNode As Boolean, odd As Boolean, bShift As Boolean
        Dim rep As Boolean, bExternal As Boolean, bCU As Boolean
        rating = CurrentRun(2)
        ' Double-layer ratings are drawn as two layers of the half rating; depth 1 marks the first
        ' pass.
        If CurrentRun(1) = "KTA" And rating = 5000 Then
            CurrentRun(2) = 2500
            depth = 1
        End If
        If CurrentRun(1) = "KTC" And rating = 6300 Then
            CurrentRun(2) = 3200
            depth = 1
        End If
        If depth > 0 Then
            UCS("PUSH+TRANSZ", 188, Nothing, Nothing)
            first_code = KVar(0)
        End If

        db = KVar
        Do While True
            ' code splits into section (&H7E00 bits), variant (&H1E0) and sub number (&H1F). The
            ' &H7FE0 tests pick out the codes flagged as first and last node.
            code = db(0)
            bFirstNode = False : odd = False
            If (code And &H7FE0S) = &H1C60S Then
                bFirstNode = True
                ind = 218
                If FindParam(ind, db, value, ret) AndAlso value > 0 Then odd = True
            End If
            If (code And &H7FE0S) = &H1C40S Then
                bLastNode = True
            End If
            ' A last node has no start blocks: offset is 0, and only the devsnap1 snap is placed
            ' on depths 0 and 1. Otherwise KT_Begin3D returns the retract in offset, along with
            ' the profile height.
            If bLastNode Then
                If depth = 0 Or depth = 1 Then
                    If depth = 1 Then UCS("TRANSZ", -188, Nothing, Nothing)
                    Insert("devsnap1", GaltaZo.PT000, 50, 180)
                    If depth = 1 Then UCS("TRANSZ", 188, Nothing, Nothing)
                End If
                offset = 0
            Else
                ' Through KT_Begin3D's begin flag, bCU picks devsnap1 when parameter 218 is not
                ' positive and devsnap2 when it is.
                bCU = Not odd
                KT_Begin3D(offset, height, bCU, depth)
            End If
            ind = 200
            FindParam(ind, db, value, ret)
            total = value
            section = code And &H7E00S
            subNo = code And &H1FS
            ' Plain profiles are drawn unless the section is &H1C00 with a variant other than
            ' &H180 and the element is not a last node. That case inserts a central device
            ' instead.
            If section <> &H1C00S Or section = &H1C00S And (code And &H1E0S) = &H180S Or bLastNode Then
                If bLastNode Then objet = "AJ" Else objet = ""
                bExternal = False
                ' External ends apply to sub numbers 5, 6 or 7 when ED_STEP is 2, and to sub
                ' number 5 in any case; And binds before Or here.
                If (subNo = 5 Or subNo = 7 Or subNo = 6) AndAlso (GetProp(CurrentRun(0), "KT_ED_STEP", value) And value = 2 Or subNo = 5) Then
                    bExternal = True
                    ' Worked numbers: total 4000 and offset 100 give restriction 85, a main
                    ' profile of 4000 - 370 = 3630 and two end pieces of 85. That is 3800 in all,
                    ' leaving the two retracts of 100. offset is restored afterwards for the end
                    ' blocks.
                    restriction = 185 - offset 'distance du 1er cm
                    InsertProfile(restriction, odd, "E0")
                    offset = offset + restriction
                    objet = "EP"
                End If
                InsertProfile(total - offset - offset, odd, objet)
                If bExternal Then
                    InsertProfile(restriction, odd, "E0") 'dernier cm
                    offset = offset - restriction
                End If
            Else
                ' The device is centred at total / 2 - offset. KVar is set per variant before the
                ' insert and read back afterwards as restriction, which sizes the profiles and the
                ' UCS step around the device.
                canal(0) = total / 2 - offset : canal(1) = 0 : canal(2) = 0
                restriction = 0
                run_type = CurrentRun(1)
                Select Case code And &H1E0S
                    Case &H60S
                        objet = "KT_atn"
                    Case &H80S
                        objet = "KT_atp"
                    Case &HA0S
                        objet = "KT_asl2500"
                        KVar = 450
                        If CurrentRun(2) > 2500 Then objet = "KT_asl3200"
                    Case &HC0S
                        objet = "KT_apl1600"
                        KVar = 450
                    Case &HE0S
                        objet = "KT_arl2500"
                        KVar = 450
                        If (code And &H1FS) <> 2 Then restriction = 180
                    Case &H100S
                        objet = "KT_agk2500"
                        KVar = 145
                    Case Else
                        objet = "KT_adb"
                End Select
                ent = Insert(objet, canal, 1, restriction)
                If ent IsNot Nothing And Right(objet, 1) <> "0" Then ExplodeStretch(ent, True, False, "0")
                ' CurrentRun(1) is put back to the value saved before the insert, so later tests
                ' see the same run type.
                CurrentRun(1) = run_type
                restriction = KVar
                ' Example: total 4000, offset 100 and restriction 450 give two profiles of 1450
                ' and a 900 step between them. With the two retracts, that makes 4000.
                InsertProfile(total / 2 - offset - restriction, odd, "") 'profil de D-restriction

                UCS("TRANSX", restriction + restriction, Nothing, Nothing)
                ' A first node is turned round. After moving to the far end, the UCS rotates 180
                ' degrees and KT_Begin3D draws start blocks there. The second half profile is then
                ' drawn back towards the device, and the UCS is turned again.
                If bFirstNode Then
                    UCS("TRANSX", total / 2 - restriction, Nothing, Nothing)
                    UCS("ROTZ", Nothing, 180, 0)
                    bCU = Not odd
                    KT_Begin3D(offset, height, bCU, depth)
                    InsertProfile(total / 2 - offset - restriction, odd, "")
                    UCS("ROTZ", Nothing, 180, 0)
                    UCS("TRANSX", total / 2 - offset - restriction, Nothing, Nothing)
                Else
                    InsertProfile(total / 2 - offset - restriction, odd, "")
                End If
            End If
            UCS("TRANSX", offset, Nothing, Nothing)
            value = Nothing
            bShift = False

            ' Plug positions come in pairs: the first is inserted at -height/2 and the second at
            ' +height/2, both at X = -value. Every array built here has 0 in the second slot, and
            ' a 0 places nothing.
            If section = &H1800S Or section = &H1A00S Or section = &H2200S Then 'centre/boucle/telescopage
                If (code And &H1E0S) = &H40S Then
                    If total = 4000 Then
                        value = New Object() {total - 500, 0, total - 2500, 0}
                    Else
                        value = New Object() {total - 500, 0}
                    End If
                Else
                    If GetProp(CurrentRun(0), "KT_ED_STEP", value) Then
                        rep = value = 0
                    End If
                    ' Example for total 4000, section &H1800, ED_STEP not 0 and variant &HA0:
                    ' plugs at 3550, 2670, 1790 and 910. With ED_STEP 0 or section &H2200, they
                    ' sit at 1000, 2000 and 3000.
                    If total = 4000 And section <> &H1A00S Then
                        If rep Or section = &H2200S Then
                            value = New Object() {1000, 0, 2000, 0, 3000, 0}
                        Else
                            value = New Object() {total - 450, 0, total - 1330, 0, total - 2210, 0}
                        End If
                        If (code And &H1E0S) = &HA0S Then
                            If section = &H2200S Then
                                value = New Object() {total - 400, 0, total - 1200, 0, total - 2000, 0, total - 2800, 0}
                            ElseIf Not rep Then
                                value = New Object() {total - 450, 0, total - 1330, 0, total - 2210, 0, total - 3090, 0}
                            End If
                        End If
                    Else
                        If total = 2000 And section = &H2200S Then
                            value = New Object() {total - 400, 0, total - 1200, 0}
                        Else
                            value = New Object() {total - 400, 0, total - 900, 0, total - 1400, 0}
                        End If
                        ' When rep is False, sections &H1800 and &H1A00 move the plugs to total -
                        ' 450 and then 500 apart, e.g. total 3000 in &H1A00 gives 2550 and 2050.
                        ' Variant &HC0 at 2000 or 2500–3500 keeps a single plug at total - 450.
                        If Not rep And (section = &H1800S Or section = &H1A00S) Then
                            If (code And &H1E0S) = &HC0S And (total = 2000 Or total >= 2500 And total <= 3500) Then
                                value = New Object() {total - 450, 0}
                            ElseIf total <> 2000 Then
                                If section = &H1A00S And total >= 2500 And total <= 3000 Then
                                    value = New Object() {total - 450, 0, total - 950, 0}
                                Else
                                    value = New Object() {total - 450, 0, total - 950, 0, total - 1450, 0}
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' bShift moves the plugsnap 13 along X for KT_plug only; KT_plugb, KT_plugKH and
            ' KT_plugEP keep it at the plug position. External ends also move plugs 15 further out
            ' in Y.
            If value IsNot Nothing Then
                UCS("PUSH+ROTX", Nothing, -90, 0)
                If (code And &H1E0S) = &H40S Then
                    objet = "KT_plugb"
                Else
                    objet = "KT_plug"
                    bShift = True
                End If
                If section = &H2200S Then
                    objet = "KT_plugKH"
                    bShift = False
                End If
                If bExternal Then
                    objet = "KT_plugEP"
                    bShift = False
                End If
                For restriction = 0 To UBound(value) Step 2
                    If value(restriction) > 0 Then
                        canal(0) = -value(restriction)
                        canal(1) = -height / 2
                        canal(2) = 0
                        If bExternal Then canal(1) = canal(1) - 15
                        Insert(objet, canal, 1, -90)
                        If bShift Then canal(0) = canal(0) - 13
                        Insert("plugsnap", canal, 30, -90)
                    End If
                    If value(restriction + 1) > 0 Then
                        canal(0) = -value(restriction + 1)
                        canal(1) = height / 2
                        canal(2) = 0
                        If bExternal Then canal(1) = canal(1) + 15
                        Insert(objet, canal, 1, 90)
                        If bShift Then canal(0) = canal(0) + 13
                        Insert("plugsnap", canal, 30, 90)
                    End If
                Next restriction
                UCS("POP", Nothing, Nothing, Nothing)
            End If
            ' A last node ends with a devsnap2 snap instead of end blocks. A first node has start
            ' blocks at both ends, so it gets no KT_End3D.
            If bLastNode Then
                If depth = 0 Or depth = 1 Then
                    If depth = 1 Then UCS("TRANSZ", -188, Nothing, Nothing)
                    Insert("devsnap2", GaltaZo.PT000, 50, 0)
                    If depth = 1 Then UCS("TRANSZ", 188, Nothing, Nothing)
                End If
            ElseIf Not bFirstNode Then
                KT_End3D(depth)
            End If
            ' Depth 0 means a single pass, and depth 2 ends the second pass; only depth 1 goes on
            ' to prepare the second layer.
            If depth <= 0 Then Exit Sub
            If depth <> 1 Then Exit Do
            ' The POP returns to the original level, and the optional 90-degree profile is added
            ' there. TRANSZ -188 then places the second layer 376 below the first.
            UCS("POP", Nothing, Nothing, Nothing)
            If code = &H1D80S Then 'request for retracted dev angle = 90°
                UCS("PUSH+TRANSX", 500, Nothing, Nothing)
                UCS("ROTY", Nothing, 90, 0)
                UCS("TRANSX", -66, Nothing, Nothing)
                InsertProfile(132, odd, "")
                UCS("POP", Nothing, Nothing, Nothing)
            End If
            UCS("TRANSZ", -188, Nothing, Nothing)
            depth = 2
            ' On the second layer, sections &H1800 and &H1A00 are drawn as code 5639, whose &H7E00
            ' bits are &H1600. That pass therefore takes the plain-profile branch and places no
            ' plugs.
            If section = &H1800S Or section = &H1A00S Then db(0) = 5639S
        Loop
        ' Restores the Z level, the full rating and the original code; this point is reached only
        ' after a second pass.
        UCS("TRANSZ", 188, Nothing, Nothing)
        CurrentRun(2) = rating
        db(0) = first_code
    End Sub

    ''' <summary>
    ''' Draws an element along the path given by its parameters: start blocks, a profile along leg
    ''' 1, end blocks, and for section &amp;H2C00 a second leg from the saved start. Double-layer
    ''' ratings repeat the drawing, with the legs corrected by KT_ajust_L123 for each layer's Z
    ''' offset.
    ''' </summary>
    Public Sub KT__Elbow3D_()
        Dim retract As Short, height As Short, value As Object, depth As Short
        Dim db As Object, section As Short, rating As Short
        Dim cmd As String, ptet As Object, ptbef As Object, ptaft As Object

        db = KVar
        section = db(0) And &H7E00S
        rating = CurrentRun(2)
        If CurrentRun(1) = "KTA" And rating = 5000 Then
            CurrentRun(2) = 2500
            depth = 1
        End If
        If CurrentRun(1) = "KTC" And rating = 6300 Then
            CurrentRun(2) = 3200
            depth = 1
        End If
        If depth > 0 Then
            cmd = "PUSH+TRANSZ"
            ptet = 188 : ptaft = Nothing : ptbef = Nothing
            UCS(cmd, ptet, ptaft, ptbef)
            ' Legs are adjusted by +188 before the first layer, by -376 before the second and by
            ' +188 after the loop, so they end as they began. For example, a leg 1 of 1000 on
            ' &H2A00 variant &H60 is drawn as 812, then as 1188.
            KT_ajust_L123(db, 188)
        End If
        Do While True
            KT_Begin3D(retract, height, True, depth)
            ' For &H2C00, the UCS at the start is pushed so the second leg can begin from it once
            ' the first is finished.
            If section = &H2C00S Then
                cmd = "PUSH"
                ptet = Nothing : ptaft = Nothing : ptbef = Nothing
                UCS(cmd, ptet, ptaft, ptbef)
            End If
            ' GetPathFromParams gets the retract for both ends and the leg number, and the path is
            ' drawn as one profile. The UCS then moves along X by retract before the end blocks,
            ' and retract is read back from ptaft after the UCS call.
            value = GetPathFromParams(db, retract, retract, 1)
            InsertProfile(value, False, "")
            cmd = "TRANSX"
            ptaft = retract
            ptet = Nothing
            ptbef = Nothing
            UCS(cmd, ptaft, ptet, ptbef)
            retract = ptaft
            KT_End3D(depth)
            If section = &H2C00S Then
                cmd = "POP"
                ptet = Nothing : ptaft = Nothing : ptbef = Nothing
                UCS(cmd, ptet, ptaft, ptbef)
                value = GetPathFromParams(db, retract, retract, 2)
                InsertProfile(value, False, "")
                cmd = "TRANSX"
                ptaft = retract
                ptet = Nothing
                ptbef = Nothing
                UCS(cmd, ptaft, ptet, ptbef)
                retract = ptaft
                KT_End3D(depth)
            End If
            If depth <= 0 Then Exit Sub
            If depth <> 1 Then Exit Do
            cmd = "POP"
            ptet = Nothing : ptaft = Nothing : ptbef = Nothing
            UCS(cmd, ptet, ptaft, ptbef)
            cmd = "TRANSZ"
            ptaft = -188
            ptbef = Nothing
            ptet = Nothing
            UCS(cmd, ptaft, ptbef, ptet)
            KT_ajust_L123(db, -376)
            depth = 2
        Loop
        cmd = "TRANSZ"
        ptet = 188
        ptbef = Nothing
        ptaft = Nothing
        UCS(cmd, ptet, ptaft, ptbef)
        KT_ajust_L123(db, 188)
        CurrentRun(2) = rating
    End Sub

    ''' <summary>
    ''' Corrects the leg parameters 200, 201 and 202 of the &amp;H400, &amp;H2A00, &amp;H2E00 and
    ''' &amp;H3000 codes for a layer shifted by ajust along Z. The two values of each variant pair get
    ''' opposite signs; all other codes are left untouched.
    ''' </summary>
    Private Sub KT_ajust_L123(ByRef params As Object, ajust As Short)
        Dim elbow As Short, variantBits As Short, l1 As Short
        elbow = params(0) And &H7E00S : variantBits = params(0) And &H1E0S
        If elbow = &H2A00S Or elbow = &H2E00S Or elbow = &H3000S Or elbow = &H400S Then
            Dim a As Object, b As Object, l2 As Short, l3 As Short
            ' A missing parameter leaves its leg at 0, so 200 and 201 are still written back as 0
            ' plus or minus ajust.
            If FindParam(200S, params, a, b) Then l1 = a
            If FindParam(201S, params, a, b) Then l2 = a
            If FindParam(202S, params, a, b) Then l3 = a
            If elbow = &H400S Then 'Arret
                'dim1
                If variantBits = &HA0S Then ' 1er arrêt 
                    l1 = l1 - ajust
                    l2 = l2 - ajust
                End If
                If variantBits = &HC0S Then ' 2ème arrêt
                    l1 = l1 + ajust
                    l2 = l2 + ajust
                End If
            ElseIf elbow = &H2A00S Or elbow = &H2E00S Then
                'angles
                If variantBits = &H60S Then
                    l1 = l1 - ajust
                    If elbow = &H2A00S Then
                        l2 = l2 - ajust
                    Else
                        l3 = l3 + ajust
                    End If
                End If
                If variantBits = &H80S Then
                    l1 = l1 + ajust
                    If elbow = &H2A00S Then
                        l2 = l2 + ajust
                    Else
                        l3 = l3 - ajust
                    End If
                End If
            ElseIf elbow = &H3000S Then
                'shunt
                If variantBits = &HA0S Or variantBits = &HE0S Then
                    l2 = l2 - ajust
                    l3 = l3 - ajust
                End If
                If variantBits = &HC0S Or variantBits = &H100S Then
                    l2 = l2 + ajust
                    l3 = l3 + ajust
                End If
                If variantBits = &H120S Or variantBits = &H140S Then
                    l1 = l1 - ajust
                    l2 = l2 - ajust
                End If
                If variantBits = &H160S Or variantBits = &H180S Then
                    l1 = l1 + ajust
                    l2 = l2 + ajust
                End If
            End If
            'rewrite params
            UpdateParam(200S, params, l1, 0)
            UpdateParam(201S, params, l2, 0)
            ' Parameter 202 is written only when the result is positive, so elements without a
            ' third leg do not gain one.
            If l3 > 0 Then UpdateParam(202S, params, l3, 0)
        End If
    End Sub

    ''' <summary>
    ''' Draws elements of sections &amp;H200 to &amp;H1400 from the parameter array in KVar, using
    ''' the section, variant bits barre and sub number dout from db_t(0). Each section sets up bar
    ''' sizes or a block name, and the start or far end is drawn according to dout. Double-layer
    ''' ratings repeat the loop with legs corrected as in KT__Elbow3D_, and CurrentRun(2) is
    ''' restored at the end.
    ''' </summary>
    Public Sub KT__Alim3D_()
        Dim db_t As Object, value As Object, ret As Object, objet As String
        Dim bars(2) As Short, bars_d() As Short, canal(2) As Double
        Dim section As Short, barre As Short, dout As Short, outlet As Short, rating As Short, rating0 As Short, depth As Short
        Dim retract As Short, height As Short, leg1 As Short, leg2 As Short, y As Short, y0 As Short, ind As Short
        Dim ent As AcadBlockReference, bPushed As Boolean, flip As Boolean
        db_t = KVar
        section = db_t(0) And &H7E00S : barre = db_t(0) And &H1E0S : dout = db_t(0) And &H1FS
        outlet = CurrentRun(3) : rating0 = CurrentRun(2)
        If CurrentRun(1) = "KTA" And rating0 = 5000 Then
            CurrentRun(2) = 2500
            depth = 1
        End If
        If CurrentRun(1) = "KTC" And rating0 = 6300 Then
            CurrentRun(2) = 3200
            depth = 1
        End If
        If depth > 0 Then
            UCS("PUSH+TRANSZ", 188, Nothing, Nothing)
            KT_ajust_L123(db_t, 188)
        End If

        Do While True
            rating = CurrentRun(2)
            Select Case section
                Case &H200S, &H400S
                    ' Variants &H40, &HE0, &H100, &H120 and &H140 get a six-value bars_d. bars(2)
                    ' and bars_d(2) are keyed on KTC ratings, so a KTA rating is converted first;
                    ' a KTA 5000 run drawn at 2500 uses the KTC 3200 entry, 350 and 240.
                    If barre = &H40S Or barre = &H100S Or barre = &HE0S Or barre = &H120S Or barre = &H140S Then
                        bars_d = New Short(5) {}
                        bars_d(3) = 100 : bars_d(4) = 200 : bars_d(5) = 50
                        bars(1) = -100
                    Else
                        bars_d = New Short(2) {}
                        bars(1) = -100
                    End If
                    bars(0) = 20
                    bars_d(0) = 200 : bars_d(1) = 6
                    If CurrentRun(1) = "KTA" Then rating = KTC2KTA(rating, False)
                    Select Case rating
                        Case 1000
                            bars(2) = 230 : bars_d(2) = 70
                        Case 1350
                            bars(2) = 230 : bars_d(2) = 100
                        Case 1600
                            bars(2) = 230 : bars_d(2) = 120
                        Case 2000
                            bars(2) = 350 : bars_d(2) = 160
                        Case 2500
                            bars(2) = 350 : bars_d(2) = 200
                        Case 3000, 3200
                            bars(2) = 350 : bars_d(2) = 240
                        Case 4000
                            bars(2) = 510 : bars_d(2) = 320
                        Case 5000
                            bars(2) = 510 : bars_d(2) = 400
                    End Select
                Case &H600S
                    bars_d = New Short(2) {}
                    bars_d(0) = 150 : bars_d(1) = 6 : bars_d(2) = 200
                    bars(0) = 104 : bars(1) = 1680 : bars(2) = 140
                    If depth > 0 And (barre = &H60S Or barre = &H80S) Then bars(1) = 1840
                    If barre = &HE0S Then
                        bars(1) = 1600 : bars(2) = 300
                    End If
                    ' bars(0) becomes the size value of the current rating from the profile
                    ' triplets. A rating with no match keeps 104.
                    Execute("_Profiles")
                    For y = UBound(KVar) - 2 To 0 Step -3
                        If rating = KVar(y) Then
                            bars(0) = KVar(y + 2)
                            Exit For
                        End If
                    Next
                    ' Sizes below 164 reduce bars_d(2) from 200 to 160.
                    If bars(0) < 164 Then bars_d(2) = 160
                Case &H800S
                    ' The block name follows variant and outlet, e.g. variant &H60 on outlet 7
                    ' gives KT_ql2500r7.
                    objet = "KT_ql2500"
                    If barre = &H60S Or barre = &HA0S Then
                        objet = objet & "r"
                    Else
                        objet = objet & "l"
                    End If
                    If outlet = 7 Then
                        objet = objet & "7"
                    Else
                        objet = objet & "6"
                    End If
                Case &HE00S
                    objet = "KT_close"
                Case &H1000S
                    objet = "KT_ht2500"
                    If barre = &HC0S Or barre = &H100S Then
                        objet = objet & "r"
                    Else
                        objet = objet & "l"
                    End If
                Case &H1400S
                    objet = "KT_ES"
                    ' Sub numbers 4 and 6 pick KT_ES2. dout is then reduced to 1 for 3 and 4 and
                    ' to 2 otherwise, so the end logic below handles it like other sections.
                    If dout = 4 Or dout = 6 Then
                        objet = objet & "2"
                    Else
                        objet = objet & "1"
                    End If
                    If dout = 3 Or dout = 4 Then
                        dout = 1
                    Else
                        dout = 2
                    End If
                Case Else
                    ' Other sections draw nothing.
                    Exit Sub
            End Select
            bPushed = False
            ind = 200
            If FindParam(ind, db_t, value, ret) Then leg1 = value Else leg1 = 0
            ind = 201
            If FindParam(ind, db_t, value, ret) Then leg2 = value Else leg2 = 0
            ' bPushed records an open PUSH. The POP at the end of the loop body closes it, so each
            ' branch that pushes sets it.
            If dout <> 1 Then
                ' For dout other than 1, the element starts here. The leg 1 path begins y past the
                ' start: bars(0), or for section &H600 either 0 or 20 with variant &HE0. Without
                ' leg 1, only a devsnap1 snap is placed.
                If leg1 > 0 Then
                    KT_Begin3D(retract, height, True, depth)
                    If section = &H600S Then y = 0 Else y = bars(0)
                    If section = &H600S And barre = &HE0S Then y = 20
                    ind = 1
                    value = GetPathFromParams(db_t, retract, y, ind)
                    InsertProfile(value, False, "")
                    If y > 0 Then
                        UCS("TRANSX", y, Nothing, Nothing)
                    End If
                ElseIf depth = 0 Or depth = 1 Then
                    If depth = 1 Then UCS("TRANSZ", -188, Nothing, Nothing)
                    Insert("devsnap1", GaltaZo.PT000, 30, 180)
                    If depth = 1 Then UCS("TRANSZ", 188, Nothing, Nothing)
                End If
            Else
                ' For dout 1, the start blocks go at the far end. The UCS moves along leg 1, turns
                ' onto leg 2 by variant, turns round and draws them, then returns to the saved
                ' origin for the profile.
                If leg1 > 0 Then
                    If section <> &H200S And section <> &H400S Then UCS("TRANSX", -leg1, Nothing, Nothing)
                    UCS("PUSH+TRANSX", leg1, Nothing, Nothing)
                    If leg2 > 0 Then
                        Select Case barre
                            Case &H60S, &HE0S
                                UCS("ROTZ", Nothing, 90, Nothing)
                            Case &H80S, &H100S
                                UCS("ROTZ", Nothing, -90, Nothing)
                            Case &HC0S, &H140S
                                UCS("ROTY", Nothing, -90, Nothing)
                            Case &HA0S, &H120S
                                UCS("ROTY", Nothing, 90, Nothing)
                        End Select
                        UCS("TRANSX", leg2, Nothing, Nothing)
                    End If
                    UCS("ROTZ", Nothing, 180, 0)
                    KT_Begin3D(retract, height, False, depth)
                    UCS("POPUSH", Nothing, Nothing, Nothing)
                    bPushed = True
                    UCS("PUSH", Nothing, Nothing, Nothing)
                    If section = &H600S Then y = 0 Else y = bars(0)
                    If section = &H600S And barre = &HE0S Then y = 20
                    If y > 0 Then UCS("TRANSX", y, Nothing, Nothing)
                    ind = 1
                    value = GetPathFromParams(db_t, y, retract, ind)
                    InsertProfile(value, False, "")
                    UCS("POP", Nothing, Nothing, Nothing)
                ElseIf depth = 0 Or depth = 1 Then
                    UCS("PUSH", Nothing, Nothing, Nothing)
                    bPushed = True
                    If depth = 1 Then UCS("TRANSZ", -188, Nothing, Nothing)
                    Insert("devsnap2", GaltaZo.PT000, 30, 0)
                    If depth = 1 Then UCS("TRANSZ", 188, Nothing, Nothing)
                End If
                UCS("ROTZ", Nothing, 180, 0)
            End If
            ' Bars are drawn only when bars(1) is nonzero, which only sections &H200, &H400 and
            ' &H600 set. dout 2 draws them mirrored about X.
            If bars(1) <> 0 Then
                If dout = 2 Then UCS("PUSH+ROTX", Nothing, 180, Nothing)
                If section = &H600S Then
                    y = 4
                    If Not bPushed Then
                        UCS("PUSH", Nothing, Nothing, Nothing)
                        bPushed = True
                    End If
                    Select Case barre
                        Case &H60S, &H80S
                            UCS("TRANSX", bars(1) / 2, Nothing, Nothing)
                            UCS("ROTZ", Nothing, 90, 0)
                            If barre = &H60S Then
                                UCS("ROTY", Nothing, 90, 0)
                            Else
                                UCS("ROTY", Nothing, -90, 0)
                            End If
                            UCS("TRANSX", bars(0) / 2, Nothing, Nothing)
                        Case &HA0S, &HC0S
                            UCS("TRANSX", bars(0), Nothing, Nothing)
                            If barre = &HA0S Then
                                UCS("ROTX", Nothing, 90, 0)
                            Else
                                UCS("ROTX", Nothing, -90, 0)
                            End If
                            ind = 216
                            If FindParam(ind, db_t, value, ret) Then UCS("TRANSY", -value, Nothing, Nothing)
                        Case &HE0S
                            UCS("TRANSY", 100, Nothing, Nothing)
                            canal(0) = -20 : canal(1) = 0 : canal(2) = 0
                            y0 = 350
                            If CurrentRun(1) = "KTA" Then
                                If rating <= 1250 Then y0 = 230
                                If rating >= 3200 Then y0 = 510
                            Else
                                If rating <= 1600 Then y0 = 230
                                If rating >= 4000 Then y0 = 510
                            End If
                            MakeBox(canal, 20, 1600, y0, &H100S, 0)
                            UCS("TRANSX", bars(2) / 2, Nothing, Nothing)
                            UCS("ROTY", Nothing, -90, 0)
                            ind = 215
                            If Not FindParam(ind, db_t, value, ret) Then value = 2
                            If value = 2 Then
                                UCS("ROTY", Nothing, 180, 0)
                            Else
                                UCS("ROTX", Nothing, 180, Nothing)
                            End If
                            UCS("TRANSX", bars(0) / 2, Nothing, Nothing)
                    End Select
                Else
                    y = 0
                End If
                If section = &H600S And depth > 0 Then
                    If barre = &HE0S Then
                        ind = 215
                        If Not FindParam(ind, db_t, value, ret) Then value = 2
                        ' An Xor chain is True when an odd number of its conditions hold. For
                        ' example, dout 1, value 2 and depth 1 give True Xor True Xor False =
                        ' False, so bars_d(0) stays 150.
                        If dout = 1 Xor value = 2 Xor depth = 2 Then
                            bars_d(0) = 132
                            y = y + 16
                        End If
                    End If
                    If barre = &H60S Or barre = &H80S Then
                        If dout = 1 Xor barre = &H80S Xor depth = 2 Then
                            UCS("ROTY", Nothing, 180, Nothing)
                            UCS("TRANSX", bars(0), Nothing, Nothing)
                        End If
                        bars_d(0) = 66
                        y = y Or &H30S
                    End If
                End If
                MakeBars(db_t, bars, bars_d, y)
                ' On the second layer, &H600 variants &H60 and &H80 get a second bar set.
                ' bars_d(1) doubles from 6 to 12, and bars_d(0) becomes (140 - 12) / 2 + 150 =
                ' 214.
                If section = &H600S And (barre = &H60S Or barre = &H80S) And depth > 0 AndAlso depth = 2 Then
                    UCS("TRANSX", 66, Nothing, Nothing)
                    If barre = &H60S Xor dout = 2 Then
                        UCS("ROTY", Nothing, -90, Nothing)
                    Else
                        UCS("ROTY", Nothing, 90, Nothing)
                    End If
                    UCS("TRANSX", bars_d(1) / 2, Nothing, Nothing)
                    bars_d(1) = bars_d(1) * 2
                    bars_d(0) = CShort((bars(2) - bars_d(1)) / 2 + 150)
                    bars(0) = 0 : bars(1) = 0
                    y = y - 16
                    MakeBars(db_t, bars, bars_d, y)
                End If
                If dout = 2 Then UCS("POP", Nothing, Nothing, Nothing)
            End If
            If objet <> "" Then
                ' flip turns the block over X for &H1400 with dout 2, and for the variant and dout
                ' combinations listed for &H800 and &H1000. The rotation is undone right after the
                ' insert.
                flip = section = &H1400S And dout = 2
                If section = &H800S Then
                    If (barre = &H60S Or barre = &H80S) And dout = 1 Then flip = True
                    If (barre = &HA0S Or barre = &HC0S) And dout = 2 Then flip = True
                End If
                If section = &H1000S Then
                    If (barre = &HA0S Or barre = &HC0S) And dout = 2 Then flip = True
                    If (barre = &HE0S Or barre = &H100S) And dout = 1 Then flip = True
                End If
                If flip Then
                    UCS("ROTX", Nothing, 180, 0)
                End If
                ent = Insert(objet, GaltaZo.PT000, 1, 0)
                If flip Then
                    UCS("ROTX", Nothing, -180, 0)
                End If
                If section = &HE00S Then
                    ExplodeStretch(ent, True, True, "0")
                End If
                If section = &H1000S Then
                    If barre = &HA0S Or barre = &HC0S Then
                        objet = "devsnap1"
                    Else
                        objet = "devsnap2"
                    End If
                    ' The &H1000 snap sits 519 along X. Outlet 7 moves it 36 sideways, onto the
                    ' negative side for dout 1.
                    canal(0) = 519
                    canal(1) = 0 : canal(2) = 0
                    If outlet = 7 Then
                        canal(1) = 36
                        If dout = 1 Then canal(1) = -canal(1)
                    End If
                    If flip Then
                        canal(2) = -canal(2)
                    End If
                    Insert(objet, canal, 50, 0)
                End If
            End If
            If bPushed Then
                UCS("POP", Nothing, Nothing, Nothing)
            End If
            ' Same two-pass control as KT__Straight3D_. Legs are corrected by -376 for the second
            ' layer and by +188 after it.
            If depth <= 0 Then Exit Sub
            If depth <> 1 Then Exit Do
            UCS("POP", Nothing, Nothing, Nothing)
            UCS("TRANSZ", -188, Nothing, Nothing)
            KT_ajust_L123(db_t, -376)
            depth = 2
        Loop
        UCS("TRANSZ", 188, Nothing, Nothing)
        KT_ajust_L123(db_t, 188)
        CurrentRun(2) = rating0
    End Sub

    ''' <summary>
    ''' Inserts an accessory through Insert3D. For double-layer ratings, sections &amp;H5200 and
    ''' &amp;H5800 are inserted once per layer, at +188 and then -188; other sections are inserted
    ''' once at the half rating. The rating is restored in both cases.
    ''' </summary>
    Public Sub KT__Insert3D_()
        ' KVar: ref
        Dim section As Short, depth As Short, db As Object, rating As Short
        db = KVar
        section = db(0) And &H7E00S
        rating = CurrentRun(2)

        If CurrentRun(1) = "KTA" And rating = 5000 Then
            CurrentRun(2) = 2500
            depth = 1
        End If
        If CurrentRun(1) = "KTC" And rating = 6300 Then
            CurrentRun(2) = 3200
            depth = 1
        End If
        Dim ptet As String, a As Object, b As Object, c As Object
        If depth > 0 Then
            If section = &H5200S Or section = &H5800S Then
                ptet = "PUSH+TRANSZ"
                a = 188 : b = Nothing : c = Nothing
                UCS(ptet, a, b, c)
            Else
                ' Depth 2 makes the second-layer step below skip, leaving a single insert.
                depth = 2
            End If
        End If
        Call Insert3D()
        If depth > 0 Then
            If depth = 1 Then
                ptet = "POP"
                c = Nothing : b = Nothing : a = Nothing
                UCS(ptet, c, b, a)
                ptet = "TRANSZ"
                a = -188 : b = Nothing : c = Nothing
                UCS(ptet, a, b, c)
                ' Insert3D works from KVar, so the saved reference is put back before the second
                ' call.
                KVar = db
                Call Insert3D()
                ptet = "TRANSZ"
                c = 188 : b = Nothing : a = Nothing
                UCS(ptet, c, b, a)
            End If
            CurrentRun(2) = rating
        End If
    End Sub

    Public Sub KT__TapOff3D_()
        Call Insert3D()
    End Sub

    ''' <summary>
    ''' Adds further devices after an element. For double-layer ratings, up to three &amp;H5A01
    ''' devices are placed at distances set by section and leg lengths, each only when FindUdev
    ''' returns 0. Otherwise, an &amp;H5C01 element gets an &amp;H5C00 device built from its
    ''' parameters 209 and 210.
    ''' </summary>
    Public Sub KT__FinishDev_()
        Dim a As Object, pt As Object, temp As Object, udev As Object
        Dim code As Short, section As Short, dist As Short
        Dim l1 As Short, l2 As Short, l3 As Short
        Dim fix_v As String, fix_h As String
        Dim bOuter As Boolean
        Dim ind As Short
        a = KVar
        code = a(0)
        section = code And &H7E00S
        bOuter = False
        ind = 218
        ' bOuter is True when parameter 218 is positive; it goes to every device insert below.
        If (FindParam(ind, a, pt, temp)) Then
            If pt > 0 Then
                bOuter = True
            End If
        End If
        If (CurrentRun(1) = "KTA" And CurrentRun(2) = 5000) Or (CurrentRun(1) = "KTC" And CurrentRun(2) = 6300) Then
            ind = 200
            If FindParam(ind, a, pt, temp) Then l1 = pt
            ind = 201
            If FindParam(ind, a, pt, temp) Then l2 = pt
            ind = 202
            If FindParam(ind, a, pt, temp) Then l3 = pt
            dist = 0
            ' First device: 320 along X for sections &H1600, &H1800 and &H1A00 with leg 1 of at
            ' least 2000, for &H2A00, &H2E00 and &H3000 with leg 1 of at least 450, and for &H200
            ' or &H400 with sub number 2 and leg 1 of at least 450.
            If ((section = &H1600S Or section = &H1800S Or section = &H1A00S) And l1 >= 2000) Then
                dist = 320
            End If
            If ((section = &H2A00S Or section = &H2E00S Or section = &H3000S) And l1 >= 450) Then
                dist = 320
            End If
            If ((section = &H200S Or section = &H400S) And (a(0) And &H1FS) = &H2S And l1 >= 450) Then
                dist = 320
            End If

            If dist > 0 Then
                UCS("PUSH+TRANSX", dist, Nothing, Nothing)
                code = &H5A01S : udev = New Object() {code}
                If FindUdev(code, udev) = 0 Then InsertDev3D(udev, bOuter)
                UCS("POP", Nothing, Nothing, Nothing)
            End If

            ' Second device: the UCS is placed from the path GetPathFromParams builds with 0, dist
            ' and leg argument 1. The leg tested differs by section: leg 2 for &H2A00, leg 3 for
            ' &H2E00 and &H3000.
            dist = 0
            If ((section = &H1600S Or section = &H1800S Or section = &H1A00S) And l1 >= 2000) Then
                dist = 320
            End If
            If (section = &H2A00S And l2 >= 450 Or (section = &H2E00S Or section = &H3000S) And l3 >= 450) Then
                dist = 320
            End If
            If (section = &H400S And (a(0) And &H1FS) = &H1S And l2 >= 450) Then
                dist = 320
            End If
            If (section = &H200S And (a(0) And &H1FS) = &H1S And l1 >= 450) Then
                dist = 320
            End If
            If dist > 0 Then
                UCS("PUSH", Nothing, Nothing, Nothing)
                ind = 0
                pt = GetPathFromParams(a, ind, dist, 1)
                UCSProfile(pt)
                code = &H5A01S : udev = New Object() {code}
                If FindUdev(code, udev) = 0 Then InsertDev3D(udev, bOuter)
                UCS("POP", Nothing, Nothing, Nothing)
            End If
            ' Third device, placed from the path with last argument 0; later tests override
            ' earlier ones. A 4000 straight gives 2000, an &H2E00 with leg 1 under 450 and leg 2
            ' of 600 gives 360, and &H3000 gives leg 2 - 248 or 248.
            dist = 0
            If ((section = &H1600S Or section = &H1800S Or section = &H1A00S) And (l1 = 4000 Or (l1 >= 1000 And l1 < 2000))) Then
                dist = l1 / 2
            End If
            If (section = &H2E00S And l1 < 450 And l2 >= 360) Then
                dist = l2 / 2 + 60
            End If
            If (section = &H3000S And l1 >= 450) Then
                dist = l2 - 248
            End If
            If (section = &H3000S And l1 < 450) Then
                dist = 248
            End If
            If (dist > 0) Then
                UCS("PUSH", Nothing, Nothing, Nothing)
                ind = 0
                pt = GetPathFromParams(a, ind, dist, 0)
                UCSProfile(pt)
                code = &H5A01S : udev = New Object() {code}
                If FindUdev(code, udev) = 0 Then InsertDev3D(udev, bOuter)
                UCS("POP", Nothing, Nothing, Nothing)
                Exit Sub
            End If
        ElseIf code = &H5C01S Then
            ' Parameter 209's text has fixV replaced by fixB, and parameter 210's has 51 replaced
            ' by 52, e.g. KT_fixV2500 becomes KT_fixB2500 and KTB0244ZA51 becomes KTB0244ZA52.
            ' They go into a new &H5C00 array as triplets of parameter number, value and 0.
            ind = 209
            FindParam(ind, a, pt, temp)
            fix_v = pt : fix_v = fix_v.Replace("fixV", "fixB")
            ind = 210
            FindParam(ind, a, pt, temp)
            fix_h = pt : fix_h = fix_h.Replace("51", "52")
            udev = New Object() {&H5C00S, 209S, fix_v, 0, 210S, fix_h, 0}
            InsertDev3D(udev, bOuter)
        End If
    End Sub

    ''' <summary>
    ''' Builds the supports string from the KVar array: the reference (family in positions 8–9),
    ''' barre, c, hauteur, c2, largeur, profil, profil_h, prof_y, arc, barre_d, depth and barre_e.
    ''' Each rule appends S segments, each a four-digit distance followed by direction letters.
    ''' prof_y and arc within ±10 count as straight. ED_STEP 2 appends sp-KT to many segments.
    ''' </summary>
    Public Sub KT__Supports_()
        Dim a, family, c, c2, objet, objet_t, basse As String
        Dim barre As Short, hauteur As Short, largeur As Short, profil As Short, profil_h As Short
        Dim prof_y As Short, arc As Short, barre_d As Short, depth As Short, barre_e As Short
        Dim offset As Short, test As Short
        Dim ED_STEP As Object, verticale As Boolean, bStep2 As Boolean
        family = Mid(KVar(0), 8, 2)
        barre = KVar(1) : c = KVar(2) : hauteur = KVar(3) : c2 = KVar(4) : largeur = KVar(5)
        profil = KVar(6) : profil_h = KVar(7) : prof_y = KVar(8) : arc = KVar(9) : barre_d = KVar(10) : depth = KVar(11)
        barre_e = KVar(13)
        bStep2 = False
        If GetProp(CurrentRun(0), "KT_ED_STEP", ED_STEP) And ED_STEP = 2 Then bStep2 = True
        If bStep2 Then objet_t = "sp-KT"
        ' An absolute depth of 45 or more counts as vertical.
        verticale = Math.Abs(depth) >= 45
        a = "+UDLR"
        If (family = "ET" Or family = "FT" Or family = "ED" Or family = "EP" Or family = "EH" Or family = "EB" Or family = "TN" Or family = "TP") And barre > 0 Then
            If Math.Abs(prof_y) < 10 Then
                If family = "ED" Or family = "EP" Or family = "EB" Or family = "EH" Then
                    If Math.Abs(depth) >= 45 Then
                        a = "+ Dlr"
                    Else
                        a = "+ DLR"
                    End If
                End If
                If family = "EP" Or bStep2 And (family = "ET" Or family = "FT") Then
                    ' EP, and ET or FT in step 2, get a W/H size prefix, e.g. profil 140 and
                    ' profil_h 244 give W0156H0274.
                    a = "W" & Format(profil + 16, "0000") & "H" & Format(profil_h + 30, "0000") & a
                    If verticale = False And barre_e > 0 Then a = a & objet_t
                Else
                    a = a & objet_t
                End If
                ' Example for a flat 4000 straight: horizontal gives S0300, S2000 and S3700, each
                ' followed by +UDLR. Vertical gives S1333 and S2667, since Format rounds 1333.3
                ' and 2666.7.
                If verticale Then
                    If barre <= 3000 Then
                        objet = "S" & Format(barre / 2, "0000") & a
                    Else
                        objet = "S" & Format(barre / 3, "0000") & a & "S" & Format(barre - barre / 3, "0000") & a
                    End If
                Else
                    If barre <= 800 Then
                        objet = "S" & Format(barre / 2, "0000") & a
                    ElseIf barre <= 2800 Then
                        objet = "S0300" & a & "S" & Format(barre - 300, "0000") & a
                    Else
                        objet = "S0300" & a & "S" & Format(barre / 2, "0000") & a & "S" & Format(barre - 300, "0000") & a
                    End If
                End If
            ElseIf Left(family, 1) = "E" And barre >= 2000 Then
                ' Offset E families with barre of 2000 or more get one support: at barre - 700
                ' when prof_y is positive, and at 700 otherwise.
                If prof_y > 0 Then
                    largeur = barre - 700
                Else
                    largeur = 700
                End If
                objet = "S" & Format(largeur, "0000") & a
            End If
        End If
        If (family = "SL" Or family = "PL" Or family = "RL") And barre > 0 AndAlso Math.Abs(prof_y) < 10 Then
            a = "+ Dlr"
            objet = "Bcwh R0090R0090S0350" & a & "Bcwh S0350" & a
        End If
        If family = "DB" And barre > 0 AndAlso Math.Abs(prof_y) < 10 Then
            objet = "Bcwh R0090R0090S0200" & a
        End If
        If (family = "LP" Or family = "FP" Or family = "LC" Or family = "FC") And barre > 0 And hauteur > 0 Then
            If Math.Abs(prof_y) < 10 And Math.Abs(arc) < 10 Then
                If family = "LP" Or family = "FP" Then
                    ' Example LP with barre 1000, hauteur 1000 and profil 140: offset and test are
                    ' both 930. S0830+UDLR is written, and then S1000, c and S0170+UDLR are
                    ' appended.
                    offset = barre - profil / 2
                    test = hauteur - profil / 2
                    If offset > 500 Then
                        objet = "S" & Format(offset - 100, "0000") & a & objet_t
                    ElseIf test <= 500 And (test > 330 Or offset > 330) Then
                        objet = "S" & Format(barre, "0000")
                        If Left(c, 1) = "R" Then
                            objet = objet & ">UDLR"
                        Else
                            objet = objet & "<UDLR"
                        End If
                        objet = objet & objet_t
                    End If
                    If test > 500 Then
                        objet = objet & "S" & Format(barre, "0000") & c & "S" & Format(profil / 2 + 100, "0000") & a & objet_t
                    End If
                Else 'FC LC
                    ' LC and FC use profil_h and a 350 threshold. A profil_h above 204 forces the
                    ' first segment even when both legs are short.
                    offset = barre - profil_h / 2
                    test = hauteur - profil_h / 2
                    If offset > 350 Or test > 350 Or profil_h > 204 Then
                        objet = "S" & Format(barre, "0000")
                        If Left(c, 1) = "U" Then
                            objet = objet & "^UDLR"
                        Else
                            objet = objet & "vUDLR"
                        End If
                        objet = objet & objet_t
                    End If
                    If offset > 350 Then
                        objet = objet & "S0300" & a & objet_t
                    End If
                    If test > 350 Then
                        objet = objet & "S" & Format(barre, "0000") & c & "S" & Format(hauteur - 300, "0000") & a & objet_t
                    End If
                End If
            ElseIf (family = "LP" Or family = "FP") Then
                ' With arc at -10 or below, the segment is at offset - 30. With prof_y at 10 or
                ' above, it is at profil / 2 + 30 after c. The later arc ≥ 10 and prof_y ≤ -10
                ' branches rebuild objet from scratch.
                offset = barre - profil / 2
                test = hauteur - profil / 2
                If arc <= -10 Then
                    objet = "S" & Format(offset - 30, "0000") & a & objet_t
                    If offset > 400 Then
                        objet = objet & "S0300" & a & objet_t
                    End If
                ElseIf prof_y >= 10 Then
                    objet = "S" & Format(barre, "0000") & c & "S" & Format(profil / 2 + 30, "0000") & a & objet_t
                    If test > 400 Then
                        objet = objet & "S" & Format(barre, "0000") & c & "S" & Format(hauteur - 300, "0000") & a & objet_t
                    End If
                End If
                If arc >= 10 Then
                    objet = "S" & Format(barre, "0000")
                    If Left(c, 1) = "R" Then
                        objet = objet & "+udL "
                    Else
                        objet = objet & "+ud R"
                    End If
                    objet = objet & objet_t
                    If offset > 350 Then
                        objet = objet & "S0300" & a & objet_t
                    End If
                ElseIf prof_y <= -10 Then
                    objet = "S" & Format(barre, "0000") & c
                    If Left(c, 1) = "R" Then
                        objet = objet & "+udL "
                    Else
                        objet = objet & "+ud R"
                    End If
                    objet = objet & objet_t

                    If test > 350 Then
                        objet = objet & "S" & Format(barre, "0000") & c & "S" & Format(hauteur - 300, "0000") & a & objet_t
                    End If
                End If
            Else
                offset = barre - profil_h / 2
                test = hauteur - profil_h / 2
                If arc <= -10 And offset > 350 Then
                    objet = "S" & Format(offset - 100, "0000") & a & objet_t
                ElseIf prof_y >= 10 And test > 350 Then
                    objet = "S" & Format(barre, "0000") & c & "S" & Format(profil_h / 2 + 100, "0000") & a & objet_t
                Else
                    objet = "S" & Format(barre, "0000")
                    If prof_y <= -10 Or prof_y > 10 Then
                        objet = objet & c
                    End If
                    If Left(c, 1) = "U" Then
                        objet = objet & "+ Dlr"
                    Else
                        objet = objet & "+U lr"
                    End If
                    objet = objet & objet_t
                End If
            End If
        End If
        ' The first letter of c picks the direction code. Straight TC gets objet_t in every case,
        ' and the offset form gets it only when arc is positive.
        If family = "TC" And barre > 0 And hauteur > 0 And largeur > 0 Then
            objet = "S" & Format(barre, "0000")
            If Math.Abs(prof_y) < 10 And Math.Abs(arc) < 10 Then
                If Left(c, 1) = "U" Then
                    objet = objet & "^ DLR"
                Else
                    objet = objet & "vU LR"
                End If
                objet = objet & objet_t
            Else
                If Left(c, 1) = "U" Then
                    objet = objet & "+ Dlr"
                Else
                    objet = objet & "+U lr"
                End If
                If arc > 0 Then objet = objet & objet_t
            End If
        End If
        If (family = "ZP" Or family = "ZC" Or family = "CP") And barre > 0 And hauteur > 0 And largeur > 0 Then
            objet = "S" & Format(barre, "0000")
            ' Offset corners get one support whose ending comes from the first letter of c or c2
            ' (U, D, R or L). Straight corners add a support at hauteur / 2 and use the full set a
            ' only when hauteur minus the profile size exceeds 50, e.g. ZP with hauteur 400 and
            ' profil 140 gives 260.
            If Math.Abs(arc) >= 10 Or prof_y <= -10 Or barre_d >= 10 Then
                If arc <= -10 Or (arc < 10 And barre_d >= 10) Then
                    objet = objet & c & "S" & Format(hauteur, "0000")
                    basse = c2
                Else
                    basse = c
                End If
                If arc <= -10 Then
                    objet = objet & c2
                ElseIf (arc < 10 And prof_y <= -10) Then
                    objet = objet & c
                End If

                basse = Left(basse, 1)
                If basse = "U" Then objet = objet & "+ Dlr"
                If basse = "D" Then objet = objet & "+U lr"
                If basse = "R" Then objet = objet & "+udL "
                If basse = "L" Then objet = objet & "+ud R"
                objet = objet & objet_t
            Else
                objet = objet & c & "S" & Format(hauteur / 2, "0000")
                test = hauteur
                If family = "ZP" Then
                    test = test - profil
                ElseIf family = "ZC" Then
                    test = test - profil_h
                Else
                    test = test - (profil + profil_h) / 2
                End If
                If test > 50 Then
                    objet = objet & a & objet_t
                Else
                    basse = Left(c, 1)
                    If basse = "U" Then objet = objet & "^RDUL"
                    If basse = "D" Then objet = objet & "vRDUL"
                    If basse = "R" Then objet = objet & ">RDUL"
                    If basse = "L" Then objet = objet & "<RDUL"
                    objet = objet & objet_t
                End If
            End If
        End If
        If family = "ER" And barre > 0 Then
            ' The digit in position 11 of the reference picks the ER rule: 3 to 6 use
            ' direction-based supports, and other digits a single straight support.
            largeur = Val(Mid(KVar(0), 11, 1))
            If largeur < 3 Or largeur > 6 Then
                If Math.Abs(prof_y) < 10 Then
                    If Math.Abs(depth) >= 45 Then
                        If barre > 400 Then objet = "S" & Format(barre - 100, "0000") & a & objet_t
                    Else
                        If barre > 350 Then
                            objet = "S0300" & a
                        Else
                            objet = "S" & Format(barre - 60, "0000") & a
                        End If
                        objet = objet & objet_t
                    End If
                End If
            Else
                basse = Left(c, 1)
                If Math.Abs(prof_y) < 10 And Math.Abs(arc) < 10 Then
                    objet = "S" & Format(barre, "0000")
                    If basse = "U" Then objet = objet & "^UDLR"
                    If basse = "D" Then objet = objet & "vUDLR"
                    If basse = "R" Then objet = objet & ">UDLR"
                    If basse = "L" Then objet = objet & "<UDLR"
                    objet = objet & objet_t
                ElseIf (basse = "R" Or basse = "L") And (prof_y > 10 Or arc < -10) Then
                    If prof_y > 10 Then
                        objet = "S" & Format(barre, "0000") & c & "S" & Format(profil / 2 + 30, "0000") & a & objet_t
                    Else
                        objet = "S" & Format(barre - profil / 2 - 30, "0000") & a & objet_t
                    End If
                Else
                    objet = "S" & Format(barre, "0000")
                    If (prof_y > 10 Or prof_y < -10) Then
                        objet = objet & c
                    End If
                    If basse = "U" Then objet = objet & "+ Dlr"
                    If basse = "D" Then objet = objet & "+U lr"
                    If basse = "R" Then objet = objet & "+udL "
                    If basse = "L" Then objet = objet & "+ud R"
                    objet = objet & objet_t
                End If
            End If
        End If
        If family = "EL" And barre > 0 Then
            ' EL supports are fixed strings chosen by the digit in position 11; other digits leave
            ' objet unset.
            largeur = Val(Mid(KVar(0), 11, 1))
            If largeur = 1 Or largeur = 2 Then
                If largeur = 1 Then
                    a = "+U LR"
                Else
                    a = "+ DLR"
                End If
                objet = "Bcwh R0090R0090S0427" & a & "Bcwh S0207" & a
            ElseIf largeur = 3 Or largeur = 4 Then
                a = "+U LR"
                objet = "U0090Bcwh S0430" & a & "U0090Bcwh R0090R0090S0430" & a
            End If
        End If
        ' objet stays unassigned when no family rule applies.
        KVar = objet
    End Sub


    ''' <summary>
    ''' Returns standard dimension text for the reference in KVar, or an empty string. It gives l=
    ''' for standard straight lengths, a= and b= for the listed corner families (plus c= for TC),
    ''' and fixed values for some ER and EL references.
    ''' </summary>
    Public Sub KT__StdDims_()
        Dim db As String, a As String, b As String, lengthCode As String, objet As String, size As Short
        db = KVar
        KVar = ""
        objet = ""
        a = Mid(db, 1, 3)
        b = Mid(db, 8, 2)
        lengthCode = Mid(db, 11, 2)
        If (a = "KTA" Or a = "KTC") And b <> "" Then
            If b = "ET" Or b = "FT" Or b = "ED" Or b = "EB" Or b = "EH" Then
                ' And binds before Or: codes 40 and 20 apply to all listed families, and 15 only
                ' to ED. For example, KTA2500ET640 gives l=4000.
                If lengthCode = "40" Or lengthCode = "20" Or lengthCode = "15" And b = "ED" Then
                    objet = "l=" & lengthCode & "00"
                End If
            ElseIf (b = "LC" Or b = "FC" Or b = "LP" Or b = "FP") And Mid(lengthCode, 1, 1) = "A" Or b = "TC" Then
                ' P families use 300. C families take the size for their prefix, matching the i
                ' values of KTA_DirChgs_ with KTC one rating step up, e.g. KTA2500 and KTC3200
                ' both give 360.
                If Mid(b, 2, 1) = "P" Then
                    size = 300
                Else
                    a = Mid(db, 1, 7)
                    If a = "KTA0800" Or a = "KTC1000" Then
                        size = 275
                    ElseIf a = "KTA1000" Or a = "KTC1350" Then
                        size = 290
                    ElseIf a = "KTA1250" Or a = "KTC1600" Then
                        size = 300
                    ElseIf a = "KTA1600" Or a = "KTC2000" Then
                        size = 320
                    ElseIf a = "KTA2000" Or a = "KTC2500" Then
                        size = 340
                    ElseIf a = "KTA2500" Or a = "KTC3200" Then
                        size = 360
                    ElseIf a = "KTA3200" Or a = "KTC4000" Then
                        size = 400
                    ElseIf a = "KTA4000" Or a = "KTC5000" Then
                        size = 440
                    ElseIf a = "KTA5000" Or a = "KTC6300" Then
                        size = 548
                    End If
                End If
                If size > 0 Then
                    objet = "a=" & CStr(size) & ",b=" & CStr(size)
                    If b = "TC" Then objet = objet & ",c=" & CStr(size)
                End If
            ElseIf (b = "ER" And Mid(lengthCode, 1, 1) = "1") Or (b = "EL" And Mid(lengthCode, 1, 1) = "5") Then
                objet = "a=235"
                If b = "ER" Then
                    objet = objet & ",j=115,k=115"
                    ' ER adds j and k, and also l unless position 10 is 3.
                    If Mid(db, 10, 1) <> "3" Then
                        objet = objet & ",l=115"
                    End If
                End If
            End If
        End If
        KVar = objet
    End Sub
End Module
