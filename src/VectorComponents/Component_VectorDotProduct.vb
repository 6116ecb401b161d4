' Computes the dot product of two vectors, optionally after scaling both to unit length, so that
' the result is the cosine of the angle between them. SolveInstance requires both vectors and the
' boolean flag to be present and valid, and outputs a single number.
Option Explicit On

Imports System
Imports System.Drawing

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types

Imports Rhino
Imports Rhino.Geometry

Imports RMA.OpenNURBS

Namespace VectorComponents
Public Class Component_VectorDotProduct : Inherits GH_Component

  Public Sub New()
    MyBase.New("Dot Product", "DProd", "Compute vector dot product.", "Vector", "Vector")
  End Sub
  
  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.primary
    End Get
  End Property
  
  Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
    pManager.Register_VectorParam("Vector A", "A", "First vector", False)
    pManager.Register_VectorParam("Vector B", "B", "Second vector", False)
    ' The flag is off by default, so the product scaled by both lengths is returned unless it is
    ' set.
    pManager.Register_BooleanParam("Unitize", "U", "Unitize input", False, False)
  End Sub
  
  Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
    pManager.Register_DoubleParam("Dot product", "D", "Vector dot product")
  End Sub
  
  Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)

    Dim ptr_A As GH_Vector = Nothing
    Dim ptr_B As GH_Vector = Nothing
    Dim ptr_U As GH_Boolean = Nothing

    If Not iData.GetData(0, ptr_A) Then Exit Sub
    If Not iData.GetData(1, ptr_B) Then Exit Sub
    If Not iData.GetData(2, ptr_U) Then Exit Sub
    If Not ptr_A.IsValid Then Exit Sub
    If Not ptr_B.IsValid Then Exit Sub
    If Not ptr_U.IsValid Then Exit Sub

    If ptr_U.Value Then
      ' Duplicating first means the in-place Unitize below changes new GH_Vector instances instead
      ' of the ones read from the inputs.
      ptr_A = ptr_A.DuplicateVector()
      ptr_B = ptr_B.DuplicateVector()

      CType(ptr_A, On3dVector).Unitize()
      CType(ptr_B, On3dVector).Unitize()
    End If

    ' Calculate dot product
    Dim val_D As Double = CType(ptr_A, On3dVector) * CType(ptr_B, On3dVector)
    iData.SetData(0, val_D)
  End Sub

  Protected Overrides ReadOnly Property Internal_Icon_24x24() As Bitmap
    Get
      Return My.Resources.Default_24x24_VectorDotProduct
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New Guid("{43B9EA8F-F772-40f2-9880-011A9C3CBBB0}")
    End Get
  End Property

End Class
End Namespace
