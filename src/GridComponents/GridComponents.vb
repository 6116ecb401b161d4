' Two Grasshopper components build geometry. The first lays equilateral triangles on a plane,
' alternating up and down, with one output branch per column and each triangle's centroid
' alongside. The second places N points on a sphere. It starts from seeded random points on a unit
' sphere, then repeats a loop: push the points apart, project them back onto the sphere, and carry
' half of each move forward. The loop ends once the largest per-point move is small, and the
' result is then scaled to the input centre and radius. The nested value type P carries the
' simulation vectors, and its helpers change fields in place.
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS

Namespace GridComponents

    Public Class Component_TriangularGrid
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Triangular", "TriGrid", "2D grid with triangular cells", "Vector", "Grids")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.Register_PlaneParam("Plane", "P", "Base plane for grid", New OnPlane(OnPlane.World_xy), False)
            pManager.Register_DoubleParam("Size", "S", "Size of triangle edges", 1.0, False)
            pManager.Register_IntegerParam("Extent X", "Ex", "Number of grid cells in base plane x directions", 5, False)
            pManager.Register_IntegerParam("Extent Y", "Ey", "Number of grid cells in base plane y directions", 5, False)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.Register_CurveParam("Cells", "C", "Grid cell outlines")
            pManager.Register_PointParam("Points", "P", "Points at grid centers")
            ' Hides the Points output, parameter index 1, from the viewport preview.
            pManager.Param(1).Hidden = True
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.primary
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{86A9944B-DEA5-4126-9433-9E95FF07927A}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Internal_Icon_24x24() As Bitmap
            Get
                Return My.Resources.Default_24x24_TriangularGrid
            End Get
        End Property

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim basePath As GH_Path
            Dim extentX, extentY As Integer
            Dim branch As Integer

            Dim basePlane As OnPlane = Nothing
            If Not DA.GetData(0, basePlane) Then Return
            Dim edgeSize As Double
            If Not DA.GetData(1, edgeSize) Then Return
            If Not DA.GetData(2, extentX) Then Return
            If Not DA.GetData(3, extentY) Then Return

            ' Only the extents are checked; edgeSize goes into the coordinates unchanged.
            If extentX < 1 OrElse extentY < 1 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Grid extents cannot be less than 1.")
                Return
            End If

            Dim cells As GH_Structure(Of GH_Curve)
            Dim centers As GH_Structure(Of GH_Point)
            ' Height of an equilateral triangle, edge × √3/2; for edge 2 this is 1.732.
            Dim cellHeight As Double = edgeSize * Math.Sqrt(0.75)

            cells = New GH_Structure(Of GH_Curve)()
            centers = New GH_Structure(Of GH_Point)()

            ' Output paths start from the path and index that this solve targets on input 0, so
            ' each incoming plane gets its own sub-tree, with the column number appended below it.
            basePath = New GH_Path(DA.ParameterTargetPath(0))
            basePath = basePath.AppendElement(DA.ParameterTargetIndex(0))
            branch = -1

            ' Each column ix becomes one branch, and branch always equals ix; cells within it are
            ' ordered by row iy.
            For ix As Integer = 0 To extentX - 1
                branch += 1
                ' Columns start half an edge apart, so neighbouring columns overlap by half a
                ' triangle and interlock through their opposite orientations. With edge 1, ix = 2
                ' gives x0 = 1.0, x1 = 2.0 and xm = 1.5.
                Dim x0 As Double = ix * 0.5 * edgeSize
                Dim x1 As Double = x0 + edgeSize
                Dim xm As Double = 0.5 * (x0 + x1)

                Dim cellList As New List(Of GH_Curve)
                Dim centerList As New List(Of GH_Point)

                For iy As Integer = 0 To extentY - 1
                    ' Rows are stacked one triangle height apart, so row iy spans y0 to y1
                    ' exactly.
                    Dim y0 As Double = iy * cellHeight
                    Dim y1 As Double = y0 + cellHeight
                    Dim centerSum As Double

                    Dim outline As New OnPolyline()
                    ' Even ix + iy gives an upward triangle with its base on y0 and apex at (xm,
                    ' y1). Odd gives a downward one with its apex at (xm, y0) and its top edge on
                    ' y1.
                    If (ix + iy) Mod 2 = 0 Then
                        outline.Append(basePlane.PointAt(x0, y0))
                        outline.Append(basePlane.PointAt(x1, y0))
                        outline.Append(basePlane.PointAt(xm, y1))
                        ' The first point is repeated so the polyline is closed.
                        outline.Append(basePlane.PointAt(x0, y0))
                        ' centerSum is the sum of the three vertex heights, divided by 3 below to
                        ' give the centroid. For an upward cell in row 0 with edge 1: (0 + 0 +
                        ' 0.866) / 3 = 0.289.
                        centerSum = y0 + y0 + y1
                    Else
                        outline.Append(basePlane.PointAt(xm, y0))
                        outline.Append(basePlane.PointAt(x1, y1))
                        outline.Append(basePlane.PointAt(x0, y1))
                        outline.Append(basePlane.PointAt(xm, y0))
                        ' A downward cell has two vertices on y1, so its centroid sits higher. For
                        ' row 0 with edge 1: (0 + 0.866 + 0.866) / 3 = 0.577.
                        centerSum = y0 + y1 + y1
                    End If

                    cellList.Add(New GH_Curve(New OnPolylineCurve(outline)))
                    ' For both orientations the three vertex x values are x0, x1 and their
                    ' midpoint xm, so the centroid x is xm. The factor approximates 1/3.
                    centerList.Add(New GH_Point(basePlane.PointAt(xm, 0.3333333333333 * centerSum)))
                Next

                ' Cells and centres use the same path and order, so item i of a Cells branch
                ' matches item i of the same Points branch.
                cells.AppendRange(cellList, basePath.AppendElement(branch))
                centers.AppendRange(centerList, basePath.AppendElement(branch))
            Next

            DA.SetDataTree(0, cells)
            DA.SetDataTree(1, centers)
        End Sub

    End Class

    Public Class Component_SphericalDistribution
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Spherical Cloud", "SphCloud", "Distribution of points on a sphere", "Vector", "Grids")
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.secondary
            End Get
        End Property

        Protected Overrides ReadOnly Property Internal_Icon_24x24() As Bitmap
            Get
                Return My.Resources.Default_24x24_SphericalDistribution
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{FD68754E-6C60-44b2-9927-0A58146E0250}")
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.Register_PointParam("Center", "C", "Center of sphere", New On3dPoint(0.0, 0.0, 0.0), False)
            pManager.Register_DoubleParam("Radius", "R", "Radius of sphere", 10.0, False)
            pManager.Register_IntegerParam("Number", "N", "Number of particles to distribute", 20, False)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.Register_PointParam("Cloud", "C", "Particle cloud")
            pManager.Register_VectorParam("Normals", "N", "Particle normals")
        End Sub

        ''' <summary>
        ''' Each normal is the unit position from the simulation, so it points outward from the
        ''' centre.
        ''' </summary>
        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim center As On3dPoint = Nothing
            Dim cloud As P()
            Dim count As Integer
            Dim normals As List(Of GH_Vector)
            Dim particles As List(Of GH_Point)
            Dim radius As Double = 0.0
            count = 0

            If Not DA.GetData(0, center) Then Return
            If Not DA.GetData(1, radius) Then Return
            If Not DA.GetData(2, count) Then Return

            If radius <= 0.0 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Sphere radius must be larger than zero")
                Return
            End If
            ' Dispersal works on pairs, so a single point would have nothing to push against.
            If count <= 1 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Cloud needs to have at least 2 particles")
                Return
            End If

            cloud = CreateCloud(count)
            If cloud Is Nothing Then Return

            particles = New List(Of GH_Point)(count)
            normals = New List(Of GH_Vector)(count)

            For i As Integer = 0 To cloud.Length - 1
                ' Each point is centre + radius × unit position. For example, centre (1, 0, 0),
                ' radius 10 and unit (0, 0, 1) give (1, 0, 10).
                particles.Add(New GH_Point(center.x + radius * cloud(i).x, center.y + radius * cloud(i).y, center.z + radius * cloud(i).z))
                normals.Add(New GH_Vector(cloud(i).x, cloud(i).y, cloud(i).z))
            Next

            DA.SetDataList(0, particles)
            DA.SetDataList(1, normals)
        End Sub

        ''' <summary>
        ''' Works on the unit sphere. Arrays of a structure start zeroed, so velocity is (0, 0, 0)
        ''' for every point on the first pass.
        ''' </summary>
        Private Function CreateCloud(ByVal N As Integer) As P()
            Dim current As P() = New P(N - 1) {}
            Dim iteration As Integer
            Dim velocity As P() = New P(N - 1) {}
            ' A fixed seed means the same N always yields the same starting cloud, and with the
            ' fixed seed in DispersePoints, the same final cloud.
            Dim rnd As New Random(3456)

            For i As Integer = 0 To N - 1
                ' Coordinates fall in the cube from −1 up to but not including 1; the projection
                ' below moves them onto the sphere.
                current(i).x = 2.0 * rnd.NextDouble() - 1.0
                current(i).y = 2.0 * rnd.NextDouble() - 1.0
                current(i).z = 2.0 * rnd.NextDouble() - 1.0
            Next
            ConstrainPoints(current)

            iteration = 0
            Do
                iteration += 1
                ' Caps the simulation at 10000 passes when the threshold is never reached.
                If iteration > 10000 Then Exit Do

                ' P is a structure, so cloning the array copies each point's values. The in-place
                ' Add below therefore leaves current untouched, which MaxDeviation and Motion need
                ' for their comparison.
                Dim nextCloud As P() = DirectCast(current.Clone(), P())
                For i As Integer = 0 To nextCloud.Length - 1
                    ' Applies momentum: half of the previous pass's net move.
                    nextCloud(i).Add(velocity(i))
                Next

                DispersePoints(nextCloud)
                ConstrainPoints(nextCloud)

                Dim deviation As Double = MaxDeviation(current, nextCloud)
                ' Velocity comes from the net move after dispersal and projection, not from the
                ' raw forces.
                velocity = Motion(current, nextCloud, 0.5)
                current = nextCloud

                ' Stops once no point moved 0.005 or more, measured as |dx| + |dy| + |dz|.
                If deviation < 0.005 Then Exit Do
            Loop

            Return current
        End Function

        ''' <summary>
        ''' Every pair of points repels with strength inversely proportional to their distance; each
        ''' pass visits N(N−1)/2 pairs.
        ''' </summary>
        Private Sub DispersePoints(ByVal cloud As P())
            Dim forces As P() = New P(cloud.Length - 1) {}
            ' The seed is reset on each call, so the jitter sequence restarts on every pass.
            Dim rnd As New Random(54692)

            For i As Integer = 0 To cloud.Length - 2
                For j As Integer = i + 1 To cloud.Length - 1
                    Dim delta As New P(cloud(i), cloud(j))
                    Dim distSquared As Double = delta.LengthSquared()
                    ' A pair this close has no usable direction, so only point i gets a random
                    ' kick. Each component is an integer from −20 to 19, because Random.Next
                    ' excludes its upper bound.
                    If distSquared < 1.0E-32 Then
                        forces(i).Add(rnd.Next(-20, 20), rnd.Next(-20, 20), rnd.Next(-20, 20))
                    Else
                        ' delta runs from i to j. Dividing by the squared length leaves that
                        ' direction with magnitude 1/distance. Adding it to j pushes j away from
                        ' i, and the negated copy pushes i away from j. Two points 0.5 apart each
                        ' get a push of 2, which becomes 1.6 after the 0.8 scale.
                        delta.Div(distSquared)
                        forces(j).Add(delta)
                        delta.Mul(-1.0)
                        forces(i).Add(delta)
                    End If
                Next
            Next

            For i As Integer = 0 To cloud.Length - 1
                ' Damps every step. Points leave the sphere here and are projected back by the
                ' caller.
                forces(i).Mul(0.8)
                cloud(i).Add(forces(i))
            Next
        End Sub

        ''' <summary>
        ''' Scales every point to unit length, writing straight into the array elements.
        ''' </summary>
        Private Sub ConstrainPoints(ByVal cloud As P())
            For i As Integer = 0 To cloud.Length - 1
                Dim len As Double = cloud(i).Length()
                ' A point at the origin has no direction, so it is placed at (1, 0, 0).
                If len = 0.0 Then
                    cloud(i).x = 1.0
                    cloud(i).y = 0.0
                    cloud(i).z = 0.0
                Else
                    cloud(i).Div(len)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Sums the per-coordinate absolute differences over all points. B must be at least as long
        ''' as A, since it is indexed by A's length.
        ''' </summary>
        Private Function Deviation(ByVal A As P(), ByVal B As P()) As Double
            Dim total As Double = 0.0
            For i As Integer = 0 To A.Length - 1
                total += Math.Abs(B(i).x - A(i).x)
                total += Math.Abs(B(i).y - A(i).y)
                total += Math.Abs(B(i).z - A(i).z)
            Next
            Return total
        End Function

        ''' <summary>
        ''' Returns each point's move from A to B times the factor, the velocity for the next
        ''' iteration. For example, a move of (0.2, 0, 0) with factor 0.5 gives (0.1, 0, 0).
        ''' </summary>
        Private Function Motion(ByVal A As P(), ByVal B As P(), ByVal factor As Double) As P()
            Dim velocity As P() = New P(A.Length - 1) {}
            For i As Integer = 0 To A.Length - 1
                velocity(i) = New P(A(i), B(i))
                velocity(i).Mul(factor)
            Next
            Return velocity
        End Function

        ''' <summary>
        ''' Uses the same per-point measure as Deviation but keeps the largest. A move of (0.003,
        ''' −0.002, 0) counts 0.005, which does not fall below the stop threshold.
        ''' </summary>
        Private Function MaxDeviation(ByVal A As P(), ByVal B As P()) As Double
            Dim maximum As Double = 0.0
            For i As Integer = 0 To A.Length - 1
                Dim local As Double = 0.0
                local += Math.Abs(B(i).x - A(i).x)
                local += Math.Abs(B(i).y - A(i).y)
                local += Math.Abs(B(i).z - A(i).z)
                maximum = Math.Max(maximum, local)
            Next
            Return maximum
        End Function

        ''' <summary>
        ''' Mutable value type. Its methods change its own fields, so calling them on a copy, such
        ''' as a local taken from an array, leaves the array unchanged.
        ''' </summary>
        Public Structure P
            Public x As Double
            Public y As Double
            Public z As Double

            Public Sub New(ByVal nx As Double, ByVal ny As Double, ByVal nz As Double)
                x = nx
                y = ny
                z = nz
            End Sub

            Public Sub New(ByVal other As P)
                x = other.x
                y = other.y
                z = other.z
            End Sub

            ''' <summary>
            ''' The vector from A to B.
            ''' </summary>
            Public Sub New(ByVal A As P, ByVal B As P)
                x = B.x - A.x
                y = B.y - A.y
                z = B.z - A.z
            End Sub

            Public Function Distance(ByVal other As P) As Double
                Dim dx As Double = x - other.x
                Dim dy As Double = y - other.y
                Dim dz As Double = z - other.z
                Return Math.Sqrt(dx * dx + dy * dy + dz * dz)
            End Function

            Public Function DistanceSquared(ByVal other As P) As Double
                Dim dx As Double = x - other.x
                Dim dy As Double = y - other.y
                Dim dz As Double = z - other.z
                Return dx * dx + dy * dy + dz * dz
            End Function

            Public Function Length() As Double
                Return Math.Sqrt(x * x + y * y + z * z)
            End Function

            Public Function LengthSquared() As Double
                Return x * x + y * y + z * z
            End Function

            Public Sub Add(ByVal other As P)
                x += other.x
                y += other.y
                z += other.z
            End Sub

            Public Sub Add(ByVal ax As Double, ByVal ay As Double, ByVal az As Double)
                x += ax
                y += ay
                z += az
            End Sub

            Public Sub Mul(ByVal factor As Double)
                x *= factor
                y *= factor
                z *= factor
            End Sub

            ''' <summary>
            ''' Multiplies by the reciprocal; callers check for a zero or near-zero length before
            ''' dividing.
            ''' </summary>
            Public Sub Div(ByVal factor As Double)
                Mul(1.0 / factor)
            End Sub
        End Structure

    End Class

End Namespace
