namespace Bash.Pickups
{
    /// <summary>
    /// Het type van de pickup
    /// </summary>
    public enum PickupType
    {
        /// <summary>
        /// Each value is a kind of pickup: repair, scrap, ammo or a weapon.
        /// </summary>
        REPAIR,
        SCRAP,
        AMMO_FLAMINATOR,
        AMMO_BIOBUBBLER,
        AMMO_FROSTER,
        AMMO_PULSATOR,
        WEAPON_INFLAMINATOR,
        WEAPON_BIOBUBBLER,
    }
}
