/*
 * Abstracts the drawing calls that chart plots make, so plot code such as the volume bars renders
 * through this interface rather than directly on a System.Drawing surface.
 */
using System.Drawing;

namespace LanraFen.Charting
{
	public interface IGraphics
	{
		void DrawLine(Pen pen, float x1, float y1, float x2, float y2);
		void DrawRectangle(Pen pen,float x, float y, float width, float height);
		void FillRectangle(System.Drawing.Brush brush, float x, float y, float width, float height);
		void DrawString(string s, Font font, System.Drawing.Brush brush, int x, int y, StringFormat format);
		void DrawString(string s, Font font, System.Drawing.Brush brush, RectangleF layout, StringFormat format);
	}
}
