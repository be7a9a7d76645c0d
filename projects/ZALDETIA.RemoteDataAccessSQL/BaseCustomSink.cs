using System.Collections;
using System.IO;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Messaging;

namespace ZALDETIA.RemoteDataAccessSQL.CustomSinks
{
    /// <summary>
    /// A channel sink that works on the serialized stream of each remoting call: a subclass changes
    /// the request (ProcessRequest) on its way to the next sink and the response (ProcessResponse)
    /// on its way back; the state ProcessRequest sets is handed to ProcessResponse. On a client it
    /// sits between the formatter and the transport, on a server between the transport and the
    /// formatter. NextClientSink or NextServerSink is the sink it hands on to.
    /// </summary>
    public abstract class BaseCustomSink : BaseChannelObjectWithProperties, IClientChannelSink, IServerChannelSink
    {
        public IClientChannelSink NextClientSink { get; set; }

        public IServerChannelSink NextServerSink { get; set; }

        protected abstract void ProcessRequest(ref IMessage message, ITransportHeaders headers, ref Stream stream, ref object state);

        protected abstract void ProcessResponse(IMessage message, ITransportHeaders headers, ref Stream stream, object state);

        IClientChannelSink IClientChannelSink.NextChannelSink
        {
            get { return NextClientSink; }
        }

        IServerChannelSink IServerChannelSink.NextChannelSink
        {
            get { return NextServerSink; }
        }

        public override IDictionary Properties
        {
            get { return null; }
        }

        public void ProcessMessage(IMessage msg, ITransportHeaders requestHeaders, Stream requestStream, out ITransportHeaders responseHeaders, out Stream responseStream)
        {
            object state = null;
            ProcessRequest(ref msg, requestHeaders, ref requestStream, ref state);
            NextClientSink.ProcessMessage(msg, requestHeaders, requestStream, out responseHeaders, out responseStream);
            ProcessResponse(msg, responseHeaders, ref responseStream, state);
        }

        public void AsyncProcessRequest(IClientChannelSinkStack sinkStack, IMessage msg, ITransportHeaders headers, Stream stream)
        {
            object state = null;
            ProcessRequest(ref msg, headers, ref stream, ref state);
            sinkStack.Push(this, new object[] { msg, state });
            NextClientSink.AsyncProcessRequest(sinkStack, msg, headers, stream);
        }

        public void AsyncProcessResponse(IClientResponseChannelSinkStack sinkStack, object state, ITransportHeaders headers, Stream stream)
        {
            object[] call = (object[])state;
            ProcessResponse((IMessage)call[0], headers, ref stream, call[1]);
            sinkStack.AsyncProcessResponse(headers, stream);
        }

        /// <summary>The request is only passed on once ProcessRequest has seen it whole, so no sink gets a stream to write into.</summary>
        public Stream GetRequestStream(IMessage msg, ITransportHeaders headers)
        {
            return null;
        }

        public ServerProcessing ProcessMessage(IServerChannelSinkStack sinkStack, IMessage requestMsg, ITransportHeaders requestHeaders, Stream requestStream,
            out IMessage responseMsg, out ITransportHeaders responseHeaders, out Stream responseStream)
        {
            object state = null;
            ProcessRequest(ref requestMsg, requestHeaders, ref requestStream, ref state);
            sinkStack.Push(this, state);
            ServerProcessing processing = NextServerSink.ProcessMessage(sinkStack, requestMsg, requestHeaders, requestStream, out responseMsg, out responseHeaders, out responseStream);
            if (processing == ServerProcessing.Complete)
            {
                sinkStack.Pop(this);
                ProcessResponse(responseMsg, responseHeaders, ref responseStream, state);
            }
            return processing;
        }

        public void AsyncProcessResponse(IServerResponseChannelSinkStack sinkStack, object state, IMessage msg, ITransportHeaders headers, Stream stream)
        {
            ProcessResponse(msg, headers, ref stream, state);
            sinkStack.AsyncProcessResponse(msg, headers, stream);
        }

        public Stream GetResponseStream(IServerResponseChannelSinkStack sinkStack, object state, IMessage msg, ITransportHeaders headers)
        {
            return null;
        }
    }
}
