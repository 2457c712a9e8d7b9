' Evaluates a box at normalized {u,v,w} coordinates and outputs an oriented plane and a point
' there, plus whether the coordinates lie inside the box. Each coordinate is first tested against
' 0..1 and then mapped into the box's own X, Y and Z intervals. The box plane is then moved to the
' resulting point.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports System.Drawing
Imports System

Namespace SurfaceComponents
  Public Class Component_BoxEvaluate
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Evaluate Box", "Box", "Evaluate a box in {UVW} space.", "Surface", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.Register_BoxParam("Box", "B", "Base box", False)
      ' Defaults of 0.5 put the result at the centre of the box.
      pManager.Register_DoubleParam("U parameter", "U", "{u} parameter (values between 0.0 and 1.0 are inside the box)", 0.5, False)
      pManager.Register_DoubleParam("V parameter", "V", "{v} parameter (values between 0.0 and 1.0 are inside the box)", 0.5, False)
      pManager.Register_DoubleParam("W parameter", "W", "{w} parameter (values between 0.0 and 1.0 are inside the box)", 0.5, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.Register_PlaneParam("Plane", "Pl", "Plane at {uvw} coordinate")
      pManager.Register_PointParam("Point", "Pt", "Point at {uvw} coordinate")
      pManager.Register_BooleanParam("Include", "I", "True if point is inside or on box")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.IGH_DataAccess)

      Dim box As GH_Box = Nothing
      Dim u As Double
      Dim v As Double
      Dim w As Double

      ' A missing input or an invalid box ends the solve with no outputs set.
      If Not iData.GetData(0, box) Then Return
      If Not iData.GetData(1, u) Then Return
      If Not iData.GetData(2, v) Then Return
      If Not iData.GetData(3, w) Then Return

      If Not box.IsValid Then Return

      ' Inclusion is judged on the normalized values, so a value of exactly 0 or 1 counts as
      ' inside.
      Dim inc As Boolean = True
      If (u < 0.0 OrElse u > 1.0) Then inc = False
      If (v < 0.0 OrElse v > 1.0) Then inc = False
      If (w < 0.0 OrElse w > 1.0) Then inc = False

      ' ParameterAt maps 0..1 linearly onto each interval, so X = [-5, 5] with u = 0.25 gives
      ' -2.5; values outside 0..1 extrapolate beyond the box.
      u = box.X.ParameterAt(u)
      v = box.Y.ParameterAt(v)
      w = box.Z.ParameterAt(w)

      Dim pl As New GH_Plane(box.Plane)
      ' Moves the copy's origin to the evaluated point and keeps its axes; the equation is
      ' refreshed so it matches the new origin.
      pl.origin = pl.PointAt(u, v, w)
      pl.UpdateEquation()

      iData.SetData(0, pl)
      iData.SetData(1, pl.origin)
      iData.SetData(2, inc)
    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{13B40E9C-3AED-4669-B2E8-60BD02091421}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_EvaluateBox
      End Get
    End Property
  End Class
End Namespace
