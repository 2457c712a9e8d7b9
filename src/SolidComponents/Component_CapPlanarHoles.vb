Imports System.Drawing

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.Rhino
Imports RMA.OpenNURBS


Namespace SolidComponents
    ''' <summary>
    ''' Component to cap all planar holes in an existing BRep.
    ''' </summary>
    Public Class Component_CapPlanarHoles
        Inherits GH_Component

        ''' <summary>
        ''' Public constructor.
        ''' </summary>
        Public Sub New()
            MyBase.New("Cap Holes", "Cap", "Cap all planar holes in a BRep.", "Surface", "Util")
        End Sub

        ''' <summary>
        ''' Registers all the input parameters for this component.
        ''' </summary>
        ''' <param name="pManager"></param>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            ' Item access: each solve caps one BRep, so a list input runs the component once per
            ' item.
            pManager.Register_BRepParam("BRep", "B", "BRep to cap", False)
        End Sub

        ''' <summary>
        ''' Registers all the output parameters for this component.
        ''' </summary>
        ''' <param name="pManager"></param>
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.Register_BRepParam("BRep", "B", "Capped BRep")
        End Sub

        ''' <summary>
        ''' This is the method that actually does the work.
        ''' </summary>
        ''' <param name="iData"></param>
        Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
            ' Declare placeholder variables and assign initial invalid data. 
            ' This way, if the input parameters fail to supply valid data, we know when to bail out.
            Dim ghBrep As GH_Brep = Nothing

            ' Attempt to fetch data
            If Not iData.GetData(0, ghBrep) Then Return
            ' An invalid BRep ends the solve with no message and leaves the output empty.
            If Not ghBrep.IsValid Then Return

            Dim iBrep As OnBrep

            ' The tolerance comes from the active Rhino document, not the Grasshopper document. A
            ' Nothing result is the only failure signal this call gives.
            iBrep = RhUtil.RhinoBrepCapPlanarHoles(ghBrep.BRep, RhUtil.RhinoApp.ActiveDoc.AbsoluteTolerance)

            If iBrep Is Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Capping algorithm failed to return a result")
                Return
            End If

            'Capping may invert the solid, so flip it back again.
            If iBrep.SolidOrientation() = -1 Then iBrep.Flip()

            ' Splits faces at kinks, so each face of the output is smooth.
            iBrep.SplitKinkyFaces()

            ' Assign data to output parameter
            iData.SetData(0, New GH_Brep(iBrep))
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                ' Places the component in the third exposure group of its panel.
                Return GH_Exposure.tertiary
            End Get
        End Property

        ''' <summary>
        ''' Gets the unique ID for this component. Do not change this ID after release.
        ''' </summary>
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                ' Saved definitions find this component by its GUID, so a new value would orphan
                ' existing instances.
                Return New Guid("{B648D933-DDEA-4e75-834C-8F6F3793E311}")
            End Get
        End Property

        ''' <summary>
        ''' Gets an icon for the component.
        ''' </summary>
        Protected Overrides ReadOnly Property Internal_Icon_24x24() As Bitmap
            Get
                Return My.Resources.Default_24x24_CapPlanarHoles
            End Get
        End Property

    End Class
End Namespace
