/*
 * Keeps one global camera as static state: callers set a target position and look-at point, and
 * each Update rebuilds View from the current pair, then moves that pair toward the target by
 * easing, by jumping, or in fixed steps. SetRotation and AddRotation orbit the target position
 * around the current look-at point. AdjustPlanes fits the far plane to a box, and the Far setter
 * rebuilds Projection. Init must run first because it stores the device and sets Aspect, which
 * every projection here reads.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using System;

namespace Bash.CameraNS
{
    public static class Camera
    {
        /// <summary>
        /// Camera offset from the look-at point before rotation: with zero rotation the camera sits
        /// 2 units above it and 6 back on Z.
        /// </summary>
        private static Vector3 CAMERA_OFFSET = new Vector3(0.0f, 2.0f, -6.0f);
        private const float FAR_MAX = 1000f;
        /// <summary>
        /// Stays at FAR_MAX until something assigns Far, such as AdjustPlanes.
        /// </summary>
        private static float m_Far = FAR_MAX;

        public static Matrix View;
        public static Matrix Projection;

        private static Vector3 m_Position;
        private static Vector3 m_DestPosition;
        private static Vector3 m_Lookat;
        private static Vector3 m_DestLookat;
        private static Vector3 m_Rotation;

        private static CameraMovement m_CameraMovement = CameraMovement.EASE_OUT;
        private static float m_LinearSpeed = 0.1f;

        private static GraphicsDevice m_GraphicsDevice;

        public const float FOV = (float)Math.PI / 4.0f;
        public const float DEFAULT_X_ROTATION = -0.2f;

        public const float NEAR = 0.5f;
        public static float Far
        {
            get { return m_Far; }
            set { m_Far = value; Projection = Matrix.CreatePerspectiveFieldOfView(FOV, Aspect, NEAR, m_Far); }
        }
        public static float Aspect;

        public static Vector3 Position
        {
            get { return m_Position; }
            // Writes only the destination, so reading Position straight after setting it can still
            // return the old current position until Update moves it.
            set { m_DestPosition = value; }
        }

        public static Vector3 DestPosition
        {
            get { return m_DestPosition; }
        }

        public static Vector3 Lookat
        {
            get { return m_Lookat; }
            // Like Position, this sets the destination look-at that Update then approaches.
            set { m_DestLookat = value; }
        }

        public static CameraMovement CameraMovement
        {
            get { return m_CameraMovement; }
            set { m_CameraMovement = value; }
        }

        public static float LinearSpeed
        {
            get { return m_LinearSpeed; }
            set { m_LinearSpeed = value; }
        }

        public static bool Init(GraphicsDevice graphicsDevice, Vector3 position)
        {
            m_GraphicsDevice = graphicsDevice;
            m_Position = position;
            m_Rotation.Y = (float)Math.PI;
            m_Rotation.X = DEFAULT_X_ROTATION;

            // For a 1280 by 720 viewport this gives about 1.78; the float cast keeps the division
            // from being an integer division.
            Aspect = m_GraphicsDevice.Viewport.Width / (float)m_GraphicsDevice.Viewport.Height;
            // m_Lookat is whatever SetLookat stored earlier, or the default zero vector.
            View = Matrix.CreateLookAt(m_Position, m_Lookat, Vector3.Up);
            Projection = Matrix.CreatePerspectiveFieldOfView(FOV, Aspect, NEAR, Far);

            return true;
        }

        public static void Update(GameTime gameTime)
        {
            // View is built before the move, so it always shows the position from the previous
            // step.
            View = Matrix.CreateLookAt(m_Position, m_Lookat, Vector3.Up);
            // EASE_OUT moves a tenth of the remaining gap, scaled by elapsed milliseconds over 15.
            // With the target 10 units away and a 15 ms frame, the step is 10 / 10 * 1 = 1 unit,
            // so the camera slows as it closes in.
            if (m_CameraMovement==CameraMovement.EASE_OUT)
            {
                // ease out
                m_Position += (m_DestPosition - m_Position) / 10f * (gameTime.ElapsedGameTime.Milliseconds / 15f);
                m_Lookat += (m_DestLookat - m_Lookat) / 10f * (gameTime.ElapsedGameTime.Milliseconds / 15f);
            }
            else if (m_CameraMovement==CameraMovement.FOLLOW)
            {
                // instant
                m_Position = m_DestPosition;
                m_Lookat = m_DestLookat;
            }
            else if (m_CameraMovement == CameraMovement.LINEAR)
            {
                // linear
                if (Vector3.Distance(m_Position, m_DestPosition) >= m_LinearSpeed)
                {
                    // Steps exactly LinearSpeed on each Update, whatever the frame time; once the
                    // gap is smaller than one step, it snaps to the target instead of
                    // overshooting.
                    m_Position += (Vector3.Normalize(m_DestPosition - m_Position) * m_LinearSpeed);
                }
                else
                {
                    m_Position = m_DestPosition;
                }

                if (Vector3.Distance(m_Lookat, m_DestLookat) >= m_LinearSpeed)
                {
                    m_Lookat += (Vector3.Normalize(m_DestLookat - m_Lookat) * m_LinearSpeed);
                }
                else
                {
                    m_Lookat = m_DestLookat;
                }
            }
        }

        public static Vector3 GetRotation()
        {
            return m_Rotation;
        }


        public static float GetActualRotationY()
        {
            // Yaw of the current camera around the current look-at: a camera directly on +Z of it
            // gives Atan2(0, d) = 0.
            return (float)System.Math.Atan2((Position.X - Lookat.X), Position.Z - Lookat.Z);
        }

        public static void SetRotation(float x, float y)
        {
            m_Rotation.X = x;
            // The PI added here matches the PI that Init stores, while AddRotation adds raw
            // deltas; both clamp pitch to -0.41..0.95.
            m_Rotation.Y = y + (float)Math.PI;

            m_Rotation.X = MathHelper.Clamp(m_Rotation.X, -0.41f, 0.95f);

            RotateAroundAPoint(m_Lookat, m_Rotation, CAMERA_OFFSET);
        }

        public static void AddRotation(float x, float y)
        {
            m_Rotation.X += x;
            m_Rotation.Y += y;

            m_Rotation.X = MathHelper.Clamp(m_Rotation.X, -0.41f, 0.95f);

            RotateAroundAPoint(m_Lookat, m_Rotation, CAMERA_OFFSET);
        }

        public static void SetPosition(Vector3 position)
        {
            // The destination is unchanged, so the next Update starts moving back toward it, and
            // FOLLOW jumps back at once.
            m_Position = position;
        }

        public static void SetLookat(Vector3 lookat)
        {
            m_Lookat = lookat;
        }

        public static void SetViewMatrix(Matrix viewMatrix)
        {
            // Replaced by the next Update.
            View = viewMatrix;
        }

        /// <summary>
        /// Produces pivot plus the offset rotated by yaw (Y), pitch (X) and roll (Z), because the
        /// matrices apply left to right. The pivot is shifted onto the offset, rotated about the
        /// origin, then moved back by the pivot: with zero rotation and pivot (1,0,0) the
        /// destination is (1,2,-6).
        /// </summary>
        private static void RotateAroundAPoint(Vector3 position, Vector3 rotation, Vector3 offset)
        {
            m_DestPosition = position;

            Matrix matrix = Matrix.Identity;
            matrix *= Matrix.CreateTranslation(-position.X + offset.X, -position.Y + offset.Y, -position.Z + offset.Z);
            matrix *= Matrix.CreateFromYawPitchRoll(rotation.Y, rotation.X, rotation.Z);
            matrix *= Matrix.CreateTranslation(position.X, position.Y, position.Z);

            Vector3.Transform(ref m_DestPosition, ref matrix, out m_DestPosition);
        }

        /// <summary>
        /// Needs at least eight corners. Each corner's view-space depth is its dot product with the
        /// view's third column plus M43; the largest absolute depth plus NEAR becomes Far.
        /// </summary>
        public static void AdjustPlanes(Vector3[] AABB)
        {
            View = Matrix.CreateLookAt(Position, Lookat, Vector3.Up);
            Projection = Matrix.CreatePerspectiveFieldOfView(FOV, Aspect, NEAR, Far);

            float maxDist = 0f;
            for (int i = 0; i < 8; i++)
            {
                float dist = AABB[i].X * View.M13 + AABB[i].Y *
                    View.M23 + AABB[i].Z * View.M33 + 1 * View.M43;

                dist = Math.Abs(dist);

                if (dist > maxDist)
                {
                    maxDist = dist;
                }
            }

            Far = maxDist + NEAR;
        }

        public static Matrix GetProjectionWithFixedFarPlane()
        {
            // Always uses 1000 and ignores any Far set by AdjustPlanes.
            return Matrix.CreatePerspectiveFieldOfView(FOV, Aspect, NEAR, FAR_MAX);
        }
    }
}
