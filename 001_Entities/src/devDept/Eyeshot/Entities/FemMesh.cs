/*
 * Adds a ComputePlot overload that can put the mesh into post-processing-only mode before handing
 * off to the two-argument ComputePlot.
 */
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Design;
using System.Xml.Serialization;

using devDept.Geometry;
using devDept.Graphics;
using devDept.Graphics.Shaders;
using Entity = devDept.Eyeshot.Entities.Entity;

using vc = devDept.Graphics.VertexColorNormal;
using tv = devDept.Graphics.TextureVertex;
using cv = devDept.Graphics.ColorVertex;
using iv = devDept.Graphics.IndexVertex;
using System.IO.Compression;

namespace devDept.Eyeshot.Entities
{
	public partial class FemMesh : Entity, IFace
	{
		public void ComputePlot(ViewportLayout viewportLayout, Legend theLegend, bool postProcessingOnly)
        {
            // A false argument leaves PostProcessingOnly unchanged rather than clearing it, so an
            // earlier true setting carries into this call.
            if (postProcessingOnly)
            {
                PostProcessingOnly = true;
            }
            // The flag is set first so it is already in place when the two-argument overload runs.
            ComputePlot(viewportLayout, theLegend);
        }
    }
}
