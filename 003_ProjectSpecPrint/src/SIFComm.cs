/*
 * Declares an empty placeholder class with only a parameterless constructor.
 */
namespace ProjectSpecPrint
{
    class SIFComm
    {
        public SIFComm()
        { }
    }
}
