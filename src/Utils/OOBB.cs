/*
 * Models a box as a center and half-extents that can be rotated about a pivot point. World maps
 * the box's local space to its rotated placement, and AABB gives the unrotated box around the
 * origin. TranslatedAABB pushes that box's corners through World to get an axis-aligned box in
 * world space. Both results are recomputed on every read.
 */
using System.Linq;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace Bash.Utils
{
    public class OOBB
    {
        private Vector3 m_Bounds;
        private Vector3 m_Center;

        private Matrix m_World;

        private Vector3 m_RotationPoint = Vector3.Zero;
        private Matrix m_Rotation = Matrix.Identity;

        private Matrix m_TranslatedRotation = Matrix.Identity;

        private BoundingBox m_AABB;

        public Vector3 Bounds
        {
            get { return m_Bounds; }
            set { m_Bounds = value; }
        }

        public Vector3 Center
        {
            get { return m_Center; }
            set { m_Center = value; }
        }

        public Vector3 RotationPoint
        {
            get { return m_RotationPoint; }
            set { m_RotationPoint = value; }
        }

        public Matrix Rotation
        {
            get { return m_Rotation; }
            set 
            { 
                m_Rotation = value;
            }
        }

        public Matrix World
        {
            // XNA multiplies row vectors left to right, so a local point p ends at pivot + R(p +
            // center − pivot). With center (2,0,0), pivot zero and a 90° Y rotation, the box's
            // middle goes to (0,0,-2).
            get
            {
                // Built from the current center, pivot and rotation, so it follows a change to any
                // of them.
                m_TranslatedRotation = Matrix.CreateTranslation(m_Center - m_RotationPoint) * m_Rotation * Matrix.CreateTranslation(m_RotationPoint);
                m_World = m_TranslatedRotation;
                return m_World;
            }
        }

        public BoundingBox AABB
        {
            get
            {
                // Half-extents around the origin; World adds the center, not this.
                m_AABB.Max.X = Bounds.X;
                m_AABB.Max.Y = Bounds.Y;
                m_AABB.Max.Z = Bounds.Z;
                m_AABB.Min.X = -Bounds.X;
                m_AABB.Min.Y = -Bounds.Y;
                m_AABB.Min.Z = -Bounds.Z;
                return m_AABB;
            }
        }

        public BoundingBox TranslatedAABB
        {
            get
            {
                // All eight corners are transformed, so the box encloses the whole rotated box.
                BoundingBox translated = BoundingBox.CreateFromPoints(AABB.GetCorners().Select(corner => Vector3.Transform(corner, World)));

                if (translated.Min.X > translated.Max.X)
                {
                    float t = translated.Min.X;
                    translated.Min.X = translated.Max.X;
                    translated.Max.X = t;
                }
                if (translated.Min.Y > translated.Max.Y)
                {
                    float t = translated.Min.Y;
                    translated.Min.Y = translated.Max.Y;
                    translated.Max.Y = t;
                }
                if (translated.Min.Z > translated.Max.Z)
                {
                    float t = translated.Min.Z;
                    translated.Min.Z = translated.Max.Z;
                    translated.Max.Z = t;
                }

                return translated;
            }
        }

        public OOBB(Vector3 center, Vector3 bounds)
        {
            m_Center = center;
            m_Bounds = bounds;
            // m_World stays identity until World is first read.
            m_World = Matrix.Identity;
            m_AABB = new BoundingBox();
        }

        /// <summary>
        /// Min (0,0,0) and max (2,4,6) give center (1,2,3) and half-extents (1,2,3).
        /// </summary>
        public OOBB(Vector3 min, Vector3 max, Vector3 rotationPoint)
            : this((max + min) / 2f, (max - min) / 2f)
        {
            m_RotationPoint = rotationPoint;
        }
    }
}
