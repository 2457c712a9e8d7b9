Imports SurfaceComponents.MeshUtil

Public Class MeshSettingsTests

  <Fact>
  Public Sub ToOnMeshParameters_CarriesEverySetting()
    ' Every setting gets a value of its own (3 and 40, 0.5 and 6, and so on), so if
    ' ToOnMeshParameters copied one field into the wrong target, at least one assertion below
    ' would fail.
    Dim s As New RhMesherSettings()
    s.m_bRefine = True : s.m_bJaggedSeams = False : s.m_bSimplePlanes = False
    s.m_iGridMinCount = 3 : s.m_iGridMaxCount = 40
    s.m_fTolerance = 0.5 : s.m_fAspectRatio = 6 : s.m_fRefineAngle = 0.25
    s.m_fMinTolerance = 0.05 : s.m_fRelativeTolerance = 0.7
    s.m_fMinEdgeLength = 0.1 : s.m_fMaxEdgeLength = 9

    Dim mp As OnMeshParameters = s.ToOnMeshParameters()

    ' Neither of the first two flags is set on s, yet the test expects custom settings on and
    ' curvature off, so ToOnMeshParameters must fix them itself.
    Assert.True(mp.m_bCustomSettings)
    Assert.False(mp.m_bComputeCurvature)
    Assert.True(mp.m_bRefine)
    Assert.False(mp.m_bJaggedSeams)
    Assert.False(mp.m_bSimplePlanes)
    Assert.Equal(3, mp.m_grid_min_count)
    Assert.Equal(40, mp.m_grid_max_count)
    Assert.Equal(0.5, mp.m_tolerance)
    Assert.Equal(6.0, mp.m_grid_aspect_ratio)
    Assert.Equal(0.25, mp.m_refine_angle)
    Assert.Equal(0.05, mp.m_min_tolerance)
    Assert.Equal(0.7, mp.m_relative_tolerance)
    Assert.Equal(0.1, mp.m_min_edge_length)
    Assert.Equal(9.0, mp.m_max_edge_length)
  End Sub

End Class
