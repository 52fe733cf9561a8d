/*
 * Keeps the global list of enemy groups and of the ghost enemies left behind, drawing and updating
 * them each frame and answering bullet, ray and targeting queries. Update first ticks every group
 * with the shared ghost list and drops at most one emptied group. It then pulls each ghost toward
 * the hero and turns it into scrap on contact. Collision and closest-enemy queries only consult
 * groups whose IsActive is true, while Clear lets each group clean up before both lists are
 * emptied.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bash.Bullets;
using Bash.Enemies;
using Bash.GameObjects;
using Bash.HeroNS;
using Bash.Utils;
using Microsoft.Xna.Framework;
using Bash.Bosses;

namespace Bash.Managers
{
    public static class EnemyGroupManager
    {
        private static List<EnemyGroup> m_EnemyGroups = new List<EnemyGroup>();
        private static List<Enemy> m_EnemyGhosts = new List<Enemy>();

        public static void Draw(GameTime gameTime, bool shadowmap)
        {
            foreach (var enemyGroup in m_EnemyGroups)
            {
                // The shadow-map flag is set on each group before it draws; ghosts are drawn
                // without it.
                enemyGroup.EnableShadowMapRendering(shadowmap);
                enemyGroup.Draw(gameTime);
            }

            foreach (var enemy in m_EnemyGhosts)
            {
                enemy.Draw(gameTime);
            }
        }

        public static void Update(GameTime gameTime)
        {
            foreach (EnemyGroup enemyGroup in m_EnemyGroups)
            {
                enemyGroup.Update(gameTime, m_EnemyGhosts);

                if (enemyGroup.IsEmpty())
                {
                    m_EnemyGroups.Remove(enemyGroup);
                    // Removing from the list inside foreach invalidates the enumerator, so the
                    // loop stops at once: at most one empty group is dropped per frame, and groups
                    // after it are not updated this frame.
                    break;
                }
            }

            Hero player = Main.GetHero();

            foreach(var enemy in m_EnemyGhosts)
            {
                // Each update closes a fiftieth of the remaining gap, so a ghost 100 units away
                // moves 2, then 1.96, slowing as it nears the hero.
                enemy.Position += (player.Position - enemy.Position) / 50;
                enemy.Rotation.Y =(float) Math.Atan2(player.Position.X - enemy.Position.X, player.Position.Z - enemy.Position.Z);

                if (!(enemy is OilRigBoss)) {
                    // The Atan2 yaw faces the hero; every ghost except an OilRigBoss gets a
                    // further quarter turn.
                    enemy.Rotation.Y += (float) Math.PI/2;
                }

                if (player.BoundingBox.Intersects(enemy.BoundingBox))
                {
                    Sound.CollectingItems();
                    m_EnemyGhosts.Remove(enemy);
                    HeroData.ScrapAmount += enemy.PointsWhenKilled;
                    // The list was just changed, so the loop must end here and only one ghost is
                    // collected per frame.
                    break;
                }
            }
        }

        public static void Add(EnemyGroup group)
        {
            group.CleanupEnemyPositions();
            m_EnemyGroups.Add(group);
        }

        public static bool CheckCollision(Ray ray, Enemy currentEnemy)
        {
            foreach (EnemyGroup group in m_EnemyGroups)
            {
                if (group.IsActive() && group.CheckCollision(ray, currentEnemy))
                {
                    return true;
                }
            }
            return false;
        }

        public static bool CheckCollision(Bullet bullet)
        {
            foreach (EnemyGroup group in m_EnemyGroups)
            {
                if (group.IsActive() && group.CheckCollision(bullet))
                {
                    return true;
                }
            }
            return false;
        }

        public static Vector3? GetClosestEnemyPosition(Vector3 position, BoundingFrustum heroFrustrum)
        {
            Vector3? retVal = null;
            // Starts at the float maximum and, with retVal, is passed by ref so each active group
            // compares against the best found so far; retVal stays null if no group supplies a
            // position.
            float closestPos = Single.MaxValue;
            foreach (EnemyGroup group in m_EnemyGroups)
            {
                if (group.IsActive())
                {
                    group.GetClosestEnemyPosition(position, heroFrustrum, ref retVal, ref closestPos);
                }
            }

            return retVal;
        }

        public static void Clear()
        {
            foreach (EnemyGroup enemyGroup in m_EnemyGroups)
            {
                enemyGroup.Clear();
            }

            m_EnemyGroups.Clear();
            m_EnemyGhosts.Clear();
        }

        public static bool ContainsAll(EnemyGroup[] enemyGroups)
        {
            foreach (var enemyGroup in enemyGroups)
            {
                if (!m_EnemyGroups.Contains(enemyGroup))
                {
                    return false;
                }
            }

            return true;
        }

        public static bool ContaintsOneOff(params EnemyGroup[] enemyGroups)
        {
            foreach (var enemyGroup in enemyGroups)
            {
                if (m_EnemyGroups.Contains(enemyGroup))
                {
                    return true;
                }
            }

            return false;
        }
    }
}
