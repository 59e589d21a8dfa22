''' <summary>
''' Whether to trust the plugin to have full permission vs. semi permission (?)
''' </summary>
''' <remarks>Currently has little or no bearing as to what the plugin can or can not do</remarks>
<Serializable()> _
Public Enum PluginTrustLevel As Integer
    ''' <summary>
    ''' Full trust, however the application can be configured not to run the unsigned plugin
    ''' </summary>
    Full = 1
    ''' <summary>
    ''' Semi trust is given to the plugin.  There are no semi controls yet
    ''' </summary>
    Semi = 2
End Enum

''' <summary>
''' On what terms is the plugin loaded
''' </summary>
<Serializable()> _
Public Enum PluginCriteria As Integer
    ''' <summary>
    ''' By implementing a given interface
    ''' </summary>
    [Interface] = 1
    ''' <summary>
    ''' By being a given Base Class
    ''' </summary>
    BaseClass = 2
    ''' <summary>
    ''' By using a Custom Attribute
    ''' </summary>
    CustomAttribute = 3
End Enum
