/*
 * Reads ACO/LMO binary model files into scene nodes and builds previews from them. The preview
 * path reads only the fixed header, an embedded picture block and the length-prefixed object name.
 * The load path reads the same header, seeks to the geometry block and reads lamps, materials,
 * texture names, subobjects, normals, points and areas in that fixed order. It then turns them
 * into lights, materials and geometry nodes under one root node. Load(string) keeps the file's
 * directory in a shared field only while the stream load runs. Any failure in either path ends in
 * a null result, and a partly built scene root is disposed.
 */
using System;
using System.IO;
using System.Drawing;
using System.Text;


using Brivelin.PrilaZo;
using Brivelin.PrilaZo.IO;
using Brivelin.CyMath;
using Brivelin.CyVisu;
using Brivelin.CyVisu.Collections;
using Brivelin.CyVisu.Files;
using Brivelin.CyVisu.Public;

namespace Brivelin.PlugIns.AcpLoader
{
	/// <summary>
	/// ACO file loader
	/// </summary>
	/// 
	public class AcoSceneNodeLoader: ISceneNodeLoader, ILoader, ILoaderPreviewProvider
	{
		#region Private fields
		/// <summary>
		/// One description carrying both extensions; SupportedFileTypes hands out this same
		/// instance.
		/// </summary>
		readonly FileTypeDescriptionList filetypes;
		/// <summary>
		/// Directory of the file being loaded by Load(string); it is reset to empty after that
		/// load, whether it succeeded or failed.
		/// </summary>
		string path="";
		#endregion
		#region Constructor
		/// <summary>
		/// ACO file loader consrutor.
		/// </summary>
		/// 
		public AcoSceneNodeLoader()
		{
			// The list is sized for one entry, and the description is created with two extension
			// slots, which the next lines fill by index 0 and 1.
			filetypes=new FileTypeDescriptionList(1);
			filetypes.Add(new FileTypeDescription(ResourceHelper.GetString("strAcoDefaultDescription"),2)); //ACO+LMO
			filetypes[0].Extensions[0]=".aco"; //ACO
			filetypes[0].Extensions[1]=".lmo"; //LMO
		}
		#endregion
		#region ILoader Members
		string ILoader.Name
		{
			get
			{
				return "ACO/LMO Object Loader";
			}
		}
		FileTypeDescriptionList ILoader.SupportedFileTypes
		{
			get
			{
				return filetypes;
			}
		}
		#endregion

		#region ILoaderPreviewProvider Members
		/// <summary>
		/// Returns null when the file is missing or when any read or decode throws. Otherwise it
		/// returns the object name and the embedded picture, if there is one, with an empty
		/// description.
		/// </summary>
		public PreviewInfo CreatePreviewInfo(string file)
		{
			if(!File.Exists(file))
				return null;
			string name=string.Empty;
			string descr=string.Empty;
			Bitmap img=null;
			Stream fs=null;
			Encoding encoding;
			BinaryReader reader;

			LM_R_HEAD_TYP header;

			try
			{
				fs=new FileStream(file,FileMode.Open,FileAccess.Read,FileShare.Read);
				encoding=Encoding.Default;
				reader=new BinaryReader(fs,encoding);
				// The header is 256 bytes: 24 + 64 + 4 for the leading fields, 128 for Info (4 +
				// 16 + 4 + 4 + 100), and nine 4-byte offset, length and checksum fields.
				header.Id=reader.ReadBytes(24);				//24
				header.Extensions=reader.ReadBytes(64);			//64
				header.FileLen=reader.ReadUInt32();				//4
				header.Info.Flags=reader.ReadUInt32();
				header.Info.dx=reader.ReadSingle();
				header.Info.dy=reader.ReadSingle();
				header.Info.dz=reader.ReadSingle();
				header.Info.DefaultZ=reader.ReadSingle();
				header.Info.NoOfAreas=reader.ReadUInt32();
				header.Info.BytesNeedForTexNames=reader.ReadUInt32();
				header.Info.ObjName=reader.ReadBytes(100);
				header.GeoOfs=reader.ReadUInt32();				//4
				header.GeoLen=reader.ReadUInt32();				//4
				header.GeoChkSum=reader.ReadUInt32();			//4
				header.PixOfs=reader.ReadUInt32();				//4
				header.PixLen=reader.ReadUInt32();				//4
				header.PixChkSum=reader.ReadUInt32();			//4
				header.LinOfs=reader.ReadUInt32();				//4
				header.LinLen=reader.ReadUInt32();				//4
				header.LinChkSum=reader.ReadUInt32();			//4

				// The picture block is read only when both its offset and its length are nonzero.
				// The offset is taken from the start of the file.
				if(header.PixOfs!=0 && header.PixLen!=0)
				{
					fs.Seek(header.PixOfs,SeekOrigin.Begin);
					// Checking the remaining length first makes a truncated file throw
					// EndOfStreamException, which the catch turns into null, instead of handing a
					// short buffer to Bitmap.
					CheckAvailable(fs,header.PixLen,1);
					// The bytes are wrapped in a MemoryStream so Bitmap can decode whatever image
					// format the block holds.
					img=new Bitmap(new MemoryStream(reader.ReadBytes((int)header.PixLen),0,(int)header.PixLen,false,true));
				}
				StringBuilder builder=new StringBuilder();
				// Here ObjName[0] is read as a length prefix, so a value of 5 takes bytes 1
				// through 5 as the name.
				for(int i=1;i<=header.Info.ObjName[0];i++)
					builder.Append((char)header.Info.ObjName[i]);
				name=builder.ToString();
			}
			catch
			{
				return null;
			}
			finally
			{
				if(fs!=null)
					fs.Close();
			}
			return new PreviewInfo(name,descr,img);
		}

		/// <summary>
		/// Throws EndOfStreamException when count records of elementSize bytes do not fit in what
		/// is left of the stream. For example, 3 lamps of 32 bytes need 96 bytes past the current
		/// position. The stream must support Length and Position.
		/// </summary>
		private static void CheckAvailable(Stream stream,uint count,long elementSize)
		{
			if(count*elementSize>stream.Length-stream.Position)
				throw new EndOfStreamException();
		}
		#endregion

		#region ISceneNodeLoader Members
		/// <summary>
		/// Loading is synchronous only; both AsyncLoad overloads return null.
		/// </summary>
		bool ISceneNodeLoader.AsynchronousSupport
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Returns null for a missing file or any exception. The stream is closed and path is
		/// cleared on both the success path and the failure path.
		/// </summary>
		ISceneNode ISceneNodeLoader.Load(string fileName)
		{
			Stream inStream=null;
			try
			{
				if(!File.Exists(fileName))
					return null;
				path=Path.GetDirectoryName(fileName);
				inStream=new FileStream(fileName,FileMode.Open,FileAccess.Read,FileShare.Read);
				// The stream overload catches its own parse errors and returns null, so this catch
				// mainly sees failures to open the file.
				ISceneNode node=((ISceneNodeLoader)this).Load(inStream);
				inStream.Close();
				path="";
				return node;
			}
			catch
			{
				if(inStream!=null)
					inStream.Close();
				path="";
				return null;
			}
		}

		/// <summary>
		/// A null stream throws before the try block, so that exception reaches the caller. Every
		/// other failure yields null after the partly built root is disposed.
		/// </summary>
		ISceneNode ISceneNodeLoader.Load(Stream inStream)
		{
			ISceneNode objA=null;
			if(inStream==null)
			{
				BaseArgumentNullException x=new BaseArgumentNullException("inStream");
				throw(x);
			}
			try
			{
				Encoding encoding=Encoding.Default;
				BinaryReader reader=new BinaryReader(inStream,encoding);
				// The start position is kept because GeoOfs is added to it, which makes the
				// geometry offset relative to where the header begins in the stream.
				long pos=inStream.Position;

				LM_R_HEAD_TYP header;

				header.Id=reader.ReadBytes(24);				//24
				header.Extensions=reader.ReadBytes(64);		//64
				header.FileLen=reader.ReadUInt32();			//4
				header.Info.Flags=reader.ReadUInt32();
				header.Info.dx=reader.ReadSingle();
				header.Info.dy=reader.ReadSingle();
				header.Info.dz=reader.ReadSingle();
				header.Info.DefaultZ=reader.ReadSingle();
				header.Info.NoOfAreas=reader.ReadUInt32();
				header.Info.BytesNeedForTexNames=reader.ReadUInt32();
				header.Info.ObjName=reader.ReadBytes(100);
				header.GeoOfs=reader.ReadUInt32();			//4
				header.GeoLen=reader.ReadUInt32();			//4
				header.GeoChkSum=reader.ReadUInt32();		//4
				header.PixOfs=reader.ReadUInt32();			//4
				header.PixLen=reader.ReadUInt32();			//4
				header.PixChkSum=reader.ReadUInt32();		//4
				header.LinOfs=reader.ReadUInt32();			//4
				header.LinLen=reader.ReadUInt32();			//4
				header.LinChkSum=reader.ReadUInt32();		//4

				string name="";
				// Unlike the preview, this reads from index 1 up to the first zero byte or index
				// 99, and ignores the length byte at index 0.
				for(int i=1;i<100;i++)
				{//ACP ITEM ends with string's null terminator...
					if(header.Info.ObjName[i]==0)
						break;
					name+=(char)header.Info.ObjName[i];
				}
				if(name=="")
					name=ResourceHelper.GetString("strAcoDefaultObjectName");

				ACO_FILE geo;
				// The geometry block starts with eight 4-byte counts, followed by 32 bytes that
				// are skipped.
				inStream.Seek(pos+header.GeoOfs,SeekOrigin.Begin);
				geo.LampCnt=reader.ReadUInt32();
				geo.MatCnt=reader.ReadUInt32();
				geo.TexCnt=reader.ReadUInt32();
				geo.SubobjCnt=reader.ReadUInt32();
				geo.PNrmCnt=reader.ReadUInt32();
				geo.ANrmCnt=reader.ReadUInt32();
				geo.AllPCnt=reader.ReadUInt32();
				geo.AllACnt=reader.ReadUInt32();
				reader.ReadBytes(32);

				geo.Lamps=null;
				if(geo.LampCnt!=0)
				{
					// Each lamp record is 32 bytes: six floats for colour and position, and two
					// 4-byte reserved values.
					CheckAvailable(inStream,geo.LampCnt,32);
					geo.Lamps=new LM_R_LAMP_TYP[geo.LampCnt];
					for(int i=0;i<geo.LampCnt;i++)
					{
						geo.Lamps[i].Col.r=reader.ReadSingle();
						geo.Lamps[i].Col.g=reader.ReadSingle();
						geo.Lamps[i].Col.b=reader.ReadSingle();
						geo.Lamps[i].Pos.x=reader.ReadSingle();
						geo.Lamps[i].Pos.y=reader.ReadSingle();
						geo.Lamps[i].Pos.z=reader.ReadSingle();
						geo.Lamps[i].Resvd1=reader.ReadUInt32();
						geo.Lamps[i].Resvd2=reader.ReadUInt32();
					}
				}

				geo.Mats=null;
				if(geo.MatCnt!=0)
				{
					// Each material record is 64 bytes: eleven floats followed by five 4-byte
					// integers.
					CheckAvailable(inStream,geo.MatCnt,64);
					geo.Mats=new LM_R_MAT_TYP[geo.MatCnt];
					for(int i=0;i<geo.MatCnt;i++)
					{
						geo.Mats[i].Od.r=reader.ReadSingle();
						geo.Mats[i].Od.g=reader.ReadSingle();
						geo.Mats[i].Od.b=reader.ReadSingle();
						geo.Mats[i].Os.r=reader.ReadSingle();
						geo.Mats[i].Os.g=reader.ReadSingle();
						geo.Mats[i].Os.b=reader.ReadSingle();
						geo.Mats[i].Alf=reader.ReadSingle();
						geo.Mats[i].Ka=reader.ReadSingle();
						geo.Mats[i].Kd=reader.ReadSingle();
						geo.Mats[i].Ks=reader.ReadSingle();
						geo.Mats[i].Oe=reader.ReadSingle();
						geo.Mats[i].TexInd=reader.ReadUInt32();
						geo.Mats[i].Flags=reader.ReadUInt32();
						geo.Mats[i].reserved1=reader.ReadUInt32();
						geo.Mats[i].reserved2=reader.ReadUInt32();
						geo.Mats[i].reserved3=reader.ReadUInt32();
					}
				}

				geo.Texs=null;
				if(geo.TexCnt!=0)
				{
					// Texture names sit in fixed 256-byte fields. All 256 bytes are consumed so
					// the stream stays aligned even after a zero byte.
					CheckAvailable(inStream,geo.TexCnt,256);
					geo.Texs=new string[geo.TexCnt];
					for(int i=0;i<geo.TexCnt;i++)
					{
						geo.Texs[i]="";
						for(int j=0;j<256;j++)
						{
							byte b=reader.ReadByte();
							// A '>' discards what was collected and restarts the name with "*\".
							// The first byte is skipped unless it is '>'. For example, the bytes
							// X>a.bmp give "*\a.bmp". Any other byte of 32 or more, including one
							// after a zero, is appended.
							if(b=='>')
							{
								geo.Texs[i]=string.Empty;
								geo.Texs[i]+=@"*\";
							}
							else if(b>=32 && j>0 && b!=0)
								geo.Texs[i]+=(char)b;
						}
					}
				}

				geo.SubObs=null;
				if(geo.SubobjCnt!=0)
				{
					// These are running totals. The Points and Areas values read from the file are
					// overwritten with each subobject's starting index. For example, point counts
					// 10 and 4 give starts 0 and 10.
					uint point=0;
					uint area=0;
					// Each subobject record is 40 bytes: six bounding-box floats and four 4-byte
					// integers.
					CheckAvailable(inStream,geo.SubobjCnt,40);
					geo.SubObs=new LM_R_SUBOB_TYP[geo.SubobjCnt];
					for(int i=0;i<geo.SubobjCnt;i++)
					{
						geo.SubObs[i].BBoxMin.x=reader.ReadSingle();
						geo.SubObs[i].BBoxMin.y=reader.ReadSingle();
						geo.SubObs[i].BBoxMin.z=reader.ReadSingle();
						geo.SubObs[i].BBoxMax.x=reader.ReadSingle();
						geo.SubObs[i].BBoxMax.y=reader.ReadSingle();
						geo.SubObs[i].BBoxMax.z=reader.ReadSingle();
						geo.SubObs[i].PCnt=reader.ReadUInt32();
						geo.SubObs[i].ACnt=reader.ReadInt32();
						// A negative area count is treated as its absolute value.
						if(geo.SubObs[i].ACnt<0)
							geo.SubObs[i].ACnt=-geo.SubObs[i].ACnt;
						geo.SubObs[i].Points=reader.ReadUInt32();
						geo.SubObs[i].Areas=reader.ReadUInt32();
						geo.SubObs[i].Points=point;
						geo.SubObs[i].Areas=area;
						point+=geo.SubObs[i].PCnt;
						area+=(uint)geo.SubObs[i].ACnt;
					}
				}

				geo.PNrms=null;
				if(geo.PNrmCnt!=0)
				{
					// Each normal is three floats, 12 bytes.
					CheckAvailable(inStream,geo.PNrmCnt,12);
					geo.PNrms=new LM_R_V3_TYP[geo.PNrmCnt];
					for(int i=0;i<geo.PNrmCnt;i++)
					{
						geo.PNrms[i].x=reader.ReadSingle();
						geo.PNrms[i].y=reader.ReadSingle();
						geo.PNrms[i].z=reader.ReadSingle();
					}
				}

				geo.ANrms=null;
				if(geo.ANrmCnt!=0)
				{
					CheckAvailable(inStream,geo.ANrmCnt,12);
					geo.ANrms=new LM_R_V3_TYP[geo.ANrmCnt];
					for(int i=0;i<geo.ANrmCnt;i++)
					{
						geo.ANrms[i].x=reader.ReadSingle();
						geo.ANrms[i].y=reader.ReadSingle();
						geo.ANrms[i].z=reader.ReadSingle();
					}
				}

				geo.AllPoints=null;
				if(geo.AllPCnt!=0)
				{
					// A point record holds five floats, a normal index and a 16-bit reserved
					// field. The index is 16-bit, giving 24 bytes, unless there are more than
					// 65534 points, in which case it is 32-bit.
					CheckAvailable(inStream,geo.AllPCnt,24);
					geo.AllPoints=new LM_R_POINT_TYP[geo.AllPCnt];
					for(int i=0;i<geo.AllPCnt;i++)
					{
						geo.AllPoints[i].Crd.x=reader.ReadSingle();
						geo.AllPoints[i].Crd.y=reader.ReadSingle();
						geo.AllPoints[i].Crd.z=reader.ReadSingle();
						geo.AllPoints[i].UVCrd.x=reader.ReadSingle();
						geo.AllPoints[i].UVCrd.y=reader.ReadSingle();
						if(geo.AllPCnt>65534)
							geo.AllPoints[i].NrmInd=reader.ReadUInt32();
						else
							geo.AllPoints[i].NrmInd=reader.ReadUInt16();
						geo.AllPoints[i].reserved=reader.ReadUInt16();
					}
				}

				geo.AllAreas=null;
				if(geo.AllACnt!=0)
				{
					// With 16-bit indices an area record is 28 bytes: one float, ten 16-bit
					// indices and flags, and 16-bit material and texture indices.
					CheckAvailable(inStream,geo.AllACnt,28);
					geo.AllAreas=new LM_R_AREA_TYP[geo.AllACnt];
					for(int i=0;i<geo.AllACnt;i++)
					{
						geo.AllAreas[i].d=reader.ReadSingle();
						geo.AllAreas[i].PInds=new uint[4];
						geo.AllAreas[i].NInds=new uint[4];
						// Here the area count, not the point count, chooses whether the point,
						// normal-slot and normal indices are 32-bit or 16-bit.
						if(geo.AllACnt>65534)
						{
							geo.AllAreas[i].PInds[0]=reader.ReadUInt32();
							geo.AllAreas[i].PInds[1]=reader.ReadUInt32();
							geo.AllAreas[i].PInds[2]=reader.ReadUInt32();
							geo.AllAreas[i].PInds[3]=reader.ReadUInt32();
							geo.AllAreas[i].NInds[0]=reader.ReadUInt32();
							geo.AllAreas[i].NInds[1]=reader.ReadUInt32();
							geo.AllAreas[i].NInds[2]=reader.ReadUInt32();
							geo.AllAreas[i].NInds[3]=reader.ReadUInt32();
							geo.AllAreas[i].Flags=reader.ReadUInt16();
							geo.AllAreas[i].NrmInd=reader.ReadUInt32();
						}
						else
						{
							geo.AllAreas[i].PInds[0]=reader.ReadUInt16();
							geo.AllAreas[i].PInds[1]=reader.ReadUInt16();
							geo.AllAreas[i].PInds[2]=reader.ReadUInt16();
							geo.AllAreas[i].PInds[3]=reader.ReadUInt16();
							geo.AllAreas[i].NInds[0]=reader.ReadUInt16();
							geo.AllAreas[i].NInds[1]=reader.ReadUInt16();
							geo.AllAreas[i].NInds[2]=reader.ReadUInt16();
							geo.AllAreas[i].NInds[3]=reader.ReadUInt16();
							geo.AllAreas[i].Flags=reader.ReadUInt16();
							geo.AllAreas[i].NrmInd=reader.ReadUInt16();
						}
						geo.AllAreas[i].MatInd=reader.ReadUInt16();
						geo.AllAreas[i].TexInd=reader.ReadUInt16();
					}
				}


				#region Create scene tree
				// A group root is made only when subobjects plus lamps exceed one. Otherwise objA
				// stays null, and the first light or geometry node created below becomes the root.
				if(geo.SubobjCnt+geo.LampCnt>1)
				{
					objA=SceneManager.CreateGroupNode();
					if(objA==null)
						return null;
					objA.Name=name;
					objA.DefaultZ=header.Info.DefaultZ;
				}
				else
					objA=null;

				// A texture already known to SceneManager by name is reused. Otherwise it is
				// loaded, and a failed load leaves a null slot, so materials that use it get no
				// texture.
				if(geo.Texs!=null)
				{
					geo.cygTexs=new ITexture[geo.TexCnt];
					for(int i=0;i<geo.TexCnt;i++)
					{
						geo.cygTexs[i]=SceneManager.FindTexture(geo.Texs[i]);
						if(geo.cygTexs[i]==null)
						{
							try
							{
								geo.cygTexs[i]=SceneManager.LoadTexture(geo.Texs[i]);
							}
							catch
							{
								geo.cygTexs[i]=null;
							}
						}
					}
				}
				else
					geo.cygTexs=null;

				IMaterial	mat;
				MaterialList	mats=new MaterialList();
				if(geo.Mats!=null)
				{
					for(int i=0;i<geo.MatCnt;i++)
					{
						// Materials are named per index and object, for example
						// "Material#2@Chair". An existing material with that name is reused and
						// its properties are overwritten.
						string matname= "Material#" + i.ToString() + "@" + name;
						mat=SceneManager.FindMaterial(matname);
						if(mat==null)
						{
							mat=SceneManager.CreateBaseMaterial();
							mat.Name=matname;
						}

						// The intensities are divided by Ka+Kd+Ks, clamped to at least 1. For
						// example, Ka 0.2, Kd 0.8 and Ks 0.6 give 1.6, so diffuse becomes 0.5 and
						// specular 0.375. A sum below 1 leaves Kd and Ks unchanged.
						float diff=geo.Mats[i].Ka+geo.Mats[i].Kd+geo.Mats[i].Ks;
						if(diff<1)
							diff=1;
						mat.BaseColor=new Color4(geo.Mats[i].Od.r,geo.Mats[i].Od.g,geo.Mats[i].Od.b,0);
						mat.SpecularColor=new Color4(geo.Mats[i].Os.r,geo.Mats[i].Os.g,geo.Mats[i].Os.b,0);
						mat.EmissiveColor=new Color4(geo.Mats[i].Od.r,geo.Mats[i].Od.g,geo.Mats[i].Od.b,0);
						mat.Transparency=geo.Mats[i].Alf;
						mat.DiffuseIntensity=geo.Mats[i].Kd/diff;
						mat.SpecularIntensity=geo.Mats[i].Ks/diff;
						// The exponent is scaled by 128, so 64 becomes a shininess of 0.5.
						mat.Shininess=geo.Mats[i].Oe/128.0f;
						if((geo.Mats[i].Flags & (1<<3))!=0) // TEX MODULATION
							mat.TextureModulation=true;
						if((geo.Mats[i].Flags & (1<<4))!=0) // TWO SIDED
							mat.TwoSided=true;
						if((geo.Mats[i].Flags & (1<<2))!=0) // SELF-ILLUMINATION
							mat.EmissiveIntensity=1;
						if((geo.Mats[i].Flags & (1<<6))!=0) // CUBE ENVIRONMENT MAPPING
							mat.IsReflective=true;
						// A texture is assigned only when flag bit 0 is set, the index lies below
						// TexCnt and names were read. Sphere mapping is switched on only if that
						// texture actually resolved.
						if((geo.Mats[i].Flags & (1<<0))!=0 && geo.Mats[i].TexInd>=0 && geo.Mats[i].TexInd<geo.TexCnt && geo.Texs!=null)
						{
							ITexture tex=geo.cygTexs[geo.Mats[i].TexInd];
							if(tex!=null)
							{
								mat.BaseTexture=tex;
								if((geo.Mats[i].Flags & (1<<5))!=0) //SPHERE ENVIRONMENT MAPPING
								{
									mat.IsReflective=true;
									mat.ReflectionMap=true;
								}
							}
						}
						mats.Add(mat);
					}
				}
				else
					mats.Add(SceneManager.DefaultMaterial);

				if(geo.Lamps!=null)
				{
					for(int i=0;i<geo.LampCnt;i++)
					{
						// Lights are named per index and object, and an existing scene node with
						// that name is reused after a cast to ILightNode.
						string lightname= "Light#" + i.ToString() + "@" + name;
						ILightNode  psl=(ILightNode )SceneManager.FindSceneNode(lightname);
						if(psl==null)
							psl=SceneManager.CreatePositionalLight();
						psl.Name=lightname;
						psl.Position=new Vector3(geo.Lamps[i].Pos.x,geo.Lamps[i].Pos.y,geo.Lamps[i].Pos.z);
						psl.LightColor=new Color4(geo.Lamps[i].Col.r,geo.Lamps[i].Col.g,geo.Lamps[i].Col.b,0);
						psl.Intensity=1;
						psl.Enabled=true;
						
						((ISceneNode)psl).Parent=objA;
						if(objA==null)
							objA=(ISceneNode)psl;
					}
				}
				#endregion

				#region Create geometry nodes
				IGeometryNode geo3;
				IGeometryNode[] geos;
				Vector3[] crds;
				Vector3[] nrms;
				Vector2[] txcs;
				// aind walks AllAreas once, in file order, across all subobjects. Each subobject's
				// areas are taken as the next ACnt entries.
				int aind=0;
				for(int sind=0;sind<geo.SubobjCnt;sind++)
				{
					bool multimat=false;
					// A subobject counts as multi-material as soon as any of its areas uses a
					// material index different from its first area.
					uint mind0=geo.AllAreas[aind].MatInd;
					for(int a=0;a<geo.SubObs[sind].ACnt;a++)
					{
						if(geo.AllAreas[aind+a].MatInd!=mind0)
						{
							multimat=true;
							break;
						}
					}
					// One slot per material, or one slot when there are none. Geometry nodes are
					// looked up by material index.
					if(geo.MatCnt==0)
						geos=new IGeometryNode[1];
					else
						geos=new IGeometryNode[geo.MatCnt];
					// A multi-material subobject becomes a group node holding one geometry node
					// per material index its areas use.
					if(multimat)
					{
						IGroupNode pn=SceneManager.CreateGroupNode();
						pn.Parent=objA;
						if(objA==null)
						{
							pn.Name=name;
							pn.DefaultZ=header.Info.DefaultZ;
							objA=pn;
						}
						else
							pn.Name=string.Format("{0} (Subobject # {1} )",objA.Name,sind);
						for(int a=0;a<geo.SubObs[sind].ACnt;a++)
						{
							int indx=(int)geo.AllAreas[aind+a].MatInd;
							// An out-of-range material index is rewritten to 0 in the area itself,
							// so the triangle loop below picks the same node.
							if(indx<0 || indx>=mats.Count)
							{//ERROR! Wrong material index!
								indx=0;
								geo.AllAreas[aind+a].MatInd=0;
								if(mats.Count==0)
									mats.Add(SceneManager.CreateBaseMaterial());
							}
							if(geos[indx]==null)
							{
								geos[indx]=SceneManager.CreateGeometryNode();
								geos[indx].Name=string.Format("{0} (Subobject # {1}.{2} )",objA.Name,sind,indx);
								geos[indx].Parent=pn;
								if(indx<mats.Count)
									geos[indx].Material=mats[indx];
								else
								{
									geo.AllAreas[aind+a].MatInd=0;
									geos[0].Material=SceneManager.DefaultMaterial;
								}
							}
						}
					}
					else
					{
						// A single-material subobject gets one geometry node, and every slot of
						// geos points at it.
						geo3=SceneManager.CreateGeometryNode();
						geo3.Parent=objA;
						if(objA==null)
						{
							geo3.Name=name;
							geo3.DefaultZ=header.Info.DefaultZ;
							objA=geo3;
						}
						else
							geo3.Name=string.Format("{0} (Subobject # {1} )",objA.Name,sind);
						
						// A material index beyond the built list falls back to the default
						// material.
						if((long)geo.AllAreas[aind].MatInd<mats.Count)
							geo3.Material=mats[(int)geo.AllAreas[aind].MatInd];
						else
							geo3.Material=SceneManager.DefaultMaterial;
						for(int m=0;m<geos.Length;m++)
						{
							geos[m]=geo3;
						}
					}
					
					// These three-vertex scratch arrays are refilled for each triangle of the
					// subobject.
					crds=new Vector3[3];
					nrms=new Vector3[3];
					txcs=new Vector2[3];
					for(int i=0;i<3;i++)
					{
						crds[i]=new Vector3();
						nrms[i]=new Vector3();
						txcs[i]=new Vector2();
					}
					for(int a=0;a<geo.SubObs[sind].ACnt;a++)
					{
						IGeometryNode geo2=multimat?geos[(int)geo.AllAreas[aind].MatInd]:geos[0];
						
						int ind;
						ind=(int)geo.AllAreas[aind].PInds[0];
						crds[0].x=geo.AllPoints[ind].Crd.x;
						crds[0].y=geo.AllPoints[ind].Crd.y;
						crds[0].z=geo.AllPoints[ind].Crd.z;
						txcs[0].x=geo.AllPoints[ind].UVCrd.x;
						txcs[0].y=geo.AllPoints[ind].UVCrd.y;
						int nrm=(int)geo.AllPoints[ind].NrmInd;
						// A vertex takes its point normal, unless the index is 65535 or bit 4 of
						// the point's reserved field is set. In that case it takes the area normal
						// from ANrms.
						if(nrm==65535 || (geo.AllPoints[ind].reserved & (1<<4))!=0)
						{//ANrm
							nrms[0].x=geo.ANrms[geo.AllAreas[aind].NrmInd].x;
							nrms[0].y=geo.ANrms[geo.AllAreas[aind].NrmInd].y;
							nrms[0].z=geo.ANrms[geo.AllAreas[aind].NrmInd].z;
						}
						else
						{//PNrm
							nrms[0].x=geo.PNrms[nrm].x;
							nrms[0].y=geo.PNrms[nrm].y;
							nrms[0].z=geo.PNrms[nrm].z;
						}
						
						ind=(int)geo.AllAreas[aind].PInds[1];
						crds[1].x=geo.AllPoints[ind].Crd.x;
						crds[1].y=geo.AllPoints[ind].Crd.y;
						crds[1].z=geo.AllPoints[ind].Crd.z;
						txcs[1].x=geo.AllPoints[ind].UVCrd.x;
						txcs[1].y=geo.AllPoints[ind].UVCrd.y;
						nrm=(int)geo.AllPoints[ind].NrmInd;
						if(nrm==65535 || (geo.AllPoints[ind].reserved & (1<<4))!=0)
						{//ANrm
							nrms[1].x=geo.ANrms[geo.AllAreas[aind].NrmInd].x;
							nrms[1].y=geo.ANrms[geo.AllAreas[aind].NrmInd].y;
							nrms[1].z=geo.ANrms[geo.AllAreas[aind].NrmInd].z;
						}
						else
						{//PNrm
							nrms[1].x=geo.PNrms[nrm].x;
							nrms[1].y=geo.PNrms[nrm].y;
							nrms[1].z=geo.PNrms[nrm].z;
						}
						
						ind=(int)geo.AllAreas[aind].PInds[2];
						crds[2].x=geo.AllPoints[ind].Crd.x;
						crds[2].y=geo.AllPoints[ind].Crd.y;
						crds[2].z=geo.AllPoints[ind].Crd.z;
						txcs[2].x=geo.AllPoints[ind].UVCrd.x;
						txcs[2].y=geo.AllPoints[ind].UVCrd.y;
						nrm=(int)geo.AllPoints[ind].NrmInd;
						if(nrm==65535 || (geo.AllPoints[ind].reserved & (1<<4))!=0)
						{//ANrm
							nrms[2].x=geo.ANrms[geo.AllAreas[aind].NrmInd].x;
							nrms[2].y=geo.ANrms[geo.AllAreas[aind].NrmInd].y;
							nrms[2].z=geo.ANrms[geo.AllAreas[aind].NrmInd].z;
						}
						else
						{//PNrm
							nrms[2].x=geo.PNrms[nrm].x;
							nrms[2].y=geo.PNrms[nrm].y;
							nrms[2].z=geo.PNrms[nrm].z;
						}
						
						// The area normal is the reference that decides each triangle's winding.
						Vector3 nrm0=new Vector3();
						nrm0.x=geo.ANrms[geo.AllAreas[aind].NrmInd].x;
						nrm0.y=geo.ANrms[geo.AllAreas[aind].NrmInd].y;
						nrm0.z=geo.ANrms[geo.AllAreas[aind].NrmInd].z;
						
						try
						{							 
							// The cross product of the normalized edges P01×P02 gives the face
							// direction. If it points against the area normal (dot < 0), vertices
							// 0 and 2 are swapped along with their normals and UVs. For example,
							// points (0,0,0), (1,0,0), (0,1,0) give (0,0,1), so an area normal of
							// (0,0,-1) triggers the swap.
							Vector3 nrm1=new Vector3();
							Vector3 P01=crds[1]-crds[0];
							Vector3 P02=crds[2]-crds[0];
							P01.Normalize();
							P02.Normalize();
							
							nrm1.x=P01.y*P02.z-P02.y*P01.z;
							nrm1.y=P01.z*P02.x-P02.z*P01.x;
							nrm1.z=P01.x*P02.y-P02.x*P01.y;
							if(Vector3.DotProduct(nrm1,nrm0)<0)
							{
								Vector3 crd=crds[0];
								crds[0]=crds[2];
								crds[2]=crd;
								crd=nrms[0];
								nrms[0]=nrms[2];
								nrms[2]=crd;
								Vector2 txc=txcs[0];
								txcs[0]=txcs[2];
								txcs[2]=txc;
							}
						}
						catch(Exception e)
						{
							// If the orientation test throws, the exception is logged at debug
							// level and the triangle is added in its current order.
							Logging.Log(this,"Load(Stream)",e,LoggingType.Debug);
						}
						
						// Each triangle is three AddVertex calls followed by one AddFace.
						geo2.AddVertex(crds[0],nrms[0],txcs[0]);
						geo2.AddVertex(crds[1],nrms[1],txcs[1]);
						geo2.AddVertex(crds[2],nrms[2],txcs[2]);
						geo2.AddFace();
						
						// Flag bit 0 marks a four-point area. The second triangle keeps slots 0
						// and 2 as left by the first triangle, possibly swapped, and puts the
						// fourth point into slot 1.
						if((geo.AllAreas[aind].Flags & (1<<0))!=0)
						{//MultiFace
							ind=(int)geo.AllAreas[aind].PInds[3];
							crds[1].x=geo.AllPoints[ind].Crd.x;
							crds[1].y=geo.AllPoints[ind].Crd.y;
							crds[1].z=geo.AllPoints[ind].Crd.z;
							txcs[1].x=geo.AllPoints[ind].UVCrd.x;
							txcs[1].y=geo.AllPoints[ind].UVCrd.y;
							nrm=(int)geo.AllPoints[ind].NrmInd;
							if(nrm==65535 || (geo.AllPoints[ind].reserved & (1<<4))!=0)
							{//ANrm
								nrms[1].x=geo.ANrms[geo.AllAreas[aind].NrmInd].x;
								nrms[1].y=geo.ANrms[geo.AllAreas[aind].NrmInd].y;
								nrms[1].z=geo.ANrms[geo.AllAreas[aind].NrmInd].z;
							}
							else
							{//PNrm
								nrms[1].x=geo.PNrms[nrm].x;
								nrms[1].y=geo.PNrms[nrm].y;
								nrms[1].z=geo.PNrms[nrm].z;
							}
							
							try
							{
								Vector3 nrm1=new Vector3();
								Vector3 P01=crds[1]-crds[0];
								Vector3 P02=crds[2]-crds[0];
								P01.Normalize();
								P02.Normalize();
								nrm1.x=P01.y*P02.z-P02.y*P01.z;
								nrm1.y=P01.z*P02.x-P02.z*P01.x;
								nrm1.z=P01.x*P02.y-P02.x*P01.y;
								if(Vector3.DotProduct(nrm1,nrm0)<0)
								{
									Vector3 crd=crds[0];
									crds[0]=crds[2];
									crds[2]=crd;
									crd=nrms[0];
									nrms[0]=nrms[2];
									nrms[2]=crd;
									Vector2 txc=txcs[0];
									txcs[0]=txcs[2];
									txcs[2]=txc;
								}
							}
							catch(Exception e)
							{
								Logging.Log(this,"Load(Stream)",e,LoggingType.Debug);
							}
							
							geo2.AddVertex(crds[0],nrms[0],txcs[0]);
							geo2.AddVertex(crds[1],nrms[1],txcs[1]);
							geo2.AddVertex(crds[2],nrms[2],txcs[2]);
							geo2.AddFace();
						}
						
						// aind advances once per area, so the next subobject continues from the
						// following area.
						aind++;
					}
				}
				#endregion
				// The result is null when the file has neither subobjects nor lamps.
				return objA;
			}
			catch
			{
				// On failure, the root built so far is disposed before null is returned.
				if(objA!=null)
					SceneManager.DisposeSceneNode(objA);
				return null;
			}
		}

		/// <summary>
		/// Returns null, in line with AsynchronousSupport reporting false.
		/// </summary>
		AsyncIoSink ISceneNodeLoader.AsyncLoad()
		{
			return null;
		}

		AsyncIoSink ISceneNodeLoader.AsyncLoad(AsyncIoData data)
		{
			return null;
		}
		#endregion
	}
}
