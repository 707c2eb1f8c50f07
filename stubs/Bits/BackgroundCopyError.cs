// Stand-in for the Windows background transfer service (BITS): the error a job ended with.
using Torvolio.PrilaZo.Bits;

namespace BitsService
{
    public class BackgroundCopyError : IBackgroundCopyError
    {
        private readonly BG_ERROR_CONTEXT context;
        private readonly int code;
        private readonly BackgroundCopyFile file;
        private readonly string protocol;

        internal BackgroundCopyError(BG_ERROR_CONTEXT context, int code, BackgroundCopyFile file, string protocol)
        {
            this.context = context;
            this.code = code;
            this.file = file;
            this.protocol = protocol;
        }

        public void GetError(out BG_ERROR_CONTEXT pContext, out int pCode)
        {
            pContext = context;
            pCode = code;
        }

        public void GetFile(out IBackgroundCopyFile pVal)
        {
            pVal = file;
        }

        /// <summary>
        /// LanguageId is ignored here and in GetErrorContextDescription, so the text is always the
        /// same English. The Windows service returns the description in the language that the id
        /// names.
        /// </summary>
        public void GetErrorDescription(uint LanguageId, out string pErrorDescription)
        {
            pErrorDescription = BackgroundCopyManager.Describe(code);
        }

        public void GetErrorContextDescription(uint LanguageId, out string pContextDescription)
        {
            switch (context)
            {
                case BG_ERROR_CONTEXT.BG_ERROR_CONTEXT_GENERAL_TRANSPORT:
                    pContextDescription = "The error occurred in the transport layer: the server could not be reached.";
                    break;
                case BG_ERROR_CONTEXT.BG_ERROR_CONTEXT_REMOTE_FILE:
                    pContextDescription = "The error occurred while the remote file was being read.";
                    break;
                case BG_ERROR_CONTEXT.BG_ERROR_CONTEXT_LOCAL_FILE:
                    pContextDescription = "The error occurred while the local file was being written.";
                    break;
                default:
                    pContextDescription = "The error occurred in the transfer service.";
                    break;
            }
        }

        public void GetProtocol(out string pProtocol)
        {
            pProtocol = protocol;
        }
    }
}
