namespace A
{
public enum Choice
{
    First,
    Second,
    Third,
}
}
