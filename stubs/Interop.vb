' Plain in-memory stand-in for AutoCAD's application, document and menu objects, written for this project (no AutoCAD code).

Namespace Autodesk.AutoCAD.Runtime
    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

    <AttributeUsage(AttributeTargets.Method)>
    Public Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String
        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices
    Public Class Application
        ''' <summary>
        ''' Settable here so the host can attach its drawing, and typed as AcadApplication;
        ''' AutoCAD's property is read-only and of type Object.
        ''' </summary>
        Public Shared Property AcadApplication As Autodesk.AutoCAD.Interop.AcadApplication
    End Class
End Namespace

Namespace Autodesk.AutoCAD.Interop

    Public Enum AcMenuItemType
        acMenuItem = 0
        acMenuSeparator = 1
        acMenuSubMenu = 2
    End Enum

    Public Enum AcToolbarItemType
        acToolbarButton = 0
        acToolbarSeparator = 1
        acToolbarControl = 2
        acToolbarFlyout = 3
    End Enum

    Public Class AcadApplication
        Public Property ActiveDocument As AcadDocument = New AcadDocument()
        Public ReadOnly Property MenuGroups As AcadMenuGroups = New AcadMenuGroups()
    End Class

    Public Class AcadDocument
        Public ReadOnly Property Layers As New AcadLayers
        Public ReadOnly Property Blocks As New AcadBlocks
        Public ReadOnly Property ModelSpace As AcadModelSpace
        Public ReadOnly Property Dictionaries As New AcadDictionaries
        Public ReadOnly Property SelectionSets As New AcadSelectionSets
        Public ReadOnly Property Utility As New AcadUtility
        Public Sub New()
            Layers.Add("0")
            Blocks.Doc = Me
            ModelSpace = New AcadModelSpace(Me)
            Blocks.L.Add(ModelSpace)
        End Sub
    End Class

    Public Class AcadUtility
        ' Prompts go to the host's output; answers are the host's next input line.
        Public Function GetString(hasSpaces As Integer, Optional prompt As String = "") As String
            ' hasSpaces is ignored and the whole input line is the answer, spaces included,
            ' whereas in AutoCAD a zero hasSpaces makes a space end the string.
            Global.Host.Outp.Write(prompt)
            Dim s = Global.Host.Inp.ReadLine()
            Global.Host.Outp.WriteLine(s)
            Return If(s, "")
        End Function
        Public Sub Prompt(msg As String)
            Global.Host.Outp.Write(msg)
        End Sub
    End Class

    Public Class AcadSelectionSet
        Inherits AcadCollection(Of Object)
        Friend Sets As AcadSelectionSets
        Public ReadOnly Property Name As String
        Friend Sub New(n As String, s As AcadSelectionSets)
            Name = n : Sets = s
        End Sub
        Public Sub AddItems(items As Object)
            For Each o In items
                If Not L.Contains(o) Then L.Add(o)
            Next
        End Sub
        Public Sub Delete()
            Sets.L.Remove(Me)
        End Sub
    End Class

    Public Class AcadSelectionSets
        Inherits AcadCollection(Of AcadSelectionSet)
        Public Function Add(name As String) As AcadSelectionSet
            If IndexOf(L, name) >= 0 Then Throw New ArgumentException("Duplicate record name: " & name)
            L.Add(New AcadSelectionSet(name, Me))
            Return L(L.Count - 1)
        End Function
    End Class

    Public Class AcadPopupMenuItem
        Public Property TagString As String
        Public Property Label As String
        Public Property Macro As String
        Public ReadOnly Property Type As AcMenuItemType
        Public ReadOnly Property SubMenu As AcadPopupMenu
        Public Property Enable As Boolean = True
        Public Property Check As Boolean
        Friend Sub New(f As String(), t As AcMenuItemType)
            TagString = f(0) : Label = f(1) : Macro = f(2) : Type = t
        End Sub
    End Class

    Public Class AcadPopupMenu
        Inherits AcadCollection(Of AcadPopupMenuItem)
        Public ReadOnly Property Name As String
        Friend Sub New(n As String)
            Name = n
        End Sub
    End Class

    Public Class AcadPopupMenus
        Inherits AcadCollection(Of AcadPopupMenu)
    End Class

    Public Class AcadToolbarItem
        Private Bmp(1) As String
        Public Property Name As String
        Public Property TagString As String
        Public Property Macro As String
        Public ReadOnly Property Type As AcToolbarItemType
        Public ReadOnly Property Flyout As AcadToolbar
        Friend Sub New(f As String())
            TagString = f(0) : Name = f(1) : Macro = f(2) : Bmp(0) = f(3) : Bmp(1) = f(3)
        End Sub
        Public Sub GetBitmaps(ByRef SmallIconName As String, ByRef LargeIconName As String)
            SmallIconName = Bmp(0) : LargeIconName = Bmp(1)
        End Sub
        Public Sub SetBitmaps(SmallIconName As String, LargeIconName As String)
            Bmp(0) = SmallIconName : Bmp(1) = LargeIconName
        End Sub
    End Class

    Public Class AcadToolbar
        Inherits AcadCollection(Of AcadToolbarItem)
        Public Property Name As String
    End Class

    Public Class AcadToolbars
        Inherits AcadCollection(Of AcadToolbar)
    End Class

    Public Class AcadMenuGroup
        Public Property Name As String
        Public ReadOnly Property Menus As New AcadPopupMenus
        Public ReadOnly Property Toolbars As New AcadToolbars
    End Class

    Public Class AcadMenuGroups
        Inherits AcadCollection(Of AcadMenuGroup)
        ' Reads the plain menu file: ***MENUGROUP=, ***POPUP=, ***TOOLBAR= sections of tag|label|macro[|bitmap] lines.
        Public Function Load(menuFileName As String) As AcadMenuGroup
            Dim g As New AcadMenuGroup, pm As AcadPopupMenu = Nothing, tb As AcadToolbar = Nothing
            ' The file is read in this stub's own plain text format, not as an AutoCAD menu or
            ' customization file.
            For Each raw In IO.File.ReadAllLines(menuFileName)
                Dim s = raw.Trim()
                If s = "" OrElse s.StartsWith("//") Then Continue For
                Dim f = (s & "|||").Split("|"c)
                If s.StartsWith("***") Then
                    Dim k = s.IndexOf("="c), v = s.Substring(k + 1).Trim()
                    Select Case s.Substring(3, k - 3).Trim().ToUpperInvariant()
                        Case "MENUGROUP" : g.Name = v
                        Case "POPUP" : pm = New AcadPopupMenu(v) : tb = Nothing : g.Menus.L.Add(pm)
                        Case "TOOLBAR" : tb = New AcadToolbar With {.Name = v} : pm = Nothing : g.Toolbars.L.Add(tb)
                    End Select
                ElseIf pm IsNot Nothing Then
                    pm.L.Add(If(s = "--", New AcadPopupMenuItem({"", "", ""}, AcMenuItemType.acMenuSeparator), New AcadPopupMenuItem(f, AcMenuItemType.acMenuItem)))
                ElseIf tb IsNot Nothing Then
                    tb.L.Add(New AcadToolbarItem(f))
                End If
            Next
            L.Add(g)
            Return g
        End Function
    End Class

End Namespace
