Imports System.Drawing

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.Rhino
Imports RMA.OpenNURBS


Namespace SolidComponents
    ''' <summary>
    ''' Component to trim a BRep with a set of cutter BReps, keeping only the faces of the original shape. 
    ''' Breps do not necessarily need to be 'solid'.
    ''' </summary>
    Public Class Component_BooleanTrim
        Inherits GH_Component

        ''' <summary>
        ''' Public constructor.
        ''' </summary>
        Public Sub New()
            MyBase.New("Trim Solid", "Trim", "Perform a solid trim on two BRep sets.", "Intersect", "Boolean")
        End Sub

        ''' <summary>
        ''' Registers all the input parameters for this component.
        ''' </summary>
        ''' <param name="pManager"></param>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            ' Item access: one shape per solve, cut by the whole cutter list.
            pManager.Register_BRepParam("Shape", "S", "Shape to trim", False)
            pManager.Register_BRepParam("Cutters", "T", "Trim shapes", True)
        End Sub

        ''' <summary>
        ''' Registers all the output parameters for this component.
        ''' </summary>
        ''' <param name="pManager"></param>
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.Register_BRepParam("Result", "R", "Shape with holes")
        End Sub

        ''' <summary>
        ''' This is the method that actually does the work.
        ''' </summary>
        ''' <param name="iData"></param>
        Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
            ' Declare placeholder variables and assign initial invalid data. 
            ' This way, if the input parameters fail to supply valid data, we know when to bail out.
            Dim hasVoids As Boolean

            Dim gSolid As GH_Brep = Nothing
            Dim gShapes As New List(Of GH_Brep)()

            Dim iSolid As IOnBrep
            Dim iShapes() As OnBrep = Nothing
            Dim iJoined() As OnBrep = Nothing
            Dim optCutterRetain As New Arrayint()

            ' Attempt to fetch data
            If Not iData.GetData(0, gSolid) Then Return
            If Not iData.GetDataList(1, gShapes) Then Return
            iSolid = gSolid.BRep

            ' Check to see if data is valid
            '------------------------------------------------------------------------
            Dim oTrimShapes As New List(Of IOnBrep)
            ' Null and invalid cutters are dropped without a message. An empty cutter list still
            ' goes to the difference call.
            For Each iBrep As GH_Brep In gShapes
                If iBrep Is Nothing Then Continue For
                If iBrep.IsValid Then oTrimShapes.Add(iBrep.BRep)
            Next

            ' The shape is the only member of the first set. optCutterRetain and hasVoids are
            ' filled by the call but never read.
            If Not RhUtil.RhinoBooleanDifference(New IOnBrep() {iSolid}, oTrimShapes.ToArray(), RhUtil.RhinoApp.ActiveDoc.AbsoluteTolerance, hasVoids, iShapes, optCutterRetain) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Boolean Trim operation failed")
                Return
            End If
            If iShapes Is Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Boolean Trim set is empty")
                Return
            End If

            Dim oJoinArray As New List(Of OnBrep)()
            Dim ii, jj As Integer
            ' Keeps only faces whose surface matches one of the original shape's surfaces, which
            ' drops the faces the cutters added. The result is the shape with open holes instead
            ' of a closed difference.
            For ii = 0 To iShapes.Length - 1
                Dim iShape As OnBrep = iShapes(ii)
                For jj = 0 To iShape.m_S.Count - 1
                    For kk As Integer = 0 To iSolid.m_S.Count - 1
                        If IsSurfaceSimilar(iShape.m_S(jj), iSolid.m_S(kk)) Then
                            ' Exit For stops at the first match, so each index is duplicated at
                            ' most once even if several original surfaces match. False means
                            ' meshes are not duplicated.
                            oJoinArray.Add(iShape.DuplicateFace(jj, False))
                            Exit For
                        End If
                    Next
                Next
            Next

            ' The kept faces are rejoined at the Grasshopper document tolerance. The join result
            ' goes to the output without a check.
            RhUtil.RhinoJoinBreps(oJoinArray.ToArray(), iJoined, GH_Component.DocumentTolerance)

            ' Assign data to output parameter
            iData.SetDataList(0, iJoined)
        End Sub

        ''' <summary>
        ''' Two surfaces count as the same only if their checksums under the same seed, their sizes
        ''' and both parameter domains all match. No tolerance is applied to the domain values, so
        ''' any rebuilt or reparameterised surface fails the test.
        ''' </summary>
        Protected Function IsSurfaceSimilar(ByVal A As IOnSurface, ByVal B As IOnSurface) As Boolean

            ' A Nothing surface never matches.
            If A Is Nothing Then Return False
            If B Is Nothing Then Return False

            ' This parses as (CRC of A = CRC of B) = False, so it exits when the checksums differ.
            If A.DataCRC(1234) = B.DataCRC(1234) = False Then Return False
            If A.SizeOf() <> B.SizeOf() Then Return False

            If A.Domain(0).m_t(0) <> B.Domain(0).m_t(0) Then Return False
            If A.Domain(0).m_t(1) <> B.Domain(0).m_t(1) Then Return False

            If A.Domain(1).m_t(0) <> B.Domain(1).m_t(0) Then Return False
            If A.Domain(1).m_t(1) <> B.Domain(1).m_t(1) Then Return False

            Return True
        End Function

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.secondary
            End Get
        End Property

        ''' <summary>
        ''' Gets the unique ID for this component. Do not change this ID after release.
        ''' </summary>
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{F0B70E8E-7337-4ce4-A7BB-317FC971F918}")
            End Get
        End Property

        ''' <summary>
        ''' Gets an icon for the component.
        ''' </summary>
        Protected Overrides ReadOnly Property Internal_Icon_24x24() As Bitmap
            Get
                Return My.Resources.Default_24x24_BooleaTrim
            End Get
        End Property

    End Class
End Namespace
