' Rotates one vector about an axis vector by an angle in radians. SolveInstance reads the vector,
' the axis and the angle directly as OpenNURBS vectors and a double. It stops without output if
' any of them is missing, invalid or NaN. It then rotates a new copy, so the input instance is
' left unchanged.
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
Public Class Component_VectorRotate : Inherits GH_Component

  Public Sub New()
    MyBase.New("Rotate", "VRot", "Rotate a vector around an axis.", "Vector", "Vector")
  End Sub
  
  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.primary
    End Get
  End Property
  
  Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
    pManager.Register_VectorParam("Vector", "V", "Vector to rotate", False)
    pManager.Register_VectorParam("Axis", "X", "Rotation axis", False)
    pManager.Register_DoubleParam("Angle", "A", "Rotation angle (in radians)", False)
  End Sub
  
  Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
    pManager.Register_VectorParam("Vector", "V", "Rotated vector")
  End Sub
  
  Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)

    Dim ptr_V As On3dVector = Nothing
    Dim ptr_X As On3dVector = Nothing
    Dim val_A As Double

    If Not iData.GetData(0, ptr_V) Then Exit Sub
    If Not iData.GetData(1, ptr_X) Then Exit Sub
    If Not iData.GetData(2, val_A) Then Exit Sub

    If Not ptr_V.IsValid Then Exit Sub
    If Not ptr_X.IsValid Then Exit Sub
    ' NaN is the only angle value rejected; any other angle, including one beyond 2π, goes
    ' straight to Rotate.
    If Double.IsNaN(val_A) Then Exit Sub

    ptr_V = New On3dVector(ptr_V)
    ' Example: rotating (1,0,0) about (0,0,1) by π gives (-1,0,0), whichever way positive angles
    ' turn.
    ptr_V.Rotate(val_A, ptr_X)

    iData.SetData(0, ptr_V)
  End Sub

  Protected Overrides ReadOnly Property Internal_Icon_24x24() As Bitmap
    Get
      Return My.Resources.Default_24x24_VectorRotate
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New Guid("{B6D7BA20-CF74-4191-A756-2216A36E30A7}")
    End Get
  End Property
  
End Class
End Namespace
