/*
 * Carries a dialog request to event handlers. The request type and page are fixed when it is
 * built, while the page index, parent node and tag start as -1, null and null and can be set
 * later.
 */
using System;

namespace Torvolio.CyGUI.Base
{
public class CyDialogRequestEventArgs : EventArgs
{
	private DialogRequestType	m_requestType;
	private int					m_pageIndex;
	private CyDialogPage		m_dialogPage;
	private CyPageNode			m_parentNode;
	private object				m_tag;

	public CyDialogRequestEventArgs(DialogRequestType requestType, CyDialogPage dialogPage)
	{
		this.m_requestType = requestType;
		this.m_pageIndex = -1;
		this.m_dialogPage = dialogPage;
		this.m_parentNode = null;
		this.m_tag = null;
	}

	public DialogRequestType RequestType
	{
		get { return this.m_requestType; }
	}

	/// <summary>
	/// Unlike RequestType and DialogPage, this is writable by any code holding the args, so a
	/// handler can fill it in.
	/// </summary>
	public int PageIndex
	{
		get { return this.m_pageIndex; }
		set { this.m_pageIndex = value; }
	}

	public CyDialogPage DialogPage
	{
		get { return this.m_dialogPage; }
	}

	public CyPageNode ParentNode
	{
		get { return this.m_parentNode; }
		set { this.m_parentNode = value; }
	}

	public object Tag
	{
		get{return this.m_tag;}
		set{ this.m_tag = value; }
	}
}
}
