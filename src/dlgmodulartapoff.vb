' A dialog for building a modular tap-off frame. The user picks the frame position, width and
' height, then, for each mounting position, a plate type and that plate's options. Each option
' lives in a property table whose entries are shown, hidden or selected. UpdateProp cascades these
' states from one choice to the choices that depend on it, SetCombo binds a property to a combo
' slot, and UpdateDisplay redraws all slots and saves the current position's choices as a
' "/name=value" string in configs. Switching position restores that position's saved string
' through SaveConfig. BtnOK checks the mix of breakers and sockets across all positions and
' returns the assembled strings through DlgVar.
Option Strict Off
Option Explicit On

Friend Class DlgModularTapOff
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Property tables indexed 0 to nbprops-1, with room for 21. Each is an Object array: name,
    ''' label, an unused 0, then one triplet per choice: value, display text and state. A state of
    ''' -1 means hidden, 0 means offered and 1 means selected.
    ''' </summary>
    Dim props(20) As Object
    Dim nbprops, nbplates, nbmaxplates As Short

    ''' <summary>
    ''' Saved settings string per Config position, indexed by the entry's offset in the Config table
    ''' divided by 3. The seven Config values sit at offsets 3 to 21, so they use slots 1 to 7.
    ''' </summary>
    Dim configs(10) As String
    ''' <summary>
    ''' Set while code assigns a combo's SelectedIndex, so the change handlers ignore that change
    ''' and do not cascade it back into UpdateProp.
    ''' </summary>
    Dim bRecurs As Boolean

    ''' <summary>
    ''' Every property must be loaded before any SetCombo or UpdateProp call, because both find
    ''' properties by name and silently do nothing for an unknown name.
    ''' </summary>
    Private Sub DlgModularTapOff_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The dialog result starts at 3. Only OK sets it to 1 and only Cancel sets it to 2, so any
        ' other way of closing leaves 3.
        DlgRet = 3
        Language.Translate(Me)
        Run.RunInCaption(Me)

        nbprops = 0
        ' Twenty properties are loaded, which fits the 21 slots of props. LoadProp ignores any
        ' call beyond that.
        LoadProp("FramePos", 2311, "front/bottom", 2312)
        LoadProp("FrameW", 2313, "270/423", 2314)
        LoadProp("FrameH", 2315, "single/double", 2316)
        LoadProp("Config", 2317, "top/front/front2/bottom/rear/rear2/acc", 2318)
        LoadProp("PlateType", 2321, "none/sockets/breaker/connectors/blank/cutout", 2322)
        LoadProp("SocketType", 2323, "panel/wander", 2324)
        LoadProp("SocketCutOut", 2325, "6585/90100/100107/25/32/40/50", 2326)
        LoadProp("Finish", 2327, "blank/noblank", 2328)
        LoadProp("NbOutputs", 2329, "1/2/3/4/5/6", 2330)
        LoadProp("Color", 2331, "9001/9003/6032/3001/1003/5005/9004", 2332)
        LoadProp("BreakerType", 2333, "acti9/nsxm", 2334)
        LoadProp("NbModules", 2335, "1/1.5/2/2.5/3/3.5/4/4.5/5/5.5/6/6.5/7/7.5/8/8.5/9/9.5" & _
                                       "/10/10.5/11/11.5/12/12.5/13/13.5/14/14.5/15/15.5/16/16" & _
                                       ".5/17/17.5/18/18.5/19/19.5/20/20.5/21", 2336)
        LoadProp("NbPoles", 2337, "3/4", 2338)
        LoadProp("RailBar", 2339, "1/2", 2340)
        LoadProp("Rail", 2341, "0/1/2/3", 2342)
        LoadProp("LED", 2343, "0/1", 2344)
        ' A message id of 0 turns these four into single-entry editable values, typed into a text
        ' box instead of chosen from a list.
        LoadProp("A", 2345, "", 0)
        LoadProp("B", 2346, "", 0)
        LoadProp("C", 2347, "", 0)
        LoadProp("D", 2348, "", 0)

        ' Each call selects the first value of its property, so the frame starts as front, 270 and
        ' single.
        SetCombo(1, "FramePos")
        SetCombo(2, "FrameW")
        SetCombo(3, "FrameH")
        ' Without a property name, slots 4 to 12 are all unbound, leaving them empty until
        ' UpdateProp("Config") binds the ones the plate type needs.
        SetCombo(4)

        SetCombo(13, "Config")
        UpdateProp("Config")

        UpdateDisplay()
    End Sub

    ''' <summary>
    ''' Builds one property table from a "/"-separated value list and a matching "/"-separated text
    ''' message. For example, "front/bottom" gives {name, label, 0, "front", text1, 0, "bottom",
    ''' text2, 0}, with an upper bound of 8.
    ''' </summary>
    Private Sub LoadProp(ByVal propname As String, ByVal msgprop As Short, ByVal propvalues As String, ByVal msgvalues As Short)
        Dim n As Short
        Dim p As String
        Dim values() As String, txt() As String

        If nbprops <> props.Count Then
            values = propvalues.Split("/"c)
            txt = GetMsg(msgvalues).Split("/"c)

            ' The table has three header slots plus three slots per value, so it holds 3*(1+count)
            ' elements. An empty value list still yields one value, the empty string.
            Dim tmp(3 * (1 + values.Count) - 1) As Object
            tmp(0) = propname
            tmp(1) = GetMsg(msgprop)
            tmp(2) = 0
            For n = 1 To values.Count
                tmp(3 * n) = values(n - 1)
                If n <= txt.Count Then
                    p = txt(n - 1)
                Else
                    p = ""
                End If
                ' A missing or empty display text falls back to the value followed by "?", so the
                ' entry can still be seen in the combo.
                If p = "" Then
                    p = values(n - 1) & "?"
                End If
                ' "!Edit!" in the first display slot is the marker that SetProp, UpdateCombo and
                ' EdtProp_Leave all test to treat the property as free text.
                If msgvalues = 0 Then
                    p = "!Edit!"
                End If
                tmp(3 * n + 1) = p
                tmp(3 * n + 2) = 0
            Next
            props(nbprops) = tmp
            nbprops += 1
        End If
    End Sub

    ''' <summary>
    ''' Returns the stored array itself, not a copy, so SetProp and the other callers change the
    ''' shared table when they write into the result.
    ''' </summary>
    Private Function FindProp(ByVal propname As String) As Object
        Dim p As Object, n As Short
        For n = 0 To nbprops - 1
            p = props(n)
            If p(0) = propname Then
                FindProp = p
                Exit Function
            End If
        Next
        FindProp = Nothing
    End Function

    ''' <summary>
    ''' Returns the value of the first entry whose state is above 0. It returns "" when nothing is
    ''' selected or the property is unknown.
    ''' </summary>
    Private Function GetProp(ByVal propname As String) As String
        Dim prop As Object = FindProp(propname)
        Dim m As Short

        If prop IsNot Nothing Then
            For m = 3 To UBound(prop) Step 3
                If prop(m + 2) > 0 Then
                    GetProp = prop(m)
                    Exit Function
                End If
            Next
        End If

        GetProp = ""
    End Function

    ''' <summary>
    ''' v=1 selects value and clears any other selection. v=2 reveals value without changing its
    ''' selection. v=-1 hides value, which also drops its selection. "=" changes nothing and only
    ''' reports whether the property exists. "&lt;" and "&gt;" select the first or last offered
    ''' entry, but only when nothing is selected.
    ''' </summary>
    Private Function SetProp(ByVal propname As String, ByVal value As String, Optional ByVal v As Short = 1) As Boolean
        Dim prop As Object = FindProp(propname)
        Dim m, new_v, min_free, max_free, min_v As Short

        If prop Is Nothing Then
            Return False
        End If

        If value = "=" Then
            Return True
        End If

        ' The markers never match a stored value, so forcing v to 2 makes the loop leave every
        ' state as it is and only record the offered range.
        If value = "<" Or value = ">" Then
            v = 2
        End If

        min_free = -1
        max_free = -1
        min_v = -1

        ' An editable property has a single entry, so its value is overwritten with the new text,
        ' which the loop then matches and selects.
        If v = 1 And prop(4) = "!Edit!" Then
            prop(3) = value
        End If

        For m = 3 To UBound(prop) Step 3
            new_v = prop(m + 2)
            If prop(m) = value Then
                If v > 1 Then
                    If new_v < 0 Then
                        new_v = 0
                    End If
                Else
                    new_v = v
                End If
            ElseIf v = 1 And new_v = 1 Then
                new_v = 0
            End If
            prop(m + 2) = new_v
            If new_v = 0 Then
                If min_free < 0 Then
                    min_free = m
                End If
                max_free = m
            ElseIf min_v < 0 And new_v = 1 Then
                min_v = m
            End If
        Next

        ' For example, if Config had "top" selected and "top" was just hidden, no entry has state
        ' 1, so "<" picks the first entry with state 0.
        If min_v < 0 Then
            If value = "<" And min_free >= 0 Then
                prop(min_free + 2) = 1
            End If
            If value = ">" And max_free >= 0 Then
                prop(max_free + 2) = 1
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Maps true to reveal (v=2), which keeps the current selection, and false to hide (v=-1).
    ''' </summary>
    Private Function EnableProp(ByVal propname As String, ByVal value As String, ByVal b As Boolean)
        Dim v As Short
        If b Then
            v = 2
        Else
            v = -1
        End If
        EnableProp = SetProp(propname, value, v)
    End Function

    ''' <summary>
    ''' Applies value, which by default is "=" and so leaves the selection unchanged, then
    ''' re-evaluates the properties that depend on propname. It recurses until every dependent
    ''' choice is consistent again.
    ''' </summary>
    Private Sub UpdateProp(ByVal propname As String, Optional ByVal value As String = "=")
        Dim b As Boolean

        If Not SetProp(propname, value) Then
            Exit Sub
        End If

        If propname = "FramePos" Then
            UpdateProp("Config")
            Exit Sub
        End If

        If propname = "FrameW" Then
            UpdateProp("NbOutputs")
            UpdateProp("NbModules")
            Exit Sub
        End If

        If propname = "FrameH" Then
            UpdateProp("Config")
            Exit Sub
        End If

        If propname = "Config" Then
            ' top is offered only on front frames and rear only on bottom frames, while front2 and
            ' rear2 need a double frame. A selection hidden here is replaced by the first offered
            ' position, whose stored settings are then loaded.
            Dim old As String = GetProp("Config")
            b = (GetProp("FramePos") = "front")
            EnableProp("Config", "top", b)
            EnableProp("Config", "rear", Not b)
            b = (GetProp("FrameH") = "double")
            EnableProp("Config", "front2", b)
            EnableProp("Config", "rear2", b)
            ' Switching FramePos from front to bottom while "top" is selected hides "top" and
            ' offers "rear". "<" then picks "front", which differs from old, so that position's
            ' saved settings are loaded.
            SetProp("Config", "<")

            value = GetProp("Config")
            If value <> old Then SaveConfig(value, False)
            ' The accessory position uses slots 4 to 6 for rail options and unbinds slots 7 to 12.
            ' Every other position starts slot 4 with the plate type.
            If value = "acc" Then
                SetCombo(4, "RailBar")
                SetCombo(5, "Rail")
                SetCombo(6, "LED")
                SetCombo(7)
                UpdateProp("RailBar")
            Else
                SetCombo(4, "PlateType")
                UpdateProp("PlateType")
            End If
            Exit Sub
        End If

        If propname = "PlateType" Then
            value = GetProp("Config")

            ' Breaker plates are offered only at front and rear, and cut-out plates only at front2
            ' and rear2.
            b = (value = "front" Or value = "rear")
            EnableProp("PlateType", "breaker", b)
            b = (value = "front2" Or value = "rear2")
            EnableProp("PlateType", "cutout", b)
            SetProp("PlateType", "<")
            value = GetProp("PlateType")
            ' Each plate type binds its own options from slot 5 onward, then unbinds the slots
            ' after its last option so leftovers from a previous type vanish.
            If value = "none" Then
                SetCombo(5)
            ElseIf value = "sockets" Then
                SetCombo(5, "SocketType")
                SetCombo(6, "SocketCutOut")
                SetCombo(7, "NbOutputs")
                SetCombo(8, "Color")
                SetCombo(9)
                UpdateProp("SocketType")
            ElseIf value = "breaker" Then
                SetCombo(5, "BreakerType")
                UpdateProp("BreakerType")
            ElseIf value = "cutout" Then
                SetCombo(5, "A")
                SetCombo(6, "B")
                SetCombo(7, "C")
                SetCombo(8, "D")
                SetCombo(9, "Color")
                SetCombo(10)
            Else
                SetCombo(5, "Color")
                SetCombo(6)
            End If
            Exit Sub
        End If

        If propname = "SocketType" Then
            UpdateProp("SocketCutOut")
            Exit Sub
        End If

        If propname = "SocketCutOut" Then
            ' Panel sockets offer only the first three cut-outs, and wander sockets offer only the
            ' last four.
            b = (GetProp("SocketType") = "panel")
            EnableProp("SocketCutOut", "6585", b)
            EnableProp("SocketCutOut", "90100", b)
            EnableProp("SocketCutOut", "100107", b)
            EnableProp("SocketCutOut", "25", Not b)
            EnableProp("SocketCutOut", "32", Not b)
            EnableProp("SocketCutOut", "40", Not b)
            EnableProp("SocketCutOut", "50", Not b)
            SetProp("SocketCutOut", "<")
            UpdateProp("NbOutputs")
            Exit Sub
        End If

        If propname = "NbOutputs" Then
            ' Output count "1" is always offered. On a 270 frame with cut-out 90100, only "1" and
            ' "2" remain. If "4" was selected, it is hidden, and ">" selects "2". Cut-out 40 or 50
            ' leaves only "1".
            b = (GetProp("FrameW") = "423")
            Dim n As Integer = Val(GetProp("SocketCutOut"))
            Dim v As Boolean = ((n <> 40) And (n <> 50))
            EnableProp("NbOutputs", "2", v)
            EnableProp("NbOutputs", "3", (v And ((n = 25) Or (n = 32) Or (n = 6585) Or (b))))
            EnableProp("NbOutputs", "4", (v And ((n = 25) Or (n = 32) Or (n = 6585) Or (b And n = 90100))))
            EnableProp("NbOutputs", "5", (v And b And ((n = 25) Or (n = 32) Or (n = 6585))))
            EnableProp("NbOutputs", "6", (v And b And ((n = 25) Or (n = 32) Or (n = 6585))))
            ' ">" keeps a still-offered selection and otherwise falls back to the highest count
            ' allowed.
            SetProp("NbOutputs", ">")
            Exit Sub
        End If

        If propname = "BreakerType" Then
            value = GetProp("BreakerType")
            If value = "acti9" Then
                SetCombo(6, "Finish")
                SetCombo(7, "NbModules")
                SetCombo(8, "Color")
                SetCombo(9)
                UpdateProp("Finish")
            Else
                SetCombo(6, "NbPoles")
                SetCombo(7, "Color")
                SetCombo(8)
            End If
            Exit Sub
        End If

        If propname = "Finish" Then
            UpdateProp("NbModules")
            Exit Sub
        End If

        If propname = "NbModules" Then
            ' With a blank finish, a 270 frame offers only 8 and 12.5 modules, and a 423 frame
            ' offers only 21. With no blank, a 270 frame offers 1 to 12.5 and a 423 frame offers 1
            ' to 21.
            b = (GetProp("Finish") = "noblank")
            Dim w As Boolean = (GetProp("FrameW") = "423")
            EnableProp("NbModules", "1", b)
            EnableProp("NbModules", "1.5", b)
            EnableProp("NbModules", "2", b)
            EnableProp("NbModules", "2.5", b)
            EnableProp("NbModules", "3", b)
            EnableProp("NbModules", "3.5", b)
            EnableProp("NbModules", "4", b)
            EnableProp("NbModules", "4.5", b)
            EnableProp("NbModules", "5", b)
            EnableProp("NbModules", "5.5", b)
            EnableProp("NbModules", "6", b)
            EnableProp("NbModules", "6.5", b)
            EnableProp("NbModules", "7", b)
            EnableProp("NbModules", "7.5", b)
            EnableProp("NbModules", "8", b Or Not w)
            EnableProp("NbModules", "8.5", b)
            EnableProp("NbModules", "9", b)
            EnableProp("NbModules", "9.5", b)
            EnableProp("NbModules", "10", b)
            EnableProp("NbModules", "10.5", b)
            EnableProp("NbModules", "11", b)
            EnableProp("NbModules", "11.5", b)
            EnableProp("NbModules", "12", b)
            EnableProp("NbModules", "12.5", b Or Not w)
            b = b And w
            EnableProp("NbModules", "13", b)
            EnableProp("NbModules", "13.5", b)
            EnableProp("NbModules", "14", b)
            EnableProp("NbModules", "14.5", b)
            EnableProp("NbModules", "15", b)
            EnableProp("NbModules", "15.5", b)
            EnableProp("NbModules", "16", b)
            EnableProp("NbModules", "16.5", b)
            EnableProp("NbModules", "17", b)
            EnableProp("NbModules", "17.5", b)
            EnableProp("NbModules", "18", b)
            EnableProp("NbModules", "18.5", b)
            EnableProp("NbModules", "19", b)
            EnableProp("NbModules", "19.5", b)
            EnableProp("NbModules", "20", b)
            EnableProp("NbModules", "20.5", b)
            EnableProp("NbModules", "21", w)
            If GetProp("NbModules") = "" Then
                SetProp("NbModules", ">")
            End If
            Exit Sub
        End If

        If propname = "RailBar" Then
            ' Two rail bars are offered only on a bottom frame. "<" falls back to one bar.
            b = (GetProp("FramePos") = "bottom")
            EnableProp("RailBar", "2", b)
            SetProp("RailBar", "<")
            UpdateProp("Rail")
            Exit Sub
        End If

        If propname = "Rail" Then
            ' n is the highest rail count offered. A bottom double frame with two rail bars gives
            ' 1+2-1=2, offering 0, 1 and 2. A front single frame gives 0, leaving only "0".
            Dim n As Short
            If GetProp("FramePos") = "bottom" Then
                n = 1
            Else
                n = 0
            End If
            If GetProp("FrameH") = "double" Then
                n += 2
            End If
            If GetProp("RailBar") = "2" Then
                n -= 1
            End If
            EnableProp("Rail", "1", (n > 0))
            EnableProp("Rail", "2", (n > 1))
            EnableProp("Rail", "3", (n > 2))
            SetProp("Rail", ">")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Binds combo slot ncb to propname by its Tag, after making sure the property has a selection.
    ''' With no name, it unbinds every slot from ncb to 12.
    ''' </summary>
    Private Sub SetCombo(ByVal ncb As Short, Optional ByVal propname As String = "", Optional ByVal value As String = "<")
        Dim cb As ComboBox
        Dim key As String
        Dim n1 As Short

        If propname <> "" Then
            SetProp(propname, value)
            n1 = ncb
        Else
            n1 = 12
        End If

        While ncb <= n1
            key = Format(ncb, "0")
            ' Slots 4 to 12 live in Frame2 and slots 1 to 3 and 13 in Frame1. UpdateCombo looks
            ' its controls up the same way.
            If ncb > 3 And ncb < 13 Then
                cb = Frame2.Controls("CbProp" + key)
            Else
                cb = Frame1.Controls("CbProp" + key)
            End If
            cb.Tag = propname
            ncb = ncb + 1
        End While
    End Sub

    ''' <summary>
    ''' Refills combo slot ncb from its bound property. It returns that slot's "/name=value"
    ''' fragment, or "" when the slot is unbound. UpdateDisplay chains these fragments into the
    ''' position's settings string.
    ''' </summary>
    Private Function UpdateCombo(ByVal ncb As Short, Optional ByVal propname As String = "") As String
        Dim prop As Object, m As Short
        Dim start As Boolean
        Dim lb As Label, edt As TextBox, cb As ComboBox
        Dim key As String
        Dim done As Boolean

        key = Format(ncb, "0")
        If ncb > 3 And ncb < 13 Then
            lb = Frame2.Controls("LbProp" + key)
            cb = Frame2.Controls("CbProp" + key)
        Else
            cb = Frame1.Controls("CbProp" + key)
        End If
        ' Only slots 5 to 8 have text boxes. Those are the slots a cut-out plate binds A to D to.
        If ncb >= 5 And ncb <= 8 Then
            edt = Frame2.Controls("EdtProp" + key)
        End If

        If propname = "" Then
            propname = cb.Tag
        End If
        prop = FindProp(propname)
        If prop IsNot Nothing Then
            cb.Tag = prop(0)
        Else
            cb.Tag = ""
        End If

        done = (prop IsNot Nothing)

        ' Only the Frame2 slots 4 to 12 have a label. For the other slots lb stays Nothing, so
        ' labelling is skipped.
        If lb IsNot Nothing Then
            lb.Visible = done
            If done Then
                lb.Text = prop(1)
            Else
                lb.Text = ""
            End If
        End If

        ' For an editable property, the combo is hidden, and the text box shows the stored number.
        ' The label gets the allowed range appended.
        If edt IsNot Nothing Then
            If done Then
                If prop(4) = "!Edit!" Then
                    done = False
                    start = True
                End If
            End If

            If start Then
                key = prop(3)
            Else
                key = ""
            End If
            edt.Text = key
            edt.Visible = start

            If start Then
                Dim n As Short
                ' n is the frame width less 6. A 270 frame gives 264, so the A limit reads 224 and
                ' the C limit reads 244-A. A 423 frame gives 417, so A reads 377 and C reads
                ' 397-A.
                n = Val(GetProp("FrameW")) - 6
                Dim suffix As String = ""
                If cb.Tag = "A" Then
                    suffix = " (18 ≤ A ≤ " & Format(n - 40, "0") & ")"
                ElseIf cb.Tag = "B" Then
                    suffix = " (46 ≤ B ≤ 130)"
                ElseIf cb.Tag = "C" Then
                    suffix = " (20 ≤ C ≤ " & Format(n - 20, "0") & "-A)"
                ElseIf cb.Tag = "D" Then
                    suffix = " (20 ≤ D ≤ 150-B)"
                End If
                lb.Text += suffix
                key = "/" + cb.Tag & "=" & key
            End If
        End If

        cb.Visible = done
        cb.Items.Clear()
        If propname = "Config" Then
            Frame2.Text = ""
        End If
        If done Then
            For m = 3 To UBound(prop) Step 3

                ' Hidden entries are left out of the list, so item positions do not line up with
                ' table triplets. The value is read back through the item data instead.
                If prop(m + 2) >= 0 Then
                    cb.Items.Add(prop(m + 1))
                    SetItemData(cb, prop(m))

                    If prop(m + 2) > 0 Then
                        ' Programmatic selection raises SelectedIndexChanged. The flag stops the
                        ' handler from treating it as a user choice.
                        bRecurs = True
                        cb.SelectedIndex = cb.Items.Count - 1
                        bRecurs = False

                        If propname = "Config" Then
                            Frame2.Text = prop(m + 1)
                        End If
                    End If


                End If
            Next
            ' The fragment carries the selected entry's value, not its display text, so saved
            ' strings and GetPropConfig work on values.
            key = "/" + cb.Tag & "=" & GetItemData(cb, cb.SelectedIndex)


        ElseIf Not start Then
            key = ""
        End If

        Return key
    End Function

    ''' <summary>
    ''' Shared handler for all 13 combos. It applies the user's choice to the bound property,
    ''' cascades it and redraws.
    ''' </summary>
    Private Sub CbProp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CbProp1.SelectedIndexChanged, CbProp10.SelectedIndexChanged, CbProp11.SelectedIndexChanged, CbProp12.SelectedIndexChanged, CbProp13.SelectedIndexChanged, CbProp2.SelectedIndexChanged, CbProp3.SelectedIndexChanged, CbProp4.SelectedIndexChanged, CbProp5.SelectedIndexChanged, CbProp6.SelectedIndexChanged, CbProp7.SelectedIndexChanged, CbProp8.SelectedIndexChanged, CbProp9.SelectedIndexChanged
        Dim cb As ComboBox
        Dim n As Short
        Dim value As String

        If bRecurs Then
            Exit Sub
        End If

        cb = sender

        n = cb.SelectedIndex
        If n >= 0 Then
            value = GetItemData(cb, n)
        Else
            value = ""
        End If
        ' When the handler reaches UpdateProp, the Config table already holds the new value, so
        ' old equals it there and UpdateProp skips the reload. The new position's saved settings
        ' must therefore be loaded here first.
        If cb.Tag = "Config" Then
            SaveConfig(value, False)
        End If
        UpdateProp(cb.Tag, value)
        UpdateDisplay()
    End Sub

    ''' <summary>
    ''' Writes a typed number straight into the editable property's single entry, without going
    ''' through SetProp.
    ''' </summary>
    Private Sub EdtProp_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EdtProp5.Leave, EdtProp6.Leave, EdtProp7.Leave, EdtProp8.Leave
        Dim edt As TextBox
        Dim cb As ComboBox
        Dim prop As Object
        Dim n As Integer
        Dim s As String

        If bRecurs Then
            Exit Sub
        End If

        edt = sender
        cb = Frame2.Controls(edt.Name.Replace("Edt", "Cb"))
        prop = FindProp(cb.Tag)
        If prop IsNot Nothing Then
            If prop(4) = "!Edit!" Then
                ' Val reads the leading number, and assigning it to an Integer rounds it, so
                ' "12.7" is stored as 13. Zero, negative or non-numeric text is stored as "".
                n = Val(edt.Text)
                If n > 0 Then
                    s = Format(n, "0")
                Else
                    s = ""
                End If
                prop(3) = s
                edt.Text = s
                UpdateDisplay()
            End If
        End If
    End Sub

''' <summary>
''' Redraws all slots, saves the current position's string, counts plates that pass their checks
''' across all offered positions, enables OK only when every plate position is filled, and shows the
''' frame picture.
''' </summary>
Private Sub UpdateDisplay()
    Dim pkey As String
    Dim config As String
        Dim ckey As Short
        Dim v As Short = 1
        Dim v_A As Integer
        Dim v_B As Integer
        Dim v_C As Integer
        Dim v_D As Integer

        ' Config is slot 13, so the last fragment appended is "/Config=position", which
        ' SaveConfig(config, True) needs to know where to store the string.
        While v <= 13
            config = config & UpdateCombo(v)
        v = v + 1
        End While
    SaveConfig(config, True)

    ' The maximum equals the number of offered non-accessory positions. Front or bottom single
    ' offers 3. Double offers 5, with top or rear hidden by the frame position.
    If GetProp("FrameH") = "double" Then
        nbmaxplates = 5
    Else
        nbmaxplates = 3
    End If

    nbplates = 0
        Dim prop As Object = FindProp("Config")

        If prop IsNot Nothing Then
        ' Only offered positions with a saved string are checked. Accessory positions carry no
        ' PlateType fragment, so they are never counted.
        For v = 3 To UBound(prop) Step 3
            If prop(v + 2) >= 0 Then
                config = configs((v \ 3))
                If config Is Nothing = False Then
                    pkey = GetPropConfig("PlateType", config)
                    If pkey <> "" And pkey <> "none" Then
                        ' ckey holds the frame width less 6, as the limits shown beside the boxes. A
                        ' failed cut-out check overwrites it with 1 to 3, and only a value above 100
                        ' counts the plate.
                        ckey = Val(GetProp("FrameW")) - 6
                        If pkey = "cutout" Then
                            ' A
                            v_A = Val(GetPropConfig("A", config))
                            ' On a 270 frame, ckey is 264. A=100, B=60, C=100 and D=50 pass: A is
                            ' within 18 to 224, C is within 20 to 144, and D is within 20 to 90.
                            ' ckey stays 264 and the plate counts.
                            If v_A < 18 Or v_A > (ckey - 40) Then
                                ckey = 1
                            End If
                            ' B
                            v_B = Val(GetPropConfig("B", config))
                            If v_B < 46 Or v_B > 130 Then
                                ckey = 2
                            End If
                            ' C
                            v_C = Val(GetPropConfig("C", config))
                            If v_C < 20 Or v_C > (ckey - v_A - 20) Then
                                ckey = 3
                            End If
                            ' D
                            v_D = Val(GetPropConfig("D", config))
                            If v_D < 20 Or v_D > (170 - v_B - 20) Then
                                ckey = 3
                            End If
                        End If

                        ' Non-cut-out plates keep ckey at the width less 6, so they count whenever
                        ' a width is selected.
                        If ckey > 100 Then
                            nbplates += 1
                        End If
                    End If
                End If
            End If
        Next v
    End If

    LbPlates.Text = GetMsg(2319).Replace("%1", Str(nbplates)).Replace("%2", Str(nbmaxplates))
    ' nbplates can only reach nbmaxplates when every offered non-accessory position holds a plate
    ' that passes its checks.
    BtnOK.Enabled = (nbplates = nbmaxplates)

    If GetProp("FramePos") = "bottom" Then
        v = 2
    Else
        v = 1
    End If
    ' The picture number is 25600, plus 32 per position code, plus 10 or 20 for width, plus 1 or 2
    ' for height. A front 270 single frame gives 25643, and a bottom 423 double frame gives 25686.
    v = 25600 + v * 32
    If GetProp("FrameW") = "423" Then
        v += 20
    Else
        v += 10
    End If
    If GetProp("FrameH") = "double" Then
        v += 2
    Else
        v += 1
    End If
    UpdateImg(Img, v, 0)
End Sub

    ''' <summary>
    ''' With bSave true, it stores txtConfig in the slot of the position named by its Config
    ''' fragment. With bSave false, txtConfig is a position value: the current choices are reset,
    ''' and that position's saved pairs are replayed through SetProp.
    ''' </summary>
    Private Sub SaveConfig(ByVal txtConfig As String, ByVal bSave As Boolean)
        Dim key As String
        Dim n As Integer
        Dim len1, p, m As Integer
        Dim prop As Object = FindProp("Config")

        If bSave Then
            key = GetPropConfig("Config", txtConfig)
            If Len(key) > 0 Then
                ' A string without a Config fragment, or with a value not in the table, is not
                ' stored.
                For n = 3 To UBound(prop) Step 3
                    If prop(n) = key Then
                        configs(n \ 3) = txtConfig
                        Exit For
                    End If
                Next n
            End If
        Else
            key = txtConfig

            txtConfig = ""

            ' A plate position first drops to plate type "none", and an accessory position first
            ' ensures each rail option has a selection. Choices the saved string does not mention
            ' are then left in that state.
            If key = "acc" Then
                SetProp("RailBar", "<")
                SetProp("Rail", "<")
                SetProp("LED", "<")
            Else
                SetProp("PlateType", "none")
            End If

            For n = 3 To UBound(prop) Step 3
                If prop(n) = key Then
                    If configs(n \ 3) Is Nothing = False Then
                        txtConfig = configs(n \ 3)
                    End If
                End If
            Next n

            ' Tracing "/FramePos=front/PlateType=sockets": the first pair is skipped. The second
            ' runs from index 16 to the end, and splitting at "=" gives SetProp("PlateType",
            ' "sockets").
            len1 = Len(txtConfig)
            p = txtConfig.IndexOf("/")

            While p >= 0 And p < len1
                p = p + 1
                m = txtConfig.IndexOf("/", p)
                If m < 0 Then
                    m = len1
                End If
                key = Mid(txtConfig, p + 1, m - p)

                ' Frame settings are shared by all positions, so the values recorded in a saved
                ' string must not override the current frame.
                If Not key.StartsWith("Frame") Then
                    p = key.IndexOf("=")
                    If p > 0 Then
                        SetProp(Strings.Left(key, p), Mid(key, p + 2))
                    End If
                End If

                p = m
            End While

        End If
    End Sub

    ''' <summary>
    ''' Returns the value after "/prop=", up to the next "/" or the end. Including "=" keeps "Rail"
    ''' from matching "RailBar": "/RailBar=2/Rail=1" gives "1" for Rail.
    ''' </summary>
    Public Function GetPropConfig(ByVal prop As String, ByVal config As String) As String
        Dim n, m As Short
        Dim txt As String
        Dim v As String = ""
        If config Is Nothing = False Then
            txt = "/" & prop & "="
            n = config.IndexOf(txt)
            If n >= 0 Then
                n += Len(prop) + 2
                m = config.IndexOf("/", n)
                If m < 0 Then
                    m = Len(config)
                End If
                v = Mid(config, n + 1, m - n)
            End If
        End If
        GetPropConfig = v
    End Function

    ''' <summary>
    ''' Replaces the value of an existing "/prop=" pair or appends a new pair, and returns the new
    ''' string. A Nothing string is returned unchanged.
    ''' </summary>
    Public Function SetPropConfig(ByVal prop As String, ByVal value As String, ByVal config As String)
        Dim n, m As Short
        Dim txt, v As String

        If config Is Nothing = False Then
            txt = "/" & prop & "="
            n = config.IndexOf(txt)
            If n >= 0 Then
                n += Len(prop) + 2
                m = config.IndexOf("/", n)
                If m < 0 Then
                    m = Len(config)
                End If
                v = Mid(config, n + 1, m - n)
                If v <> value Then
                    config = Strings.Left(config, n) & value & Mid(config, m + 1)
                End If
            Else
                config = config & "/" & prop & "=" & value
            End If
        End If
        SetPropConfig = config
    End Function

    ''' <summary>
    ''' Collects every offered position's saved string, checks that the plates include a breaker and
    ''' a socket, and hands the frame code, name and strings back through DlgVar.
    ''' </summary>
    Private Sub BtnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOK.Click
        Dim nbsockets As Short
        Dim nbbreakers As Short
        Dim nframe As Short
        Dim framew As String
        Dim frameh As String
        Dim filename As String
        Dim v As Short
        Dim n As Short
        Dim prop As Object

        nframe = 0
        filename = ""

        ' nframe adds 2 for the wide frame, 1 for double and 4 for bottom. A bottom double frame
        ' changes the height digit from 2 to 3.
        If GetProp("FrameW") = "423" Then
            framew = "KSD423MF4"
            nframe += 2
        Else
            framew = "KSD270MF4"
        End If

        If GetProp("FrameH") = "double" Then
            frameh = "2"
            nframe += 1
        Else
            frameh = "1"
        End If

        If GetProp("FramePos") = "bottom" Then
            nframe += 4
            If frameh = "2" Then
                frameh = "3"
            End If
        End If

        framew += frameh

        n = 25600 + nframe
        ' The file name drops the first three characters of the frame code and puts the "KSD_"
        ' prefix in front.
        filename = "KSD_" & Mid(framew, 4)

        Dim pkey As String
        Dim config As String
        Dim desc As String

        nbbreakers = 0
        nbsockets = 0
        config = ""

        prop = FindProp("Config")
        For v = 3 To UBound(prop) Step 3
            If prop(v + 2) >= 0 And configs(v \ 3) Is Nothing = False Then
                ' frameh is reused here to hold the position's string. The current frame settings
                ' are written into it, since the saved copy may carry the frame values in force
                ' when it was saved.
                frameh = SetPropConfig("FrameW", GetProp("FrameW"), configs(v \ 3))
                frameh = SetPropConfig("FrameH", GetProp("FrameH"), frameh)
                frameh = SetPropConfig("FramePos", GetProp("FramePos"), frameh)
                ' Each position's string ends with "|", so the combined string separates positions
                ' by "|" and fields by "/".
                config = config & frameh & "|"

                pkey = GetPropConfig("PlateType", frameh)
                ' A count of 2 marks the stricter variants: an nsxm breaker or a 40 or 50 socket
                ' cut-out. A count of 1 marks any other breaker or socket.
                If pkey = "breaker" Then
                    If nbbreakers = 0 Then
                        nbbreakers = 1
                    End If
                    desc = GetPropConfig("BreakerType", frameh)
                    If desc = "nsxm" Then
                        nbbreakers = 2
                    End If
                End If
                If pkey = "sockets" Then
                    If nbsockets = 0 Then
                        nbsockets = 1
                    End If
                    desc = GetPropConfig("SocketCutOut", frameh)
                    If desc = "40" Or desc = "50" Then
                        nbsockets = 2
                    End If
                End If
            End If
        Next v

        ' The settings are rejected when there is no breaker, no socket, or an nsxm breaker
        ' without a 40 or 50 socket. Each case shows its own message.
        If nbbreakers = 0 Or nbsockets = 0 Or (nbbreakers = 2 And nbsockets <> 2) Then
            If nbbreakers = 0 Then
                n = 2349
            ElseIf nbsockets = 0 Then
                n = 2350
            Else
                n = 2351
            End If

            MsgBox(GetMsg(n), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "GaltaZo")
        Else
            ' DlgVar holds n, followed by three groups of a Short, a text and 0, carrying the
            ' frame code, the file name and the combined position strings.
            DlgVar = New Object() {n, 210S, framew, 0, 209S, filename, 0, 223S, config, 0}
            DlgRet = 1
            Me.Close()
        End If


    End Sub

    ''' <summary>
    ''' Closes without touching DlgVar. The caller sees result 2.
    ''' </summary>
    Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCancel.Click
        DlgRet = 2
        Me.Close()
    End Sub

End Class
