/*
 * Keeps all pickups in one static list, draws and updates them each frame, and hands a pickup to
 * the hero when the hero's box touches its sphere.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bash.Pickups;

using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Bash.Utils;

namespace Bash.Managers
{
    public static class PickupManager
    {
        private static List<Pickup> m_Pickups = new List<Pickup>();
		
		public static void AddPickup(Pickup pickup)
		{
			m_Pickups.Add(pickup);
		}

        public static void Draw(GameTime gameTime, bool renderShadowMap)
        {
            foreach (Pickup p in m_Pickups)
            {
				p.EnableShadowMapRendering(renderShadowMap);
                p.Draw(gameTime);
            }
        }

        /// <summary>
        /// Only one pickup is collected per call, because removing from the list inside foreach
        /// would make the next iteration throw. The loop therefore breaks at once, and pickups
        /// after it skip their Update for that frame.
        /// </summary>
        public static void Update(GameTime gameTime)
        {
			foreach(Pickup p in m_Pickups)
			{
				p.Update(gameTime);

                // Hero grabbed this pickup.
                if (Main.GetHero().BoundingBox.Intersects(p.BoundingSphere))
                {
                    Main.GetHero().PickedUpPickup(p.GetPickupType(), p.GetAmount());
                    m_Pickups.Remove(p);
					Sound.EnemyRessurection();
                    break;
                }
			}
        }
		
		public static void Clear()
		{
			m_Pickups.Clear();
		}
		
		public static void Remove(Pickup pickup)
		{
			if(m_Pickups.Contains(pickup))
				m_Pickups.Remove(pickup);
		}
    }
}
