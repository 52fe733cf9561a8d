/*
 * Base for collectable items. Init places the pickup, gives it a sphere of radius 0.5 and loads
 * the common pickup model with the Ghost technique. Each Update spins it about Y and bobs it in
 * step with the spin, keeping the sphere on it. Subclasses fill in the type, amount and optional
 * texture that GetPickupType, GetAmount and Draw read.
 */
using Bash.Bullets;
using Bash.GameObjects;
using Bash.Utils;

using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

using System;

namespace Bash.Pickups
{
    //===============================================================
    public abstract class Pickup : GameObject
    {
        public static Effect m_Shader;

        public BoundingSphere BoundingSphere;
        /// <summary>
        /// Y baseline for the bobbing in FloatPickup.
        /// </summary>
        public Vector3        m_StartPosition;
        
        protected PickupType m_PickupType;
        protected int        m_Amount;
        
        protected Texture2D  m_DiffuseTexture;
        
        private const float  HEIGHT_DAMPER = 0.4f;
        //-----------------------------------------------------------
        public void Init( Vector3 position, Effect shader )
        {        
            Position                      = position;
            m_StartPosition               = position;

            BoundingSphere                = new BoundingSphere( position, 0.5f);
            
            base.Load( "Models/Pickups/pickup", shader );
            Technique = TECHNIQUE.Ghost;

        }

        //-----------------------------------------------------------
        public override void Update( GameTime gameTime )
        {
            RotatePickup(gameTime);
            FloatPickup();
            
            BoundingSphere.Center = Position;
        }

        //-----------------------------------------------------------
        public override void Draw( GameTime gameTime, Matrix? view, Matrix? projection )
        {
            if(m_DiffuseTexture!=null)
            {
                // ContentManager returns the same Model object for the same asset, so pickups
                // share mesh tags. Setting the texture just before each draw makes every pickup
                // show its own.
                base.ChangeDiffuseTexture(m_DiffuseTexture);
            }
             
            base.Draw( gameTime, view, projection );
        }

        //-----------------------------------------------------------
        private void RotatePickup( GameTime gameTime )
        {
            // At 20 ms per frame this adds 0.04 rad, about one full turn every 3.1 s.
            Rotation.Y += gameTime.ElapsedGameTime.Milliseconds / 500f;
        }
        
        //-----------------------------------------------------------
        private void FloatPickup()
        {
            // Height follows the sine of the spin angle, so it swings 0.4 above and below the
            // start once per turn.
            Position.Y = m_StartPosition.Y + (float)Math.Sin(Rotation.Y) * HEIGHT_DAMPER;
        }
        
        //-----------------------------------------------------------
        public PickupType GetPickupType()
        {
            return m_PickupType;
        }

        //-----------------------------------------------------------
        public int GetAmount()
        {
            return m_Amount;
        }
    }
}
