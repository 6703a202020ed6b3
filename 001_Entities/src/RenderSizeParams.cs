/*
 * Extends Eyeshot's RenderParams with a render size that callers store and read back through a
 * plain setter and getter pair.
 */
using System.Drawing;
using System.Drawing.Imaging;
using devDept.Eyeshot;
using devDept.Eyeshot.Entities;
using devDept.Geometry;
using devDept.Graphics;

#region RenderSizeParams

internal sealed class RenderSizeParams : devDept.Eyeshot.RenderParams
{
	/// <summary>
	/// Holds an empty 0 by 0 Size until SetSize is called.
	/// </summary>
	private Size renderSize;

	public RenderSizeParams(ViewportLayout owner, Viewport vp) : base(owner, vp)
	{
	}

	public Size GetSize() { return renderSize; }

	public void SetSize(Size value) { renderSize = value; }
}

#endregion
