Imports Autodesk.AutoCAD.Interop.Common

Module Cat_IT

    '=====================================================================================
    Sub IT__ProfileMax_()
        ' These are the largest values of the two dimensions listed in ITC_Profiles_; 59 belongs
        ' to the 630 profile.
        KVar = New Object() {140, 59}
    End Sub

    '=====================================================================================
    Sub ITC_Profiles_()
        ' Each entry is a triple of rating and two profile dimensions.
        KVar = New Object() {250, 140, 52, 400, 140, 52, 630, 140, 59}
    End Sub

    '=====================================================================================
    Sub ITC_Polarities_()
        Dim rating As Short
        ' KVar must be read before it is overwritten with the result; a non-Short input leaves rating
        ' at 0, so no 630 change is made.
        If VarType(KVar) = VariantType.Short Then rating = KVar
        KVar = New Object() {TRINPE, TRIN2PE}
        ' For the 630 profile the first polarity entry (4) becomes GRAYED.
        If rating = 630 Then KVar(0) = GRAYED
    End Sub

    '=====================================================================================
    Sub ITC_Options_()
        KVar = New Object() {IP42}
    End Sub

    '=====================================================================================
    Sub ITC_Caps_()
        KVar = New Object() {"Alim", "Straight", "DirChg", "TapOff", "Acc", "Line"}
    End Sub

    '=====================================================================================
    'Formato de NOME em "ITSM016E20A9H1WHME"
    '012345678901234567890
    '          1         2
    '         
    'Tipo: ITSM = Disj.Miniatura
    'Polo: 016 = Unip.
    '(outras opcoes: 250, 400, 630)
    'Abertura: E = 2 da janela.
    'Altura: 20 = 20mm
    'Caixa: A = MCB A9H  AZUL
    '       B = MCB A9H  CINZA
    '(outra opcao 1: NS = None standard)
    '(outra opcao 2: NT = None Trocado)
    'Config: W = Disj.Vertical com cabos para cima
    '           (outra opcao: X = Disj.Vertical com cabos para baixo)
    '        H = Disj.Horizontal com 3 cabos para entrada virados para esquer
    '(outras opcoes: C, B =  frente e verso (mais alto),
    '                S = pino central para pluggar nos espacos 8.8)

    '=====================================================================================
    Sub ITC_Alims_()
        Dim rating As Short

        ' The profile rating must be taken from KVar before the table replaces it.
        If VarType(KVar) = VariantType.Short Then rating = KVar

        ' Ten records of 12 fields each, matching the 12 passed to Modif.
        KVar = New Object() {1237, 2049S, 270, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                1237, 2050S, 270, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                1238, 4993S, 270, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                1238, 4994S, 270, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                1238, 5025S, 260, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                1238, 5026S, 260, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                1211, 513S, 270, 0, 0, 0, 0, 0, 80, 0, 0, 1S,
                1211, 514S, 270, 0, 0, 0, 0, 0, 80, 0, 0, 1S,
                1220, 3596S, 0, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                1220, 3595S, 0, 0, 0, 0, 0, 0, 0, 0, 0, 1S}

        Modif(KVar, 1, 12)

        If rating = 630 Then
            Modif(4992S, -1S, 0)
        End If
        'oY entre-X dentro do rele' para entrada horizontal:
        Modif(512S, -1S, 0)

    End Sub

    '=====================================================================================
    Sub ITC_Straights_()
        KVar = New Object() {1020, 8723S, 3000, 1200, 0, 0, 600, 2990, 4096S}
    End Sub

    '=====================================================================================
    Sub ITC_DirChgs_()
        Dim rating As Short

        If VarType(KVar) = VariantType.Short Then rating = KVar

        ' Four records of 15 fields; the 1112 records carry a third 280 leg and the 1111 records
        ' two.
        KVar = New Object() {1111, 10821S, 280, 0, 0, 280, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                1111, 10790S, 280, 0, 0, 280, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
                1112, 11339S, 280, 0, 0, 280, 0, 0, 280, 0, 0, 0, 0, 0, 1S,
                1112, 11308S, 280, 0, 0, 280, 0, 0, 280, 0, 0, 0, 0, 0, 1S}
        Modif(KVar, 1, 15)
        If rating < 630 Then Modif(11264S, -1S, 0)
        'oscala em falta:
        Modif(11264S, -1S, 0)
    End Sub

    '=====================================================================================
    Sub ITC_Tapoffs_()
        'sem cabos:
        KVar = New Object() {1374, 18468S, 42, 0, 2048S, "ITSM000E42EB1E", "IT_t63", 63, "", 0,
                1374, 18532S, 42, 0, 2048S, "ITSM000E42EB2E", "IT_t128", 63, "", 0,
                1374, 18564S, 42, 0, 2048S, "ITSM000E42EB3E", "IT_t128", 128, "", 0,
                1375, 31812S, 42, 0, 2048S, "ITSM000E42EB1E", "IT_t63", 63, "", 0,
                1375, 31844S, 42, 0, 2048S, "ITSM000E42EB2E", "IT_t128", 63, "", 0,
                1375, 31876S, 42, 0, 2048S, "ITSM000E42EB3E", "IT_t128", 128, "", 0, 'com cabos, menor altura:
                1380, 18982S, 20, 0, 2048S, "ITSM016E20A9N1WHE", "IT_t63ps", 63, "MCB A9 N", 0, "ITSM016E20A9N1WHME", "IT_t63ps", 63, "MCB A9 N", 0,
                1380, 18982S, 42, 0, 2048S, "ITSM016E42A9N1WHE", "IT_t63ps", 63, "MCB A9 N", 0, "ITSM016E42A9N1WHME", "IT_t63ps", 63, "MCB A9 N", 0,
                1380, 19014S, 20, 0, 2048S, "ITSM025E20A9N1WHE", "IT_t63ps", 63, "MCB A9 N", 0, "ITSM025E20A9N1WHME", "IT_t63ps", 63, "MCB A9 N", 0,
                1380, 19014S, 42, 0, 2048S, "ITSM025E42A9N1WHE", "IT_t63ps", 63, "MCB A9 N", 0, "ITSM025E42A9N1WHME", "IT_t63ps", 63, "MCB A9 N", 0,
                1380, 19046S, 20, 0, 2048S, "ITSM032E20A9N1WHE", "IT_t63ps", 63, "MCB A9 N", 0, "ITSM032E20A9N1WHME", "IT_t63ps", 63, "MCB A9 N", 0,
                1380, 19046S, 42, 0, 2048S, "ITSM032E42A9N1WHE", "IT_t63ps", 63, "MCB A9 N", 0, "ITSM032E42A9N1WHME", "IT_t63ps", 63, "MCB A9 N", 0,
                1380, 19078S, 20, 0, 2048S, "ITSM063E20A9H1WHE", "IT_t63ps", 63, "MCB A9 H", 0, "ITSM063E20A9H1WHME", "IT_t63ps", 63, "MCB A9 H", 0,
                1380, 19078S, 42, 0, 2048S, "ITSM063E42A9H1WHE", "IT_t63ps", 63, "MCB A9 H", 0, "ITSM063E42A9H1WHME", "IT_t63ps", 63, "MCB A9 H", 0,
                1381, 32420S, 20, 0, 2048S, "ITSM425E20A9N3WHME", "IT_t128ws", 128, "MCB A9 N", 0,
                1381, 32420S, 42, 0, 2048S, "ITSM425E42A9N3WHME", "IT_t128ws", 128, "MCB A9 N", 0,
                1381, 32452S, 20, 0, 2048S, "ITSM432E20A9N3WHME", "IT_t128ws", 128, "MCB A9 N", 0,
                1381, 32452S, 42, 0, 2048S, "ITSM432E42A9N3WHME", "IT_t128ws", 128, "MCB A9 N", 0, 'Derivacao trifasica
                1372, 31236S, 20, 0, 2048S, "ITSM000E20EBE", "IT_t63e", 63, "", 0,
                1372, 31236S, 42, 0, 2048S, "ITSM000E42EBE", "IT_t63e", 63, "", 0}
        ' Tapoff rows are built from 5-field groups: a header (two codes, height, 0, 2048S), then
        ' one or two item groups (reference, block, amperage, label, 0). The 1380 rows carry a
        ' second group with the ...ME reference, so rows differ in length; 5 is the group size.
        Modif(KVar, 1, 5)

        'oSimulacao de ub.int.desl275:
        Modif(18944S, -1S, 0)
        Modif(32256S, -1S, 0)

        'oIT tapoff trifasic ponto de culpa:
        Modif(31232S, -1S, 0)

    End Sub


    '=====================================================================================
    Sub ITC_Accs_()
        KVar = New Object() {20993S, 1411, 0, 0, "ITSC???S??JKE", "IT_joint", 0, 0, 0, 1024S}
        ' Field 5 is the block name. It is changed to IT_joint20 when CurrentRun(4) is not IP42, the
        ' same test that gives height 20 in IT__FinishRef_.
        Modif(KVar, 0, 10)
        'oMudanca provisoria usando IT_joint20 ate' ao desenvolvimento
        'oconjunto final de acessorios multibitola:
        If CurrentRun(4) <> IP42 Then Modif(20993S, "IT_joint20", 5)

    End Sub

    '=====================================================================================
    'Codigos de Refs:
    '012345678901234567890123
    '          1         2
    '
    'Alimen.: Tipo: Code+Blank +La+Ri+Pol+status+rating+cabos+???+B
    'ITSC???S??STllE0500E
    '
    'Saidas. Tipo: Code   +codigo+ptl principal+  +space+Rating(EM+com cabos?+0=nao)+Voltagem+E
    'ITSC???S??EIE0630E
    'ITSC???S??BO0500E

    Sub IT__Refs_()
        ' Each entry is a triple of code, 0 and reference template. IT__FinishRef_ fills the "?"
        ' positions, "?!" forces the promoted rating, and "ll" takes the feeder suffix.
        KVar = New Object() {8704S, 0, "ITSC???S??STllE", 10784S, 0, "ITSC???S??EIE", 10816S, 0, "ITSC???S??EOE",
               11296S, 0, "ITSC???S??TAE", 11328S, 0, "ITSC???S??TBE",
               513S, 0, "ITSC???S??FO0530E", 514S, 0, "ITSC???S??FI0530E",
               2049S, 0, "ITSC???S??BO0500E", 2050S, 0, "ITSC???S??BI0500E",
               4993S, 0, "ITSC???S??BONFM1E", 4994S, 0, "ITSC???S??BINFM1E",
               5025S, 0, "ITSC???S??BONNM1E", 5026S, 0, "ITSC???S??BINNM1E",
               3595S, 0, "ITSC?!GS??COE", 3596S, 0, "ITSC?!GS??CIE"}
    End Sub

    '=====================================================================================
    Sub IT__FinishRef_()
        'oTrata do preenchimento de interrogacoes restantes:
        'ATT: Se for mudar o ? do Rating para o amperage 1200,
        ' na reconstrucao do straight RIGIDO 1200mm, tera' que
        'fazer o "CASE32256" antes do "CASE8704" para que o amperage 1200
        'seja recalculado, pois a rotina CASE8704 nao e's executada
        'na insercao do rele para que o H possa ser trocado por B.

        Dim Ref0, Tx As String
        Dim params, value, extra As Object
        Dim length, Pol, Cabos1, Sbar1, stock As Short

        ' KVar carries the template in and the finished code out. KVar2 holds the parameter list
        ' searched by FindParam and is set back to it at the end.
        Ref0 = KVar
        params = KVar2
        KVar = ""

        Cabos1 = CurrentRun(2)
        Pol = CurrentRun(3)

        If GetProp(CurrentRun(0), "STOCK", value) Then
            stock = value
        Else
            stock = 0
        End If

        Tx = Mid(Ref0, 5, 2)
        'oTratar do rating (so' tem significado nos casos do ADAP-SU):
        If stock = 1 Then Sbar1 = 1 Else Sbar1 = 0
        ' Only the first two "?" are replaced, and by three digits, so the code grows by one
        ' character and the third "?" moves to position 8. Every later offset refers to this
        ' expanded code: "ITSC???S??STllE" with rating 250 becomes "ITSC250?S??STllE". The offsets
        ' hold only while the rating has three digits.
        If Tx = "??" Then Ref0 = Left(Ref0, 4) + TxtRating(Sbar1) + Mid(Ref0, 7)

        ' "?!" marks templates that always take the promoted rating. With a 250 run,
        ' "ITSC?!GS??COE" becomes "ITSC400GS??COE", whose position 8 already holds G, so the E/G
        ' step skips it.
        If Tx = "?!" Then Ref0 = Left(Ref0, 4) + TxtRating(1) + Mid(Ref0, 7)

        'oTratar do bus ad-hoc:
        If Mid(Ref0, 5, 3) = "630" Then Pol = TRIN2PE

        'otratar do E/G:
        If Mid(Ref0, 8, 1) = "?" Then
            If Pol = TRIN2PE Then Tx = "G" Else Tx = "E"
            Ref0 = Left(Ref0, 7) + Tx + Mid(Ref0, 9)
        End If
        'otratar do altura:
        If Mid(Ref0, 10, 2) = "??" Then
            If CurrentRun(4) = IP42 Then
                Tx = "42"
            Else
                Tx = "20"
            End If
            Ref0 = Left(Ref0, 9) + Tx + Mid(Ref0, 12)
        End If

        'oTratar acrescimos para alimentadores:
        If Mid(Ref0, 14, 2) = "ll" And FindParam(200, params, value, extra) Then
            length = value
            If FindParam(201, params, value, extra) Then Cabos1 = value Else Cabos1 = 0
            If FindParam(202, params, value, extra) Then Sbar1 = value Else Sbar1 = 0

            'oDefinicao da via principal:
            Tx = Format(length + Cabos1 + Sbar1, "0000")
            If Sbar1 > 0 Then
                Tx = Tx + "S" + Format(length, "0000") + "B" + Format(Cabos1, "0000") + "S" + Format(Sbar1, "0000")
            ElseIf Cabos1 > 0 Then
                Tx = Tx + "S" + Format(length, "0000") + "B" + Format(Cabos1, "0000")
            Else
                'oVer 1o. se ha ' reducao de parafuso:
                If length >= 600 And length < 3000 And length <> 1200 And FindParam(208, params, value, extra) Then
                    If length < 1200 Then Tx = "A" Else Tx = "B"
                    Ref0 = Left(Ref0, 9) + "42" + Mid(Ref0, 12)
                End If
            End If

            Ref0 = Left(Ref0, 13) + Tx + Mid(Ref0, 16)
        End If

        KVar = Ref0
        KVar2 = params

    End Sub

    '=====================================================================================
    Sub IT__FinishDim_()


    End Sub

    '=====================================================================================
    Private Function TxtRating(ByRef k As Short) As String
        Dim rating As Short

        rating = CurrentRun(2)
        'ATT: Mudar isto logo que a IT integrar
        'o alim simplificado de 4000mm:
        'Obs:Cuidado com o Cat_AC, que tambem tem
        'uma rotina que faz o cancelamento automatico do alim.simplificado
        'quando codigo=2!

        If (k = 1) And (rating = 250) Then rating = 400

        TxtRating = Format(rating, "000")
    End Function

    'oRotinas Gerais de Desenho 3D:
    '===========================================================================
    Sub IT_Begin3D(ByRef retract As Short, ByRef height As Short, ByRef begin As Boolean)
        Dim BR As AcadBlockReference

        'Segmento localizado:
        If begin Then
            Insert("devsnap1", PT000, 30.0, 180.0)
        Else
            Insert("devsnap2", PT000, 30.0, 180.0)
        End If
        BR = Insert("IT_ending", PT000, 1.0, 0.0)
        Call ExplodeStretch(BR, True, False, "0")
        ' Retraction and height are read from KVar and KVar2(1) right after ExplodeStretch, before
        ' another call can overwrite these globals.
        retract = KVar
        height = KVar2(1)

        'oRealinhamento das coordenadas X locais:
        Call UCS("TRANSX", retract)

    End Sub

    '=====================================================================================
    Sub IT_End3D()
        Dim BR As AcadBlockReference

        BR = Insert("IT_ending", PT000, 1.0, 180.0)
        Call ExplodeStretch(BR, True, True, "0")
        Call Insert("devsnap2", PT000, 30.0, 0.0)

    End Sub

    '=====================================================================================
    '=====================================================================================
    Sub IT__Straight3D_()
        Dim Vars, value, extra As Object
        Dim Pt(2) As Double
        Dim code, retract, height, length As Short
        Dim Pa As Integer

        Vars = KVar
        code = Vars(0)

        Call IT_Begin3D(retract, height, True)

        'obtem o comprimento:
        Call FindParam(200, Vars, value, extra)
        length = value

        'oCorpo da barra:
        If (code And 32256) = 8704 Then
            Call UCS("PUSH+TRANSX", 20)
            ' Example: length 3000 and retraction 40 give a 2920 main profile and a 2880 TR
            ' profile, drawn offset 20 along X.
            Call InsertProfile((length - retract) - retract - 40, True, "TR")
            Call UCS("POP")
        End If
        'oRealinhamento das coordenadas X locais:
        Call InsertProfile((length - retract) - retract, False, "")
        Call UCS("TRANSX", retract)

        'oMandar BLOCOS para os Busbars se Rigidos:
        If (code And 32256) = 8704 Then
            Call UCS("PUSH+ROTX", , -90, 0)
            Pt(0) = -300 : Pt(2) = 0

            ' Plug height is 26 for ratings below 630 and 29.5 otherwise.
            If CurrentRun(2) < 630 Then
                Pt(1) = 26.0
            Else
                Pt(1) = 29.5
            End If

            ' Plug blocks go every 600, starting 300 in, along negative X after the -90 rotation,
            ' with at most nine. For length 3000 they land at 300, 900, …, 2700: five blocks,
            ' stopping once less than 300 would remain.
            For Pa = 1 To 9
                Call Insert("plugsnap", Pt, 20.0, 90.0)
                Pt(0) -= 600
                If length + Pt(0) < 300 Then Exit For
            Next
            Call UCS("POP")
        End If

        Call IT_End3D()

    End Sub

    '=====================================================================================
    Sub IT__Elbow3D_()
        Dim Vars, path As Object
        Dim height, retr, pathIdx, section As Short

        Vars = KVar
        section = Vars(0) And 32256

        'oObtencao do valor max. de altura para todo o desenvolvimento:
        Call IT_Begin3D(retr, height, True)

        ' This PUSH is restored by "POP+PUSH" before the complementary profile and dropped by
        ' "FORGET" at the end, so the UCS stack stays balanced on both paths.
        Call UCS("PUSH")

        'oInsercao dos perfis Princ/inferior:
        pathIdx = 1
        path = GetPathFromParams(Vars, retr, retr, pathIdx)
        Call InsertProfile(path, False, "")
        Call UCS("TRANSX", retr)

        Call IT_End3D()


        ' Only 11264 (after the 32256 mask) draws a second profile, using path index 2 and its own
        ' end pieces.
        If section = 11264 Then
            'oInsercao do perfil Complementar:
            Call UCS("POP+PUSH")
            pathIdx = 2
            path = GetPathFromParams(Vars, retr, retr, pathIdx)
            Call InsertProfile(path, False, "")
            Call UCS("TRANSX", retr)

            Call IT_End3D()

        End If

        Call UCS("FORGET")

    End Sub

    '=====================================================================================
    Sub IT__Alim3D_()
        Dim Vars As Object
        Dim TpAlim, Lad, Tip, length, height, retract As Short
        Dim blockName As String
        Dim BR As AcadBlockReference
        Dim BarL(2), Dist(2) As Short
        Dim rating As Short
        Dim value, extra As Object
        Dim pushed As Boolean

        Vars = KVar
        ' The code packs three fields: bits 9–14 (mask 32256) give TpAlim, bits 0–4 (mask 31) Tip,
        ' and bits 5–8 (mask 480) Lad.
        TpAlim = Vars(0) And 32256
        Tip = Vars(0) And 31
        Lad = Vars(0) And 480
        rating = CurrentRun(2)
        If FindParam(200, Vars, value, extra) Then length = value Else length = 0

        ' Only types 512, 2048/4608 and 3584 are drawn; any other type exits before anything is
        ' inserted or the UCS changes. Only type 512 sets BarL.
        Select Case TpAlim
            Case 512
                'Definir parametros de corte / g&g:
                BarL(0) = 10 : BarL(1) = 355 : BarL(2) = 200
                Dist(0) = 140 : Dist(1) = 5
                If rating < 630 Then Dist(2) = 25 Else Dist(2) = 32
                ' For type 512, length grows by 5 here and loses BarL(0) = 10 below, a net -5;
                ' Dist(0) becomes 135.
                length += BarL(0) / 2
                Dist(0) -= BarL(0) / 2

            Case 2048, 4608
                blockName = "IT_cbl"
                If rating < 630 Then
                    blockName += "400"
                Else
                    blockName += "630"
                End If
                ' Example: rating 400 with a Lad bit set gives "IT_cbl400b".
                If Lad Then blockName += "b"

            Case 3584
                If Tip = 11 Then
                    blockName = "IT_closeL"
                Else
                    blockName = "IT_closeR"
                End If
                If CurrentRun(4) <> IP42 Then blockName += "20"

            Case Else
                Exit Sub

        End Select

        ' pushed records the extra PUSH made on the Tip = 1 paths, so the matching POP at the
        ' end runs exactly once.
        pushed = False

        If Tip <> 1 Then

            If length > 0 Then
                Call IT_Begin3D(retract, height, True)
                length -= BarL(0)

                ' The profile is drawn only when it is longer than the end piece's retraction.
                If length > retract Then Call InsertProfile(length - retract, False, "")
                If BarL(0) > 0 Then
                    Call UCS("TRANSX", BarL(0))
                End If

            Else
                Call Insert("devsnap1", PT000, 30.0, 180.0)
            End If

        Else

            If length > 0 Then
                If TpAlim = 512 Then
                    Call UCS("TRANSX", length)
                End If
                Call UCS("PUSH+ROTZ", , 180, 0)
                Call IT_Begin3D(retract, height, False)
                Call UCS("POP")

                'oMove pra extremo da primeira barra do alimentador:
                Call UCS("PUSH+TRANSX", -length)
                pushed = True
                length -= BarL(0)

                'oRedesenho da condicao inicial (indevida):
                If length > retract Then
                    Call UCS("PUSH")
                    If BarL(0) > 0 Then
                        Call UCS("TRANSX", BarL(0))
                    End If
                    Call InsertProfile(length - retract, False, "")
                    Call UCS("POP")
                End If

            Else
                Call UCS("PUSH")

                'oMove pra extremo da primeira barra do alimentador:
                pushed = True

                Call Insert("devsnap2", PT000, 30.0, 0.0)

            End If
            Call UCS("ROTZ", , 180, 0)
        End If

        'oBarra da esquerda se houver:
        If BarL(1) Then
            If Tip = 1 Then
                Call UCS("PUSH+ROTX", , 180)
            End If
            Call MakeBars(Vars, BarL, Dist, 0)
            If Tip = 1 Then
                Call UCS("POP")
            End If

        End If

        ' For type 512 blockName is never assigned. Nothing compares equal to "" in VB, so no block is
        ' inserted.
        If blockName <> "" Then

            BR = Insert(blockName, PT000, 1.0, 0.0)
            If TpAlim = 3584 Then
                Call ExplodeStretch(BR, True, True, "0")
            End If

        End If

        If pushed Then
            Call UCS("POP")
        End If


    End Sub

    '=====================================================================================
    Sub IT__Insert3D_()
        Call Dev_3D.Insert3D()

    End Sub

    '=====================================================================================
    Sub IT__TapOff3D_()
        Call Dev_3D.Insert3D()
    End Sub

    '=====================================================================================
    Sub IT__FinishDev_()
        Dim Elbow(2) As Double
        Dim K As Short

        K = KVar(0)


    End Sub

    '=====================================================================================
    Sub IT__StdDims_()
        'Ver botoes permitidos (Vars) e extracao de valores p/ retornar em kvar:
        Dim Ref0, Tx, kind, lenDigits, St As String


        Ref0 = KVar
        KVar = ""
        St = ""

        Tx = Mid(Ref0, 1, 4)
        kind = Mid(Ref0, 12, 2)
        lenDigits = Mid(Ref0, 14, 2)

        ' Offsets refer to the expanded finished code: "ITSC250ES42ST..." has "ST" at 12–13 and
        ' the length digits at 14–15. Example: "30" gives "l=3000".
        If Tx = "ITSC" And (kind <> "") Then
            If kind = "ST" Then

                'oEtiqueta de comprimento comp.30cm ou 18cm ou 12cm:
                If (lenDigits = "30") Or (lenDigits = "18") Or (lenDigits = "12") Then
                    St = "l=" & lenDigits & "00"

                End If

            ElseIf kind = "EI" Or kind = "EO" Or kind = "TA" Or kind = "TB" Then

                ' The fixed 280 matches the leg values in ITC_DirChgs_; TA and TB add a third leg
                ' c.
                Dim leg As Short = 280

                'Parametro com os afastamentos:
                If leg > 0 Then
                    St = "a=" & leg & ",b=" & leg
                    If kind = "TA" Or kind = "TB" Then St += ",c=" & leg
                End If

            End If
        End If

        KVar = St

    End Sub
End Module
