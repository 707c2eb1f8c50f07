/*
 * Holds a parameter's number and an optional text expression, and rebuilds the number from the
 * text. ComputeValues replaces each '&name' reference with the double of a parameter. It looks for
 * that parameter first through FindPara's GET-prefixed lookup on the parent node, then in the
 * parent list, then in the tree root's parameters. The result goes to TextCalculator.Calculate.
 * The number is overwritten only when every reference resolves and the calculator reports the
 * default result; otherwise the previous number stays.
 */
using System;

using Brivelin.CyMath;

namespace Brivelin.BridaRen
{
	/// <summary>
	/// NcParaValue 的摘要说明.
	/// </summary>
	[Serializable]
	public class NcParaValue : System.Runtime.Serialization.ISerializable
	{
		private double mdVal;
		private string mcVal;

		public NcParaValue()
		{
			mdVal = 0.0;
			mcVal = null;
		}

		public NcParaValue(double d, string s)
		{
			mdVal = d;
			// A null text and the A.EN.L(0x417) text both store null, so no expression is kept.
			if(s == null || s == A.EN.L(0x417))
				mcVal = null;
			else
				mcVal = s;
		}

		// for Serialization
		protected NcParaValue(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			mcVal = (string)info.GetValue(A.EN.L(0x64D), typeof(string));
			mdVal = (double)info.GetValue(A.EN.L(0x656), typeof(double));
		}

		// for Serialization
		public virtual void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			info.AddValue(A.EN.L(0x64D), mcVal);
			info.AddValue(A.EN.L(0x656), mdVal);
		}

		public NcParaValue Clone()
		{
			NcParaValue retObj = new NcParaValue();
			retObj.mdVal = mdVal;
			retObj.cVal = mcVal;

			return retObj;
		}

		public double dVal
		{
			get { return mdVal; }
			set { mdVal = value; }
		}

		public string cVal
		{
			get {
				if(mcVal == null) return ""; 
				return mcVal;
			}
			set { mcVal = value; }
		}

		private NcPara FindPara(ref string name1, ref string name2, NcBaseObj theObj, NcParaCollection parentParaList)
		{
			string orgName1 = name1;
			try 
			{
				// Only names longer than three characters that start with GET, in any case, take
				// the reverse lookup; any other name returns null at once.
				if(name1.Length > 3
					&& (name1[0] == 'G' || name1[0] == 'g')
					&& (name1[1] == 'E' || name1[1] == 'e')
					&& (name1[2] == 'T' || name1[2] == 't'))
				{
					// 如果得到的是 GET.LASTMOVEMENT.XYZ 则肯定会失败
					// 有时候 move 算出的列表在 solidobj 中的 para 列表中, 需要反向查找
					NcBaseNode backBaseObj = theObj as NcBaseNode;
					if(backBaseObj == null) return null;
					bool bIsMove = true;
					// If the parent has type code 20002, the lookup moves one more level up and
					// bIsMove becomes false before it is passed to GetRefPage.
					NcBaseNode pcbn = backBaseObj.ParentBaseObj as NcBaseNode;
					if(pcbn != null) 
					{
						if(pcbn.Typ == 20002) 
						{
							pcbn = pcbn.ParentBaseObj as NcBaseNode;
							bIsMove = false;
						}
					}
					if(pcbn != null) 
					{
						NcPara findpara = null;

						name1 = name1.Remove(0, 3);	// remove get
				
						// The page type picks which parameter index answers the two names. Left
						// and right pages swap indexes 1 and 2 compared with center, bottom and
						// top. Any other page falls back to a lookup by name.
						switch(backBaseObj.GetRefPage(bIsMove))
						{
							case eRefPageTyp.eRight:
							case eRefPageTyp.eLeft:
							{
								if(string.Compare(name1, A.EN.L(0x3C1), true)==0)
								{
									findpara = pcbn.Parameter[2];
								}
								else if(string.Compare(name1, A.EN.L(0x3C6), true)==0)
								{
									findpara = pcbn.Parameter[1];
								}
							}
								break;					
							case eRefPageTyp.eCenter:
							case eRefPageTyp.eBottom:
							case eRefPageTyp.eTop:
							{
								if(string.Compare(name1, A.EN.L(0x3C1), true)==0)
								{
									findpara = pcbn.Parameter[1];
								}
								else if(string.Compare(name1, A.EN.L(0x3C6), true)==0)
								{
									findpara = pcbn.Parameter[2];
								}
							}
								break;

							default:
							{
								findpara = pcbn.Parameter.Find(name1);
							}
							break;
						}

						if(findpara!=null)
						{
							// On a hit, a leading '(...)' group is cut from the remaining text:
							// '(1)+2' becomes '+2' and '(1)' becomes empty. A '(' without a ')'
							// stays.
							int l = name2.Length;
							if(l>0)
							{
								if(name2[0]=='(')
								{
									int index = name2.IndexOf(')');
									if(index>0)
									{
										if(index+1>=l)
										{
											name2 = "";
										}
										else
										{
											name2 = name2.Remove(0, index+1);
										}
									}
								}
							}

							return findpara;
						}
						// On a miss, the A.EN.L(0x65F) prefix replaces the three removed
						// characters before the caller searches by this name.
						name1 = A.EN.L(0x65F) + name1;
					}
				}

				return null;		// can't process
			}
			catch 
			{
				// On an exception the original name is restored, so the fallback searches use it.
				name1 = orgName1;
				return null;
			}
		}

		internal void ComputeValues(NcBaseObj theObj, NcParaCollection parentParaList)
		{
			int idx;
			TextCalculatorResult result = default(TextCalculatorResult);
			try
			{
				if(mcVal == null) return;

				string work = mcVal.Trim();// delete white space
				// process '&' first
				idx = work.IndexOf('&');
				if(idx >= 0) {
					char[] delims = new Char[] { ',', '+', '-', '*', '/', '(', ')', '!', '=' };

					int nNoOfProcessed=0;
					// Stops after 500 replacements; any '&' still left then goes to the calculator
					// as it is.
					while(idx >= 0 && nNoOfProcessed < 500)
					{
						string splitName  = work;
						string rightPart = splitName.Remove(0, idx+1);	// delete the '&' and the left part
						
						string leftPart = work.Substring(0, idx);  // store the left part

						// The name runs to the next delimiter. For 'a*&w+3', idx is 2, leftPart is
						// 'a*', the name is 'w' and rightPart is '+3'. With no delimiter, or one
						// right after '&', the name takes the whole rest.
						int idx2 = rightPart.IndexOfAny(delims);	// split the string
						string strPara1 = "";
						if(idx2 > 0)
						{
							strPara1 = rightPart.Substring(0, idx2);
							rightPart = rightPart.Remove(0, idx2);
						}
						else
						{
							strPara1 = rightPart;
							rightPart = "";
						}
						strPara1 = strPara1.Trim();

						// get related para
						NcPara para = FindPara(ref strPara1, ref rightPart, theObj, parentParaList);
						if(para == null)
						{
							//
							// 查找父节点
							//
							para = parentParaList.Find(strPara1);	// from parent
							if(para==null && theObj!=null)
							{
								// 参数列表
								NcBaseTree tree = theObj.GetParentTree();
								if(tree!=null)
								{
									if(tree.TurboTree!=null)	// TURBO
									{
										para = tree.TurboTree.Root.Parameter.Find(strPara1);
									}
									else	// old style compute
									{
										para = tree.Root.Parameter.Find(strPara1);
									}
								}
								else
								{
									para = null;
								}
							}
						}

						// Any unresolved name stops evaluation and keeps the previous number.
						if(para == null)
						{		// not find related para
							return;
						}

						string strReplace = para.mVal.dVal.ToString();
						work = leftPart + strReplace + rightPart;

						nNoOfProcessed++;

						idx = work.IndexOf('&');	// begin another round
					}
				}
				double wr = CyMath.TextCalculator.Calculate(work, ref result);
				// The number changes only when Calculate reports the default result value.
				if(result == default(TextCalculatorResult)) 
				{
					mdVal = wr;
				}

			}
			catch 
			{}
		}

	}
}
