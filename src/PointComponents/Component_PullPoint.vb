Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms

Imports Grasshopper.Kernel
Imports Grasshopper.GUI
Imports Grasshopper.GUI.Base
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace PointComponents
    ''' <summary>
    ''' Pulls a point onto points, planes, lines, arcs, circles, curves, surfaces, breps or meshes.
    ''' It returns either the single closest result or one result per geometry item.
    ''' </summary>
    Public Class Component_PullPoint
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Pull Point", "Pull", "Pull a point to a variety of geometry.", "Vector", "Point")
        End Sub
        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.tertiary
            End Get
        End Property
        Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_GenericClosestPoint
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{CF3A0865-4882-46bd-91A1-D512ACF95BE4}")
            End Get
        End Property
        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.Register_PointParam("Point", "P", "Point to search from", False)
            pManager.Register_GeometryParam("Geometry", "G", "Geometry that pulls", True)
            ' C defaults to True, which selects the single-closest mode.
            pManager.Register_BooleanParam("Closest", "C", "Only return the closest pull", True, False)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.Register_PointParam("Closest Point", "P", "Point in [S] closest to [P]")
            pManager.Register_DoubleParam("Distance", "D", "Distance between [P] and its projection onto [G]")
        End Sub
        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim GH_pt As GH_Point = Nothing
            Dim pt As On3dPoint, GH_closest As GH_Boolean = Nothing
            Dim IGH_g As List(Of IGH_GeometricGoo) = New List(Of IGH_GeometricGoo)

            ' Retrieve data from connected inputs
            If Not DA.GetData(0, GH_pt) Then Exit Sub
            If Not DA.GetData(2, GH_closest) Then Exit Sub
            If Not DA.GetDataList(1, IGH_g) Then Exit Sub

            ' Abort solver if any data is invalid
            If (Not GH_pt.IsValid) Then Exit Sub
            ' An empty geometry list ends the solve with no outputs set.
            If (IGH_g.Count = 0) Then Exit Sub

            ' Retrieve point
            pt = GH_pt.Point

            If GH_closest.Value Then
                ' Since we are only interested in the closest point,
                ' Iterate throughout the geometry, and output the
                ' closest point and its corresponding distance.

                Dim l_test As Double = Double.MaxValue ' The distance to beat
                ' If no member yields a point, the point output is Nothing and the distance output
                ' is left empty.
                Dim p_closest As On3dPoint = Nothing ' The point to beat

                Dim IGH_gMember As IGH_GeometricGoo

                For Each IGH_gMember In IGH_g
                    ' If the member is null, do nothing
                    If IGH_gMember Is Nothing Then Continue For
                    ' Collect coordinates of closest point
                    Dim p_test As On3dPoint = ClosestPoint(pt, IGH_gMember)
                    If p_test Is Nothing Then Continue For
                    ' Collect the different in distance
                    Dim l_member As Double = p_test.DistanceTo(pt)
                    ' Test for closest-ness
                    If l_member < l_test Then
                        ' Better test distance and point of reference
                        l_test = l_member
                        p_closest = p_test
                    End If
                Next

                'Assign closest point and distance values to their respective parameters
                DA.SetData(0, p_closest)
                If p_closest IsNot Nothing Then DA.SetData(1, l_test)
            Else
                ' Initially declare a list of GH_Point, and GH_Number 
                ' ,wherein we will copy all the point coordinates
                Dim GH_ptList As List(Of GH_Point) = New List(Of GH_Point)
                Dim GH_numList As List(Of GH_Number) = New List(Of GH_Number)

                Dim IGH_gMember As IGH_GeometricGoo
                ' we will be using for loop, iterating all the geometries
                For Each IGH_gMember In IGH_g

                    ' Null entries and failed pulls add Nothing to both lists, so each output item
                    ' stays at the same position as its geometry input.
                    If IGH_gMember Is Nothing Then    ' if the iGeometryGoo is empy, add Nothing on GH_pt() 
                        GH_ptList.Add(Nothing)
                        GH_numList.Add(Nothing)
                        Continue For
                    End If
                    ' else, retrieving the coordinate values,
                    Dim mPt As On3dPoint = ClosestPoint(pt, IGH_gMember)
                    ' if the point is nothing, since it was a result of being the closest point, so if it was empty, add nothing value
                    If mPt Is Nothing Then
                        GH_ptList.Add(Nothing)
                        GH_numList.Add(Nothing)
                        Continue For
                    End If
                    ' if it's an acceptable coordinates, get the distance of it
                    Dim l As Double = mPt.DistanceTo(pt)
                    'Print the new Point and new Distance value on their respective Data Paths
                    GH_ptList.Add(New GH_Point(mPt))
                    GH_numList.Add(New GH_Number(l))
                Next
                ' Both lists have one entry per geometry item, in input order.
                DA.SetDataList(0, GH_ptList)
                DA.SetDataList(1, GH_numList)
            End If

        End Sub

        '''----------------------------------------------------------
        ''' <summary>
        '''     Find closest point on a geometric goo.</summary>
        ''' <param name="geo">
        '''     (IGH_GeometricGoo) A geometric component.</param>
        ''' <returns>
        '''     (On3dPoint) The point in question; Nothing on failure.</returns>
        '''----------------------------------------------------------
        Public Shared Function ClosestPoint(ByVal pt As IOn3dPoint, ByVal geo As IGH_GeometricGoo) As On3dPoint

            ' Initial validity check
            If (Not geo.IsValid) Then Return Nothing

            ' Test for geometry types
            If (TypeOf (geo) Is GH_Point) Then
                ' A point pulls to itself. A new On3dPoint is returned rather than the goo's own
                ' point.
                Dim geo_pt As GH_Point = geo
                Return New On3dPoint(geo_pt.Point())
            ElseIf (TypeOf (geo) Is GH_Plane) Then
                Dim geo_pln As GH_Plane = geo
                ' Planes are unbounded, so this gives the foot of the perpendicular from pt.
                Return geo_pln.ClosestPointTo(pt)
            ElseIf (TypeOf (geo) Is GH_Line) Then
                Dim geo_ln As GH_Line = geo
                Dim t0 As Double
                geo_ln.ClosestPointTo(pt, t0)
                ' Clamping t0 to [0,1] keeps the result on the segment. For a line from (0,0,0) to
                ' (10,0,0) and pt at (14,3,0), t0 = 1.4 becomes 1, giving (10,0,0).
                t0 = Math.Max(t0, 0)
                t0 = Math.Min(t0, 1)
                Return geo_ln.PointAt(t0)
            ElseIf (TypeOf (geo) Is GH_Arc) Then
                Dim geo_arc As GH_Arc = geo
                Dim t0 As Double
                geo_arc.ClosestPointTo(pt, t0)
                ' The arc parameter from ClosestPointTo is used as returned, with no clamping.
                Return geo_arc.PointAt(t0)
            ElseIf (TypeOf (geo) Is GH_Circle) Then
                Dim geo_circle As GH_Circle = geo
                Dim t0 As Double
                geo_circle.ClosestPointTo(pt, t0)
                Return geo_circle.PointAt(t0)
            Else
                If (TypeOf (geo) Is GH_Curve) Then
                    Dim geo_crv As GH_Curve = geo
                    Dim t0 As Double
                    geo_crv.Curve.GetClosestPoint(pt, t0)
                    Return geo_crv.Curve.PointAt(t0)
                ElseIf (TypeOf (geo) Is GH_Surface) Then
                    Dim geo_srf As GH_Surface = geo
                    Dim u As Double, v As Double, srfPt As On3dPoint = Nothing
                    ' srfPt starts as Nothing, so Nothing is returned unless ProjectTrimmed
                    ' assigns it.
                    geo_srf.ProjectTrimmed(pt, u, v, srfPt)
                    Return srfPt
                ElseIf (TypeOf (geo) Is GH_Brep) Then
                    Dim geo_brp As GH_Brep = geo
                    Dim brpPt As On3dPoint = Nothing
                    ' brpPt starts as Nothing, so Nothing is returned unless Project assigns it.
                    geo_brp.Project(pt, brpPt)
                    Return brpPt
                ElseIf (TypeOf (geo) Is GH_Mesh) Then
                    Dim geo_msh As GH_Mesh = geo
                    ' A unit-step segment from pt toward (pt.x+1, pt.y+1, pt.z+1) is pulled onto
                    ' the mesh with tolerance 0.0001. The first vertex of the pulled polyline is
                    ' then returned, or Nothing when nothing is pulled.
                    Dim dir As OnLineCurve = New OnLineCurve(pt, New On3dPoint(pt.x + 1, pt.y + 1, pt.z + 1))
                    Dim pKrv As OnPolylineCurve = RhUtil.RhinoPullCurveToMesh(dir, geo_msh.Mesh, 0.0001)
                    If pKrv Is Nothing Then Return Nothing
                    Return pKrv.m_pline(0)
                End If
            End If

            ' On failure, return Nothing
            Return Nothing

        End Function
    End Class
End Namespace
