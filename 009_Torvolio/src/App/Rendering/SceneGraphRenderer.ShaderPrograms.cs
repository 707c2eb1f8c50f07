/*
 * Compiles and caches GLSL shader programs, sets their uniforms, draws the renderer's
 * screen-filling backgrounds, and builds its off-screen framebuffer. Shader and program handles
 * live in fields that are passed by reference, and a negative value means the handle is not built
 * yet. EnsureProgram therefore builds a program through CompileProgram and LinkProgram on first
 * use and returns the stored handle afterwards. The camera and gradient backgrounds share one
 * vertex-shader field, so the vertex shader they share is compiled only once. Each background
 * method makes its program current, sets uniforms, pushes pixel-space matrices, draws the unit
 * quad through DrawQuad, then pops the matrices and re-enables depth writes and culling.
 */
using Torvolio.CyVisu.Public;
using System;

namespace App.Rendering {
    internal partial class SceneGraphRenderer : SceneRenderer {
        /// <summary>
        /// Returns -1 when the link status query reports failure, after logging the program's log.
        /// The failed program is deleted; the shaders themselves are not deleted here.
        /// </summary>
        private int LinkProgram(int vertexShader, int fragmentShader) {
            // Both shaders stay attached and remain owned by the caller's fields, so a later
            // program can reuse the same compiled shader objects.
            int program = Tao.OpenGl.Gl.glCreateProgram();
            Tao.OpenGl.Gl.glAttachShader(program, vertexShader);
            Tao.OpenGl.Gl.glAttachShader(program, fragmentShader);
            // The link status is queried next and is the only check made; a failed link is
            // reported through ReportProgramLog and never returns a handle.
            Tao.OpenGl.Gl.glLinkProgram(program);
            int[] status = new int[1];
            // Zero in the result means the link failed.
            Tao.OpenGl.Gl.glGetProgramiv(program, Tao.OpenGl.Gl.GL_LINK_STATUS, status);
            if (status[0] == 0) {
                this.ReportProgramLog(program, "LinkProgram()");
                Tao.OpenGl.Gl.glDeleteProgram(program);
                return -1;
            }
            return program;
        }

        /// <summary>
        /// Returns a linked program handle or -1. A shader is compiled only when its ref slot is
        /// negative, so a slot that already holds a handle is reused as is. If the vertex shader
        /// compiles and the fragment shader then fails, the vertex handle stays stored in its slot.
        /// A retry then compiles only the fragment shader. A slot holding 0 or any other
        /// non-negative value counts as already compiled.
        /// </summary>
        private int CompileProgram(string vertexSource, string fragmentSource, ref int vertexShader, ref int fragmentShader) {
            if (vertexShader < 0) {
                vertexShader = this.CompileShader(Tao.OpenGl.Gl.GL_VERTEX_SHADER, vertexSource);
                if (vertexShader < 0) {
                    return -1;
                }
            }
            if (fragmentShader < 0) {
                fragmentShader = this.CompileShader(Tao.OpenGl.Gl.GL_FRAGMENT_SHADER, fragmentSource);
                if (fragmentShader < 0) {
                    return -1;
                }
            }
            // A link failure leaves both shader handles stored in their slots, so the caller can
            // retry or reuse them without recompiling.
            int result;
            if ((result = this.LinkProgram(vertexShader, fragmentShader)) < 0) {
                return -1;
            }
            return result;
        }

        /// <summary>
        /// Lazy builder that returns the program stored in the field, building it first if the
        /// field is negative. On failure the field is set to -1 and an exception is thrown, so the
        /// next call tries again and does not cache the failure. For this to work, every program
        /// field must start out negative before the first draw.
        /// </summary>
        private int EnsureProgram(ref int program, string vertexSource, string fragmentSource, ref int vertexShader, ref int fragmentShader) {
            if (program < 0) {
                program = this.CompileProgram(vertexSource, fragmentSource, ref vertexShader, ref fragmentShader);
                if (program < 0) {
                    throw new Torvolio.PrilaZo.BaseInvalidOperationException("Failed to compile the required shader()");
                }
            }
            return program;
        }

        /// <summary>
        /// Each SetUniform overload looks up the uniform location by name on every call and writes
        /// to the program that is current. glUseProgram must run first, and the draw methods below
        /// always call it before setting uniforms. An unknown name yields location -1, which OpenGL
        /// ignores without an error.
        /// </summary>
        private void SetUniform(int program, string name, Torvolio.CyMath.Vector2 vector) {
            Tao.OpenGl.Gl.glUniform2f(Tao.OpenGl.Gl.glGetUniformLocation(program, name), (float)vector.x, (float)vector.y);
        }

        private void SetUniform(int program, string name, Torvolio.CyMath.Vector3 vector) {
            Tao.OpenGl.Gl.glUniform3f(Tao.OpenGl.Gl.glGetUniformLocation(program, name), (float)vector.x, (float)vector.y, (float)vector.z);
        }

        /// <summary>
        /// Packs a Vector3 and a separate w value into a vec4 uniform, narrowing all four doubles
        /// to float.
        /// </summary>
        private void SetUniform(int program, string name, Torvolio.CyMath.Vector3 vector3, double w) {
            Tao.OpenGl.Gl.glUniform4f(Tao.OpenGl.Gl.glGetUniformLocation(program, name), (float)vector3.x, (float)vector3.y, (float)vector3.z, (float)w);
        }

        /// <summary>
        /// Sends only the red, green and blue channels as a vec3. Any alpha in the Color4 does not
        /// reach the shader.
        /// </summary>
        private void SetUniform(int program, string name, Torvolio.CyVisu.Color4 color) {
            Tao.OpenGl.Gl.glUniform3f(Tao.OpenGl.Gl.glGetUniformLocation(program, name), (float)color.r, (float)color.g, (float)color.b);
        }

        /// <summary>
        /// The double is narrowed to float, so values beyond float precision lose digits. For
        /// example, 0.1 arrives as the nearest float.
        /// </summary>
        private void SetUniform(int program, string name, double value) {
            Tao.OpenGl.Gl.glUniform1f(Tao.OpenGl.Gl.glGetUniformLocation(program, name), (float)value);
        }

        private void SetUniform(int program, string name, float value) {
            Tao.OpenGl.Gl.glUniform1f(Tao.OpenGl.Gl.glGetUniformLocation(program, name), value);
        }

        /// <summary>
        /// Used for sampler uniforms such as "tex", where the value names a texture unit: 0 selects
        /// unit 0. It is also used for plain integer uniforms such as "height".
        /// </summary>
        private void SetUniform(int program, string name, int value) {
            Tao.OpenGl.Gl.glUniform1i(Tao.OpenGl.Gl.glGetUniformLocation(program, name), value);
        }

        /// <summary>
        /// Draws nothing when TryCreateBuffers reports failure. Otherwise it points the vertex,
        /// texture-coordinate and normal arrays at their buffers and draws FaceCount * 3 vertices
        /// as triangles.
        /// </summary>
        private void DrawQuad(IDisplayList displayList, bool useAltNormals) {
            int vertexBuffer = 0;
            int normalBuffer = 0;
            int texCoordBuffer = 0;
            int altNormalBuffer = 0;
            if (this.TryCreateBuffers(displayList, out vertexBuffer, out normalBuffer, out texCoordBuffer, out altNormalBuffer)) {
                // A null pointer with a buffer bound means the attribute data starts at offset 0
                // of that buffer. The buffer must be bound before each pointer call, because the
                // pointer captures the buffer that is bound at that moment.
                Tao.OpenGl.Gl.glBindBufferARB(Tao.OpenGl.Gl.GL_ARRAY_BUFFER_ARB, vertexBuffer);
                Tao.OpenGl.Gl.glVertexPointer(3, Tao.OpenGl.Gl.GL_FLOAT, 0, null);
                Tao.OpenGl.Gl.glBindBufferARB(Tao.OpenGl.Gl.GL_ARRAY_BUFFER_ARB, texCoordBuffer);
                Tao.OpenGl.Gl.glTexCoordPointer(2, Tao.OpenGl.Gl.GL_FLOAT, 0, null);
                // The normal array comes from the alternate buffer when useAltNormals is true. The
                // three image backgrounds pass true and the camera and gradient backgrounds pass
                // false.
                Tao.OpenGl.Gl.glBindBufferARB(Tao.OpenGl.Gl.GL_ARRAY_BUFFER_ARB, useAltNormals ? altNormalBuffer : normalBuffer);
                Tao.OpenGl.Gl.glNormalPointer(Tao.OpenGl.Gl.GL_FLOAT, 0, null);
                Tao.OpenGl.Gl.glDrawArrays(Tao.OpenGl.Gl.GL_TRIANGLES, 0, displayList.FaceCount * 3);
            }
        }

        /// <summary>
        /// Picks a readable message for the status code and logs it as a warning under the given
        /// context. The status code that matches no named case before the default keeps the initial
        /// message. Codes not listed fall back to a generic text.
        /// </summary>
        private void CheckFramebufferStatus(string context, int status) {
            string message = "GL_FRAMEBUFFER_COMPLETE_EXT - FBO is ok!";
            switch (status) {
                case 36054:
                    message = "GL_FRAMEBUFFER_INCOMPLETE_ATTACHMENT_EXT - FBO missing a required image/buffer attachment!";
                    break;
                case 36055:
                    message = "GL_FRAMEBUFFER_INCOMPLETE_MISSING_ATTACHMENT_EXT - FBO has no images/buffers attached!";
                    break;
                case 36057:
                    message = "GL_FRAMEBUFFER_INCOMPLETE_DIMENSIONS_EXT - FBO has mismatched image/buffer dimensions!";
                    break;
                case 36058:
                    message = "GL_FRAMEBUFFER_INCOMPLETE_FORMATS_EXT - FBO colorbuffer attachments have different types!";
                    break;
                case 36059:
                    message = "GL_FRAMEBUFFER_INCOMPLETE_DRAW_BUFFER_EXT - FBO trying to draw to non-attached color buffer!";
                    break;
                case 36060:
                    message = "GL_FRAMEBUFFER_INCOMPLETE_READ_BUFFER_EXT - FBO trying to read from a non-attached color buffer!";
                    break;
                case 36061:
                    message = "GL_FRAMEBUFFER_UNSUPPORTED_EXT - FBO format is not supported by current graphics card/driver!";
                    break;
                case 36053:
                    break;
                default:
                    message = "UNKNOWN ERROR reported from glCheckFramebufferStatusEXT();";
                    break;
            }
            this.LogWarning(context, "glCheckFramebufferStatusEXT() failed!: " + message);
        }

        /// <summary>
        /// Has an empty body, so calling it has no effect.
        /// </summary>
        private void DoNothing() {
        }

        /// <summary>
        /// Stretches the background image over the whole viewport. It returns without drawing when
        /// there is no image or the texture cache hands back a negative id. The three
        /// image-background methods share programHandle05 and its two shader slots, so whichever
        /// runs first builds the program for all three.
        /// </summary>
        private void DrawBackgroundStretched() {
            ITexture backgroundImage;
            if ((backgroundImage = this.BackgroundImage) == null) {
                return;
            }
            int textureId = this.textureCache.TextureToGL(backgroundImage);
            if (textureId < 0) {
                return;
            }
            int program = this.EnsureProgram(ref this.programHandle05, SceneGraphRenderer.shadowTexturedVertexSource, this.textureFragmentShader, ref this.inklinedListId, ref this.ghostListId);
            Tao.OpenGl.Gl.glUseProgram(program);
            this.SetUniform(program, "tex", 0);
            Tao.OpenGl.Gl.glBindTexture(Tao.OpenGl.Gl.GL_TEXTURE_2D, textureId);
            // Blending is enabled only for textures with an alpha channel, and is disabled again
            // at the end under the same test.
            if (backgroundImage.AlphaChannel) {
                Tao.OpenGl.Gl.glEnable(Tao.OpenGl.Gl.GL_BLEND);
                Tao.OpenGl.Gl.glBlendFunc(Tao.OpenGl.Gl.GL_ONE_MINUS_SRC_ALPHA, Tao.OpenGl.Gl.GL_SRC_ALPHA);
            }
            // Depth writes are turned off so the background leaves the depth buffer free for the
            // scene drawn over it.
            Tao.OpenGl.Gl.glDepthMask(Tao.OpenGl.Gl.GL_FALSE);
            // Culling is off because the y axis is flipped below, so the quad must draw whichever
            // way its winding faces.
            Tao.OpenGl.Gl.glDisable(Tao.OpenGl.Gl.GL_CULL_FACE);
            double width = (double)this.Width;
            double height = (double)this.Height;
            Tao.OpenGl.Gl.glMatrixMode(Tao.OpenGl.Gl.GL_PROJECTION);
            Tao.OpenGl.Gl.glPushMatrix();
            Tao.OpenGl.Gl.glLoadIdentity();
            // Top is 0 and bottom is Height, so units are pixels with the origin at the top-left.
            // The unit quad scaled by Width and Height then covers exactly the viewport.
            Tao.OpenGl.Gl.glOrtho(0.0, (double)this.Width, (double)this.Height, 0.0, -1.0, 1.0);
            Tao.OpenGl.Gl.glMatrixMode(Tao.OpenGl.Gl.GL_MODELVIEW);
            Tao.OpenGl.Gl.glPushMatrix();
            Tao.OpenGl.Gl.glLoadIdentity();
            Tao.OpenGl.Gl.glScaled(width, height, 1.0);
            this.DrawQuad(this.UnitQuadDisplayList, true);
            // The pops undo the pushes above, leaving the matrix mode at MODELVIEW afterwards.
            // Culling and depth writes are then switched back on, whatever they were before the
            // call.
            Tao.OpenGl.Gl.glMatrixMode(Tao.OpenGl.Gl.GL_PROJECTION);
            Tao.OpenGl.Gl.glPopMatrix();
            Tao.OpenGl.Gl.glMatrixMode(Tao.OpenGl.Gl.GL_MODELVIEW);
            Tao.OpenGl.Gl.glPopMatrix();
            Tao.OpenGl.Gl.glEnable(Tao.OpenGl.Gl.GL_CULL_FACE);
            Tao.OpenGl.Gl.glDepthMask(Tao.OpenGl.Gl.GL_TRUE);
            if (backgroundImage.AlphaChannel) {
                Tao.OpenGl.Gl.glDisable(Tao.OpenGl.Gl.GL_BLEND);
            }
        }

        /// <summary>
        /// Draws the image at its own pixel size in the middle of the viewport. The early returns
        /// and the state handling match DrawBackgroundStretched.
        /// </summary>
        private void DrawBackgroundCentered() {
            ITexture backgroundImage;
            if ((backgroundImage = this.BackgroundImage) == null) {
                return;
            }
            int textureId = this.textureCache.TextureToGL(backgroundImage);
            if (textureId < 0) {
                return;
            }
            int program = this.EnsureProgram(ref this.programHandle05, SceneGraphRenderer.shadowTexturedVertexSource, this.textureFragmentShader, ref this.inklinedListId, ref this.ghostListId);
            Tao.OpenGl.Gl.glUseProgram(program);
            this.SetUniform(program, "tex", 0);
            Tao.OpenGl.Gl.glBindTexture(Tao.OpenGl.Gl.GL_TEXTURE_2D, textureId);
            if (backgroundImage.AlphaChannel) {
                Tao.OpenGl.Gl.glEnable(Tao.OpenGl.Gl.GL_BLEND);
                Tao.OpenGl.Gl.glBlendFunc(Tao.OpenGl.Gl.GL_ONE_MINUS_SRC_ALPHA, Tao.OpenGl.Gl.GL_SRC_ALPHA);
            }
            Tao.OpenGl.Gl.glDepthMask(Tao.OpenGl.Gl.GL_FALSE);
            Tao.OpenGl.Gl.glDisable(Tao.OpenGl.Gl.GL_CULL_FACE);
            // The subtraction happens before the shift, giving half the leftover space. A viewport
            // width of 800 and an image width of 600 give 100. An image wider than the viewport
            // gives a negative offset, and the arithmetic shift rounds it down: -101 >> 1 is -51.
            double offsetX = (double)(this.Width - backgroundImage.Width >> 1);
            double offsetY = (double)(this.Height - backgroundImage.Height >> 1);
            double width = (double)backgroundImage.Width;
            double height = (double)backgroundImage.Height;
            Tao.OpenGl.Gl.glMatrixMode(Tao.OpenGl.Gl.GL_PROJECTION);
            Tao.OpenGl.Gl.glPushMatrix();
            Tao.OpenGl.Gl.glLoadIdentity();
            Tao.OpenGl.Gl.glOrtho(0.0, (double)this.Width, (double)this.Height, 0.0, -1.0, 1.0);
            Tao.OpenGl.Gl.glMatrixMode(Tao.OpenGl.Gl.GL_MODELVIEW);
            Tao.OpenGl.Gl.glPushMatrix();
            Tao.OpenGl.Gl.glLoadIdentity();
            // The translation comes before the scale, so the offset stays in pixels and only the
            // unit quad is stretched to the image size.
            Tao.OpenGl.Gl.glTranslated(offsetX, offsetY, 0.0);
            Tao.OpenGl.Gl.glScaled(width, height, 1.0);
            this.DrawQuad(this.UnitQuadDisplayList, true);
            Tao.OpenGl.Gl.glMatrixMode(Tao.OpenGl.Gl.GL_PROJECTION);
            Tao.OpenGl.Gl.glPopMatrix();
            Tao.OpenGl.Gl.glMatrixMode(Tao.OpenGl.Gl.GL_MODELVIEW);
            Tao.OpenGl.Gl.glPopMatrix();
            Tao.OpenGl.Gl.glEnable(Tao.OpenGl.Gl.GL_CULL_FACE);
            Tao.OpenGl.Gl.glDepthMask(Tao.OpenGl.Gl.GL_TRUE);
            if (backgroundImage.AlphaChannel) {
                Tao.OpenGl.Gl.glDisable(Tao.OpenGl.Gl.GL_BLEND);
            }
        }

        /// <summary>
        /// Repeats the image across the viewport at its native size, shifted by ImageOffsetX and
        /// ImageOffsetY. The wrap mode is set to repeat on the texture object itself, so the
        /// setting stays with that texture after this call.
        /// </summary>
        private void DrawBackgroundTiled() {
            ITexture backgroundImage;
            if ((backgroundImage = this.BackgroundImage) == null) {
                return;
            }
            int textureId = this.textureCache.TextureToGL(backgroundImage);
            if (textureId < 0) {
                return;
            }
            int program = this.EnsureProgram(ref this.programHandle05, SceneGraphRenderer.shadowTexturedVertexSource, this.textureFragmentShader, ref this.inklinedListId, ref this.ghostListId);
            Tao.OpenGl.Gl.glUseProgram(program);
            this.SetUniform(program, "tex", 0);
            Tao.OpenGl.Gl.glBindTexture(Tao.OpenGl.Gl.GL_TEXTURE_2D, textureId);
            Tao.OpenGl.Gl.glTexParameteri(Tao.OpenGl.Gl.GL_TEXTURE_2D, Tao.OpenGl.Gl.GL_TEXTURE_WRAP_S, Tao.OpenGl.Gl.GL_REPEAT);
            Tao.OpenGl.Gl.glTexParameteri(Tao.OpenGl.Gl.GL_TEXTURE_2D, Tao.OpenGl.Gl.GL_TEXTURE_WRAP_T, Tao.OpenGl.Gl.GL_REPEAT);
            if (backgroundImage.AlphaChannel) {
                Tao.OpenGl.Gl.glEnable(Tao.OpenGl.Gl.GL_BLEND);
                Tao.OpenGl.Gl.glBlendFunc(Tao.OpenGl.Gl.GL_ONE_MINUS_SRC_ALPHA, Tao.OpenGl.Gl.GL_SRC_ALPHA);
            }
            Tao.OpenGl.Gl.glDepthMask(Tao.OpenGl.Gl.GL_FALSE);
            Tao.OpenGl.Gl.glDisable(Tao.OpenGl.Gl.GL_CULL_FACE);
            int offsetX = -this.ImageOffsetX;
            int offsetY = -this.ImageOffsetY;
            double width = (double)this.Width;
            double height = (double)this.Height;
            // With any non-zero offset the quad is doubled to 2 * Width by 2 * Height. Shifted
            // left and up by the image offset, it still covers the viewport whenever each offset
            // lies between 0 and the viewport size.
            if (offsetX != 0 || offsetY != 0) {
                width *= 2.0;
                height *= 2.0;
            }
            Tao.OpenGl.Gl.glMatrixMode(Tao.OpenGl.Gl.GL_PROJECTION);
            Tao.OpenGl.Gl.glPushMatrix();
            Tao.OpenGl.Gl.glLoadIdentity();
            Tao.OpenGl.Gl.glOrtho(0.0, (double)this.Width, (double)this.Height, 0.0, -1.0, 1.0);
            Tao.OpenGl.Gl.glMatrixMode(Tao.OpenGl.Gl.GL_MODELVIEW);
            Tao.OpenGl.Gl.glPushMatrix();
            Tao.OpenGl.Gl.glLoadIdentity();
            if (offsetX != 0 || offsetY != 0) {
                Tao.OpenGl.Gl.glTranslated((double)offsetX, (double)offsetY, 0.0);
            }
            Tao.OpenGl.Gl.glScaled(width, height, 1.0);
            // The texture matrix scales the quad's texture coordinates by the quad size divided by
            // the image size, so one repeat spans one image width in pixels. For example, an
            // 800-pixel viewport and a 200-pixel image give 4 tiles; a doubled 1600-pixel quad
            // gives 8 tiles, still 200 pixels each.
            Tao.OpenGl.Gl.glMatrixMode(Tao.OpenGl.Gl.GL_TEXTURE);
            Tao.OpenGl.Gl.glPushMatrix();
            Tao.OpenGl.Gl.glLoadIdentity();
            Tao.OpenGl.Gl.glScaled(width / (double)backgroundImage.Width, height / (double)backgroundImage.Height, 1.0);
            this.DrawQuad(this.UnitQuadDisplayList, true);
            // The texture matrix is popped first so texture coordinates in later draws are no
            // longer scaled. The projection and modelview pops then leave MODELVIEW current.
            Tao.OpenGl.Gl.glMatrixMode(Tao.OpenGl.Gl.GL_TEXTURE);
            Tao.OpenGl.Gl.glPopMatrix();
            Tao.OpenGl.Gl.glMatrixMode(Tao.OpenGl.Gl.GL_PROJECTION);
            Tao.OpenGl.Gl.glPopMatrix();
            Tao.OpenGl.Gl.glMatrixMode(Tao.OpenGl.Gl.GL_MODELVIEW);
            Tao.OpenGl.Gl.glPopMatrix();
            Tao.OpenGl.Gl.glEnable(Tao.OpenGl.Gl.GL_CULL_FACE);
            Tao.OpenGl.Gl.glDepthMask(Tao.OpenGl.Gl.GL_TRUE);
            if (backgroundImage.AlphaChannel) {
                Tao.OpenGl.Gl.glDisable(Tao.OpenGl.Gl.GL_BLEND);
            }
        }

        /// <summary>
        /// Draws the background image through the sky shaders, passing the camera's orientation and
        /// field of view as uniforms. It uses its own program field and clamps the texture at its
        /// edges rather than repeating it. It returns without drawing under the same conditions as
        /// the other image backgrounds.
        /// </summary>
        private void DrawCameraBackground(ICameraNode cameraNode) {
            ITexture backgroundImage;
            if ((backgroundImage = this.BackgroundImage) == null) {
                return;
            }
            int textureId = this.textureCache.TextureToGL(backgroundImage);
            if (textureId < 0) {
                return;
            }
            int program = this.EnsureProgram(ref this.gridBufferId, SceneGraphRenderer.skyVertexSource, SceneGraphRenderer.skyFragmentSource, ref this.markerListId, ref this.shaderHandle21);
            Tao.OpenGl.Gl.glUseProgram(program);
            Torvolio.CyMath.Vector3 eyeDir = new Torvolio.CyMath.Vector3(cameraNode.Direction);
            Torvolio.CyMath.Vector3 upDir = new Torvolio.CyMath.Vector3(cameraNode.Up);
            // leftDir is up cross eye, normalised. upDir is then rebuilt as left cross eye, so it
            // is perpendicular to both even when the camera's up vector was not. An up vector
            // parallel to the view direction gives a zero cross product here.
            Torvolio.CyMath.Vector3 leftDir = Torvolio.CyMath.Vector3.CrossProduct(upDir, eyeDir);
            leftDir.Normalize();
            upDir = Torvolio.CyMath.Vector3.CrossProduct(leftDir, eyeDir);
            double widthScale = 2.0 / (double)this.Width;
            double heightScale = 2.0 / (double)this.Height;
            // Math.Sin and Math.Cos take radians, so FieldOfView is read as radians. Sin over cos
            // is the tangent of half the field of view.
            double halfFov = cameraNode.FieldOfView / 2.0;
            double aspect = (double)this.Height / (double)this.Width;
            double tanHalfFov = Math.Sin(halfFov) / Math.Cos(halfFov);
            // aspect is Height / Width, so leftScale is tan(halfFov) * Width / Height. With a
            // field of view of pi/2 and an 800 by 600 viewport, tan is 1, aspect is 0.75, and
            // leftDir is scaled by about 1.333 while upDir is scaled by 1.
            double leftScale = tanHalfFov / aspect;
            leftDir *= leftScale;
            upDir *= tanHalfFov;
            // One texel short of 1 in each direction: a 512-pixel-wide image gives xMax = 1 -
            // 1/512 = 0.998046875.
            double xMax = 1.0 - 1.0 / (double)backgroundImage.Width;
            double yMax = 1.0 - 1.0 / (double)backgroundImage.Height;
            this.SetUniform(program, "eyeDir", eyeDir);
            this.SetUniform(program, "upDir", upDir);
            this.SetUniform(program, "leftDir", leftDir);
            this.SetUniform(program, "ws", widthScale);
            this.SetUniform(program, "hs", heightScale);
            this.SetUniform(program, "height", this.Height);
            this.SetUniform(program, "xmax", xMax);
            this.SetUniform(program, "ymax", yMax);
            this.SetUniform(program, "tex", 0);
            Tao.OpenGl.Gl.glBindTexture(Tao.OpenGl.Gl.GL_TEXTURE_2D, textureId);
            Tao.OpenGl.Gl.glTexParameteri(Tao.OpenGl.Gl.GL_TEXTURE_2D, Tao.OpenGl.Gl.GL_TEXTURE_WRAP_S, Tao.OpenGl.Gl.GL_CLAMP_TO_EDGE);
            Tao.OpenGl.Gl.glTexParameteri(Tao.OpenGl.Gl.GL_TEXTURE_2D, Tao.OpenGl.Gl.GL_TEXTURE_WRAP_T, Tao.OpenGl.Gl.GL_CLAMP_TO_EDGE);
            if (backgroundImage.AlphaChannel) {
                Tao.OpenGl.Gl.glEnable(Tao.OpenGl.Gl.GL_BLEND);
                Tao.OpenGl.Gl.glBlendFunc(Tao.OpenGl.Gl.GL_ONE_MINUS_SRC_ALPHA, Tao.OpenGl.Gl.GL_SRC_ALPHA);
            }
            Tao.OpenGl.Gl.glDepthMask(Tao.OpenGl.Gl.GL_FALSE);
            Tao.OpenGl.Gl.glDisable(Tao.OpenGl.Gl.GL_CULL_FACE);
            double width = (double)this.Width;
            double height = (double)this.Height;
            Tao.OpenGl.Gl.glMatrixMode(Tao.OpenGl.Gl.GL_PROJECTION);
            Tao.OpenGl.Gl.glPushMatrix();
            Tao.OpenGl.Gl.glLoadIdentity();
            Tao.OpenGl.Gl.glOrtho(0.0, width, height, 0.0, -1.0, 1.0);
            Tao.OpenGl.Gl.glMatrixMode(Tao.OpenGl.Gl.GL_MODELVIEW);
            Tao.OpenGl.Gl.glPushMatrix();
            Tao.OpenGl.Gl.glLoadIdentity();
            Tao.OpenGl.Gl.glScaled(width, height, 1.0);
            // Passing false selects the regular normal buffer in DrawQuad, unlike the three image
            // backgrounds.
            this.DrawQuad(this.UnitQuadDisplayList, false);
            Tao.OpenGl.Gl.glMatrixMode(Tao.OpenGl.Gl.GL_PROJECTION);
            Tao.OpenGl.Gl.glPopMatrix();
            Tao.OpenGl.Gl.glMatrixMode(Tao.OpenGl.Gl.GL_MODELVIEW);
            Tao.OpenGl.Gl.glPopMatrix();
            Tao.OpenGl.Gl.glEnable(Tao.OpenGl.Gl.GL_CULL_FACE);
            Tao.OpenGl.Gl.glDepthMask(Tao.OpenGl.Gl.GL_TRUE);
            if (backgroundImage.AlphaChannel) {
                Tao.OpenGl.Gl.glDisable(Tao.OpenGl.Gl.GL_BLEND);
            }
        }

        /// <summary>
        /// Fills the viewport with the gradient shader, using the same camera basis and scaling as
        /// DrawCameraBackground. The four colour uniforms come from HighColor, TopColor, LowColor
        /// and BottomColor. No texture is bound and blending is not touched. The program has its
        /// own field but shares the sky vertex shader slot markerListId with DrawCameraBackground,
        /// so that shader is compiled once for both.
        /// </summary>
        private void DrawGradientBackground(ICameraNode cameraNode) {
            int program = this.EnsureProgram(ref this.cursorBufferId, SceneGraphRenderer.skyVertexSource, SceneGraphRenderer.gradientFragmentSource, ref this.markerListId, ref this.gradientFragmentShader);
            Torvolio.CyMath.Vector3 eyeDir = new Torvolio.CyMath.Vector3(cameraNode.Direction);
            Torvolio.CyMath.Vector3 upDir = new Torvolio.CyMath.Vector3(cameraNode.Up);
            Torvolio.CyMath.Vector3 leftDir = Torvolio.CyMath.Vector3.CrossProduct(upDir, eyeDir);
            leftDir.Normalize();
            upDir = Torvolio.CyMath.Vector3.CrossProduct(leftDir, eyeDir);
            double widthScale = 2.0 / (double)this.Width;
            double heightScale = 2.0 / (double)this.Height;
            double halfFov = cameraNode.FieldOfView / 2.0;
            double aspect = (double)this.Height / (double)this.Width;
            double tanHalfFov = Math.Sin(halfFov) / Math.Cos(halfFov);
            double leftScale = tanHalfFov / aspect;
            leftDir *= leftScale;
            upDir *= tanHalfFov;
            // The program is made current only after the camera vectors are computed, but still
            // before any uniform is set, which is what the SetUniform overloads need.
            Tao.OpenGl.Gl.glUseProgram(program);
            this.SetUniform(program, "eyeDir", eyeDir);
            this.SetUniform(program, "upDir", upDir);
            this.SetUniform(program, "leftDir", leftDir);
            this.SetUniform(program, "ws", widthScale);
            this.SetUniform(program, "hs", heightScale);
            this.SetUniform(program, "height", this.Height);
            this.SetUniform(program, "highColor", this.HighColor);
            this.SetUniform(program, "topColor", this.TopColor);
            this.SetUniform(program, "lowColor", this.LowColor);
            this.SetUniform(program, "bottomColor", this.BottomColor);
            Tao.OpenGl.Gl.glDepthMask(Tao.OpenGl.Gl.GL_FALSE);
            Tao.OpenGl.Gl.glDisable(Tao.OpenGl.Gl.GL_CULL_FACE);
            double width = (double)this.Width;
            double height = (double)this.Height;
            Tao.OpenGl.Gl.glMatrixMode(Tao.OpenGl.Gl.GL_PROJECTION);
            Tao.OpenGl.Gl.glPushMatrix();
            Tao.OpenGl.Gl.glLoadIdentity();
            Tao.OpenGl.Gl.glOrtho(0.0, width, height, 0.0, -1.0, 1.0);
            Tao.OpenGl.Gl.glMatrixMode(Tao.OpenGl.Gl.GL_MODELVIEW);
            Tao.OpenGl.Gl.glPushMatrix();
            Tao.OpenGl.Gl.glLoadIdentity();
            Tao.OpenGl.Gl.glScaled(width, height, 1.0);
            this.DrawQuad(this.UnitQuadDisplayList, false);
            Tao.OpenGl.Gl.glMatrixMode(Tao.OpenGl.Gl.GL_PROJECTION);
            Tao.OpenGl.Gl.glPopMatrix();
            Tao.OpenGl.Gl.glMatrixMode(Tao.OpenGl.Gl.GL_MODELVIEW);
            Tao.OpenGl.Gl.glPopMatrix();
            Tao.OpenGl.Gl.glEnable(Tao.OpenGl.Gl.GL_CULL_FACE);
            Tao.OpenGl.Gl.glDepthMask(Tao.OpenGl.Gl.GL_TRUE);
        }

        /// <summary>
        /// Builds a square framebuffer of side shadowMapSize with a colour renderbuffer and a depth
        /// renderbuffer, using the formats from glProperties. The handles are stored in
        /// fboDepthBuffer, colorRenderbuffer and depthRenderbuffer. The framebuffer held in
        /// previousFramebuffer is bound again on both exits, so that field must hold the binding to
        /// return to.
        /// </summary>
        private void CreateFramebuffer() {
            int[] ids = new int[1];
            // The size is clamped to the largest texture size the context reports, and the clamped
            // value is written back for later users. For example, a requested 8192 with a limit of
            // 4096 becomes 4096.
            if (this.shadowMapSize > this.glProperties.MaxTexSize) {
                this.shadowMapSize = this.glProperties.MaxTexSize;
            }
            // The same one-element array receives each generated handle in turn, so each id is
            // copied into its field before the next glGen call overwrites the array.
            Tao.OpenGl.Gl.glGenFramebuffersEXT(1, ids);
            this.fboDepthBuffer = ids[0];
            Tao.OpenGl.Gl.glBindFramebufferEXT(Tao.OpenGl.Gl.GL_FRAMEBUFFER_EXT, this.fboDepthBuffer);
            Tao.OpenGl.Gl.glGenRenderbuffersEXT(1, ids);
            this.colorRenderbuffer = ids[0];
            Tao.OpenGl.Gl.glBindRenderbufferEXT(Tao.OpenGl.Gl.GL_RENDERBUFFER_EXT, this.colorRenderbuffer);
            Tao.OpenGl.Gl.glRenderbufferStorageEXT(Tao.OpenGl.Gl.GL_RENDERBUFFER_EXT, this.glProperties.FBOColorMode, this.shadowMapSize, this.shadowMapSize);
            Tao.OpenGl.Gl.glFramebufferRenderbufferEXT(Tao.OpenGl.Gl.GL_FRAMEBUFFER_EXT, Tao.OpenGl.Gl.GL_COLOR_ATTACHMENT0_EXT, Tao.OpenGl.Gl.GL_RENDERBUFFER_EXT, this.colorRenderbuffer);
            Tao.OpenGl.Gl.glGenRenderbuffersEXT(1, ids);
            this.depthRenderbuffer = ids[0];
            Tao.OpenGl.Gl.glBindRenderbufferEXT(Tao.OpenGl.Gl.GL_RENDERBUFFER_EXT, this.depthRenderbuffer);
            Tao.OpenGl.Gl.glRenderbufferStorageEXT(Tao.OpenGl.Gl.GL_RENDERBUFFER_EXT, this.glProperties.FBODepthMode, this.shadowMapSize, this.shadowMapSize);
            Tao.OpenGl.Gl.glFramebufferRenderbufferEXT(Tao.OpenGl.Gl.GL_FRAMEBUFFER_EXT, Tao.OpenGl.Gl.GL_DEPTH_ATTACHMENT_EXT, Tao.OpenGl.Gl.GL_RENDERBUFFER_EXT, this.depthRenderbuffer);
            int status;
            // Any status but GL_FRAMEBUFFER_COMPLETE_EXT turns shadow mapping off for
            // good on this renderer and restores the previous binding before logging.
            if ((status = Tao.OpenGl.Gl.glCheckFramebufferStatusEXT(Tao.OpenGl.Gl.GL_FRAMEBUFFER_EXT)) != Tao.OpenGl.Gl.GL_FRAMEBUFFER_COMPLETE_EXT) {
                this.glProperties.CanDoShadowMapping = false;
                Tao.OpenGl.Gl.glBindFramebufferEXT(Tao.OpenGl.Gl.GL_FRAMEBUFFER_EXT, this.previousFramebuffer);
                Tao.OpenGl.Gl.glBindTexture(Tao.OpenGl.Gl.GL_TEXTURE_2D, 0);
                this.CheckFramebufferStatus("RenderShadowMap()", status);
                return;
            }
            // On success only the previous framebuffer binding is restored; the new framebuffer
            // and its renderbuffers stay allocated in the stored fields.
            Tao.OpenGl.Gl.glBindFramebufferEXT(Tao.OpenGl.Gl.GL_FRAMEBUFFER_EXT, this.previousFramebuffer);
        }
    }
}
