using System.Reflection;

namespace   Torvolio.CyCore.Graphics3D
{
#region ObjectFileNotFoundException
// ************************************************************************

/// <summary>
///   Thrown when the file (or the embedded contents) of a 3D object cannot be found or read.
/// </summary>
public class ObjectFileNotFoundException : Torvolio.PrilaZo.BaseUserException, Serialization.IDocumentException, Torvolio.PrilaZo.IO.IChunkedFileException
{
  /// <summary>
  /// Every public constructor passes the caller's assembly and turns auto-logging on, so each
  /// instance is logged as Fatal when it is built, whether or not it is ever thrown.
  /// </summary>
  public ObjectFileNotFoundException()
    :  this(ResourceHelper.GetString("strObjectFileNotFoundMessage"), string.Empty, null, Assembly.GetCallingAssembly(), true)
  { }

  public ObjectFileNotFoundException( string message)
    : this(message, string.Empty, null, Assembly.GetCallingAssembly(), true)
  { }

  public ObjectFileNotFoundException(string message, System.Exception inner)
    : this(message, string.Empty, inner, Assembly.GetCallingAssembly(), true)
  { }

  public ObjectFileNotFoundException( string message, string fileName)
    : this(message, fileName, null, Assembly.GetCallingAssembly(), true)
  { }

  public ObjectFileNotFoundException( string message, string fileName, System.Exception inner)
    : this( message, fileName, inner, Assembly.GetCallingAssembly(), true)
  { }

 


/// <summary>
/// The message given here becomes Message and is what gets logged; the formatted "object file not
/// found" resource text with the file name goes to the base class as a second text.
/// </summary>
internal ObjectFileNotFoundException (string message, 
              string fileName, 
              System.Exception inner, 
              Assembly callingAssembly, 
              bool autoLogging)
    : base(message, 
           string.Format(ResourceHelper.GetString("strObjectFileNotFoundMessage"),
           fileName), 
           inner)
  {
    // FileName must be set before Initialize and logging run, in case either reads it.
    _FileName = fileName;
    Initialize(callingAssembly);

    if (autoLogging)
      Torvolio.PrilaZo.Logging.Log(null, Message, Torvolio.PrilaZo.LoggingType.Fatal);
  }


  /// <summary>
  /// Appends the file name on a line of its own after the base text, so logs and dumps show which
  /// object file was missing.
  /// </summary>
  public override string ToString()
  {
    string text = base.ToString();

    System.Text.StringBuilder sb = new System.Text.StringBuilder(text);
    sb.AppendFormat("FileName: {0}{1}", FileName, System.Environment.NewLine);

    return sb.ToString();
  }

  #region IDocumentException Member

  public string FileName
  {
    get { return _FileName; }
  }
  private readonly string _FileName;

  #endregion


  #region IChunkedFileException Member

  public Torvolio.PrilaZo.IO.FileChunk FileChunk
  {
    get { return _FileChunk; }
    set { _FileChunk = value; }
  }
  Torvolio.PrilaZo.IO.FileChunk _FileChunk;

  /// <summary>
  /// Settable by whoever catches the exception, to record which foil the failure belongs to.
  /// </summary>
  public BFoil Foil
  {
    get { return _Foil; }
    set { _Foil = value; }
  }
  BFoil _Foil;

  #endregion
}

  // ************************************************************************
#endregion



}
