/*
 * Manages the enemies spawned in one box-shaped area. AddEnemy builds an enemy of the requested
 * type and links it to the group. Update does nothing while the hero is more than 100 units from
 * the area's center, and it moves enemies only after Activate. It then toggles animation by camera
 * visibility, pushes overlapping enemies apart, pulls strays back into the box, spawns ghosts and
 * turns dead enemies into scrap pickups. CheckCollision applies bullet damage and can set the
 * ghost flag that the next Update acts on. GetClosestEnemyPosition serves aiming.
 */
using Bash.Bullets;
using Bash.Enemies;
using Bash.Pickups;
using Bash.Utils;

using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

using System;
using System.Collections.Generic;


namespace Bash.Managers
{
    //===============================================================
    public class EnemyGroup
    {
        private System.Collections.Generic.List<Enemy>       m_Enemies            = new System.Collections.Generic.List<Enemy>(10);
        
        /// <summary>
        /// Set by Activate and never cleared in this class. Until then, Update only marks each
        /// enemy inactive and Draw draws nothing.
        /// </summary>
        private bool                m_Active        = false;
        private bool                m_RenderShadowMap = false;
        
        private BoundingBox         m_BoundingBox;

        /// <summary>
        /// Midpoint of the box, used for the hero-distance check in Update.
        /// </summary>
        private Vector3             m_CenterPosition;
        
        //-----------------------------------------------------------
        public EnemyGroup(BoundingBox bb)
        {
            m_BoundingBox = bb;

            // For example, a box from (0,0,0) to (10,4,20) gives (5,2,10).
            m_CenterPosition = new Vector3((bb.Max.X + bb.Min.X)/2,(bb.Max.Y + bb.Min.Y)/2,(bb.Max.Z + bb.Min.Z)/2);
        }

        //-----------------------------------------------------------
        public Enemy AddEnemy(EnemyType enemyType, Vector3 position, Effect shader)
        {
            // An unknown enemy type gives null, which is returned without being added.
            Enemy enemy         = GetNewEnemy(enemyType, shader);

            if (enemy != null)
            {
                enemy.Position  = position;

                enemy.Reset(position);

                enemy.EnemyGroup = this;

                m_Enemies.Add(enemy);
            }

            return enemy;
        }

        private static Enemy GetNewEnemy(EnemyType enemyType, Effect shader)
        {
            switch (enemyType)
            {
                case EnemyType.ENEMY_GUN:
                    {
                        return new EnemyGun(shader);
                    }
                case EnemyType.ENEMY_BOMB:
                    {
                        return new EnemyBomb(shader);
                    }
                  case EnemyType.OILRIG_BOSS:
                    {
                        return new Bosses.OilRigBoss(shader);
                    }
            }
            return null;
        }

        //-----------------------------------------------------------
        public void CleanupEnemyPositions()
        {
            // i counts the enemies already handled, so each enemy is checked only against those
            // before it in the list.
            int i = 0;
            System.Random r = new System.Random();
            
            foreach(Enemy e in m_Enemies)
            {
                BoundingBox bb1 = e.BoundingBox;
                for (int index = 0; index < i ; index ++)
                {
                    BoundingBox bb2 = m_Enemies[index].BoundingBox;
                    
                    // Jitters X and Z by r.Next(-100,100)/50, a step between -2 and 1.98, until
                    // this enemy's box clears that earlier one.
                    while(bb1.Intersects(bb2))
                    {
                        e.Position.X += r.Next(-100,100) / 50.0f;
                        e.Position.Z += r.Next(-100,100) / 50.0f;
                        bb1 = e.BoundingBox;
                    }
                }
                i++;
            }
        }

        //-----------------------------------------------------------
        public void Update( GameTime gameTime, List<Enemy> enemyGhosts)
        {
             // A group farther than 100 units from the hero is frozen: no movement, no animation
             // change and no Active update.
             if (Vector3.Distance(Main.GetHero().Position, m_CenterPosition) > 100.0f)
             {
                 return;
             }

            // Enemies whose box touches this frustum are animated; animation is switched off for
            // the rest.
            BoundingFrustum frustrum = new BoundingFrustum(CameraNS.Camera.View * CameraNS.Camera.GetProjectionWithFixedFarPlane());
            
            foreach(Enemy enemy in m_Enemies)
            {
                enemy.Active = m_Active;
                if (m_Active)
                {
                    BoundingBox enemyBB = enemy.BoundingBox;
                    if (enemyBB.Intersects(frustrum))
                    {
                        enemy.EnableAnimation();
                    }
                    else
                    {
                        enemy.DisableAnimation();
                    }
                                        
                    // Stays zero unless an overlap is found. A non-zero value replaces the enemy's
                    // own movement this frame.
                    Vector3 couchingAdjustment = Vector3.Zero;

                    // Check intersections with other enemyies
                    foreach(Enemy other in m_Enemies)
                    {
                        if (enemy == other) continue;

                        if (enemy.BoundingBox.Intersects(other.BoundingBox))
                        {
                            // Vector from this enemy to the first overlapping one. The other enemy
                            // moves along it and this one along its negative, pushing them apart.
                            // Only the first overlap is handled.
                            couchingAdjustment = other.Position - enemy.Position;
                            other.Move(couchingAdjustment, gameTime);
                            break;
                        }
                    }

                    // BB towards Center
                    if (!m_BoundingBox.Intersects(enemy.BoundingBox))
                        enemy.MoveTowards((m_BoundingBox.Max + m_BoundingBox.Min) / 2f, gameTime);

                    // Update enemy movement
                    if (couchingAdjustment == Vector3.Zero)
                        enemy.UpdateMovement(gameTime);
                    else
                        enemy.Move(-couchingAdjustment, gameTime);

                    // Update enemy
                    enemy.Update(gameTime);

                    // Ghost producer
                    if( enemyGhosts != null)
                    if (enemy.IsAbleToProduceGhost && !enemy.Dying)
                    {
                        // CheckCollision sets IsAbleToProduceGhost when an enemy already at 0
                        // health is hit. Setting Dying here ensures the ghost is spawned only
                        // once.
                        enemy.IsAbleToProduceGhost = false;
                        enemy.Dying = true;
                        enemyGhosts.Add(enemy.GetGhost());
                    }
                    
                    // Remove enemy
                    if (enemy.IsDead() && (!(enemy is Bosses.OilRigBoss)))
                    {
                        // Drop Item
                        PickupManager.AddPickup( new PickupScrap( enemy.Position + new Vector3( 0.0f, 1.0f, 0.0f), Main.GetShader(), enemy.PointsWhenKilled ));

                        // The boss type is never removed here. The scrap dropped above carries the
                        // enemy's PointsWhenKilled and sits 1 unit above it.
                        enemy.DisableAnimation();
                        m_Enemies.Remove(enemy);
                        // Removing from m_Enemies invalidates the foreach enumerator, so the loop
                        // must stop here. Enemies after this one skip the rest of this update, and
                        // at most one enemy is removed per frame.
                        break;
                    }
                    
                    
                }
            }            
        }

        //-----------------------------------------------------------

        public void Activate(GameTime gameTime)
        {
            m_Active = true;
        }

        //-----------------------------------------------------------
        public void Draw( GameTime gameTime )
        {
            foreach(Enemy enemy in m_Enemies)
            {
                if(m_Active)
                {
                    // The shadow flag is pushed to each enemy just before it draws, so one group
                    // setting covers all its enemies.
                    enemy.EnableShadowMapRendering(m_RenderShadowMap);
                    enemy.Draw(gameTime);
                }    
            }
        }

        //-----------------------------------------------------------
        public void EnableShadowMapRendering(bool enable)
        {
            m_RenderShadowMap = enable;
        }

        //-----------------------------------------------------------
        public bool IsEmpty()
        {
            return m_Enemies.Count == 0;
        }

        //-----------------------------------------------------------
        public bool IsActive()
        {
            return m_Active;
        }

        //-----------------------------------------------------------
        public bool CheckCollision(Ray ray, Enemy currentEnemy)
        {
            foreach(Enemy enemy in m_Enemies)
            {
                if(currentEnemy != enemy)
                {
                    // Intersects returns null on a miss, so any distance means the ray hits the
                    // box of another enemy.
                    if(enemy.BoundingBox.Intersects(ray) != null)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        //-----------------------------------------------------------
        public bool CheckCollision(Bullet bullet)
        {
            // Bullets fired by enemies never hurt enemies.
            if( bullet.GetOwner() is Enemy)
                return false;

            BoundingSphere bs = bullet.BoundingSphere;
            foreach(Enemy enemy in m_Enemies)
            {
                // Only the first enemy whose box touches the bullet's sphere is considered.
                if (enemy.BoundingBox.Intersects(bs))
                {
                    // An enemy already at 0 health takes no more damage. It is flagged to produce
                    // a ghost, and the hit reports false.
                    if (enemy.Health <= 0)
                    {                        
                        enemy.IsAbleToProduceGhost = true;
                        return false;
                    }

                    enemy.Health -= bullet.Damage;
                    // For example, health 3 hit by 5 damage drops to -2 and is clamped to 0.
                    if (enemy.Health < 0)
                        enemy.Health = 0;

                    enemy.GotHit = true;
                    return true;
                }
            }

            return false;
        }

        //-----------------------------------------------------------
        public void GetClosestEnemyPosition(Vector3 position, BoundingFrustum heroFrustrum, ref Vector3? closests, ref float distance )
        {
            // if group is in heros view frustum
            if (!heroFrustrum.Intersects(m_BoundingBox)) return;

            foreach (Enemy enemy in m_Enemies)
            {
                // Enemies flagged for a ghost, dead or dying cannot be targets.
                if ((enemy.IsAbleToProduceGhost) || (enemy.IsDead()) || (enemy.Dying))  continue;

                if (heroFrustrum.Intersects(enemy.BoundingBox))
                {
                    Vector3 dirToBB = (enemy.GetEnemyHitPosition() - position);
                    dirToBB.Normalize();

                    Nullable<float> distBetweenEnemyAndBullet;
                    bool overEdge;
                    // If the physics query along the direction to the enemy reports a hit nearer
                    // than the enemy's hit point, the enemy counts as blocked and is skipped.
                    Physics.GetDirectionalDistanceBetweenPositionAndObject( position, dirToBB, out distBetweenEnemyAndBullet, out overEdge );

                    float actualDist = Vector3.Distance(position, enemy.GetEnemyHitPosition());
                    if( (distBetweenEnemyAndBullet != null) 
                        && (distBetweenEnemyAndBullet < actualDist) )
                        continue;

                    // distance and closests are passed by ref, so calling this on several groups
                    // keeps the nearest visible hit point overall. The caller's starting distance
                    // acts as a cutoff.
                    if ( actualDist < distance)
                    {
                        distance = actualDist;
                        closests = enemy.GetEnemyHitPosition();
                    }
                }
            }
        }

        //-----------------------------------------------------------
        public void Clear()
        {
            // Disposes each enemy but leaves them in the list, so IsEmpty does not change.
            foreach (Enemy enemy in m_Enemies)
            {
                enemy.Dispose();
            }
        }
    }
}
