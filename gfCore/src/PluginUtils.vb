''' <summary>
''' Finds the plug-in types in the assemblies of a plug-in folder.
''' </summary>
Public Class PluginUtils

  ''' <summary>
  ''' The folder of the plug-ins that are given full trust.
  ''' </summary>
  Public Shared FullTrustPath As String

  ''' <summary>
  ''' Fills each array with the public classes of the folder's assemblies that meet its criterion
  ''' against its type: derive from it (BaseClass), implement it (Interface) or carry it as an
  ''' attribute (CustomAttribute). An array with no match is empty.
  ''' </summary>
  Public Shared Sub LoadPluginTypes(ByVal eTrust As PluginTrustLevel, ByVal eCriteria1 As PluginCriteria, ByVal oType1 As Type, ByRef aTypes1() As Type, ByVal eCriteria2 As PluginCriteria, ByVal oType2 As Type, ByRef aTypes2() As Type, ByVal sFolder As String)
    Dim alTypes1 As New ArrayList
    Dim alTypes2 As New ArrayList
    Dim sPath As String = FullTrustPath

    If IO.Directory.Exists(sPath) Then
      For Each sFile As String In IO.Directory.GetFiles(sPath, "*.dll")
        For Each oType As Type In Reflection.Assembly.LoadFrom(sFile).GetExportedTypes()
          If oType.IsClass AndAlso Not oType.IsAbstract Then
            If MeetsCriteria(oType, eCriteria1, oType1) Then alTypes1.Add(oType)
            If MeetsCriteria(oType, eCriteria2, oType2) Then alTypes2.Add(oType)
          End If
        Next
      Next
    End If

    aTypes1 = CType(alTypes1.ToArray(GetType(Type)), Type())
    aTypes2 = CType(alTypes2.ToArray(GetType(Type)), Type())
  End Sub

  Private Shared Function MeetsCriteria(ByVal oType As Type, ByVal eCriteria As PluginCriteria, ByVal oCriteriaType As Type) As Boolean
    Select Case eCriteria
      Case PluginCriteria.Interface
        Return oCriteriaType.IsAssignableFrom(oType)
      Case PluginCriteria.CustomAttribute
        Return oType.IsDefined(oCriteriaType, True)
      Case Else
        Return oType.IsSubclassOf(oCriteriaType)
    End Select
  End Function

End Class
