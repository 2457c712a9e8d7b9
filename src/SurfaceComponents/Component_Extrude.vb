Imports Grasshopper.Kernel
Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace SurfaceComponents
''' <summary>
''' Straight extrusions along a direction vector, shared by the linear extrusion component.
''' </summary>
Public Class Component_Extrude

    ''' <summary>
    ''' A ruled surface between the curve and a copy moved along the direction. Returns Nothing when
    ''' the surface cannot be made.
    ''' </summary>
    Public Shared Function Extrude_Curve(ByVal iCurve As IOnCurve, ByVal iDirection As On3dVector) As OnBrep
        Dim crMoved As OnCurve = iCurve.DuplicateCurve
        Dim xform As New OnXform
        xform.Translation(iDirection)
        crMoved.Transform(xform)

        Dim iSrf As New OnNurbsSurface
        If iSrf.CreateRuledSurface(iCurve, crMoved) <= 0 Then Return Nothing

        Dim oBrep As OnBrep = iSrf.BrepForm
        oBrep.SplitKinkyFaces()
        Return oBrep
    End Function

    ''' <summary>
    ''' The naked boundary edges are merged into loops and extruded, then joined with the base and a
    ''' copy of it moved along the direction. A solid that points inward is flipped.
    ''' </summary>
    Public Shared Function Extrude_Face(ByVal iBase As IOnBrep, ByVal iDirection As On3dVector) As OnBrep
        Dim crExtruded As New List(Of OnCurve)
        For iEdge As Integer = 0 To iBase.m_E.Count - 1
            If iBase.m_E(iEdge).m_ti.Count = 1 Then
                crExtruded.Add(iBase.m_E(iEdge).DuplicateCurve)
            End If
        Next

        Dim crMerged As OnCurve() = Nothing
        If Not RhUtil.RhinoMergeCurves(crExtruded.ToArray, crMerged) OrElse crMerged Is Nothing Then Return Nothing

        Dim xform As New OnXform
        xform.Translation(iDirection)
        Dim brMoved As New OnBrep(iBase)
        brMoved.Transform(xform)

        Dim brExtruded As New List(Of OnBrep)
        brExtruded.Add(New OnBrep(iBase))
        brExtruded.Add(brMoved)
        For Each iCrv As OnCurve In crMerged
            Dim brp As OnBrep = Extrude_Curve(iCrv, iDirection)
            If brp IsNot Nothing Then brExtruded.Add(brp)
        Next

        Dim oBrep As OnBrep = RhUtil.RhinoJoinBreps(brExtruded.ToArray, GH_Component.DocumentTolerance)
        If oBrep Is Nothing Then Return Nothing
        If oBrep.SolidOrientation = -1 Then oBrep.Flip()
        Return oBrep
    End Function

End Class
End Namespace
