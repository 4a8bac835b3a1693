<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the stand-in host with the built plug-in, as a person typing the given lines would, and
''' gives what it printed. The drawing stays readable through ThisDrawing() afterwards.
''' </summary>
Module Session
    Public Function Typed(ParamArray lines() As String) As String
        Return RunHost(lines, Nothing)
    End Function

    ''' <summary>
    ''' Goes on typing in the drawing that the last session left.
    ''' </summary>
    Public Function More(ParamArray lines() As String) As String
        Return RunHost(lines, Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication)
    End Function

    Private Function RunHost(lines() As String, app As Autodesk.AutoCAD.Interop.AcadApplication) As String
        Dim out As New IO.StringWriter()
        Global.Host.Run(GetType(GaltaZo.Start).Assembly.Location, New IO.StringReader(Join(lines, vbLf) & vbLf), out, app)
        Return out.ToString()
    End Function

    ''' <summary>
    ''' The lines that type a new run through the dialog: name, then product, rating, polarity and
    ''' option by item text, then OK.
    ''' </summary>
    Public Function NewRunLines(name As String, prod As String, rating As String, Optional pol As String = "") As String()
        Dim lines As New List(Of String) From {"NEWRUN", "EdtName=" & name, "CbProduct=" & prod, "CbRating=" & rating}
        If pol <> "" Then lines.Add("CbPolarity=" & pol)
        lines.Add("BtnOK")
        Return lines.ToArray()
    End Function

    Public Function Record(group As String, name As String) As Object
        Dim xrec As Object = Nothing
        If GetXRecord(group, name, xrec) <> 0 Then Return Nothing
        Return xrec
    End Function
End Module
