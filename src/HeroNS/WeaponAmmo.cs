/*
 * Keeps each weapon's ammunition as static counts with fixed caps, so every caller shares one set
 * of values. The starting counts sit at or below the caps, and Reset refills each count and
 * Weapon's current ammo to their maximums.
 */
namespace Bash.HeroNS
{
    public struct WeaponAmmo 
    {
        public const int MaxBioBubblerAmmo = 200;
        public const int MaxFrosterAmmo = 300;
        public const int MaxInflaminatorAmmo = 300;
        public const int MaxPulsatorAmmo = 500;
    
        public static int BioBubblerAmmo = 50;
        public static int FrosterAmmo = 150;
        public static int InflaminatorAmmo = 300;
        public static int PulsatorAmmo = 200;

        /// <summary>
        /// Refills every weapon to its maximum.
        /// </summary>
        public static void Reset()
        {
            BioBubblerAmmo = MaxBioBubblerAmmo;
            FrosterAmmo = MaxFrosterAmmo;
            InflaminatorAmmo = MaxInflaminatorAmmo;
            PulsatorAmmo = MaxPulsatorAmmo;

            Weapon.CurrentAmmo = Weapon.MaxCurrentAmmo;
        }
    }
}
