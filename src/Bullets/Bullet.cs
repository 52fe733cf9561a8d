/*
 * Base for projectiles. Init records the start point, velocity and owner, sets up a collision
 * sphere of radius 0.5, and asks the physics code how far the shot can travel along its velocity
 * before it meets the level's bullet hit mesh. Update then moves the bullet each frame and marks
 * it dead once it passes that distance or MAX_DISTANCE. Other code polls IsEndOfLife, can end the
 * bullet early with SetEndOfLife, and uses GetOwner and the public sphere for hit tests.
 */
using Bash.CameraNS;
using Bash.GameObjects;
using Bash.Utils;

using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

using System;

namespace Bash.Bullets
{
    //===============================================================
    public abstract class Bullet : GameObject
    {
        /// <summary>
        /// Hard cap on travel from the start position, used when the hit mesh gives no distance or
        /// a larger one.
        /// </summary>
        public const    float   MAX_DISTANCE    = 100f;

        public static   Effect  m_Shader;

        protected       Vector3         m_Velocity;
        public          BoundingSphere  BoundingSphere;
        protected       Vector3         m_StartPosition;

        /// <summary>
        /// Stays null when the physics query reports no hit; comparing with null yields false, so
        /// then only MAX_DISTANCE ends the flight.
        /// </summary>
        private         Nullable<float> m_MaxDistance       = null;

        protected       int             m_Damage            = 1;
        protected       bool            m_IsDead            = false;

        private         GameObject      m_Owner;

        public int Damage
        {
            get
            {
                return m_Damage;
            }
            set
            {
                m_Damage = value;
            }
        }

        //-----------------------------------------------------------
        protected Bullet()
        {
        }

        //-----------------------------------------------------------
        public virtual void Init( Vector3 position, Vector3 velocity, GameObject owner, Vector3? targetPos )
        {
            Position                    = position;
            m_StartPosition             = position;

            m_Velocity                  = velocity;

            BoundingSphere              = new BoundingSphere( position, 0.5f );

            m_Owner                     = owner;

            // Yaw facing the flight direction: velocity (0,0,1) gives 0 and (1,0,0) gives π/2.
            Rotation.Y                  = (float)Math.Atan2(velocity.X, velocity.Z);

            bool overEdge;
            Physics.GetDirectionalDistanceBetweenPositionAndObject( position, velocity, Main.GetCurrentLevel().GetBulletHitMesh(), out m_MaxDistance, out overEdge );
        }

        //-----------------------------------------------------------
        public override void Draw( GameTime gameTime, Matrix? view, Matrix? projection )
        {
            // Skips drawing when no model was loaded, because GameObject.Draw reads Model
            // directly.
            if( Model != null )
                base.Draw( gameTime, view, projection );
        }

        //-----------------------------------------------------------
        public override void Update( GameTime gameTime )
        {
            // Scaled so that a 20 ms frame applies the velocity once; a 16 ms frame moves 0.8 of
            // it.
            Position          += m_Velocity * ( gameTime.ElapsedGameTime.Milliseconds / 20.0f );
            BoundingSphere.Center  = Position;

            float distance           = Vector3.Distance(Position, m_StartPosition);
            
            if (distance >= m_MaxDistance)
            {
                m_IsDead = true;
            }
            
            if (distance > MAX_DISTANCE)
            {
                m_IsDead = true;
            }
        }

        //-----------------------------------------------------------
        public bool IsEndOfLife()
        {
            return m_IsDead;
        }

        //-----------------------------------------------------------
        public void SetEndOfLife()
        {
            m_IsDead = true;
        }

        //-----------------------------------------------------------
        public GameObject GetOwner()
        {
            return m_Owner;
        }
    }
}
