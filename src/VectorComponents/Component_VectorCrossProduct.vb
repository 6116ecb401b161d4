' Computes the cross product of two vectors, optionally scaled to unit length, and reports the
' resulting length. SolveInstance requires both vectors and the boolean flag to be present and
' valid. It forms A × B, unitizes that vector in place when the flag is true, and writes the
' vector and its length to the two outputs.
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
Imports RMA.Rhino

Namespace VectorComponents
Public Class Component_VectorCrossProduct : Inherits GH_Component

  Public Sub New()
    MyBase.New("Cross Product", "XProd", "Compute vector cross product.", "Vector", "Vector")
  End Sub
  
  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.primary
    End Get
  End Property
  
  Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
    pManager.Register_VectorParam("Vector A", "A", "First vector", False)
    pManager.Register_VectorParam("Vector B", "B", "Second vector", False)
    pManager.Register_BooleanParam("Unitize", "U", "Unitize output", False, False)
  End Sub
  
  Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
    pManager.Register_VectorParam("Vector", "V", "Cross product vector")
    pManager.Register_DoubleParam("Length", "L", "Vector length")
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

    ' Calculate cross product
    Dim vect_result As On3dVector = OnUtil.ON_CrossProduct(CType(ptr_A, On3dVector), CType(ptr_B, On3dVector))

    ' Example: (2,0,0) × (0,3,0) is (0,0,6) with length 6; with the flag set the outputs become
    ' (0,0,1) and 1. Parallel inputs give a zero-length product.
    If ptr_U.Value Then vect_result.Unitize()

    iData.SetData(0, vect_result)
    ' The length is read after the optional unitize, so it describes the vector actually output
    ' rather than the raw product.
    iData.SetData(1, vect_result.Length)

  End Sub

  Protected Overrides ReadOnly Property Internal_Icon_24x24() As Bitmap
    Get
      Return My.Resources.Default_24x24_VectorCrossProduct
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New Guid("{2A5CFB31-028A-4b34-B4E1-9B20AE15312E}")
    End Get
  End Property
  
End Class
End Namespace
