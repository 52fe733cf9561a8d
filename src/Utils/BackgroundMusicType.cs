/*
 * Declares four background music kinds; OILRIG is value 0 and the default.
 */
namespace Bash.Utils
{
    public enum BackgroundMusicType { OILRIG, MENU, MINIGAME, CREDITS }
}
