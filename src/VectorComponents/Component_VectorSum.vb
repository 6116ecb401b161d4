' Adds two vectors and reports the length of the result, optionally scaling the sum to unit length
' first. SolveInstance requires both vectors and the boolean flag to be present and valid. It
' forms A + B, unitizes the sum in place when the flag is true, and writes the vector and its
' length to the two outputs.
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
Public Class Component_VectorSum : Inherits GH_Component

  Public Sub New()
    MyBase.New("Addition", "VAdd", "Perform vector-vector addition.", "Vector", "Vector")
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
    pManager.Register_VectorParam("Vector", "V", "Sum vector")
    pManager.Register_DoubleParam("Length", "L", "Sum vector length")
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

    ' Add vectors
    Dim vect_output As On3dVector = CType(ptr_A, On3dVector) + CType(ptr_B, On3dVector)

    ' Example: (1,0,0) + (0,2,0) is (1,2,0) with length about 2.236. With the flag set, the same
    ' direction is output with length 1. Opposite vectors of equal size sum to zero length.
    If ptr_U.Value Then vect_output.Unitize()

    iData.SetData(0, vect_output)
    ' The length is taken after the optional unitize, so it matches the vector actually output.
    iData.SetData(1, vect_output.Length)

  End Sub

  Protected Overrides ReadOnly Property Internal_Icon_24x24() As Bitmap
    Get
      Return My.Resources.Default_24x24_VectorAddition
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New Guid("{FB012EF9-4734-4049-84A0-B92B85BB09DA}")
    End Get
  End Property
    
End Class
End Namespace
