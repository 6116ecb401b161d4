Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace PointComponents
    ''' <summary>
    ''' Outputs the straight-line distance between two points. Swapping A and B gives the same
    ''' result.
    ''' </summary>
    Public Class Component_Distance
        Inherits GH_Component

        ''' <summary>
        ''' The tab and panel match those of the Decompose component, so both appear together in the
        ''' Point panel.
        ''' </summary>
        Public Sub New()
            MyBase.New("Distance", "Dist", "Compute Euclidian distance between two point coordinates.", "Vector", "Point")
        End Sub
        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.secondary
            End Get
        End Property
        Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_Distance
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                ' This GUID must stay fixed and distinct from every other component's GUID,
                ' because saved definitions find the component by it.
                Return New Guid("{93B8E93D-F932-402c-B435-84BE04D87666}")
            End Get
        End Property
        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            ' The order of registration fixes the input indices: A is read from index 0 and B from
            ' index 1.
            pManager.Register_PointParam("Point A", "A", "First point", False)
            pManager.Register_PointParam("Point B", "B", "Second point", False)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.Register_DoubleParam("Distance", "D", "Distance between A and B")
        End Sub
        Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
            Dim ptAGoo As GH_Point
            Dim ptBGoo As GH_Point
            ' The distance is never negative, and it is zero when the two points coincide.
            Dim distance As Double

            ptAGoo = Nothing
            ptBGoo = Nothing

            ' A is fetched before B, so a missing A ends the solve before B is read, and either
            ' failure leaves the output unset.
            If (Not iData.GetData(0, ptAGoo)) Then Return
            If (Not iData.GetData(1, ptBGoo)) Then Return

            ' If either point is invalid, the solve ends without setting the output.
            If (Not ptAGoo.IsValid) Then Return
            If (Not ptBGoo.IsValid) Then Return

            ' Worked example: A at (0,0,0) and B at (3,4,0) give a distance of 5.
            distance = ptAGoo.Point.DistanceTo(ptBGoo.Point)
            ' The result is passed as a plain Double into the single output at index 0, whereas
            ' Decompose wraps each value in a GH_Number first.
            iData.SetData(0, distance)
        End Sub
    End Class
End Namespace
