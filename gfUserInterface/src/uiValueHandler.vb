' Pairs a value class with its owning tool and a nesting level. The display name is indented by
' level, and string comparison is handed to the value class.
Option Strict On
Option Explicit On

Imports gfInterface.Utils

Public NotInheritable Class uiValueHandler
    Implements IComparable

    Private moValueClass As uiValueClass
    Private moParentTool As uiTool
    Private miLevel As Integer

    Public Sub New(ByRef oValueClass As uiValueClass, ByRef oParentTool As uiTool, ByVal iLevel As Integer)
        moValueClass = oValueClass
        moParentTool = oParentTool
        miLevel = iLevel
    End Sub

    Public ReadOnly Property ValueClass() As uiValueClass
        Get
            Return moValueClass
        End Get
    End Property

    Public ReadOnly Property Parent() As uiTool
        Get
            Return moParentTool
        End Get
    End Property

    Public ReadOnly Property DisplayName() As String
        Get
            ' The indent is level minus one spaces, so level 3 with name x gives two spaces then
            ' {x}. Level 0 asks for -1 spaces, which New String rejects with an exception.
            Return New String(" "c, miLevel - 1) & "{" & moValueClass.Name & "}"
        End Get
    End Property

#Region " IComparable Members "

    ''' <summary>
    ''' Non-string arguments return 0, as in uiValueClass.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        If TypeOf obj Is String Then
            Return moValueClass.CompareTo(obj)
        End If
    End Function

#End Region
End Class
