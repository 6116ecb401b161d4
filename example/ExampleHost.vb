' The start: a console host that does the host editor's part through the stand-ins in stubs/.
' With no arguments it lists every component of the plug-in; with a component and one argument per
' input it solves that component and prints its outputs, messages and preview.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Grasshopper.Display
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS

Namespace ExampleHost

    ''' <summary>
    ''' Main drives the rest: it loads the plug-in and builds its components, parses each
    ''' command-line input through ParseValue into the matching input parameter, calls ComputeData
    ''' once and prints through PrintSolution; the other functions here serve that path.
    ''' </summary>
    Public Module Host

        ''' <summary>Creates every component of the plug-in assembly, as the host does on loading.</summary>
        Public Function LoadComponents(ByVal plugin As Assembly) As List(Of GH_Component)
            Dim found As New List(Of GH_Component)
            For Each t As Type In plugin.GetTypes()
                ' A type is created only when it is public, concrete, derives from GH_Component
                ' and has the parameterless constructor Activator.CreateInstance needs; any other
                ' type is skipped without notice. Creating it runs GH_Component's constructor, so
                ' each returned component already has its parameters registered.
                If t.IsPublic AndAlso Not t.IsAbstract AndAlso GetType(GH_Component).IsAssignableFrom(t) AndAlso t.GetConstructor(Type.EmptyTypes) IsNot Nothing Then
                    found.Add(CType(Activator.CreateInstance(t), GH_Component))
                End If
            Next
            Return found
        End Function

        Public Function LoadPlugin() As Assembly
            ' The DLL is looked for in the running program's directory, not the current directory,
            ' and LoadFrom throws when it is missing, so even the listing mode needs it.
            Return Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "VectorComponents.dll"))
        End Function

        ''' <summary>The component by nickname (a visible one first) or by class name.</summary>
        Public Function FindComponent(ByVal components As List(Of GH_Component), ByVal name As String) As GH_Component
            ' Matching runs in three passes: a non-hidden component with that nickname, then any
            ' with it, then one whose class name is exactly the name. Each pass takes the first in
            ' load order, and Nothing from all three is reported by Main.
            Dim byNick As GH_Component = components.Find(Function(c) c.NickName = name AndAlso c.Exposure <> GH_Exposure.hidden)
            If byNick Is Nothing Then byNick = components.Find(Function(c) c.NickName = name)
            If byNick IsNot Nothing Then Return byNick
            Return components.Find(Function(c) c.GetType().Name = name)
        End Function

        Private Function Num(ByVal text As String) As Double
            ' The invariant culture fixes the dot as the decimal separator on any machine, which
            ' leaves the comma free to separate coordinates in Pt.
            Return Double.Parse(text, CultureInfo.InvariantCulture)
        End Function

        Private Function Pt(ByVal text As String) As On3dPoint
            ' Fewer than three parts throws, and parts after the third are ignored, so "1,2,3,4"
            ' gives (1,2,3).
            Dim c As String() = text.Split(","c)
            Return New On3dPoint(Num(c(0)), Num(c(1)), Num(c(2)))
        End Function

        Private Function Vec(ByVal text As String) As On3dVector
            Dim p As On3dPoint = Pt(text)
            Return New On3dVector(p.x, p.y, p.z)
        End Function

        Private Function Points(ByVal text As String) As List(Of On3dPoint)
            Dim list As New List(Of On3dPoint)
            ' Empty entries are dropped, so "0,0,0  1,0,0" with two spaces still gives two points.
            For Each p As String In text.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                list.Add(Pt(p))
            Next
            Return list
        End Function

        Private Function Curve(ByVal text As String) As OnCurve
            If text.StartsWith("nurbs:") Then
                Dim rest As String = text.Substring(6).Trim()
                ' The integer before the first space becomes the constructor's first argument and
                ' the rest become the points: "nurbs:3 0,0,0 1,1,0 2,0,0 3,1,0" gives 3 and four
                ' points. With no space, IndexOf gives -1 and Substring throws.
                Dim space As Integer = rest.IndexOf(" "c)
                Return New OnNurbsCurve(Integer.Parse(rest.Substring(0, space)), Points(rest.Substring(space)))
            End If
            ' Text without the nurbs: prefix is read as polyline vertices, in the order given.
            Dim pline As New OnPolyline()
            pline.AddRange(Points(text))
            Return New OnPolylineCurve(pline)
        End Function

        Private Function Surface(ByVal text As String) As OnNurbsSurface
            Dim c As List(Of On3dPoint) = Points(text)
            ' The first four points are the corners, passed on in the order given; extra points
            ' are ignored and fewer than four throw.
            Return OnNurbsSurface.FromCorners(c(0), c(1), c(2), c(3))
        End Function

        ''' <summary>Reads one typed value as the plain value of the parameter's kind.</summary>
        Public Function ParseValue(ByVal kind As Type, ByVal text As String) As Object
            text = text.Trim()
            ' Kinds are compared with Is, so only these exact types take the plain branches. Any
            ' other Kind, such as IGH_GeometricGoo from Register_GeometryParam, falls through to
            ' the prefixed geometry below.
            If kind Is GetType(GH_Number) Then Return Num(text)
            If kind Is GetType(GH_Integer) Then Return Integer.Parse(text, CultureInfo.InvariantCulture)
            If kind Is GetType(GH_Boolean) Then Return Boolean.Parse(text)
            If kind Is GetType(GH_Point) Then Return Pt(text)
            If kind Is GetType(GH_Vector) Then Return Vec(text)
            If kind Is GetType(GH_Curve) Then Return Curve(text)
            If kind Is GetType(GH_Surface) Then Return Surface(text)
            If kind Is GetType(GH_Plane) Then
                Dim n As String() = text.Split(","c)
                ' With fewer than nine numbers only the origin is read, since Pt ignores anything
                ' past the third, and the axes are world X and Y: "0,0,5" is the XY plane lifted
                ' to z = 5.
                If n.Length < 9 Then Return New OnPlane(Pt(text), New On3dVector(1, 0, 0), New On3dVector(0, 1, 0))
                ' Nine or more numbers are read in threes as origin, X axis and Y axis, as in
                ' "0,0,0,0,1,0,-1,0,0"; numbers past the ninth are ignored.
                Return New OnPlane(Pt(String.Join(",", n, 0, 3)), Vec(String.Join(",", n, 3, 3)), Vec(String.Join(",", n, 6, 3)))
            End If
            ' Geometry: the kind first, as in "line:0,0,0 1,0,0".
            Dim colon As Integer = text.IndexOf(":"c)
            ' In "line:0,0,0 1,0,0" the colon is at 4, so the kind is "line" and rest is "0,0,0
            ' 1,0,0". Text with no colon gives -1, and the Substring in the Select throws
            ' ArgumentOutOfRangeException before the ArgumentException below is reached.
            Dim rest As String = text.Substring(colon + 1)
            Select Case text.Substring(0, colon)
                Case "point" : Return Pt(rest)
                ' A prefixed plane is parsed like a plain GH_Plane value, so both plane forms work
                ' after "plane:".
                Case "plane" : Return ParseValue(GetType(GH_Plane), rest)
                Case "line" : Dim p As List(Of On3dPoint) = Points(rest) : Return New OnLine(p(0), p(1))
                Case "arc" : Dim p As List(Of On3dPoint) = Points(rest) : Return New OnArc(p(0), p(1), p(2))
                Case "circle"
                    ' "circle:0,0,0 2" gives centre (0,0,0) and radius 2, in a plane parallel to
                    ' world XY through the centre.
                    Dim p As String() = rest.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                    Return New OnCircle(New OnPlane(Pt(p(0)), New On3dVector(1, 0, 0), New On3dVector(0, 1, 0)), Num(p(1)))
                Case "curve" : Return Curve(rest)
                Case "surface" : Return Surface(rest)
                Case "brep" : Return New OnBrep(Surface(rest))
                Case "mesh" : Return MeshFrom(Points(rest))
            End Select
            Throw New ArgumentException("Unknown geometry kind in '" & text & "'")
        End Function

        Private Function MeshFrom(ByVal corners As List(Of On3dPoint)) As OnMesh
            Dim mesh As New OnMesh()
            corners.ForEach(Sub(p) mesh.AddVertex(p))
            ' Three corners make one triangle; any other count makes one quad from the first four
            ' vertices, so vertices past the fourth are added but used by no face.
            If corners.Count = 3 Then mesh.AddFace(0, 1, 2) Else mesh.AddFace(0, 1, 2, 3)
            Return mesh
        End Function

        Private Sub PrintComponent(ByVal c As GH_Component)
            Console.WriteLine("{0}/{1}: {2} ({3}) [{4}] {5}", c.Category, c.SubCategory, c.Name, c.NickName, c.Exposure, c.ComponentGuid)
            For Each p As GH_Param In c.Params.Input
                ' Shows how SolveInstance gets this input: the whole branch for list access, one
                ' matched item otherwise.
                Console.WriteLine("    in  {0} ({1}) {2}", p.Name, p.NickName, If(p.ListAccess, "list", "item"))
            Next
            For Each p As GH_Param In c.Params.Output
                Console.WriteLine("    out {0} ({1})", p.Name, p.NickName)
            Next
        End Sub

        Private Sub PrintSolution(ByVal c As GH_Component)
            For Each p As GH_Param In c.Params.Output
                Console.WriteLine("{0} ({1}):", p.Name, p.NickName)
                ' Branches print in the order the output tree holds them, and a Nothing item
                ' prints as Null instead of failing on ToString.
                For k As Integer = 0 To p.VolatileData.Paths.Count - 1
                    Dim branch As IList(Of IGH_Goo) = p.VolatileData.Branch(k)
                    For i As Integer = 0 To branch.Count - 1
                        Console.WriteLine("  {0} [{1}] {2}", p.VolatileData.Paths(k), i, If(branch(i) Is Nothing, "Null", branch(i).ToString()))
                    Next
                Next
            Next
            For Each level As GH_RuntimeMessageLevel In [Enum].GetValues(GetType(GH_RuntimeMessageLevel))
                ' RuntimeMessages gives an empty list for a level with no messages, so every level
                ' can be read without a check.
                For Each m As String In c.RuntimeMessages(level)
                    Console.WriteLine("{0}: {1}", level, m)
                Next
            Next
            ' A new conduit per print: Redraw clears what was drawn before and asks the component
            ' to BakePreview, so only the current solution's vectors are listed.
            Dim conduit As New GH_Conduit()
            conduit.Redraw(c)
            For Each d As KeyValuePair(Of OnLine, OnColor) In conduit.Drawn
                Console.WriteLine("Drawn {0} in colour {1}", d.Key, d.Value)
            Next
        End Sub

        Public Function Main(ByVal args As String()) As Integer
            Dim components As List(Of GH_Component) = LoadComponents(LoadPlugin())
            If args.Length = 0 Then
                components.ForEach(AddressOf PrintComponent)
                Console.WriteLine("{0} components", components.Count)
                Return 0
            End If
            Dim c As GH_Component = FindComponent(components, args(0))
            ' An unknown name is reported on standard error, with exit code 1.
            If c Is Nothing Then Console.Error.WriteLine("No component named " & args(0)) : Return 1
            Dim menuText As String = Nothing
            Dim inputs As New List(Of String)
            For i As Integer = 1 To args.Length - 1
                ' Assigning i inside the loop skips the argument taken as menu text: "Name 1,0,0
                ' --menu X 2" gives inputs 1,0,0 and 2 and menu text X. A --menu with nothing
                ' after it is kept as an input.
                If args(i) = "--menu" AndAlso i + 1 < args.Length Then menuText = args(i + 1) : i += 1 Else inputs.Add(args(i))
            Next
            ' Inputs pair with parameters by position, and extra inputs are ignored. A parameter
            ' with no input holds no data, so ComputeData uses its default, skips it when
            ' optional, or stops with a warning.
            For i As Integer = 0 To Math.Min(inputs.Count, c.Params.Input.Count) - 1
                ' "-" leaves this parameter empty while later ones are still filled.
                If inputs(i) = "-" Then Continue For
                Dim p As GH_Param = c.Params.Input(i)
                ' Values separated by ';' all go into branch {0}, so "1;2;3" gives three items,
                ' which ComputeData matches longest-list against other item inputs.
                For Each text As String In inputs(i).Split(";"c)
                    p.AddVolatileData(New GH_Path(0), ParseValue(p.Kind, text))
                Next
            Next
            ' ComputeData first clears outputs and messages, so only this solution is printed.
            c.ComputeData()
            PrintSolution(c)
            If menuText IsNot Nothing Then
                ' A fresh menu is built, and each item whose text equals the menu text exactly is
                ' clicked; the solution is then printed again to show any change. With no match
                ' nothing more is printed.
                For Each item As ToolStripItem In c.AppendMenuItems(New ContextMenuStrip()).Items
                    If item.Text = menuText Then
                        Console.WriteLine("-- clicked '{0}'", menuText)
                        item.PerformClick()
                        PrintSolution(c)
                    End If
                Next
            End If
            Return 0
        End Function

    End Module

End Namespace
