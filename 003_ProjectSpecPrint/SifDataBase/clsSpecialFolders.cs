namespace SifDataBase
{
    /// <summary>
    /// StartForm only constructs it; it holds nothing.
    /// </summary>
    public class clsSpecialFolders
    {
        public clsSpecialFolders()
        { }
    }
}
