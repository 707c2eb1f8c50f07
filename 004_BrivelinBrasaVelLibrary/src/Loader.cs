/*
 * Part of a scene loader that keeps a raw pointer to an unmanaged scene, maps material ids to
 * channel ids through it, and disposes its marshalling context.
 */
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Files;
using Torvolio.CyVisu.Public;
using msclr.interop;
using mootools;
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
namespace Torvolio.BrasaVelLibrary
{
	public partial class Loader : AsyncIoBase, ISceneNodeLoader, IDisposable
	{
		private FileTypeDescriptionList supportedFileTypes;

		private bool batchConvert;

		private unsafe C3DScene* scene;

		private int progressSteps;

		private readonly marshal_context context;

		private void Cleanup()
		{
		}

		private unsafe C3DMaterial* GetSceneMaterialByID(int id)
		{
			C3DMaterial* ptr = Module1.mb((C3DScene*)scene, (uint)id);
			// A null result for the requested id triggers a second call with id 0, so an unknown
			// id falls back to whatever id 0 gives, which may still be null.
			if (ptr == null)
			{
				ptr = Module1.mb((C3DScene*)scene, 0u);
			}
			return ptr;
		}

		private unsafe uint GetChannelIDByMaterialID(uint globalChannelID, int id)
		{
			// Only uint.MaxValue asks for a per-material lookup; any other value, or a lookup that
			// finds no material or map, returns globalChannelID unchanged.
			if (globalChannelID == uint.MaxValue)
			{
				CMaterialMap* ptr = null;
				C3DMaterial* sceneMaterialByID = GetSceneMaterialByID(id);
				if (sceneMaterialByID != null)
				{
					ptr = Module1.ma(sceneMaterialByID);
					if (ptr != null)
					{
						return Module1.lz((CMaterialMap*)ptr, true);
					}
				}
			}
			return globalChannelID;
		}

		[HandleProcessCorruptedStateExceptions]
		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				// The finally disposes the context even if Cleanup throws.
				try
				{
					Cleanup();
				}
				finally
				{
					((IDisposable)context).Dispose();
				}
			}
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
	}
}
