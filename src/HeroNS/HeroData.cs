/*
 * Keeps the hero's per-part health, scrap count and ammo as static state, so every caller and
 * every instance of the struct sees the same values. The health setters cap values at 100, and
 * ammo is passed straight through to Weapon. Reset restores full health, rolls scrap back to the
 * last save-point value and resets weapon ammo.
 */
namespace Bash.HeroNS
{
    public struct HeroData
    {
        static float m_HealthHelmet = 100;
        static public float HealthHelmet
        {
            get { return m_HealthHelmet; }
            // Caps only from above: assigning 130 stores 100, while -20 is stored as is.
            set { m_HealthHelmet = value < 100 ? value : 100; }
        }

        static float m_HealthTorso = 100;
        static public float HealthTorso
        {
            get { return m_HealthTorso; }
            set { m_HealthTorso = value < 100 ? value : 100; }
        }

        static float m_HealthArms = 100;
        static public float HealthArms
        {
            get { return m_HealthArms; }
            set { m_HealthArms = value < 100 ? value : 100; }
        }

        static float m_HealthLegs = 100;
        static public float HealthLegs
        {
            get { return m_HealthLegs; }
            set { m_HealthLegs = value < 100 ? value : 100; }
        }

        static int m_ScrapAmount = 0;
        static public int ScrapAmount
        {
            get { return m_ScrapAmount; }
            set { m_ScrapAmount = value; }
        }

        /// <summary>
        /// Reset copies this into ScrapAmount, so scrap gained since it was last set is lost on
        /// reset.
        /// </summary>
        static int m_ScrapAmountAtLastSavePoint = 0;
        static public int ScrapAmountAtLastSavePoint
        {
            get { return m_ScrapAmountAtLastSavePoint; }
            set { m_ScrapAmountAtLastSavePoint = value; }
        }

        /// <summary>
        /// Not stored here: each read or write goes to Weapon.CurrentAmmo.
        /// </summary>
        static public int Ammo
        {
            get { return Weapon.CurrentAmmo; }
            set { Weapon.CurrentAmmo = value; }
        }
        static public int MaxAmmo
        {
            get { return Weapon.MaxCurrentAmmo; }
        }

        static public void Reset()
        {
            HealthHelmet = 100;
            HealthTorso = 100;
            HealthArms = 100;
            HealthLegs = 100;
            // With 40 at the save point and 75 now, this leaves 40.
            ScrapAmount = ScrapAmountAtLastSavePoint;
            WeaponAmmo.Reset();
        }
    }
}
