/*
 * Reads ACO/LMO object files into the scene graph and supplies preview data for them.
 * CreatePreviewInfo and Load(Stream) both parse the same 256-byte header. The preview then takes
 * an embedded image and a length-prefixed name from it. The loader instead seeks to the geometry
 * block and reads lamps, materials, texture names, subobjects, point normals, area normals, points
 * and areas, in that order, checking each array's size with EnsureRecords first. The records
 * become textures, materials, lights and geometry nodes created through SceneManager. Load(string)
 * opens the file, holds its directory in ap during the load and delegates to Load(Stream); most
 * failures return null instead of throwing.
 */
using System;
using System.Drawing;
using System.IO;
using System.Text;

using Torvolio.CyMath;
using Torvolio.CyGUI;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Files;
using Torvolio.CyVisu.Collections;
using static DoorDialogs.LightmapFormat;

namespace Torvolio.PlugIns.AcpLoader
{
	/// <summary>
	/// Loading is synchronous only: both AsyncLoad overloads return null and AsynchronousSupport
	/// reports false.
	/// </summary>
	public class AcoSceneNodeLoader : ISceneNodeLoader, ILoader, ILoaderPreviewProvider
	{

		/// <summary>
		/// The list with all supported file types.
		/// </summary>
		private readonly Torvolio.PrilaZo.IO.FileTypeDescriptionList ao = null;
		/// <summary>
		/// Holds the directory of the file while Load(string) runs; it is reset to "" on both the
		/// success and the failure path.
		/// </summary>
		private string ap = "";


		/// <summary>
		/// Registers a single file type description with two extensions, so SupportedFileTypes
		/// always holds exactly one entry, covering both .aco and .lmo.
		/// </summary>
		public AcoSceneNodeLoader()
		{
			ao = new FileTypeDescriptionList(1);
			ao.Add(new FileTypeDescription(ResourceHelper.GetString("strAcoDefaultDescription"), GroupDefType.Group));
			ao[0].Extensions[0] = ".aco";
			ao[0].Extensions[1] = ".lmo";
		}


		string ILoader.Name => "ACO/LMO Object Loader";


		FileTypeDescriptionList ILoader.SupportedFileTypes => ao;


		#region ILoaderPreviewProvider Members

		/// <summary>
		/// Returns null when the file is missing or when any read fails, including an image offset
		/// that points past the end of the file. The description is always empty.
		/// </summary>
		public PreviewInfo CreatePreviewInfo(string file)
		{
			if (File.Exists(file) == false)
				return null;

			string title = string.Empty;
			string description = string.Empty;
			Bitmap image = null;
			Stream st = null;

			try
			{
				// The stream is closed explicitly on success and in the catch, because no using
				// block owns it.
				st = new FileStream(file, FileMode.Open, FileAccess.Read, FileShare.Read);
				Encoding enc = Encoding.Default;
				BinaryReader reader = new BinaryReader(st, enc);

				// Header layout is 24 + 64 + 4 + 4 + 16 + 4 + 4 + 100 + 36 = 256 bytes; it must
				// match the field order read in Load(Stream).
				LM_R_HEAD_TYP head = new LM_R_HEAD_TYP();
				head.Id = reader.ReadBytes(24);
				head.Extensions = reader.ReadBytes(64);
				head.FileLen = reader.ReadUInt32();
				head.Info.Flags = reader.ReadUInt32();
				head.Info.dx = reader.ReadSingle();
				head.Info.dy = reader.ReadSingle();
				head.Info.dz = reader.ReadSingle();
				head.Info.DefaultZ = reader.ReadSingle();
				head.Info.NoOfAreas = reader.ReadUInt32();
				head.Info.BytesNeedForTexNames = reader.ReadUInt32();
				head.Info.ObjName = reader.ReadBytes(100);
				head.GeoOfs = reader.ReadUInt32();
				head.GeoLen = reader.ReadUInt32();
				head.GeoChkSum = reader.ReadUInt32();
				head.PixOfs = reader.ReadUInt32();
				head.PixLen = reader.ReadUInt32();
				head.PixChkSum = reader.ReadUInt32();
				head.LinOfs = reader.ReadUInt32();
				head.LinLen = reader.ReadUInt32();
				head.LinChkSum = reader.ReadUInt32();

				// PixOfs is taken from the start of the file here, while Load(Stream) adds GeoOfs
				// to the stream position where the header began. The range check throws, which the
				// catch turns into a null result.
				if (head.PixOfs > 0 && head.PixLen > 0)
				{
					if ((long)head.PixOfs + (long)head.PixLen > st.Length)
						throw new InvalidDataException();
					st.Seek((long)head.PixOfs, SeekOrigin.Begin);
					image = new Bitmap(new MemoryStream(reader.ReadBytes((int)head.PixLen), 0, (int)head.PixLen, false, true));
				}
				st.Close();

				StringBuilder sb = new StringBuilder();
				// Here the first name byte is a length: ObjName[0] = 5 takes bytes 1 to 5. A
				// length above 99 indexes past the 100-byte array, and the catch returns null.
				for (int i = 1; i <= head.Info.ObjName[0]; ++i)
					sb.Append((char)head.Info.ObjName[i]);
				title = sb.ToString();
			}
			catch
			{
				if (st != null)
					st.Close();
				return null;
			}

			return new PreviewInfo(title, description, image);
		}

		#endregion

		#region ISceneNodeLoader Members

		bool ISceneNodeLoader.AsynchronousSupport
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Any exception, including one from opening the file, is swallowed and turns into a null
		/// result. The stream is closed in both paths.
		/// </summary>
		ISceneNode ISceneNodeLoader.Load(string fileName)
		{
			if (File.Exists(fileName) == false)
				return null;

			Stream st = null;

			try
			{
				ap = Path.GetDirectoryName(fileName);
				st = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read);
				// The Stream overload is an explicit interface member, so it is reached through a
				// cast to ISceneNodeLoader.
				ISceneNode node = ((ISceneNodeLoader)this).Load(st);
				st.Close();
				ap = "";
				return node;
			}
			catch
			{
				if (st != null)
					st.Close();
				ap = "";
				return null;
			}
		}

		/// <summary>
		/// The caller owns inStream: this method neither closes nor disposes it. Reading starts at
		/// the current position, so the header may sit inside a larger stream.
		/// </summary>
		ISceneNode ISceneNodeLoader.Load(Stream inStream)
		{
			ISceneNode snRoot = null;

			// Thrown before the try block, so a null stream reaches the caller. Every later
			// failure instead disposes any partly built root and returns null.
			if (inStream == null)
				throw new BaseArgumentNullException("inStream");

			try
			{
				Encoding enc = Encoding.Default;
				BinaryReader reader = new BinaryReader(inStream, enc);

				// Saved so that GeoOfs, which is relative to the header start, can be turned into
				// an absolute seek position.
				long curPos = inStream.Position;
				LM_R_HEAD_TYP head = new LM_R_HEAD_TYP();
				head.Id = reader.ReadBytes(24);
				head.Extensions = reader.ReadBytes(64);
				head.FileLen = reader.ReadUInt32();
				head.Info.Flags = reader.ReadUInt32();
				head.Info.dx = reader.ReadSingle();
				head.Info.dy = reader.ReadSingle();
				head.Info.dz = reader.ReadSingle();
				head.Info.DefaultZ = reader.ReadSingle();
				head.Info.NoOfAreas = reader.ReadUInt32();
				head.Info.BytesNeedForTexNames = reader.ReadUInt32();
				head.Info.ObjName = reader.ReadBytes(100);
				head.GeoOfs = reader.ReadUInt32();
				head.GeoLen = reader.ReadUInt32();
				head.GeoChkSum = reader.ReadUInt32();
				head.PixOfs = reader.ReadUInt32();
				head.PixLen = reader.ReadUInt32();
				head.PixChkSum = reader.ReadUInt32();
				head.LinOfs = reader.ReadUInt32();
				head.LinLen = reader.ReadUInt32();
				head.LinChkSum = reader.ReadUInt32();

				// This name reading differs from the preview: it starts at index 1 and stops at
				// the first zero byte or at index 99. An empty result falls back to a resource
				// string.
				string sObjName = "";
				int j;

				for (j = 1; j < 100; ++j)
				{
					if (head.Info.ObjName[j] == 0)
						break;
					sObjName += (char)head.Info.ObjName[j];
				}
				if (sObjName == "")
					sObjName = ResourceHelper.GetString("strAcoDefaultObjectName");

				inStream.Seek(((long)curPos) + ((long)head.GeoOfs), SeekOrigin.Begin);
				ACO_FILE file = new ACO_FILE();

				// The geometry block starts with eight counts; each later array is read only when
				// its count is positive and is otherwise left null.
				file.LampCnt = reader.ReadUInt32();
				file.MatCnt = reader.ReadUInt32();
				file.TexCnt = reader.ReadUInt32();
				file.SubobjCnt = reader.ReadUInt32();
				file.PNrmCnt = reader.ReadUInt32();
				file.ANrmCnt = reader.ReadUInt32();
				file.AllPCnt = reader.ReadUInt32();
				file.AllACnt = reader.ReadUInt32();
				// Skips the 32 bytes that follow the counts, so the lamp records start right after
				// them.
				reader.ReadBytes(32);

				file.Lamps = null;
				if (file.LampCnt > 0)
				{
					// Lamp records are 6 floats plus 2 uints, 32 bytes each. EnsureRecords throws
					// when the remaining stream is too short, and the outer catch then returns
					// null.
					EnsureRecords(inStream, file.LampCnt, 32);
					file.Lamps = new LM_R_LAMP_TYP[file.LampCnt];


					for (int il = 0; il < file.LampCnt; ++il)
					{
						file.Lamps[il].Col.r = reader.ReadSingle();
						file.Lamps[il].Col.g = reader.ReadSingle();
						file.Lamps[il].Col.b = reader.ReadSingle();
						file.Lamps[il].Pos.x = reader.ReadSingle();
						file.Lamps[il].Pos.y = reader.ReadSingle();
						file.Lamps[il].Pos.z = reader.ReadSingle();
						file.Lamps[il].Resvd1 = reader.ReadUInt32();
						file.Lamps[il].Resvd2 = reader.ReadUInt32();
					}// for il
				}// if (file.LampCnt > 0)

				file.Mats = null;
				if (file.MatCnt > 0)
				{
					// Material records are 11 floats plus 5 uints, 64 bytes each.
					EnsureRecords(inStream, file.MatCnt, 64);
					file.Mats = new MaterialRecord[file.MatCnt];

					for (int im = 0; im < file.MatCnt; ++im)
					{
						file.Mats[im].Od.r = reader.ReadSingle();
						file.Mats[im].Od.g = reader.ReadSingle();
						file.Mats[im].Od.b = reader.ReadSingle();
						file.Mats[im].Os.r = reader.ReadSingle();
						file.Mats[im].Os.g = reader.ReadSingle();
						file.Mats[im].Os.b = reader.ReadSingle();
						file.Mats[im].Alf = reader.ReadSingle();
						file.Mats[im].Ka = reader.ReadSingle();
						file.Mats[im].Kd = reader.ReadSingle();
						file.Mats[im].Ks = reader.ReadSingle();
						file.Mats[im].Oe = reader.ReadSingle();
						file.Mats[im].TexInd = reader.ReadUInt32();
						file.Mats[im].Flags = reader.ReadUInt32();
						file.Mats[im].reserved1 = reader.ReadUInt32();
						file.Mats[im].reserved2 = reader.ReadUInt32();
						file.Mats[im].reserved3 = reader.ReadUInt32();
					} // for im
				} // if (file.MatCnt > 0)

				file.Texs = null;
				if (file.TexCnt > 0)
				{
					// Each texture name occupies a fixed 256-byte slot, which is always consumed
					// in full whatever the name length.
					EnsureRecords(inStream, file.TexCnt, 256);
					file.Texs = new string[file.TexCnt];

					for (int it = 0; it < file.TexCnt; ++it)
					{
						file.Texs[it] = "";

						byte b;

						// Byte 0 of the slot is never copied, and neither are bytes below 32. A
						// '>' byte discards what was collected so far and restarts the name with
						// "*\\".
						for (int iz = 0; iz < 256; ++iz)
						{
							b = reader.ReadByte();
							if (b == 62)
							{ // '>' char
								file.Texs[it] = string.Empty;
								file.Texs[it] += "*\\";
							}
							else if (b != 0 && b >= 32 && iz > 0 && ((char)b) != 0)
							{
								file.Texs[it] += (char)b;
							}
						} // for iz
					} // for it
				} // if (file.TexCnt > 0)

				file.SubObs = null;
				if (file.SubobjCnt > 0)
				{
					// Running totals of points and areas seen so far; they become each subobject's
					// start offsets.
					uint oPoints = 0, oAreas = 0;
					// Subobject records are 6 floats plus 4 four-byte values, 40 bytes each.
					EnsureRecords(inStream, file.SubobjCnt, 40);
					file.SubObs = new LM_R_SUBOB_TYP[file.SubobjCnt];

					for (int iso = 0; iso < file.SubobjCnt; ++iso)
					{
						file.SubObs[iso].BBoxMin.x = reader.ReadSingle();
						file.SubObs[iso].BBoxMin.y = reader.ReadSingle();
						file.SubObs[iso].BBoxMin.z = reader.ReadSingle();
						file.SubObs[iso].BBoxMax.x = reader.ReadSingle();
						file.SubObs[iso].BBoxMax.y = reader.ReadSingle();
						file.SubObs[iso].BBoxMax.z = reader.ReadSingle();
						file.SubObs[iso].PCnt = reader.ReadUInt32();

						// A negative area count is stored as its absolute value, so later loops
						// over ACnt always see a non-negative count.
						file.SubObs[iso].ACnt = reader.ReadInt32();

						if (file.SubObs[iso].ACnt < 0)
							file.SubObs[iso].ACnt = -file.SubObs[iso].ACnt;
						file.SubObs[iso].Points = reader.ReadUInt32();
						file.SubObs[iso].Areas = reader.ReadUInt32();

						// The stored offsets are read only to advance the stream. They are
						// replaced by running sums: with PCnt 10 then 5, Points becomes 0 then 10.
						file.SubObs[iso].Points = oPoints;
						file.SubObs[iso].Areas = oAreas;

						oPoints += file.SubObs[iso].PCnt;
						oAreas += (uint)file.SubObs[iso].ACnt;
					} // for iso
				} // if (file.SubobjCnt > 0)

				file.PNrms = null;
				if (file.PNrmCnt > 0)
				{
					EnsureRecords(inStream, file.PNrmCnt, 12);
					file.PNrms = new Vector3Record[file.PNrmCnt];

					for (int ipn = 0; ipn < file.PNrmCnt; ++ipn)
					{
						file.PNrms[ipn].x = reader.ReadSingle();
						file.PNrms[ipn].y = reader.ReadSingle();
						file.PNrms[ipn].z = reader.ReadSingle();
					} // for ipn
				} // if (file.PNrmCnt > 0)

				file.ANrms = null;
				if (file.ANrmCnt > 0)
				{
					EnsureRecords(inStream, file.ANrmCnt, 12);
					file.ANrms = new Vector3Record[file.ANrmCnt];

					for (int ian = 0; ian < file.ANrmCnt; ++ian)
					{
						file.ANrms[ian].x = reader.ReadSingle();
						file.ANrms[ian].y = reader.ReadSingle();
						file.ANrms[ian].z = reader.ReadSingle();
					} // for ian
				} // if (file.ANrmCnt > 0)

				file.AllPoints = null;
				if (file.AllPCnt > 0)
				{
					// With 16-bit indices a point record is 12 + 8 + 2 + 2 = 24 bytes, the size
					// checked here.
					EnsureRecords(inStream, file.AllPCnt, 24);
					file.AllPoints = new LM_R_POINT_TYP[file.AllPCnt];

					for (int ip = 0; ip < file.AllPCnt; ++ip)
					{
						file.AllPoints[ip].Crd.x = reader.ReadSingle();
						file.AllPoints[ip].Crd.y = reader.ReadSingle();
						file.AllPoints[ip].Crd.z = reader.ReadSingle();

						file.AllPoints[ip].UVCrd.x = reader.ReadSingle();
						file.AllPoints[ip].UVCrd.y = reader.ReadSingle();

						// The index width depends on the total count: above 0xFFFE points, the
						// normal index takes 4 bytes, otherwise 2.
						if (file.AllPCnt > 0xFFFE)
							file.AllPoints[ip].NrmInd = (uint)reader.ReadUInt32();
						else
							file.AllPoints[ip].NrmInd = (ushort)reader.ReadUInt16();

						file.AllPoints[ip].reserved = (ushort)reader.ReadUInt16();
					} // for ip
				} // if (file.AllPCnt > 0)

				file.AllAreas = null;
				if (file.AllACnt > 0)
				{
					// With 16-bit indices an area record is 4 + 16 + 2 + 2 + 2 + 2 = 28 bytes, the
					// size checked here.
					EnsureRecords(inStream, file.AllACnt, 28);
					file.AllAreas = new LM_R_AREA_TYP[file.AllACnt];

					for (int iar = 0; iar < file.AllACnt; ++iar)
					{
						file.AllAreas[iar].d = reader.ReadSingle();
						file.AllAreas[iar].PInds = new uint[4];
						file.AllAreas[iar].NInds = new uint[4];

						// The area count picks the layout: above 0xFFFE areas, point indices,
						// normal indices and NrmInd take 4 bytes each, while Flags stays 2 bytes.
						if (file.AllACnt > 0xFFFE)
						{
							file.AllAreas[iar].PInds[0] = (uint)reader.ReadUInt32();
							file.AllAreas[iar].PInds[1] = (uint)reader.ReadUInt32();
							file.AllAreas[iar].PInds[2] = (uint)reader.ReadUInt32();
							file.AllAreas[iar].PInds[3] = (uint)reader.ReadUInt32();
							file.AllAreas[iar].NInds[0] = (uint)reader.ReadUInt32();
							file.AllAreas[iar].NInds[1] = (uint)reader.ReadUInt32();
							file.AllAreas[iar].NInds[2] = (uint)reader.ReadUInt32();
							file.AllAreas[iar].NInds[3] = (uint)reader.ReadUInt32();


							file.AllAreas[iar].Flags = (ushort)reader.ReadUInt16();
							file.AllAreas[iar].NrmInd = (uint)reader.ReadUInt32();
						}
						else
						{
							file.AllAreas[iar].PInds[0] = (ushort)reader.ReadUInt16();
							file.AllAreas[iar].PInds[1] = (ushort)reader.ReadUInt16();
							file.AllAreas[iar].PInds[2] = (ushort)reader.ReadUInt16();
							file.AllAreas[iar].PInds[3] = (ushort)reader.ReadUInt16();
							file.AllAreas[iar].NInds[0] = (ushort)reader.ReadUInt16();
							file.AllAreas[iar].NInds[1] = (ushort)reader.ReadUInt16();
							file.AllAreas[iar].NInds[2] = (ushort)reader.ReadUInt16();
							file.AllAreas[iar].NInds[3] = (ushort)reader.ReadUInt16();
							file.AllAreas[iar].Flags = (ushort)reader.ReadUInt16();
							file.AllAreas[iar].NrmInd = (ushort)reader.ReadUInt16();
						}

						file.AllAreas[iar].MatInd = (ushort)reader.ReadUInt16();
						file.AllAreas[iar].TexInd = (ushort)reader.ReadUInt16();

					} // for iar
				} // if (file.AllACnt > 0)

				// A group root is made only when there is more than one subobject or lamp
				// together. Otherwise the single subobject or lamp node itself becomes the root.
				if (file.SubobjCnt + file.LampCnt > 1)
				{
					snRoot = SceneManager.CreateGroupNode();
					if (snRoot == null)
						return null;
					snRoot.Name = sObjName;
					snRoot.DefaultZ = head.Info.DefaultZ;
				}
				else
					snRoot = null;

				// cygTexs runs parallel to Texs. An existing texture of the same name is reused;
				// otherwise a load is tried, and a failed load leaves a null slot instead of
				// aborting.
				if (file.Texs != null)
				{
					file.cygTexs = new ITexture[file.TexCnt];
					for (int itxt = 0; itxt < file.TexCnt; ++itxt)
					{
						file.cygTexs[itxt] = SceneManager.FindTexture(file.Texs[itxt]);
						if (file.cygTexs[itxt] == null)
						{
							try
							{
								file.cygTexs[itxt] = SceneManager.LoadTexture(file.Texs[itxt]);
							}
							catch
							{
								file.cygTexs[itxt] = null;
							}
						}
					} // for itxt
				}// if (file.Texs != null)
				else
					file.cygTexs = null;


				// The list index equals the material record index, which is how an area's MatInd
				// selects a material later. Without material records the list holds only the
				// default material.
				MaterialList materials = new MaterialList();
				if (file.Mats != null)
				{
					for (int im = 0; im < file.MatCnt; ++im)
					{
						// Names like "Material#0@Chair" let a second load of the same object find
						// and update the existing material instead of creating a duplicate.
						string sMat = "Material#" + im.ToString() + "@" + sObjName;
						IMaterial mat = SceneManager.FindMaterial(sMat);
						if (mat == null)
						{
							mat = SceneManager.CreateBaseMaterial();
							mat.Name = sMat;
						}

						// The divisor is the sum of the three factors, but never below 1. Ka 0.2,
						// Kd 0.8, Ks 0.5 give 1.5, so diffuse is 0.533 and specular 0.333. A sum
						// of 0.6 leaves Kd and Ks unchanged.
						float fIntensities = file.Mats[im].Ka + file.Mats[im].Kd + file.Mats[im].Ks;
						if (fIntensities < 1.0f) fIntensities = 1.0f;

						mat.BaseColor = new CyVisu.Color4(file.Mats[im].Od.r, file.Mats[im].Od.g, file.Mats[im].Od.b, 0);
						mat.SpecularColor = new CyVisu.Color4(file.Mats[im].Os.r, file.Mats[im].Os.g, file.Mats[im].Os.b, 0);
						mat.EmissiveColor = new CyVisu.Color4(file.Mats[im].Od.r, file.Mats[im].Od.g, file.Mats[im].Od.b, 0);
						mat.Transparency = file.Mats[im].Alf;
						mat.DiffuseIntensity = file.Mats[im].Kd / fIntensities;
						mat.SpecularIntensity = file.Mats[im].Ks / fIntensities;
						// Scales the exponent by 128, so Oe = 64 gives a shininess of 0.5.
						mat.Shininess = file.Mats[im].Oe / 128;

						//#define LM_R_MF_TEX_MODU                       0x08
						if ((file.Mats[im].Flags & 0x08) != 0)
							mat.TextureModulation = true;

						//#define LM_R_MF_2_SIDED                        0x10
						if ((file.Mats[im].Flags & 0x10) != 0)
							mat.TwoSided = true;

						//#define LM_R_MF_LUMINOUS                       0x04
						if ((file.Mats[im].Flags & 0x04) != 0)
							mat.EmissiveIntensity = 1.0;

						//#define LM_R_MF_ALLOW_REFLECTION               0x40
						if ((file.Mats[im].Flags & 0x40) != 0)
							mat.IsReflective = true;

						// A texture is attached only when flag 0x01 is set and TexInd is inside
						// the texture table. A slot whose texture failed to load leaves the
						// material untextured, and the reflection-map flag is then ignored.
						if ((file.Mats[im].Flags & 0x01) != 0 && file.Mats[im].TexInd >= 0 && file.Mats[im].TexInd < file.TexCnt && file.Texs != null)
						{
							ITexture tex = file.cygTexs[file.Mats[im].TexInd];
							if (tex != null)
							{
								mat.BaseTexture = tex;

								//#define LM_R_MF_REFLECTION_MAP                 0x20
								if ((file.Mats[im].Flags & 0x20) != 0)
								{
									mat.IsReflective = true;
									mat.ReflectionMap = true;
								}
							}
						}

						materials.Add(mat);
					} // for im
				} // if (file.Mats != null)
				else
				{
					materials.Add(SceneManager.DefaultMaterial);
				}

				if (file.Lamps != null)
				{
					for (int il = 0; il < file.LampCnt; ++il)
					{
						string sLamp = "Light#" + il.ToString() + "@" + sObjName;
						// Reuses a node named "Light#n@object" if one exists. If that node is not
						// a light, the cast throws and the load returns null.
						ILightNode light = (ILightNode)SceneManager.FindSceneNode(sLamp);

						if (light == null)
						{
							light = SceneManager.CreatePositionalLight();
						}

						light.Name = sLamp;

						light.Position = new Vector3(file.Lamps[il].Pos.x, file.Lamps[il].Pos.y, file.Lamps[il].Pos.z);
						light.LightColor = new CyVisu.Color4(file.Lamps[il].Col.r, file.Lamps[il].Col.g, file.Lamps[il].Col.b, 0);
						light.Intensity = 1.0;
						light.Enabled = true;
						// With no group root, the first lamp becomes the root, and later nodes are
						// parented to it.
						light.Parent = snRoot;
						if (snRoot == null)
							snRoot = light;
					}// for il
				}// if (file.Lamps != null)

				// Walks the flat area array across all subobjects. Subobject n therefore owns the
				// ACnt areas that directly follow those of subobject n-1.
				int iax = 0;

				for (int iso = 0; iso < file.SubobjCnt; ++iso)
				{
					// Check for multimaterials
					bool bMultipleMaterials = false;
					// Compares every area of the subobject with the material of its first area.
					// One difference is enough to split the subobject into one geometry node per
					// material.
					uint mInd = file.AllAreas[iax].MatInd;
					for (j = 0; j < file.SubObs[iso].ACnt; ++j)
					{
						if (file.AllAreas[iax + j].MatInd != mInd)
						{
							bMultipleMaterials = true;
							break;
						}
					}

					// One slot per material index, or a single slot when the file has no
					// materials, so that MatInd can index the array directly.
					IGeometryNode[] geonodes;
					if (file.MatCnt == 0)
						geonodes = new IGeometryNode[1];
					else
						geonodes = new IGeometryNode[file.MatCnt];

					if (bMultipleMaterials)
					{
						IGroupNode gNode = SceneManager.CreateGroupNode();
						gNode.Parent = snRoot;
						if (snRoot == null)
						{
							gNode.Name = sObjName;
							gNode.DefaultZ = head.Info.DefaultZ;
							snRoot = gNode;
						}
						else
						{
							gNode.Name = string.Format("{0} (Subobject # {1} )", snRoot.Name, iso);
						}

						for (int iaxj = 0; iaxj < file.SubObs[iso].ACnt; ++iaxj)
						{
							// An out-of-range MatInd is rewritten to 0 in the area record, so the
							// triangle loop below sends that area to slot 0.
							int interim = (int)file.AllAreas[iax + iaxj].MatInd;
							if (interim < 0 || interim >= materials.Count)
							{
								interim = 0;
								file.AllAreas[iax + iaxj].MatInd = 0;
								if (materials.Count == 0)
									materials.Add(SceneManager.CreateBaseMaterial());
							}

							// Geometry nodes are created lazily, only for material indices that
							// actually occur in this subobject, and named "root (Subobject #
							// iso.index )".
							if (geonodes[interim] == null)
							{
								geonodes[interim] = SceneManager.CreateGeometryNode();
								geonodes[interim].Name = string.Format("{0} (Subobject # {1}.{2} )", snRoot.Name, iso, interim);
								geonodes[interim].Parent = gNode;

								if (interim < materials.Count)
									geonodes[interim].Material = materials[interim];
								else
								{
									file.AllAreas[iax + iaxj].MatInd = 0;
									geonodes[0].Material = SceneManager.DefaultMaterial;
								}
							}
						} // for iaxj
					} // if (bMultipleMaterials)
					else
					{
						IGeometryNode gNode = SceneManager.CreateGeometryNode();
						gNode.Parent = snRoot;
						if (snRoot == null)
						{
							gNode.Name = sObjName;
							gNode.DefaultZ = head.Info.DefaultZ;
							snRoot = gNode;
						}
						else
						{
							gNode.Name = string.Format("{0} (Subobject # {1} )", snRoot.Name, iso);
						}

						if ((long)file.AllAreas[iax].MatInd < materials.Count)
							gNode.Material = materials[(int)file.AllAreas[iax].MatInd];
						else
							gNode.Material = SceneManager.DefaultMaterial;

						// With a single material, every slot points at the same node, so any
						// MatInd below the slot count maps to it.
						for (int j2 = 0; j2 < geonodes.Length; ++j2)
							geonodes[j2] = gNode;
					} // else if (bMultipleMaterials)

					Vector3[] ta = new Vector3[3];
					Vector3[] tn = new Vector3[3];
					Vector2[] tt = new Vector2[3];

					for (j = 0; j < 3; ++j)
					{
						ta[j] = new Vector3();
						tn[j] = new Vector3();
						tt[j] = new Vector2();
					}

					for (int iar = 0; iar < file.SubObs[iso].ACnt; ++iar, ++iax)
					{
						// An index beyond the slot count falls back to slot 0.
						IGeometryNode geonode = geonodes[file.AllAreas[iax].MatInd < geonodes.Length ? file.AllAreas[iax].MatInd : 0];

						int a1 = (int)file.AllAreas[iax].PInds[0];
						int a2 = (int)file.AllAreas[iax].PInds[1];
						int a3 = (int)file.AllAreas[iax].PInds[2];

						ta[0].x = file.AllPoints[a1].Crd.x;
						ta[0].y = file.AllPoints[a1].Crd.y;
						ta[0].z = file.AllPoints[a1].Crd.z;
						tt[0].x = file.AllPoints[a1].UVCrd.x;
						tt[0].y = file.AllPoints[a1].UVCrd.y;

						// A vertex uses the area normal instead of its own point normal when its
						// index is 0xFFFF or bit 0x10 of its reserved field is set.
						int iInd = (int)file.AllPoints[a1].NrmInd;
						if (iInd == 0xFFFF || (file.AllPoints[a1].reserved & 0x10) != 0)
						{
							tn[0].x = file.ANrms[file.AllAreas[iax].NrmInd].x;
							tn[0].y = file.ANrms[file.AllAreas[iax].NrmInd].y;
							tn[0].z = file.ANrms[file.AllAreas[iax].NrmInd].z;
						}
						else
						{
							tn[0].x = file.PNrms[iInd].x;
							tn[0].y = file.PNrms[iInd].y;
							tn[0].z = file.PNrms[iInd].z;
						}

						ta[1].x = file.AllPoints[a2].Crd.x;
						ta[1].y = file.AllPoints[a2].Crd.y;
						ta[1].z = file.AllPoints[a2].Crd.z;
						tt[1].x = file.AllPoints[a2].UVCrd.x;
						tt[1].y = file.AllPoints[a2].UVCrd.y;
						iInd = (int)file.AllPoints[a2].NrmInd;
						if (iInd == 0xFFFF || (file.AllPoints[a2].reserved & 0x10) != 0)
						{
							tn[1].x = file.ANrms[file.AllAreas[iax].NrmInd].x;
							tn[1].y = file.ANrms[file.AllAreas[iax].NrmInd].y;
							tn[1].z = file.ANrms[file.AllAreas[iax].NrmInd].z;
						}
						else
						{
							tn[1].x = file.PNrms[iInd].x;
							tn[1].y = file.PNrms[iInd].y;
							tn[1].z = file.PNrms[iInd].z;
						}

						ta[2].x = file.AllPoints[a3].Crd.x;
						ta[2].y = file.AllPoints[a3].Crd.y;
						ta[2].z = file.AllPoints[a3].Crd.z;
						tt[2].x = file.AllPoints[a3].UVCrd.x;
						tt[2].y = file.AllPoints[a3].UVCrd.y;
						iInd = (int)file.AllPoints[a3].NrmInd;
						if (iInd == 0xFFFF || (file.AllPoints[a3].reserved & 0x10) != 0)
						{
							tn[2].x = file.ANrms[file.AllAreas[iax].NrmInd].x;
							tn[2].y = file.ANrms[file.AllAreas[iax].NrmInd].y;
							tn[2].z = file.ANrms[file.AllAreas[iax].NrmInd].z;
						}
						else
						{
							tn[2].x = file.PNrms[iInd].x;
							tn[2].y = file.PNrms[iInd].y;
							tn[2].z = file.PNrms[iInd].z;
						}

						// The stored area normal serves as the reference direction for the winding
						// check of both triangles of this area.
						Vector3 n1 = new Vector3();
						n1.x = file.ANrms[file.AllAreas[iax].NrmInd].x;
						n1.y = file.ANrms[file.AllAreas[iax].NrmInd].y;
						n1.z = file.ANrms[file.AllAreas[iax].NrmInd].z;

						try
						{
							// check method (Linksregelung?)
							Vector3 n2 = new Vector3();
							// The cross product of the normalized edges from vertex 0 gives the
							// face direction implied by the current vertex order.
							Vector3 v1 = ta[1] - ta[0];
							Vector3 v2 = ta[2] - ta[0];
							v1.Normalize();
							v2.Normalize();
							n2.x = (v1.y * v2.z) - (v2.y * v1.z);
							n2.y = (v1.z * v2.x) - (v2.z * v1.x);
							n2.z = (v1.x * v2.y) - (v2.x * v1.y);
							// When that direction opposes the stored area normal, vertices 0 and 2
							// are swapped together with their normals and UVs, which reverses the
							// winding to match.
							if (Vector3.DotProduct(n2, n1) < 0)
							{
								Vector3 h = ta[0];
								ta[0] = ta[2];
								ta[2] = h;

								h = tn[0];
								tn[0] = tn[2];
								tn[2] = h;

								Vector2 hh = tt[0];
								tt[0] = tt[2];
								tt[2] = hh;
							}
						}
						catch (Exception exx)
						{
							Logging.Log(this, "Load(Stream)", exx, LoggingType.Warning);
						}

						geonode.AddVertex(ta[0], tn[0], tt[0]);
						geonode.AddVertex(ta[1], tn[1], tt[1]);
						geonode.AddVertex(ta[2], tn[2], tt[2]);
						geonode.AddFace();

						// Flag 0x01 marks a quad. The second triangle reuses the current slots 0
						// and 2, which may already be swapped, and puts point 3 in slot 1.
						if ((file.AllAreas[iax].Flags & 0x01) != 0)
						{ // 4th point is used
							a2 = (int)file.AllAreas[iax].PInds[3];

							ta[1].x = file.AllPoints[a2].Crd.x;
							ta[1].y = file.AllPoints[a2].Crd.y;
							ta[1].z = file.AllPoints[a2].Crd.z;
							tt[1].x = file.AllPoints[a2].UVCrd.x;
							tt[1].y = file.AllPoints[a2].UVCrd.y;

							iInd = (int)file.AllPoints[a2].NrmInd;
							if (iInd == 0xFFFF || (file.AllPoints[a2].reserved & 0x10) != 0)
							{
								tn[1].x = file.ANrms[file.AllAreas[iax].NrmInd].x;
								tn[1].y = file.ANrms[file.AllAreas[iax].NrmInd].y;
								tn[1].z = file.ANrms[file.AllAreas[iax].NrmInd].z;
							}
							else
							{
								tn[1].x = file.PNrms[iInd].x;
								tn[1].y = file.PNrms[iInd].y;
								tn[1].z = file.PNrms[iInd].z;
							}

							try
							{
								// check method (Linksregelung?)
								Vector3 n2 = new Vector3();
								Vector3 v1 = ta[1] - ta[0];
								Vector3 v2 = ta[2] - ta[0];
								v1.Normalize();
								v2.Normalize();
								n2.x = (v1.y * v2.z) - (v2.y * v1.z);
								n2.y = (v1.z * v2.x) - (v2.z * v1.x);
								n2.z = (v1.x * v2.y) - (v2.x * v1.y);
								if (Vector3.DotProduct(n2, n1) < 0)
								{
									Vector3 h = ta[0];
									ta[0] = ta[2];
									ta[2] = h;

									h = tn[0];
									tn[0] = tn[2];
									tn[2] = h;

									Vector2 hh = tt[0];
									tt[0] = tt[2];
									tt[2] = hh;
								}
							}
							catch (Exception exx)
							{
								Logging.Log(this, "Load(Stream)", exx, LoggingType.Warning);
							}

							geonode.AddVertex(ta[0], tn[0], tt[0]);
							geonode.AddVertex(ta[1], tn[1], tt[1]);
							geonode.AddVertex(ta[2], tn[2], tt[2]);
							geonode.AddFace();
						}
					} // for iar
				} // for iso



				// The root is a group node, the single lamp or the single subobject node. For a
				// file with no lamps and no subobjects it stays null.
				return snRoot;
			}
			catch
			{
				// Disposes whatever root was built so that a failed load leaves no partial nodes
				// under that root.
				if (snRoot != null)
					SceneManager.DisposeSceneNode(snRoot);
				return null;
			}
		}

		AsyncIoSink ISceneNodeLoader.AsyncLoad()
		{
			return null;
		}

		/// <summary>
		/// Throws when count records of recordSize bytes do not fit in the bytes left after the
		/// current position. Example: 3 lamps × 32 bytes need 96 remaining bytes. The long
		/// multiplication keeps large uint counts from overflowing.
		/// </summary>
		private static void EnsureRecords(Stream stream, uint count, int recordSize)
		{
			if ((long)count * recordSize > stream.Length - stream.Position)
				throw new InvalidDataException();
		}

		/// <summary>
		/// Asynchronous loading is not provided, so this overload also returns null.
		/// </summary>
		AsyncIoSink ISceneNodeLoader.AsyncLoad(AsyncIoData data)
		{
			return null;
		}

		#endregion
	}

}
