' Plain in-memory stand-in for AutoCAD's drawing objects, written for this project (no AutoCAD code).
Namespace Autodesk.AutoCAD.Interop.Common

    ' 4x4 affine matrices, row-major, p' = M * p; lookup helpers shared by the collections.
    Friend Module Mx
        Friend Function Id() As Double(,)
            Dim m(3, 3) As Double
            For i = 0 To 3 : m(i, i) = 1 : Next
            Return m
        End Function
        Friend Function Mul(a As Double(,), b As Double(,)) As Double(,)
            Dim m(3, 3) As Double
            For i = 0 To 3 : For j = 0 To 3 : For k = 0 To 3
                        m(i, j) += a(i, k) * b(k, j)
                    Next : Next : Next
            Return m
        End Function
        Friend Function Ap(m As Double(,), p As Double()) As Double()
            Dim r(2) As Double
            For i = 0 To 2 : r(i) = m(i, 0) * p(0) + m(i, 1) * p(1) + m(i, 2) * p(2) + m(i, 3) : Next
            Return r
        End Function
        Friend Function Tr(p As Double(), Optional s As Double = 1) As Double(,)
            Dim m = Id()
            For i = 0 To 2 : m(i, 3) = s * p(i) : Next
            Return m
        End Function
        Friend Function Sc(x As Double, y As Double, z As Double) As Double(,)
            Dim m = Id()
            m(0, 0) = x : m(1, 1) = y : m(2, 2) = z
            Return m
        End Function
        Friend Function Rz(a As Double) As Double(,)
            Dim m = Id()
            m(0, 0) = Math.Cos(a) : m(0, 1) = -Math.Sin(a) : m(1, 0) = Math.Sin(a) : m(1, 1) = Math.Cos(a)
            Return m
        End Function
        Friend Function P3(p As Object) As Double()
            Return New Double() {CDbl(p(0)), CDbl(p(1)), CDbl(p(2))}
        End Function
        Friend Function M4(o As Object) As Double(,)
            Dim m(3, 3) As Double
            For i = 0 To 3 : For j = 0 To 3 : m(i, j) = CDbl(o(i, j)) : Next : Next
            Return m
        End Function
        Friend Function Col(m As Double(,), j As Integer) As Double()
            Return New Double() {m(0, j), m(1, j), m(2, j)}
        End Function
        Friend Function Len3(v As Double()) As Double
            Return Math.Sqrt(v(0) * v(0) + v(1) * v(1) + v(2) * v(2))
        End Function
        ' Index of the item named name (case-insensitive, late-bound Name), -1 when absent.
        Friend Function IndexOf(Of T)(l As List(Of T), name As String) As Integer
            Return l.FindIndex(Function(x) String.Equals(CObj(x).Name, name, StringComparison.OrdinalIgnoreCase))
        End Function
        ' The item named name, added by make when absent.
        Friend Function GetOrAdd(Of T)(l As List(Of T), name As String, make As Func(Of T)) As T
            Dim i = IndexOf(l, name)
            If i < 0 Then l.Add(make()) : i = l.Count - 1
            Return l(i)
        End Function
        ' Item by Integer index or by name; error when absent.
        Friend Function Pick(Of T)(l As List(Of T), index As Object) As T
            Dim i = If(TypeOf index Is String, IndexOf(l, CStr(index)), CInt(index))
            If i < 0 OrElse i >= l.Count Then Throw New ArgumentException("Key not found: " & CStr(index))
            Return l(i)
        End Function
    End Module

    ' The list, count, items by index or name and enumeration that the collections share.
    Public MustInherit Class AcadCollection(Of T)
        Implements IEnumerable
        Friend L As New List(Of T)
        Public ReadOnly Property Count As Integer
            Get
                Return L.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Object) As T
            Get
                Return Pick(L, index)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return L.ToList().GetEnumerator()
        End Function
    End Class

    Public Class AcadLayer
        Public ReadOnly Property Name As String
        Friend Sub New(n As String)
            Name = n
        End Sub
    End Class

    Public Class AcadLayers
        Inherits AcadCollection(Of AcadLayer)
        Public Function Add(name As String) As AcadLayer
            Return GetOrAdd(L, name, Function() New AcadLayer(name))
        End Function
    End Class

    Public MustInherit Class AcadEntity
        Friend Owner As AcadBlock
        Friend Doc As AcadDocument
        Public Property Layer As String = "0"
        Public Property Color As Integer = 256
        Public MustOverride ReadOnly Property ObjectName As String
        Friend MustOverride Sub Xf(m As Double(,))
        ' The entity's defining points, mapped by m.
        Friend MustOverride Function Pts(m As Double(,)) As List(Of Double())
        Friend Overridable Function Clone() As AcadEntity
            Return CType(MemberwiseClone(), AcadEntity)
        End Function
        Public Sub TransformBy(matrix As Object)
            Xf(M4(matrix))
        End Sub
        Public Sub GetBoundingBox(ByRef minPoint As Object, ByRef maxPoint As Object)
            Dim p = Pts(Id())
            Dim lo = CType(p(0).Clone(), Double()), hi = CType(p(0).Clone(), Double())
            For Each q In p
                For i = 0 To 2
                    lo(i) = Math.Min(lo(i), q(i)) : hi(i) = Math.Max(hi(i), q(i))
                Next
            Next
            minPoint = lo : maxPoint = hi
        End Sub
        Public Sub Delete()
            Owner.L.Remove(Me)
        End Sub
    End Class

    Public Class AcadBlock
        Inherits AcadCollection(Of AcadEntity)
        Friend Doc As AcadDocument
        Friend Origin As Double()
        Public ReadOnly Property Name As String
        Friend Sub New(d As AcadDocument, n As String, o As Double())
            Doc = d : Name = n : Origin = o
        End Sub
        Friend Function Append(Of T As AcadEntity)(e As T) As T
            e.Owner = Me : e.Doc = Doc
            L.Add(e)
            Return e
        End Function
        ' origin is the centre of the box.
        Public Function AddBox(origin As Object, length As Double, width As Double, height As Double) As Acad3DSolid
            Dim c = P3(origin), s As New Acad3DSolid
            For i = 0 To 7
                s.C(i) = New Double() {c(0) + length * ((i And 1) - 0.5), c(1) + width * ((i >> 1 And 1) - 0.5), c(2) + height * ((i >> 2 And 1) - 0.5)}
            Next
            Return Append(s)
        End Function
        Public Function InsertBlock(insertionPoint As Object, name As String, xScale As Double, yScale As Double, zScale As Double, rotation As Double) As AcadBlockReference
            ' An undefined name gets an empty definition with its origin at 0,0,0 here, whereas
            ' AutoCAD searches for a drawing file of that name and fails when none is found.
            Dim def = Doc.Blocks.Add(New Double() {0, 0, 0}, name)
            Dim r = Append(New AcadBlockReference With {.BName = def.Name, .T = Mul(Tr(P3(insertionPoint)), Mul(Rz(rotation), Sc(xScale, yScale, zScale)))})
            Dim tt = r.Full()
            For Each e In def.L
                Dim a = TryCast(e, AcadAttribute)
                If a IsNot Nothing Then r.Attrs.Add(New AcadAttributeReference With {.TagString = a.TagString, .TextString = a.TextString, .Ins = Ap(tt, a.Ins), .Doc = Doc})
            Next
            Return r
        End Function
        Public Function AddAttribute(height As Double, mode As Integer, prompt As String, insertionPoint As Object, tag As String, value As String) As AcadAttribute
            ' Height, mode and prompt are ignored, so only the tag, default text and insertion
            ' point are kept; in AutoCAD they set the definition's text height, attribute modes
            ' and prompt string.
            Return Append(New AcadAttribute With {.Ins = P3(insertionPoint), .TagString = tag, .TextString = value})
        End Function
    End Class

    Public Class AcadModelSpace
        Inherits AcadBlock
        Friend Sub New(d As AcadDocument)
            MyBase.New(d, "*Model_Space", New Double() {0, 0, 0})
        End Sub
    End Class

    Public Class AcadBlocks
        Inherits AcadCollection(Of AcadBlock)
        Friend Doc As AcadDocument
        Public Function Add(insertionPoint As Object, name As String) As AcadBlock
            Return GetOrAdd(L, name, Function() New AcadBlock(Doc, name, P3(insertionPoint)))
        End Function
    End Class

    ' A box kept as its 8 world corners (corner i: bit 0 = +X, bit 1 = +Y, bit 2 = +Z side).
    Public Class Acad3DSolid
        Inherits AcadEntity
        Friend C As Double()() = New Double(7)() {}
        Public Overrides ReadOnly Property ObjectName As String = "AcDb3dSolid"
        Public ReadOnly Property Centroid As Object
            Get
                Dim r(2) As Double
                For Each p In C
                    For i = 0 To 2 : r(i) += p(i) / 8 : Next
                Next
                Return r
            End Get
        End Property
        Public ReadOnly Property Vertices As Object
            Get
                Dim r(23) As Double
                For i = 0 To 23 : r(i) = C(i \ 3)(i Mod 3) : Next
                Return r
            End Get
        End Property
        Friend Overrides Sub Xf(m As Double(,))
            For i = 0 To 7 : C(i) = Ap(m, C(i)) : Next
        End Sub
        Friend Overrides Function Pts(m As Double(,)) As List(Of Double())
            Return C.Select(Function(p) Ap(m, p)).ToList()
        End Function
        Friend Overrides Function Clone() As AcadEntity
            Dim s = CType(MyBase.Clone(), Acad3DSolid)
            s.C = CType(C.Clone(), Double()())
            Return s
        End Function
    End Class

    Public Class AcadAttribute
        Inherits AcadEntity
        Friend Ins As Double()
        Public Property TagString As String
        Public Property TextString As String
        Public Overrides ReadOnly Property ObjectName As String = "AcDbAttributeDefinition"
        Public ReadOnly Property InsertionPoint As Object
            Get
                Return Ins.Clone()
            End Get
        End Property
        Friend Overrides Sub Xf(m As Double(,))
            Ins = Ap(m, Ins)
        End Sub
        Friend Overrides Function Pts(m As Double(,)) As List(Of Double())
            Return New List(Of Double()) From {Ap(m, Ins)}
        End Function
    End Class

    Public Class AcadAttributeReference
        Inherits AcadEntity
        Friend Ins As Double()
        Public Property TagString As String
        Public Property TextString As String
        Public Overrides ReadOnly Property ObjectName As String = "AcDbAttribute"
        Friend Overrides Sub Xf(m As Double(,))
            Ins = Ap(m, Ins)
        End Sub
        Friend Overrides Function Pts(m As Double(,)) As List(Of Double())
            Return New List(Of Double()) From {Ap(m, Ins)}
        End Function
    End Class

    ' Insert = T * (definition coords - definition origin).
    Public Class AcadBlockReference
        Inherits AcadEntity
        Friend BName As String
        Friend T As Double(,)
        Friend Attrs As New List(Of AcadAttributeReference)
        Public Overrides ReadOnly Property ObjectName As String = "AcDbBlockReference"
        Public ReadOnly Property Name As String
            Get
                Return BName
            End Get
        End Property
        Friend Function Full() As Double(,)
            Return Mul(T, Tr(Doc.Blocks.Item(BName).Origin, -1))
        End Function
        Public ReadOnly Property InsertionPoint As Object
            Get
                Return Col(T, 3)
            End Get
        End Property
        Public ReadOnly Property Rotation As Double
            Get
                Dim a = Math.Atan2(T(1, 0), T(0, 0))
                Return If(Math.Round(a, 9) < 0, a + 2 * Math.PI, a)
            End Get
        End Property
        Public ReadOnly Property XScaleFactor As Double
            Get
                ' A column length is never negative, so a mirrored insert reads as a positive
                ' scale here, whereas AutoCAD reports the negative factor; YScaleFactor and
                ' ZScaleFactor below do the same.
                Return Len3(Col(T, 0))
            End Get
        End Property
        Public ReadOnly Property YScaleFactor As Double
            Get
                Return Len3(Col(T, 1))
            End Get
        End Property
        Public ReadOnly Property ZScaleFactor As Double
            Get
                Return Len3(Col(T, 2))
            End Get
        End Property
        Public ReadOnly Property Normal As Object
            Get
                Dim z = Col(T, 2), n = Len3(z)
                Return New Double() {z(0) / n, z(1) / n, z(2) / n}
            End Get
        End Property
        Public Function GetAttributes() As Object
            Return Attrs.Cast(Of Object).ToArray()
        End Function
        Public Function Explode() As Object
            Dim tt = Full(), r As New List(Of Object)
            For Each e In Doc.Blocks.Item(BName).L
                Dim c = e.Clone()
                c.Xf(tt)
                If c.Layer = "0" Then c.Layer = Layer
                r.Add(Owner.Append(c))
            Next
            Return r.ToArray()
        End Function
        Friend Overrides Sub Xf(m As Double(,))
            T = Mul(m, T)
            For Each a In Attrs : a.Xf(m) : Next
        End Sub
        Friend Overrides Function Pts(m As Double(,)) As List(Of Double())
            Dim tt = Mul(m, Full()), r As New List(Of Double())
            For Each e In Doc.Blocks.Item(BName).L
                If Not TypeOf e Is AcadAttribute Then r.AddRange(e.Pts(tt))
            Next
            If r.Count = 0 Then r.Add(Ap(m, Col(T, 3)))
            Return r
        End Function
        Friend Overrides Function Clone() As AcadEntity
            Dim b = CType(MyBase.Clone(), AcadBlockReference)
            b.T = CType(T.Clone(), Double(,))
            b.Attrs = Attrs.Select(Function(a) CType(a.Clone(), AcadAttributeReference)).ToList()
            Return b
        End Function
    End Class

    Public Class AcadXRecord
        Private Codes As Short(), Vals As Object()
        Friend N As String
        Public ReadOnly Property Name As String
            Get
                Return N
            End Get
        End Property
        Public Sub GetXRecordData(ByRef XRecordDataType As Object, ByRef XRecordData As Object)
            If Codes Is Nothing OrElse Codes.Length = 0 Then
                XRecordDataType = Nothing : XRecordData = Nothing
            Else
                XRecordDataType = Codes.Clone() : XRecordData = Vals.Clone()
            End If
        End Sub
        Public Sub SetXRecordData(XRecordDataType As Object, XRecordData As Object)
            Codes = CType(XRecordDataType, IEnumerable).Cast(Of Object).Select(Function(c) CShort(c)).ToArray()
            Vals = CType(XRecordData, IEnumerable).Cast(Of Object).ToArray()
        End Sub
    End Class

    Public Class AcadDictionary
        Inherits AcadCollection(Of AcadXRecord)
        Public ReadOnly Property Name As String
        Friend Sub New(n As String)
            Name = n
        End Sub
        Public Function AddXRecord(keyword As String) As AcadXRecord
            Return GetOrAdd(L, keyword, Function() New AcadXRecord With {.N = keyword})
        End Function
        Public Sub Remove(keyword As String)
            ' Nothing is returned, whereas AutoCAD's Remove returns the removed object.
            L.Remove(Pick(L, keyword))
        End Sub
        Public Sub Rename(oldName As String, newName As String)
            Dim r = Pick(L, oldName), i = IndexOf(L, newName)
            If i >= 0 AndAlso L(i) IsNot r Then Throw New ArgumentException("Duplicate key: " & newName)
            r.N = newName
        End Sub
    End Class

    Public Class AcadDictionaries
        Inherits AcadCollection(Of AcadDictionary)
        Public Function Add(name As String) As AcadDictionary
            Return GetOrAdd(L, name, Function() New AcadDictionary(name))
        End Function
    End Class

End Namespace
