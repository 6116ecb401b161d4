' Builds one point from cylindrical coordinates measured in a base plane. The angle and radius
' give the local x and y, and the elevation is the third plane coordinate. The inputs default to
' the world XY plane, angle 0, radius 1 and elevation 0. If any input is missing or invalid, no
' point is output.
Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace PointComponents
    Public Class Component_PointCylindrical
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Point Cylindrical", "Pt", "Create a point from cylindrical {angle,radius,elevation} coordinates.", "Vector", "Point")
        End Sub
        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.secondary
            End Get
        End Property
        Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_CylindricalPoint
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{23603075-BE64-4d86-9294-C3C125A12104}")
            End Get
        End Property
        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.Register_PlaneParam("Base plane", "P", "Plane defining cylindrical coordinate space", New OnPlane(OnPlane.World_xy), False)
            ' The angle is measured from the plane's X axis toward its Y axis, in radians, not
            ' degrees.
            pManager.Register_DoubleParam("Angle", "A", "Angle in radians for P(x,y) rotation", 0.0#, False)
            pManager.Register_DoubleParam("Radius", "R", "Radius of cylinder", 1.0#, False)
            pManager.Register_DoubleParam("Elevation", "E", "Elevation of point", 0.0#, False)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.Register_PointParam("Point", "Pt", "Cylindrical point coordinate")
        End Sub
        Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
            Dim plane As GH_Plane
            Dim theta As GH_Number
            Dim rho As GH_Number
            Dim z As GH_Number
            Dim pt As On3dPoint
            Dim x As Double
            Dim y As Double

            ' These start as Nothing because GetData fills them by reference and leaves them unset
            ' on failure.
            plane = Nothing
            theta = Nothing
            rho = Nothing
            z = Nothing

            ' Each input must be read before the validity checks below can run on it.
            If (Not iData.GetData(0, plane)) Then Return
            If (Not iData.GetData(1, theta)) Then Return
            If (Not iData.GetData(2, rho)) Then Return
            If (Not iData.GetData(3, z)) Then Return

            ' A failed check on any of the four inputs leaves the output unset for this solve.
            If (Not plane.IsValid) Then Return
            If (Not theta.IsValid) Then Return
            If (Not rho.IsValid) Then Return
            If (Not z.IsValid) Then Return

            ' Compute point
            x = rho.Value * Math.Cos(theta.Value)
            ' For example, angle pi/2 with radius 2 gives x = 0 and y = 2. A negative radius mirrors
            ' the point through the plane origin.
            y = rho.Value * Math.Sin(theta.Value)
            ' PointAt maps plane coordinates to world space through the plane's origin and axes.
            ' With the world XY plane, angle 0, radius 1 and elevation 3, the result is (1, 0, 3).
            pt = plane.PointAt(x, y, z.Value)
            iData.SetData(0, pt)
        End Sub
    End Class
End Namespace
