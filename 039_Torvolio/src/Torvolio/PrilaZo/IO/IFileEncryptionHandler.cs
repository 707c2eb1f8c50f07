/*
 * File encryption contract: Encrypt and Decrypt copy from an input path to an output path and
 * return success, or a stream opens on one file.
 */
using System.IO;

namespace Torvolio.PrilaZo.IO {
    public interface IFileEncryptionHandler {
        bool Encrypt(string inputFile, string outputFile);
        bool Decrypt(string inputFile, string outputFile);
        Stream CreateEncryptorStream(string filename);
        Stream CreateDecryptorStream(string filename);
    }
}
