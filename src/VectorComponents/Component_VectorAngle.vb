' Measures the angle between two vectors, either in space or within a plane, and also outputs the
' reflex, 2π minus that angle. SolveInstance reads both vectors and the optional plane. It calls
' Angle_3D when no plane arrives and Angle_2D otherwise. Both helpers signal failure by returning
' NaN and filling the error string passed by reference, which SolveInstance reports as an error
' instead of writing output.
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
Public Class Component_VectorAngle : Inherits GH_Component

  Public Sub New()
    MyBase.New("Angle", "Angle", "Compute the angle between two vectors.", "Vector", "Vector")
  End Sub
  
  Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
    pManager.Register_VectorParam("Vector A", "A", "First vector", False)
    pManager.Register_VectorParam("Vector B", "B", "Second vector", False)
    ' The plane is optional so two vectors alone can solve; ptr_P then stays Nothing and selects
    ' the 3D path.
    pManager.Register_PlaneParam("Plane", "P", "Optional plane for 2D angle", False): pManager.Param(2).Optional = True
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

    Dim ptr_P As GH_Plane = Nothing
    iData.GetData(2, ptr_P)

    Dim str_error As String = Nothing

    Dim val_radians As Double = Double.NaN
    If ptr_P Is Nothing Then
      val_radians = Angle_3D(ptr_A, ptr_B, str_error)
    Else
      val_radians = Angle_2D(ptr_A, ptr_B, ptr_P, str_error)
    End If

    If Double.IsNaN(val_radians) Then
      Call AddRuntimeMessage(GH_RuntimeMessageLevel.Error, str_error)
      Exit Sub
    End If

    ' Return data
    iData.SetData(0, New Types.GH_Number(val_radians))
    ' From the 2D path the angle can exceed π, in which case this reflex output is the smaller of
    ' the two values.
    iData.SetData(1, New Types.GH_Number((Math.PI * 2.0) - val_radians))

  End Sub


  ''' <summary>
  ''' Returns an unsigned angle in [0, π], working on unit copies of both vectors. Example: (1,0,0)
  ''' and (1,1,0) give a dot product of about 0.7071, and its arccosine is π/4.
  ''' </summary>
  Public Shared Function Angle_3D(ByVal ptr_A As GH_Vector, ByVal ptr_B As GH_Vector, ByRef str_error As String) As Double
    Dim vect_A As New On3dVector(CType(ptr_A, On3dVector))
    Dim vect_B As New On3dVector(CType(ptr_B, On3dVector))

    If Not vect_A.Unitize() Then
      str_error = "First vector is zero-length"
      Return Double.NaN
    ElseIf Not vect_B.Unitize() Then
      str_error = "Second vector is zero-length"
      Return Double.NaN
    End If

    Dim dProduct As Double = vect_A * vect_B
    ' Clamping keeps rounding on near-parallel unit vectors from leaving the domain of Math.Acos,
    ' which would yield NaN and be reported as an error.
    dProduct = Math.Min(dProduct, 1.0)
    dProduct = Math.Max(dProduct, -1.0)

    Return Math.Acos(dProduct)
  End Function


  ''' <summary>
  ''' Returns an angle in [0, 2π) measured counterclockwise from A to B, seen from the positive side
  ''' of the plane's z axis.
  ''' </summary>
  Public Shared Function Angle_2D(ByVal ptr_A As GH_Vector, ByVal ptr_B As GH_Vector, ByVal ptr_P As GH_Plane, ByRef str_error As String) As Double

    ' Get world points
    Dim point_A As On3dPoint = CType(ptr_P, OnPlane).origin + CType(ptr_A, On3dVector)
    Dim point_B As On3dPoint = CType(ptr_P, OnPlane).origin + CType(ptr_B, On3dVector)

    ' Project onto plane
    point_A = CType(ptr_P, OnPlane).ClosestPointTo(point_A)
    ' Setting each vector's tip at the plane origin and projecting it removes the component along
    ' the plane normal; subtracting the origin then gives in-plane vectors.
    point_B = CType(ptr_P, OnPlane).ClosestPointTo(point_B)

    ' Convert to vectors
    Dim vect_A As On3dVector = point_A - CType(ptr_P, OnPlane).origin
    Dim vect_B As On3dVector = point_B - CType(ptr_P, OnPlane).origin

    ' Unitize
    If Not vect_A.Unitize() Then
      ' A vector that lies along the plane normal projects onto the origin itself, so it has no
      ' in-plane direction.
      str_error = "First vector is zero-length after projection onto the Plane"
      Return Double.NaN
    ElseIf Not vect_B.Unitize() Then
      str_error = "Second vector is zero-length after projection onto the Plane"
      Return Double.NaN
    End If

    ' Calculate first angle
    Dim dProduct As Double = vect_A * vect_B
    dProduct = Math.Min(dProduct, 1.0)
    dProduct = Math.Max(dProduct, -1.0)

    Dim dAngle As Double = Math.Acos(dProduct)


    ' Check special cases
    If Math.Abs(dAngle) < 1.0E-32 Then
      ' Parallel and opposite inputs are answered here because their cross product is zero and has
      ' no direction to compare with the z axis below.
      Return 0.0
    ElseIf Math.Abs(dAngle - Math.PI) < 1.0E-32 Then
      Return Math.PI
    End If


    ' Standard case... calculate resultant vector and determine if our measured angle was the reflex
    Dim vectCross As On3dVector = OnUtil.ON_CrossProduct(vect_A, vect_B)

    ' Example on the world XY plane: A=(1,0,0) and B=(0,1,0) cross to (0,0,1), which is parallel
    ' to z, giving π/2. Swapped, they cross to (0,0,-1) and give 3π/2.
    If CType(ptr_P, OnPlane).zaxis.IsParallelTo(vectCross) = 1 Then
      Return dAngle
    Else
      Return (Math.PI * 2.0) - dAngle
    End If

  End Function

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.primary
    End Get
  End Property

  Protected Overrides ReadOnly Property Internal_Icon_24x24() As Bitmap
    Get
      Return My.Resources.Default_24x24_VectorAngle
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New Guid("{B464FCCB-50E7-41bd-9789-8438DB9BEA9F}")
    End Get
  End Property

End Class
End Namespace
