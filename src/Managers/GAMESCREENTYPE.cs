/*
 * Lists the screen kinds; OptionScreenButton passes one to its base constructor.
 */
namespace Bash.Managers
{
    public enum GAMESCREENTYPE { INTRO, PAUSE, WEAPONS, QUITYESNO, QUITFORREAL, VENDOMATIC,OPTIONS,OPTIONSAPPLY,START, CREDITS, NONE }
}
