' Samples a surface on the same evenly spaced {u, v} parameter grid as the tree-based
' surface-frame component, but returns every frame and every parameter pair in one flat list each.
' SolveInstance validates the inputs and derives step sizes from the domain lengths. It then
' appends samples with v varying fastest. For counts U and V, sample (a, b) sits at index
' a*(V+1)+b only when no sample is skipped on a trimmed surface.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace DivisionComponents
  Public Class Component_SurfaceFrames_OBSOLETE : Inherits GH_Component

    Public Sub New()
      MyBase.New("Surface Frames [OBSOLETE]", "Frames", "Generate a grid of {uv} frames on a surface", "Surface", "Util")
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        'Do not show this component in the lists.
        Return GH_Exposure.hidden
      End Get
    End Property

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

    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)

      Dim u_domain As RMA.OpenNURBS.OnInterval
      Dim v_domain As RMA.OpenNURBS.OnInterval
      Dim frames As List(Of GH_Plane)
      Dim params As List(Of GH_Point)

      'Collect input parameters

      Dim surface As GH_Surface = Nothing
      Dim u_count As GH_Integer = Nothing
      Dim v_count As GH_Integer = Nothing

      If Not iData.GetData(0, surface) Then Return
      If Not iData.GetData(1, u_count) Then Return
      If Not iData.GetData(2, v_count) Then Return

      If Not surface.IsValid Then Return
      If Not u_count.IsValid Then Return
      If Not v_count.IsValid Then Return
      ' Counts of zero or less end the solve silently, leaving both outputs unset.
      If u_count.Value <= 0 Then Return
      If v_count.Value <= 0 Then Return

      u_domain = surface.Surface.Domain(0)
      v_domain = surface.Surface.Domain(1)

      Dim u_delta As Double = u_domain.Length / u_count.Value
      Dim v_delta As Double = v_domain.Length / v_count.Value

      frames = New List(Of GH_Plane)
      params = New List(Of GH_Point)

      Dim u As Double
      Dim v As Double

      ' Half a step is added to each upper bound so accumulated floating-point error cannot lose
      ' the last sample at the domain end.
      For u = u_domain.Min To u_domain.Max + 0.5 * u_delta Step u_delta
        For v = v_domain.Min To v_domain.Max + 0.5 * v_delta Step v_delta
          ' Untrimmed surfaces keep every sample. Trimmed ones keep only parameters that lie on
          ' the face, which breaks the regular row length in the flat list.
          If surface.Trimmed = False OrElse surface.IsPointOnFace(u, v) Then

            Dim frame As RMA.OpenNURBS.OnPlane = surface.FrameAt(u, v)

            If Not (frame Is Nothing) Then
              frames.Add(New GH_Plane(frame))
              params.Add(New GH_Point(u, v, 0.0))
            End If

          End If
        Next v
      Next u

      ' Both lists are filled in the same order, so frames and parameters line up item by item.
      iData.SetDataList(0, frames)
      iData.SetDataList(1, params)

    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("59143f40-32f3-47c1-b9ae-1a09eb9c926b")
      End Get
    End Property

  End Class
End Namespace
