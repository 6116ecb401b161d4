' Stand-in for the host editor's kernel (Grasshopper.Kernel): components, their parameters, and the
' solver that matches input trees and calls SolveInstance as the host does.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS

Namespace Grasshopper.Kernel

    Public Enum GH_Exposure
        hidden = -1
        primary = 1
        secondary = 2
        tertiary = 3
    End Enum

    Public Enum GH_RuntimeMessageLevel
        Warning
        [Error]
    End Enum

    ''' <summary>One input or output of a component, with the data tree it holds.</summary>
    Public Class GH_Param
        Public ReadOnly Name As String
        Public ReadOnly NickName As String
        Public ReadOnly Description As String
        ''' <summary>The goo type this parameter holds.</summary>
        Public ReadOnly Kind As Type
        ''' <summary>True when SolveInstance gets the whole branch as a list.</summary>
        Public ReadOnly ListAccess As Boolean
        Public ReadOnly DefaultValue As IGH_Goo
        Public [Optional] As Boolean
        Public ReadOnly VolatileData As New GH_Structure(Of IGH_Goo)

        Public Sub New(ByVal kind As Type, ByVal name As String, ByVal nickName As String, ByVal description As String, ByVal defaultValue As Object, ByVal listAccess As Boolean)
            Me.Kind = kind : Me.Name = name : Me.NickName = nickName : Me.Description = description
            Me.DefaultValue = GH_Convert.ToGoo(kind, defaultValue)
            Me.ListAccess = listAccess
        End Sub

        Public Property Hidden() As Boolean

        ''' <summary>Adds values under path, each cast into this parameter's goo.</summary>
        Public Sub AddVolatileData(ByVal path As GH_Path, ByVal ParamArray values As Object())
            Dim branch As List(Of IGH_Goo) = VolatileData.EnsurePath(path)
            For Each v As Object In values
                branch.Add(GH_Convert.ToGoo(Kind, v))
            Next
        End Sub
    End Class

    Public Class GH_ComponentParamServer
        Public ReadOnly Input As New List(Of GH_Param)
        Public ReadOnly Output As New List(Of GH_Param)
    End Class

    Public MustInherit Class GH_Component

        Public ReadOnly Name As String
        Public ReadOnly NickName As String
        Public ReadOnly Description As String
        Public ReadOnly Category As String
        Public ReadOnly SubCategory As String
        Public ReadOnly Params As New GH_ComponentParamServer
        Private ReadOnly m_messages As New Dictionary(Of GH_RuntimeMessageLevel, List(Of String))

        Protected Sub New(ByVal name As String, ByVal nickname As String, ByVal description As String, ByVal category As String, ByVal subcategory As String)
            Me.Name = name : Me.NickName = nickname : Me.Description = description
            Me.Category = category : Me.SubCategory = subcategory
            RegisterInputParams(New GH_InputParamManager(Params.Input))
            RegisterOutputParams(New GH_OutputParamManager(Params.Output))
        End Sub

        Public Overridable ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.primary
            End Get
        End Property

        Public MustOverride ReadOnly Property ComponentGuid() As Guid

        Protected Overridable ReadOnly Property Internal_Icon_24x24() As Bitmap
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>The icon the host shows for this component.</summary>
        Public ReadOnly Property Icon_24x24() As Bitmap
            Get
                Return Internal_Icon_24x24
            End Get
        End Property

        Protected MustOverride Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
        Protected MustOverride Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
        Protected MustOverride Sub SolveInstance(ByVal DA As IGH_DataAccess)

        Public Sub AddRuntimeMessage(ByVal level As GH_RuntimeMessageLevel, ByVal text As String)
            If Not m_messages.ContainsKey(level) Then m_messages(level) = New List(Of String)
            m_messages(level).Add(text)
        End Sub

        Public Function RuntimeMessages(ByVal level As GH_RuntimeMessageLevel) As IList(Of String)
            If m_messages.ContainsKey(level) Then Return m_messages(level)
            Return New List(Of String)
        End Function

        ''' <summary>Clears outputs and messages and, when asked, solves again with the same inputs.</summary>
        Public Sub ExpireSolution(ByVal recompute As Boolean)
            For Each p As GH_Param In Params.Output
                p.VolatileData.Clear()
            Next
            m_messages.Clear()
            ' Only this component is solved again in this stub; the host's ExpireSolution also
            ' expires the objects downstream and, when asked to recompute, runs a new solution of
            ' the whole document.
            If recompute Then ComputeData()
        End Sub

        ''' <summary>
        ''' Solves as the host does: branches are matched in order (shorter inputs repeat their last
        ''' branch); within them item inputs are matched longest-list and list inputs get the whole
        ''' branch. A required input with no data at all skips solving with a warning.
        ''' </summary>
        Public Sub ComputeData()
            ExpireSolution(False)
            Dim n As Integer = Params.Input.Count
            Dim trees(n - 1) As GH_Structure(Of IGH_Goo)
            Dim lead As Integer = -1
            For i As Integer = 0 To n - 1
                Dim p As GH_Param = Params.Input(i)
                trees(i) = p.VolatileData
                If trees(i).IsEmpty AndAlso p.DefaultValue IsNot Nothing Then
                    trees(i) = New GH_Structure(Of IGH_Goo)
                    trees(i).Append(p.DefaultValue, New GH_Path(0))
                End If
                If trees(i).IsEmpty Then
                    If p.Optional Then trees(i) = Nothing : Continue For
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Input parameter " & p.NickName & " failed to collect data")
                    Return
                End If
                If lead < 0 OrElse trees(i).Paths.Count > trees(lead).Paths.Count Then lead = i
            Next

            Dim iteration As Integer = 0
            Dim branchCount As Integer = If(lead < 0, 1, trees(lead).Paths.Count)
            For b As Integer = 0 To branchCount - 1
                Dim branches(n - 1) As IList
                Dim paths(n - 1) As GH_Path
                Dim count As Integer = 1
                For i As Integer = 0 To n - 1
                    paths(i) = New GH_Path(0)
                    If trees(i) Is Nothing Then Continue For
                    Dim k As Integer = Math.Min(b, trees(i).Paths.Count - 1)
                    branches(i) = trees(i).Branch(k)
                    paths(i) = trees(i).Paths(k)
                    If Not Params.Input(i).ListAccess Then count = Math.Max(count, branches(i).Count)
                Next
                Dim outPath As GH_Path = If(lead < 0, New GH_Path(0), paths(lead))
                For j As Integer = 0 To count - 1
                    SolveInstance(New GH_DataAccess(Me, branches, paths, j, iteration, outPath))
                    iteration += 1
                Next
            Next
        End Sub

        ''' <summary>Called by the host on a solved component to collect what it previews.</summary>
        Public Overridable Sub BakePreview(ByVal iConduit As Grasshopper.Display.GH_Conduit)
            ' A plain component adds no bucket: it previews through the buckets it adds itself.
        End Sub

        Protected Overridable Sub Menu_AppendCustomComponentItems(ByVal menu As ToolStripDropDown)
        End Sub

        ''' <summary>Builds the component's context menu, as the host does on a right click.</summary>
        Public Function AppendMenuItems(ByVal menu As ToolStripDropDown) As ToolStripDropDown
            ' Only the component's own items are added in this stub; the host's menu also holds
            ' its standard items, such as Preview, Enabled and Bake.
            Menu_AppendCustomComponentItems(menu)
            Return menu
        End Function

        Protected Function Menu_AppendGenericMenuItem(ByVal menu As ToolStripDropDown, ByVal text As String, ByVal click As EventHandler, ByVal icon As Image, ByVal tag As Object, ByVal enabled As Boolean, ByVal checked As Boolean) As ToolStripMenuItem
            Dim item As New ToolStripMenuItem(text, icon, click)
            item.Tag = tag
            item.Enabled = enabled
            item.Checked = checked
            menu.Items.Add(item)
            Return item
        End Function

        ''' <summary>Saves what the component itself holds; components add their own settings.</summary>
        Public Overridable Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
            ' Only the component id is written in this stub; the host's base Write also saves the
            ' object's name, nickname, attributes and parameters.
            writer.SetString("ComponentGuid", ComponentGuid.ToString())
            Return True
        End Function

        ''' <summary>Reads what Write saved; False when it was saved by another kind of component.</summary>
        Public Overridable Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
            Return reader.ItemExists("ComponentGuid") AndAlso reader.GetString("ComponentGuid") = ComponentGuid.ToString()
        End Function

        Public MustInherit Class GH_ParamManager
            Private ReadOnly m_params As List(Of GH_Param)

            Friend Sub New(ByVal params As List(Of GH_Param))
                m_params = params
            End Sub

            Public Function Param(ByVal index As Integer) As GH_Param
                Return m_params(index)
            End Function

            Private Sub Register(ByVal kind As Type, ByVal name As String, ByVal nickName As String, ByVal description As String, ByVal defaultValue As Object, ByVal list As Boolean)
                m_params.Add(New GH_Param(kind, name, nickName, description, defaultValue, list))
            End Sub

            Public Sub Register_VectorParam(ByVal name As String, ByVal nickName As String, ByVal description As String, Optional ByVal list As Boolean = False)
                Register(GetType(GH_Vector), name, nickName, description, Nothing, list)
            End Sub

            Public Sub Register_PointParam(ByVal name As String, ByVal nickName As String, ByVal description As String, Optional ByVal list As Boolean = False)
                Register(GetType(GH_Point), name, nickName, description, Nothing, list)
            End Sub

            Public Sub Register_PointParam(ByVal name As String, ByVal nickName As String, ByVal description As String, ByVal defaultValue As IOn3dPoint, Optional ByVal list As Boolean = False)
                Register(GetType(GH_Point), name, nickName, description, defaultValue, list)
            End Sub

            Public Sub Register_PlaneParam(ByVal name As String, ByVal nickName As String, ByVal description As String, Optional ByVal list As Boolean = False)
                Register(GetType(GH_Plane), name, nickName, description, Nothing, list)
            End Sub

            Public Sub Register_PlaneParam(ByVal name As String, ByVal nickName As String, ByVal description As String, ByVal defaultValue As OnPlane, Optional ByVal list As Boolean = False)
                Register(GetType(GH_Plane), name, nickName, description, defaultValue, list)
            End Sub

            Public Sub Register_DoubleParam(ByVal name As String, ByVal nickName As String, ByVal description As String, Optional ByVal list As Boolean = False)
                Register(GetType(GH_Number), name, nickName, description, Nothing, list)
            End Sub

            Public Sub Register_DoubleParam(ByVal name As String, ByVal nickName As String, ByVal description As String, ByVal defaultValue As Double, Optional ByVal list As Boolean = False)
                Register(GetType(GH_Number), name, nickName, description, defaultValue, list)
            End Sub

            Public Sub Register_IntegerParam(ByVal name As String, ByVal nickName As String, ByVal description As String, Optional ByVal list As Boolean = False)
                Register(GetType(GH_Integer), name, nickName, description, Nothing, list)
            End Sub

            Public Sub Register_IntegerParam(ByVal name As String, ByVal nickName As String, ByVal description As String, ByVal defaultValue As Integer, Optional ByVal list As Boolean = False)
                Register(GetType(GH_Integer), name, nickName, description, defaultValue, list)
            End Sub

            ''' <summary>A lone Boolean after the description is the default value.</summary>
            Public Sub Register_BooleanParam(ByVal name As String, ByVal nickName As String, ByVal description As String, Optional ByVal defaultValue As Object = Nothing, Optional ByVal list As Boolean = False)
                Register(GetType(GH_Boolean), name, nickName, description, defaultValue, list)
            End Sub

            Public Sub Register_CurveParam(ByVal name As String, ByVal nickName As String, ByVal description As String, Optional ByVal list As Boolean = False)
                Register(GetType(GH_Curve), name, nickName, description, Nothing, list)
            End Sub

            Public Sub Register_SurfaceParam(ByVal name As String, ByVal nickName As String, ByVal description As String, Optional ByVal list As Boolean = False)
                Register(GetType(GH_Surface), name, nickName, description, Nothing, list)
            End Sub

            Public Sub Register_GeometryParam(ByVal name As String, ByVal nickName As String, ByVal description As String, Optional ByVal list As Boolean = False)
                Register(GetType(IGH_GeometricGoo), name, nickName, description, Nothing, list)
            End Sub
        End Class

        Public Class GH_InputParamManager : Inherits GH_ParamManager
            Friend Sub New(ByVal params As List(Of GH_Param))
                MyBase.New(params)
            End Sub
        End Class

        Public Class GH_OutputParamManager : Inherits GH_ParamManager
            Friend Sub New(ByVal params As List(Of GH_Param))
                MyBase.New(params)
            End Sub
        End Class
    End Class

    Public Interface IGH_DataAccess
        ReadOnly Property Iteration() As Integer
        Function ParameterTargetPath(ByVal index As Integer) As GH_Path
        Function ParameterTargetIndex(ByVal index As Integer) As Integer
        Function GetData(Of T)(ByVal index As Integer, ByRef destination As T) As Boolean
        Function GetDataList(Of T)(ByVal index As Integer, ByVal list As List(Of T)) As Boolean
        Function SetData(ByVal index As Integer, ByVal data As Object) As Boolean
        Function SetDataList(ByVal index As Integer, ByVal data As IEnumerable) As Boolean
        Function SetDataTree(ByVal index As Integer, ByVal tree As IGH_Structure) As Boolean
    End Interface

    ''' <summary>One match of input items: what a single SolveInstance call reads and writes.</summary>
    Friend Class GH_DataAccess : Implements IGH_DataAccess
        Private ReadOnly m_owner As GH_Component
        Private ReadOnly m_branches As IList()
        Private ReadOnly m_paths As GH_Path()
        Private ReadOnly m_item As Integer
        Private ReadOnly m_iteration As Integer
        Private ReadOnly m_outPath As GH_Path
        Private ReadOnly m_setAt As New Dictionary(Of Integer, Integer)

        Public Sub New(ByVal owner As GH_Component, ByVal branches As IList(), ByVal paths As GH_Path(), ByVal item As Integer, ByVal iteration As Integer, ByVal outPath As GH_Path)
            m_owner = owner : m_branches = branches : m_paths = paths
            m_item = item : m_iteration = iteration : m_outPath = outPath
        End Sub

        Public ReadOnly Property Iteration() As Integer Implements IGH_DataAccess.Iteration
            Get
                Return m_iteration
            End Get
        End Property

        Public Function ParameterTargetPath(ByVal index As Integer) As GH_Path Implements IGH_DataAccess.ParameterTargetPath
            Return m_paths(index)
        End Function

        ''' <summary>The item index a shorter item input repeats its last item at.</summary>
        Public Function ParameterTargetIndex(ByVal index As Integer) As Integer Implements IGH_DataAccess.ParameterTargetIndex
            If m_owner.Params.Input(index).ListAccess OrElse m_branches(index) Is Nothing Then Return 0
            Return Math.Max(0, Math.Min(m_item, m_branches(index).Count - 1))
        End Function

        Public Function GetData(Of T)(ByVal index As Integer, ByRef destination As T) As Boolean Implements IGH_DataAccess.GetData
            Dim branch As IList = m_branches(index)
            If branch Is Nothing OrElse branch.Count = 0 Then Return False
            Return GH_Convert.FromGoo(CType(branch(ParameterTargetIndex(index)), IGH_Goo), destination)
        End Function

        Public Function GetDataList(Of T)(ByVal index As Integer, ByVal list As List(Of T)) As Boolean Implements IGH_DataAccess.GetDataList
            If m_branches(index) Is Nothing Then Return False
            For Each goo As IGH_Goo In m_branches(index)
                Dim item As T = Nothing
                GH_Convert.FromGoo(goo, item)
                list.Add(item)
            Next
            Return True
        End Function

        ''' <summary>Sets this call's one item of output index: a later call replaces it.</summary>
        Public Function SetData(ByVal index As Integer, ByVal data As Object) As Boolean Implements IGH_DataAccess.SetData
            Dim output As GH_Param = m_owner.Params.Output(index)
            Dim branch As List(Of IGH_Goo) = output.VolatileData.EnsurePath(m_outPath)
            If Not m_setAt.ContainsKey(index) Then m_setAt(index) = branch.Count : branch.Add(Nothing)
            branch(m_setAt(index)) = GH_Convert.ToGoo(output.Kind, data)
            Return True
        End Function

        Public Function SetDataList(ByVal index As Integer, ByVal data As IEnumerable) As Boolean Implements IGH_DataAccess.SetDataList
            Dim output As GH_Param = m_owner.Params.Output(index)
            Dim branch As List(Of IGH_Goo) = output.VolatileData.EnsurePath(m_outPath)
            For Each item As Object In data
                branch.Add(GH_Convert.ToGoo(output.Kind, item))
            Next
            Return True
        End Function

        Public Function SetDataTree(ByVal index As Integer, ByVal tree As IGH_Structure) As Boolean Implements IGH_DataAccess.SetDataTree
            Dim output As GH_Param = m_owner.Params.Output(index)
            For k As Integer = 0 To tree.Paths.Count - 1
                Dim items As New List(Of Object)
                For Each item As Object In tree.Branch(k)
                    items.Add(item)
                Next
                output.AddVolatileData(tree.Paths(k), items.ToArray())
            Next
            Return True
        End Function
    End Class

End Namespace
