' Samples a surface on a regular grid of parameters and outputs the points, normals and {u,v}
' coordinates as data trees, one branch per u value. Each branch path is the input's target path
' plus the input index plus the row number, so results from several input surfaces stay in
' separate sub-trees. Grid slots where evaluation fails keep a null entry rather than being
' dropped, so all three trees share the same shape.
Imports System
Imports System.Collections.Generic
Imports System.Drawing

Imports RMA.OpenNURBS

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types

Namespace DivisionComponents
Public Class Component_DivideSurface
	Inherits GH_Component

	Public Sub New()
		MyBase.New("Divide Surface", "SDivide", "Generate a grid of {uv} points on a surface.", "Surface", "Util")
	End Sub

	Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
		pManager.Register_SurfaceParam("Surface", "S", "Surface to divide")
		pManager.Register_IntegerParam("U Count", "U", "Number of segments in {u} direction", 10)
		pManager.Register_IntegerParam("V Count", "V", "Number of segments in {v} direction", 10)
	End Sub

	Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
		pManager.Register_PointParam("Points", "P", "Division points")
		pManager.Register_VectorParam("Normals", "N", "Normal vectors at division points")
		pManager.Register_PointParam("Parameters", "uv", "Parameter coordinates at division points")
        ' The uv output holds parameter coordinates packed into points, not positions in model
        ' space, so its preview is switched off.
        pManager.Param(2).Hidden = True
	End Sub


	Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)

        Dim _srf As GH_Surface = Nothing
        Dim _uCount As GH_Integer = Nothing
        Dim _vCount As GH_Integer = Nothing

        If Not DA.GetData(0, _srf) Then Return
        If Not DA.GetData(1, _uCount) Then Return
        If Not DA.GetData(2, _vCount) Then Return

        If Not _srf.IsValid Then Return
        If Not _uCount.IsValid Then Return
        If Not _vCount.IsValid Then Return

        ' A zero count would make the step infinite and a negative one would reverse it, so both
        ' end the solve with no output.
        If (_uCount.Value <= 0) Then Return
        If (_vCount.Value <= 0) Then Return

        Dim uInt As OnInterval = _srf.Surface.Domain(0)
        Dim vInt As OnInterval = _srf.Surface.Domain(1)

        ' N segments give N+1 samples. A domain of [0,1] with U = 4 gives a step of 0.25 and u
        ' values of 0, 0.25, 0.5, 0.75 and 1.
        Dim uStep As Double = uInt.Length / _uCount.Value
        Dim vStep As Double = vInt.Length / _vCount.Value

        ' The branch root comes from where this solve's data sits in the input tree, so repeated
        ' solves append to distinct paths.
        Dim path As GH_Path = New GH_Path(DA.ParameterTargetPath(0))
        path = path.AppendElement(DA.ParameterTargetIndex(0))

        Dim ptt_tree As GH_Structure(Of GH_Point) = New GH_Structure(Of GH_Point)
        Dim nvc_tree As GH_Structure(Of GH_Vector) = New GH_Structure(Of GH_Vector)
        Dim uvp_tree As GH_Structure(Of GH_Point) = New GH_Structure(Of GH_Point)

        Dim k As Integer = -1

		' The bound is raised by a tenth of a step so that rounding in the repeated additions
		' cannot push the last u just past Max and lose the edge row. A bound of 1.025 still
		' admits a u of 1.0000001.
		For u As Double = uInt.Min To (uInt.Max + (0.1 * uStep)) Step uStep
            k = k + 1
            Dim ptl As List(Of GH_Point) = New List(Of GH_Point)
            Dim nvc As List(Of GH_Vector) = New List(Of GH_Vector)
            Dim uvp As List(Of GH_Point) = New List(Of GH_Point)

			For v As Double = vInt.Min To (vInt.Max + (0.1 * vStep)) Step vStep
				Dim pt As On3dPoint = _srf.PointAt(u, v)

				' A failed point or normal is stored as null so the row keeps V+1 items; the uv
				' entry is added either way.
				If (pt Is Nothing) Then
                    ptl.Add(Nothing)
                    nvc.Add(Nothing)
				Else
                    ptl.Add(New GH_Point(pt))
                    Dim normal As On3dVector = _srf.NormalAt(u, v)
                    If (normal Is Nothing) Then
                        nvc.Add(Nothing)
                    Else
                        nvc.Add(New GH_Vector(normal))
                    End If
                End If

                uvp.Add(New GH_Point(u, v, 0))
			Next

            ' Every tree gets the same row path k, so branch k of each output describes the same u
            ' row.
            ptt_tree.AppendRange(ptl, path.AppendElement(k))
            nvc_tree.AppendRange(nvc, path.AppendElement(k))
            uvp_tree.AppendRange(uvp, path.AppendElement(k))
		Next

        DA.SetDataTree(0, ptt_tree)
        DA.SetDataTree(1, nvc_tree)
        DA.SetDataTree(2, uvp_tree)

	End Sub

    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
        Get
            Return Grasshopper.Kernel.GH_Exposure.primary
        End Get
    End Property

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_DivideSurface
        End Get
    End Property

	Public Overrides ReadOnly Property ComponentGuid() As System.Guid
		Get
			Return New Guid("{5106BAFC-D5D4-4983-83E7-7BE3ED07F502}")
		End Get
	End Property
End Class
End Namespace
