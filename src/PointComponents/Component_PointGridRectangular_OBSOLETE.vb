' Generates a grid of points in a base plane, centred on the plane origin and spaced evenly in
' both directions. It also outputs a closed outline polyline and a centre plane for each grid
' cell. Each count n spans indices -n to n, so it yields 2n+1 points and 2n cells along that axis.
' Points are listed with the Y index varying fastest inside the X index. Cells and centres follow
' the same order.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace PointComponents
    Public Class Component_PointGridRectangular_OBSOLETE
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Grid Rectangular [OBSOLETE]", "RecGrid", "Generate a rectangular grid.", "Vector", "Point")
        End Sub
        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                ' A hidden exposure keeps the component off the toolbar while existing definitions
                ' that use it still load.
                Return GH_Exposure.hidden
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{99F1E47C-978D-468f-BB3D-A3DF44552A8E}")
            End Get
        End Property
        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.Register_PlaneParam("Base plane", "P", "Base plane of point grid", New OnPlane(OnPlane.World_xy), False)
            pManager.Register_IntegerParam("X count", "X", "Number of steps along the plane X direction", 5, False)
            pManager.Register_IntegerParam("Y count", "Y", "Number of steps along the plane Y direction", 5, False)
            pManager.Register_DoubleParam("Grid Size", "S", "Distance between points", 1#, False)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.Register_PointParam("Grid", "G", "Resulting point grid")
            pManager.Register_CurveParam("Cells", "C", "Grid cell outlines")
            pManager.Register_PlaneParam("Centers", "M", "Grid cell centers")
            ' The viewport preview of the third output, the Centers planes, is switched off by
            ' default.
            pManager.Param(2).Hidden = True
        End Sub
        Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
            Dim gridPlane As GH_Plane = Nothing
            Dim xDivCount As GH_Integer = Nothing
            Dim yDivCount As GH_Integer = Nothing
            Dim gridSize As GH_Number = Nothing

            If Not iData.GetData(0, gridPlane) Then Return
            If Not iData.GetData(1, xDivCount) Then Return
            If Not iData.GetData(2, yDivCount) Then Return
            If Not iData.GetData(3, gridSize) Then Return

            ' Any invalid input ends the solve before anything is output.
            If Not gridPlane.IsValid Then Return
            If Not xDivCount.IsValid Then Return
            If Not yDivCount.IsValid Then Return
            If Not gridSize.IsValid Then Return

            ' Negative counts act like positive ones, so -3 and 3 both give 7 columns. Zero gives
            ' a single row or column of points and no cells. Integer.MinValue would make Math.Abs
            ' throw an OverflowException.
            Dim xDivisions As Integer = Math.Abs(CInt(xDivCount))
            Dim yDivisions As Integer = Math.Abs(CInt(yDivCount))

            'Output Points

            Dim outputPoints As List(Of GH_Point) = New List(Of GH_Point)
            Dim x As Double
            Dim y As Double
            Dim indexX As Integer
            Dim indexY As Integer
            ' With X = 2 and Y = 1 the loops produce 5 × 3 = 15 points, from (-2s, -s) to (2s, s)
            ' in plane coordinates.
            For indexX = -xDivisions To xDivisions
                For indexY = -yDivisions To yDivisions
                    ' The grid size is not made absolute: a negative size mirrors the grid through
                    ' the origin, and zero puts every point on the origin.
                    x = indexX * gridSize.Value
                    y = indexY * gridSize.Value
                    outputPoints.Add(New GH_Point(gridPlane.PointAt(x, y)))
                Next
            Next

            iData.SetDataList(0, outputPoints)

            'Output Cells and Centers

            Dim outputCells As List(Of GH_Curve) = New List(Of GH_Curve)
            Dim outputCenters As List(Of GH_Plane) = New List(Of GH_Plane)
            Dim cell As OnPolyline
            ' The upper bound stops one short because each cell spans from index k to k+1. A zero
            ' count makes this range empty, so no cells or centres are output.
            For indexX = -xDivisions To xDivisions - 1
                For indexY = -yDivisions To yDivisions - 1
                    cell = New OnPolyline
                    ' The corners go lower-left, lower-right, upper-right, upper-left in plane
                    ' coordinates, which runs counter-clockwise about the plane normal when the
                    ' size is positive.
                    cell.Append(gridPlane.PointAt((indexX + 0) * gridSize.Value, (indexY + 0) * gridSize.Value))
                    cell.Append(gridPlane.PointAt((indexX + 1) * gridSize.Value, (indexY + 0) * gridSize.Value))
                    cell.Append(gridPlane.PointAt((indexX + 1) * gridSize.Value, (indexY + 1) * gridSize.Value))
                    cell.Append(gridPlane.PointAt((indexX + 0) * gridSize.Value, (indexY + 1) * gridSize.Value))
                    ' Repeating the first corner closes the outline, giving a five-vertex
                    ' polyline.
                    cell.Append(cell.First)
                    outputCells.Add(New GH_Curve(New OnPolylineCurve(cell)))
                    ' Copying the grid plane keeps its axes. Only the origin is moved to the cell
                    ' centre at ((k+0.5)s, (m+0.5)s).
                    Dim outputPlane As OnPlane = New OnPlane(gridPlane)
                    outputPlane.origin = gridPlane.PointAt((indexX + 0.5) * gridSize.Value, (indexY + 0.5) * gridSize.Value)
                    outputCenters.Add(New GH_Plane(outputPlane))
                Next
            Next

            ' The cell and centre lists are built in the same loop, so entry j of each belongs to
            ' the same cell.
            iData.SetDataList(1, outputCells)
            iData.SetDataList(2, outputCenters)

        End Sub
    End Class
End Namespace
