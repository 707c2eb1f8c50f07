using System;
using System.Runtime.Serialization; 

namespace Torvolio.CyNcStruct
{
    //---------------------------------------------------------------------------
    /// <summary>
    /// Parameters ([H], [W] or ...) values.
    /// The values can be dependent upon other values.
    /// </summary>
    /// <example>
    /// &h = 1.5 * 0.5 * &w
    /// </example>
    [Serializable]
	public class NcParaValue : ISerializable
	{
		/// <summary>
		/// Last computed numeric result; it keeps the old value when an expression fails.
		/// </summary>
		double mDoubleVal;
		/// <summary>
		/// Expression text or null. Null means a plain number with nothing to compute.
		/// </summary>
		string mStringVal;


        //-------------------------------------------------------------------
        /// <summary>
        /// Constructs a new parameter values.
        /// </summary>
		public NcParaValue()
		{
			mDoubleVal = 0.0;
			mStringVal = null;
		}


        //-------------------------------------------------------------------
        /// <summary>
        /// Constructs a new parameter values.
        /// </summary>
        /// <param name="d">Double value</param>
        /// <param name="s">Value as string</param>
		public NcParaValue(
			double d, 
			string s)
		{
			mDoubleVal=d;
			// A string of exactly "0" is stored as null, so such a value is treated as a plain
			// number and never recomputed.
			if(s!=null && s!="0") { mStringVal = s; }
			else mStringVal = null;
		}


		//--------------------------------------------------------
		/// <summary>
		/// Get the data during the serialization.
		/// </summary>
		/// <param name="info">Serialisazion info.</param>
		/// <param name="context">Streaming context.</param>
		protected NcParaValue(
			SerializationInfo info, 
			StreamingContext context) 
		{
			// Keys "cVal" and "dVal" must match GetObjectData.
			mStringVal = (string)info.GetValue("cVal", typeof(string));
			mDoubleVal = (double)info.GetValue("dVal", typeof(double));
		}


		//--------------------------------------------------------
		/// <summary>
		/// Gets the data during the serialization.
		/// </summary>
		/// <param name="info">SerializationInfo </param>
		/// <param name="context">StreamingContext </param>
		public virtual void GetObjectData(SerializationInfo info, StreamingContext context) 	
		{
			info.AddValue("cVal", mStringVal);
            info.AddValue("dVal", mDoubleVal);
		}


        //-------------------------------------------------------------------
		// Reference a arbitrary parameter internal.
		private NcPara ReferenceToArbitraryPara(
			ref string s, 
			ref string token,
			NcBaseObj baseObj, 
			NcParaCollection parentParaList)
		{
			string orgS = s;
			try
			{
				// Handles tokens of the form "Get<name>", which read a parameter of the parent
				// node. At least one character must follow "Get".
				if(s.Length > 3)
				{
					if(s[0]=='g' || s[0]=='G')
					{
						if( (s[1]=='e' || s[1]=='E') &&
							(s[2]=='t' || s[2]=='T') )
						{
							NcBaseNode nref = baseObj as NcBaseNode;

							if(nref==null)		return null;


							bool firstIter = true;

							// A parent of type 20002 is skipped, so the lookup goes to the
							// grandparent, and GetRefPage is then asked with firstIter false.
							NcBaseNode par = nref.ParentBaseObj as NcBaseNode;

							if(par!=null && par.Typ == 20002)
							{ 
								par = par.ParentBaseObj as NcBaseNode;
								firstIter = false;
							}

							if(par!=null)
							{
								NcPara nc = null;

								// Strips the prefix: "GetWY" becomes "WY".
								s = s.Remove(0,3);

								// For left and right reference pages WY and HZ map to parent
								// parameters 2 and 1; for the other pages they map to 1 and 2. Any
								// other name is looked up by name instead.
								switch (nref.GetRefPage(firstIter) )
								{
								case eRefPageTyp.eLeft	:
								case eRefPageTyp.eRight	:
									if		( String.Compare(s,"WY", true)==0 ) nc=par.Parameter[2];
									else if ( String.Compare(s,"HZ", true)==0 ) nc=par.Parameter[1];
									break;

								case eRefPageTyp.eCenter:
								case eRefPageTyp.eBottom:
								case eRefPageTyp.eTop	:
									if		( String.Compare(s,"WY", true)==0 ) nc=par.Parameter[1];
									else if ( String.Compare(s,"HZ", true)==0 ) nc=par.Parameter[2];
									break;

								default:
									nc=par.Parameter.Find(s);
									break;
								}

								if(nc!=null )
								{
									int k = token.Length;

									// Drops a following "(...)" argument group from the remaining
									// text, so "GetWY(1)+2" continues with "+2".
									if(k>0 && token[0]=='(')
									{
										int idx =token.IndexOf(')');

										if( idx>0)
										{
											if( (idx+1)>=k ) 	token="";
											else				token = token.Remove(0, (idx+1) );
										}
									}
									return nc;
								}

								//msg:.. parameter not exists

								s = "Get" +s;
							}
						}
					}
				}

				return null;
			}
			catch
			{
				s = orgS;
				return null;
			}
		}

		
		//-------------------------------------------------------------------
		internal void ComputeValues(NcBaseObj baseObj, NcParaCollection parentParaList)
		{
			try
			{
				// A null string means a plain number: the stored double is kept and nothing is
				// evaluated.
				if(mStringVal == null)	return;


				///--- cut blanks!
				string val = mStringVal.Trim();

				///--- check string!
				int idx = val.IndexOf('&');

				if(idx>=0)
				{
                    // A reference name ends at the first of these characters, so "&W*2" yields the
                    // token "W".
                    char[] 
						charDelimiter = new char[] {',','+','-','*','/','(',')','!','='};


					///--- compute times(same param to be used more than once)
					for(int iter=0; idx>=0 && iter < 500; iter++)
					{
						string tmp=val;

						///--- cut "xxx&"
						tmp =tmp.Remove(0, idx+1);

						///--- head of string.
						string head=val.Substring(0, idx);

						///--- find arithmetik string: &xxx,+,-,*,/,!,=)
						int cutIdx = tmp.IndexOfAny(charDelimiter);

						string token="";

						// A delimiter at position 0, as in "&+", leaves the rest of the text as
						// the token.
						if(cutIdx>0)
						{
							token = tmp.Substring(0, cutIdx);
							tmp = tmp.Remove(0,cutIdx);
						}
						else
						{
							token=tmp;
							tmp="";
						}

						token =token.Trim();

						///--- found parameter?
						NcPara nc=ReferenceToArbitraryPara(
							ref token, 
							ref tmp,
							baseObj, 
							parentParaList);


						///---- Search parameter at node!
						if(nc==null)
						{
							///--- search at local parameter
							nc=parentParaList.Find(token);

							///--- search in tree!
							if(nc==null && baseObj!=null)
							{
								NcBaseTree tree = baseObj.GetParentTree();

								if(tree!=null)
								{
									if(tree.LoadedTree!=null)
										nc=tree.LoadedTree.Root.Parameter.Find(token);
									else
										nc=tree.Root.Parameter.Find(token);
								}
								else
									nc=null;
							}
						}


						// An unresolved reference aborts the whole evaluation and keeps the old
						// double.
						if(nc==null)
						{
							//msg:... parameter not exist
							return;
						}
						else
						{
							// Uses the current-culture ToString, so the calculator must read the
							// same decimal separator. For example, with W = 4, "&H = 1/2 * &W"
							// leaves "H = 1/2 * 4" for the next pass.
							val = head + nc.mVal.dVal.ToString() + tmp;
							idx = val.IndexOf('&');
						}
					}
				} 

                Torvolio.CyMath.TextCalculatorResult mR;
                double d = Torvolio.CyMath.TextCalculator.Calculate(val, out mR);

                // On a calculator error the previous value is kept and no error is reported.
                if(mR==Torvolio.CyMath.TextCalculatorResult.NO_ERROR)
                    mDoubleVal = d;
				return;
			}
			catch
			{
				//msg: expression invalid
				return;
			}
		}


		//-------------------------------------------------------------------
		public NcParaValue Clone()	
		{	
			NcParaValue objTo			=	new NcParaValue();
			objTo.mDoubleVal			=	mDoubleVal;
			// Goes through the cVal setter, which stores null as null, so the "0" normalization of
			// the constructor is not applied here.
			objTo.cVal					=	mStringVal;
			return		objTo;
		}


		//-------------------------------------------------------------------
		// Make *this* a double with value of d.
		public double dVal	{ get { return mDoubleVal; } set { mDoubleVal = value; } }


		//-------------------------------------------------------------------
		// Make *this* a string with value of s.
		public string cVal	
		{ 
			get 
			{ 
				// Callers always get "" instead of null, so they cannot tell an expression from no
				// expression through this getter.
				if(mStringVal==null) return "";
				return	mStringVal;					
			} 
			set 
			{ 
				mStringVal = value;
			} 
		}


	}// end class NcParaValue

}
