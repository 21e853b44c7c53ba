/* Stand-in for the few user32 and gdi32 calls that pelmeDex declares (mapped by pelmeDex.dll.config).
 * ReleaseCapture and SendMessage do nothing: moving and sizing a window belongs to the window
 * manager. CreateRoundRectRgn builds the rounded region with libgdiplus and returns libgdiplus' own
 * region, which is what Region.FromHrgn takes under Mono. */
typedef void *GpPath, *GpRegion;
int GdipCreatePath(int fillMode, GpPath *path);
int GdipAddPathArc(GpPath path, float x, float y, float width, float height, float startAngle, float sweepAngle);
int GdipAddPathRectangle(GpPath path, float x, float y, float width, float height);
int GdipClosePathFigure(GpPath path);
int GdipCreateRegionPath(GpPath path, GpRegion *region);
int GdipDeletePath(GpPath path);

void ReleaseCapture(void) {}

long SendMessage(void *hWnd, int wMsg, long wParam, long lParam) { return 0; }

GpRegion CreateRoundRectRgn(int left, int top, int right, int bottom, int widthEllipse, int heightEllipse)
{
	GpPath path = 0;
	GpRegion region = 0;
	float w = widthEllipse < right - left ? widthEllipse : right - left;
	float h = heightEllipse < bottom - top ? heightEllipse : bottom - top;

	GdipCreatePath(0, &path);
	if (w <= 0 || h <= 0) {
		GdipAddPathRectangle(path, left, top, right - left, bottom - top);
	} else {
		GdipAddPathArc(path, left, top, w, h, 180, 90);
		GdipAddPathArc(path, right - w, top, w, h, 270, 90);
		GdipAddPathArc(path, right - w, bottom - h, w, h, 0, 90);
		GdipAddPathArc(path, left, bottom - h, w, h, 90, 90);
	}
	GdipClosePathFigure(path);
	GdipCreateRegionPath(path, &region);
	GdipDeletePath(path);
	return region;
}
