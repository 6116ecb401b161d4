' Samples a surface on an evenly spaced grid of parameters, (U Count + 1) by (V Count + 1) values
' across its domain, and outputs a frame at each sample along with its {u, v} parameter pair.
' SolveInstance reads and checks the three inputs, derives the step sizes from the domain lengths,
' then walks u in the outer loop and v in the inner loop. Each u value becomes one data-tree
' branch in both outputs. On trimmed surfaces, samples that fall off the face are skipped, so a
' branch can be shorter than V Count + 1.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data

Namespace DivisionComponents
  Public Class Component_SurfaceFrames : Inherits GH_Component

#Region " Constructors "

    Public Sub New()
      MyBase.New("Surface Frames", "SFrames", "Generate a grid of {uv} frames on a surface", "Surface", "Util")
    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("332378f4-acb2-43fe-8593-ed22bfeb2721")
      End Get
    End Property

#End Region

#Region " Overrides "

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.Register_SurfaceParam("Surface", "S", "Surface to divide", False)
      pManager.Register_IntegerParam("U Count", "U", "Number of segments in U-direction", 10, False)
      pManager.Register_IntegerParam("V Count", "V", "Number of segments in V-direction", 10, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.Register_PlaneParam("Frames", "F", "Surface Frames")
      pManager.Register_PointParam("Parameters", "uv", "Parameter coordinates at division points")
      pManager.Param(1).Hidden = True
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

      Dim u_domain As RMA.OpenNURBS.OnInterval
      Dim v_domain As RMA.OpenNURBS.OnInterval
      Dim frames As List(Of GH_Plane)
      Dim params As List(Of GH_Point)

      'Collect input parameters

      Dim surface As GH_Surface = Nothing
      Dim u_count As GH_Integer = Nothing
      Dim v_count As GH_Integer = Nothing

      If Not DA.GetData(0, surface) Then Return
      If Not DA.GetData(1, u_count) Then Return
      If Not DA.GetData(2, v_count) Then Return

      If Not surface.IsValid Then Return
      If Not u_count.IsValid Then Return
      If Not v_count.IsValid Then Return
      ' A zero or negative count ends the solve without a runtime message and without setting any
      ' output.
      If u_count.Value <= 0 Then Return
      If v_count.Value <= 0 Then Return

      u_domain = surface.Surface.Domain(0)
      v_domain = surface.Surface.Domain(1)

      ' Example: a domain of 0 to 1 with U Count 4 gives a step of 0.25, so u takes 0, 0.25, 0.5,
      ' 0.75 and 1, which is five samples for four segments.
      Dim u_delta As Double = u_domain.Length / u_count.Value
      Dim v_delta As Double = v_domain.Length / v_count.Value

      Dim Data_Path As GH_Path
      Data_Path = New GH_Path(DA.ParameterTargetPath(0))
      ' Branches start from input 0's path plus the item index, so each surface handled in a run
      ' gets its own subtree.
      Data_Path = Data_Path.AppendElement(DA.ParameterTargetIndex(0))

      Dim ParamsTree As New GH_Structure(Of GH_Point)()
      Dim FramesTree As New GH_Structure(Of GH_Plane)()

      Dim U_Path As Integer = -1

      ' The bound is padded by half a step so that rounding drift in the repeated addition cannot
      ' drop the final sample at Max.
      For u As Double = u_domain.Min To u_domain.Max + 0.5 * u_delta Step u_delta

        U_Path += 1
        frames = New List(Of GH_Plane)
        params = New List(Of GH_Point)

        For v As Double = v_domain.Min To v_domain.Max + 0.5 * v_delta Step v_delta

          If surface.Trimmed = False OrElse surface.IsPointOnFace(u, v) Then

            Dim frame As RMA.OpenNURBS.OnPlane = surface.FrameAt(u, v)

            If Not (frame Is Nothing) Then
              frames.Add(New GH_Plane(frame))
              ' The parameter pair is stored as a point with z = 0 and appended in step with the
              ' frame, so index k of both branches refers to the same sample.
              params.Add(New GH_Point(u, v, 0.0))
            End If

          End If
        Next v

        FramesTree.AppendRange(frames, Data_Path.AppendElement(U_Path))
        ParamsTree.AppendRange(params, Data_Path.AppendElement(U_Path))

      Next u

      DA.SetDataTree(0, FramesTree)
      DA.SetDataTree(1, ParamsTree)

    End Sub

#End Region


    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
      Get
        Return GH_Exposure.secondary
      End Get
    End Property

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_SurfaceFrames
      End Get
    End Property
  End Class
End Namespace
