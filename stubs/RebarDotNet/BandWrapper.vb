' Stand-in for RebarDotNet.BandWrapper (a band of the Win32 rebar control), written on plain Windows
' Forms from the designer's calls: the settings its RebarWrapper lays the band out by.
Imports System.ComponentModel

Public Class BandWrapper
    Inherits Component

    Private msCaption As String = ""
    Private moChild As Control
    Private mnHeader As Integer = -1
    Private mnIdealWidth As Integer = 0
    Private mnIntegral As Integer = 1
    Private msKey As String = ""
    Private mnMaxHeight As Integer = 0
    Private mnMinWidth As Integer = 0
    Private mbNewRow As Boolean = True
    Private mbShowCaption As Boolean = True

    Friend Rebar As RebarWrapper
    Friend Bounds As Rectangle

    Public Property Caption() As String
        Get
            Return msCaption
        End Get
        Set(ByVal Value As String)
            msCaption = Value
            Changed()
        End Set
    End Property

    ''' <summary>
    ''' The control the band holds; it belongs in the bar's Controls.
    ''' </summary>
    Public Property Child() As Control
        Get
            Return moChild
        End Get
        Set(ByVal Value As Control)
            moChild = Value
            Changed()
        End Set
    End Property

    ''' <summary>
    ''' Width before the child; -1 for the gripper and caption.
    ''' </summary>
    Public Property Header() As Integer
        Get
            Return mnHeader
        End Get
        Set(ByVal Value As Integer)
            mnHeader = Value
            Changed()
        End Set
    End Property

    Public Property IdealWidth() As Integer
        Get
            Return mnIdealWidth
        End Get
        Set(ByVal Value As Integer)
            mnIdealWidth = Value
            Changed()
        End Set
    End Property

    ''' <summary>
    ''' The step the band's height changes by (kept; the bands here take their child's height).
    ''' </summary>
    Public Property Integral() As Integer
        Get
            Return mnIntegral
        End Get
        Set(ByVal Value As Integer)
            mnIntegral = Value
        End Set
    End Property

    Public Property Key() As String
        Get
            Return msKey
        End Get
        Set(ByVal Value As String)
            msKey = Value
        End Set
    End Property

    ''' <summary>
    ''' 0 for no limit.
    ''' </summary>
    Public Property MaxHeight() As Integer
        Get
            Return mnMaxHeight
        End Get
        Set(ByVal Value As Integer)
            mnMaxHeight = Value
            Changed()
        End Set
    End Property

    Public Property MinWidth() As Integer
        Get
            Return mnMinWidth
        End Get
        Set(ByVal Value As Integer)
            mnMinWidth = Value
            Changed()
        End Set
    End Property

    Public Property NewRow() As Boolean
        Get
            Return mbNewRow
        End Get
        Set(ByVal Value As Boolean)
            mbNewRow = Value
            Changed()
        End Set
    End Property

    Public Property ShowCaption() As Boolean
        Get
            Return mbShowCaption
        End Get
        Set(ByVal Value As Boolean)
            mbShowCaption = Value
            Changed()
        End Set
    End Property

    Private Sub Changed()
        If Not Rebar Is Nothing Then
            Rebar.PerformLayout()
            Rebar.Invalidate()
        End If
    End Sub
End Class
