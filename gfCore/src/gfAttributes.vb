''' <summary>
''' Two marker attributes for fields, each allowed once per field and not inherited, carrying
''' nothing beyond their presence.
''' </summary>
<AttributeUsage(AttributeTargets.Field, Inherited:=False, AllowMultiple:=False)> _
Public Class AllowMultipleAttribute
  Inherits System.Attribute

  Public Sub New()
  End Sub
End Class

<AttributeUsage(AttributeTargets.Field, Inherited:=False, AllowMultiple:=False)> _
Public Class IsExceptionAttribute
  Inherits System.Attribute

  Public Sub New()
  End Sub
End Class
