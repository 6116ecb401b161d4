' Computes the spatial angle between two vectors together with its reflex, 2π minus that angle,
' with no plane option. Its hidden exposure keeps it off the toolbar, and its own GUID separates
' it from the current angle component in saved definitions. SolveInstance reads both vectors and
' unitizes copies. It then takes the arccosine of their clamped dot product.
Option Explicit On

Imports System
Imports System.Drawing

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types

Imports Rhino
Imports Rhino.Geometry

Imports RMA.Math
Imports RMA.OpenNURBS


Namespace VectorComponents
Public Class Component_VectorAngle_OBSOLETE : Inherits GH_Component

  Public Sub New()
    MyBase.New("Angle", "Angle", "Compute the angle between two vectors.", "Vector", "Vector")
  End Sub

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.hidden
    End Get
  End Property
  
  Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
    pManager.Register_VectorParam("Vector A", "A", "First vector", False)
    pManager.Register_VectorParam("Vector B", "B", "Second vector", False)
  End Sub
  
  Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
    pManager.Register_DoubleParam("Angle", "A", "Angle (in radians) between vectors")
    pManager.Register_DoubleParam("Reflex", "R", "Reflex angle (in radians) between vectors")
  End Sub
  
  Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)

    Dim ptr_A As GH_Vector = Nothing
    Dim ptr_B As GH_Vector = Nothing

    If Not iData.GetData(0, ptr_A) Then Exit Sub
    If Not iData.GetData(1, ptr_B) Then Exit Sub
    If Not ptr_A.IsValid Then Exit Sub
    If Not ptr_B.IsValid Then Exit Sub

    Dim vect_A As New On3dVector(CType(ptr_A, On3dVector))
    Dim vect_B As New On3dVector(CType(ptr_B, On3dVector))

    ' Or does not short-circuit, so both vectors are unitized before the test. Either one being
    ' zero-length gives the same single error message.
    If Not vect_A.Unitize() Or Not vect_B.Unitize() Then
      Call AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Vector is zero-length")
      Exit Sub
    End If

    Dim val_A As Double = vect_A * vect_B
    ' Clamping into [-1, 1] stops rounding on near-parallel unit vectors from making Math.Acos
    ' return NaN.
    val_A = Math.Min(val_A, 1.0)
    val_A = Math.Max(val_A, -1.0)
    val_A = Math.Acos(val_A)

    ' The reflex always lies in [π, 2π]; perpendicular inputs, for example, give π/2 and 3π/2.
    Dim val_B As Double = Math.PI * 2.0 - val_A

    iData.SetData(0, New Types.GH_Number(val_A))
    iData.SetData(1, New Types.GH_Number(val_B))
  End Sub

  Protected Overrides ReadOnly Property Internal_Icon_24x24() As Bitmap
    Get
      Return My.Resources.Default_24x24_VectorAngle
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New Guid("{152A264E-FC74-40e5-88CC-D1A681CD09C3}")
    End Get
  End Property

End Class
End Namespace
