/*
 * Holds the GLSL sources for the renderer's shader programs as static strings, split into vertex
 * and fragment stages for directional, point and spot lights in plain, normal-mapped and shadowed
 * variants, plus unlit, sky, gradient and depth-encoding passes. Paired stages share data only
 * through varyings with matching names, so renaming one side can make linking fail or leave a
 * value unset. Geometry arrives through the fixed-function built-ins, and texture matrix 2 must
 * hold the eye-to-shadow transform before any shadowed draw. Cube shadow maps store distance
 * divided by zFar as three base-256 digits, so the encoding and decoding shaders must agree on the
 * weights and on zFar.
 */
using System.Drawing;
using System.Windows.Forms;
using OpenTK;
using OpenTK.Platform;
using OpenTK.Graphics;
using OpenTK.Graphics.OpenGL;

namespace App.Rendering
{
  internal partial class SceneGraphRenderer : SceneRenderer
  {
    #region Vertex Shaders:

    /// <summary>
    /// Position-only transform. ftransform gives the same result as the fixed-function pipeline, so
    /// depth from this pass matches other passes that use ftransform or no shader.
    /// </summary>
    private static string fixedColorVertexSource =
    "void main()                   \n" +
    "{                             \n" +
    "  gl_Position = ftransform(); \n" +
    "}                             \n";

    /// <summary>
    /// Position through ftransform plus texture coordinate 0 transformed by texture matrix 0.
    /// Scaling or offsets set on that matrix therefore reach the fragment shader.
    /// </summary>
    private static string shadowTexturedVertexSource =
    "void main()                                                 \n" +
    "{                                                           \n" +
    "  gl_Position    = ftransform();                            \n" +
    "  gl_TexCoord[0] = gl_TextureMatrix[0] * gl_MultiTexCoord0; \n" +
    "}                                                           \n";

    /// <summary>
    /// Per-fragment directional lighting. The normal goes through gl_NormalMatrix so non-uniform
    /// scaling in the model-view keeps it perpendicular to the surface. eye_dir uses the negated
    /// eye-space position, because the eye sits at the origin of eye space. Dividing by w first
    /// keeps that direction right when w is not 1. Texture coordinate 0 is passed through texture
    /// matrix 0, so texture transforms set there still apply.
    /// </summary>
    private static string directionalVertexSource =
    "// Interpolated values passed to the fragment shader:        \n" +
    "varying vec3 normal;  // Current fragment normal.            \n" +
    "varying vec3 eye_dir; // Points towards the eye position.    \n" +
    "                                                             \n" +
    "void main ()                                                 \n" +
    "{                                                            \n" +
    "  // Transform vertex normal into eye space:                 \n" +
    "  normal = gl_NormalMatrix * gl_Normal;                      \n" +
    "                                                             \n" +
    "  // Transform vertex position into eye space:               \n" +
    "  vec4 position = gl_ModelViewMatrix * gl_Vertex;            \n" +
    "                                                             \n" +
    "  // Calc vertex to eye direction:                           \n" +
    "  eye_dir = -normalize(vec3(position) / position.w);         \n" +
    "                                                             \n" +
    "  // Transform GL coordinates:                               \n" +
    "  gl_Position    = ftransform();                             \n" +
    "  gl_TexCoord[0] = gl_TextureMatrix[0] * gl_MultiTexCoord0;  \n" +
    "}                                                            \n";

    /// <summary>
    /// Directional lighting plus a shadow-map coordinate. Texture matrix 2 multiplies the eye-space
    /// position, not gl_Vertex. Before drawing, the application must therefore load that matrix
    /// with the whole transform from this camera's eye space into the light's shadow-map space. For
    /// a 2D map that includes the scale and offset into 0..1, since shadow2DProj expects texture
    /// coordinates after the divide by q. eye_dir divides by w before normalising, which keeps it
    /// correct for model-view matrices with a non-unit w. ftransform reproduces the fixed-function
    /// transform, so depth values match passes drawn without a shader.
    /// </summary>
    private static string shadowDirectionalVertexSource =
    "// Interpolated values passed to the fragment shader:                  \n" +
    "varying vec3 normal;     // Current fragment normal.                   \n" +
    "varying vec3 eye_dir;    // Points towards the eye position.           \n" +
    "varying vec4 projShadow; // Vertex, projected into the shadow map.     \n" +
    "                                                                       \n" +
    "void main ()                                                           \n" +
    "{                                                                      \n" +
    "  // Transform vertex normal into eye space:                           \n" +
    "  normal = gl_NormalMatrix * gl_Normal;                                \n" +
    "                                                                       \n" +
    "  // Transform vertex position into eye space:                         \n" +
    "  vec4 position = gl_ModelViewMatrix * gl_Vertex;                      \n" +
    "                                                                       \n" +
    "  // Calc vertex to eye direction:                                     \n" +
    "  eye_dir = -normalize(vec3(position) / position.w);                   \n" +
    "                                                                       \n" +
    "  // Transform vertex position into shadow map:                        \n" +
    "  projShadow = gl_TextureMatrix[2] * position; \n" +
    "                                                                       \n" +
    "  // Transform GL coordinates:                                         \n" +
    "  gl_Position    = ftransform();                                       \n" +
    "  gl_TexCoord[0] = gl_TextureMatrix[0] * gl_MultiTexCoord0;            \n" +
    "}                                                                      \n";

    /// <summary>
    /// Normal-mapped directional lighting. The tangent frame is built in eye space from the normal
    /// and the per-vertex attribute named tangent, which the application must supply. lt_dir and
    /// eye_dir are then rewritten as their components along t, b and n. The normal-map value can
    /// therefore be used directly as N in the fragment shader. lt_dir must be an eye-space
    /// direction pointing toward the light. b is always cross(n, t), so normal maps must follow
    /// that handedness. For (t, b, n) to be orthonormal, the tangent must be perpendicular to the
    /// normal. The fragment shader normalises the outputs again, because interpolating unit vectors
    /// shortens them.
    /// </summary>
    private static string normalDirectionalVertexSource =
    "// Interpolated values passed to the fragment shader:        \n" +
    "varying vec3 eye_dir;    // Points towards the eye position. \n" +
    "varying vec3 lt_dir_obj; // Light direction in object space. \n" +
    "uniform vec3 lt_dir;     // Points towards the light source. \n" +
    "                                                             \n" +
    "// Custom attributes:                                        \n" +
    "attribute vec3 tangent;  // Current tangent.                 \n" +
    "                                                             \n" +
    "void main ()                                                 \n" +
    "{                                                            \n" +
    "  // Transform vertex position into eye space:               \n" +
    "  vec4 position = gl_ModelViewMatrix * gl_Vertex;            \n" +
    "                                                             \n" +
    "  // Calc vertex to eye direction:                           \n" +
    "  eye_dir = -normalize(vec3(position) / position.w);         \n" +
    "                                                             \n" +
    "  // Build tangent space:                                    \n" +
    "  vec3 n = normalize(gl_NormalMatrix * gl_Normal);           \n" +
    "  vec3 t = normalize(gl_NormalMatrix * tangent);             \n" +
    "  vec3 b = cross(n, t);                                      \n" +
    "                                                             \n" +
    "  // Transform light direction into object space:            \n" +
    "  vec3 v;                                                    \n" +
    "  v.x = dot(lt_dir, t);                                      \n" +
    "  v.y = dot(lt_dir, b);                                      \n" +
    "  v.z = dot(lt_dir, n);                                      \n" +
    "  lt_dir_obj = normalize(v);                                 \n" +
    "                                                             \n" +
    "  // Transform eye direction into object space:              \n" +
    "  v.x = dot(eye_dir, t);                                     \n" +
    "  v.y = dot(eye_dir, b);                                     \n" +
    "  v.z = dot(eye_dir, n);                                     \n" +
    "  eye_dir = normalize(v);                                    \n" +
    "                                                             \n" +
    "  // Transform GL coordinates:                               \n" +
    "  gl_Position    = ftransform();                             \n" +
    "  gl_TexCoord[0] = gl_TextureMatrix[0] * gl_MultiTexCoord0;  \n" +
    "}                                                            \n";

    /// <summary>
    /// Normal-mapped directional lighting with a shadow coordinate. projShadow recomputes
    /// gl_ModelViewMatrix * gl_Vertex, which is the same eye-space position held in position.
    /// Texture matrix 2 needs the same eye-to-shadow-map transform as in shadowDirectionalVertexSource. The
    /// shadow coordinate stays in eye space, while eye_dir and lt_dir_obj are rewritten as t, b, n
    /// coordinates.
    /// </summary>
    private static string shadowNormalDirectionalVertexSource =
    "// Interpolated values passed to the fragment shader:                  \n" +
    "varying vec3 eye_dir;    // Points towards the eye position.           \n" +
    "varying vec3 lt_dir_obj; // Light direction in object space.           \n" +
    "uniform vec3 lt_dir;     // Points towards the light source.           \n" +
    "varying vec4 projShadow; // Vertex, projected into the shadow map.     \n" +
    "                                                                       \n" +
    "// Custom attributes:                                                  \n" +
    "attribute vec3 tangent;  // Current tangent.                           \n" +
    "                                                                       \n" +
    "void main ()                                                           \n" +
    "{                                                                      \n" +
    "  // Transform vertex position into eye space:                         \n" +
    "  vec4 position = gl_ModelViewMatrix * gl_Vertex;                      \n" +
    "                                                                       \n" +
    "  // Calc vertex to eye direction:                                     \n" +
    "  eye_dir = -normalize(vec3(position) / position.w);                   \n" +
    "                                                                       \n" +
    "  // Build tangent space:                                              \n" +
    "  vec3 n = normalize(gl_NormalMatrix * gl_Normal);                     \n" +
    "  vec3 t = normalize(gl_NormalMatrix * tangent);                       \n" +
    "  vec3 b = cross(n, t);                                                \n" +
    "                                                                       \n" +
    "  // Transform light direction into object space:                      \n" +
    "  vec3 v;                                                              \n" +
    "  v.x = dot(lt_dir, t);                                                \n" +
    "  v.y = dot(lt_dir, b);                                                \n" +
    "  v.z = dot(lt_dir, n);                                                \n" +
    "  lt_dir_obj = normalize(v);                                           \n" +
    "                                                                       \n" +
    "  // Transform eye direction into object space:                        \n" +
    "  v.x = dot(eye_dir, t);                                               \n" +
    "  v.y = dot(eye_dir, b);                                               \n" +
    "  v.z = dot(eye_dir, n);                                               \n" +
    "  eye_dir = normalize(v);                                              \n" +
    "                                                                       \n" +
    "  // Transform vertex position into shadow map:                        \n" +
    "  projShadow = gl_TextureMatrix[2] * (gl_ModelViewMatrix * gl_Vertex); \n" +
    "                                                                       \n" +
    "  // Transform GL coordinates:                                         \n" +
    "  gl_Position    = ftransform();                                       \n" +
    "  gl_TexCoord[0] = gl_TextureMatrix[0] * gl_MultiTexCoord0;            \n" +
    "}                                                                      \n";

    /// <summary>
    /// Point lighting vertex stage. It passes the full eye-space position rather than a light
    /// direction, so the fragment shader can compute the direction and distance to lt_pos per
    /// pixel. That keeps lighting correct inside large triangles near the light. The normal is left
    /// unnormalised here and normalised per fragment.
    /// </summary>
    private static string pointVertexSource =
    "// Interpolated values passed to the fragment shader:       \n" +
    "varying vec3 normal;     // Current fragment normal.        \n" +
    "varying vec4 position;   // Current fragment position.      \n" +
    "                                                            \n" +
    "void main ()                                                \n" +
    "{                                                           \n" +
    "  // Transform vertex position into eye space:              \n" +
    "  position = gl_ModelViewMatrix * gl_Vertex;                \n" +
    "                                                            \n" +
    "  // Transform vertex normal into eye space:                \n" +
    "  normal = gl_NormalMatrix * gl_Normal;                     \n" +
    "                                                            \n" +
    "  // Transform GL coordinates:                              \n" +
    "  gl_Position    = ftransform();                            \n" +
    "  gl_TexCoord[0] = gl_TextureMatrix[0] * gl_MultiTexCoord0; \n" +
    "}                                                           \n";

    /// <summary>
    /// Point lighting with a shadow coordinate taken from the eye-space position through texture
    /// matrix 2. The fragment shader uses the result as a direction and a distance from the light,
    /// not as a projected coordinate. So texture matrix 2 must map eye space to a space centred on
    /// the light, in the same units the cube depth pass stored. position is passed as a full vec4,
    /// so the fragment shader can divide by w and compute the light direction per pixel.
    /// </summary>
    private static string shadowPointVertexSource =
    "// Interpolated values passed to the fragment shader:                  \n" +
    "varying vec3 normal;     // Current fragment normal.                   \n" +
    "varying vec4 position;   // Current fragment position.                 \n" +
    "varying vec4 projShadow; // Vertex, projected into the shadow map.     \n" +
    "                                                                       \n" +
    "void main ()                                                           \n" +
    "{                                                                      \n" +
    "  // Transform vertex position into eye space:                         \n" +
    "  position = gl_ModelViewMatrix * gl_Vertex;                           \n" +
    "                                                                       \n" +
    "  // Transform vertex normal into eye space:                           \n" +
    "  normal = gl_NormalMatrix * gl_Normal;                                \n" +
    "                                                                       \n" +
    "  // Transform vertex position into shadow map:                        \n" +
    "  projShadow = gl_TextureMatrix[2] * position;                         \n" +
    "                                                                       \n" +
    "  // Transform GL coordinates:                                         \n" +
    "  gl_Position    = ftransform();                                       \n" +
    "  gl_TexCoord[0] = gl_TextureMatrix[0] * gl_MultiTexCoord0;            \n" +
    "}                                                                      \n";

    /// <summary>
    /// Normal-mapped point lighting. Light direction and distance are computed per vertex from the
    /// eye-space position and lt_pos, which must also be in eye space. The direction is rewritten
    /// along t, b and n, and the distance is passed through for attenuation. Both are interpolated
    /// linearly. On large triangles close to the light they therefore differ from exact per-pixel
    /// values. For example, halfway between vertices 1 and 9 units from the light, lt_dist reads 5
    /// even if the true distance is smaller. pos3 divides by w before either use.
    /// </summary>
    private static string normalPointVertexSource =
    "// Light source parameters:                                   \n" +
    "uniform vec3 lt_pos;  // Position of the light source.        \n" +
    "                                                              \n" +
    "// Interpolated values passed to the fragment shader:         \n" +
    "varying vec3  eye_dir;    // Points towards the eye position. \n" +
    "varying vec3  lt_dir_obj; // Light direction in object space. \n" +
    "varying float lt_dist;    // Distance to the light source.    \n" +
    "                                                              \n" +
    "// Custom attributes:                                         \n" +
    "attribute vec3 tangent;  // Current tangent.                  \n" +
    "                                                              \n" +
    "void main ()                                                  \n" +
    "{                                                             \n" +
    "  // Transform vertex position into eye space:                \n" +
    "  vec4 position = gl_ModelViewMatrix * gl_Vertex;             \n" +
    "  vec3 pos3     = vec3(position) / position.w;                \n" +
    "                                                              \n" +
    "  // Calc vertex to eye direction:                            \n" +
    "  eye_dir = -normalize(pos3);                                 \n" +
    "                                                              \n" +
    "  // Build tangent space:                                     \n" +
    "  vec3 n = normalize(gl_NormalMatrix * gl_Normal);            \n" +
    "  vec3 t = normalize(gl_NormalMatrix * tangent);              \n" +
    "  vec3 b = cross(n, t);                                       \n" +
    "                                                              \n" +
    "  // Vertex to light direction and distance:                  \n" +
    "  vec3 L      = lt_pos - pos3;                                \n" +
    "  lt_dist     = length(L);                                    \n" +
    "  vec3 lt_dir = normalize(L);                                 \n" +
    "                                                              \n" +
    "  // Transform light direction into object space:             \n" +
    "  vec3 v;                                                     \n" +
    "  v.x = dot(lt_dir, t);                                       \n" +
    "  v.y = dot(lt_dir, b);                                       \n" +
    "  v.z = dot(lt_dir, n);                                       \n" +
    "  lt_dir_obj = normalize(v);                                  \n" +
    "                                                              \n" +
    "  // Transform eye direction into object space:               \n" +
    "  v.x = dot(eye_dir, t);                                      \n" +
    "  v.y = dot(eye_dir, b);                                      \n" +
    "  v.z = dot(eye_dir, n);                                      \n" +
    "  eye_dir = normalize(v);                                     \n" +
    "                                                              \n" +
    "  // Transform GL coordinates:                                \n" +
    "  gl_Position    = ftransform();                              \n" +
    "  gl_TexCoord[0] = gl_TextureMatrix[0] * gl_MultiTexCoord0;   \n" +
    "}                                                             \n";

    /// <summary>
    /// Normal-mapped point lighting with a cube-map shadow coordinate. Light direction and distance
    /// come from the per-vertex eye-space position and are interpolated. projShadow is taken from
    /// the untransformed eye-space position. The cube lookup in the fragment shader therefore
    /// measures the exact fragment distance, while attenuation uses the interpolated lt_dist.
    /// lt_pos must be in eye space. Texture matrix 2 must put the light at the origin, matching the
    /// cube depth pass.
    /// </summary>
    private static string shadowNormalPointVertexSource =
    "// Light source parameters:                                            \n" +
    "uniform vec3 lt_pos;  // Position of the light source.                 \n" +
    "                                                                       \n" +
    "// Interpolated values passed to the fragment shader:                  \n" +
    "varying vec3  eye_dir;    // Points towards the eye position.          \n" +
    "varying vec3  lt_dir_obj; // Light direction in object space.          \n" +
    "varying float lt_dist;    // Distance to the light source.             \n" +
    "varying vec4  projShadow; // Vertex, projected into the shadow map.    \n" +
    "                                                                       \n" +
    "// Custom attributes:                                                  \n" +
    "attribute vec3 tangent;  // Current tangent.                           \n" +
    "                                                                       \n" +
    "void main ()                                                           \n" +
    "{                                                                      \n" +
    "  // Transform vertex position into eye space:                         \n" +
    "  vec4 position = gl_ModelViewMatrix * gl_Vertex;                      \n" +
    "  vec3 pos3     = vec3(position) / position.w;                         \n" +
    "                                                                       \n" +
    "  // Calc vertex to eye direction:                                     \n" +
    "  eye_dir = -normalize(pos3);                                          \n" +
    "                                                                       \n" +
    "  // Build tangent space:                                              \n" +
    "  vec3 n = normalize(gl_NormalMatrix * gl_Normal);                     \n" +
    "  vec3 t = normalize(gl_NormalMatrix * tangent);                       \n" +
    "  vec3 b = cross(n, t);                                                \n" +
    "                                                                       \n" +
    "  // Vertex to light direction and distance:                           \n" +
    "  vec3 L      = lt_pos - pos3;                                         \n" +
    "  lt_dist     = length(L);                                             \n" +
    "  vec3 lt_dir = normalize(L);                                          \n" +
    "                                                                       \n" +
    "  // Transform light direction into object space:                      \n" +
    "  vec3 v;                                                              \n" +
    "  v.x = dot(lt_dir, t);                                                \n" +
    "  v.y = dot(lt_dir, b);                                                \n" +
    "  v.z = dot(lt_dir, n);                                                \n" +
    "  lt_dir_obj = normalize(v);                                           \n" +
    "                                                                       \n" +
    "  // Transform eye direction into object space:                        \n" +
    "  v.x = dot(eye_dir, t);                                               \n" +
    "  v.y = dot(eye_dir, b);                                               \n" +
    "  v.z = dot(eye_dir, n);                                               \n" +
    "  eye_dir = normalize(v);                                              \n" +
    "                                                                       \n" +
    "  // Transform vertex position into shadow map:                        \n" +
    "  projShadow = gl_TextureMatrix[2] * (gl_ModelViewMatrix * gl_Vertex); \n" +
    "                                                                       \n" +
    "  // Transform GL coordinates:                                         \n" +
    "  gl_Position    = ftransform();                                       \n" +
    "  gl_TexCoord[0] = gl_TextureMatrix[0] * gl_MultiTexCoord0;            \n" +
    "}                                                                      \n";

    /// <summary>
    /// Spot lighting vertex stage, with the same outputs as pointVertexSource. The fragment shader
    /// computes direction, distance and the cone test per pixel from the eye-space position and
    /// normal. lt_pos and beam_dir must therefore be eye-space values.
    /// </summary>
    private static string spotVertexSource =
    "// Interpolated values passed to the fragment shader:        \n" +
    "varying vec3 normal;   // Current fragment normal.           \n" +
    "varying vec4 position; // Current fragment position.         \n" +
    "                                                             \n" +
    "void main ()                                                 \n" +
    "{                                                            \n" +
    "  // Transform vertex position into eye space:               \n" +
    "  position = gl_ModelViewMatrix * gl_Vertex;                 \n" +
    "                                                             \n" +
    "  // Transform vertex normal into eye space:                 \n" +
    "  normal = gl_NormalMatrix * gl_Normal;                      \n" +
    "                                                             \n" +
    "  // Transform GL coordinates:                               \n" +
    "  gl_Position    = ftransform();                             \n" +
    "  gl_TexCoord[0] = gl_TextureMatrix[0] * gl_MultiTexCoord0;  \n" +
    "}                                                            \n";

    /// <summary>
    /// Same outputs as shadowPointVertexSource, used with a 2D shadow map. Here projShadow feeds
    /// shadow2DProj, so texture matrix 2 must carry the light's projection plus the scale and
    /// offset into 0..1. Position and normal are passed in eye space. lt_pos and beam_dir in the
    /// fragment shader must therefore be given in eye space as well.
    /// </summary>
    private static string shadowSpotVertexSource =
    "// Interpolated values passed to the fragment shader:                  \n" +
    "varying vec3 normal;     // Current fragment normal.                   \n" +
    "varying vec4 position;   // Current fragment position.                 \n" +
    "varying vec4 projShadow; // Vertex, projected into the shadow map.     \n" +
    "                                                                       \n" +
    "void main ()                                                           \n" +
    "{                                                                      \n" +
    "  // Transform vertex position into eye space:                         \n" +
    "  position = gl_ModelViewMatrix * gl_Vertex;                           \n" +
    "                                                                       \n" +
    "  // Transform vertex normal into eye space:                           \n" +
    "  normal = gl_NormalMatrix * gl_Normal;                                \n" +
    "                                                                       \n" +
    "  // Transform vertex position into shadow map:                        \n" +
    "  projShadow = gl_TextureMatrix[2] * position;                         \n" +
    "                                                                       \n" +
    "  // Transform GL coordinates:                                         \n" +
    "  gl_Position    = ftransform();                                       \n" +
    "  gl_TexCoord[0] = gl_TextureMatrix[0] * gl_MultiTexCoord0;            \n" +
    "}                                                                      \n";

    /// <summary>
    /// Normal-mapped spot lighting. beam_dir goes through the same t, b, n projection as the light
    /// direction, and both are normalised. The cone test can then use a plain dot product in the
    /// fragment shader, whatever length beam_dir had. lt_pos and beam_dir must be given in eye
    /// space. The beam must use the same sign convention as spotFragmentSource, where dot(L,
    /// beam_dir) is compared against a_min and a_max.
    /// </summary>
    private static string normalSpotVertexSource =
    "// Light source parameters:                                  \n" +
    "uniform vec3 lt_pos;     // Position of the light source.    \n" +
    "uniform vec3 beam_dir;   // Light source direction.          \n" +
    "                                                             \n" +
    "// Interpolated values passed to the fragment shader:        \n" +
    "varying vec3  eye_dir;      // Points towards the eye position. \n" +
    "varying vec3  lt_dir_obj;   // Light direction in object space. \n" +
    "varying float lt_dist;      // Distance to the light source.    \n" +
    "varying vec3  beam_dir_obj; // Light source direction.                        \n" +
    "                                                             \n" +
    "// Custom attributes:                                        \n" +
    "attribute vec3 tangent;  // Current tangent.                 \n" +
    "                                                             \n" +
    "void main ()                                                 \n" +
    "{                                                            \n" +
    "  // Transform vertex position into eye space:               \n" +
    "  vec4 position = gl_ModelViewMatrix * gl_Vertex;            \n" +
    "  vec3 pos3     = vec3(position) / position.w;               \n" +
    "                                                             \n" +
    "  // Calc vertex to eye direction:                           \n" +
    "  eye_dir = -normalize(pos3);                                \n" +
    "                                                             \n" +
    "  // Build tangent space:                                    \n" +
    "  vec3 n = normalize(gl_NormalMatrix * gl_Normal);           \n" +
    "  vec3 t = normalize(gl_NormalMatrix * tangent);             \n" +
    "  vec3 b = cross(n, t);                                      \n" +
    "                                                             \n" +
    "  // Vertex to light direction and distance:                 \n" +
    "  vec3 L      = lt_pos - pos3;                               \n" +
    "  lt_dist     = length(L);                                   \n" +
    "  vec3 lt_dir = normalize(L);                                \n" +
    "                                                             \n" +
    "  // Transform light direction into object space:            \n" +
    "  vec3 v;                                                    \n" +
    "  v.x = dot(lt_dir, t);                                      \n" +
    "  v.y = dot(lt_dir, b);                                      \n" +
    "  v.z = dot(lt_dir, n);                                      \n" +
    "  lt_dir_obj = normalize(v);                                 \n" +
    "                                                             \n" +
    "  // Transform beam direction into object space:             \n" +
    "  v.x = dot(beam_dir, t);                                    \n" +
    "  v.y = dot(beam_dir, b);                                    \n" +
    "  v.z = dot(beam_dir, n);                                    \n" +
    "  beam_dir_obj = normalize(v);                               \n" +
    "                                                             \n" +
    "  // Transform eye direction into object space:              \n" +
    "  v.x = dot(eye_dir, t);                                     \n" +
    "  v.y = dot(eye_dir, b);                                     \n" +
    "  v.z = dot(eye_dir, n);                                     \n" +
    "  eye_dir = normalize(v);                                    \n" +
    "                                                             \n" +
    "  // Transform GL coordinates:                               \n" +
    "  gl_Position    = ftransform();                             \n" +
    "  gl_TexCoord[0] = gl_TextureMatrix[0] * gl_MultiTexCoord0;  \n" +
    "}                                                            \n";

    /// <summary>
    /// Normal-mapped spot lighting with a 2D shadow coordinate. It combines normalSpotVertexSource
    /// with the shadow transform of shadowSpotVertexSource. beam_dir and the light direction are both
    /// expressed along t, b and n, so the fragment shader's cone test compares vectors in one
    /// frame. Texture matrix 2 must map eye space into the light's 0..1 shadow-map space.
    /// </summary>
    private static string shadowNormalSpotVertexSource =
    "// Light source parameters:                                            \n" +
    "uniform vec3 lt_pos;     // Position of the light source.              \n" +
    "uniform vec3 beam_dir;   // Light source direction.                    \n" +
    "                                                                       \n" +
    "// Interpolated values passed to the fragment shader:                  \n" +
    "varying vec3  eye_dir;      // Points towards the eye position.        \n" +
    "varying vec3  lt_dir_obj;   // Light direction in object space.        \n" +
    "varying float lt_dist;      // Distance to the light source.           \n" +
    "varying vec3  beam_dir_obj; // Light source direction.                 \n" +
    "varying vec4  projShadow;   // Vertex, projected into the shadow map.  \n" +
    "                                                                       \n" +
    "// Custom attributes:                                                  \n" +
    "attribute vec3 tangent;  // Current tangent.                           \n" +
    "                                                                       \n" +
    "void main ()                                                           \n" +
    "{                                                                      \n" +
    "  // Transform vertex position into eye space:                         \n" +
    "  vec4 position = gl_ModelViewMatrix * gl_Vertex;                      \n" +
    "  vec3 pos3     = vec3(position) / position.w;                         \n" +
    "                                                                       \n" +
    "  // Calc vertex to eye direction:                                     \n" +
    "  eye_dir = -normalize(pos3);                                          \n" +
    "                                                                       \n" +
    "  // Build tangent space:                                              \n" +
    "  vec3 n = normalize(gl_NormalMatrix * gl_Normal);                     \n" +
    "  vec3 t = normalize(gl_NormalMatrix * tangent);                       \n" +
    "  vec3 b = cross(n, t);                                                \n" +
    "                                                                       \n" +
    "  // Vertex to light direction and distance:                           \n" +
    "  vec3 L      = lt_pos - pos3;                                         \n" +
    "  lt_dist     = length(L);                                             \n" +
    "  vec3 lt_dir = normalize(L);                                          \n" +
    "                                                                       \n" +
    "  // Transform light direction into object space:                      \n" +
    "  vec3 v;                                                              \n" +
    "  v.x = dot(lt_dir, t);                                                \n" +
    "  v.y = dot(lt_dir, b);                                                \n" +
    "  v.z = dot(lt_dir, n);                                                \n" +
    "  lt_dir_obj = normalize(v);                                           \n" +
    "                                                                       \n" +
    "  // Transform beam direction into object space:                       \n" +
    "  v.x = dot(beam_dir, t);                                              \n" +
    "  v.y = dot(beam_dir, b);                                              \n" +
    "  v.z = dot(beam_dir, n);                                              \n" +
    "  beam_dir_obj = normalize(v);                                         \n" +
    "                                                                       \n" +
    "  // Transform eye direction into object space:                        \n" +
    "  v.x = dot(eye_dir, t);                                               \n" +
    "  v.y = dot(eye_dir, b);                                               \n" +
    "  v.z = dot(eye_dir, n);                                               \n" +
    "  eye_dir = normalize(v);                                              \n" +
    "                                                                       \n" +
    "  // Transform vertex position into shadow map:                        \n" +
    "  projShadow = gl_TextureMatrix[2] * (gl_ModelViewMatrix * gl_Vertex); \n" +
    "                                                                       \n" +
    "  // Transform GL coordinates:                                         \n" +
    "  gl_Position    = ftransform();                                       \n" +
    "  gl_TexCoord[0] = gl_TextureMatrix[0] * gl_MultiTexCoord0;            \n" +
    "}                                                                      \n";

    /// <summary>
    /// Same work as shadowTexturedVertexSource: ftransform for position and texture coordinate 0 passed through
    /// texture matrix 0.
    /// </summary>
    private static string texturedVertexSource =
    "void main ()                                                \n" +
    "{                                                           \n" +
    "  gl_Position    = ftransform ();                           \n" +
    "  gl_TexCoord[0] = gl_TextureMatrix[0] * gl_MultiTexCoord0; \n" +
    "}                                                           \n";

    /// <summary>
    /// Background pass for sky shading. The vertex's model-view x and y are treated as pixel
    /// coordinates and mapped to roughly -1..1. For example, with ws = 0.0025 and pos.x = 400, sx =
    /// 0. sy flips the vertical axis through height - pos.y - 1, so row 0 comes out at the top.
    /// height, ws and hs must use the same pixel units as the geometry drawn. rayDirX and rayDirY
    /// are linear in screen position, so the rasteriser's linear interpolation gives each fragment
    /// its exact unnormalised offsets. The fragment shader subtracts those offsets from eyeDir and
    /// normalises there, because normalising per vertex and interpolating would bend the rays.
    /// </summary>
    private static string skyVertexSource =
    "varying vec3 rayDirX;                                       \n" +
    "varying vec3 rayDirY;                                       \n" +
    "uniform vec3 eyeDir;                                        \n" +
    "uniform vec3 leftDir;                                       \n" +
    "uniform vec3 upDir;                                         \n" +
    "uniform float ws;                                           \n" +
    "uniform float hs;                                           \n" +
    "uniform int height;                                         \n" +
    "void main()                                                 \n" +
    "{                                                           \n" +
    "  vec3 pos    = vec3(gl_ModelViewMatrix * gl_Vertex);       \n" +
    "  float sx    = (pos.x * ws) - 1.0;                         \n" +
    "  float sy    = ((float(height) - pos.y - 1.0) * hs) - 1.0; \n" +
    "  rayDirX     = vec3(leftDir * sx);                         \n" +
    "  rayDirY     = vec3(upDir * sy);                           \n" +
    "  gl_Position = ftransform();                               \n" +
    "}                                                           \n";

    /// <summary>
    /// Position-only pass feeding plainFragmentSource. The eye-space position is what gets encoded, so
    /// the model-view matrix must place the light at the origin. gl_Position is built from
    /// gl_ModelViewProjectionMatrix rather than ftransform. It is not guaranteed to match
    /// fixed-function depth bit for bit.
    /// </summary>
    private static string plainVertexSource =
    "varying vec4 position;                                    \n" +
    "void main ()                                              \n" +
    "{                                                         \n" +
    "  position    = gl_ModelViewMatrix * gl_Vertex;           \n" +
    "  gl_Position = gl_ModelViewProjectionMatrix * gl_Vertex; \n" +
    "}                                                         \n";

    /// <summary>
    /// Same as plainVertexSource, but it also forwards texture coordinate 0 through texture matrix 0.
    /// texturedFragmentSource2 needs that coordinate to apply the same alpha cut-out as the visible pass.
    /// </summary>
    private static string texturedVertexSource2 =
    "varying vec4 position;                                       \n" +
    "void main ()                                                 \n" +
    "{                                                            \n" +
    "  position       = gl_ModelViewMatrix * gl_Vertex;           \n" +
    "  gl_Position    = gl_ModelViewProjectionMatrix * gl_Vertex; \n" +
    "  gl_TexCoord[0] = gl_TextureMatrix[0] * gl_MultiTexCoord0;  \n" +
    "}                                                            \n";

    /// <summary>
    /// The body is empty, so the shader writes neither gl_FragColor nor gl_FragDepth. Only the
    /// rasterised depth reaches the framebuffer as a defined value, and any colour target gets
    /// undefined values unless colour writes are masked off. When this stage is paired with an
    /// ftransform vertex stage, that depth matches the other passes that use ftransform.
    /// </summary>
    private static string shadowFragmentSource =
    "void main()                               \n" +
    "{                                         \n" +
    "}                                         \n";

    #endregion

    #region Fragment Shaders:

    /// <summary>
    /// Writes fixedColor with alpha 1 for every fragment, ignoring lighting and textures.
    /// </summary>
    private static string fixedColorFragmentSource =
    "uniform vec3 fixedColor;                \n" +
    "void main()                             \n" +
    "{                                       \n" +
    "  gl_FragColor = vec4(fixedColor, 1.0); \n" +
    "}                                       \n";

    /// <summary>
    /// Unlit textured output. The colour is lt_color * texture rgb * ambient_color +
    /// emissive_color. The texture's alpha is ignored and alpha is always 1. For example, texture
    /// 0.5, ambient 1, lt_color 1 and emissive 0.1 give 0.6 per channel. emissive_color is added
    /// after the multiply, so it shows even when lt_color is black.
    /// </summary>
    private static string texturedFragmentSource =
    "uniform vec3      lt_color;                           \n" +
    "uniform vec3      emissive_color;                     \n" +
    "uniform vec3      ambient_color;                      \n" +
    "uniform sampler2D tex;                                \n" +
    "                                                      \n" +
    "void main ()                                          \n" +
    "{                                                     \n" +
    "  // Get texture:                                     \n" +
    "  vec4 texCol = texture2D(tex, gl_TexCoord[0].st);    \n" +
    "                                                      \n" +
    "  vec3 texCol3 = texCol.rgb * ambient_color;          \n" +
    "  vec3 col = (lt_color * texCol3) + emissive_color;   \n" +
    "  gl_FragColor = vec4(col, 1.0);                      \n" +
    "}                                                     \n";

    /// <summary>
    /// Unlit textured output for cut-out surfaces. Texels with alpha above 0.5 are discarded, so
    /// only texels at or below 0.5 are drawn. For drawn texels the colour is lt_color * texture rgb
    /// * ambient_color + emissive_color. Alpha is always written as 1, so drawn texels are fully
    /// opaque. The cube depth pass in texturedFragmentSource2 uses the same 0.5 test.
    /// </summary>
    private static string alphaTexturedFragmentSource =
    "uniform vec3      lt_color;                           \n" +
    "uniform vec3      emissive_color;                     \n" +
    "uniform vec3      ambient_color;                      \n" +
    "uniform sampler2D tex;                                \n" +
    "                                                      \n" +
    "void main ()                                          \n" +
    "{                                                     \n" +
    "  vec4 texCol = texture2D(tex, gl_TexCoord[0].st);    \n" +
    "  if (texCol.a > 0.5)                                 \n" +
    "    discard;                                          \n" +
    "  vec3 texCol3 = texCol.rgb * ambient_color;          \n" +
    "  vec3 col = (lt_color * texCol3) + emissive_color;   \n" +
    "  gl_FragColor = vec4(col, 1.0);                      \n" +
    "}                                                     \n";

    /// <summary>
    /// Per-fragment directional lighting with a Blinn-style halfway vector. lt_dir must be a unit
    /// eye-space vector pointing toward the light. The interpolated normal and eye direction are
    /// renormalised first. Clamping nDotHV to zero keeps the base of pow non-negative, as GLSL
    /// requires. Specular is added only when nDotVP exceeds 0.05, so surfaces facing away from or
    /// edge-on to the light get no highlight. Diffuse is multiplied by transparency, the same
    /// factor written to alpha, while specular is not. For example, transparency 0.5 with texture
    /// alpha 1 halves diffuse and writes alpha 0.5. min(1.0, ...) caps alpha at 1 for transparency
    /// above 1.
    /// </summary>
    private static string directionalFragmentSource =
    "// Interpolated values from the vertex shader:                                  \n" +
    "varying vec3 normal;              // Current fragment normal.                   \n" +
    "varying vec3 eye_dir;             // Points towards the eye position.           \n" +
    "                                                                                \n" +
    "// Light source parameters:                                                     \n" +
    "uniform vec3 lt_dir;              // Points towards the light source.           \n" +
    "uniform vec3 lt_color;            // Color of the light source.                 \n" +
    "                                                                                \n" +
    "// Material properties, all colors are premultiplied with the intensity:        \n" +
    "uniform vec3      diffuse_color;  // Diffuse material color.                    \n" +
    "uniform vec3      specular_color; // Specular color                             \n" +
    "uniform float     shininess;      // Specular exponent, premultiplied.          \n" +
    "uniform float     transparency;   // Transparency.                              \n" +
    "uniform sampler2D colorTexture;   // Current texture.                           \n" +
    "                                                                                \n" +
    "void main ()                                                                    \n" +
    "{                                                                               \n" +
    "  // Normalize varying directions:                                              \n" +
    "  vec3 N   = normalize(normal);                                                 \n" +
    "  vec3 eye = normalize(eye_dir);                                                \n" +
    "                                                                                \n" +
    "  // Calc diffuse coefficient:                                                  \n" +
    "  float nDotVP = max(0.0, dot(N, lt_dir));                                      \n" +
    "                                                                                \n" +
    "  // Calc halfway vector between light and eye:                                 \n" +
    "  vec3 H = normalize(lt_dir + eye);                                             \n" +
    "                                                                                \n" +
    "  // Calc specular coefficient:                                                 \n" +
    "  float pf = 0.0;                                                               \n" +
    "  float nDotHV = max(0.0, dot(N, H));                                           \n" +
    "  if (nDotVP > 0.05)                                                            \n" +
    "    pf = pow(nDotHV, shininess);                                                \n" +
    "                                                                                \n" +
    "  // Extract texture:                                                           \n" +
    "  vec4 tex = texture2D(colorTexture, gl_TexCoord[0].st);                        \n" +
    "                                                                                \n" +
    "  // Calc diffuse color:                                                        \n" +
    "  vec3 diff = (lt_color * diffuse_color * vec3(tex)) * (nDotVP * transparency); \n" +
    "                                                                                \n" +
    "  // Calc specular color:                                                       \n" +
    "  vec3 spec = specular_color * pf;                                              \n" +
    "                                                                                \n" +
    "  // Combine final pixel color:                                                 \n" +
    "  gl_FragColor = vec4(diff + spec, min(1.0, transparency * tex.a));             \n" +
    "}                                                                               \n";

    /// <summary>
    /// Directional light with a 2D depth-compare shadow map and five-tap filtering. Each
    /// shadow2DProj call returns the comparison result for one sample. The centre and four diagonal
    /// neighbours are summed and multiplied by 0.20, so sh is their mean in 0..1. For example, 3
    /// lit taps out of 5 give 0.6. The ±pcfBias offsets are added to projShadow before shadow2DProj
    /// divides by q. The step in texture space is therefore pcfBias / projShadow.q, and the filter
    /// width shrinks as q grows. shadowMap must be a depth texture with comparison enabled for
    /// sampler2DShadow results to be defined. sh scales both diffuse and specular, so shadowed
    /// areas receive neither. Alpha does not depend on the shadow.
    /// </summary>
    private static string shadowDirectionalFragmentSource =
    "// Interpolated values from the vertex shader:                                       \n" +
    "varying vec3 normal;              // Current fragment normal.                        \n" +
    "varying vec3 eye_dir;             // Points towards the eye position.                \n" +
    "varying vec4 projShadow;          // Vertex, projected into the shadow map.          \n" +
    "                                                                                     \n" +
    "// Light source parameters:                                                          \n" +
    "uniform vec3 lt_dir;              // Points towards the light source.                \n" +
    "uniform vec3 lt_color;            // Color of the light source.                      \n" +
    "                                                                                     \n" +
    "// Material properties, all colors are premultiplied with the intensity:             \n" +
    "uniform vec3            diffuse_color;  // Diffuse material color.                   \n" +
    "uniform vec3            specular_color; // Specular color                            \n" +
    "uniform float           shininess;      // Specular exponent, premultiplied.         \n" +
    "uniform float           transparency;   // Transparency.                             \n" +
    "uniform sampler2D       colorTexture;   // Current texture.                          \n" +
    "uniform sampler2DShadow shadowMap;      // Current shadow map.                       \n" +
    "uniform float           pcfBias;        // Shadow map filter bias.                   \n" +
    "                                                                                     \n" +
    "void main ()                                                                         \n" +
    "{                                                                                    \n" +
    "  // Normalize varying directions:                                                   \n" +
    "  vec3 N   = normalize(normal);                                                      \n" +
    "  vec3 eye = normalize(eye_dir);                                                     \n" +
    "                                                                                     \n" +
    "  // Calc diffuse coefficient:                                                       \n" +
    "  float nDotVP = max(0.0, dot(N, lt_dir));                                           \n" +
    "                                                                                     \n" +
    "  // Calc halfway vector between light and eye:                                      \n" +
    "  vec3 H = normalize(lt_dir + eye);                                                  \n" +
    "                                                                                     \n" +
    "  // Calc specular coefficient:                                                      \n" +
    "  float pf = 0.0;                                                                    \n" +
    "  float nDotHV = max(0.0, dot(N, H));                                                \n" +
    "  if (nDotVP > 0.05)                                                                 \n" +
    "    pf = pow(nDotHV, shininess);                                                     \n" +
    "                                                                                     \n" +
    "  // Extract shadow coefficient:                                                     \n" +
    "  float sh = shadow2DProj(shadowMap, projShadow).r;                                  \n" +
    "  sh += shadow2DProj(shadowMap, projShadow + vec4(-pcfBias, -pcfBias, 0.0, 0.0)).r;  \n" +
    "  sh += shadow2DProj(shadowMap, projShadow + vec4( pcfBias, -pcfBias, 0.0, 0.0)).r;  \n" +
    "  sh += shadow2DProj(shadowMap, projShadow + vec4(-pcfBias,  pcfBias, 0.0, 0.0)).r;  \n" +
    "  sh += shadow2DProj(shadowMap, projShadow + vec4( pcfBias,  pcfBias, 0.0, 0.0)).r;  \n" +
    "  sh *= 0.20;                                                                        \n" +
    "                                                                                     \n" +
    "  // Extract texture:                                                                \n" +
    "  vec4 tex = texture2D(colorTexture, gl_TexCoord[0].st);                             \n" +
    "                                                                                     \n" +
    "  // Calc diffuse color:                                                             \n" +
    "  vec3 diff = (lt_color * diffuse_color * vec3(tex)) * (sh * nDotVP * transparency); \n" +
    "                                                                                     \n" +
    "  // Calc specular color:                                                            \n" +
    "  vec3 spec = specular_color * (pf * sh);                                            \n" +
    "                                                                                     \n" +
    "  // Combine final pixel color:                                                      \n" +
    "  gl_FragColor = vec4(diff + spec, min(1.0, transparency * tex.a));                  \n" +
    "}                                                                                    \n";

    /// <summary>
    /// Normal-mapped directional lighting. The normal map stores components in 0..1, and (c - 0.5)
    /// * 2 maps them to -1..1. normalGain scales only x and y before normalising, so a larger gain
    /// tilts normals further. Example: nrm (0.75, 0.5, 1.0) with gain 1 gives (0.5, 0, 1), about
    /// (0.447, 0, 0.894). With gain 2 it gives (1, 0, 1), about (0.707, 0, 0.707). With gain 0, any
    /// texel whose blue is above 0.5 gives the flat normal (0, 0, 1). L and V arrive as t, b, n
    /// coordinates, so no further transform is needed.
    /// </summary>
    private static string normalDirectionalFragmentSource =
    "// Interpolated values from the vertex shader:                                     \n" +
    "varying vec3 eye_dir;             // Points towards the eye position.              \n" +
    "varying vec3 lt_dir_obj;          // Light direction in object space.              \n" +
    "                                                                                   \n" +
    "// Light source parameters:                                                        \n" +
    "uniform vec3 lt_color;            // Color of the light source.                    \n" +
    "                                                                                   \n" +
    "// Material properties, all colors are premultiplied with the intensity:           \n" +
    "uniform vec3      diffuse_color;  // Diffuse material color.                       \n" +
    "uniform vec3      specular_color; // Specular color                                \n" +
    "uniform float     shininess;      // Specular exponent, premultiplied.             \n" +
    "uniform float     transparency;   // Transparency.                                 \n" +
    "uniform float     normalGain;     // Normal map gain.                              \n" +
    "uniform sampler2D colorTexture;   // Current texture.                              \n" +
    "uniform sampler2D normalTexture;  // Normal map.                                   \n" +
    "                                                                                   \n" +
    "void main ()                                                                       \n" +
    "{                                                                                  \n" +
    "  // Optain normal from normal map:                                                \n" +
    "  vec4 nrm = texture2D(normalTexture, gl_TexCoord[0].st);                          \n" +
    "                                                                                   \n" +
    "  // Apply normal map gain:                                                        \n" +
    "  vec3 N;                                                                          \n" +
    "  N.x = (nrm.r - 0.5) * 2.0 * normalGain;                                          \n" +
    "  N.y = (nrm.g - 0.5) * 2.0 * normalGain;                                          \n" +
    "  N.z = (nrm.b - 0.5) * 2.0;                                                       \n" +
    "  N = normalize(N);                                                                \n" +
    "                                                                                   \n" +
    "  // Normalize varying directions:                                                 \n" +
    "  vec3 V = normalize(eye_dir);                                                     \n" +
    "  vec3 L = normalize(lt_dir_obj);                                                  \n" +
    "                                                                                   \n" +
    "  // Calc diffuse coefficient:                                                     \n" +
    "  float nDotVP = max(0.0, dot(N, L));                                              \n" +
    "                                                                                   \n" +
    "  // Calc halfway vector between light and eye:                                    \n" +
    "  vec3 H = normalize(L + V);                                                       \n" +
    "                                                                                   \n" +
    "  // Calc specular coefficient:                                                    \n" +
    "  float pf = 0.0;                                                                  \n" +
    "  float nDotHV = max(0.0, dot(N, H));                                              \n" +
    "  if (nDotVP > 0.05)                                                               \n" +
    "    pf = pow(nDotHV, shininess);                                                   \n" +
    "                                                                                   \n" +
    "  // Extract texture:                                                              \n" +
    "  vec4 tex = texture2D(colorTexture, gl_TexCoord[0].st);                           \n" +
    "                                                                                   \n" +
    "  // Calc diffuse color:                                                           \n" +
    "  vec3 diff = (lt_color * diffuse_color * vec3(tex)) * (nDotVP * transparency);    \n" +
    "                                                                                   \n" +
    "  // Calc specular color:                                                          \n" +
    "  vec3 spec = specular_color * pf;                                                 \n" +
    "                                                                                   \n" +
    "  // Combine final pixel color:                                                    \n" +
    "  gl_FragColor = vec4(diff + spec, min(1.0, transparency * tex.a));                \n" +
    "}                                                                                  \n";

    /// <summary>
    /// Normal-mapped directional light with five-tap filtered 2D shadows. Lighting uses the
    /// normal-map normal in t, b, n coordinates. The shadow lookup instead uses projShadow, which
    /// the vertex shader derived from the eye-space position. The normal map therefore changes
    /// shading but not which texels count as shadowed. The five comparison results are averaged
    /// with the 0.20 factor. The offsets are added before the divide by q, as in shadowDirectionalFragmentSource.
    /// sh multiplies both diffuse and specular.
    /// </summary>
    private static string shadowNormalDirectionalFragmentSource =
    "// Interpolated values from the vertex shader:                                           \n" +
    "varying vec3 eye_dir;             // Points towards the eye position.                    \n" +
    "varying vec3 lt_dir_obj;          // Light direction in object space.                    \n" +
    "varying vec4 projShadow;          // Vertex, projected into the shadow map.              \n" +
    "                                                                                         \n" +
    "// Light source parameters:                                                              \n" +
    "uniform vec3 lt_color;            // Color of the light source.                          \n" +
    "                                                                                         \n" +
    "// Material properties, all colors are premultiplied with the intensity:                 \n" +
    "uniform vec3            diffuse_color;  // Diffuse material color.                       \n" +
    "uniform vec3            specular_color; // Specular color                                \n" +
    "uniform float           shininess;      // Specular exponent, premultiplied.             \n" +
    "uniform float           transparency;   // Transparency.                                 \n" +
    "uniform float           normalGain;     // Normal map gain.                              \n" +
    "uniform sampler2D       colorTexture;   // Current texture.                              \n" +
    "uniform sampler2D       normalTexture;  // Normal map.                                   \n" +
    "uniform sampler2DShadow shadowMap;      // Current shadow map.                           \n" +
    "uniform float           pcfBias;        // Shadow map filter bias.                       \n" +
    "                                                                                         \n" +
    "void main ()                                                                             \n" +
    "{                                                                                        \n" +
    "  // Optain normal from normal map:                                                      \n" +
    "  vec4 nrm = texture2D(normalTexture, gl_TexCoord[0].st);                                \n" +
    "                                                                                         \n" +
    "  // Apply normal map gain:                                                              \n" +
    "  vec3 N;                                                                                \n" +
    "  N.x = (nrm.r - 0.5) * 2.0 * normalGain;                                                \n" +
    "  N.y = (nrm.g - 0.5) * 2.0 * normalGain;                                                \n" +
    "  N.z = (nrm.b - 0.5) * 2.0;                                                             \n" +
    "  N = normalize(N);                                                                      \n" +
    "                                                                                         \n" +
    "  // Normalize varying directions:                                                       \n" +
    "  vec3 V = normalize(eye_dir);                                                           \n" +
    "  vec3 L = normalize(lt_dir_obj);                                                        \n" +
    "                                                                                         \n" +
    "  // Calc diffuse coefficient:                                                           \n" +
    "  float nDotVP = max(0.0, dot(N, L));                                                    \n" +
    "                                                                                         \n" +
    "  // Calc halfway vector between light and eye:                                          \n" +
    "  vec3 H = normalize(L + V);                                                             \n" +
    "                                                                                         \n" +
    "  // Calc specular coefficient:                                                          \n" +
    "  float pf = 0.0;                                                                        \n" +
    "  float nDotHV = max(0.0, dot(N, H));                                                    \n" +
    "  if (nDotVP > 0.05)                                                                     \n" +
    "    pf = pow(nDotHV, shininess);                                                         \n" +
    "                                                                                         \n" +
    "  // Extract shadow coefficient:                                                         \n" +
    "  float sh = shadow2DProj(shadowMap, projShadow).r;                                      \n" +
    "  sh += shadow2DProj(shadowMap, projShadow + vec4(-pcfBias, -pcfBias, 0.0, 0.0)).r;      \n" +
    "  sh += shadow2DProj(shadowMap, projShadow + vec4( pcfBias, -pcfBias, 0.0, 0.0)).r;      \n" +
    "  sh += shadow2DProj(shadowMap, projShadow + vec4(-pcfBias,  pcfBias, 0.0, 0.0)).r;      \n" +
    "  sh += shadow2DProj(shadowMap, projShadow + vec4( pcfBias,  pcfBias, 0.0, 0.0)).r;      \n" +
    "  sh *= 0.20;                                                                            \n" +
    "                                                                                         \n" +
    "  // Extract texture:                                                                    \n" +
    "  vec4 tex = texture2D(colorTexture, gl_TexCoord[0].st);                                 \n" +
    "                                                                                         \n" +
    "  // Calc diffuse color:                                                                 \n" +
    "  vec3 diff = (lt_color * diffuse_color * vec3(tex)) * (nDotVP * transparency * sh);     \n" +
    "                                                                                         \n" +
    "  // Calc specular color:                                                                \n" +
    "  vec3 spec = specular_color * pf * sh;                                                  \n" +
    "                                                                                         \n" +
    "  // Combine final pixel color:                                                          \n" +
    "  gl_FragColor = vec4(diff + spec, min(1.0, transparency * tex.a));                      \n" +
    "}                                                                                        \n";

    /// <summary>
    /// Point lighting computed per fragment. pos3 divides by w, L is measured from that position to
    /// lt_pos, and both must be in eye space. Attenuation uses c = c_att + d·l_att + d²·q_att. If
    /// the sum is below 0.005, including when all three factors are zero or the sum is negative,
    /// the light adds nothing. Otherwise c = 1/sum. Example: c_att 1, l_att 0.1, q_att 0.01 at
    /// distance 10 gives 3, so c is about 0.333. Diffuse and specular are both scaled by c.
    /// </summary>
    private static string pointFragmentSource =
    "// Interpolated values from the vertex shader:                                           \n" +
    "varying vec3 normal;   // Current fragment normal.                                       \n" +
    "varying vec4 position; // Current fragment position.                                     \n" +
    "                                                                                         \n" +
    "// Light source parameters:                                                              \n" +
    "uniform vec3  lt_pos;   // Position of the light source.                                 \n" +
    "uniform vec3  lt_color; // Color of the light source.                                    \n" +
    "uniform float c_att;    // Constant distance attenuation.                                \n" +
    "uniform float l_att;    // Constant distance attenuation.                                \n" +
    "uniform float q_att;    // Constant distance attenuation.                                \n" +
    "                                                                                         \n" +
    "// Material properties, all colors are premultiplied with the intensity:                 \n" +
    "uniform vec3      diffuse_color;  // Diffuse material color.                             \n" +
    "uniform vec3      specular_color; // Specular color                                      \n" +
    "uniform float     shininess;      // Specular exponent, premultiplied.                   \n" +
    "uniform float     transparency;   // Transparency.                                       \n" +
    "uniform sampler2D colorTexture;   // Current texture.                                    \n" +
    "                                                                                         \n" +
    "void main ()                                                                             \n" +
    "{                                                                                        \n" +
    "  // Get vertex position in view space:                                                  \n" +
    "  vec3 pos3 = position.xyz / position.w;                                                 \n" +
    "                                                                                         \n" +
    "  // Calc vertex to eye direction:                                                       \n" +
    "  vec3 V = -normalize(pos3);                                                             \n" +
    "                                                                                         \n" +
    "  // Normalize vertex normal:                                                            \n" +
    "  vec3 N = normalize(normal);                                                            \n" +
    "                                                                                         \n" +
    "  // Get distance and direction towards the light source:                                \n" +
    "  vec3 L = lt_pos - pos3;                                                                \n" +
    "  float lt_dist = length(L);                                                             \n" +
    "  L = normalize(L);                                                                      \n" +
    "                                                                                         \n" +
    "  // Calc diffuse coefficient:                                                           \n" +
    "  float nDotVP = max(0.0, dot(N, L));                                                    \n" +
    "                                                                                         \n" +
    "  // Calc halfway vector between light and eye:                                          \n" +
    "  vec3 H = normalize(L + V);                                                             \n" +
    "                                                                                         \n" +
    "  // Calc specular coefficient:                                                          \n" +
    "  float pf = 0.0;                                                                        \n" +
    "  float nDotHV = max(0.0, dot(N, H));                                                    \n" +
    "  if (nDotVP > 0.05)                                                                     \n" +
    "    pf = pow(nDotHV, shininess);                                                         \n" +
    "                                                                                         \n" +
    "  // Calc distance attenuation:                                                          \n" +
    "  float c = c_att + (lt_dist * l_att) + (lt_dist * lt_dist * q_att);                     \n" +
    "  if (c < 0.005)                                                                         \n" +
    "    c = 0.0;                                                                             \n" +
    "  else                                                                                   \n" +
    "    c  = 1.0 / c;                                                                        \n" +
    "                                                                                         \n" +
    "  // Extract texture:                                                                    \n" +
    "  vec4 tex = texture2D(colorTexture, gl_TexCoord[0].st);                                 \n" +
    "                                                                                         \n" +
    "  // Calc diffuse color:                                                                 \n" +
    "  vec3 diff = (lt_color * diffuse_color * vec3(tex)) * (c * nDotVP * transparency); \n" +
    "                                                                                         \n" +
    "  // Calc specular color:                                                                \n" +
    "  vec3 spec = specular_color * (pf * c);                                            \n" +
    "                                                                                         \n" +
    "  // Combine final pixel color:                                                          \n" +
    "  gl_FragColor = vec4(diff + spec, min(1.0, transparency * tex.a));                      \n" +
    "}                                                                                        \n";

    /// <summary>
    /// Point light with a cube shadow map. shDir serves twice: it is the cube lookup direction, and
    /// its length (held in the variable bias) is this fragment's distance from the light. That
    /// length is only comparable with the stored value if texture matrix 2 maps into the space the
    /// depth pass measured in, with the light at the origin. The stored texel is decoded with
    /// weights 1/65536, 1/256 and 1 for red, green and blue, which reverses plainFragmentSource, and then
    /// scaled back to a distance by zFar. sh is 1 only when the stored distance is strictly greater
    /// than the fragment's own. An equal distance counts as shadowed. With a single lookup the
    /// result is either 0 or 1, so shadow edges are hard. Both sh and the attenuation c scale the
    /// diffuse and the specular terms.
    /// </summary>
    private static string shadowPointFragmentSource =
    "// Interpolated values from the vertex shader:                                           \n" +
    "varying vec3 normal;   // Current fragment normal.                                       \n" +
    "varying vec4 position; // Current fragment position.                                     \n" +
    "                                                                                         \n" +
    "// Light source parameters:                                                              \n" +
    "uniform vec3  lt_pos;   // Position of the light source.                                 \n" +
    "uniform vec3  lt_color; // Color of the light source.                                    \n" +
    "uniform float c_att;    // Constant distance attenuation.                                \n" +
    "uniform float l_att;    // Constant distance attenuation.                                \n" +
    "uniform float q_att;    // Constant distance attenuation.                                \n" +
    "                                                                                         \n" +
    "// Shadow map parameters:                                                                \n" +
    "uniform samplerCube shadowMap;  // The shadow cube map.                                  \n" +
    "uniform float       zFar;       // Far clipping distance of the light.                   \n" +
    "varying vec4        projShadow; // Vertex, projected into the shadow map.                \n" +
    "                                                                                         \n" +
    "// Material properties, all colors are premultiplied with the intensity:                 \n" +
    "uniform vec3      diffuse_color;  // Diffuse material color.                             \n" +
    "uniform vec3      specular_color; // Specular color                                      \n" +
    "uniform float     shininess;      // Specular exponent, premultiplied.                   \n" +
    "uniform float     transparency;   // Transparency.                                       \n" +
    "uniform sampler2D colorTexture;   // Current texture.                                    \n" +
    "                                                                                         \n" +
    "void main ()                                                                             \n" +
    "{                                                                                        \n" +
    "  // Get vertex position in view space:                                                  \n" +
    "  vec3 pos3 = position.xyz / position.w;                                                 \n" +
    "                                                                                         \n" +
    "  // Calc vertex to eye direction:                                                       \n" +
    "  vec3 V = -normalize(pos3);                                                             \n" +
    "                                                                                         \n" +
    "  // Normalize vertex normal:                                                            \n" +
    "  vec3 N = normalize(normal);                                                            \n" +
    "                                                                                         \n" +
    "  // Get distance and direction towards the light source:                                \n" +
    "  vec3 L = lt_pos - pos3;                                                                \n" +
    "  float lt_dist = length(L);                                                             \n" +
    "  L = normalize(L);                                                                      \n" +
    "                                                                                         \n" +
    "  // Calc diffuse coefficient:                                                           \n" +
    "  float nDotVP = max(0.0, dot(N, L));                                                    \n" +
    "                                                                                         \n" +
    "  // Calc halfway vector between light and eye:                                          \n" +
    "  vec3 H = normalize(L + V);                                                             \n" +
    "                                                                                         \n" +
    "  // Calc specular coefficient:                                                          \n" +
    "  float pf = 0.0;                                                                        \n" +
    "  float nDotHV = max(0.0, dot(N, H));                                                    \n" +
    "  if (nDotVP > 0.05)                                                                     \n" +
    "    pf = pow(nDotHV, shininess);                                                         \n" +
    "                                                                                         \n" +
    "  // Calc distance attenuation:                                                          \n" +
    "  float c = c_att + (lt_dist * l_att) + (lt_dist * lt_dist * q_att);                     \n" +
    "  if (c < 0.005)                                                                         \n" +
    "    c = 0.0;                                                                             \n" +
    "  else                                                                                   \n" +
    "    c  = 1.0 / c;                                                                        \n" +
    "                                                                                         \n" +
    "  // Calc shadow:                                                                        \n" +
    "  vec3 bitShifts = vec3(1.0 / (256.0 * 256.0), 1.0 / 256.0, 1.0);                        \n" +
    "  vec3 shDir = projShadow.xyz / projShadow.w;                                            \n" +
    "  float bias = length(shDir);                                                            \n" +
    "  vec3 shTex = textureCube(shadowMap, normalize(shDir)).xyz;                             \n" +
    "  float shv = dot(shTex, bitShifts) * zFar;                                              \n" +
    "  float sh = shv <= bias ? 0.0 : 1.0;                                                     \n" +
    "                                                                                         \n" +
    "  // Extract texture:                                                                    \n" +
    "  vec4 tex = texture2D(colorTexture, gl_TexCoord[0].st);                                 \n" +
    "                                                                                         \n" +
    "  // Calc diffuse color:                                                                 \n" +
    "  vec3 diff = (lt_color * diffuse_color * vec3(tex)) * (c * sh * nDotVP * transparency); \n" +
    "                                                                                         \n" +
    "  // Calc specular color:                                                                \n" +
    "  vec3 spec = specular_color * (pf * sh * c);                                            \n" +
    "                                                                                         \n" +
    "  // Combine final pixel color:                                                          \n" +
    "  gl_FragColor = vec4(diff + spec, min(1.0, transparency * tex.a));                      \n" +
    "}                                                                                        \n";

    /// <summary>
    /// Normal-mapped point lighting. N comes from the normal map with gain on x and y, while L and
    /// V come interpolated from the vertex shader in the same t, b, n frame. Distance attenuation
    /// uses the interpolated lt_dist with the same rule as pointFragmentSource. When c_att + d·l_att
    /// + d²·q_att is below 0.005, the light contributes nothing, which also avoids dividing by
    /// zero. Otherwise c is its reciprocal.
    /// </summary>
    private static string normalPointFragmentSource =
    "// Interpolated values from the vertex shader:                                      \n" +
    "varying vec3  eye_dir;            // Points towards the eye position.               \n" +
    "varying vec3  lt_dir_obj;         // Light direction in object space.               \n" +
    "varying float lt_dist;            // Distance to the light source.                  \n" +
    "                                                                                    \n" +
    "// Light source parameters:                                                         \n" +
    "uniform vec3  lt_color;           // Color of the light source.                     \n" +
    "uniform float c_att;              // Constant distance attenuation.                 \n" +
    "uniform float l_att;              // Constant distance attenuation.                 \n" +
    "uniform float q_att;              // Constant distance attenuation.                 \n" +
    "                                                                                    \n" +
    "// Material properties, all colors are premultiplied with the intensity:            \n" +
    "uniform vec3      diffuse_color;  // Diffuse material color.                        \n" +
    "uniform vec3      specular_color; // Specular color                                 \n" +
    "uniform float     shininess;      // Specular exponent, premultiplied.              \n" +
    "uniform float     transparency;   // Transparency.                                  \n" +
    "uniform float     normalGain;     // Normal map gain.                               \n" +
    "uniform sampler2D colorTexture;   // Current texture.                               \n" +
    "uniform sampler2D normalTexture;  // Normal map.                                    \n" +
    "                                                                                    \n" +
    "void main ()                                                                        \n" +
    "{                                                                                   \n" +
    "  // Optain normal from normal map:                                                 \n" +
    "  vec4 nrm = texture2D(normalTexture, gl_TexCoord[0].st);                           \n" +
    "                                                                                    \n" +
    "  // Apply normal map gain:                                                         \n" +
    "  vec3 N;                                                                           \n" +
    "  N.x = (nrm.r - 0.5) * 2.0 * normalGain;                                           \n" +
    "  N.y = (nrm.g - 0.5) * 2.0 * normalGain;                                           \n" +
    "  N.z = (nrm.b - 0.5) * 2.0;                                                        \n" +
    "  N = normalize(N);                                                                 \n" +
    "                                                                                    \n" +
    "  // Normalize varying directions:                                                  \n" +
    "  vec3 V = normalize(eye_dir);                                                      \n" +
    "  vec3 L = normalize(lt_dir_obj);                                                   \n" +
    "                                                                                    \n" +
    "  // Calc diffuse coefficient:                                                      \n" +
    "  float nDotVP = max(0.0, dot(N, L));                                               \n" +
    "                                                                                    \n" +
    "  // Calc halfway vector between light and eye:                                     \n" +
    "  vec3 H = normalize(L + V);                                                        \n" +
    "                                                                                    \n" +
    "  // Calc specular coefficient:                                                     \n" +
    "  float pf = 0.0;                                                                   \n" +
    "  float nDotHV = max(0.0, dot(N, H));                                               \n" +
    "  if (nDotVP > 0.05)                                                                \n" +
    "    pf = pow(nDotHV, shininess);                                                    \n" +
    "                                                                                    \n" +
    "  // Calc distance attenuation:                                                     \n" +
    "  float c = c_att + (lt_dist * l_att) + (lt_dist * lt_dist * q_att);                \n" +
    "  if (c < 0.005)                                                                    \n" +
    "    c = 0.0;                                                                        \n" +
    "  else                                                                              \n" +
    "    c  = 1.0 / c;                                                                   \n" +
    "                                                                                    \n" +
    "  // Extract texture:                                                               \n" +
    "  vec4 tex = texture2D(colorTexture, gl_TexCoord[0].st);                            \n" +
    "                                                                                    \n" +
    "  // Calc diffuse color:                                                            \n" +
    "  vec3 diff = (lt_color * diffuse_color * vec3(tex)) * (c * nDotVP * transparency); \n" +
    "                                                                                    \n" +
    "  // Calc specular color:                                                           \n" +
    "  vec3 spec = specular_color * (c * pf);                                            \n" +
    "                                                                                    \n" +
    "  // Combine final pixel color:                                                     \n" +
    "  gl_FragColor = vec4(diff + spec, min(1.0, transparency * tex.a));                 \n" +
    "}                                                                                   \n";

    /// <summary>
    /// Combines the normal-mapped point lighting of normalPointFragmentSource with the cube shadow test
    /// of shadowPointFragmentSource. Attenuation uses lt_dist, which the vertex shader computes per vertex
    /// and which is interpolated linearly across the triangle. The shadow comparison instead uses
    /// length(shDir), computed per fragment from projShadow. The decoding weights and zFar must
    /// match what plainFragmentSource wrote. Equal stored and measured distances count as shadowed. When
    /// c is 0, or no stored distance lies beyond the fragment, only black is added apart from
    /// alpha.
    /// </summary>
    private static string shadowNormalPointFragmentSource =
    "// Interpolated values from the vertex shader:                                          \n" +
    "varying vec3  eye_dir;            // Points towards the eye position.                   \n" +
    "varying vec3  lt_dir_obj;         // Light direction in object space.                   \n" +
    "varying float lt_dist;            // Distance to the light source.                      \n" +
    "                                                                                        \n" +
    "// Light source parameters:                                                             \n" +
    "uniform vec3  lt_color;           // Color of the light source.                         \n" +
    "uniform float c_att;              // Constant distance attenuation.                     \n" +
    "uniform float l_att;              // Constant distance attenuation.                     \n" +
    "uniform float q_att;              // Constant distance attenuation.                     \n" +
    "                                                                                        \n" +
    "// Shadow map parameters:                                                               \n" +
    "uniform samplerCube shadowMap;  // The shadow cube map.                                 \n" +
    "uniform float       zFar;       // Far clipping distance of the light.                  \n" +
    "varying vec4        projShadow; // Vertex, projected into the shadow map.               \n" +
    "                                                                                        \n" +
    "// Material properties, all colors are premultiplied with the intensity:                \n" +
    "uniform vec3      diffuse_color;  // Diffuse material color.                            \n" +
    "uniform vec3      specular_color; // Specular color                                     \n" +
    "uniform float     shininess;      // Specular exponent, premultiplied.                  \n" +
    "uniform float     transparency;   // Transparency.                                      \n" +
    "uniform float     normalGain;     // Normal map gain.                                   \n" +
    "uniform sampler2D colorTexture;   // Current texture.                                   \n" +
    "uniform sampler2D normalTexture;  // Normal map.                                        \n" +
    "                                                                                        \n" +
    "void main ()                                                                            \n" +
    "{                                                                                       \n" +
    "  // Optain normal from normal map:                                                     \n" +
    "  vec4 nrm = texture2D(normalTexture, gl_TexCoord[0].st);                               \n" +
    "                                                                                        \n" +
    "  // Apply normal map gain:                                                             \n" +
    "  vec3 N;                                                                               \n" +
    "  N.x = (nrm.r - 0.5) * 2.0 * normalGain;                                               \n" +
    "  N.y = (nrm.g - 0.5) * 2.0 * normalGain;                                               \n" +
    "  N.z = (nrm.b - 0.5) * 2.0;                                                            \n" +
    "  N = normalize(N);                                                                     \n" +
    "                                                                                        \n" +
    "  // Normalize varying directions:                                                      \n" +
    "  vec3 V = normalize(eye_dir);                                                          \n" +
    "  vec3 L = normalize(lt_dir_obj);                                                       \n" +
    "                                                                                        \n" +
    "  // Calc diffuse coefficient:                                                          \n" +
    "  float nDotVP = max(0.0, dot(N, L));                                                   \n" +
    "                                                                                        \n" +
    "  // Calc halfway vector between light and eye:                                         \n" +
    "  vec3 H = normalize(L + V);                                                            \n" +
    "                                                                                        \n" +
    "  // Calc specular coefficient:                                                         \n" +
    "  float pf = 0.0;                                                                       \n" +
    "  float nDotHV = max(0.0, dot(N, H));                                                   \n" +
    "  if (nDotVP > 0.05)                                                                    \n" +
    "    pf = pow(nDotHV, shininess);                                                        \n" +
    "                                                                                        \n" +
    "  // Calc distance attenuation:                                                         \n" +
    "  float c = c_att + (lt_dist * l_att) + (lt_dist * lt_dist * q_att);                    \n" +
    "  if (c < 0.005)                                                                        \n" +
    "    c = 0.0;                                                                            \n" +
    "  else                                                                                  \n" +
    "    c  = 1.0 / c;                                                                       \n" +
    "                                                                                        \n" +
    "  // Calc shadow:                                                                        \n" +
    "  vec3 bitShifts = vec3(1.0 / (256.0 * 256.0), 1.0 / 256.0, 1.0);                        \n" +
    "  vec3 shDir = projShadow.xyz / projShadow.w;                                            \n" +
    "  float bias = length(shDir);                                                            \n" +
    "  vec3 shTex = textureCube(shadowMap, normalize(shDir)).xyz;                             \n" +
    "  float shv = dot(shTex, bitShifts) * zFar;                                              \n" +
    "  float sh = shv <= bias ? 0.0 : 1.0;                                                     \n" +
    "                                                                                        \n" +
    "  // Extract texture:                                                                   \n" +
    "  vec4 tex = texture2D(colorTexture, gl_TexCoord[0].st);                                \n" +
    "                                                                                        \n" +
    "  // Calc diffuse color:                                                                \n" +
    "  vec3 diff = (lt_color * diffuse_color * vec3(tex)) * (c * sh* nDotVP * transparency); \n" +
    "                                                                                        \n" +
    "  // Calc specular color:                                                               \n" +
    "  vec3 spec = specular_color * (c * pf * sh);                                           \n" +
    "                                                                                        \n" +
    "  // Combine final pixel color:                                                         \n" +
    "  gl_FragColor = vec4(diff + spec, min(1.0, transparency * tex.a));                     \n" +
    "}                                                                                       \n";

    /// <summary>
    /// Spot lighting with per-fragment light direction. spotDot is the cosine between the
    /// fragment-to-light direction L and beam_dir only if beam_dir is unit length, since it is used
    /// without normalising. The smoothstep edges a_max and a_min are compared directly with that
    /// dot product. When a_max is below a_min, co runs smoothly from 0 at a_max to 1 at a_min. For
    /// example, spotDot halfway between the two gives 0.5. Attenuation follows the same 0.005
    /// cut-off and reciprocal as the point-light shaders.
    /// </summary>
    private static string spotFragmentSource =
    "// Interpolated values from the vertex shader:                                           \n" +
    "varying vec3 normal;   // Current fragment normal.                                       \n" +
    "varying vec4 position; // Current fragment position.                                     \n" +
    "                                                                                         \n" +
    "// Light source parameters:                                                              \n" +
    "uniform vec3  lt_pos;   // Position of the light source.                                 \n" +
    "uniform vec3  lt_color; // Color of the light source.                                    \n" +
    "uniform vec3  beam_dir; // Light source direction.                                       \n" +
    "uniform float c_att;    // Constant distance attenuation.                                \n" +
    "uniform float l_att;    // Constant distance attenuation.                                \n" +
    "uniform float q_att;    // Constant distance attenuation.                                \n" +
    "uniform float a_min;    // Minimum beam boundary.                                        \n" +
    "uniform float a_max;    // Maximum beam boundary.                                        \n" +
    "                                                                                         \n" +
    "// Material properties, all colors are premultiplied with the intensity:                 \n" +
    "uniform vec3      diffuse_color;  // Diffuse material color.                             \n" +
    "uniform vec3      specular_color; // Specular color                                      \n" +
    "uniform float     shininess;      // Specular exponent, premultiplied.                   \n" +
    "uniform float     transparency;   // Transparency.                                       \n" +
    "uniform sampler2D colorTexture;   // Current texture.                                    \n" +
    "                                                                                         \n" +
    "void main ()                                                                             \n" +
    "{                                                                                        \n" +
    "  // Get vertex position in view space:                                                  \n" +
    "  vec3 pos3 = position.xyz / position.w;                                                 \n" +
    "                                                                                         \n" +
    "  // Calc vertex to eye direction:                                                       \n" +
    "  vec3 V = -normalize(pos3);                                                             \n" +
    "                                                                                         \n" +
    "  // Normalize vertex normal:                                                            \n" +
    "  vec3 N = normalize(normal);                                                            \n" +
    "                                                                                         \n" +
    "  // Get distance and direction towards the light source:                                \n" +
    "  vec3 L = lt_pos - pos3;                                                                \n" +
    "  float lt_dist = length(L);                                                             \n" +
    "  L = normalize(L);                                                                      \n" +
    "                                                                                         \n" +
    "  // Calc diffuse coefficient:                                                           \n" +
    "  float nDotVP = max(0.0, dot(N, L));                                                    \n" +
    "                                                                                         \n" +
    "  // Calc halfway vector between light and eye:                                          \n" +
    "  vec3 H = normalize(L + V);                                                             \n" +
    "                                                                                         \n" +
    "  // Calc specular coefficient:                                                          \n" +
    "  float pf = 0.0;                                                                        \n" +
    "  float nDotHV = max(0.0, dot(N, H));                                                    \n" +
    "  if (nDotVP > 0.05)                                                                     \n" +
    "    pf = pow(nDotHV, shininess);                                                         \n" +
    "                                                                                         \n" +
    "  // Calc distance attenuation:                                                          \n" +
    "  float c = c_att + (lt_dist * l_att) + (lt_dist * lt_dist * q_att);                     \n" +
    "  if (c < 0.005)                                                                         \n" +
    "    c = 0.0;                                                                             \n" +
    "  else                                                                                   \n" +
    "    c  = 1.0 / c;                                                                        \n" +
    "                                                                                         \n" +
    "  // Calc spot boundary:                                                                 \n" +
    "  float spotDot = dot(L, beam_dir);                                                      \n" +
    "  float co = smoothstep(a_max, a_min, spotDot);                                          \n" +
    "                                                                                         \n" +
    "  // Extract texture:                                                                    \n" +
    "  vec4 tex = texture2D(colorTexture, gl_TexCoord[0].st);                                 \n" +
    "                                                                                         \n" +
    "  // Calc diffuse color:                                                                 \n" +
    "  vec3 diff = (lt_color * diffuse_color * vec3(tex)) * (co * c * nDotVP * transparency); \n" +
    "                                                                                         \n" +
    "  // Calc specular color:                                                                \n" +
    "  vec3 spec = specular_color * (pf * c * co);                                            \n" +
    "                                                                                         \n" +
    "  // Combine final pixel color:                                                          \n" +
    "  gl_FragColor = vec4(diff + spec, min(1.0, transparency * tex.a));                      \n" +
    "}                                                                                        \n";

    /// <summary>
    /// Spot light with five-tap filtered 2D shadows. The five shadow lookups run only when the cone
    /// factor co exceeds 0.005. Outside the cone co is already near zero, so skipping them changes
    /// the result very little and saves the texture reads. Inside the cone, co is multiplied by the
    /// mean of the five comparison results, for example 4 lit taps give co * 0.8. Every later term
    /// already carries co, so shadow, cone edge and attenuation all scale diffuse and specular
    /// together. The ±pcfBias offsets are added before the projective divide, so their
    /// texture-space size is pcfBias / projShadow.q.
    /// </summary>
    private static string shadowSpotFragmentSource =
    "// Interpolated values from the vertex shader:                                                \n" +
    "varying vec3  normal;     // Current fragment normal.                                         \n" +
    "varying vec4  position;   // Current fragment position.                                       \n" +
    "varying vec4  projShadow; // Vertex, projected into the shadow map.                           \n" +
    "                                                                                              \n" +
    "// Light source parameters:                                                                   \n" +
    "uniform vec3            lt_pos;    // Position of the light source.                           \n" +
    "uniform vec3            lt_color;  // Color of the light source.                              \n" +
    "uniform vec3            beam_dir;  // Light source direction.                                 \n" +
    "uniform float           c_att;     // Constant distance attenuation.                          \n" +
    "uniform float           l_att;     // Constant distance attenuation.                          \n" +
    "uniform float           q_att;     // Constant distance attenuation.                          \n" +
    "uniform float           a_min;     // Minimum beam boundary.                                  \n" +
    "uniform float           a_max;     // Maximum beam boundary.                                  \n" +
    "uniform sampler2DShadow shadowMap; // Current shadow map.                                     \n" +
    "uniform float           pcfBias;   // Shadow map filter bias.                                 \n" +
    "                                                                                              \n" +
    "// Material properties, all colors are premultiplied with the intensity:                      \n" +
    "uniform vec3      diffuse_color;  // Diffuse material color.                                  \n" +
    "uniform vec3      specular_color; // Specular color                                           \n" +
    "uniform float     shininess;      // Specular exponent, premultiplied.                        \n" +
    "uniform float     transparency;   // Transparency.                                            \n" +
    "uniform sampler2D colorTexture;   // Current texture.                                         \n" +
    "                                                                                              \n" +
    "void main ()                                                                                  \n" +
    "{                                                                                             \n" +
    "  // Get vertex position in view space:                                                  \n" +
    "  vec3 pos3 = position.xyz / position.w;                                                 \n" +
    "                                                                                         \n" +
    "  // Calc vertex to eye direction:                                                       \n" +
    "  vec3 V = -normalize(pos3);                                                             \n" +
    "                                                                                         \n" +
    "  // Normalize vertex normal:                                                            \n" +
    "  vec3 N = normalize(normal);                                                            \n" +
    "                                                                                         \n" +
    "  // Get distance and direction towards the light source:                                \n" +
    "  vec3 L = lt_pos - pos3;                                                                \n" +
    "  float lt_dist = length(L);                                                             \n" +
    "  L = normalize(L);                                                                      \n" +
    "                                                                                         \n" +
    "  // Calc diffuse coefficient:                                                                \n" +
    "  float nDotVP = max(0.0, dot(N, L));                                                         \n" +
    "                                                                                              \n" +
    "  // Calc halfway vector between light and eye:                                               \n" +
    "  vec3 H = normalize(L + V);                                                                  \n" +
    "                                                                                              \n" +
    "  // Calc specular coefficient:                                                               \n" +
    "  float pf = 0.0;                                                                             \n" +
    "  float nDotHV = max(0.0, dot(N, H));                                                         \n" +
    "  if (nDotVP > 0.05)                                                                          \n" +
    "    pf = pow(nDotHV, shininess);                                                              \n" +
    "                                                                                              \n" +
    "  // Calc distance attenuation:                                                               \n" +
    "  float c = c_att + (lt_dist * l_att) + (lt_dist * lt_dist * q_att);                          \n" +
    "  if (c < 0.005)                                                                              \n" +
    "    c = 0.0;                                                                                  \n" +
    "  else                                                                                        \n" +
    "    c  = 1.0 / c;                                                                             \n" +
    "                                                                                              \n" +
    "  // Calc spot boundary:                                                                      \n" +
    "  float spotDot = dot(L, beam_dir);                                                           \n" +
    "  float co = smoothstep(a_max, a_min, spotDot);                                               \n" +
    "                                                                                              \n" +
    "  // Extract shadow coefficient:                                                              \n" +
    "  if (co > 0.005)                                                                             \n" +
    "  {                                                                                           \n" +
    "    float sh = shadow2DProj(shadowMap, projShadow).r;                                         \n" +
    "    sh += shadow2DProj(shadowMap, projShadow + vec4(-pcfBias, -pcfBias, 0.0, 0.0)).r;         \n" +
    "    sh += shadow2DProj(shadowMap, projShadow + vec4( pcfBias, -pcfBias, 0.0, 0.0)).r;         \n" +
    "    sh += shadow2DProj(shadowMap, projShadow + vec4(-pcfBias,  pcfBias, 0.0, 0.0)).r;         \n" +
    "    sh += shadow2DProj(shadowMap, projShadow + vec4( pcfBias,  pcfBias, 0.0, 0.0)).r;         \n" +
    "    co *= sh * 0.20;                                                                          \n" +
    "  }                                                                                           \n" +
    "                                                                                              \n" +
    "  // Extract texture:                                                                         \n" +
    "  vec4 tex = texture2D(colorTexture, gl_TexCoord[0].st);                                      \n" +
    "                                                                                              \n" +
    "  // Calc diffuse color:                                                                      \n" +
    "  vec3 diff = (lt_color * diffuse_color * vec3(tex)) * (co * c * nDotVP * transparency);      \n" +
    "                                                                                              \n" +
    "  // Calc specular color:                                                                     \n" +
    "  vec3 spec = specular_color * (pf * c * co);                                                 \n" +
    "                                                                                              \n" +
    "  // Combine final pixel color:                                                               \n" +
    "  gl_FragColor = vec4(diff + spec, min(1.0, transparency * tex.a));                           \n" +
    "}                                                                                             \n";

    /// <summary>
    /// Normal-mapped spot lighting. Both the light direction and beam_dir_obj are renormalised per
    /// fragment before the cone test, because interpolation shortens them. co comes from
    /// smoothstep(a_max, a_min, spotDot). When a_max is below a_min, co is 0 at or below a_max and
    /// 1 at or above a_min. For example, a_max 0.8, a_min 0.9 and spotDot 0.85 give t 0.5 and co
    /// 0.5. Diffuse and specular both carry c and co.
    /// </summary>
    private static string fallbackShaderSource =
    "// Interpolated values from the vertex shader:                                      \n" +
    "varying vec3  eye_dir;            // Points towards the eye position.               \n" +
    "varying vec3  lt_dir_obj;         // Light direction in object space.               \n" +
    "varying float lt_dist;            // Distance to the light source.                  \n" +
    "varying vec3  beam_dir_obj;       // Light source direction.                        \n" +
    "                                                                                    \n" +
    "// Light source parameters:                                                         \n" +
    "uniform vec3  lt_color;           // Color of the light source.                     \n" +
    "uniform float c_att;              // Constant distance attenuation.                 \n" +
    "uniform float l_att;              // Constant distance attenuation.                 \n" +
    "uniform float q_att;              // Constant distance attenuation.                 \n" +
    "uniform float a_min;              // Minimum beam boundary.                         \n" +
    "uniform float a_max;              // Maximum beam boundary.                         \n" +
    "                                                                                    \n" +
    "// Material properties, all colors are premultiplied with the intensity:            \n" +
    "uniform vec3      diffuse_color;  // Diffuse material color.                        \n" +
    "uniform vec3      specular_color; // Specular color                                 \n" +
    "uniform float     shininess;      // Specular exponent, premultiplied.              \n" +
    "uniform float     transparency;   // Transparency.                                  \n" +
    "uniform float     normalGain;     // Normal map gain.                               \n" +
    "uniform sampler2D colorTexture;   // Current texture.                               \n" +
    "uniform sampler2D normalTexture;  // Normal map.                                    \n" +
    "                                                                                    \n" +
    "void main ()                                                                        \n" +
    "{                                                                                   \n" +
    "  // Optain normal from normal map:                                                 \n" +
    "  vec4 nrm = texture2D(normalTexture, gl_TexCoord[0].st);                           \n" +
    "                                                                                    \n" +
    "  // Apply normal map gain:                                                         \n" +
    "  vec3 N;                                                                           \n" +
    "  N.x = (nrm.r - 0.5) * 2.0 * normalGain;                                           \n" +
    "  N.y = (nrm.g - 0.5) * 2.0 * normalGain;                                           \n" +
    "  N.z = (nrm.b - 0.5) * 2.0;                                                        \n" +
    "  N = normalize(N);                                                                 \n" +
    "                                                                                    \n" +
    "  // Normalize varying directions:                                                  \n" +
    "  vec3 V = normalize(eye_dir);                                                      \n" +
    "  vec3 L = normalize(lt_dir_obj);                                                   \n" +
    "  vec3 B = normalize(beam_dir_obj);                                                 \n" +
    "                                                                                    \n" +
    "  // Calc diffuse coefficient:                                                      \n" +
    "  float nDotVP = max(0.0, dot(N, L));                                               \n" +
    "                                                                                    \n" +
    "  // Calc halfway vector between light and eye:                                     \n" +
    "  vec3 H = normalize(L + V);                                                        \n" +
    "                                                                                    \n" +
    "  // Calc specular coefficient:                                                     \n" +
    "  float pf = 0.0;                                                                   \n" +
    "  float nDotHV = max(0.0, dot(N, H));                                               \n" +
    "  if (nDotVP > 0.05)                                                                \n" +
    "    pf = pow(nDotHV, shininess);                                                    \n" +
    "                                                                                    \n" +
    "  // Calc distance attenuation:                                                     \n" +
    "  float c = c_att + (lt_dist * l_att) + (lt_dist * lt_dist * q_att);                \n" +
    "  if (c < 0.005)                                                                    \n" +
    "    c = 0.0;                                                                        \n" +
    "  else                                                                              \n" +
    "    c  = 1.0 / c;                                                                   \n" +
    "                                                                                    \n" +
    "  // Calc spot boundary:                                                            \n" +
    "  float spotDot = dot(L, B);                                                        \n" +
    "  float co = smoothstep(a_max, a_min, spotDot);                                     \n" +
    "                                                                                    \n" +
    "  // Extract texture:                                                               \n" +
    "  vec4 tex = texture2D(colorTexture, gl_TexCoord[0].st);                            \n" +
    "                                                                                    \n" +
    "  // Calc diffuse color:                                                            \n" +
    "  vec3 diff = (lt_color * diffuse_color * vec3(tex)) * (c * co * nDotVP * transparency); \n" +
    "                                                                                    \n" +
    "  // Calc specular color:                                                           \n" +
    "  vec3 spec = specular_color * c * pf * co;                                              \n" +
    "                                                                                    \n" +
    "  // Combine final pixel color:                                                     \n" +
    "  gl_FragColor = vec4(diff + spec, min(1.0, transparency * tex.a));                 \n" +
    "}                                                                                   \n";

    /// <summary>
    /// Normal-mapped spot light with filtered 2D shadows. Light, eye and beam directions all arrive
    /// as t, b, n coordinates from the vertex shader. The colour texture is sampled before the
    /// branch, outside any non-uniform control flow. Only the shadow-map lookups are conditional,
    /// and they run only where co exceeds 0.005. The averaged shadow factor is folded into co, so
    /// the diffuse and specular lines need no separate shadow term. Unlike shadowSpotFragmentSource, the
    /// light position never reaches this shader. Distance comes only from the interpolated lt_dist.
    /// </summary>
    private static string shadowNormalSpotFragmentSource =
    "// Interpolated values from the vertex shader:                                                \n" +
    "varying vec3  eye_dir;      // Points towards the eye position.                               \n" +
    "varying vec3  lt_dir_obj;   // Light direction in object space.                               \n" +
    "varying float lt_dist;      // Distance to the light source.                                  \n" +
    "varying vec3  beam_dir_obj; // Light source direction.                                        \n" +
    "varying vec4  projShadow;   // Vertex, projected into the shadow map.                         \n" +
    "                                                                                              \n" +
    "// Light source parameters:                                                                   \n" +
    "uniform vec3            lt_color;  // Color of the light source.                              \n" +
    "uniform float           c_att;     // Constant distance attenuation.                          \n" +
    "uniform float           l_att;     // Linear distance attenuation.                            \n" +
    "uniform float           q_att;     // Quadratic distance attenuation.                         \n" +
    "uniform float           a_min;     // Minimum beam boundary.                                  \n" +
    "uniform float           a_max;     // Maximum beam boundary.                                  \n" +
    "uniform sampler2DShadow shadowMap; // Current shadow map.                                     \n" +
    "uniform float           pcfBias;   // Shadow map filter bias.                                 \n" +
    "                                                                                              \n" +
    "// Material properties, all colors are premultiplied with the intensity:                      \n" +
    "uniform vec3      diffuse_color;  // Diffuse material color.                                  \n" +
    "uniform vec3      specular_color; // Specular color                                           \n" +
    "uniform float     shininess;      // Specular exponent, premultiplied.                        \n" +
    "uniform float     transparency;   // Transparency.                                            \n" +
    "uniform float     normalGain;     // Normal map gain.                                         \n" +
    "uniform sampler2D colorTexture;   // Current texture.                                         \n" +
    "uniform sampler2D normalTexture;  // Normal map.                                              \n" +
    "                                                                                              \n" +
    "void main ()                                                                                  \n" +
    "{                                                                                             \n" +
    "  // Optain normal from normal map:                                                           \n" +
    "  vec4 nrm = texture2D(normalTexture, gl_TexCoord[0].st);                                     \n" +
    "                                                                                              \n" +
    "  // Apply normal map gain:                                                                   \n" +
    "  vec3 N;                                                                                     \n" +
    "  N.x = (nrm.r - 0.5) * 2.0 * normalGain;                                                     \n" +
    "  N.y = (nrm.g - 0.5) * 2.0 * normalGain;                                                     \n" +
    "  N.z = (nrm.b - 0.5) * 2.0;                                                                  \n" +
    "  N = normalize(N);                                                                           \n" +
    "                                                                                              \n" +
    "  // Normalize varying directions:                                                            \n" +
    "  vec3 V = normalize(eye_dir);                                                                \n" +
    "  vec3 L = normalize(lt_dir_obj);                                                             \n" +
    "  vec3 B = normalize(beam_dir_obj);                                                           \n" +
    "                                                                                              \n" +
    "  // Calc diffuse coefficient:                                                                \n" +
    "  float nDotVP = max(0.0, dot(N, L));                                                         \n" +
    "                                                                                              \n" +
    "  // Calc halfway vector between light and eye:                                               \n" +
    "  vec3 H = normalize(L + V);                                                                  \n" +
    "                                                                                              \n" +
    "  // Calc specular coefficient:                                                               \n" +
    "  float pf = 0.0;                                                                             \n" +
    "  float nDotHV = max(0.0, dot(N, H));                                                         \n" +
    "  if (nDotVP > 0.05)                                                                          \n" +
    "    pf = pow(nDotHV, shininess);                                                              \n" +
    "                                                                                              \n" +
    "  // Calc distance attenuation:                                                               \n" +
    "  float c = c_att + (lt_dist * l_att) + (lt_dist * lt_dist * q_att);                          \n" +
    "  if (c < 0.005)                                                                              \n" +
    "    c = 0.0;                                                                                  \n" +
    "  else                                                                                        \n" +
    "    c  = 1.0 / c;                                                                             \n" +
    "                                                                                              \n" +
    "  // Calc spot boundary:                                                                      \n" +
    "  float spotDot = dot(L, B);                                                                  \n" +
    "  float co = smoothstep(a_max, a_min, spotDot);                                               \n" +
    "                                                                                              \n" +
    "  // Extract texture:                                                                         \n" +
    "  vec4 tex = texture2D(colorTexture, gl_TexCoord[0].st);                                      \n" +
    "                                                                                              \n" +
    "  if (co > 0.005)                                                                             \n" +
    "  {                                                                                           \n" +
    "    float sh = shadow2DProj(shadowMap, projShadow).r;                                         \n" +
    "    sh += shadow2DProj(shadowMap, projShadow + vec4(-pcfBias, -pcfBias, 0.0, 0.0)).r;         \n" +
    "    sh += shadow2DProj(shadowMap, projShadow + vec4( pcfBias, -pcfBias, 0.0, 0.0)).r;         \n" +
    "    sh += shadow2DProj(shadowMap, projShadow + vec4(-pcfBias,  pcfBias, 0.0, 0.0)).r;         \n" +
    "    sh += shadow2DProj(shadowMap, projShadow + vec4( pcfBias,  pcfBias, 0.0, 0.0)).r;         \n" +
    "    co *= sh * 0.20;                                                                          \n" +
    "  }                                                                                           \n" +
    "                                                                                              \n" +
    "  // Calc diffuse color:                                                                      \n" +
    "  vec3 diff = (lt_color * diffuse_color * vec3(tex)) * (c * co * nDotVP * transparency);      \n" +
    "                                                                                              \n" +
    "  // Calc specular color:                                                                     \n" +
    "  vec3 spec = specular_color * (c * pf * co);                                                 \n" +
    "                                                                                              \n" +
    "  // Combine final pixel color:                                                               \n" +
    "  gl_FragColor = vec4(diff + spec, min(1.0, transparency * tex.a));                           \n" +
    "}                                                                                             \n";

    /// <summary>
    /// Maps the per-pixel view ray to an equirectangular sky texture. v = acos(z) / pi runs from 0
    /// straight up (z = 1) to 1 straight down. u first holds sin(acos z), the length of the ray's
    /// horizontal part. Away from the poles u becomes acos(x / r) / (2 pi), which lies in 0..0.5.
    /// Rays with y &gt;= 0 are then mirrored to 1 - u, so the full circle covers 0..1. Worked
    /// examples: (0, 1, 0) gives v 0.5 and u 0.75; (-1, 0, 0) gives u 0.5; (1, 0, 0) gives u 1.0.
    /// Within eps0 of a pole the division is skipped, u keeps the tiny radius, and it ends near 0
    /// or near 1. The final clamps hold the lookup inside 0..xmax by 0..ymax of the texture.
    /// </summary>
    private static string skyFragmentSource =
    "varying vec3 rayDirX;                                     \n" +
    "varying vec3 rayDirY;                                     \n" +
    "uniform vec3 eyeDir;                                      \n" +
    "uniform sampler2D tex;                                    \n" +
    "uniform float xmax;                                       \n" +
    "uniform float ymax;                                       \n" +
    "const float pi   = 3.14159;                               \n" +
    "const float eps0 = 0.00005;                               \n" +
    "void main()                                               \n" +
    "{                                                         \n" +
    "  vec3 rayDir  = normalize((eyeDir - rayDirX) - rayDirY); \n" +
    "  float v = acos(rayDir.z) / pi;                          \n" +
    "  float u = sin(v * pi);                                  \n" +
    "  if (u < -eps0 || u > eps0)                              \n" +
    "    u = acos(rayDir.x / u) / (2.0 * pi);                  \n" +
    "  if (rayDir.y >= 0.0)                                    \n" +
    "    u = 1.0 - u;                                          \n" +
    "  u = clamp(u, 0.0, xmax);                                \n" +
    "  v = clamp(v, 0.0, ymax);                                \n" +
    "  gl_FragColor = texture2D(tex, vec2(u, v));              \n" +
    "}                                                         \n";

    /// <summary>
    /// Two-part sky gradient chosen by the ray's z component. Above the horizon, the colour blends
    /// from highColor at z near 0 to topColor at z = 1. At or below the horizon, m = 1 - |z| blends
    /// from lowColor at the horizon to bottomColor straight down. A ray with z exactly 0 takes the
    /// lower branch and gets lowColor. The blend is linear in z, not in angle. For example, z =
    /// 0.5, which is 30 degrees above the horizon, sits halfway between highColor and topColor.
    /// Alpha is always 1.
    /// </summary>
    private static string gradientFragmentSource =
    "varying vec3 rayDirX;                                        \n" +
    "varying vec3 rayDirY;                                        \n" +
    "uniform vec3 eyeDir;                                         \n" +
    "uniform vec3 highColor;                                      \n" +
    "uniform vec3 topColor;                                       \n" +
    "uniform vec3 lowColor;                                       \n" +
    "uniform vec3 bottomColor;                                    \n" +
    "void main()                                                  \n" +
    "{                                                            \n" +
    "  vec3 rayDir  = normalize((eyeDir - rayDirX) - rayDirY);    \n" +
    "  if (rayDir.z > 0.0)                                        \n" +
    "  {                                                          \n" +
    "    float m  = abs(rayDir.z);                                \n" +
    "    vec3 col = highColor + ((topColor - highColor) * m);     \n" +
    "    gl_FragColor = vec4(col, 1.0);                           \n" +
    "  }                                                          \n" +
    "  else                                                       \n" +
    "  {                                                          \n" +
    "    float m  = 1.0 - abs(rayDir.z);                          \n" +
    "    vec3 col = bottomColor + ((lowColor - bottomColor) * m); \n" +
    "    gl_FragColor = vec4(col, 1.0);                           \n" +
    "  }                                                          \n" +
    "}                                                            \n";

    /// <summary>
    /// Depth pass for the cube shadow map. It stores this fragment's distance from the eye-space
    /// origin, divided by zFar, as three base-256 digits. Red holds the finest digit and blue the
    /// coarsest. Multiplying by bitSh lets fract keep one digit per channel. Subtracting comp.xxy *
    /// bitMask then removes from green and blue the part already held by the next finer channel.
    /// The right-hand side reads comp from before the subtraction. Worked example: dist 0.3 gives
    /// fract(19660.8, 76.8, 0.3) = (0.8, 0.8, 0.3). After the subtraction that becomes (0.8,
    /// 0.796875, 0.296875). Decoding gives 0.296875 + 0.796875 / 256 + 0.8 / 65536 = 0.3. The
    /// point-light shadowed shaders decode with the reverse weights and multiply by their own zFar.
    /// The channel order, the weights and both zFar values must therefore change together. A
    /// distance of exactly zFar gives fract(1.0) = 0 in every channel and reads back as zero, and
    /// larger distances wrap the same way. Alpha is always written as 1.
    /// </summary>
    private static string plainFragmentSource =
    "varying vec4  position;                               \n" +
    "uniform float zFar;                                   \n" +
    "void main()                                           \n" +
    "{                                                     \n" +
    "  vec3 bitSh   = vec3(256.0 * 256.0, 256.0, 1.0);     \n" +
    "  vec3 bitMask = vec3(0.0, 1.0 / 256.0, 1.0 / 256.0); \n" +
    "  vec3 pos3    = position.xyz / position.w;           \n" +
    "  float dist   = length(pos3) / zFar;                 \n" +
    "  vec3 comp    = fract(bitSh * dist);                 \n" +
    "  comp        -= comp.xxy * bitMask;                  \n" +
    "  gl_FragColor = vec4(comp.x, comp.y, comp.z, 1);     \n" +
    "}                                                     \n";

    /// <summary>
    /// Cube-map depth pass for textured geometry, using the same distance encoding as
    /// plainFragmentSource. Texels with alpha above 0.5 are discarded before anything is written. This is
    /// the same test alphaTexturedFragmentSource uses, so cut-out areas leave no entry in the shadow map and
    /// light passes through them. The two thresholds have to stay equal, or shadows stop matching
    /// the visible cut-outs. The encoding steps must also stay identical to plainFragmentSource, because
    /// both feed the same decoder in the point-light shaders.
    /// </summary>
    private static string texturedFragmentSource2 =
    "varying vec4      position;                           \n" +
    "uniform float     zFar;                               \n" +
    "uniform sampler2D tex;                                \n" +
    "void main()                                           \n" +
    "{                                                     \n" +
    "  vec4 texCol = texture2D(tex, gl_TexCoord[0].st);    \n" +
    "  if (texCol.a > 0.5)                                 \n" +
    "    discard;                                          \n" +
    "  vec3 bitSh   = vec3(256.0 * 256.0, 256.0, 1.0);     \n" +
    "  vec3 bitMask = vec3(0.0, 1.0 / 256.0, 1.0 / 256.0); \n" +
    "  vec3 pos3    = position.xyz / position.w;           \n" +
    "  float dist   = length(pos3) / zFar;                 \n" +
    "  vec3 comp    = fract(bitSh * dist);                 \n" +
    "  comp        -= comp.xxy * bitMask;                  \n" +
    "  gl_FragColor = vec4(comp.x, comp.y, comp.z, 1);     \n" +
    "}                                                     \n";
    #endregion

  };
};
