''' <summary>
''' Shared helpers for binding workflow settings to plug-in method parameters and for building an
''' XPath for an XML node. ProcessArgs walks a method's parameters, takes each value from oParams by
''' parameter name, expands {name} placeholders through checkValue against htValues, and converts
''' the result to the parameter's type, falling back to declared defaults. GetPathFromNode builds a
''' positional XPath from the root down, using GetQName for each step.
''' </summary>
Public Class gfHelper

  Public Shared Function ProcessArgs(ByRef oParams As Hashtable, ByRef miMethod As Reflection.MethodInfo, ByRef htValues As Hashtable, ByRef oArgs() As Object) As Boolean
    Dim oParamInfo() As Reflection.ParameterInfo
    Dim iCurrentPos As Integer = -1
    Dim oType As Type, oValue As Object, oParameterInfo As Reflection.ParameterInfo

    Dim bOK As Boolean = False
    Try
      oParamInfo = miMethod.GetParameters
      oArgs = Array.CreateInstance(GetType(Object), oParamInfo.GetUpperBound(0) + 1)

      For iCurrentPos = 0 To oParamInfo.Length - 1
        oParameterInfo = oParamInfo(iCurrentPos)
        iCurrentPos = oParameterInfo.Position
        oArgs(iCurrentPos) = Nothing
        oType = oParameterInfo.ParameterType

        ' Array-typed parameters are never filled from oParams; they go straight to the default
        ' handling below.
        If InStr(oType.ToString, "[]") <= 0 Then
          If oParams.ContainsKey(oParameterInfo.Name) Then
            oType = Type.GetType(oParameterInfo.ParameterType.FullName)
            'search Param for {
            oValue = checkValue(oParams(oParameterInfo.Name), htValues)

            Try
              ' Object parameters take the expanded value as is; others go through
              ' Convert.ChangeType, so for an Int32 parameter the setting "42" becomes 42, while
              ' "abc" raises the conversion error below.
              If oType.Name = "Object" Then
                oArgs(iCurrentPos) = oValue
              Else
                oArgs(iCurrentPos) = Convert.ChangeType(oValue, oType)
              End If
            Catch ex As Exception
              Throw New Exception(String.Format("Setting {0} is {1} type.  The value of '{2}' could not be converted.", oParameterInfo.Name, oType.ToString, oValue))
            End Try
          End If
        End If

        ' A slot still empty here means no usable setting, including one that expanded to Nothing
        ' for an Object parameter; optional parameters then take their declared default, itself
        ' passed through placeholder expansion, and required ones throw.
        If oArgs(iCurrentPos) Is Nothing Then
          If oParameterInfo.IsOptional = True Then
            If TypeOf oParameterInfo.DefaultValue Is Reflection.Missing Then
              Throw New Exception(String.Format("{0} missing, but has no default.", oParameterInfo.Name))
            Else

              oType = Type.GetType(oParameterInfo.ParameterType.FullName)
              'search Param for {
              oValue = checkValue(oParameterInfo.DefaultValue, htValues)
              Try
                If oValue Is Nothing Then
                  oArgs(iCurrentPos) = oValue
                ElseIf oType.Name = "Object" Or oType.Name = "Object[]" Then
                  oArgs(iCurrentPos) = oValue
                Else
                  oArgs(iCurrentPos) = Convert.ChangeType(oValue, oType)
                End If
              Catch ex As Exception
                Throw New Exception(String.Format("Default Setting {0} is {1} type.  The value of '{2}' could not be converted.", oParameterInfo.Name, oType.ToString, oValue))
              End Try
            End If
          Else
            Throw New Exception(String.Format("{0} is a required setting, but it was not supplied.", oParameterInfo.Name))
          End If
        End If
      Next

      bOK = True
    Catch ex As Exception
      Throw ex
    End Try
    Return bOK

  End Function

  ''' <summary>
  ''' Replaces each {word} in tocheck with htValues looked up by the lower-cased word. When the
  ''' whole value is one placeholder, the stored object replaces it unchanged and keeps its type;
  ''' otherwise text is substituted in place, e.g. "{Dir}\out.txt" with htValues("dir") = "C:\data"
  ''' gives "C:\data\out.txt". Any exception yields Nothing, and with no values table the input
  ''' comes back unchanged.
  ''' </summary>
  Private Shared Function checkValue(ByVal tocheck As Object, ByVal htValues As Hashtable) As Object
    'This should get the value even if it is an Alias, a Variable or a Setting
    Dim reg As New System.Text.RegularExpressions.Regex("{\w+}")
    Dim thismatch As System.Text.RegularExpressions.Match
    Dim sKey As String = ""
    Try

      If tocheck Is Nothing Then Return Nothing


      If htValues Is Nothing = False Then
        For Each thismatch In reg.Matches(tocheck)
          sKey = thismatch.ToString.Substring(1, Len(thismatch.ToString) - 2)
          If thismatch.ToString = tocheck Then
            tocheck = htValues(LCase(sKey))
          Else
            tocheck = Replace(tocheck, thismatch.ToString, htValues(LCase(sKey)))
          End If
        Next
      End If

      reg = Nothing
      thismatch = Nothing

      Return tocheck

    Catch ex As Exception
      Return Nothing
    End Try

  End Function

#Region "VX"
  ''' <summary>
  ''' Builds one XPath step: prefix:local when a prefix exists; for a namespace without a prefix,
  ''' which XPath cannot name directly, a predicate on local-name() and namespace-uri(); otherwise
  ''' the plain name. Attributes get a leading @.
  ''' </summary>
  Private Shared Function GetQName(ByVal node As Xml.XmlNode) As String
    Dim sQName As String = String.Empty
    If node.NamespaceURI.CompareTo(String.Empty) <> 0 Then
      If node.Prefix.CompareTo(String.Empty) <> 0 Then
        If node.NodeType = Xml.XmlNodeType.Attribute Then
          sQName = "@"
        End If
        sQName &= node.Prefix & ":" & node.LocalName
      Else
        If node.NodeType = Xml.XmlNodeType.Attribute Then
          sQName = "@" & "*" & "[" & "local-name() = '" & node.LocalName & "' and namespace-uri()='" & node.NamespaceURI & "'" & "]"
        Else
          sQName = "node()" & "[" & "local-name() = '" & node.LocalName & "' and namespace-uri()='" & node.NamespaceURI & "'" & "]"
        End If

      End If
    Else
      If node.NodeType = Xml.XmlNodeType.Attribute Then
        sQName = "@" & node.Name
      Else
        sQName = node.Name
      End If
    End If
    Return sQName
  End Function

  ''' <summary>
  ''' Each element from the root down adds its step plus a 1-based index among preceding siblings
  ''' with the same local name and namespace, e.g. the third &lt;item&gt; under &lt;root&gt; gives
  ''' /root[1]/item[3]; for an attribute the owner chain is used and the attribute step is appended
  ''' without an index.
  ''' </summary>
  Public Shared Function GetPathFromNode(ByVal baseNode As Xml.XmlNode) As String
    Dim tmpNode As Xml.XmlNode
    Dim rtn As String = ""
    Dim intSiblings As Integer
    Dim relatedNodes As Xml.XmlNodeList = Nothing

    'then build up the XPath     

    If baseNode.NodeType = Xml.XmlNodeType.Attribute Then
      relatedNodes = baseNode.SelectNodes("ancestor::*")
    Else
      relatedNodes = baseNode.SelectNodes("ancestor-or-self::*")
    End If
    For Each tmpNode In relatedNodes
      intSiblings = tmpNode.SelectNodes("preceding-sibling::*[" & "local-name()='" & tmpNode.LocalName & "' and namespace-uri()='" & tmpNode.NamespaceURI & "']").Count + 1
      rtn &= "/" & GetQName(tmpNode) & "[" & intSiblings.ToString & "]"
    Next
    If baseNode.NodeType = Xml.XmlNodeType.Attribute Then
      rtn &= "/" & GetQName(baseNode)
    End If
    Return rtn
  End Function
#End Region
End Class
