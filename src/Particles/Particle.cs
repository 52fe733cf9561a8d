/*
 * Declares an empty Particle class whose only member is a parameterless constructor.
 */
namespace Bash.Particles
{
    public class Particle
    {
        public Particle()
        {
        }
    }
}
