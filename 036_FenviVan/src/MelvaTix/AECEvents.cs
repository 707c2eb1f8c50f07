/*
 * Passes an untyped payload through six static events, so any code can raise a notification and
 * any subscriber can react to it. AECEventArgs wraps the payload with a description, which
 * defaults to eBeforeConstructGeometrie, and a returnedData field that this code leaves null. Each
 * Fire method checks its event for null before invoking it, so raising an event with no
 * subscribers does nothing. The events are static, so subscriptions are shared by every caller and
 * last until they are removed.
 */
using Torvolio.CyNcStruct;

namespace FenviVan.MelvaTix
{
   //EventArgs
   public class AECEventArgs
   {
      public object data = null;
      public eAECEventArgsDescription description = eAECEventArgsDescription.eBeforeConstructGeometrie;
      public object returnedData = null;
      /// <summary>
      /// This constructor leaves description at its default eBeforeConstructGeometrie.
      /// </summary>
      public AECEventArgs(object data)
      {
         this.data = data;
      }
      public AECEventArgs(object data, eAECEventArgsDescription des)
      {
         this.data = data;
         description = des;
      }
   }

   //Delegates
   public partial class AECEvents
   {
      /// <summary>
      /// All six delegates have the same signature and differ only in name.
      /// </summary>
      public delegate void OnCreateBoxElementEventHandler(object sender, AECEventArgs args);
      public delegate void OnInsertObjectEventHandler(object sender, AECEventArgs args);
      public delegate void OnLineStyleChangeEventHandler(object sender, AECEventArgs args);
      public delegate void OnPlaceCncEventHandler(object sender, AECEventArgs args);
      public delegate void OnRafterLetteringEventHandler(object sender, AECEventArgs args);
      public delegate void OnSelectChangeEventHandler(object sender, AECEventArgs args);
   }

   //Delegate switches
   public partial class AECEvents
   {
      /// <summary>
      /// A static event holds its handlers, and so their target objects, until each handler is
      /// removed with -=.
      /// </summary>
      public static event OnLineStyleChangeEventHandler OnLineStyleChange = null;
      public static event OnSelectChangeEventHandler OnSelectChange = null;
      public static event OnInsertObjectEventHandler OnInsertObject = null;
      public static event OnPlaceCncEventHandler OnPlaceCnc = null;
      public static event OnCreateBoxElementEventHandler OnCreateBoxElement = null;
      public static event OnRafterLetteringEventHandler OnRafterLettering = null;

      /// <summary>
      /// The args object goes to every subscriber in turn, so a change one handler makes to data or
      /// returnedData is seen by the handlers after it and by the caller.
      /// </summary>
      public static void FireOnLineStyleChangeBaseObject(object sender, AECEventArgs args)
      {
         if (OnLineStyleChange != null)
            OnLineStyleChange(sender, args);
      }
      public static void FireOnSelectChangeBaseObject(object sender, AECEventArgs args)
      {
         if (OnSelectChange != null)
            OnSelectChange(sender, args);
      }
      public static void FireOnInsertBaseObject(object sender, AECEventArgs args)
      {
         if (OnInsertObject != null)
            OnInsertObject(sender, args);
      }
      public static void FireOnPlaceCnc(object sender, AECEventArgs args)
      {
         if (OnPlaceCnc != null)
            OnPlaceCnc(sender, args);
      }
      public static void FireOnCreateBoxElement(object sender, AECEventArgs args)
      {
         if (OnCreateBoxElement != null)
            OnCreateBoxElement(sender, args);
      }
      public static void FireOnRafterLettering(object sender, AECEventArgs args)
      {
         if (OnRafterLettering != null)
            OnRafterLettering(sender, args);
      }
   }
}
