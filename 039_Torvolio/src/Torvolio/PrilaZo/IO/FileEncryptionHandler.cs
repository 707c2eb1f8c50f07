namespace Torvolio.PrilaZo.IO
{
    using System.IO;
    using System.Security;
    using System.Security.Cryptography;

    /// <summary>
    /// This class implements the base interface for all file encryption handlers. Derive this class
    /// and implement one or more cryptographic algorithm descendants of the class <b>SymmetricAlgorithm</b>
    /// or extend the cryptographic capabilities of your own class wrap methods like
    /// Encrypt(string, string) and Decrypt(string, string) to use this in your application.
    /// MSDN: http://msdn2.microsoft.com/library/d8bh182b.aspx
    /// </summary>
    public abstract class FileEncryptionHandler : IFileEncryptionHandler
    {
        #region Fields

        /// <summary>
        /// Concrete file encryption handler instances shall implement this field.
        /// MSDN: http://msdn2.microsoft.com/library/51st9f7k.aspx
        /// </summary>
        protected SymmetricAlgorithm algorithm = null;
        /// <summary>
        /// Concrete file encryption handler instances shall implement this field.
        /// MSDN: http://msdn2.microsoft.com/library/tbksw9ca.aspx
        /// </summary>
        protected ICryptoTransform encryptor = null;
        /// <summary>
        /// Concrete file encryption handler instances shall implement this field.
        /// </summary>
        protected ICryptoTransform decryptor = null;

        /// <summary>
        /// Placeholder for the symmetric key wirds.
        /// </summary>
        protected string key = string.Empty;
        /// <summary>
        /// Placeholder for the symmetric initialization wirds.
        /// </summary>
        protected string iv = string.Empty;

        #endregion Fields

        #region Default c'tor

        /// <summary>
        /// The default class constructor
        /// </summary>
        protected FileEncryptionHandler()
        {

        }

        #endregion

        #region Encryption/Decryption

        /// <summary>
        /// Creat Encryptor procedure
        /// </summary>
        /// <param name="filename">The File to write</param>
        /// <returns>The CryptoStream</returns>
        public Stream CreateEncryptorStream(string filename)
        {
            try
            {
                return new CryptoStream(new FileStream(filename, FileMode.Create, FileAccess.Write, FileShare.None), encryptor, CryptoStreamMode.Write);
            }
            catch (SecurityException x)
            {
                Logging.Log(this, "CreateEncryptorStream", x.ToString(), LoggingType.ExceptionCaught);
            }

            return null;
        }

        /// <summary>
        /// Create Decryptor procedure
        /// </summary>
        /// <param name="filename">The File to read</param>
        /// <returns>The CryptoStream</returns>
        public Stream CreateDecryptorStream(string filename)
        {
            try
            {
                return new CryptoStream(new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read), decryptor, CryptoStreamMode.Read);
            }
            catch (SecurityException x)
            {
                Logging.Log(this, "CreateDecryptorStream", x.ToString(), LoggingType.ExceptionCaught);
            }

            return null;
        }

        /// <summary>
        /// Try to encrypt the file information
        /// </summary>
        /// <param name="inputFile">input File</param>
        /// <param name="outputFile">output File</param>
        /// <returns>True if successful</returns>
        public bool Encrypt(string inputFile, string outputFile)
        {
            try
            {
                using (FileStream stream_file = new FileStream(inputFile, FileMode.Open, FileAccess.Read))
                using (CryptoStream cs = new CryptoStream(new FileStream(outputFile, FileMode.Create, FileAccess.Write), encryptor, CryptoStreamMode.Write))
                {
                    int blockSizeBytes = 4096;
                    byte[] block = new byte[blockSizeBytes];
                    int bytesRead;

                    do
                    {
                        bytesRead = stream_file.Read(block, 0, blockSizeBytes);
                        cs.Write(block, 0, bytesRead);
                    }
                    while (bytesRead != 0);

                    cs.Close();
                    stream_file.Close();
                    return true;
                }
            }
            catch (System.Exception x)
            {
                Logging.Log(this, "Encrypt", x.ToString(), LoggingType.ExceptionCaught);
            }

            return false;
        }

        /// <summary>
        /// Try to decrypt the file information
        /// </summary>
        /// <param name="inputFile">input File</param>
        /// <param name="outputFile">output File</param>
        /// <returns>True if successful</returns>
        public bool Decrypt(string inputFile, string outputFile)
        {
            try
            {
                using (FileStream stream_file = new FileStream(inputFile, FileMode.Open, FileAccess.Read))
                using (CryptoStream cs = new CryptoStream(new FileStream(outputFile, FileMode.Create, FileAccess.Write), decryptor, CryptoStreamMode.Write))
                {
                    int blockSizeBytes = 4096;
                    byte[] block = new byte[blockSizeBytes];
                    int bytesRead;

                    do
                    {
                        bytesRead = stream_file.Read(block, 0, blockSizeBytes);
                        cs.Write(block, 0, bytesRead);
                    }
                    while (bytesRead != 0);

                    cs.Close();
                    stream_file.Close();
                    return true;
                }
            }
            catch (System.Exception x)
            {
                Logging.Log(this, "Decrypt", x.ToString(), LoggingType.ExceptionCaught);
            }

            return false;
        }

        #endregion Encryption/Decryption
    }

    /// <summary>
    /// The Rijndael implementation for file encryption.
    /// MSDN: http://msdn2.microsoft.com/library/system.security.cryptography.rijndaelmanaged.aspx
    /// </summary>
    public class RijndaelEncryptionHandler : FileEncryptionHandler
    {
        /// <summary>
        /// The default class constructor
        /// </summary>
        public RijndaelEncryptionHandler()
        {
            algorithm = System.Security.Cryptography.Rijndael.Create();
            algorithm.Padding = PaddingMode.PKCS7;
            algorithm.Mode = CipherMode.CBC;
            algorithm.GenerateKey();
            algorithm.GenerateIV();
            encryptor = algorithm.CreateEncryptor();
            decryptor = algorithm.CreateDecryptor();
        }
    }

    /// <summary>
    /// The TripleDES implementation for file encryption.
    /// MSDN: http://msdn2.microsoft.com/library/system.security.cryptography.tripledes.aspx
    /// </summary>
    public class TripleDESEncryptionHandler : FileEncryptionHandler
    {
        /// <summary>
        /// The default class constructor
        /// </summary>
        public TripleDESEncryptionHandler()
        {
            algorithm = System.Security.Cryptography.TripleDES.Create();
            algorithm.GenerateKey();
            algorithm.GenerateIV();
            encryptor = algorithm.CreateEncryptor();
            decryptor = algorithm.CreateDecryptor();
        }
    }

    /// <summary>
    /// The DES implementation for file encryption.
    /// MSDN: http://msdn2.microsoft.com/library/system.security.cryptography.des.aspx
    /// </summary>
    public class DESEncryptionHandler : FileEncryptionHandler
    {
        /// <summary>
        /// The default class constructor
        /// </summary>
        public DESEncryptionHandler()
        {
            algorithm = System.Security.Cryptography.DES.Create();
            algorithm.Padding = PaddingMode.PKCS7;
            algorithm.Mode = CipherMode.CBC;
            algorithm.GenerateKey();
            algorithm.GenerateIV();
            encryptor = algorithm.CreateEncryptor();
            decryptor = algorithm.CreateDecryptor();
        }
    }

    /// <summary>
    /// The RC2 implementation for file encryption.
    /// http://msdn2.microsoft.com/library/system.security.cryptography.rc2cryptoserviceprovider.aspx
    /// </summary>
    public class RC2EncryptionHandler : FileEncryptionHandler
    {
        /// <summary>
        /// The default class constructor
        /// </summary>
        public RC2EncryptionHandler()
        {
            algorithm = System.Security.Cryptography.RC2.Create();
            algorithm.Padding = PaddingMode.PKCS7;
            algorithm.Mode = CipherMode.CBC;
            algorithm.GenerateKey();
            algorithm.GenerateIV();
            encryptor = algorithm.CreateEncryptor();
            decryptor = algorithm.CreateDecryptor();
        }
    }
}
