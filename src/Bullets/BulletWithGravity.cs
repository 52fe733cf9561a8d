using Bash.GameObjects;
using Microsoft.Xna.Framework;

namespace Bash.Bullets
{
    /// <summary>
    /// Questa classe astratta rappresenta un proiettile con gravita'.
    /// </summary>
    public abstract class BulletWithGravity : Bullet
    {
        #region Fields
        private const float GRAVITY = -9.81f;           // Gravita'.
        /// <summary>
        /// Read with .Value in Update, so Init must receive a target position before the first
        /// Update.
        /// </summary>
        private Vector3? m_TargetPos;                   // Posizione target in cui deve atterrare il proiettile.
        /// <summary>
        /// The arc apex is the start-target midpoint raised by 5 units. It is set in Init.
        /// </summary>
        private Vector3 m_InTheMiddle;                  // Punto medio tra il target e il punto di partenza.
        private float m_TotalDistance;

        #endregion

        #region Methods
        /// <summary>
        /// Questa funzione aggiorna lo stato del proiettile.
        /// </summary>
        /// <param name="gameTime"></param>
        public override void Update(GameTime gameTime)
        {
            UpdateAudioEmitter();
            // Measured before this frame's move, so the half-way switch and the range check use
            // last frame's position.
            float currentDistance = Vector3.Distance(Position, m_StartPosition);
            // The height eases 1/10 of the remaining gap per frame: toward the apex over the first
            // half of the path, then toward the target height. Example: at Y 0 with the apex at 5,
            // the next Y is 0.5.
            if (currentDistance < m_TotalDistance / 2f)
                Position.Y += (m_InTheMiddle.Y - Position.Y) / 10f;
            else
                Position.Y += (m_TargetPos.Value.Y - Position.Y) / 10f;
            // Velocity is scaled by frame time in units of 20 ms. A 20 ms frame applies it once, a
            // 40 ms frame twice.
            Position += m_Velocity * (gameTime.ElapsedGameTime.Milliseconds / 20.0f);
            BoundingSphere.Center = Position;
            // The bullet is removed when it falls below Y -100 or travels more than 100 units from
            // its start.
            if (Position.Y <= -100)
                m_IsDead = true;
            if (currentDistance > MAX_DISTANCE)
                m_IsDead = true;
        }
        /// <summary>
        /// Questa funzione inizializza i parametri principali del proiettile.
        /// </summary>
        /// <param name="position"></param>
        /// <param name="velocity"></param>
        /// <param name="owner"></param>
        /// <param name="targetPos"></param>
        /// <returns></returns>
        public override void Init(Vector3 position, Vector3 velocity, GameObject owner, Vector3? targetPos)
        {
            // The base initialisation runs first. m_StartPosition, used by Update, is expected to
            // be set there.
            base.Init(position, velocity, owner, targetPos);
            m_TargetPos = targetPos;
            if (targetPos.HasValue)
            {
                // Computed only when a target is given. Without one, the apex and distance keep
                // their previous values.
                m_InTheMiddle = (position + targetPos.Value) / 2f;
                m_InTheMiddle.Y += 5;
                m_TotalDistance = Vector3.Distance(position, targetPos.Value);
            }
        }
        #endregion
    }
}
