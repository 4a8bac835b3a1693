Module Catalog

    ' The table registered by the last Modif(table, ...): edited in place.
    Private Tbl As Object
    Private TblCol As Integer
    Private TblLen As Integer

    ' Section bits always; variant and sub-number bits when the code has some.
    Private Function CodeMask(ByVal code As Integer) As Integer
        CodeMask = &H7E00
        If (code And &H1E0) <> 0 Then CodeMask = CodeMask Or &H1E0
        If (code And &H1F) <> 0 Then CodeMask = CodeMask Or &H1F
    End Function

    Public Sub Modif(ByVal table As Array, ByVal codeCol As Integer, ByVal rowLen As Integer)
        Tbl = table
        TblCol = codeCol
        TblLen = rowLen
    End Sub

    ''' <summary>
    ''' Sets field (counted from the code column, 0 = the code) of every live row whose code
    ''' matches code under its mask. Groups starting with a String are item groups, not rows.
    ''' </summary>
    Public Sub Modif(ByVal code As Short, ByVal value As Object, ByVal field As Short)
        Dim i As Integer, c As Integer, m As Integer = CodeMask(code)
        For i = 0 To UBound(Tbl) - TblCol Step TblLen
            If VarType(Tbl(i)) <> VariantType.String Then
                c = Tbl(i + TblCol)
                If c >= 0 And (c And m) = code And i + TblCol + field <= UBound(Tbl) Then Tbl(i + TblCol + field) = value
            End If
        Next
    End Sub

    Public Function FindParam(ByVal tag As Short, ByVal params As Object, ByRef value As Object, ByRef extra As Object) As Boolean
        Dim i As Integer
        For i = 1 To UBound(params) - 2 Step 3
            If params(i) = tag Then
                value = params(i + 1)
                extra = params(i + 2)
                Return True
            End If
        Next
        FindParam = False
    End Function

    ''' <summary>
    ''' Sets the triple of tag, appends it when absent, removes it when value is Nothing.
    ''' </summary>
    Public Sub UpdateParam(ByVal tag As Short, ByRef params As Object, ByVal value As Object, ByVal extra As Object)
        Dim i As Integer, j As Integer, n As Integer = UBound(params)
        For i = 1 To n - 2 Step 3
            If params(i) = tag Then Exit For
        Next
        If value Is Nothing Then
            If i > n - 2 Then Exit Sub
            Dim a(n - 3) As Object
            For j = 0 To n - 3
                If j < i Then a(j) = params(j) Else a(j) = params(j + 3)
            Next
            params = a
        ElseIf i > n - 2 Then
            Dim a(n + 3) As Object
            Array.Copy(params, a, n + 1)
            a(n + 1) = tag
            a(n + 2) = value
            a(n + 3) = extra
            params = a
        Else
            params(i + 1) = value
            params(i + 2) = extra
        End If
    End Sub

    ''' <summary>
    ''' The finished reference: param 210, else the most specific __Refs row of the code, through
    ''' __FinishRef. KVar and KVar2 come back unchanged.
    ''' </summary>
    Public Function GetRef(ByVal params As Object) As String
        Dim k1 As Object = KVar, k2 As Object = KVar2
        Dim ref As Object = Nothing, x As Object = Nothing
        Dim i As Integer, c As Integer, m As Integer, best As Integer = -1
        If Not FindParam(210, params, ref, x) Then
            Execute("__Refs")
            For i = 0 To UBound(KVar) - 2 Step 3
                c = KVar(i)
                m = CodeMask(c)
                If (params(0) And m) = c And m > best Then
                    best = m
                    ref = KVar(i + 2)
                End If
            Next
        End If
        GetRef = ""
        If ref IsNot Nothing Then
            KVar = ref
            KVar2 = params
            Execute("__FinishRef")
            GetRef = KVar
        End If
        KVar = k1
        KVar2 = k2
    End Function

    ''' <summary>
    ''' The dimension text: __StdDims of the finished reference, or else the legs 200 to 202 as
    ''' a=, b= and c=, then __FinishDim. The flag is not used. KVar and KVar2 come back unchanged.
    ''' </summary>
    Public Function GetDim(ByVal params As Object, ByVal flag As Boolean) As String
        Dim k1 As Object = KVar, k2 As Object = KVar2, v As Object = Nothing, x As Object = Nothing
        KVar = GetRef(params)
        Execute("__StdDims")
        If KVar = "" Then
            For i As Short = 0 To 2
                If FindParam(200 + i, params, v, x) Then KVar &= IIf(KVar = "", "", ",") & Chr(97 + i) & "=" & v
            Next
        End If
        KVar2 = params
        Execute("__FinishDim")
        GetDim = KVar
        KVar = k1
        KVar2 = k2
    End Function

End Module
