' Sums a list of vectors into one total vector, optionally scaling each to unit length first.
' SolveInstance reads the whole list and the boolean flag. When the flag is set it unitizes copies
' of the vectors, then adds them in list order into a single output vector. An empty list, or a
' missing input, stops the solve with no output.
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Drawing

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types

Imports Rhino
Imports Rhino.Geometry

Imports RMA.OpenNURBS

Namespace VectorComponents
Public Class Component_MassVectorAddition : Inherits GH_Component

  Public Sub New()
    MyBase.New("Mass Addition", "MassAdd", "Perform mass addition on a collection of vectors.", "Vector", "Vector")
  End Sub
  
  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.primary
    End Get
  End Property
  
  Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
    ' The True argument lets this input take a whole list, which SolveInstance reads at once with
    ' GetDataList instead of item by item like the other components.
    pManager.Register_VectorParam("Vectors", "V", "Vectors to add", True)
    pManager.Register_BooleanParam("Unitize", "U", "Unitize vectors prior to addition", False, False)
  End Sub
  
  Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
    pManager.Register_VectorParam("Vector", "V", "Total vector")
  End Sub
  
  Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)

    Dim lst_input As New List(Of On3dVector)
    Dim ptr_U As Boolean

    ' Get source data
    If Not iData.GetDataList(0, lst_input) Then Exit Sub
    If Not iData.GetData(1, ptr_U) Then Exit Sub
    If lst_input.Count = 0 Then Exit Sub


    ' Prep vectors
    If ptr_U Then
      For j As Integer = 0 To lst_input.Count-1
        ' Each element is replaced by a new vector before the in-place Unitize, so the change
        ' falls on the copy and not on the instance read from the input.
        lst_input(j) = New On3dVector(lst_input(j))
        lst_input(j).Unitize()
      Next
    End If


    ' Calculate sum
    Dim vect_sum As New On3dVector()

    ' Example: (3,0,0) and (0,4,0) sum to (3,4,0). With the flag set they first become (1,0,0) and
    ' (0,1,0) and sum to (1,1,0).
    For j As Integer = 0 To lst_input.Count-1
      vect_sum += lst_input(j)
    Next


    ' Output data
    iData.SetData(0, vect_sum)
  End Sub

  Protected Overrides ReadOnly Property Internal_Icon_24x24() As Bitmap
    Get
      Return My.Resources.Default_24x24_VectorMassAddition
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New Guid("{B7F1178F-4222-47fd-9766-5D06E869362B}")
    End Get
  End Property
  
End Class
End Namespace
