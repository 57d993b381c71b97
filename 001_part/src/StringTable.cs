/// <summary>
/// Stands for the library's hidden strings: every call returns the number it is given, as text, so
/// distinct numbers stay distinct and no check against a hidden string passes by accident.
/// </summary>
public static class StringTable
{
    public static string yh(int number)
    {
        return number.ToString();
    }
}
