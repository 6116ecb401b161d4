' Builds flat 2D grids on a base plane: square and rectangular cells with their corner points, and
' hexagonal cells with their center points. Each SolveInstance reads its inputs, rejects extents
' below 1 with a warning, lays out cells in plane-local coordinates, and maps them to world space
' through plane.PointAt. Results go into two data trees with one branch per column along the
' plane's x axis, items ordered along y. The three classes share this loop structure and differ in
' cell shape, spacing and which points they emit.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data

Namespace GridComponents
  Public Class Component_SquareGrid : Inherits GH_Component

#Region " Constructors "

    Public Sub New()
      MyBase.New("Square", "SqGrid", "2D grid with square cells", "Vector", "Grids")
    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("40efea60-1902-4c28-8020-27abbb7a1449")
      End Get
    End Property

#End Region

#Region " Overrides "

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_SquareGrid
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.Register_PlaneParam("Plane", "P", "Base plane for grid", New RMA.OpenNURBS.OnPlane(RMA.OpenNURBS.OnPlane.World_xy), False)
      pManager.Register_DoubleParam("Size", "S", "Size of grid cells", 1.0, False)
      pManager.Register_IntegerParam("Extent X", "Ex", "Number of grid cells in base plane x direction", 5, False)
      pManager.Register_IntegerParam("Extent Y", "Ey", "Number of grid cells in base plane y direction", 5, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.Register_CurveParam("Cells", "C", "Grid cell outlines")
      pManager.Register_PointParam("Points", "P", "Points at grid corners")
      pManager.Param(1).Hidden = True
    End Sub

    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
      Get
        Return GH_Exposure.secondary
      End Get
    End Property

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

      'Collect input parameters

      Dim plane As RMA.OpenNURBS.OnPlane = Nothing
      Dim cell_size As Double
      Dim x_count As Integer
      Dim y_count As Integer

      If Not DA.GetData(0, plane) Then Return
      If Not DA.GetData(1, cell_size) Then Return
      If Not DA.GetData(2, x_count) Then Return
      If Not DA.GetData(3, y_count) Then Return

      ' Extents must be at least 1; a smaller value posts a warning and leaves both outputs unset.
      If x_count < 1 OrElse y_count < 1 Then

        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Grid extents cannot be less than 1.")

        Return
      End If

      Dim cell_outlines As New GH_Structure(Of GH_Curve)()
      Dim cell_points As New GH_Structure(Of GH_Point)()
      ' Paths start from input 0's path plus its item index, so each plane processed in a run gets
      ' its own subtree, under which the column branches are added.
      Dim Data_Path As GH_Path = New GH_Path(DA.ParameterTargetPath(0))
      Data_Path = Data_Path.AppendElement(DA.ParameterTargetIndex(0))

      Dim Top_Path As Integer = -1

      ' The loop runs to x_count inclusive because corners need one more column than cells, and
      ' the extra pass adds only points. Example: Ex 2 and Ey 1 give three point branches of two
      ' points each and two outline branches of one cell each.
      For i As Integer = 0 To x_count

        'USE THE INDEX I to count the sorts

        Top_Path = Top_Path + 1

        Dim x0 As Double = i * cell_size
        Dim x1 As Double = x0 + cell_size

        Dim layer_outlines As New List(Of GH_Curve)()
        Dim layer_points As New List(Of GH_Point)()

        For j As Integer = 0 To y_count

          Dim y0 As Double = j * cell_size
          Dim y1 As Double = y0 + cell_size

          ' Cells exist only below the last row and column index, so the final i and j passes
          ' contribute corners only.
          If i < x_count AndAlso j < y_count Then
            Dim outline As New RMA.OpenNURBS.OnPolyline()
            outline.Append(plane.PointAt(x0, y0))
            outline.Append(plane.PointAt(x1, y0))
            outline.Append(plane.PointAt(x1, y1))
            outline.Append(plane.PointAt(x0, y1))
            ' Repeating the first corner closes the polyline into a four-sided loop of five
            ' points.
            outline.Append(plane.PointAt(x0, y0))
            layer_outlines.Add(New GH_Curve(New RMA.OpenNURBS.OnPolylineCurve(outline)))
          End If

          ' Each pass adds the lower-left corner of cell (i, j), and over all passes this covers
          ' every grid vertex exactly once.
          layer_points.Add(New GH_Point(plane.PointAt(x0, y0)))

        Next j

        cell_points.AppendRange(layer_points, Data_Path.AppendElement(Top_Path))

        ' The last column has no outlines, so only its points are appended.
        If i < x_count Then
          cell_outlines.AppendRange(layer_outlines, Data_Path.AppendElement(Top_Path))
        End If

      Next i

      DA.SetDataTree(0, cell_outlines)
      DA.SetDataTree(1, cell_points)

    End Sub

#End Region

  End Class

  ''' <summary>
  ''' Same layout as the square grid, but with separate cell sizes along the plane's x and y axes.
  ''' </summary>
  Public Class Component_RectangularGrid : Inherits GH_Component

#Region " Constructors "

    Public Sub New()
      MyBase.New("Rectangular", "RecGrid", "2D grid with rectangular cells", "Vector", "Grids")
    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("fdedcd0a-ad40-4307-959d-d2891e2f533e")
      End Get
    End Property

#End Region

#Region " Overrides "

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_RectangularGrid
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.Register_PlaneParam("Plane", "P", "Base plane for grid", New RMA.OpenNURBS.OnPlane(RMA.OpenNURBS.OnPlane.World_xy), False)
      pManager.Register_DoubleParam("Size X", "Sx", "Size of grid cells in base plane x-direction", 1.0, False)
      pManager.Register_DoubleParam("Size Y", "Sy", "Size of grid cells in base plane y-direction", 2.0, False)
      pManager.Register_IntegerParam("Extent X", "Ex", "Number of grid cells in base plane x direction", 10, False)
      pManager.Register_IntegerParam("Extent Y", "Ey", "Number of grid cells in base plane y direction", 5, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.Register_CurveParam("Cells", "C", "Grid cell outlines")
      pManager.Register_PointParam("Points", "P", "Points at grid corners")
      pManager.Param(1).Hidden = True
    End Sub

    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
      Get
        Return GH_Exposure.secondary
      End Get
    End Property

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

      'Collect input parameters

      Dim plane As RMA.OpenNURBS.OnPlane = Nothing
      Dim cell_size_x As Double
      Dim cell_size_y As Double
      Dim x_count As Integer
      Dim y_count As Integer

      If Not DA.GetData(0, plane) Then Return
      If Not DA.GetData(1, cell_size_x) Then Return
      If Not DA.GetData(2, cell_size_y) Then Return
      If Not DA.GetData(3, x_count) Then Return
      If Not DA.GetData(4, y_count) Then Return

      ' Extents below 1 post a warning and return before any geometry is built.
      If x_count < 1 OrElse y_count < 1 Then

        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Grid extents cannot be less than 1.")

        Return
      End If

      Dim cell_outlines As New GH_Structure(Of GH_Curve)()
      Dim cell_points As New GH_Structure(Of GH_Point)()

      Dim Data_Path As GH_Path
      Data_Path = New GH_Path(DA.ParameterTargetPath(0))
      Data_Path = Data_Path.AppendElement(DA.ParameterTargetIndex(0))

      Dim Top_Path As Integer = -1

      ' The inclusive bound again yields x_count + 1 point columns but only x_count outline
      ' columns.
      For i As Integer = 0 To x_count

        'USE THE INDEX I to count the sorts

        Top_Path = Top_Path + 1

        Dim x0 As Double = i * cell_size_x
        Dim x1 As Double = x0 + cell_size_x

        Dim layer_outlines As New List(Of GH_Curve)()
        Dim layer_points As New List(Of GH_Point)()

        For j As Integer = 0 To y_count

          Dim y0 As Double = j * cell_size_y
          Dim y1 As Double = y0 + cell_size_y

          ' Example with Sx 1 and Sy 2: cell (1, 0) spans local corners (1, 0), (2, 0), (2, 2) and
          ' (1, 2) before PointAt maps them onto the plane.
          If i < x_count AndAlso j < y_count Then
            Dim outline As New RMA.OpenNURBS.OnPolyline()
            outline.Append(plane.PointAt(x0, y0))
            outline.Append(plane.PointAt(x1, y0))
            outline.Append(plane.PointAt(x1, y1))
            outline.Append(plane.PointAt(x0, y1))
            outline.Append(plane.PointAt(x0, y0))
            layer_outlines.Add(New GH_Curve(New RMA.OpenNURBS.OnPolylineCurve(outline)))
          End If
          ' Corner points come from the lower-left corner of every (i, j), including the extra
          ' last row and column.
          layer_points.Add(New GH_Point(plane.PointAt(x0, y0)))
        Next j

        cell_points.AppendRange(layer_points, Data_Path.AppendElement(Top_Path))

        ' Only the final column, which holds corners alone, is left out of the outline tree.
        If i < x_count Then
          cell_outlines.AppendRange(layer_outlines, Data_Path.AppendElement(Top_Path))
        End If

      Next

      DA.SetDataTree(0, cell_outlines)
      DA.SetDataTree(1, cell_points)

    End Sub

#End Region

  End Class

  ''' <summary>
  ''' Hexagonal grid whose cells are regular hexagons with circumradius Size and vertices pointing
  ''' along the plane's x axis; its points are the cell centers.
  ''' </summary>
  Public Class Component_HexagonalGrid : Inherits GH_Component

#Region " Constructors "

    Public Sub New()
      MyBase.New("Hexagonal", "HexGrid", "2D grid with hexagonal cells", "Vector", "Grids")
    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("125dc122-8544-4617-945e-bb9a0c101c50")
      End Get
    End Property

#End Region

#Region " Overrides "

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_HexagonalGrid
      End Get
    End Property


    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.Register_PlaneParam("Plane", "P", "Base plane for grid", New RMA.OpenNURBS.OnPlane(RMA.OpenNURBS.OnPlane.World_xy), False)
      pManager.Register_DoubleParam("Size", "S", "Size of hexagon radius", 1.0, False)
      pManager.Register_IntegerParam("Extent X", "Ex", "Number of grid cells in base plane x directions", 5, False)
      pManager.Register_IntegerParam("Extent Y", "Ey", "Number of grid cells in base plane y directions", 5, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.Register_CurveParam("Cells", "C", "Grid cell outlines")
      pManager.Register_PointParam("Points", "P", "Points at grid centers")
      pManager.Param(1).Hidden = True
    End Sub

    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
      Get
        Return GH_Exposure.secondary
      End Get
    End Property

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

      'Collect input parameters

      Dim plane As RMA.OpenNURBS.OnPlane = Nothing
      Dim cell_size As Double
      Dim x_count As Integer
      Dim y_count As Integer


      If Not DA.GetData(0, plane) Then Return
      If Not DA.GetData(1, cell_size) Then Return
      If Not DA.GetData(2, x_count) Then Return
      If Not DA.GetData(3, y_count) Then Return


      If x_count < 1 OrElse y_count < 1 Then

        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Grid extents cannot be less than 1.")

        Return
      End If

      ' dx is the hexagon's apothem, Size times the square root of 0.75; x2 and x1 are the x
      ' offsets of the side vertices and of the upper and lower vertices. Example with Size 1: dx
      ' ≈ 0.866, x2 = 1 and x1 = 0.5.
      Dim dx As Double = cell_size * Math.Sqrt(0.75)
      Dim x2 As Double = cell_size
      Dim x1 As Double = cell_size * 0.5

      Dim cell_outlines As New GH_Structure(Of GH_Curve)()
      Dim cell_points As New GH_Structure(Of GH_Point)()

      Dim Data_Path As GH_Path
      Data_Path = New GH_Path(DA.ParameterTargetPath(0))
      Data_Path = Data_Path.AppendElement(DA.ParameterTargetIndex(0))

      Dim Top_Path As Integer = -1

      ' Unlike the corner grids, this loop stops at x_count - 1 because each cell has exactly one
      ' center, so both trees get x_count branches of y_count items.
      For i As Integer = 0 To x_count - 1

        'USE THE INDEX I to count the sorts
        Top_Path = Top_Path + 1

        ' Odd columns shift up by one apothem so that they nest between the hexagons of the
        ' neighbouring even columns.
        Dim r As Double = Grasshopper.Global_Proc.IIf(i Mod 2 = 0, 0.0, dx)
        ' Columns sit 1.5 radii apart, which puts neighbouring columns edge to edge. With Size 1,
        ' column 1 is at x 1.5 and its first center is at y ≈ 0.866.
        Dim x As Double = 1.5 * i * cell_size

        Dim layer_outlines As New List(Of GH_Curve)()
        Dim layer_points As New List(Of GH_Point)()

        For j As Integer = 0 To y_count - 1

          ' Rows in a column are two apothems apart, so vertically adjacent hexagons share their
          ' horizontal edges.
          Dim y As Double = j * (2.0 * dx) + r


          ' Vertices run counterclockwise from the right-hand point, and the seventh repeats the
          ' first to close the outline.
          Dim outline As New RMA.OpenNURBS.OnPolyline()
          outline.Append(plane.PointAt(x + x2, y))
          outline.Append(plane.PointAt(x + x1, y + dx))
          outline.Append(plane.PointAt(x - x1, y + dx))
          outline.Append(plane.PointAt(x - x2, y))
          outline.Append(plane.PointAt(x - x1, y - dx))
          outline.Append(plane.PointAt(x + x1, y - dx))
          outline.Append(plane.PointAt(x + x2, y))

          layer_outlines.Add(New GH_Curve(New RMA.OpenNURBS.OnPolylineCurve(outline)))
          layer_points.Add(New GH_Point(plane.PointAt(x, y)))

        Next j

        cell_outlines.AppendRange(layer_outlines, Data_Path.AppendElement(Top_Path))
        ' Outlines and centers share branch paths and order, so item k in each tree refers to the
        ' same cell.
        cell_points.AppendRange(layer_points, Data_Path.AppendElement(Top_Path))

      Next i

      DA.SetDataTree(0, cell_outlines)
      DA.SetDataTree(1, cell_points)

    End Sub

#End Region

  End Class
End Namespace
