' Outputs a vector along the world z axis whose length is the Factor input, so the default factor
' gives the unit vector (0,0,1). SolveInstance reads the single number and stops with no output
' when it is missing or invalid. Otherwise it places the number in the z component, so a factor of
' -2 gives (0,0,-2), pointing the opposite way.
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
Public Class Component_UnitVectorZ : Inherits GH_Component

  Public Sub New()
    MyBase.New("Unit Z", "Z", "Unit vector parallel to the world {z} axis.", "Vector", "Constants")
  End Sub
  
  Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
    ' The 1.0 default is what makes the output a true unit vector when no factor is supplied.
    pManager.Register_DoubleParam("Factor", "F", "Unit multiplication", 1.0, False)
  End Sub
  
  Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
    pManager.Register_VectorParam("Unit vector", "V", "World {z} vector")
  End Sub
  
  Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)

    Dim ptr_U As GH_Number = Nothing
    If Not iData.GetData(0, ptr_U) Then Exit Sub
    If Not ptr_U.IsValid Then Exit Sub

    ' Create vector
    Dim ptr_vect As New GH_Vector(0.0, 0.0, ptr_U.Value)

    ' Output data
    iData.SetData(0, ptr_vect)
  End Sub

  Protected Overrides ReadOnly Property Internal_Icon_24x24() As Bitmap
    Get
      Return My.Resources.Default_24x24_UnitVectorZ
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New Guid("{9103C240-A6A9-4223-9B42-DBD19BF38E2B}")
    End Get
  End Property
  
End Class
End Namespace
