' Loads numbered message texts for one language from a text file and uses them to relabel AutoCAD
' menus, toolbars and Windows Forms controls whose captions start with "MSG". LoadLanguage fills
' two parallel module arrays, and GetMsg searches them, loading them first if they are still
' empty. TranslateMenu and TranslateToolbar store each item's message number in a nine-character
' "_MSG" suffix on its tag string, so the item can be relabelled again after its caption is
' replaced. ModifyCapItem finds the matching menu and toolbar items through GetMenuItem and
' GetToolbarItem, which strip that suffix, and enables, checks or renames them together.
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common

Module Language

    Private Const NBMSG As Short = 700

    ''' <summary>
    ''' Parallel arrays with NBMSG+1 slots: numMessages(i) is the message number whose text is
    ''' Messages(i). Loading fills at most slots 0 to NBMSG-1.
    ''' </summary>
    Private numMessages(NBMSG) As Short
    Private Messages(NBMSG) As String

    ''' <summary>
    ''' code is ByRef, so when it is 0 the caller's variable also receives the configured language
    ''' code.
    ''' </summary>
    Public Sub LoadLanguage(ByRef code As Short)

        Dim file, fname As String
        Dim I, J, msgNum As Short
        Dim mnu As AcadPopupMenu
        Dim Toolbars As AcadToolbars
        Dim Toolbar As AcadToolbar

        If code = 0 Then code = Val(GetParam("GaltaZo.CFG", "Preferences", "Language"))

        file = Dir(CanCADdir & "CNC_" & Format(code, "000") & ".txt") '*** open language file
        If file = "" Then
            ' Falls back to code 44, and the guard stops endless recursion when that file is also
            ' missing.
            If code <> 44 Then LoadLanguage(44)  'default language is ENGLISH
            Exit Sub
        End If

        For I = 0 To NBMSG '*** reset buffers
            numMessages(I) = 0
            Messages(I) = ""
        Next
        ' "?" marks the buffers as loaded so GetMsg does not reload them. The first parsed line
        ' overwrites it.
        Messages(0) = "?"

        FileOpen(1, CanCADdir & file, OpenMode.Input)
        I = 0
        Do While Not EOF(1)
            fname = LineInput(1)
            ' A line counts only as "number=text" with "=" among the first six characters and
            ' after at least one character. For example, "15=help.chm" gives J=3, msgNum 15 and
            ' text "help.chm"; all other lines are skipped.
            J = InStr(1, Left(fname, 6), "=")
            If J > 1 Then
                msgNum = Val(Left(fname, J - 1))
                ' Entries are stored in file order, not by number, so GetMsg searches linearly.
                ' Lines after the 700th stored entry are dropped.
                If msgNum >= 0 And I < NBMSG Then
                    numMessages(I) = msgNum
                    Messages(I) = Mid(fname, J + 1)
                    I = I + 1
                End If
            End If
        Loop
        FileClose(1)

        ' Dir returns only the name, e.g. "CNC_044.txt", whose characters 5 to 7 give "044". A
        ' fallback language is therefore what gets saved.
        fname = Mid(file, 5, 3)
        SaveParam("GaltaZo.CFG", "Preferences", "Language", fname)

        ' If the menu lookup fails, mnu stays Nothing and all menu work is skipped.
        On Error Resume Next
        mnu = CanCADmg.Menus.Item(0)
        On Error GoTo 0

        If Not mnu Is Nothing Then

            TranslateMenu(mnu)

            file = "DSBL"
            ' Message 15 holds the help file name. The help items are enabled only if that file
            ' exists and is not empty.
            fname = CanCADdir & GetMsg(15) 'help file
            If Dir(fname) <> "" Then
                If FileLen(fname) > 0 Then file = "ENBL"
            End If
            ModifyCapItem("Help", file) 'menu items
            ModifyCapItem("HelpInd", file)
            ModifyCapItem("HelpTut", file)

        End If

        On Error Resume Next
        Toolbars = CanCADmg.Toolbars
        On Error GoTo 0
        If Toolbars Is Nothing Then Exit Sub

        For Each Toolbar In Toolbars
            TranslateToolbar(Toolbar)
        Next

    End Sub

    ''' <summary>
    ''' Returns the trimmed text of the first slot holding num, or "" when there is none. Unused
    ''' slots carry number 0 with empty text.
    ''' </summary>
    Public Function GetMsg(ByVal num As Short) As String
        GetMsg = ""
        If Messages(0) = "" Then LoadLanguage(0)
        Dim I As Short = 0
        Do
            If numMessages(I) = num Then Exit Do
            I = I + 1
        Loop While I <= NBMSG
        If I < NBMSG Then
            GetMsg = Messages(I)
        End If
        GetMsg = Trim(GetMsg)
    End Function

    Public Sub TranslateMenu(ByRef popup As AcadPopupMenu)

        Dim num As Short
        Dim amnu As AcadPopupMenuItem
        Dim fname, macro As String

        ' On the first pass, label "MSG123" appends "_MSG00123" to the tag. Later passes read 123
        ' back from the tag, so the label can be replaced on every language change.
        For Each amnu In popup
            num = -1
            fname = Right(amnu.TagString, 9)
            If Left(fname, 4) <> "_MSG" Then
                fname = amnu.Label
                If Left(fname, 3) = "MSG" Then
                    num = Val(Mid(fname, 4))
                    If num > 999 Then num = 999 'no more than 3 digits
                    ' The macro is read before the tag changes and written back afterwards.
                    macro = amnu.Macro
                    amnu.TagString = amnu.TagString & "_MSG" & Format(num, "00000")
                    If macro <> "" Then amnu.Macro = macro
                End If
            Else
                num = Val(Mid(fname, 5))
            End If
            If num >= 0 Then
                fname = GetMsg(num)
                ' Missing text gives a label like " MSG123", with a leading space.
                If fname = "" Then fname = " MSG" & Format(num, "000")
                If amnu.Label <> fname Then amnu.Label = fname
            End If
            If amnu.Type = AcMenuItemType.acMenuSubMenu Then
                TranslateMenu(amnu.SubMenu)
            End If
        Next

    End Sub

    ''' <summary>
    ''' With toolbar name "MSG12" and item "MSG345", the item tag gets the suffix "_MSG12345": two
    ''' digits of toolbar number, then three of message number.
    ''' </summary>
    Public Sub TranslateToolbar(ByRef tb As AcadToolbar)

        Dim tbi As AcadToolbarItem
        Dim num, tbNum As Short
        Dim fname, macro As String

        tbNum = 0
        fname = tb.Name
        If Left(fname, 3) = "MSG" Then
            tbNum = Val(Mid(fname, 4))
            If tbNum > 99 Then tbNum = 99
        End If

        For Each tbi In tb
            num = -1
            fname = Right(tbi.TagString, 9)
            If Left(fname, 4) <> "_MSG" Then
                fname = tbi.Name
                If Left(fname, 3) = "MSG" Then
                    num = Val(Mid(fname, 4))
                    If num > 999 Then num = 999 'no more than 3 digits
                    macro = tbi.Macro
                    tbi.TagString = tbi.TagString & "_MSG" & Format(tbNum, "00") & Format(num, "000")
                    If macro <> "" Then tbi.Macro = macro
                End If
            Else
                ' Once the toolbar title has been translated it no longer starts with MSG. tbNum
                ' is then recovered from characters 5 and 6 of the first tagged item's suffix.
                If tbNum = 0 Then tbNum = Val(Mid(fname, 5, 2))
                num = Val(Mid(fname, 7))
            End If
            If num >= 0 Then
                fname = GetMsg(num)
                If fname = "" Then fname = " MSG" & Format(num, "000")
                If tbi.Name <> fname Then
                    ' If the rename is rejected, it is retried with a leading space.
                    On Error Resume Next
                    tbi.Name = fname
                    If Err.Number <> 0 Then tbi.Name = " " & fname
                    On Error GoTo 0
                End If
            End If
            If tbi.Type = AcToolbarItemType.acToolbarFlyout Then
                TranslateToolbar(tbi.Flyout)
            End If
        Next

        ' A tbNum of 0 leaves the toolbar title unchanged.
        If tbNum > 0 Then
            fname = GetMsg(tbNum)
            If fname = "" Then fname = " MSG" & Format(tbNum, "00")
            If tb.Name <> fname Then tb.Name = fname
        End If

    End Sub

    ''' <summary>
    ''' obj is late-bound. Its text is replaced only when it starts with MSG and the message exists.
    ''' The number is not stored, so later language changes leave this text as it is.
    ''' </summary>
    Public Sub Translate(ByRef obj As Object)

        Dim I As Short
        Dim fname As String
        Dim ctrls As Windows.Forms.Control.ControlCollection
        Dim ctrl As Windows.Forms.Control
        Dim tabc As Windows.Forms.TabControl
        Dim page As Windows.Forms.TabPage

        ' Objects without a Text property leave fname Nothing, and Left then yields "", so they
        ' are skipped.
        On Error Resume Next
        fname = obj.Text
        On Error GoTo 0
        If Left(fname, 3) = "MSG" Then
            I = Val(Mid(fname, 4))
            fname = GetMsg(I)
            If fname <> "" Then
                obj.Text = fname
            End If
        End If

        On Error Resume Next
        ctrls = obj.Controls
        On Error GoTo 0
        If Not ctrls Is Nothing Then
            For Each ctrl In ctrls
                Translate(ctrl)
                On Error Resume Next
                ' For controls that are not tab controls the cast fails and the error is ignored.
                ' Tab pages are reached through this cast.
                tabc = ctrl
                On Error GoTo 0
                If Not tabc Is Nothing Then
                    For Each page In tabc.TabPages
                        Translate(page)
                    Next
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' cap names the menu item tagged "ID_"+cap and toolbar items tagged "TB_"+cap. modif is ENBL,
    ''' DSBL, CHK or UNCHK; any other string becomes the new caption.
    ''' </summary>
    Public Sub ModifyCapItem(ByVal cap As String, ByVal modif As String)

        Dim popup As AcadPopupMenu
        Dim item As AcadPopupMenuItem
        Dim bmps(2) As String
        Dim Toolbars As AcadToolbars
        Dim Toolbar As AcadToolbar
        Dim tbitem As AcadToolbarItem
        Dim I As Short

        On Error Resume Next
        popup = CanCADmg.Menus.Item(0)
        On Error GoTo 0
        If Not popup Is Nothing Then
            item = GetMenuItem(popup, "ID_" & cap)
            If Not item Is Nothing Then
                Select Case modif
                    Case "ENBL"
                        item.Enable = True
                    Case "DSBL"
                        item.Enable = False
                    Case "CHK"
                        item.Check = True
                    Case "UNCHK"
                        item.Check = False
                    Case Else
                        item.Label = modif
                End Select
            End If
        End If

        On Error Resume Next
        Toolbars = CanCADmg.Toolbars
        On Error GoTo 0
        If Toolbars Is Nothing Then Exit Sub

        ' Every toolbar is searched, but in each one only the first matching item is changed.
        For Each Toolbar In Toolbars
            tbitem = GetToolbarItem(Toolbar, "TB_" & cap)
            If Not tbitem Is Nothing Then
                Select Case modif
                    Case "ENBL", "DSBL"
                        ' The small and large bitmap names mark the disabled state with a trailing
                        ' "D", e.g. "HELP" becomes "HELPD" and back again. A name already in the
                        ' wanted state is left unchanged.
                        tbitem.GetBitmaps(bmps(0), bmps(1))
                        For I = 0 To 1
                            If Right(bmps(I), 1) = "D" And modif = "ENBL" Then _
                                bmps(I) = Left(bmps(I), Len(bmps(I)) - 1)
                            If Right(bmps(I), 1) <> "D" And modif = "DSBL" Then _
                                bmps(I) = bmps(I) & "D"
                        Next
                        ' Errors from SetBitmaps, such as a missing bitmap, are ignored and the
                        ' old bitmaps remain.
                        On Error Resume Next
                        tbitem.SetBitmaps(bmps(0), bmps(1))
                        On Error GoTo 0
                    Case "CHK", "UNCHK" 'no visual mark on bitmap
                    Case Else
                        tbitem.Name = modif
                End Select
            End If
        Next

    End Sub

    ''' <summary>
    ''' Searches depth-first through submenus and returns the first match or Nothing. The "_MSG"
    ''' suffix is stripped and "TB_" is mapped to "ID_" before comparing, so tags with either prefix
    ''' match.
    ''' </summary>
    Public Function GetMenuItem(ByRef popup As AcadPopupMenu, ByRef tag As String) As AcadPopupMenuItem

        Dim item, sitem As AcadPopupMenuItem
        Dim ntag As String

        For Each item In popup
            ntag = item.TagString
            If Left(Right(ntag, 9), 4) = "_MSG" Then ntag = Left(ntag, Len(ntag) - 9)
            If Left(ntag, 3) = "TB_" Then ntag = "ID_" & Mid(ntag, 4)
            If tag = ntag Then
                GetMenuItem = item
                Exit Function
            End If
            If item.Type = AcMenuItemType.acMenuSubMenu Then
                sitem = GetMenuItem(item.SubMenu, tag)
                If Not sitem Is Nothing Then
                    GetMenuItem = sitem
                    Exit Function
                End If
            End If
        Next

        GetMenuItem = Nothing
        Exit Function

    End Function

    ''' <summary>
    ''' Mirrors GetMenuItem, searching through flyouts and mapping "ID_" to "TB_" instead.
    ''' </summary>
    Public Function GetToolbarItem(ByRef tb As AcadToolbar, ByRef tag As String) As AcadToolbarItem

        Dim item, sitem As AcadToolbarItem
        Dim ntag As String

        For Each item In tb
            ntag = item.TagString
            If Left(Right(ntag, 9), 4) = "_MSG" Then ntag = Left(ntag, Len(ntag) - 9)
            If Left(ntag, 3) = "ID_" Then ntag = "TB_" & Mid(ntag, 4)
            If tag = ntag Then
                GetToolbarItem = item
                Exit Function
            End If
            If item.Type = AcToolbarItemType.acToolbarFlyout Then
                sitem = GetToolbarItem(item.Flyout, tag)
                If Not sitem Is Nothing Then
                    GetToolbarItem = sitem
                    Exit Function
                End If
            End If
        Next

        GetToolbarItem = Nothing
        Exit Function

    End Function

End Module
