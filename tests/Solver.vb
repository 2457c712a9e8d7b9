''' <summary>
''' Runs a component as the editor runs it: each input's value is set as the input's persistent
''' data, then the component solves once. Read the results from comp.Params.Output(k).VolatileData
''' and comp.RuntimeMessages(level).
''' </summary>
Public Module Solver

  ''' <summary>
  ''' Each input is Nothing (no data), one raw value or goo, or an IEnumerable of them (a list).
  ''' Inputs not given keep their registered defaults.
  ''' </summary>
  Public Function Run(ByVal component As GH_Component, ByVal ParamArray inputs As Object()) As GH_Component
    For i As Integer = 0 To inputs.Length - 1
      Dim p As IGH_Param = component.Params.Input(i)
      p.ClearPersistentData()
      Dim value As Object = inputs(i)
      If value Is Nothing Then Continue For
      Dim items As New List(Of Object)
      If TypeOf value Is System.Collections.IEnumerable AndAlso Not TypeOf value Is String Then
        For Each item As Object In CType(value, System.Collections.IEnumerable)
          items.Add(item)
        Next
      Else
        items.Add(value)
      End If
      For Each item As Object In items
        If Not p.AddPersistentValue(item) Then
          Throw New ArgumentException(String.Format("Input {0} ({1}) does not take {2}", i, p.Name, item))
        End If
      Next
    Next
    component.Solve()
    Return component
  End Function

End Module
