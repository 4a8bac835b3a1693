' Shows a form for customer and building details and saves them as "Global"/"FEprop" properties.
' On load it fills the building-type list from slash-separated message texts, keeps the matching
' codes from CNC_044.txt in types by the same index, and restores any saved values. Every edit
' runs CheckEdit, which enables OK only while the required fields are filled. OK runs it again to
' save the values and close with DlgRet 1, and Cancel closes with DlgRet 2 without saving.
Option Strict Off
Option Explicit On
Friend Class DlgFE
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Stored building-type codes, where entry N belongs to combo item N; loading fills at most 50
    ''' entries.
    ''' </summary>
    Dim types(50) As String

    Private Sub DlgFE_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim tmp As String
        Dim N As Short
        Dim P As Short
        Dim cnt As Short
        Translate(Me)

        ' plneni seznamu kodu staveb
        cnt = 0
        ' Reads three messages, 812 to 814, and appends their parts in order, so the list indexes
        ' continue across messages.
        For N = 812 To 812 + 2
            tmp = GetMsg(N) 'kody staveb
            P = InStr(tmp, "/")
            Do While P > 0
                CbBuildingType.Items.Add(Strings.Left(tmp, P - 1))
                tmp = Mid(tmp, P + 1)
                P = InStr(tmp, "/")
            Loop
            If (tmp.Length > 0) Then CbBuildingType.Items.Add(tmp)

            ' The same message number read from CNC_044.txt yields the codes; for example "A/B"
            ' gives types A and B next to the two shown items, so both texts must split into the
            ' same number of parts.
            tmp = GetParam("CNC_044.txt", "MSG", Format(N, "00000"))
            P = InStr(tmp, "/")
            Do While P > 0 And cnt < 50
                types(cnt) = Strings.Left(tmp, P - 1)
                cnt += 1
                tmp = Mid(tmp, P + 1)
                P = InStr(tmp, "/")
            Loop
            If tmp.Length > 0 And cnt < 50 Then
                types(cnt) = tmp
                cnt += 1
            End If
        Next

        ' nacteni stávajících hodnot
        Dim val As Object
        If GetProp("Global", "FEprop", "CustomerName", val) Then edtCustomerName.Text = val
        If GetProp("Global", "FEprop", "BuildingName", val) Then EdtBuildingName.Text = val
        If GetProp("Global", "FEprop", "BuildingType", val) Then
            ' Selects the combo item whose index matches the saved code; the count check keeps the
            ' selection within the items actually added.
            For N = 0 To cnt
                If val = types(N) Then
                    If N < CbBuildingType.Items.Count Then CbBuildingType.SelectedIndex = N
                    Exit For
                End If
            Next
        End If
        If GetProp("Global", "FEprop", "BuildingAddress", val) Then edtBuildingAddress.Text = val
        If GetProp("Global", "FEprop", "BuildingCode", val) Then edtBuildingCode.Text = val
        If GetProp("Global", "FEprop", "BuildingCity", val) Then edtBuildingCity.Text = val
        If GetProp("Global", "FEprop", "BuildingCountry", val) Then edtBuildingCountry.Text = val
    End Sub

    Private Sub BtnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOK.Click
        ' potvrzeni dat
        If CheckEdit(True) Then
            ' DlgRet is set before Close so the caller can read the result after the form shuts.
            DlgRet = 1
            Me.Close()
        End If
    End Sub

    Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCancel.Click
        ' storno
        DlgRet = 2
        Me.Close()
    End Sub

    ''' <summary>
    ''' One handler for all inputs keeps OK's enabled state current after each change without saving
    ''' anything.
    ''' </summary>
    Private Sub edtTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CbBuildingType.SelectedValueChanged, edtBuildingAddress.TextChanged, EdtBuildingName.TextChanged, edtCustomerName.TextChanged, edtBuildingCode.TextChanged, edtBuildingCity.TextChanged, edtBuildingCountry.TextChanged
        CheckEdit(False)
    End Sub

    ''' <summary>
    ''' Trims each field, and any empty required field disables OK; the country is never checked, so
    ''' it may be blank. With bSave set, every field is written, even empty ones.
    ''' </summary>
    Private Function CheckEdit(ByVal bSave As Boolean) As Boolean
        Dim val As String
        Dim N As Short
        Dim enable As Boolean

        enable = True
        val = edtCustomerName.Text.Trim
        If (val.Length = 0) Then enable = False
        If (bSave) Then SetProp("Global", "FEprop", "CustomerName", val)

        val = EdtBuildingName.Text.Trim
        If (val.Length = 0) Then enable = False
        If (bSave) Then SetProp("Global", "FEprop", "BuildingName", val)

        val = edtBuildingAddress.Text.Trim
        If (val.Length = 0) Then enable = False
        If (bSave) Then SetProp("Global", "FEprop", "BuildingAddress", val)

        N = CbBuildingType.SelectedIndex
        ' Appending "" turns an unfilled types entry into an empty string, so it counts as a
        ' missing type.
        If N >= 0 And N < 50 Then val = types(N) & "" Else val = ""
        If (val.Length = 0) Then enable = False
        If (bSave) Then SetProp("Global", "FEprop", "BuildingType", val)

        val = edtBuildingCode.Text.Trim
        If (val.Length = 0) Then enable = False
        If (bSave) Then SetProp("Global", "FEprop", "BuildingCode", val)

        val = edtBuildingCity.Text.Trim
        If (val.Length = 0) Then enable = False
        If (bSave) Then SetProp("Global", "FEprop", "BuildingCity", val)

        val = edtBuildingCountry.Text.Trim
        If (bSave) Then SetProp("Global", "FEprop", "BuildingCountry", val)

        BtnOK.Enabled = enable
        Return enable
    End Function

End Class
