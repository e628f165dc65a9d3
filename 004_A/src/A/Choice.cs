/*
 * Three named values, Initial, Middle and Final, numbered 0, 1 and 2.
 */
namespace A
{
public enum Choice
{
    Initial,
    Middle,
    Final,
}
}
