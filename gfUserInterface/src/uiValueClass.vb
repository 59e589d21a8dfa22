' Holds a value class read from an XML node's name and description attributes. It shows the class
' in braces and compares it with plain strings by name.
Option Strict On
Option Explicit On
Imports System.Xml
Imports System.ComponentModel
Imports gfInterface.Utils
Imports System
Imports Microsoft.Win32

Public NotInheritable Class uiValueClass
    Implements IComparable


    Private msName As String
    Private msDescription As String

    Public ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property

    Public ReadOnly Property DisplayName() As String
        Get
            ' A name of x gives {x}.
            Return "{" & msName & "}"
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return msDescription
        End Get
    End Property

    Public Sub New(ByRef oNode As XmlNode)

        msName = getAttribute(oNode, "name")
        msDescription = getAttribute(oNode, "description")

    End Sub

#Region " IComparable Members "

    ''' <summary>
    ''' A String argument is compared with the name by String.CompareTo. Any other argument skips
    ''' the If, so the function returns the default 0.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        If TypeOf obj Is String Then
            Return msName.CompareTo(obj)
        End If
    End Function

#End Region
End Class
