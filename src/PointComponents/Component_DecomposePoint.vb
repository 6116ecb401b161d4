Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace PointComponents
    ''' <summary>
    ''' Splits a point into its three world coordinates, with one number output per axis.
    ''' </summary>
    Public Class Component_DecomposePoint
        Inherits GH_Component

        ''' <summary>
        ''' The five strings passed to the base constructor are the display name, nickname,
        ''' description, tab and panel under which the component appears on the Grasshopper toolbar.
        ''' </summary>
        Public Sub New()
            MyBase.New("Decompose", "pComp", "Decompose a point into its component parts.", "Vector", "Point")
        End Sub
        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                ' Secondary exposure puts the component in the second group of the Point panel
                ' rather than the first.
                Return GH_Exposure.secondary
            End Get
        End Property
        Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_PointComponents
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                ' This GUID identifies the component in saved definitions, so changing it would
                ' stop existing files from finding this component.
                Return New Guid("{9ABAE6B7-FA1D-448c-9209-4A8155345841}")
            End Get
        End Property
        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.Register_PointParam("Point", "P", "Input point", False)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            ' Registration order fixes the output indices that SolveInstance writes to, so X is 0,
            ' Y is 1 and Z is 2.
            pManager.Register_DoubleParam("X component", "X", "Point {x} component")
            pManager.Register_DoubleParam("Y component", "Y", "Point {y} component")
            pManager.Register_DoubleParam("Z component", "Z", "Point {z} component")
        End Sub
        Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
            Dim ptGoo As GH_Point

            ' GetData fills this variable by reference, and the solve returns before using it
            ' whenever that call fails.
            ptGoo = Nothing

            ' GetData returns False when the input holds no usable point, so the solve ends with
            ' no outputs set.
            If (Not iData.GetData(0, ptGoo)) Then Return
            ' An invalid point leaves all three outputs unset.
            If (Not ptGoo.IsValid) Then Return

            ' These are world coordinates, not coordinates relative to any plane.
            iData.SetData(0, New GH_Number(ptGoo.Point.x))
            ' For a point at (1, 2, 3), the outputs are X = 1, Y = 2 and Z = 3.
            iData.SetData(1, New GH_Number(ptGoo.Point.y))
            iData.SetData(2, New GH_Number(ptGoo.Point.z))
        End Sub
    End Class
End Namespace
