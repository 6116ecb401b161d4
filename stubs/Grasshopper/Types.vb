' Stand-in for the host editor's data types (Grasshopper.Kernel.Types): the goo that wraps each
' value flowing between components, and the casts between goo and plain values.
Imports RMA.OpenNURBS

Namespace Grasshopper.Kernel.Types

    Public Interface IGH_Goo
        ReadOnly Property IsValid() As Boolean
        ''' <summary>The plain value inside the goo.</summary>
        Function Unwrap() As Object
    End Interface

    Public Interface IGH_GeometricGoo : Inherits IGH_Goo
    End Interface

    ''' <summary>Goo holding one value of type T.</summary>
    Public MustInherit Class GH_Goo(Of T) : Implements IGH_Goo
        Public Value As T

        Public Overridable ReadOnly Property IsValid() As Boolean Implements IGH_Goo.IsValid
            Get
                Return Value IsNot Nothing
            End Get
        End Property

        Public Function Unwrap() As Object Implements IGH_Goo.Unwrap
            Return Value
        End Function

        Public Overrides Function ToString() As String
            Return If(Value Is Nothing, "Null", Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture))
        End Function
    End Class

    Public Class GH_Number : Inherits GH_Goo(Of Double)
        Public Sub New(ByVal v As Double)
            Value = v
        End Sub

        Public Overrides ReadOnly Property IsValid() As Boolean
            Get
                Return Not Double.IsNaN(Value)
            End Get
        End Property

        Public Shared Narrowing Operator CType(ByVal g As GH_Number) As Double
            Return g.Value
        End Operator
    End Class

    Public Class GH_Integer : Inherits GH_Goo(Of Integer)
        Public Sub New(ByVal v As Integer)
            Value = v
        End Sub

        Public Shared Narrowing Operator CType(ByVal g As GH_Integer) As Integer
            Return g.Value
        End Operator
    End Class

    Public Class GH_Boolean : Inherits GH_Goo(Of Boolean)
        Public Sub New(ByVal v As Boolean)
            Value = v
        End Sub
    End Class

    Public Class GH_Vector : Inherits GH_Goo(Of On3dVector) : Implements IGH_GeometricGoo
        Public Sub New(ByVal v As IOn3dVector)
            Value = New On3dVector(v)
        End Sub

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Value = New On3dVector(x, y, z)
        End Sub

        Public Overrides ReadOnly Property IsValid() As Boolean
            Get
                Return Value IsNot Nothing AndAlso Value.IsValid()
            End Get
        End Property

        Public Function DuplicateVector() As GH_Vector
            Return New GH_Vector(Value)
        End Function

        ''' <summary>The goo's own vector, so that changing it changes the goo.</summary>
        Public Shared Narrowing Operator CType(ByVal g As GH_Vector) As On3dVector
            Return g.Value
        End Operator
    End Class

    Public Class GH_Point : Inherits GH_Goo(Of On3dPoint) : Implements IGH_GeometricGoo
        Public Sub New(ByVal p As IOn3dPoint)
            Value = New On3dPoint(p)
        End Sub

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Value = New On3dPoint(x, y, z)
        End Sub

        Public Overrides ReadOnly Property IsValid() As Boolean
            Get
                Return Value IsNot Nothing AndAlso Value.IsValid()
            End Get
        End Property

        Public Function Point() As On3dPoint
            Return Value
        End Function
    End Class

    Public Class GH_Plane : Inherits GH_Goo(Of OnPlane) : Implements IGH_GeometricGoo
        Public Sub New(ByVal p As OnPlane)
            Value = New OnPlane(p)
        End Sub

        ''' <summary>A plane through origin with the given normal.</summary>
        Public Sub New(ByVal origin As IOn3dPoint, ByVal normal As IOn3dVector)
            Value = New OnPlane(origin, normal)
        End Sub

        Public Overrides ReadOnly Property IsValid() As Boolean
            Get
                Return Value IsNot Nothing AndAlso Value.IsValid()
            End Get
        End Property

        Public Function PointAt(ByVal x As Double, ByVal y As Double, Optional ByVal z As Double = 0.0) As On3dPoint
            Return Value.PointAt(x, y, z)
        End Function

        Public Function ClosestPointTo(ByVal p As IOn3dPoint) As On3dPoint
            Return Value.ClosestPointTo(p)
        End Function

        Public Shared Narrowing Operator CType(ByVal g As GH_Plane) As OnPlane
            Return g.Value
        End Operator
    End Class

    Public Class GH_Line : Inherits GH_Goo(Of OnLine) : Implements IGH_GeometricGoo
        Public Sub New(ByVal l As OnLine)
            Value = l
        End Sub

        Public Function PointAt(ByVal t As Double) As On3dPoint
            Return Value.PointAt(t)
        End Function

        Public Function ClosestPointTo(ByVal p As IOn3dPoint, ByRef t As Double) As Boolean
            Return Value.ClosestPointTo(p, t)
        End Function
    End Class

    Public Class GH_Circle : Inherits GH_Goo(Of OnCircle) : Implements IGH_GeometricGoo
        Public Sub New(ByVal c As OnCircle)
            Value = c
        End Sub

        Public Function PointAt(ByVal t As Double) As On3dPoint
            Return Value.PointAt(t)
        End Function

        Public Function ClosestPointTo(ByVal p As IOn3dPoint, ByRef t As Double) As Boolean
            Return Value.ClosestPointTo(p, t)
        End Function
    End Class

    ''' <summary>An arc: a circle whose closest points stay within its angles.</summary>
    Public Class GH_Arc : Inherits GH_Circle
        Public Sub New(ByVal a As OnArc)
            MyBase.New(a)
        End Sub
    End Class

    Public Class GH_Curve : Inherits GH_Goo(Of OnCurve) : Implements IGH_GeometricGoo
        Public Sub New(ByVal c As OnCurve)
            Value = c
        End Sub

        Public ReadOnly Property Curve() As IOnCurve
            Get
                Return Value
            End Get
        End Property
    End Class

    ''' <summary>Casts between goo and plain values, as the host does at a parameter.</summary>
    Public NotInheritable Class GH_Convert

        ''' <summary>The value as goo of the given kind; Nothing for Nothing.</summary>
        Public Shared Function ToGoo(ByVal kind As Type, ByVal value As Object) As IGH_Goo
            If value Is Nothing Then Return Nothing
            If kind.IsInstanceOfType(value) Then Return value
            If TypeOf value Is IGH_Goo Then value = DirectCast(value, IGH_Goo).Unwrap()
            If kind Is GetType(GH_Number) Then Return New GH_Number(CDbl(value))
            If kind Is GetType(GH_Integer) Then Return New GH_Integer(CInt(value))
            If kind Is GetType(GH_Boolean) Then Return New GH_Boolean(CBool(value))
            If kind Is GetType(GH_Vector) AndAlso TypeOf value Is IOn3dPoint Then value = New On3dVector(value.x, value.y, value.z)
            If kind Is GetType(GH_Point) AndAlso TypeOf value Is IOn3dVector Then value = New On3dPoint(value.x, value.y, value.z)
            If kind Is GetType(IGH_GeometricGoo) Then kind = GeometricKind(value)
            Return CType(Activator.CreateInstance(kind, value), IGH_Goo)
        End Function

        Private Shared Function GeometricKind(ByVal value As Object) As Type
            If TypeOf value Is IOn3dPoint Then Return GetType(GH_Point)
            If TypeOf value Is IOn3dVector Then Return GetType(GH_Vector)
            If TypeOf value Is OnPlane Then Return GetType(GH_Plane)
            If TypeOf value Is OnLine Then Return GetType(GH_Line)
            If TypeOf value Is OnArc Then Return GetType(GH_Arc)
            If TypeOf value Is OnCircle Then Return GetType(GH_Circle)
            If TypeOf value Is OnCurve Then Return GetType(GH_Curve)
            If TypeOf value Is OnSurface Then Return GetType(GH_Surface)
            If TypeOf value Is OnBrep Then Return GetType(GH_Brep)
            Return GetType(GH_Mesh)
        End Function

        ''' <summary>The goo as a T: the goo itself, other goo, or its plain value.</summary>
        Public Shared Function FromGoo(Of T)(ByVal goo As IGH_Goo, ByRef target As T) As Boolean
            If goo Is Nothing Then Return False
            If TypeOf goo Is T Then target = CType(CObj(goo), T) : Return True
            Dim v As Object = goo.Unwrap()
            If TypeOf v Is T Then target = CType(v, T) : Return True
            If GetType(IGH_Goo).IsAssignableFrom(GetType(T)) Then target = CType(CObj(ToGoo(GetType(T), v)), T) : Return True
            target = CType(v, T)
            Return True
        End Function
    End Class

End Namespace
