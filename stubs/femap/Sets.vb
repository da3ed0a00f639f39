' Stand-in for the FEMAP API (COM library "femap"): constraint and load sets with their
' definitions, analysis sets, views and the Set (ID list) object.
Namespace femap

    ''' <summary>Constraint set.</summary>
    Public Class BCSet
        Inherits Entity(Of BCSet)
        Public IsCombination As Boolean
        Friend Overrides Function Store() As SortedDictionary(Of Integer, BCSet)
            Return Owner.BCSets
        End Function
    End Class

    ''' <summary>Constraint definition (title, what it is on and its data type).</summary>
    Public Class BCDefinition
        Inherits Entity(Of BCDefinition)
        Public setID As Integer
        Public OnType As Integer
        Public dataType As Integer
        Friend Overrides Function Store() As SortedDictionary(Of Integer, BCDefinition)
            Return Owner.InSet(Owner.BCDefinitions, setID)
        End Function
    End Class

    ''' <summary>Nodal constraint of set setID, stored under the node ID; dof(0..5) = TX..RZ.</summary>
    Public Class BCNode
        Inherits Entity(Of BCNode)
        Public setID As Integer
        Public expanded As Boolean
        Public color As Integer
        Public layer As Integer = 1
        Private ReadOnly dofs(5) As Integer
        Friend Overrides Function Store() As SortedDictionary(Of Integer, BCNode)
            Return Owner.InSet(Owner.BCNodes, setID)
        End Function
        Public ReadOnly Property dof As Integer()
            Get
                Return dofs
            End Get
        End Property
        Public Sub set_dof(ByVal index As Integer, ByVal value As Boolean)
            dofs(index) = If(value, 1, 0)
        End Sub
    End Class

    ''' <summary>Constraint on a curve (geomTYPE 4) or surface (5) of set setID.</summary>
    Public Class BCGeom
        Inherits Entity(Of BCGeom)
        Public setID As Integer
        Public geomTYPE As Integer
        Public geomID As Integer
        Public expanded As Boolean
        Public color As Integer
        Public layer As Integer = 1
        Private ReadOnly dofs(5) As Integer
        Friend Overrides Function Store() As SortedDictionary(Of Integer, BCGeom)
            Return Owner.InSet(Owner.BCGeoms, setID)
        End Function
        Public ReadOnly Property dof As Integer()
            Get
                Return dofs
            End Get
        End Property
        Public Sub set_dof(ByVal index As Integer, ByVal value As Boolean)
            dofs(index) = If(value, 1, 0)
        End Sub
    End Class

    ''' <summary>Constraint equation of set setID: sum of coefficient(i) * Node(i).dof(i) = 0.</summary>
    Public Class BCEqn
        Inherits Entity(Of BCEqn)
        Public setID As Integer
        Public color As Integer
        Public layer As Integer = 1
        Private ReadOnly dofs(2) As Integer
        Private ReadOnly nds(2) As Integer
        Private ReadOnly coefs(2) As Double
        Friend Overrides Function Store() As SortedDictionary(Of Integer, BCEqn)
            Return Owner.InSet(Owner.BCEqns, setID)
        End Function
        Public ReadOnly Property dof As Integer()
            Get
                Return dofs
            End Get
        End Property
        Public ReadOnly Property Node As Integer()
            Get
                Return nds
            End Get
        End Property
        Public ReadOnly Property coefficient As Double()
            Get
                Return coefs
            End Get
        End Property
    End Class

    ''' <summary>Load set; BodyAccel(0..2) is the body acceleration when BodyAccelOn.</summary>
    Public Class LoadSet
        Inherits Entity(Of LoadSet)
        Public IsCombination As Boolean
        Public CombinedScaleFactor As Double
        Public BodyAccelOn As Boolean
        Private ReadOnly accel(2) As Double
        ''' <summary>Set by Expand: the loads on geometry have been put on the mesh.</summary>
        Friend IsExpanded As Boolean
        Friend Overrides Function Store() As SortedDictionary(Of Integer, LoadSet)
            Return Owner.LoadSets
        End Function
        Public ReadOnly Property BodyAccel As Double()
            Get
                Return accel
            End Get
        End Property
        ''' <summary>Puts the loads on geometry of this set onto the mesh (LoadMesh entries).</summary>
        Public Function Expand() As Integer
            IsExpanded = True
            Return Owner.ExpandLoads(ID)
        End Function
    End Class

    ''' <summary>Load definition of set setID.</summary>
    Public Class LoadDefinition
        Inherits Entity(Of LoadDefinition)
        Public setID As Integer
        Public loadType As Integer
        Public dataType As Integer
        Friend Overrides Function Store() As SortedDictionary(Of Integer, LoadDefinition)
            Return Owner.InSet(Owner.LoadDefinitions, setID)
        End Function
    End Class

    ''' <summary>Load on a point (geomTYPE 3), curve (4) or surface (5) of set setID.</summary>
    Public Class LoadGeom
        Inherits Entity(Of LoadGeom)
        Public setID As Integer
        Public geomTYPE As Integer
        Public geomID As Integer
        Public type As Integer
        Public Pressure As Double
        Public CornerPressure As Boolean
        Public LoadDefinitionID As Integer
        Public expanded As Boolean
        Public FaceNumber As Integer
        Public LoadValue As Double
        Public x As Double
        Public y As Double
        Public z As Double
        Public XOn As Boolean
        Public YOn As Boolean
        Public ZOn As Boolean
        Public dirmode As Integer
        Public dirID As Integer
        Public variation As Integer
        Public color As Integer
        Public layer As Integer = 1
        Friend Overrides Function Store() As SortedDictionary(Of Integer, LoadGeom)
            Return Owner.InSet(Owner.LoadGeoms, setID)
        End Function
    End Class

    ''' <summary>Load on a node or element (meshID) of set setID: type, dof(0..2) switches and
    ''' load(0..3) values (components, or pressures).</summary>
    Public Class LoadMesh
        Inherits Entity(Of LoadMesh)
        Public setID As Integer
        Public type As Integer
        Public meshID As Integer
        Public Pressure As Double
        Public CornerPressure As Boolean
        Public FaceNumber As Integer
        Public expanded As Boolean
        Public LoadDefinitionID As Integer
        Public LoadValue As Double
        Public x As Double
        Public y As Double
        Public z As Double
        Public XOn As Boolean
        Public YOn As Boolean
        Public ZOn As Boolean
        Public color As Integer
        Public layer As Integer = 1
        Private ReadOnly dofs(2) As Integer
        Private ReadOnly loads(4) As Double
        Friend Overrides Function Store() As SortedDictionary(Of Integer, LoadMesh)
            Return Owner.InSet(Owner.LoadMeshes, setID)
        End Function
        Public ReadOnly Property dof As Integer()
            Get
                Return dofs
            End Get
        End Property
        Public ReadOnly Property load As Double()
            Get
                Return loads
            End Get
        End Property
    End Class

    ''' <summary>Analysis set: solver, analysis type, the sets it uses and the outputs wanted.</summary>
    Public Class AnalysisMgr
        Inherits Entity(Of AnalysisMgr)
        Public Solver As Integer
        Public Active As Integer
        Public AnalysisType As Integer
        Public CaseTitle As String = ""
        Public CornerOutput As Integer
        Public Destination As Integer
        Public Echo As String = ""
        Public StartText As String = ""
        Public NasAppSpecClose As Double, NasAppSpecFunction As Integer, NasAppSpecMethod As Integer
        Public NasAppSpecOn As Boolean, NasAppSpecScale As Double, NasAppSpecSuport As Integer, NasAppSpecType As Integer
        Public NasModeDesiredRoots As Integer, NasModeEigrSet As Integer, NasModeEstRoots As Integer
        Public NasModeMethod As Integer, NasModeOn As Boolean, NasModeSolutionType As Integer
        Private ReadOnly sets(9) As Integer
        Private ReadOnly outs(99) As Integer
        Private ReadOnly freq(2) As Double
        Friend Overrides Function Store() As SortedDictionary(Of Integer, AnalysisMgr)
            Return Owner.AnalysisMgrs
        End Function
        Public ReadOnly Property BCSet As Integer()
            Get
                Return sets
            End Get
        End Property
        Public ReadOnly Property Output As Integer()
            Get
                Return outs
            End Get
        End Property
        Public ReadOnly Property NasModeFreqRange As Double()
            Get
                Return freq
            End Get
        End Property
        ''' <summary>Keeps the request to analyse set setID (there is no solver here).</summary>
        Public Function Analyze(ByVal setID As Integer) As Integer
            ' FEMAP's Analyze sends the analysis set to its solver, but this stub only records
            ' setID in AnalyzeRequests and marks the model changed, so no results are ever
            ' produced.
            Owner.AnalyzeRequests.Add(setID)
            Owner.Changed()
            Return -1
        End Function
    End Class

    ''' <summary>Graphics view settings. Get(0) reads the active view.</summary>
    Public Class View
        Inherits Entity(Of View)
        Public WindowBackColor As Integer
        Public WindowShadeBack As Boolean
        Public WindowBackColor2 As Integer
        Public Mode As Integer
        Public BC As Integer
        Public Load As Integer
        Public OutputSet As Integer
        Public Deformed As Integer
        Public AnimationFrames As Integer
        Public DeformData As Integer
        Public Contour As Integer
        Public ContourData As Integer
        Public Autoscaled As Boolean
        Private ReadOnly draws(199) As Boolean
        Private ReadOnly colorModes(199) As Integer
        Private ReadOnly colors(199) As Integer
        Private ReadOnly labels(199) As Integer
        Private ReadOnly rot(2) As Double
        Friend Overrides Function Store() As SortedDictionary(Of Integer, View)
            Return Owner.Views
        End Function
        Public Overrides Function [Get](ByVal entID As Integer) As Integer
            If entID = 0 Then entID = Owner.ActiveView
            Return MyBase.Get(entID)
        End Function
        Public ReadOnly Property Draw As Boolean()
            Get
                Return draws
            End Get
        End Property
        Public ReadOnly Property ColorMode As Integer()
            Get
                Return colorModes
            End Get
        End Property
        Public ReadOnly Property Color As Integer()
            Get
                Return colors
            End Get
        End Property
        Public ReadOnly Property Label As Integer()
            Get
                Return labels
            End Get
        End Property
        Public ReadOnly Property rotation As Double()
            Get
                Return rot
            End Get
        End Property
        Public Function AutoscaleVisible(ByVal onOff As Boolean) As Integer
            Autoscaled = onOff
            Return -1
        End Function
    End Class

    ''' <summary>A list of IDs, known to the model under its own ID so commands can take it.</summary>
    Public Class [Set]
        Friend Owner As model
        Public ID As Integer
        Public title As String = ""
        ''' <summary>The IDs held, in ascending order.</summary>
        Friend Items As New SortedSet(Of Integer)
        Private cursor As Integer

        Public Function Add(ByVal entID As Integer) As Integer
            Items.Add(entID)
            Return -1
        End Function
        Public Function AddRange(ByVal startID As Integer, ByVal stopID As Integer, ByVal incID As Integer) As Integer
            If incID = 0 Then incID = 1
            For i As Integer = startID To stopID Step incID
                Items.Add(i)
            Next
            Return -1
        End Function
        ''' <summary>Adds every entity of a type (zDataType) that the model holds.</summary>
        Public Function AddAll(ByVal entityType As zDataType) As Integer
            For Each k As Integer In Owner.IdsOf(entityType)
                Items.Add(k)
            Next
            Return -1
        End Function
        Public Function Clear() As Integer
            Items.Clear()
            cursor = 0
            Return -1
        End Function
        Public Function Count() As Integer
            Return Items.Count
        End Function
        Public Function Reset() As Integer
            cursor = 0
            Return -1
        End Function
        ''' <summary>The next ID after the last one returned, 0 at the end.</summary>
        Public Function [Next]() As Integer
            For Each k As Integer In Items
                If k > cursor Then
                    cursor = k
                    Return k
                End If
            Next
            Return 0
        End Function
        Public Function First() As Integer
            cursor = 0
            Return [Next]()
        End Function
    End Class

End Namespace
