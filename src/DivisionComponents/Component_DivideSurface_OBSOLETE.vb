' Samples a surface on a regular {u,v} grid and outputs points, normals and parameter coordinates
' as three flat lists, ordered row by row in u and then v. Samples whose point or normal cannot be
' evaluated are left out of all three lists. The lists therefore stay the same length and
' index-matched, but may hold fewer than (U+1)·(V+1) items. Hidden exposure keeps the component
' off the tabs, while its GUID still resolves in saved definitions.
Imports System
Imports System.Collections.Generic

Imports RMA.OpenNURBS

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types

Namespace DivisionComponents
Public Class Component_DivideSurface_OBSOLETE
    Inherits GH_Component

    Public Sub New()
        MyBase.New("Divide Surface [OBSOLETE]", "Divide", "Generate a grid of {uv} points on a surface.", "Surface", "Util")
    End Sub

    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
        Get
            Return Grasshopper.Kernel.GH_Exposure.hidden
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
        pManager.Register_SurfaceParam("Surface", "S", "Surface to divide")
        pManager.Register_IntegerParam("U Count", "U", "Number of segments in {u} direction", 10)
        pManager.Register_IntegerParam("V Count", "V", "Number of segments in {v} direction", 10)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
        pManager.Register_PointParam("Points", "P", "Division points")
        pManager.Register_VectorParam("Normals", "N", "Normal vectors at division points")
        pManager.Register_PointParam("Parameters", "uv", "Parameter coordinates at division points")
        ' Parameter coordinates are not model-space positions, so that output is not previewed.
        pManager.Param(2).Hidden = True
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.IGH_DataAccess)

        Dim _srf As GH_Surface = Nothing
        Dim _uCount As GH_Integer = Nothing
        Dim _vCount As GH_Integer = Nothing

        If Not iData.GetData(0, _srf) Then Return
        If Not iData.GetData(1, _uCount) Then Return
        If Not iData.GetData(2, _vCount) Then Return

        If Not _srf.IsValid Then Return
        If Not _uCount.IsValid Then Return
        If Not _vCount.IsValid Then Return

        ' A zero count would make the step infinite and a negative one would reverse it, so both
        ' end the solve.
        If (_uCount.Value <= 0) Then Return
        If (_vCount.Value <= 0) Then Return

        Dim uInt As OnInterval = _srf.Surface.Domain(0)
        Dim vInt As OnInterval = _srf.Surface.Domain(1)

        ' N segments give N+1 samples per direction, so U = 2 and V = 3 give up to 12 items in
        ' each list.
        Dim uStep As Double = uInt.Length / _uCount.Value
        Dim vStep As Double = vInt.Length / _vCount.Value

        Dim points As New List(Of GH_Point)
        Dim normals As New List(Of GH_Vector)
        Dim uvp As New List(Of GH_Point)

        Dim u As Double = 0
        Dim v As Double = 0

        ' The extra tenth of a step on the bound keeps rounding in the stepped loop from dropping
        ' the sample at the domain maximum.
        For u = uInt.Min To (uInt.Max + (0.1 * uStep)) Step uStep
            For v = vInt.Min To (vInt.Max + (0.1 * vStep)) Step vStep

                Dim pt As On3dPoint = _srf.PointAt(u, v)
                If (pt Is Nothing) Then Continue For

                Dim normal As On3dVector = _srf.NormalAt(u, v)
                If (normal Is Nothing) Then Continue For

                points.Add(New GH_Point(pt))
                normals.Add(New GH_Vector(normal))
                uvp.Add(New GH_Point(u, v, 0))

            Next
        Next

        iData.SetDataList(0, points)
        iData.SetDataList(1, normals)
        iData.SetDataList(2, uvp)

    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{082976F0-C741-4df8-A1D4-89891BF8619F}")
        End Get
    End Property
End Class
End Namespace
