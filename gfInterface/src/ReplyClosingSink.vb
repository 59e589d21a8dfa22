Imports System.IO
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Messaging

Namespace gfComInterface

    ''' <summary>
    ''' Goes after the client formatter of an http channel (clientFormatter.Next). Under Mono the http
    ''' client keeps each reply's connection busy until the reply stream is closed, which its formatter
    ''' never does, so the third call to one address waits for ever. This sink reads and closes the reply.
    ''' </summary>
    Public Class ReplyClosingSinkProvider
        Implements IClientChannelSinkProvider

        ''' <summary>
        ''' The provider that follows this one in the chain; CreateSink calls it, so it must be set
        ''' before any sink is made.
        ''' </summary>
        Private moNext As IClientChannelSinkProvider

        Public Property [Next]() As IClientChannelSinkProvider Implements IClientChannelSinkProvider.Next
            Get
                Return moNext
            End Get
            Set(ByVal Value As IClientChannelSinkProvider)
                moNext = Value
            End Set
        End Property

        Public Function CreateSink(ByVal channel As IChannelSender, ByVal url As String, ByVal remoteChannelData As Object) As IClientChannelSink Implements IClientChannelSinkProvider.CreateSink
            ' Wraps the sink the next provider makes, so this sink sits in front of it and sees
            ' each synchronous reply before the sink that called it.
            Return New ReplyClosingSink(moNext.CreateSink(channel, url, remoteChannelData))
        End Function
    End Class

    Public Class ReplyClosingSink
        Implements IClientChannelSink

        ''' <summary>
        ''' The sink this one passes every request to and takes replies from.
        ''' </summary>
        Private moNext As IClientChannelSink

        Public Sub New(ByVal oNext As IClientChannelSink)
            moNext = oNext
        End Sub

        Public Sub ProcessMessage(ByVal msg As IMessage, ByVal requestHeaders As ITransportHeaders, ByVal requestStream As Stream, ByRef responseHeaders As ITransportHeaders, ByRef responseStream As Stream) Implements IClientChannelSink.ProcessMessage
            ' The whole reply is buffered here, so its size is bounded only by memory.
            Dim oReply As New MemoryStream
            moNext.ProcessMessage(msg, requestHeaders, requestStream, responseHeaders, responseStream)
            ' Copying must finish before the close, since the network stream cannot be read
            ' afterwards; closing it is what frees the connection for the next call.
            responseStream.CopyTo(oReply)
            responseStream.Close()
            ' Rewinds the copy so the caller reads the reply from its first byte rather than from
            ' the end the copy left.
            oReply.Position = 0
            responseStream = oReply
        End Sub

        Public Sub AsyncProcessRequest(ByVal sinkStack As IClientChannelSinkStack, ByVal msg As IMessage, ByVal headers As ITransportHeaders, ByVal stream As Stream) Implements IClientChannelSink.AsyncProcessRequest
            ' Passed on without pushing this sink onto sinkStack, so asynchronous replies do not
            ' come back through this sink and are not copied.
            moNext.AsyncProcessRequest(sinkStack, msg, headers, stream)
        End Sub

        Public Sub AsyncProcessResponse(ByVal sinkStack As IClientResponseChannelSinkStack, ByVal state As Object, ByVal headers As ITransportHeaders, ByVal stream As Stream) Implements IClientChannelSink.AsyncProcessResponse
            ' Hands the reply and its headers on unchanged.
            sinkStack.AsyncProcessResponse(headers, stream)
        End Sub

        Public Function GetRequestStream(ByVal msg As IMessage, ByVal headers As ITransportHeaders) As Stream Implements IClientChannelSink.GetRequestStream
            Return moNext.GetRequestStream(msg, headers)
        End Function

        Public ReadOnly Property NextChannelSink() As IClientChannelSink Implements IClientChannelSink.NextChannelSink
            Get
                Return moNext
            End Get
        End Property

        Public ReadOnly Property Properties() As IDictionary Implements IChannelSinkBase.Properties
            Get
                ' This sink has no properties of its own.
                Return Nothing
            End Get
        End Property
    End Class

End Namespace
