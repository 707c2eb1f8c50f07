/*
 * Converts scene content to tagged binary chunks and back: a geometry header, per-node geometry
 * with deflated triangle data, snap points, lights, materials, textures and a serialized info
 * record. Create methods open a chunk writer, write fields in a fixed order, and patch UInt16
 * placeholders with sizes or offsets after a node's own WriteChunk output. On an exception most of
 * them close and dispose the partial chunk and return null. Decode methods read the same order
 * back, create objects through SceneManager, and report the file-internal GUIDs of parents,
 * materials, textures and names through out parameters instead of resolving them. Geometry stores
 * 16-bit quantized normals and back-references to vertices and texture coordinates already
 * written.
 */
using System;
using System.IO;
using System.Text;

using ICSharpCode.SharpZipLib.Zip.Compression;
using ICSharpCode.SharpZipLib.Zip.Compression.Streams;

using Torvolio.PrilaZo;

using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Serialization;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;

using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.SceneGraph;


namespace Torvolio.CyVisu.Files {


	/// <summary>
	/// Provides static methods for writing and reading CyVisu graphics files (cyg files) 
	/// for storing and retrieval of geometry scenes.
	/// </summary>
	public class CygFile {

		// Drop-Modus
		internal const UInt32 DropFixed					= 1;
		internal const UInt32 DropFloor					= 2;
		internal const UInt32 DropCeiling				= 4;
		internal const UInt32 DropNone					= 8;

		// Knoten-Flags
		internal const UInt16 HiddenNodeFlag			= 1;

		// Flags der Normalenkompression
		internal const Byte NormalXDiffers				= 1;
		internal const Byte NormalYDiffers				= 2;
		internal const Byte NormalZDiffers				= 4;

		// Flags der Vertex- und Texturkompression
		internal const Byte VertexIndexed1				= 1;
		internal const Byte VertexIndexWide1			= 2;
		internal const Byte VertexIndexed2				= 4;
		internal const Byte VertexIndexWide2			= 8;
		internal const Byte VertexIndexed3				= 16;
		internal const Byte VertexIndexWide3			= 32;

		// Licht-Flags
		internal const UInt16 LightEnabled				= 1;
		internal const UInt16 LightHasAmbient			= 2;
		internal const UInt16 LightHasPosition			= 4;
		internal const UInt16 LightHasDirection			= 8;
		internal const UInt16 LightHasAttenuation		= 16;
		internal const UInt16 LightHasCone				= 32;
		internal const UInt16 LightSmoothShadows		= 64;

		// Material-Flags
		internal const UInt16 MaterialTwoSided			= 1;
		internal const UInt16 MaterialHasColor			= 2;
		internal const UInt16 MaterialHasSpecular		= 4;
		internal const UInt16 MaterialIsReflective		= 8;
		internal const UInt16 MaterialHasEmissive		= 16;
		internal const UInt16 MaterialHasTransparency	= 32;
		internal const UInt16 MaterialHasTexture		= 64;
		internal const UInt16 MaterialReflectionMap		= 128;
		internal const UInt16 MaterialTextureModulation	= 256;
		internal const UInt16 MaterialHasNormalMap		= 512;

		/// <summary>
		/// Packs a normal into 16 bits. The top three bits hold the signs of x, y and z. Bits 7 to
		/// 12 hold a 6-bit x value and bits 0 to 6 hold a 7-bit y value. The magnitudes are scaled
		/// so that they sum to 126. z is not stored, because DecodeNormal rebuilds it from that
		/// fixed sum. Example: (0,0,1) gives code 0 and (0,1,0) gives code 126.
		/// </summary>
		internal static UInt16 EncodeNormal(double x, double y, double z) {
			UInt16 code = 0;
			// The signs are moved into the top bits and the components become magnitudes, so the
			// rest of the method only handles the positive octant.
			if (x < 0) { code |= 0x8000; x = -x; }
			if (y < 0) { code |= 0x4000; y = -y; }
			if (z < 0) { code |= 0x2000; z = -z; }
			// Integer speichern
			double k = 126.0 / (x + y + z);
			int numx = (int)(x * k);
			int numy = (int)(y * k);
			// Clip to triangle
			if (numx >= 64) {
				numx = 127 - numx;
				numy = 127 - numy;
			}
			// Encode
			code |= (UInt16)(numx << 7);
			code |= (UInt16)numy;
			return code;
		}


		/// <summary>
		/// Inverse of EncodeNormal. It unpacks both fields, undoes the fold and derives z. It then
		/// normalizes to unit length and reapplies the signs. The result is quantized, so it
		/// matches the original normal only approximately.
		/// </summary>
		internal static void DecodeNormal(UInt16 code, ref double x, ref double y, ref double z) {
			Int64 numx = (code & 0x1F80) >> 7;
			Int64 numy = (code & 0x7F);
			// Clip to unit-triangle
			if (numx + numy >= 127) {
				numx = 127 - numx;
				numy = 127 - numy;
			}
			// z takes whatever remains of the 126 budget. With 126 and 0 it is 0, and the decoded
			// normal becomes (1,0,0).
			Int64 numz = 2 * 63 - numx - numy;
			// Float normal
			double r = Math.Sqrt((double)(numx * numx + numy * numy + numz * numz));
			x = numx / r;
			y = numy / r;
			z = numz / r;
			// Signs
			if ((code & 0x8000) != 0) x = -x;
			if ((code & 0x4000) != 0) y = -y;
			if ((code & 0x2000) != 0) z = -z;
		}


		/// <summary>
		/// Linear fallback that returns the first entry NearEqual accepts, or -1. In this class it
		/// is called only after a sorted BinarySearch has missed, because its cost grows with the
		/// list length.
		/// </summary>
		internal static int FindVector3Index(Vector3List vertices, Vector3 vec) {
			for (int i = 0; i < vertices.Count; ++i) {
				if (vertices[i].NearEqual(vec))
					return i;
			}
			return -1;
		}


		/// <summary>
		/// The same linear NearEqual scan as FindVector3Index, for texture coordinates.
		/// </summary>
		internal static int FindVector2Index(Vector2List texcoords, Vector2 vec) {
			for (int i = 0; i < texcoords.Count; ++i) {
				if (Vector2.NearEqual(texcoords[i], vec))
					return i;
			}
			return -1;
		}


		const UInt16 HAS_NORMAL_MASK		= 32768;
		const UInt16 HAS_TEXCOORD_MASK		= 16384;
		const UInt16 SMALL_VERTEX_MASK		=  8192;
		const UInt16 NORMAL_CODE_MASK		=  8064;
		const UInt16 TEXCOORD_CODE_MASK		=   127;

		/// <summary>
		/// Builds the header that describes a set of geometry nodes together. It writes a GUID, a
		/// name, four counts, the combined world bounds, a shared world transform, a default Z and
		/// a drop-mode code, taken from the arguments and the nodes.
		/// </summary>
		internal static FileChunk CreateGeometryHeaderChunk(ISceneNodeList facesets, int nv, int ntex, int nf, int fsz, string nm, Guid pid) {

			FileChunk result = null;
			try {
				result = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_GEOHEAD);
				BinaryWriter bw = result.OpenWrite();

				// Field order: 16 GUID bytes, the length-prefixed name, an Int32 zero, four UInt16
				// counts, six doubles of bounds, sixteen doubles of matrix, default Z, and a
				// UInt32 drop code. A reader has to consume them in exactly this order.
				bw.Write(pid.ToByteArray());
				bw.Write(nm);
				bw.Write(0);

				// The counts are narrowed to UInt16 without a range check. In an unchecked context
				// a count of 70000 is stored as 4464.
				bw.Write((UInt16)nf);
				bw.Write((UInt16)fsz);
				bw.Write((UInt16)nv);
				bw.Write((UInt16)ntex);

				// The box is the union of every node's world-space bounds, so it encloses the
				// whole set whatever each node's own transform is.
				IBounds bounds = new BoundingBox();
				foreach (ISceneNode node in facesets) {
					bounds.AddBounds(node.WorldBounds);
				}
				Vector3 boxMin = bounds.BoxMin;
				Vector3 boxMax = bounds.BoxMax; 

				bw.Write(boxMin.x);
				bw.Write(boxMin.y);
				bw.Write(boxMin.z);
				bw.Write(boxMax.x);
				bw.Write(boxMax.y);
				bw.Write(boxMax.z);

				Transform3D transform3D;
				// Only a single node with a parent contributes its parent's world transform.
				// Several nodes, or one root node, get a freshly reset transform instead.
				if (facesets.Count == 1 && facesets[0].Parent != null) {
					transform3D = facesets[0].Parent.WorldTransform;
				} else {
					transform3D = new Transform3D();
					transform3D.Reset();
				}
				Matrix4 transformMatrix = transform3D.Matrix;

				for (int i = 0; i < 16; ++i)
					bw.Write(transformMatrix[i]);

				// Default Z and the drop mode come from the first node alone, even when several
				// nodes are described.
				bw.Write(facesets[0].DefaultZ);

				// Several DropMode values collapse onto one code: 1 for fixed, 2 for floor, 4 for
				// ceiling, and 8 for object, free and drop-to-geometry. Any other mode leaves 0.
				// The codes equal the DropFixed to DropNone constants.
				UInt32 dropMode = 0;

				// the converter (ObjectConvertPage, ConverterSettings) gives its objects the DROP_MODE_ modes and DropToGeometry
				if (facesets[0].DropMode == DropMode.Fixed) {
					dropMode |= 1;
				} else if (facesets[0].DropMode == DropMode.Floor || facesets[0].DropMode == DropMode.DROP_MODE_FLOOR) {
					dropMode |= 2;
				} else if (facesets[0].DropMode == DropMode.Ceiling || facesets[0].DropMode == DropMode.DROP_MODE_CEILING) {
					dropMode |= 4;
				} else if (facesets[0].DropMode == DropMode.Object || facesets[0].DropMode == DropMode.DROP_MODE_FREE || facesets[0].DropMode == DropMode.DropToGeometry) {
					dropMode |= 8;
				}

				bw.Write(dropMode);

				result.Close();
				return result;

			} catch {

				// Aufraeumen bei einem Fehler
				if (result != null) {
					// Any failure while writing discards the partial chunk, so the caller gets
					// null instead of a half-written chunk.
					result.Close();
					result.Dispose();
				}
				return null;
			}
		}


		/// <summary>
		/// Writes one node in three parts: a fixed attribute block, the node's own size-prefixed
		/// data, and, when the node has a display list, a deflated stream of its triangles. The
		/// first UInt16 of the chunk is patched to the byte offset where the compressed part
		/// begins, which DecodeGeometryNode uses to jump there.
		/// </summary>
		internal static FileChunk CreateGeometryDataChunk(ISceneNode node) {

			FileChunk result = null;
			try {
				result = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_GEODATA);
				BinaryWriter bw = result.OpenWrite();

				// This placeholder receives the geometry offset once everything before the
				// geometry is written. Being a UInt16, the offset round-trips only while that
				// leading block stays below 65536 bytes.
				long chkpos = bw.BaseStream.Position;
				bw.Write((UInt16)0);

				// The attribute order here differs from the light and material chunks: name GUID,
				// name, node GUID, factory class name, local matrix, material GUID, face count,
				// flags, parent GUID.
				bw.Write(node.NameGUID.ToByteArray());
				bw.Write(node.Name);
				bw.Write(node.GUID.ToByteArray());
				bw.Write(node.Factory.Name);
				Matrix4 transformMatrix = node.LocalTransform.Matrix;

				for (int i = 0; i < 16; ++i)
					bw.Write(transformMatrix[i]);

				// A missing material, or a missing parent below, is written as Guid.Empty, so the
				// field is always 16 bytes.
				if (node.Material != null) {
					bw.Write(node.Material.GUID.ToByteArray());
				} else {
					bw.Write(Guid.Empty.ToByteArray());
				}

				IDisplayList displayList = node.DisplayList;
				if (displayList != null) {
					// The face count tells the reader how many triangle records to inflate. A
					// count of zero also makes the reader fall back to a group node when the class
					// cannot be created.
					bw.Write((UInt32)displayList.FaceCount);
				} else {
					bw.Write((UInt32)0);
				}

				// Bit 0 marks a hidden node, the same value as HiddenNodeFlag; all other bits are
				// written as zero.
				UInt16 bitMask = 0;
				if (!node.Visible)
					bitMask |= 0x0001;

				bw.Write(bitMask);

				if (node.Parent != null) {
					bw.Write(node.Parent.GUID.ToByteArray());
				} else {
					bw.Write(Guid.Empty.ToByteArray());
				}

				// A UInt16 placeholder comes first, then WriteChunk appends the node's own bytes
				// and returns their count. The count is written back and the position moved past
				// the data. A result of zero or less leaves the size at 0, which the reader treats
				// as no data.
				long chkpos2 = bw.BaseStream.Position;
				bw.Write((UInt16)0);

				int chksz = node.WriteChunk(bw.BaseStream);
				if (chksz > 0) {
					bw.BaseStream.Position = chkpos2;
					bw.Write((UInt16)chksz);
					bw.BaseStream.Position += chksz;
				}

				// Patches the first placeholder with the current position, which is where the
				// compressed geometry starts. It then returns there so the geometry is appended.
				chkpos2 = bw.BaseStream.Position;
				bw.BaseStream.Position = chkpos;
				bw.Write((UInt16)chkpos2);
				bw.BaseStream.Position = chkpos2;

				// GeoChunk
				if (displayList != null) {

					// The first pass collects every distinct position and texture coordinate into
					// sorted lists. BinarySearch returns the complement of the insertion point on
					// a miss, so inserting at ~ind keeps the order. The vector is passed as both
					// value and comparer. Clones are stored because vec and tex are refilled on
					// each iteration.
					Vector3List vertices = new Vector3List();
					Vector2List texcoords = new Vector2List();
					MemoryStream ms2 = new MemoryStream();
					// Triangles are written through a zlib deflater at best compression into a
					// memory buffer, then copied behind the attribute block.
					Deflater deflater = new Deflater(Deflater.BEST_COMPRESSION);
					DeflaterOutputStream dos = new DeflaterOutputStream(ms2, deflater);
					BinaryWriter bw2 = new BinaryWriter(dos, System.Text.Encoding.Default);

					Vector3 vec = new Vector3(), norm = new Vector3();
					Vector3 vec0 = new Vector3(), vec1 = new Vector3(), vec2 = new Vector3();
					Vector3 norm0 = new Vector3(), norm1 = new Vector3(), norm2 = new Vector3();
					Vector3 normF = new Vector3();

					Vector2 tex = new Vector2();
					Vector2 tex0 = new Vector2(), tex1 = new Vector2(), tex2 = new Vector2();

					for (int i = 0; i < displayList.Vertices.Count; ++i) {
						displayList.GetVertex(i, vec);
						displayList.GetTexcoord(i, tex);
						int ind;
						if (vertices.Count > 0) {
							ind = vertices.BinarySearch(vec, vec);
							if (ind < 0) {
								if (~ind == vertices.Count) {
									vertices.Add((Vector3)vec.Clone());
								} else {
									vertices.Insert(~ind, (Vector3)vec.Clone());
								}
							}
						} else {
							vertices.Add((Vector3)vec.Clone());
						}

						if (texcoords.Count > 0) {
							ind = texcoords.BinarySearch(tex, tex);
							if (ind < 0) {
								if (~ind == texcoords.Count) {
									texcoords.Add((Vector2)tex.Clone());
								} else {
									texcoords.Insert(~ind, (Vector2)tex.Clone());
								}
							}
						} else {
							texcoords.Add((Vector2)tex.Clone());
						}
					}

					// vertDone and texcDone map an index in the sorted lists to the ordinal that
					// entry received when first written, or to -1 while it is unwritten. Ordinals
					// follow write order, which is also the order in which the reader appends full
					// entries, so a back-reference names the same value on both sides.
					int numVertices = 0;
					int numTexcoords = 0;
					int numIndices2 = displayList.FaceCount * 3;
					int[] vertDone = new int[numIndices2]; // (-1 ... invalid || 0 ... 65535 idx16 || other idx32)
					int[] texcDone = new int[numIndices2];
					for (int i = 0; i < numIndices2; ++i) {
						vertDone[i] = -1;
						texcDone[i] = -1;
					}

					// Each face record holds, in order: flags1; flags2; three corners, each a
					// back-reference or three doubles; the normal codes flagged in flags1;
					// flags2a; and three texture coordinates, each a back-reference or two
					// doubles. DecodeGeometryNode reads exactly this order.
					for (int nf = 0; nf < displayList.FaceCount; ++nf) {

						int pos0 = 0, pos1 = 0, pos2 = 0;
						displayList.GetFace(nf, ref pos0, ref pos1, ref pos2);
						displayList.GetFaceNormal(nf, normF);
						displayList.GetVertex(pos0, vec0);
						displayList.GetVertex(pos1, vec1);
						displayList.GetVertex(pos2, vec2);
						displayList.GetNormal(pos0, norm0);
						displayList.GetNormal(pos1, norm1);
						displayList.GetNormal(pos2, norm2);
						displayList.GetTexcoord(pos0, tex0);
						displayList.GetTexcoord(pos1, tex1);
						displayList.GetTexcoord(pos2, tex2);

						// The face normal's code is used only for comparison and is never written.
						// A corner whose code equals it costs no bytes, and the reader substitutes
						// its own computed face normal there.
						UInt16 normCode0 = EncodeNormal(normF.x, normF.y, normF.z);

						UInt16 normCode1 = EncodeNormal(norm0.x, norm0.y, norm0.z);
						UInt16 normCode2 = EncodeNormal(norm1.x, norm1.y, norm1.z);
						UInt16 normCode3 = EncodeNormal(norm2.x, norm2.y, norm2.z);

						byte flags1 = 0;
						if (normCode1 != normCode0) flags1 |= 1;
						if (normCode2 != normCode0) flags1 |= 2;
						if (normCode3 != normCode0) flags1 |= 4;

						// Each corner is located in the sorted list by binary search, then by the
						// NearEqual scan, and as a last resort by appending. The resulting index
						// selects the corner's slot in vertDone.
						int ind = vertices.BinarySearch(vec0, vec0);
						if (ind < 0) ind = FindVector3Index(vertices, vec0);
						if (ind < 0) ind = vertices.Add(vec0);
						int ind2 = vertices.BinarySearch(vec1, vec1);
						if (ind2 < 0) ind2 = FindVector3Index(vertices, vec1);
						if (ind2 < 0) ind2 = vertices.Add(vec1);
						int ind3 = vertices.BinarySearch(vec2, vec2);
						if (ind3 < 0) ind3 = FindVector3Index(vertices, vec2);
						if (ind3 < 0) ind3 = vertices.Add(vec2);

						// Each corner has two bits. The low bit means the position was already
						// written and a back-reference follows. The high bit means that ordinal is
						// 65536 or more and needs a UInt32. Example: ordinal 70000 on the third
						// corner sets 0x10 and 0x20.
						byte flags2 = 0;
						if (vertDone[ind] >= 0) flags2 |= 0x1;
						if (vertDone[ind] >= 0x0001_0000) flags2 |= 0x2;
						if (vertDone[ind2] >= 0) flags2 |= 0x4;
						if (vertDone[ind2] >= 0x0001_0000) flags2 |= 0x8;
						if (vertDone[ind3] >= 0) flags2 |= 0x10;
						if (vertDone[ind3] >= 0x0001_0000) flags2 |= 0x20;

						// und für die TexCoords

						int tex01 = texcoords.BinarySearch(tex0, tex0);
						if (tex01 < 0) tex01 = FindVector2Index(texcoords, tex0);
						if (tex01 < 0) tex01 = texcoords.Add(tex0);
						int tex02 = texcoords.BinarySearch(tex1, tex1);
						if (tex02 < 0) tex02 = FindVector2Index(texcoords, tex1);
						if (tex02 < 0) tex02 = texcoords.Add(tex1);
						int tex03 = texcoords.BinarySearch(tex2, tex2);
						if (tex03 < 0) tex03 = FindVector2Index(texcoords, tex2);
						if (tex03 < 0) tex03 = texcoords.Add(tex2);

						byte flags2a = 0;
						if (texcDone[tex01] >= 0) flags2a |= 0x1;
						if (texcDone[tex01] >= 0x0001_0000) flags2a |= 0x2;
						if (texcDone[tex02] >= 0) flags2a |= 0x4;
						if (texcDone[tex02] >= 0x0001_0000) flags2a |= 0x8;
						if (texcDone[tex03] >= 0) flags2a |= 0x10;
						if (texcDone[tex03] >= 0x0001_0000) flags2a |= 0x20;

						bw2.Write(flags1);
						bw2.Write(flags2);

						// With the low bit clear, the full position is written and gets the next
						// ordinal, so a later face that uses the same vertex writes a
						// back-reference. The flags are computed before any corner is written, so
						// a vertex repeated within one face is written in full twice.
						if ((flags2 & 0x03) != 0) {
							if ((flags2 & 0x2) != 0) {
								bw2.Write((UInt32)vertDone[ind]);
							} else {
								bw2.Write((UInt16)vertDone[ind]);
							}
						} else {
							bw2.Write(vec0.x);
							bw2.Write(vec0.y);
							bw2.Write(vec0.z);
							vertDone[ind] = numVertices++;
						}

						if ((flags2 & 0x0C) != 0) {
							if ((flags2 & 0x08) != 0) {
								bw2.Write((UInt32)vertDone[ind2]);
							} else {
								bw2.Write((UInt16)vertDone[ind2]);
							}
						} else {
							bw2.Write(vec1.x);
							bw2.Write(vec1.y);
							bw2.Write(vec1.z);
							vertDone[ind2] = numVertices++;
						}

						if ((flags2 & 0x30) != 0) {
							if ((flags2 & 0x20) != 0) {
								bw2.Write((UInt32)vertDone[ind3]);
							} else {
								bw2.Write((UInt16)vertDone[ind3]);
							}
						} else {
							bw2.Write(vec2.x);
							bw2.Write(vec2.y);
							bw2.Write(vec2.z);
							vertDone[ind3] = numVertices++;
						}

						// normals
						if ((flags1 & 0x01) != 0) {
							bw2.Write(normCode1);
						}

						if ((flags1 & 0x02) != 0) {
							bw2.Write(normCode2);
						}

						if ((flags1 & 0x04) != 0) {
							bw2.Write(normCode3);
						}

						// Texture coordinates repeat the vertex scheme with flags2a, texcDone and
						// numTexcoords, storing two doubles for each new entry.
						bw2.Write(flags2a);

						if ((flags2a & 0x03) != 0) {
							if ((flags2a & 0x2) != 0) {
								bw2.Write((UInt32)texcDone[tex01]);
							} else {
								bw2.Write((UInt16)texcDone[tex01]);
							}
						} else {
							bw2.Write(tex0.x);
							bw2.Write(tex0.y);
							texcDone[tex01] = numTexcoords++;
						}

						if ((flags2a & 0x0C) != 0) {
							if ((flags2a & 0x08) != 0) {
								bw2.Write((UInt32)texcDone[tex02]);
							} else {
								bw2.Write((UInt16)texcDone[tex02]);
							}
						} else {
							bw2.Write(tex1.x);
							bw2.Write(tex1.y);
							texcDone[tex02] = numTexcoords++;
						}

						if ((flags2a & 0x30) != 0) {
							if ((flags2a & 0x20) != 0) {
								bw2.Write((UInt32)texcDone[tex03]);
							} else {
								bw2.Write((UInt16)texcDone[tex03]);
							}
						} else {
							bw2.Write(tex2.x);
							bw2.Write(tex2.y);
							texcDone[tex03] = numTexcoords++;
						}
					}

					// Finish emits the deflater's remaining output, which completes the buffer.
					// dos.Length reports the memory stream's length, and GetBuffer can return a
					// larger array, so the count bounds the copy. No length prefix is written: the
					// geometry runs to the end of the chunk.
					dos.Finish();
					dos.Flush();
					bw.Write(ms2.GetBuffer(), 0, (int)dos.Length);
					dos.Close();
					ms2.Close();
				}

				result.Close();
				return result;

			} catch {

				// Aufraeumen bei einem Fehler
				if (result != null) {
					result.Close();
					result.Dispose();
				}
				return null;
			}
		}


		/// <summary>
		/// Reads a chunk written by CreateGeometryDataChunk and rebuilds the node and its
		/// triangles. The node takes the file's GUID only when loadGuid is true. On failure it
		/// disposes the partly built node and returns null, and the out IDs keep whatever had been
		/// read by then.
		/// </summary>
		internal static ISceneNode DecodeGeometryNode(FileChunk theChunk, out Guid objID, out Guid parentID, out Guid nameID, out Guid materialID, bool loadGuid) {

			ISceneNode result = null;
			objID = Guid.Empty;
			nameID = Guid.Empty;
			parentID = Guid.Empty;
			materialID = Guid.Empty;

			try {
				BinaryReader br = theChunk.OpenRead();
				try {
					// This is the patched offset of the compressed geometry. The name string after
					// the name GUID is read and discarded.
					UInt32 nextPos = br.ReadUInt16();
					nameID = new Guid(br.ReadBytes(16));
					br.ReadString();
					objID = new Guid(br.ReadBytes(16));
					String className = br.ReadString();
					Matrix4 transformMatrix = new Matrix4();

					for (int i = 0; i < 16; ++i)
						transformMatrix[i] = br.ReadDouble();

					materialID = new Guid(br.ReadBytes(16));
					UInt32 noFaces = br.ReadUInt32();

					// The factory class name selects the node type. If the name is unknown, a face
					// count of zero gives a group node and anything else a plain geometry node.
					result = SceneManager.CreateSceneNode(className);
					if (result == null) {
						if (noFaces == 0) {
							result = SceneManager.CreateGroupNode();
						} else {
							result = SceneManager.CreateGeometryNode();
						}

						if (result == null) throw new System.Exception();
					}

					// Nodes without a display list report no material ID to the caller.
					if (result.DisplayList == null)
						materialID = Guid.Empty;

					// The transform is reset before the stored matrix is applied, so the matrix is
					// not combined with whatever transform the new node started with.
					result.LocalTransform.Reset();
					result.LocalTransform.Transform(transformMatrix);

					UInt16 bitMask = br.ReadUInt16();
					if ((bitMask & 0x0001) != 0)
						result.Visible = false;

					parentID = new Guid(br.ReadBytes(16));
					// This is the size of the node's own data block; zero means WriteChunk wrote
					// nothing.
					UInt32 chkSize = br.ReadUInt16();
					if (chkSize != 0)
						result.ReadChunk(br.BaseStream, (int)chkSize);

					// The code seeks to the stored offset instead of relying on ReadChunk to stop
					// exactly at the end of its data. Everything from there to the chunk end is
					// compressed geometry.
					br.BaseStream.Position = nextPos;
					Int64 chkSize2 = br.BaseStream.Length - nextPos;

					// A negative remainder means the offset points past the chunk end, and the
					// throw routes to the cleanup below.
					if (chkSize2 < 0)
						throw new System.Exception();

					if (chkSize2 > 0) {

						// When geometry follows, the created node must implement IGeometryNode;
						// otherwise the cast throws and the catch disposes the node.
						IGeometryNode node2 = (IGeometryNode)result;
						Vector3List vertices = new Vector3List();
						Vector2List texcoords = new Vector2List();
						// Inflater(false) expects the zlib header that the writer's Deflater
						// produced.
						MemoryStream ms = new MemoryStream(br.ReadBytes((int)chkSize2), false);
						Inflater inflater = new Inflater(false);
						InflaterInputStream iis = new InflaterInputStream(ms, inflater, (int)chkSize2);
						BinaryReader br2 = new BinaryReader(iis, System.Text.Encoding.Default);

						// Faces are rebuilt in write order. Full entries are appended to local
						// lists, so a back-reference index equals the writer's ordinal for that
						// entry.
						for (int i = 0; i < (Int64)noFaces; ++i) {

							Vector3 vec0 = new Vector3(), vec1 = new Vector3(), vec2 = new Vector3();
							Vector3 vec01 = new Vector3(), vec11 = new Vector3();
							Vector3 norm0a = new Vector3(), norm1a = new Vector3(), norm2a = new Vector3();
							Vector3 normF = new Vector3();
							Vector2 tex0 = new Vector2(), tex1 = new Vector2(), tex2 = new Vector2();

							// Flags der Normalenkompression
							Byte flags1 = br2.ReadByte();
							// Flags der Vertex- und Texturkompression
							Byte flags2 = br2.ReadByte();

							if ((flags2 & 0x03) != 0) {
								UInt32 index;
								if ((flags2 & 0x2) != 0) {
									index = br2.ReadUInt32();
								} else {
									index = br2.ReadUInt16();
								}
								vec0.CopyValuesFrom(vertices[(int)index]);
							} else {
								vec0.x = br2.ReadDouble();
								vec0.y = br2.ReadDouble();
								vec0.z = br2.ReadDouble();
								vertices.Add(vec0);
							}

							if ((flags2 & 0x0C) != 0) {
								UInt32 index;
								if ((flags2 & 0x08) != 0) {
									index = br2.ReadUInt32();
								} else {
									index = br2.ReadUInt16();
								}
								vec1.CopyValuesFrom(vertices[(int)index]);
							} else {
								vec1.x = br2.ReadDouble();
								vec1.y = br2.ReadDouble();
								vec1.z = br2.ReadDouble();
								vertices.Add(vec1);
							}

							if ((flags2 & 0x30) != 0) {
								UInt32 index;
								if ((flags2 & 0x20) != 0) {
									index = br2.ReadUInt32();
								} else {
									index = br2.ReadUInt16();
								}
								vec2.CopyValuesFrom(vertices[(int)index]);
							} else {
								vec2.x = br2.ReadDouble();
								vec2.y = br2.ReadDouble();
								vec2.z = br2.ReadDouble();
								vertices.Add(vec2);
							}

							// The face normal is the cross product of the two edges leaving corner
							// 0. When Normalize returns less than double.Epsilon, as for a
							// degenerate triangle, y is set to 1 as a fallback. This vector stands
							// in for every corner whose normal bit is clear.
							vec01.x = vec1.x - vec0.x;
							vec01.y = vec1.y - vec0.y;
							vec01.z = vec1.z - vec0.z;

							vec11.x = vec2.x - vec0.x;
							vec11.y = vec2.y - vec0.y;
							vec11.z = vec2.z - vec0.z;

							normF.x = (vec01.y * vec11.z) - (vec11.y * vec01.z);
							normF.y = (vec01.z * vec11.x) - (vec11.z * vec01.x);
							normF.z = (vec01.x * vec11.y) - (vec11.x * vec01.y);
							if (normF.Normalize() < double.Epsilon)
								normF.y = 1;

							// Normalen
							if ((flags1 & 0x01) != 0) {
								UInt16 normCode = br2.ReadUInt16();
								DecodeNormal(normCode, ref norm0a.x, ref norm0a.y, ref norm0a.z);
							} else {
								norm0a = normF;
							}

							if ((flags1 & 0x02) != 0) {
								UInt16 normCode = br2.ReadUInt16();
								DecodeNormal(normCode, ref norm1a.x, ref norm1a.y, ref norm1a.z);
							} else {
								norm1a = normF;
							}

							if ((flags1 & 0x04) != 0) {
								UInt16 normCode = br2.ReadUInt16();
								DecodeNormal(normCode, ref norm2a.x, ref norm2a.y, ref norm2a.z);
							} else {
								norm2a = normF;
							}


							// Texturen
							Byte flags2a = br2.ReadByte();
							if ((flags2a & 0x03) != 0) {
								UInt32 index;
								if ((flags2a & 0x2) != 0) {
									index = br2.ReadUInt32();
								} else {
									index = br2.ReadUInt16();
								}
								tex0.CopyValuesFrom(texcoords[(int)index]);
							} else {
								tex0.x = br2.ReadDouble();
								tex0.y = br2.ReadDouble();
								texcoords.Add(tex0);
							}

							if ((flags2a & 0x0C) != 0) {
								UInt32 index;
								if ((flags2a & 0x08) != 0) {
									index = br2.ReadUInt32();
								} else {
									index = br2.ReadUInt16();
								}
								tex1.CopyValuesFrom(texcoords[(int)index]);
							} else {
								tex1.x = br2.ReadDouble();
								tex1.y = br2.ReadDouble();
								texcoords.Add(tex1);
							}

							if ((flags2a & 0x30) != 0) {
								UInt32 index;
								if ((flags2a & 0x20) != 0) {
									index = br2.ReadUInt32();
								} else {
									index = br2.ReadUInt16();
								}
								tex2.CopyValuesFrom(texcoords[(int)index]);
							} else {
								tex2.x = br2.ReadDouble();
								tex2.y = br2.ReadDouble();
								texcoords.Add(tex2);
							}

							// Eintrag in das displayList
							node2.AddVertex(vec0, norm0a, tex0);
							node2.AddVertex(vec1, norm1a, tex1);
							node2.AddVertex(vec2, norm2a, tex2);
							node2.AddFace();
						}
					}
				} finally {
					// The chunk is closed on every exit, whether the decode succeeded or threw.
					theChunk.Close();
				}

				// Without loadGuid the node keeps the GUID it received on creation.
				if (loadGuid)
					result.GUID = objID;

				return result;

			} catch {
				if (result != null) {
					SceneManager.DisposeSceneNode(result);
				}
				return null;
			}
		}


		/// <summary>
		/// Returns null, and writes no chunk, when no node in either list has snap points.
		/// Otherwise it writes one record per node with HasSnapPoints: its GUID, a UInt32 count and
		/// that many x, y, z doubles. Face-set nodes come first, then the others.
		/// </summary>
		internal static FileChunk CreateSnapPointsChunk(SceneNodeList faceSets, SceneNodeList others) {

			// Snap points are counted first so an empty chunk is never created. Once any node has
			// points, a node with HasSnapPoints but an empty list still gets a record with count
			// zero.
			int snappointsFound = 0;
			foreach (ISceneNode theSet in faceSets)
				if (theSet.HasSnapPoints)
					snappointsFound += theSet.SnapPoints.Count;
			foreach (ISceneNode theSet in others)
				if (theSet.HasSnapPoints)
					snappointsFound += theSet.SnapPoints.Count;

			if (snappointsFound == 0) return null;


			FileChunk result = null;
			try {
				result = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_SNAPPOINTS);
				BinaryWriter bw = result.OpenWrite();

				foreach (ISceneNode theSet in faceSets) {
					if (theSet.HasSnapPoints) {
						bw.Write(theSet.GUID.ToByteArray());
						bw.Write((UInt32)theSet.SnapPoints.Count);
						foreach (Vector3 vec in theSet.SnapPoints) {
							bw.Write(vec.x);
							bw.Write(vec.y);
							bw.Write(vec.z);
						}
					}
				}
				foreach (ISceneNode theSet in others) {
					if (theSet.HasSnapPoints) {
						bw.Write(theSet.GUID.ToByteArray());
						bw.Write((UInt32)theSet.SnapPoints.Count);
						foreach (Vector3 vec in theSet.SnapPoints) {
							bw.Write(vec.x);
							bw.Write(vec.y);
							bw.Write(vec.z);
						}
					}
				}

				result.Close();
				return result;

			} catch {

				// Aufraeumen bei einem Fehler
				if (result != null) {
					result.Close();
					result.Dispose();
				}
				return null;
			}
		}


		/// <summary>
		/// Reads records until the chunk ends and fills the arrays in file order, not by node;
		/// setIDs[i] names the node whose points are in slot i. Slots beyond the last record stay
		/// null with Guid.Empty. More records than nSets make the indexing throw, which returns
		/// null and clears setIDs.
		/// </summary>
		internal static Vector3List[] DecodeSnapPointsChunk(FileChunk theChunk, int nSets, out Guid[] setIDs) {
			setIDs = null;
			// An empty chunk returns null with setIDs null, and no reader is opened.
			if (theChunk.ChunkData == null || theChunk.ChunkData.Length == 0)
				return null;
			try {

				Vector3List[] snap = new Vector3List[nSets];
				Guid[] ids = new Guid[nSets];
				setIDs = ids;
				for (int i = 0; i < nSets; ++i) {
					snap[i] = null;
					ids[i] = Guid.Empty;
				}
				BinaryReader br = theChunk.OpenRead();
				try {
					int snIndex = 0;
					while (br.BaseStream.Position < br.BaseStream.Length) {
						ids[snIndex] = new Guid(br.ReadBytes(16));
						snap[snIndex] = new Vector3List();
						UInt32 noSnapPt = br.ReadUInt32();
						for (int i = 0; i < (Int64)noSnapPt; ++i) {
							Vector3 vec = new Vector3();
							vec.x = br.ReadDouble();
							vec.y = br.ReadDouble();
							vec.z = br.ReadDouble();
							snap[snIndex].Add(vec);
						}
						snIndex++;
					}
				} finally {
					theChunk.Close();
				}

				return snap;

			} catch {
				setIDs = null;
				return null;
			}
		}


		/// <summary>
		/// Erstellt einen LightNode-Chunk
		/// </summary>
		/// <param name="lt">Quelldaten</param>
		/// <returns>Der erstellte Chunk</returns>
		public static FileChunk CreateLightChunk(ILightNode lt) {

			// Every field is written whether or not its flag is set; the flags only tell
			// DecodeLightChunk which values to apply. Colours and intensities become bytes by
			// multiplying by 255 and truncating, so 0.5 is stored as 127 and reads back as about
			// 0.498.
			FileChunk result = null;
			try {
				result = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_LIGHT);
				BinaryWriter bw = result.OpenWrite();

				bw.Write(lt.GUID.ToByteArray());				// Dateiinterne ID
				bw.Write(lt.Factory.Name);						// Name der Klasse für's Erstellen
				bw.Write(lt.NameGUID.ToByteArray());			// ID des Namenstrings
				bw.Write(lt.Name);								// der Knotenname

				Matrix4 transformMatrix = lt.LocalTransform.Matrix;

				for (int i = 0; i < 16; ++i)
					bw.Write(transformMatrix[i]);

				// The flag bits equal the Light constants above. Bit 0x0040 adds a trailing block
				// holding radius, shadow samples and the smooth-shadow flag.
				UInt16 bitfield = 0;
				if (lt.Enabled)
					bitfield |= 0x0001;
				if (lt.HasAmbient)
					bitfield |= 0x0002;
				if (lt.HasPosition)
					bitfield |= 0x0004;
				if (lt.HasDirection)
					bitfield |= 0x0008;
				if (lt.HasDistanceAttenuation)
					bitfield |= 0x0010;
				if (lt.HasCone)
					bitfield |= 0x0020;
				// The shadow block is written only for lights with a position or direction whose
				// radius exceeds 0.01 or whose sample count is not 1.
				if (lt.HasPosition || lt.HasDirection) {
					if (lt.Radius > 0.01 || lt.ShadowSamples != 1)
						bitfield |= 0x0040;
				}
				bw.Write(bitfield);
				bw.Write((Byte)(lt.LightColor.r*255));
				bw.Write((Byte)(lt.LightColor.g*255));
				bw.Write((Byte)(lt.LightColor.b*255));
				bw.Write((Byte)(lt.Intensity*255));
				bw.Write((Byte)(lt.AmbientIntensity*255));
				bw.Write(lt.Power);
				bw.Write(lt.Position.x);
				bw.Write(lt.Position.y);
				bw.Write(lt.Position.z);
				bw.Write(lt.Direction.x);
				bw.Write(lt.Direction.y);
				bw.Write(lt.Direction.z);
				// The cutoff angle is stored in degrees; the decoder converts it back to radians.
				bw.Write(Torvolio.CyMath.Util.RadiansToDegrees(lt.CutoffAngle));
				bw.Write(lt.CutoffExponent);
				bw.Write(lt.ConstantAttenuation);
				bw.Write(lt.LinearAttenuation);
				bw.Write(lt.QuadraticAttenuation);


				if (lt.Parent != null) {
					bw.Write(lt.Parent.GUID.ToByteArray());
				} else {
					bw.Write(Guid.Empty.ToByteArray());
				}

				// The light's own data follows a UInt16 size that is patched after WriteChunk
				// returns, the same pattern as in the geometry chunk.
				long chkpos2 = bw.BaseStream.Position;
				bw.Write((UInt16)0);

				int chksz = lt.WriteChunk(bw.BaseStream);
				if (chksz > 0) {
					bw.BaseStream.Position = chkpos2;
					bw.Write((UInt16)chksz);
					bw.BaseStream.Position += chksz;
				}

				// The shadow block comes after the light's own data, so a reader has to consume
				// that data first.
				if ((bitfield & 0x0040) != 0) {
					bw.Write((Single)lt.Radius);
					bw.Write((UInt32)lt.ShadowSamples);
					bw.Write(lt.CastsSmoothShadows);
				}

				result.Close();
				return result;
			} catch {
				if (result != null) {
					result.Close();
					result.Dispose();
				}
				return null;
			}
		}
		/// <summary>
		/// Erstellt einen LightNode anhand eines Chunks
		/// </summary>
		/// <param name="theChunk">Quelldaten</param>
		/// <param name="objID">Datei-interne ID des Lichts (Ausgabe)</param>
		/// <param name="nameID">Datei-interne ID des Namensstrings (Ausgabe)</param>
		/// <param name="parentID">Datei-interne ID des Parents (Ausgabe)</param>
		/// <param name="loadGuid">Gibt an, ob der GUID aus der Datei übernommen wird (Eingabe)</param>
		/// <returns>Der erzeugte Lichtknoten</returns>
		public static ILightNode DecodeLightChunk(FileChunk theChunk, out Guid objID, out Guid nameID, out Guid parentID, bool loadGuid) {

			// Reads fields in CreateLightChunk's order. The stored class name is tried first and
			// "BaseLight" second. A created node that is not an ILightNode makes the cast throw,
			// and the catch disposes it. On failure nameID and parentID are cleared, but objID
			// keeps the value read.
			ILightNode result = null;
			objID = Guid.Empty;
			nameID = Guid.Empty;
			parentID = Guid.Empty;

			try {
				BinaryReader br = theChunk.OpenRead();
				try {
					objID = new Guid(br.ReadBytes(16));
					String className = br.ReadString();
					result = (ILightNode)SceneManager.CreateSceneNode(className);
					if (result == null) {
						result = (ILightNode)SceneManager.CreateSceneNode("BaseLight");
						if (result == null) throw new Exception();
					}
					nameID = new Guid(br.ReadBytes(16));
					result.Name = br.ReadString();

					Matrix4 transformMatrix = new Matrix4();
					for (int i = 0; i < 16; ++i)
						transformMatrix[i] = br.ReadDouble();
					result.LocalTransform.Reset();
					result.LocalTransform.Transform(transformMatrix);

					// Every field is read so the stream stays aligned. Enabled, name, colour,
					// intensity and power are always applied; ambient, position, direction, cone
					// and attenuation are applied only when their bit is set.
					UInt32 bitfield = br.ReadUInt16();
					result.Enabled = (bitfield & 0x0001) != 0;
					Color4 color = new Color4();
					color.r = ((double)br.ReadByte()) / 255.0;
					color.g = ((double)br.ReadByte()) / 255.0;
					color.b = ((double)br.ReadByte()) / 255.0;
					// Light colour alpha is set to 0, while the material decoder uses 1.
					color.a = 0.0;
					result.LightColor = color;
					result.Intensity = ((double)br.ReadByte())/255.0;
					double dAI = ((double)br.ReadByte())/255.0;
					if ((bitfield & 0x0002) != 0)
						result.AmbientIntensity = dAI;
					result.Power = br.ReadDouble();
					Vector3 vec0 = new Vector3();
					vec0.x = br.ReadDouble();
					vec0.y = br.ReadDouble();
					vec0.z = br.ReadDouble();
					if ((bitfield & 0x0004) != 0)
						result.Position = vec0;
					Vector3 vec1 = new Vector3();
					vec1.x = br.ReadDouble();
					vec1.y = br.ReadDouble();
					vec1.z = br.ReadDouble();
					if ((bitfield & 0x0008) != 0)
						result.Direction = vec1;
					double adCA = br.ReadDouble();
					double adCE = br.ReadDouble();
					if ((bitfield & 0x0020) != 0) {
						result.CutoffAngle = Torvolio.CyMath.Util.DegreesToRadians(adCA);
						result.CutoffExponent = adCE;
					}
					double adConstant = br.ReadDouble();
					double adLinear = br.ReadDouble();
					double adQuadratic = br.ReadDouble();
					if ((bitfield & 0x0010) != 0) {
						result.ConstantAttenuation = adConstant;
						result.LinearAttenuation = adLinear;
						result.QuadraticAttenuation = adQuadratic;
					}

					parentID = new Guid(br.ReadBytes(16));
					// The light's own data is read before the optional shadow block, matching the
					// writer's order.
					UInt32 chkSize = br.ReadUInt16();
					if (chkSize != 0) {
						result.ReadChunk(br.BaseStream, (int)chkSize);
					}
					if ((bitfield & 0x0040) != 0) {
						result.Radius = br.ReadSingle();
						result.ShadowSamples = (int)br.ReadUInt32();
						result.CastsSmoothShadows = br.ReadBoolean();
					}
				} finally {
					theChunk.Close();
				}
				if (loadGuid)
					result.GUID = objID;
				return result;
			} catch {
				if (result != null) {
					SceneManager.DisposeSceneNode(result);
				}
				nameID = Guid.Empty;
				parentID = Guid.Empty;
				return null;
			}
		}


		/// <summary>
		/// Erstellt einen Material-Chunk
		/// </summary>
		/// <param name="mat"></param>
		/// <returns></returns>
		public static FileChunk CreateMaterialChunk(IMaterial mat) {

			// Writes GUID, class name, name GUID, name and a feature mask. Then come fifteen bytes
			// of colours and intensities, the refraction double, the texture and normal-map GUIDs,
			// the normal-map gain, and finally the material's own size-prefixed data.
			FileChunk result = null;
			try {
				result = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_MATERIAL);
				BinaryWriter bw = result.OpenWrite();

				UInt16 featureMask = 0;
				bw.Write(mat.GUID.ToByteArray());
				bw.Write(mat.Factory.Name);
				bw.Write(mat.NameGUID.ToByteArray());
				bw.Write(mat.Name);
				if (mat.TwoSided)								featureMask |= 0x0001;
				if (mat.HasColor)								featureMask |= 0x0002;
				if (mat.HasSpecular)							featureMask |= 0x0004;
				if (mat.IsReflective)							featureMask |= 0x0008;
				if (mat.HasEmissive)							featureMask |= 0x0010;
				if (mat.HasTransparency)						featureMask |= 0x0020;
				// The texture bit requires an actual base texture, so it is never set alongside an
				// empty texture GUID.
				if (mat.HasTexture && mat.BaseTexture != null)	featureMask |= 0x0040;
				if (mat.ReflectionMap)							featureMask |= 0x0080;
				if (mat.TextureModulation)						featureMask |= 0x0100;
				if (mat.HasNormalMap)							featureMask |= 0x0200;
				bw.Write(featureMask);
				// Farben
				bw.Write((Byte)(mat.BaseColor.r * 255));
				bw.Write((Byte)(mat.BaseColor.g * 255));
				bw.Write((Byte)(mat.BaseColor.b * 255));
				// Diffuse intensity is clamped to 1 and written twice; the reader skips the first
				// copy. Specular intensity is clamped as well, but the other scalars are scaled
				// unclamped.
				bw.Write((Byte)(Math.Min(1.0, mat.DiffuseIntensity) * 255));
				bw.Write((Byte)(Math.Min(1.0, mat.DiffuseIntensity) * 255));
				bw.Write((Byte)(mat.SpecularColor.r * 255));
				bw.Write((Byte)(mat.SpecularColor.g * 255));
				bw.Write((Byte)(mat.SpecularColor.b * 255));
				bw.Write((Byte)(Math.Min(1.0, mat.SpecularIntensity) * 255));
				bw.Write((Byte)(mat.Shininess * 255));
				bw.Write((Byte)(mat.EmissiveColor.r * 255));
				bw.Write((Byte)(mat.EmissiveColor.g * 255));
				bw.Write((Byte)(mat.EmissiveColor.b * 255));
				bw.Write((Byte)(mat.EmissiveIntensity * 255));
				bw.Write((Byte)(mat.Transparency * 255));
				bw.Write(mat.Refraction);
				// Texturen
				if (mat.BaseTexture != null) {
					bw.Write(mat.BaseTexture.GUID.ToByteArray());
				} else {
					bw.Write(Guid.Empty.ToByteArray());
				}

				if (mat.NormalMap != null) {
					bw.Write(mat.NormalMap.GUID.ToByteArray());
				} else {
					bw.Write(Guid.Empty.ToByteArray());
				}
				bw.Write(mat.NormalMapGain);

				// The material's own data uses the same UInt16 size placeholder, patched after
				// WriteChunk returns a positive count.
				long chkpos = bw.BaseStream.Position;
				bw.Write((UInt16)0);

				int chksz = mat.WriteChunk(bw.BaseStream);
				if (chksz > 0) {
					bw.BaseStream.Position = chkpos;
					bw.Write((UInt16)chksz);
					bw.BaseStream.Position += chksz;
				}
				result.Close();
				return result;

			} catch {
				if (result != null) {
					result.Close();
					result.Dispose();
				}
				return null;
			}

		}
		/// <summary>
		/// Erstellt ein Material aus einem Chunk
		/// </summary>
		/// <param name="theChunk">Quellchunk</param>
		/// <param name="matID">Eigene ID (Ausgabe)</param>
		/// <param name="texID">ID der Basistextur (Ausgabe)</param>
		/// <param name="nrmID">ID der NormalMap (Ausgabe)</param>
		/// <param name="stringID">ID des Namensstrings (Ausgabe)</param>
		/// <param name="loadGuid">Gibt um, ob die Datei-internen IDs übernommen werden sollen (Eingabe)</param>
		/// <param name="alreadyLoaded">Gibt heraus, ob das Material schon geladen vorlag und kein neues erstellt wurde</param>
		/// <returns>Das Material</returns>
		public static IMaterial DecodeMaterialChunk(FileChunk theChunk, out Guid matID, out Guid texID, out Guid nrmID, out Guid stringID, bool loadGuid, out bool alreadyLoaded) {
			// With loadGuid, a material already registered under the stored GUID is returned as
			// is. Its own texture, normal-map and name IDs are reported, alreadyLoaded is set, and
			// the rest of the chunk is not read. Otherwise a new material is built from the class
			// name, falling back to the base material.
			IMaterial result = null;
			matID = Guid.Empty;
			texID = Guid.Empty;
			nrmID = Guid.Empty;
			stringID = Guid.Empty;
			alreadyLoaded = false;

			try {
				BinaryReader br = theChunk.OpenRead();

				matID = new Guid(br.ReadBytes(16));
				if (loadGuid) {
					result = SceneManager.FindMaterial(matID);
					if (result != null) {
						matID = result.GUID;
						if (result.BaseTexture != null) texID = result.BaseTexture.GUID;
						if (result.NormalMap != null) nrmID = result.NormalMap.GUID;
						stringID = result.NameGUID;
						alreadyLoaded = true;
						theChunk.Close();
						return result;
					}
				}
				String className = br.ReadString();
				result = SceneManager.CreateMaterial(className);
				if (result == null) {
					result = SceneManager.CreateBaseMaterial();
					if (result == null) throw new Exception();
				}
				stringID = new Guid(br.ReadBytes(16));
				result.Name = br.ReadString();

				// Only four mask bits are assigned to the material directly. The texture and
				// normal-map bits decide further down whether their GUIDs and the gain are
				// reported or applied.
				UInt32 featureMask = br.ReadUInt16();
				result.TwoSided = (featureMask & 0x0001) != 0;
				result.IsReflective = (featureMask & 0x0008) != 0;
				result.ReflectionMap = (featureMask & 0x0080) != 0;
				result.TextureModulation = (featureMask & 0x0100) != 0;

				Color4 color = new Color4();
				color.r = ((double)br.ReadByte())/255.0;
				color.g = ((double)br.ReadByte())/255.0;
				color.b = ((double)br.ReadByte())/255.0;
				color.a = 1.0;
				result.BaseColor = color;
				// This is the first of the two diffuse intensity bytes, which carry the same
				// value; it is skipped.
				br.ReadByte();
				double dDI = ((double)br.ReadByte())/255.0;
				result.DiffuseIntensity = dDI;
				color.r = ((double)br.ReadByte())/255.0;
				color.g = ((double)br.ReadByte())/255.0;
				color.b = ((double)br.ReadByte())/255.0;
				color.a = 1.0;
				result.SpecularColor = color;
				double dSI = ((double)br.ReadByte())/255.0;
				double dShi = ((double)br.ReadByte())/255.0;
				result.SpecularIntensity = dSI;
				result.Shininess = dShi;
				color.r = ((double)br.ReadByte())/255.0;
				color.g = ((double)br.ReadByte())/255.0;
				color.b = ((double)br.ReadByte())/255.0;
				color.a = 1.0;
				result.EmissiveColor = color;
				double dEI = ((double)br.ReadByte())/255.0;
				result.EmissiveIntensity = dEI;
				double dT = ((double)br.ReadByte())/255.0;
				double dR = br.ReadDouble();
				result.Transparency = dT;
				result.Refraction = dR;
				texID = new Guid(br.ReadBytes(16));
				nrmID = new Guid(br.ReadBytes(16));
				// Both GUIDs are always in the stream and are read to stay aligned, then cleared
				// when their feature bit is unset.
				if ((featureMask & 0x0040) == 0) texID = Guid.Empty;
				if ((featureMask & 0x0200) == 0) nrmID = Guid.Empty;
				double dNMGain = br.ReadDouble();
				if ((featureMask & 0x0200) != 0) result.NormalMapGain = dNMGain;
				UInt32 chkSize = br.ReadUInt16();
				if (chkSize != 0)
					result.ReadChunk(br.BaseStream, (int)chkSize);

				theChunk.Close();
				if (loadGuid)
					result.GUID = matID;
				return result;
			} catch {
				// On failure the material is not disposed. Its reference count is lowered instead,
				// and all out IDs are cleared.
				if (result != null) {
					result.ReferenceCount--;
				}
				theChunk.Close();
				matID = Guid.Empty;
				texID = Guid.Empty;
				nrmID = Guid.Empty;
				stringID = Guid.Empty;
				return null;
			}
		}


		/// <summary>
		/// Erstellt einen Texture-Chunk
		/// </summary>
		/// <param name="tex">Quelle (Texturbild)</param>
		/// <param name="includeTextures">Gibt an, ob die Texturen übernommen werden oder nicht</param>
		/// <returns>Der erstellte Texture-Chunk</returns>
		public static FileChunk CreateTextureChunk(ITexture tex, FileEmbeddingType includeTextures) {
			// Uses the Unknown category, so relative names are resolved only through the texture
			// file type's search paths.
			return CreateTextureChunk(tex, includeTextures, FileTypeCategoryType.Unknown);
		}
		/// <summary>
		/// Erstellt einen Texture-Chunk
		/// </summary>
		/// <param name="tex">Quelle (Texturbild)</param>
		/// <param name="includeTextures">Gibt an, ob die Texturen übernommen werden oder nicht</param>
		/// <param name="fileTypeCategory">Definiert die Art der einzubettenden Datei</param>
		/// <returns>Der erstellte Texture-Chunk</returns>
		public static FileChunk CreateTextureChunk(ITexture tex, FileEmbeddingType includeTextures, FileTypeCategoryType fileTypeCategory) {

			// A texture without pixel data produces no chunk.
			if (tex == null || tex.Pixels == null)
				return null;

			// Embed always stores the pixels. External returns null when the file cannot be
			// located. Auto and Default embed only when it cannot be located. An empty name skips
			// the lookup, so the pixels are then stored only for Embed.
			bool includePixels = false;
			if (includeTextures == FileEmbeddingType.Embed)
				includePixels = true;

			String texFile = tex.Name;
			if (texFile == null) {
				texFile = string.Empty;
			} else if (texFile.Length > 0) {
				// Prüfen, ob die Textur auf einem bekannten Pfad gefunden werden kann
				try {
					String fullPath = null;
					// A relative name goes through the default paths of the Picture or
					// PictureInput category, then falls back to the texture file type's paths. An
					// absolute name counts as found only if the file exists.
					if (PathListItem.IsRelativePath(tex.Name)) {
						if (fileTypeCategory == FileTypeCategoryType.Picture) {
							fullPath = IOManager.IOCategories[FileTypeCategoryType.Picture].DefaultPaths.GetAbsolutePath(tex.Name);
						} else if (fileTypeCategory == FileTypeCategoryType.PictureInput) {
							fullPath = IOManager.IOCategories[FileTypeCategoryType.PictureInput].DefaultPaths.GetAbsolutePath(tex.Name);
						}
						if (fileTypeCategory == FileTypeCategoryType.Unknown || fullPath == null) {
							fullPath = IOManager.IORegistry[CyFileType.Texture].DefaultPaths.GetAbsolutePath(tex.Name);
						}
					} else if (File.Exists(tex.Name)) {
						fullPath = tex.Name;
					}
					bool pathFound = (fullPath != null);

					switch (includeTextures) {
						case FileEmbeddingType.External:
							if (!pathFound)
								return null;
							break;
						case FileEmbeddingType.Auto:
						case FileEmbeddingType.Default:
							if (!pathFound)
								includePixels = true; // wenn Textur am Ursprungsort nicht gefunden wird: einbinden
							break;
					}						
				} catch (Exception excpt) {
					// Lookup errors are logged and ignored, and the embedding decision stays as it
					// was before the lookup.
					Logging.Log(null, "CreateTextureChunk", excpt.Message, LoggingType.Error);
				}
			}

			// PNG is chosen only for embedded textures with an alpha channel, since JPEG has no
			// alpha; otherwise JPEG. The extension is written even when no pixels follow.
			String theExt = ".jpg";
			if (tex.AlphaChannel && includePixels) theExt = ".png";

			FileChunk result = null;
			try {
				result = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_TEXTURE);
				BinaryWriter bw = result.OpenWrite();

				bw.Write(tex.GUID.ToByteArray());
				bw.Write(tex.Factory.Name);

				long chkpos = bw.BaseStream.Position;
				bw.Write((UInt16)0);

				int chksz = tex.WriteChunk(bw.BaseStream);
				if (chksz > 0) {
					bw.BaseStream.Position = chkpos;
					bw.Write((UInt16)chksz);
					bw.BaseStream.Position += chksz;
				}

				if (texFile != null) {
					bw.Write(texFile);
				} else {
					bw.Write("");
				}
				// Three extension letters plus a space form a fixed four-byte field. The reader
				// drops spaces and zero bytes and adds a leading dot, so "jpg " becomes ".jpg".
				bw.Write((Byte)theExt[1]);
				bw.Write((Byte)theExt[2]);
				bw.Write((Byte)theExt[3]);
				bw.Write((Byte)32); // a fixen trenner
				// Embedded image bytes fill the rest of the chunk without a length prefix.
				if (includePixels) {
					MemoryStream ms = new MemoryStream();
					SceneManager.WriteTexture(tex, ms, theExt);
					bw.Write(ms.GetBuffer(), 0, (int)ms.Length);
				}
				result.Close();
				return result;

			} catch {
				if (result != null) {
					result.Close();
					result.Dispose();
				}
				return null;
			}
		}
		/// <summary>
		/// Erstellt eine Textur aus einem Chunk
		/// </summary>
		/// <param name="theChunk">Quellchunk</param>
		/// <param name="texID">Dateiinterne ID der Textur (Ausgabe)</param>
		/// <param name="loadGuid">Gibt an, ob die Datei-interne ID übernommen werden soll (Eingabe)</param>
		/// <param name="texFile">Ursprünglicher Dateiname (Ausgabe)</param>
		/// <returns>Die erzeugte Textur</returns>
		public static ITexture DecodeTextureChunk(FileChunk theChunk, out Guid texID, bool loadGuid, out String texFile) {
			// The decoder tries, in order: a texture already registered under the stored GUID
			// (only with loadGuid), the named file on disk, and then the embedded bytes. The
			// texture's own data is applied last, because the object exists only after loading.
			// Returns null when none of these yields a texture.
			ITexture result = null;
			texID = Guid.Empty;
			texFile = string.Empty;

			try {
				BinaryReader br = theChunk.OpenRead();

				texID = new Guid(br.ReadBytes(16));
				if (loadGuid) {
					result = SceneManager.FindTexture(texID);
					if (result != null) {
						texID = result.GUID;
						return result;
					}
				}
				// The factory class name is read but not used, because the loader creates the
				// texture.
				br.ReadString();

				// Remembers where the texture's own data starts and skips over it; it is read once
				// a texture object exists.
				UInt32 chkSize = br.ReadUInt16();
				long chkPos = br.BaseStream.Position;
				if (chkSize != 0)
					br.BaseStream.Position = chkPos + chkSize;

				texFile = br.ReadString();
				String dotExt = ".";
				for (int i = 0; i < 4; ++i) {
					char extChar = (char)br.ReadByte();
					switch (extChar) {
						case '\x0000':
						case ' ':
							break;
						default:
							dotExt = dotExt + extChar.ToString();
							break;
					}
				}

				// A relative name is resolved through the texture search paths. If no file exists
				// there, the file name from the current serialization context's IFileInfo tag
				// replaces it and is resolved the same way.
				if (!string.IsNullOrEmpty(texFile)) {
					String fullPath = texFile;
					if (PathListItem.IsRelativePath(texFile)) {
						fullPath = IOManager.IORegistry[CyFileType.Texture].DefaultPaths.GetAbsolutePath(texFile);
					}
					// Textur mit Dateiname anlegen
					try {
						if (!File.Exists(fullPath)) {
							SerializationContext theCon = Torvolio.PrilaZo.Serialization.Util.DefaultFormatter.Context.Context as SerializationContext;
							if (theCon != null && theCon.Tag is IFileInfo) {
								texFile = ((IFileInfo)theCon.Tag).FileName;
								if (PathListItem.IsRelativePath((texFile))) {
									fullPath = IOManager.IORegistry[CyFileType.Texture].DefaultPaths.GetAbsolutePath(texFile);
								} else {
									fullPath = texFile;
								}
							}
						}
						if (File.Exists(fullPath)) {
							result = SceneManager.LoadTexture(fullPath);
						}
					} catch {
						// Load errors leave the result null, so the embedded data is tried next.
						result = null;
					}
				}

				if (result == null) {
					// The loop body runs at most once: it ends after a successful load and breaks
					// when no bytes remain or loading fails.
					while (result == null) {
						// eingebettetet Pixeldaten holen
						Int64 chkSize2 = br.BaseStream.Length - br.BaseStream.Position;
						if (chkSize2 <= 0) break;
						MemoryStream ms = new MemoryStream(br.ReadBytes((int)chkSize2));
						result = SceneManager.LoadTexture(ms, dotExt);
						ms.Close();
						if (result == null)
							break;
					}
				} else {
					// When the file was loaded from disk, any embedded bytes are still consumed
					// and ignored.
					Int64 chkSize2 = br.BaseStream.Length - br.BaseStream.Position;
					if (chkSize2 > 0) {
						br.ReadBytes((int)chkSize2);
					}
				}

				if (result != null) {
					// The name can be the serialization context's file name instead of the stored
					// one, if that replacement happened above.
					if (!String.IsNullOrEmpty(texFile))
						result.Name = texFile;

					// Seeks back to the skipped own-data block now that an object exists to read
					// it into.
					if (chkSize > 0) {
						br.BaseStream.Position = chkPos;
						result.ReadChunk(br.BaseStream, (int)chkSize);
					}

					// Without loadGuid a fresh GUID is assigned, so two loads of the same chunk
					// get different IDs.
					if (loadGuid) {
						result.GUID = texID;
					} else {
						result.GUID = Guid.NewGuid();
					}
				}
				return result;
			} catch {
				// On failure, a found or created texture's reference count is lowered. The finally
				// block closes the chunk on every path, including the early return of an already
				// loaded texture.
				if (result != null) {
					result.ReferenceCount--;
				}
				return null;
			} finally {
				theChunk.Close();
			}
		}
		/// <summary>
		/// Erstellt eine Textur aus einem Chunk
		/// </summary>
		/// <param name="theChunk">Quellchunk</param>
		/// <param name="texID">Dateiinterne ID der Textur (Ausgabe)</param>
		/// <param name="loadGuid">Gibt an, ob die Datei-interne ID übernommen werden soll (Eingabe)</param>
		/// <returns>Die erzeugte Textur</returns>
		public static ITexture DecodeTextureChunk(FileChunk theChunk, out Guid texID, bool loadGuid) {
			// Convenience overload that discards the stored file name.
			String theFile;
			return DecodeTextureChunk(theChunk, out texID, loadGuid, out theFile);
		}
		/// <summary>
		/// Erstellt eine Textur aus einem Chunk
		/// </summary>
		/// <param name="theChunk">Quellchunk</param>
		/// <returns>Die erzeugte Textur</returns>
		public static ITexture DecodeTextureChunk(FileChunk theChunk) {
			// Uses loadGuid true, so a texture already registered under the stored GUID is reused.
			Guid aGuid;
			return DecodeTextureChunk(theChunk, out aGuid, true);
		}
		/// <summary>
		/// Erstellt eine Textur aus einem Chunk
		/// </summary>
		/// <param name="theChunk">Quellchunk</param>
		/// <param name="texID">Dateiinterne ID der Textur (Ausgabe)</param>
		/// <returns>Die erzeugte Textur</returns>
		public static ITexture DecodeTextureChunk(FileChunk theChunk, out Guid texID) {
			// Uses loadGuid false, so the registry is not consulted and the texture gets a fresh
			// GUID.
			return DecodeTextureChunk(theChunk, out texID, false);
		}


		/// <summary>
		/// Erstellt einen InfoChunk
		/// </summary>
		/// <param name="info">Quelldaten</param>
		/// <returns></returns>
		public static FileChunk CreateInfoChunk(CygFileInfo info) {
			// A null info object yields no chunk.
			if (info == null) return null;

			FileChunk result = null;
			try {
				// The payload is an Int32 byte count followed by the default formatter's
				// serialization of the info object. Unlike the other Create methods, this one
				// builds the chunk from a finished byte array and logs failures before returning
				// null.
				MemoryStream memStr = new MemoryStream();
				BinaryWriter bw = new BinaryWriter(memStr);

				// Framework-Daten ermitteln
				MemoryStream memStr2 = new MemoryStream();
				Torvolio.PrilaZo.Serialization.Util.DefaultFormatter.Serialize(memStr2, info);
				bw.Write((int)memStr2.Length);
				bw.Write(memStr2.GetBuffer(), 0, (int)memStr2.Length);
				memStr2.Close();

				result = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_INFO, memStr.ToArray());
				memStr.Close();
			} catch (Exception excpt) {
				Logging.Log(null, "CreateInfoChunk", excpt.Message, LoggingType.Error);
			}
			return result;
		}
		/// <summary>
		/// Erstellt eine InfoChunk-Klasse aus einem Chunk
		/// </summary>
		/// <param name="theChunk">Quellchunk</param>
		/// <returns></returns>
		public static CygFileInfo DecodeInfoChunk(FileChunk theChunk) {
			// Reads the length-prefixed serialized object. Any failure, including an object that
			// is not a CygFileInfo, is logged and returns null. The chunk is closed on both paths.
			try {
				BinaryReader br = theChunk.OpenRead();

				int length = br.ReadInt32();
				MemoryStream memStr = new MemoryStream(br.ReadBytes(length));
				CygFileInfo info = (CygFileInfo)Torvolio.PrilaZo.Serialization.Util.DefaultFormatter.Deserialize(memStr);
				memStr.Close();

				theChunk.Close();

				return info;
			} catch (Exception excpt) {
				Logging.Log(null, "DecodeInfoChunk", excpt.Message, LoggingType.Error);
				theChunk.Close();
				return null;
			}
		}
	}
}
