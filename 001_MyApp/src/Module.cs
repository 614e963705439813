/// <summary>
/// Entry class with an empty Main, so the program performs no work at startup.
/// </summary>
class Module
{
    static void Main()
    {
    }


}
