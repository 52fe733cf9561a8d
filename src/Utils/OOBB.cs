using System.Linq;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace Bash.Utils
{
    /// <summary>
    /// Box given by center and half-extents, rotated about RotationPoint.
    /// </summary>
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
                // The matrix is built from the center at assignment time, so changing Center later
                // has no effect until Rotation is set again.
                m_TranslatedRotation = Matrix.CreateTranslation(m_Center - m_RotationPoint) * value * Matrix.CreateTranslation(m_RotationPoint);
            }
        }

        public Matrix World
        {
            get
            {
                m_World = m_TranslatedRotation;
                return m_World;
            }
        }

        public BoundingBox AABB
        {
            get
            {
                // Half-extents around the origin; the center enters only through World.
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
                BoundingBox translated = AABB;
                // Only two corners are transformed and then re-ordered per axis, so under rotation
                // this box may not enclose the whole rotated box.
                translated.Min = Vector3.Transform(translated.Min, World);
                translated.Max = Vector3.Transform(translated.Max, World);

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
            m_World = Matrix.Identity;
            m_AABB = new BoundingBox();
        }

        public OOBB(Vector3 min, Vector3 max, Vector3 rotationPoint)
            : this((max + min) / 2f, (max - min) / 2f)
        {
            m_RotationPoint = rotationPoint;
        }
    }
}
