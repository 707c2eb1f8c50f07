namespace Torvolio.PrilaZo.IO
{
    using System;
    using System.IO;
    using System.IO.Pipes;
    using System.Text;

    /// <summary>
    /// A named pipe between two instances of the program on one machine: the server end
    /// (<see cref="ManagedPipeType.MessageBased"/>) waits for a client, takes one message and lets
    /// it go; the client end (<see cref="ManagedPipeType.Client"/>) connects and sends. A message
    /// is a text, sent as its UTF-8 byte count (4 bytes) and its bytes.
    /// </summary>
    public class ManagedPipe : IDisposable
    {
        /// <summary>Which end of the pipe this is.</summary>
        public enum ManagedPipeType
        {
            /// <summary>The server end, taking messages.</summary>
            MessageBased,
            /// <summary>The client end, sending messages.</summary>
            Client,
            // The same as MessageBased: the viewer pipe of 003_TorvolioZenlaFen/src/MDIParent.ViewsAndUndoLists.cs:493 is made with
            // MessageType where its version 075_TorvolioZenlaFen/src/MDIParent.ViewsAndUndoLists.cs:567 has MessageBased.
            MessageType = MessageBased
        }

        /// <summary>How long the end waits for the other one.</summary>
        public enum BlockingMode
        {
            /// <summary>The server waits for a client as long as it takes.</summary>
            ServerBlocking,
            /// <summary>The client fails at once when no server listens.</summary>
            NoBlocking,
            // The same as ServerBlocking: the viewer pipe of 003_TorvolioZenlaFen/src/MDIParent.ViewsAndUndoLists.cs:493 is made with
            // Wait where its version 075_TorvolioZenlaFen/src/MDIParent.ViewsAndUndoLists.cs:567 has ServerBlocking.
            Wait = ServerBlocking
        }

        /// <summary>How long a client without blocking waits for the server, in milliseconds.</summary>
        public const int NoBlockingTimeout = 100;

        public ManagedPipe(string name, ManagedPipeType pipeType, BlockingMode blockingMode, int bufferSize)
        {
            this.name = name;
            this.pipeType = pipeType;
            this.blockingMode = blockingMode;
            this.bufferSize = bufferSize;
        }

        /// <summary>Opens the end: a server starts to listen, a client connects (and throws when it can't).</summary>
        public void Open()
        {
            if (this.pipeType == ManagedPipeType.Client)
            {
                NamedPipeClientStream client = new NamedPipeClientStream(".", this.name, PipeDirection.InOut);
                this.stream = client;
                if (this.blockingMode == BlockingMode.NoBlocking)
                {
                    client.Connect(NoBlockingTimeout);
                }
                else
                {
                    client.Connect();
                }
            }
            else
            {
                this.server = new NamedPipeServerStream(this.name, PipeDirection.InOut, 1, PipeTransmissionMode.Byte, PipeOptions.None, this.bufferSize, this.bufferSize);
                this.stream = this.server;
            }
        }

        /// <summary>Waits (on the server end) until a client has connected.</summary>
        public void WaitForClientToConnect()
        {
            this.server.WaitForConnection();
        }

        /// <summary>Lets the connected client go (on the server end), so the next one can connect.</summary>
        public void DisconnectClient()
        {
            if (this.server.IsConnected)
            {
                this.server.Disconnect();
            }
        }

        /// <summary>Sends a message.</summary>
        public void Send(string message)
        {
            byte[] data = Encoding.UTF8.GetBytes(message ?? string.Empty);
            this.stream.Write(BitConverter.GetBytes(data.Length), 0, 4);
            this.stream.Write(data, 0, data.Length);
            this.stream.Flush();
        }

        /// <summary>Takes the next message, or null when the other end closed the pipe first.</summary>
        public string Receive()
        {
            byte[] length = ReadExactly(4);
            if (length == null)
            {
                return null;
            }

            byte[] data = ReadExactly(BitConverter.ToInt32(length, 0));
            return data != null ? Encoding.UTF8.GetString(data) : null;
        }

        public void Dispose()
        {
            if (this.stream != null)
            {
                this.stream.Dispose();
                this.stream = null;
                this.server = null;
            }
        }

        private byte[] ReadExactly(int count)
        {
            byte[] buffer = new byte[count];
            int read = 0;
            while (read < count)
            {
                int n = this.stream.Read(buffer, read, Math.Min(count - read, this.bufferSize));
                if (n <= 0)
                {
                    return null;
                }

                read += n;
            }

            return buffer;
        }

        private readonly string name;
        private readonly ManagedPipeType pipeType;
        private readonly BlockingMode blockingMode;
        private readonly int bufferSize;
        private PipeStream stream;
        private NamedPipeServerStream server;
    }
}
