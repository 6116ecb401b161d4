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
''' <summary>
''' Component that scales a vector to length 1 and keeps its direction.
''' </summary>
Public Class Component_UnitVector : Inherits GH_Component

  ''' <summary>
  ''' Reads one vector from the single input, stops without output when the data is missing or
  ''' invalid, and otherwise unitizes a duplicate of it through an On3dVector conversion and sends
  ''' the result to the single output. The constructor's strings give the display name, nickname,
  ''' description, category and subcategory, while the icon and fixed GUID identify the component on
  ''' the canvas and in files.
  ''' </summary>
  Public Sub New()
    MyBase.New("Unit Vector", "Unit", "Unitize vector.", "Vector", "Vector")
  End Sub
  
  Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
    pManager.Register_VectorParam("Vector", "V", "Base vector", False)
  End Sub
  
  Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
    pManager.Register_VectorParam("Vector", "V", "Unit vector")
  End Sub
  
  Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)

    Dim ptr_A As GH_Vector = Nothing
    ' If input 0 yields no data, the solve ends and output 0 gets nothing.
    If Not iData.GetData(0, ptr_A) Then Exit Sub
    ' An invalid vector also ends this solve, leaving output 0 empty.
    If Not ptr_A.IsValid Then Exit Sub

    ' Unitize vector
    Dim ptr_vect As GH_Vector = ptr_A.DuplicateVector
    CType(ptr_vect, On3dVector).Unitize()

    ' Output data
    iData.SetData(0, ptr_vect)
  End Sub

  Protected Overrides ReadOnly Property Internal_Icon_24x24() As Bitmap
    Get
      Return My.Resources.Default_24x24_VectorUnitize
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      ' The GUID identifies the component in saved files and must never change.
      Return New Guid("{D2DA1306-259A-4994-85A4-672D8A4C7805}")
    End Get
  End Property
  
End Class
End Namespace
