''' <summary>
''' The start of the plug-in: the host calls Initialize once, then runs the commands by name.
''' </summary>
Public Class Start
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

    Public Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize
        Dim lng As Short = 0
        CanCADdir = IO.Path.GetDirectoryName(GetType(Start).Assembly.Location) & IO.Path.DirectorySeparatorChar
        CanCADmg = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.MenuGroups.Load(CanCADdir & "GaltaZo.mnu")
        LoadLanguage(lng)
        SetRun("_CURRENT")
    End Sub

    Public Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate
    End Sub

    <Autodesk.AutoCAD.Runtime.CommandMethod("NEWRUN")>
    Public Shared Sub NewRun()
        If Refused("NewRun") Then Exit Sub
        DlgVar = ""
        If ShowDlg(New DlgNewRun) = 1 Then SetRun(DlgVar)
    End Sub

    ''' <summary>
    ''' A trailing "?" on the name unlocks product, rating, polarity, option and layer.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("EDITRUN")>
    Public Shared Sub EditRun()
        If Refused("AllRuns") Then Exit Sub
        DlgVar = AskString(1911)
        ShowDlg(New DlgNewRun)
    End Sub

    <Autodesk.AutoCAD.Runtime.CommandMethod("COPYRUN")>
    Public Shared Sub CopyRun()
        Dim xrec As Object = Nothing
        If Refused("AllRuns") Then Exit Sub
        If GetXRecord("Run", AskString(1911), xrec) <> 0 Then
            ThisDrawing().Utility.Prompt(GetMsg(1912))
            Exit Sub
        End If
        DlgVar = xrec
        ShowDlg(New DlgNewRun)
    End Sub

    ''' <summary>
    ''' An empty name clears the current run.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("RUN")>
    Public Shared Sub SetCurrentRun()
        If Refused("AllRuns") Then Exit Sub
        If Not SetRun(AskString(1911)) Then ThisDrawing().Utility.Prompt(GetMsg(1912))
    End Sub

    <Autodesk.AutoCAD.Runtime.CommandMethod("FE")>
    Public Shared Sub BuildingData()
        If Refused("EditCart") Then Exit Sub
        ShowDlg(New DlgFE)
    End Sub

    <Autodesk.AutoCAD.Runtime.CommandMethod("TAPOFF")>
    Public Shared Sub TapOff()
        If Refused("TapOff") Then Exit Sub
        If ShowDlg(New DlgTapOff) = 5 Then ShowDlg(New DlgModularTapOff)
        If DlgRet = 1 Then InsertDev3D(DlgVar, False)
    End Sub

    <Autodesk.AutoCAD.Runtime.CommandMethod("MODTAPOFF")>
    Public Shared Sub ModularTapOff()
        If Refused("TapOff") Then Exit Sub
        If ShowDlg(New DlgModularTapOff) = 1 Then InsertDev3D(DlgVar, False)
    End Sub

    ''' <summary>
    ''' Reads a device parameter list such as "6243,200,3000,0": whole numbers that fit a Short
    ''' stay Short, other numbers Double, the rest text.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("DEV")>
    Public Shared Sub Dev()
        If Refused("Dev") Then Exit Sub
        Dim items() As String = Split(AskString(1913), ",")
        Dim params(UBound(items)) As Object, i As Short, d As Double
        For i = 0 To UBound(items)
            params(i) = Trim(items(i))
            If Double.TryParse(params(i), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then
                If d = Int(d) And Math.Abs(d) <= Short.MaxValue Then params(i) = CShort(d) Else params(i) = d
            End If
        Next
        InsertDev3D(params, False)
    End Sub

    Private Shared Function Refused(ByVal item As String) As Boolean
        Refused = IsDisabled(item)
        If Refused Then ThisDrawing().Utility.Prompt(GetMsg(1910))
    End Function

    Private Shared Function AskString(ByVal msg As Short) As String
        AskString = Trim(ThisDrawing().Utility.GetString(1, GetMsg(msg) & " "))
    End Function

    ''' <summary>
    ''' Shows the dialog and gives DlgRet. A load that ends with DlgRet 2 closes the dialog.
    ''' </summary>
    Private Shared Function ShowDlg(ByVal dlg As Form) As Short
        DlgRet = 3
        AddHandler dlg.Load, Sub() If DlgRet = 2 Then dlg.Close()
        dlg.ShowDialog()
        dlg.Dispose()
        ShowDlg = DlgRet
    End Function

End Class
