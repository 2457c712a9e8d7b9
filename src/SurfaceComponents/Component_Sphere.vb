' Builds a sphere surface from a base plane and a radius. The inputs are registered in order, with
' the plane at 0 and the radius at 1, and SolveInstance reads them by those indices. The resulting
' sphere is written to the single output at index 0.
Imports System.Drawing

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS

Namespace SurfaceComponents
''' <summary>
''' Represents a Grasshopper Component.
''' </summary>
Public Class Component_Sphere
    Inherits GH_Component

#Region "Constructors"
    Public Sub New()
        MyBase.New("Sphere", "Sph", _
                    "Create a spherical surface.", _
                    "Surface", "Primitive")
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' The registration order sets the indices 0 and 1 that SolveInstance reads, so reordering
    ''' these calls breaks the solve.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.Register_PlaneParam("Base", "B", "Base plane", False)
        pManager.Register_DoubleParam("Radius", "R", "Sphere radius", 1.0, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.Register_SurfaceParam("Sphere", "S", "Resulting sphere")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
        Dim g_plane As GH_Plane = Nothing
        ' A missing or invalid input ends the solve early and leaves the output unset.
        If Not iData.GetData(0, g_plane) Then Return

        Dim g_radius As GH_Number = Nothing
        If Not iData.GetData(1, g_radius) Then Return

        If Not g_plane.IsValid Then Return
        If Not g_radius.IsValid Then Return

        ' The radius is clamped to a tiny positive floor, so an input of -3 or 0 becomes 4.94E-322
        ' instead of a non-positive radius.
        Dim r As Double = Math.Max(g_radius.Value, 4.94E-322)
        Dim sphere As OnSphere = New OnSphere()
        sphere.plane = g_plane
        sphere.radius = r

        iData.SetData(0, sphere)
    End Sub
#End Region

#Region "Properties"
    Public Overrides ReadOnly Property Exposure() As GH_Exposure
        Get
            Return GH_Exposure.primary
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            ' This identifier is fixed for the component type and must stay constant.
            Return New Guid("{DABC854D-F50E-408a-B001-D043C7DE151D}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_SphereCR
        End Get
    End Property
#End Region

End Class
End Namespace
