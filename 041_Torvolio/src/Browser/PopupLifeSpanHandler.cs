/*
 * Decides what CefSharp does when a page asks for a new window. With AllowPopups set, the popup
 * opens as usual; otherwise the target URL loads in the current browser's main frame.
 */
using CefSharp;

namespace Browser
{
    class PopupLifeSpanHandler : ILifeSpanHandler
    {
        #region Properties
        internal bool AllowPopups { get; set; }
        #endregion

        public bool OnBeforePopup(IWebBrowser chromiumWebBrowser, IBrowser browser, IFrame frame, string targetUrl, string targetFrameName, WindowOpenDisposition targetDisposition, bool userGesture, IPopupFeatures popupFeatures, IWindowInfo windowInfo, IBrowserSettings browserSettings, ref bool noJavascriptAccess, out IWebBrowser newBrowser)
        {
            newBrowser = null;
            if (this.AllowPopups)
            {
                return false;
            }
            else
            {
                browser.MainFrame.LoadUrl(targetUrl);
                // Returning true cancels the popup, so the navigation stays in the existing
                // window.
                return true;
            }
        }
        public void OnAfterCreated(IWebBrowser chromiumWebBrowser, IBrowser browser)
        {
        }
        public bool DoClose(IWebBrowser chromiumWebBrowser, IBrowser browser)
        {
            // False lets the browser close in the default way.
            return false;
        }
        public void OnBeforeClose(IWebBrowser chromiumWebBrowser, IBrowser browser)
        {
        }
    }
}
