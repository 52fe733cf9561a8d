/*
 * Pickup that runs Init with position and shader, then sets its own diffuse texture, type
 * AMMO_BIOBUBBLER and amount 10.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace Bash.Pickups
{
	class PickupAmmoBiobubbler : Pickup
	{
		public PickupAmmoBiobubbler(Vector3 position, Effect shader)
		{
			Init (position, shader);
			
			m_DiffuseTexture = Content.Load<Texture2D>(@"Models/Pickups/pickup-ammo-biobubbler");
			
			m_PickupType = PickupType.AMMO_BIOBUBBLER;
			m_Amount = 10;
		}
	}
}
