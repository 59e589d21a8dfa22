''' <summary>
''' Holds one plugin pack's details as reported by a server: the pack name with every "plugins"
''' removed (so "coreplugins" becomes "core"), its version, and the engine version it requires. All
''' are fixed at construction and read-only.
''' </summary>
Public Class uiPlugInClassServer
    Dim moServer As uiServer
    Dim msPack As String
    Dim msVersion As String
    Dim msEngineVersionRequired As String
    Public Sub New(ByRef oServer As uiServer, ByVal sPack As String, ByVal sVersion As String, ByVal sEngineVersionRequired As String)
        moServer = oServer
        msPack = sPack.Replace("plugins", "")
        msVersion = sVersion
        msEngineVersionRequired = sEngineVersionRequired
    End Sub
    Public ReadOnly Property Pack() As String

        Get
            Return msPack
        End Get
    End Property

    Public ReadOnly Property Version() As String
        Get
            Return msVersion
        End Get

    End Property
    Public ReadOnly Property EngineRequired() As String
        Get
            Return msEngineVersionRequired
        End Get
    End Property

End Class
