/*
 * Drives the remoting channel sinks without a network: Wire stands for the transport between the
 * chains, and Echo for the server's end. Each test builds a chain of a client sink, Wire and,
 * optionally, a server sink with Echo behind it. It sends Payload through Send, then checks the
 * bytes and headers that crossed Wire and the answer that came back. CallContext slots carry the
 * token, the encryption key and the verdicts between sinks. Wire clears and restores these slots
 * around the server call, and Dispose frees them after each test.
 */
using System;
using System.Collections;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Messaging;
using System.Text;
using TormeVex;
using WeltaRia;
using Xunit;
using ZALDETIA.IDataAccess;
using ZALDETIA.RemoteDataAccessSQL;
using ZALDETIA.RemoteDataAccessSQL.CustomSinks;

namespace ZALDETIA.RemoteDataAccessSQL.Tests
{
    /// <summary>
    /// The remoting channel's sinks: the client's chain hands the serialized call over the wire to
    /// the server's chain, whose last sink (here an echo) stands for the formatter and the data access.
    /// </summary>
    public class SinkTests : IDisposable
    {
        /// <summary>A SQL Server on this machine where none listens.</summary>
        private const string Unreachable = "Data Source=127.0.0.1,1;Connect Timeout=2;Integrated Security=false;User ID=sa;Password=none";

        /// <summary>
        /// Payload repeats one short element 200 times, so it zips far below a fifth of its size,
        /// which the compression test checks; its "S-42" text is searched for in the encrypted
        /// bytes.
        /// </summary>
        private static readonly byte[] Payload = Encoding.UTF8.GetBytes(string.Concat(Enumerable.Repeat("<Quote QuoteNumber=\"S-42\" Status=\"Open\"/>", 200)));

        /// <summary>A remoting call's message: its method name and signature key the compression choice.</summary>
        private class Call : IMessage
        {
            private readonly Hashtable m_oProperties;
            /// <summary>
            /// Only the method name, defaulting to "LoadQuote", and a signature of one Guid are
            /// set.
            /// </summary>
            public Call(string methodName = "LoadQuote") { m_oProperties = new Hashtable { { "__MethodName", methodName }, { "__MethodSignature", new[] { typeof(Guid) } } }; }
            public IDictionary Properties { get { return m_oProperties; } }
        }

        /// <summary>The server's end: answers with the request's bytes and the status the data access left.</summary>
        private class Echo : IServerChannelSink
        {
            public byte[] Received;
            public object Token;
            public RemotedDataAccessAuthStatus? Status;

            public ServerProcessing ProcessMessage(IServerChannelSinkStack sinkStack, IMessage requestMsg, ITransportHeaders requestHeaders, Stream requestStream,
                out IMessage responseMsg, out ITransportHeaders responseHeaders, out Stream responseStream)
            {
                // These are the request's bytes after the server sinks in front have undone their
                // transforms, so they can be compared with Payload.
                Received = ReadAll(requestStream);
                Token = CallContext.GetData("Token");
                // A null Status writes no verdict, which leaves the slot that Wire freed empty.
                if (Status != null)
                    CallContext.SetData("RemotedDataAccessAuthStatus", Status.Value);
                responseMsg = requestMsg;
                responseHeaders = new TransportHeaders();
                // Echoing the bytes back lets the client compare its decoded answer with what it
                // sent.
                responseStream = new MemoryStream(Received);
                return ServerProcessing.Complete;
            }

            public void AsyncProcessResponse(IServerResponseChannelSinkStack sinkStack, object state, IMessage msg, ITransportHeaders headers, Stream stream) { throw new NotSupportedException(); }
            public Stream GetResponseStream(IServerResponseChannelSinkStack sinkStack, object state, IMessage msg, ITransportHeaders headers) { return null; }
            public IServerChannelSink NextChannelSink { get { return null; } }
            public IDictionary Properties { get { return null; } }
        }

        /// <summary>
        /// The transport between the chains: keeps what crossed it, and hands the request to the
        /// server's chain, or, with no server, sends the request's own bytes and headers back.
        /// The server runs in another process, so its call context does not reach the client.
        /// </summary>
        private class Wire : IClientChannelSink
        {
            /// <summary>
            /// With Server null, Wire loops the request straight back, which is how the encryption
            /// client is tested on its own.
            /// </summary>
            public IServerChannelSink Server;
            public byte[] Sent;
            public ITransportHeaders SentHeaders;
            public byte[] Returned;
            /// <summary>
            /// When KeepToken is set, the client's token stays in CallContext while the server sink
            /// runs, so the server sink sees it there.
            /// </summary>
            public bool KeepToken;

            public void ProcessMessage(IMessage msg, ITransportHeaders requestHeaders, Stream requestStream, out ITransportHeaders responseHeaders, out Stream responseStream)
            {
                // These are the bytes as the client chain left them, compressed or encrypted,
                // which the tests inspect.
                Sent = ReadAll(requestStream);
                SentHeaders = requestHeaders;
                if (Server == null)
                {
                    // Handing back the request's own headers lets the client sink find its own
                    // markers, such as "E", on the answer and undo them.
                    responseHeaders = requestHeaders;
                    responseStream = new MemoryStream(Sent);
                    return;
                }
                // The client's token is saved, then freed unless KeepToken is set, so the server
                // sinks must take the token from the headers.
                object token = CallContext.GetData("Token");
                if (!KeepToken)
                    CallContext.FreeNamedDataSlot("Token");
                // The verdict slot is freed before the call and again after it. A verdict the
                // client reads afterwards must therefore have travelled back in the response.
                CallContext.FreeNamedDataSlot("RemotedDataAccessAuthStatus");
                IMessage responseMsg;
                Server.ProcessMessage(new ServerChannelSinkStack(), msg, requestHeaders, new MemoryStream(Sent), out responseMsg, out responseHeaders, out responseStream);
                // The response stream is read once to record it, then wrapped again for the client
                // chain.
                Returned = ReadAll(responseStream);
                responseStream = new MemoryStream(Returned);
                CallContext.FreeNamedDataSlot("RemotedDataAccessAuthStatus");
                // This restores the client's token after the server side ran on the same thread.
                CallContext.SetData("Token", token);
            }

            public void AsyncProcessRequest(IClientChannelSinkStack sinkStack, IMessage msg, ITransportHeaders headers, Stream stream) { throw new NotSupportedException(); }
            public void AsyncProcessResponse(IClientResponseChannelSinkStack sinkStack, object state, ITransportHeaders headers, Stream stream) { throw new NotSupportedException(); }
            public Stream GetRequestStream(IMessage msg, ITransportHeaders headers) { return null; }
            public IClientChannelSink NextChannelSink { get { return null; } }
            public IDictionary Properties { get { return null; } }
        }

        private static byte[] ReadAll(Stream stream)
        {
            return RemoteDataAccessSQL.CommonFunctions.ReadFully(stream);
        }

        /// <summary>The sink's settings as the channel's configuration gives them.</summary>
        private static SinkCreationData Settings(params object[] nameValues)
        {
            // The arguments alternate name and value; each name becomes a child node holding its
            // value in a "value" property. An odd count fails at i + 1.
            SinkProviderData data = new SinkProviderData("provider");
            for (int i = 0; i < nameValues.Length; i += 2)
            {
                SinkProviderData child = new SinkProviderData((string)nameValues[i]);
                child.Properties["value"] = nameValues[i + 1];
                data.Children.Add(child);
            }
            return new SinkCreationData(data);
        }

        private static byte[] Send(IClientChannelSink client, out ITransportHeaders responseHeaders)
        {
            Stream response;
            // Every send uses fresh headers and a default Call, so per-method state is keyed on
            // "LoadQuote".
            client.ProcessMessage(new Call(), new TransportHeaders(), new MemoryStream(Payload), out responseHeaders, out response);
            return ReadAll(response);
        }

        /// <summary>
        /// CallContext data lives on the thread, so these slots are freed after each test to keep
        /// one test's token or key out of the next.
        /// </summary>
        public void Dispose()
        {
            CallContext.FreeNamedDataSlot("Token");
            CallContext.FreeNamedDataSlot("EncryptionKey");
            CallContext.FreeNamedDataSlot("EncryptionMissing");
            CallContext.FreeNamedDataSlot("RemotedDataAccessAuthStatus");
        }

        [Fact]
        public void CallCrossesTheWireCompressedBothWays()
        {
            Echo echo = new Echo();
            // The server sink is given an unreachable database; the first call carries no token
            // and still completes.
            CompressionServerSink server = new CompressionServerSink(Settings("compressiontype", (int)CompressionTypes.Zip, "sqlconnection", Unreachable)) { NextServerSink = echo };
            Wire wire = new Wire { Server = server };
            CompressionClientSink client = new CompressionClientSink(Settings("compressiontype", (int)CompressionTypes.Zip)) { NextClientSink = wire };

            ITransportHeaders headers;
            byte[] answer = Send(client, out headers);

            Assert.Equal(Payload, echo.Received);
            // The "Z" header of "1" marks the request as zipped.
            Assert.Equal("1", wire.SentHeaders["Z"]);
            Assert.True(wire.Sent.Length < Payload.Length / 5);
            Assert.True(wire.Returned.Length < Payload.Length / 5);
            Assert.Equal(Payload, answer);

            // With a session token the server looks its user up in the database before it
            // compresses the answer; a server that cannot be reached fails the call.
            CallContext.SetData("Token", 4711L);
            // Without KeepToken, Wire would free the token before the server sink ran, and no
            // database lookup would be tried.
            wire.KeepToken = true;
            Assert.Throws<SqlException>(() => Send(client, out headers));
        }

        [Fact]
        public void CallCarriesTheTokenAndBringsBackTheServersVerdict()
        {
            Echo echo = new Echo { Status = RemotedDataAccessAuthStatus.InvalidToken };
            // This verdict sets InvalidToken on the server side; it reaches the client only
            // through the response, because Wire frees the slot after the call.
            Wire wire = new Wire { Server = new AuthenticationServerSink { NextServerSink = echo } };
            AuthenticationClientSink client = new AuthenticationClientSink { NextClientSink = wire };
            CallContext.SetData("Token", 4711L);

            ITransportHeaders headers;
            Assert.Equal(Payload, Send(client, out headers));
            Assert.Equal(4711L, echo.Token);
            // The token crosses the wire as decimal text in header "T", and the server turns it
            // back into the long 4711.
            Assert.Equal("4711", wire.SentHeaders["T"]);
            Assert.Equal(RemotedDataAccessAuthStatus.InvalidToken, CallContext.GetData("RemotedDataAccessAuthStatus"));

            // A server that names no status leaves the client taking its credentials as refused.
            echo.Status = null;
            Send(client, out headers);
            Assert.Equal(RemotedDataAccessAuthStatus.IncorrectCredentials, CallContext.GetData("RemotedDataAccessAuthStatus"));

            // A call without a token reaches the server's data access with token -1.
            CallContext.FreeNamedDataSlot("Token");
            Send(client, out headers);
            Assert.Equal(-1L, echo.Token);
        }

        [Fact]
        public void EncryptedCallCrossesTheWireUnreadableAndComesBackPlain()
        {
            Wire wire = new Wire();
            // There is no server here: Wire loops the encrypted request back, and the client
            // decrypts it as an answer.
            WeltaRia.EncryptionClientSink client = new WeltaRia.EncryptionClientSink(Settings("encryptionstatus", (int)EncryptionStatuses.EncryptionEnabled)) { NextClientSink = wire };
            CallContext.SetData("EncryptionKey", Encoding.ASCII.GetBytes("k3y0fM4c"));

            ITransportHeaders headers;
            byte[] answer = Send(client, out headers);

            Assert.Equal("1", wire.SentHeaders["E"]);
            // The first Payload.Length bytes that crossed the wire differ from Payload.
            Assert.NotEqual(Payload, wire.Sent.Take(Payload.Length).ToArray());
            Assert.False(Encoding.UTF8.GetString(wire.Sent).Contains("S-42"));
            Assert.Equal(Payload, answer);

            // With another key the answer does not read back.
            Wire other = new Wire();
            client.NextClientSink = other;
            CallContext.SetData("EncryptionKey", Encoding.ASCII.GetBytes("0therK3y"));
            Send(client, out headers);
            // The check compares the two ciphertexts: the same payload under a different key
            // crosses the wire as different bytes.
            Assert.NotEqual(wire.Sent, other.Sent);
        }

        [Fact]
        public void ServerRequiringEncryptionMarksAPlainCallAndPassesItOn()
        {
            Echo echo = new Echo();
            WeltaRia.EncryptionServerSink server = new WeltaRia.EncryptionServerSink(Settings("encryptionstatus", (int)EncryptionStatuses.EncryptionEnabled, "sqlconnection", Unreachable)) { NextServerSink = echo };
            CallContext.SetData("Token", 4711L);
            IMessage responseMsg;
            ITransportHeaders responseHeaders;
            Stream responseStream;

            // The request carries no "E" header, so the server sink, which requires encryption,
            // meets a plain call.
            server.ProcessMessage(new ServerChannelSinkStack(), new Call(), new TransportHeaders(), new MemoryStream(Payload), out responseMsg, out responseHeaders, out responseStream);

            // The server sink sets EncryptionMissing to true, passes the bytes on unchanged, and
            // adds no "E" to the reply.
            Assert.Equal(true, CallContext.GetData("EncryptionMissing"));
            Assert.Equal(Payload, echo.Received);
            Assert.Null(responseHeaders["E"]);
        }

        [Fact]
        public void ConfiguredRatioDecidesWhetherAMethodStaysCompressed()
        {
            // Random bytes do not shrink: zipped they are about 100% of their size, above the
            // default 80 but within the configured 200, so the method's later calls are zipped too.
            Wire wire = new Wire();
            // A ratio of 200 lets a zipped size up to twice the original keep the method
            // compressed.
            CompressionClientSink client = new CompressionClientSink(Settings("compressiontype", (int)CompressionTypes.Zip, "compressionratio", 200)) { NextClientSink = wire };
            byte[] noise = new byte[4000];
            // The fixed seed 7 makes the noise the same on every run.
            new Random(7).NextBytes(noise);
            // The second call shows the ratio check on the first call kept the "LoadNoise" method
            // zipped.
            for (int call = 0; call < 2; call++)
            {
                ITransportHeaders responseHeaders;
                Stream response;
                client.ProcessMessage(new Call("LoadNoise"), new TransportHeaders(), new MemoryStream(noise), out responseHeaders, out response);
                Assert.Equal("1", wire.SentHeaders["Z"]);
                Assert.Equal(noise, ReadAll(response));
            }
        }

        [Fact]
        public void UnknownCompressionTypeIsRefused()
        {
            CompressionClientSink client = new CompressionClientSink(Settings("compressiontype", (int)CompressionTypes.None)) { NextClientSink = new Wire() };
            ITransportHeaders headers;
            // Throws requires the exact Exception type, not a subclass of it.
            Exception error = Assert.Throws<Exception>(() => Send(client, out headers));
            Assert.Contains("unknown compression type", error.Message);
        }
    }
}
