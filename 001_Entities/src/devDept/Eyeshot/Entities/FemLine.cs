/*
 * Pairs a two-vertex index line with the index of the element it belongs to, set once at
 * construction.
 */
namespace devDept.Eyeshot.Entities
{
    public class FemLine : devDept.Geometry.IndexLine
    {
        private readonly int elementIndex;

        public FemLine(int elementIndex, int v1, int v2) : base(v1, v2)
        {
            this.elementIndex = elementIndex;
        }

        /// <summary>
        /// Copies the element index from the source and hands the source to the base constructor.
        /// </summary>
        protected FemLine(FemLine another) : base(another)
        {
            elementIndex = another.ElementIndex;
        }

        public int ElementIndex
        {
            get
            {
                return elementIndex;
            }
        }
    }
}
