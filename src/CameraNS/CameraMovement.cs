/*
 * Declares an enum of three camera movement modes: FOLLOW, EASE_OUT and LINEAR.
 */
namespace Bash.CameraNS
{
    public enum CameraMovement { FOLLOW, EASE_OUT, LINEAR }
}
