' However, having a Description is so important for GUI completeness, that there should be one.
''' <summary>
''' Prevents the class from running as a service
''' </summary>
<AttributeUsage(AttributeTargets.Class, Inherited:=False, AllowMultiple:=False)> _
Public Class CannotRunFromServiceAttribute
    Inherits System.Attribute

End Class

''' <summary>
''' Hides the tool from the end user
''' </summary>
<AttributeUsage(AttributeTargets.Class, Inherited:=False, AllowMultiple:=False)> _
Public Class HiddenClassAttribute
    Inherits System.Attribute

End Class

''' <summary>
''' Allows the pigeon hole a tool in a particular group.
''' </summary>
<AttributeUsage(AttributeTargets.Class, Inherited:=False, AllowMultiple:=False)> _
Public Class GroupAttribute
    Inherits System.Attribute
    ''' <summary>
    ''' Holds the group name exactly as passed to the constructor. It has no setter, so the value
    ''' stays fixed for the attribute's lifetime.
    ''' </summary>
    Private msGroupName As String

    ''' <summary>
    ''' Attribute arguments must be compile-time constants. Nothing is stored as given, without any
    ''' check.
    ''' </summary>
    Public Sub New(ByVal sGroupName As String)
        msGroupName = sGroupName
    End Sub

    ' This property will return the value of the property.
    Public ReadOnly Property Group() As String
        Get
            Return msGroupName
        End Get
    End Property
End Class

''' <summary>
''' Defines the minimum version that this object requires
''' </summary>
<AttributeUsage(AttributeTargets.Class, Inherited:=False, AllowMultiple:=False)> _
Public Class RequiredVersionAttribute
    Inherits System.Attribute
    Private msRequiredVersion As String

    Public Sub New(ByVal sRequiredVersion As String)
        msRequiredVersion = sRequiredVersion
    End Sub

    ' This property will return the value of the property.
    Public ReadOnly Property RequiredVersion() As String
        Get
            Return msRequiredVersion
        End Get
    End Property
End Class

''' <summary>
''' Allowed only on classes, at most once per class, and not passed down to subclasses.
''' getLongDescriptionAttr reads its text back from a Type.
''' </summary>
<AttributeUsage(AttributeTargets.Class, Inherited:=False, AllowMultiple:=False)> _
Public Class LongDescriptionAttribute
    Inherits System.Attribute
    Private msLongDescription As String

    Public Sub New(ByVal sLongDescription As String)
        msLongDescription = sLongDescription
    End Sub

    ' This property will return the value of the property.
    Public ReadOnly Property LongDescription() As String
        Get
            Return msLongDescription
        End Get
    End Property
End Class

''' <summary>
''' Allowed only on parameters, so getUnitsAttr reads it from a ParameterInfo rather than a Type.
''' </summary>
<AttributeUsage(AttributeTargets.Parameter, Inherited:=False, AllowMultiple:=False)> _
Public Class UnitsAttribute
    Inherits System.Attribute
    Private msUnits As String

    Public Sub New(ByVal sUnits As String)
        msUnits = sUnits
    End Sub

    ' This property will return the value of the property.
    Public ReadOnly Property Units() As String
        Get
            Return msUnits
        End Get
    End Property
End Class

''' <summary>
''' Also parameter-only. getAutoValueAttr returns its string unchanged, without parsing or
''' converting it.
''' </summary>
<AttributeUsage(AttributeTargets.Parameter, Inherited:=False, AllowMultiple:=False)> _
Public Class AutoValueAttribute
    Inherits System.Attribute
    Private msAutoValue As String

    Public Sub New(ByVal sAutoValue As String)
        msAutoValue = sAutoValue
    End Sub

    ' This property will return the value of the property.
    Public ReadOnly Property AutoValue() As String
        Get
            Return msAutoValue
        End Get
    End Property
End Class

''' <summary>
''' Targets fields, not parameters. For that reason getHintsAttr takes an Object, so a FieldInfo can
''' be passed in.
''' </summary>
<AttributeUsage(AttributeTargets.Field, Inherited:=False, AllowMultiple:=False)> _
Public Class ValueHintAttribute
    Inherits System.Attribute
    Private msHint As String

    Public Sub New(ByVal sHint As String)
        msHint = sHint
    End Sub

    ' This property will return the value of the property.
    Public ReadOnly Property Hint() As String
        Get
            Return msHint
        End Get
    End Property
End Class

''' <summary>
''' Permitted on every target except generic parameters. getSettingsFormatAttr only reads it from a
''' ParameterInfo, though.
''' </summary>
<AttributeUsage(AttributeTargets.All And Not AttributeTargets.GenericParameter, Inherited:=False, AllowMultiple:=False)> _
Public Class SettingsFormatAttribute
    Inherits System.Attribute
    Private msSettingsFormat As String

    Public Sub New(ByVal sSettingsFormat As String)
        msSettingsFormat = sSettingsFormat
    End Sub

    ' This property will return the value of the property.
    Public ReadOnly Property SettingsFormat() As String
        Get
            Return msSettingsFormat
        End Get
    End Property
End Class

''' <summary>
''' When declared on a parameter, controls what kind of GUI component will be used as a handler
''' </summary>
<AttributeUsage(AttributeTargets.Parameter, Inherited:=False, AllowMultiple:=False)> _
Public Class HandlerAttribute
    Inherits System.Attribute
    Private msHandler As String

    Public Sub New(ByVal sHandler As String)
        msHandler = sHandler
    End Sub

    ' This property will return the value of the property.
    Public ReadOnly Property Handler() As String
        Get
            Return msHandler
        End Get
    End Property
End Class

''' <summary>
''' Shared helpers that read the attributes above through reflection. Each returns the attribute's
''' text, Nothing when the attribute is absent, or a Boolean telling whether an attribute is
''' present.
''' </summary>
Public Class attributeLib

    ''' <summary>
    ''' Reads System.ComponentModel.DescriptionAttribute through getCustomDescriptionAttribute, not
    ''' an attribute declared in this file.
    ''' </summary>
    Public Shared Function getDescriptionAttr(ByVal oType As System.Type) As String
        Return getCustomDescriptionAttribute(oType)
    End Function

    Public Shared Function getGroupAttr(ByVal oType As System.Type) As String
        Dim var As gfCore.GroupAttribute
        Dim attributes() As Object
        ' False means only attributes declared directly on oType are returned. Because
        ' GroupAttribute is also Inherited:=False, a subclass of a grouped class reports no group.
        attributes = oType.GetCustomAttributes(GetType(gfCore.GroupAttribute), False)
        ' Starting from Nothing, the result stays Nothing when no attribute matches. When one
        ' matches, string concatenation treats Nothing as empty, so Group("Files") gives "Files".
        ' If the attribute was built with Nothing, the concatenation gives "" rather than Nothing.
        getGroupAttr = Nothing
        ' Each Object from the filtered array is converted to GroupAttribute. The type filter on
        ' the call above ensures every element converts.
        For Each var In attributes
            getGroupAttr += var.Group
        Next

    End Function

    Public Shared Function getRequiredVersionAttr(ByVal oType As System.Type) As String
        Dim var As gfCore.RequiredVersionAttribute
        Dim attributes() As Object
        attributes = oType.GetCustomAttributes(GetType(gfCore.RequiredVersionAttribute), False)
        getRequiredVersionAttr = Nothing
        For Each var In attributes
            getRequiredVersionAttr += var.RequiredVersion
        Next
    End Function

    Public Shared Function getLongDescriptionAttr(ByVal oType As System.Type) As String
        Dim var As gfCore.LongDescriptionAttribute
        Dim attributes() As Object
        attributes = oType.GetCustomAttributes(GetType(gfCore.LongDescriptionAttribute), False)
        getLongDescriptionAttr = Nothing
        For Each var In attributes
            getLongDescriptionAttr += var.LongDescription
        Next

    End Function

    Public Shared Function getAutoValueAttr(ByVal piParam As System.Reflection.ParameterInfo) As String
        Dim var As gfCore.AutoValueAttribute
        Dim attributes() As Object
        attributes = piParam.GetCustomAttributes(GetType(gfCore.AutoValueAttribute), False)
        getAutoValueAttr = Nothing
        For Each var In attributes
            getAutoValueAttr += var.AutoValue
        Next

    End Function

    Public Shared Function getUnitsAttr(ByVal piParam As System.Reflection.ParameterInfo) As String
        Dim var As gfCore.UnitsAttribute
        Dim attributes() As Object
        attributes = piParam.GetCustomAttributes(GetType(gfCore.UnitsAttribute), False)
        getUnitsAttr = Nothing
        For Each var In attributes
            getUnitsAttr += var.Units
        Next

    End Function

    Public Shared Function getHandlerAttr(ByVal piParam As System.Reflection.ParameterInfo) As String
        Dim var As gfCore.HandlerAttribute
        Dim attributes() As Object
        attributes = piParam.GetCustomAttributes(GetType(gfCore.HandlerAttribute), False)
        getHandlerAttr = Nothing
        For Each var In attributes
            getHandlerAttr += var.Handler
            ' Only the first match is used, so the result is that one value and never a
            ' concatenation.
            Exit For
        Next

    End Function

    Public Shared Function getSettingsFormatAttr(ByVal piParam As System.Reflection.ParameterInfo) As String
        Dim var As gfCore.SettingsFormatAttribute
        Dim attributes() As Object
        attributes = piParam.GetCustomAttributes(GetType(gfCore.SettingsFormatAttribute), False)
        getSettingsFormatAttr = Nothing
        For Each var In attributes
            getSettingsFormatAttr += var.SettingsFormat
            Exit For
        Next

    End Function

    ''' <summary>
    ''' Takes Object and calls GetCustomAttributes late-bound, so the call is resolved at runtime. A
    ''' Type, MemberInfo or ParameterInfo works, while an object without that method fails at
    ''' runtime instead of at compile time.
    ''' </summary>
    Public Shared Function getCustomDescriptionAttribute(ByVal oObj As Object) As String

        ' First fetch the Description attribute from the object.
        Dim vars() As Object
        vars = oObj.GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False)
        ' Next iterate through the Description values.
        getCustomDescriptionAttribute = Nothing
        ' Every description found is appended with no separator. With one attribute, {
        ' Description("Copy files") } returns "Copy files", and with none the result is Nothing.
        For Each var As System.ComponentModel.DescriptionAttribute In vars
            getCustomDescriptionAttribute += var.Description
        Next

    End Function

    Public Shared Function getCustomMultiAttribute(ByVal oObj As Object) As Boolean
        ' Late-bound IsDefined with inherit False. Only an attribute declared directly on the
        ' object counts, not one on a base class.
        Return oObj.IsDefined(GetType(AllowMultipleAttribute), False)
    End Function

    Public Shared Function getCustomExceptionAttribute(ByVal oObj As Object) As Boolean
        ' Same late-bound presence check as getCustomMultiAttribute, applied to
        ' IsExceptionAttribute.
        Return oObj.IsDefined(GetType(IsExceptionAttribute), False)
    End Function

    ''' <summary>
    ''' Unlike the typed getters, this takes Object so it can read ValueHintAttribute from whatever
    ''' member exposes GetCustomAttributes. An empty result is Nothing.
    ''' </summary>
    Public Shared Function getHintsAttr(ByVal piParam As Object) As String
        Dim vars() As Object
        vars = piParam.GetCustomAttributes(GetType(ValueHintAttribute), False)
        getHintsAttr = Nothing
        For Each var As ValueHintAttribute In vars
            getHintsAttr += var.Hint
        Next
    End Function

    ''' <summary>
    ''' Returns True only when HiddenClassAttribute is declared on the object itself. Because the
    ''' attribute is Inherited:=False, subclasses of a hidden class are not hidden by it.
    ''' </summary>
    Public Shared Function getHiddenClassAttribute(ByVal oObj As Object) As Boolean
        Return oObj.IsDefined(GetType(gfCore.HiddenClassAttribute), False)
    End Function

End Class
