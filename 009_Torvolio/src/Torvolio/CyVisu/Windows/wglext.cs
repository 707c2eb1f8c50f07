/*
 * Groups integer constants from several WGL extensions into one enum per extension, each named
 * after its extension, with one more enum for font output types. The enums hold only values:
 * nothing here reads or converts them, and every member has an explicit number, so the listed
 * order does not matter and members can be reordered without changing any value.
 */
namespace Torvolio.CyVisu.Windows {
	#region WGL_I3D_digital_video_control

		public enum WGL_I3D_digital_video_control {
			DigitalVideoCursorAlphaFramebufferI3d = 8272,
			DigitalVideoGammaCorrectedI3d = 8275,
			DigitalVideoCursorAlphaValueI3d = 8273,
			DigitalVideoCursorIncludedI3d = 8274,
		};

	#endregion // WGL_I3D_digital_video_control
	#region WGL_I3D_gamma

		public enum WGL_I3D_gamma {
			GammaExcludeDesktopI3d = 8271,
			GammaTableSizeI3d = 8270,
		};

	#endregion // WGL_I3D_gamma
	#region WGL_I3D_genlock

		public enum WGL_I3D_genlock {
			GenlockSourceMultiviewI3d = 8260,
			GenlockSourceEdgeBothI3d = 8268,
			GenlockSourceEdgeRisingI3d = 8267,
			GenlockSourceDigitalSyncI3d = 8264,
			GenlockSourceExtenalFieldI3d = 8262,
			GenlockSourceDigitalFieldI3d = 8265,
			GenlockSourceExtenalSyncI3d = 8261,
			GenlockSourceEdgeFallingI3d = 8266,
			GenlockSourceExtenalTtlI3d = 8263,
		};

	#endregion // WGL_I3D_genlock
	#region WGL_I3D_image_buffer

		/// <summary>
		/// Unlike the neighbouring enums, these are small distinct bits, 1 and 2, so OR-ing both
		/// gives 3.
		/// </summary>
		public enum WGL_I3D_image_buffer {
			ImageBufferMinAccessI3d = 1,
			ImageBufferLockI3d = 2,
		};

	#endregion // WGL_I3D_image_buffer
	#region WGL_NV_float_buffer

		public enum WGL_NV_float_buffer {
			BindToTextureRectangleFloatRNv = 8369,
			TextureFloatRNv = 8373,
			TextureFloatRgbNv = 8375,
			TextureFloatRgNv = 8374,
			TextureFloatRgbaNv = 8376,
			BindToTextureRectangleFloatRgbaNv = 8372,
			FloatComponentsNv = 8368,
			BindToTextureRectangleFloatRgNv = 8370,
			BindToTextureRectangleFloatRgbNv = 8371,
		};

	#endregion // WGL_NV_float_buffer
	#region WGL_NV_render_depth_texture

		public enum WGL_NV_render_depth_texture {
			DepthTextureFormatNv = 8357,
			TextureDepthComponentNv = 8358,
			BindToTextureDepthNv = 8355,
			DepthComponentNv = 8359,
			BindToTextureRectangleDepthNv = 8356,
		};

	#endregion // WGL_NV_render_depth_texture
	#region WGL_NV_render_texture_rectangle

		public enum WGL_NV_render_texture_rectangle {
			BindToTextureRectangleRgbNv = 8352,
			BindToTextureRectangleRgbaNv = 8353,
			TextureRectangleNv = 8354,
		};

	#endregion // WGL_NV_render_texture_rectangle
	#region WGL_font_type

		/// <summary>
		/// FontLines is zero, so it is also the value of a default-initialized variable of this
		/// enum type.
		/// </summary>
		public enum WGL_font_type {
			FontLines = 0x0000,
			FontPolygons = 0x0001,
		};

	#endregion // WGL_font_type

} // namespace Torvolio.CyVisu.Windows
