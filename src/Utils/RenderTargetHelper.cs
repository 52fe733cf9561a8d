/*
 * Creates render targets and depth-stencil buffers shaped to the graphics device, and draws one
 * game object into a texture from a second camera. The CreateRenderTarget overloads fill missing
 * arguments from the display mode and back buffer and end in the five-argument version, which
 * checks the format with the default adapter. CreateDepthStencil falls back to the device's depth
 * format in the same way.
 */
using Bash.GameObjects;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace Bash.Utils
{
    /// <summary>
    /// Helper class to handle RenderTargets
    /// </summary>
    public static class RenderTargetHelper
    {
        /// <summary>
        /// Creates a RenderTarget in the display format with the size of the back buffer.
        /// </summary>
        /// <param name="device">graphics device</param>
        /// <param name="numberLevels">depth-levels</param>
        /// <returns>RenderTarget2D with given parameters</returns>
        public static RenderTarget2D CreateRenderTarget(GraphicsDevice device, int numberLevels)
        {
            return CreateRenderTarget(device, numberLevels, device.DisplayMode.Format);
        }

        public static RenderTarget2D CreateRenderTarget(GraphicsDevice device, int numberLevels, SurfaceFormat surface)
        {
            return CreateRenderTarget(device, numberLevels, surface, device.PresentationParameters.BackBufferWidth, device.PresentationParameters.BackBufferHeight);
        }

        public static RenderTarget2D CreateRenderTarget(GraphicsDevice device, int numberLevels, int width, int height)
        {
            return CreateRenderTarget(device, numberLevels, device.DisplayMode.Format, width, height);
        }

        public static RenderTarget2D CreateRenderTarget(GraphicsDevice device, int width, int height)
        {
            // Skips the adapter check and always uses one level and the Color format, with
            // multisampling taken from the device's depth-stencil buffer.
            return new RenderTarget2D(device, width, height, 1, SurfaceFormat.Color, device.DepthStencilBuffer.MultiSampleType, device.DepthStencilBuffer.MultiSampleQuality);
        }

        public static RenderTarget2D CreateRenderTarget(GraphicsDevice device, int numberLevels, SurfaceFormat surface, int width, int height)
        {

            // A format the adapter cannot use as a render target falls back to the display mode's
            // format instead of failing.
            if (!GraphicsAdapter.DefaultAdapter.CheckDeviceFormat(DeviceType.Hardware, GraphicsAdapter.DefaultAdapter.CurrentDisplayMode.Format, TextureUsage.None, QueryUsages.None, ResourceType.RenderTarget, surface))
            {
                surface = device.DisplayMode.Format;
            }

            return new RenderTarget2D(device, width, height, numberLevels, surface, device.PresentationParameters.MultiSampleType, device.PresentationParameters.MultiSampleQuality);
        }



        private static DepthStencilBuffer CreateDepthStencil(RenderTarget target)
        {
            return new DepthStencilBuffer(target.GraphicsDevice, target.Width, target.Height, target.GraphicsDevice.DepthStencilBuffer.Format, target.MultiSampleType, target.MultiSampleQuality);
        }

        public static DepthStencilBuffer CreateDepthStencil(RenderTarget target, DepthFormat depth)
        {
            // The requested depth format is used only if the adapter pairs it with the target's
            // format; otherwise the private overload copies the device's own depth format.
            if (GraphicsAdapter.DefaultAdapter.CheckDepthStencilMatch(DeviceType.Hardware, GraphicsAdapter.DefaultAdapter.CurrentDisplayMode.Format, target.Format, depth))
            {
                return new DepthStencilBuffer(target.GraphicsDevice, target.Width, target.Height, depth, target.MultiSampleType, target.MultiSampleQuality);
            }

            return CreateDepthStencil(target);
        }

        public static void RenderToTexture(GameObject obj, RenderTarget2D target, GameTime gameTime, GraphicsDevice graphicsDevice, Vector3 position, Vector3 offset)
        {
            // offset is the camera's location and position is the point it looks at.
            Matrix SecondCameraView = Matrix.CreateLookAt(offset, position, Vector3.Up);
            // The aspect ratio comes from the target, so a 256×128 target gives 2.0; geometry more
            // than 10 units from the camera is clipped.
            Matrix SecondCameraProjection = Matrix.CreatePerspectiveFieldOfView(MathHelper.PiOver4, (float)target.Width / (float)target.Height, 0.5f, 10);

            graphicsDevice.SetRenderTarget(0, target);
            
            Color color = new Color(0, 0, 0, 0);

            // Clearing to transparent black leaves the pixels the object does not cover
            // see-through when the texture is used.
            graphicsDevice.Clear(ClearOptions.Target | ClearOptions.DepthBuffer, color, 1, 0);

            obj.Draw(gameTime, SecondCameraView, SecondCameraProjection);

            // Restores the back buffer so that later drawing no longer lands in the texture.
            graphicsDevice.SetRenderTarget(0,null);
        }
    }
}
