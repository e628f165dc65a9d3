/*
 * Tone numbers 0 to 4 equal a toned vowel's position within its block of five in VietnameseChars;
 * None is -1.
 */
namespace A
{
public enum Tone
{
   None = -1,
   Sac = 0,
   Huyen = 1,
   Hoi = 2,
   Nga = 3,
   Nang = 4
}
}
