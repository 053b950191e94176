Imports TalvaBex

Partial Module CommonFunc
  ''' <summary>
  ''' Nothing in either field means that store is not yet created or was disposed.
  ''' </summary>
  Dim dataComponent As ComponentData
  Friend oHydrawGenData As HyDrawGenData


  Public Function GetComponentDataObject() As ComponentData
    ' Built only when missing, so repeated calls share one instance.
    If dataComponent Is Nothing = True Then dataComponent = New ComponentData

    Return dataComponent
  End Function

  Public Function GetHyDrawGenData() As HyDrawGenData
    If oHydrawGenData Is Nothing = True Then oHydrawGenData = New HyDrawGenData

    Return oHydrawGenData
  End Function

  Public Sub DisposeComponentDataObject()
    If dataComponent Is Nothing = False Then
      dataComponent.Dispose()
      ' Clearing lets the next GetComponentDataObject call create a fresh store.
      dataComponent = Nothing
    End If
  End Sub

  Public Sub DisposeHyDrawGenData()
    If oHydrawGenData Is Nothing = False Then
      oHydrawGenData.Dispose()
      ' Likewise lets GetHyDrawGenData build a new one.
      oHydrawGenData = Nothing
    End If
  End Sub

End Module
