''' <summary>
''' Hands out one shared gfExternalApp per type, kept in a shared Hashtable keyed by the type's Name
''' without its namespace, and created on first request by Activator.CreateInstance, so the type
''' needs a public parameterless constructor. Later requests get the cached object.
''' releaseSharedResource calls ReleaseInstance and returns Nothing for the caller to assign back,
''' leaving the cache as it was. CloseSharedResources closes every cached object, ignoring any
''' error, then drops the table so that the next request builds fresh instances.
''' </summary>
Public Class gfSharedResourceManager

    Shared mhtResources As Hashtable

    Public Shared Function getSharedResource(ByRef oResourceType As Type) As gfExternalApp

        Dim oResource As gfExternalApp
        Dim sResourceName As String

        sResourceName = oResourceType.Name

        If mhtResources Is Nothing Then
            mhtResources = New Hashtable
        End If

        If mhtResources.Contains(sResourceName) Then
            Return CType(mhtResources(sResourceName), gfExternalApp)
        Else
            oResource = CType(Activator.CreateInstance(oResourceType), gfExternalApp)
            mhtResources.Add(sResourceName, oResource)
            Return oResource
        End If

    End Function

    Public Shared Function releaseSharedResource(ByRef oResource As gfExternalApp) As gfExternalApp

        oResource.ReleaseInstance()

        Return Nothing

    End Function

    Public Shared Sub CloseSharedResources()
        If Not mhtResources Is Nothing Then
            Dim oDictionaryEntry As DictionaryEntry
            Dim oIDictionaryEnumerator As IDictionaryEnumerator = mhtResources.GetEnumerator()
            While oIDictionaryEnumerator.MoveNext()
                oDictionaryEntry = CType(oIDictionaryEnumerator.Current, DictionaryEntry)
                Try
                    CType(oDictionaryEntry.Value, gfExternalApp).Close()
                Catch ex As Exception
                End Try
            End While
            mhtResources = Nothing
        End If
    End Sub

End Class
