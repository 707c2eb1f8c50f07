/*
 * Decodes one embedded resource once, when the class is first used, and returns interned strings
 * from it by byte offset. Each string is stored as a length prefix followed by UTF-16 bytes.
 */
using System;
using System.IO;

namespace MelviZa.Ifc {
  class ResourceStrings {
    internal static readonly byte[] data;
    static ResourceStrings() {
      if(data==null) {
        // The resource name is stored as base64, and its UTF-8 text is the manifest resource name.
        string name="QzFCaW0k";
        byte[] bytes=Convert.FromBase64String(name);
        name=System.Text.Encoding.UTF8.GetString(bytes, 0, bytes.Length);
        Stream stream=System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(name);
        data=ResourceDecoder.Read(97L, stream);
      }
    }

    /// <summary>
    /// A first byte with the top bit clear is a one-byte length from 0 to 127. A first byte
    /// 10xxxxxx starts a 14-bit length over two bytes, so 0x81 0x04 gives 260 bytes, which is 130
    /// characters. 11xxxxxx starts a 30-bit length over four bytes.
    /// </summary>
    internal static string Get(int offset) {
      int length=0;
      if((ResourceStrings.data[offset] & 0x80)==0) {
        length=ResourceStrings.data[offset];
        offset++;
      } else if((ResourceStrings.data[offset] & 0x40)==0) {
        length=(ResourceStrings.data[offset] & ~(0x80))<<8;
        length|=ResourceStrings.data[offset+1];
        offset+=2;
      } else {
        length=(ResourceStrings.data[offset] & ~(0xc0))<<24;
        length|=ResourceStrings.data[offset+1]<<16;
        length|=ResourceStrings.data[offset+2]<<8;
        length|=ResourceStrings.data[offset+3];
        offset+=4;
      }
      if(length<1) {
        return(string.Empty);
      }
      string text=System.Text.Encoding.Unicode.GetString(ResourceStrings.data, offset, length);
      return(string.Intern(text));
    }
  }
}
