namespace Torvolio.PrilaZo.IO
{
    using System;
    using System.Text;
    using System.Security.Cryptography;

    /// <summary>Provides a Crypto helper class.</summary>
    public class CryptoHelper
    {
        private static byte[] key = Encoding.UTF8.GetBytes("KEY_HERE");
        private static byte[] iv = { 0x02, 0x3F, 0x09, 0x24, 0xEB, 0xAE, 0x4E, 0x0C };

        /// <summary>Encrypts an input string. If something fails, it returns an empty string and logs the error.</summary>
        /// <param name="input">The string you want to encrypt.</param>
        public static string EncryptString(string input)
        {
            try
            {
                //initialize the cryptoservice provider with its obsolete methodes (not accepting keys and ivs of text data)
                DESCryptoServiceProvider dcsp = new DESCryptoServiceProvider();

                ICryptoTransform icryptotransOut = dcsp.CreateEncryptor(key, iv);

                //encrypt the input text (convert into a byte array with UTF8 encoding)
                byte[] data = Encoding.UTF8.GetBytes(input);

                //return back an encrypted string (export a byte array to a string with base64 conversion)
                return Convert.ToBase64String(icryptotransOut.TransformFinalBlock(data, 0, data.Length));
            }
            catch (Exception x)
            {
                Logging.Log(null, "CryptoHelper.EncryptString", x.Message, LoggingType.ExceptionCaught);
            }

            return string.Empty;
        }

        /// <summary>Decrypts an input string. If something fails, it returns an empty string and logs the error.</summary>
        /// <param name="input">The string you want to decrypt.</param>
        public static string DecryptString(string input)
        {
            try
            {
                //initialize the cryptoservice provider with its obsolete methodes (not accepting keys and ivs of text data)
                DESCryptoServiceProvider dcsp = new DESCryptoServiceProvider();

                ICryptoTransform icryptotransOut = dcsp.CreateDecryptor(key, iv);

                //decrypt the input text (convert into a byte array with a base64 conversion)
                byte[] data = Convert.FromBase64String(input);

                byte[] results = icryptotransOut.TransformFinalBlock(data, 0, data.Length);

                //return back an decrypted string (export a byte array as UTF8)
                return Encoding.UTF8.GetString((results));
            }
            catch (Exception x)
            {
                Logging.Log(null, "CryptoHelper.DecryptString", x.Message, LoggingType.ExceptionCaught);
            }

            return string.Empty;
        }
    }
}
