/* Stand-in for the few user32 and gdi32 calls, and kernel32's GetSystemTime, that pelmeDex declares
 * (mapped by pelmeDex.dll.config). GetSystemTime reads the UTC clock. ReleaseCapture and SendMessage
 * do nothing: moving and sizing a window belongs to the window manager. CreateRoundRectRgn builds
 * the rounded region with libgdiplus and returns libgdiplus' own region, which is what
 * Region.FromHrgn takes (and copies) under Mono; DeleteObject deletes such a region. */
#include <time.h>

typedef void *GpPath, *GpRegion;
int GdipCreatePath(int fillMode, GpPath *path);
int GdipAddPathArc(GpPath path, float x, float y, float width, float height, float startAngle, float sweepAngle);
int GdipAddPathRectangle(GpPath path, float x, float y, float width, float height);
int GdipClosePathFigure(GpPath path);
int GdipCreateRegionPath(GpPath path, GpRegion *region);
int GdipDeletePath(GpPath path);
int GdipDeleteRegion(GpRegion region);

typedef struct {
	short wYear, wMonth, wDayOfWeek, wDay, wHour, wMinute, wSecond, wMilliseconds;
} SYSTEMTIME;

void GetSystemTime(SYSTEMTIME *lpSystemTime)
{
	struct timespec ts;
	struct tm tm;

	clock_gettime(CLOCK_REALTIME, &ts);
	gmtime_r(&ts.tv_sec, &tm);
	lpSystemTime->wYear = tm.tm_year + 1900;
	lpSystemTime->wMonth = tm.tm_mon + 1;
	lpSystemTime->wDayOfWeek = tm.tm_wday;
	lpSystemTime->wDay = tm.tm_mday;
	lpSystemTime->wHour = tm.tm_hour;
	lpSystemTime->wMinute = tm.tm_min;
	lpSystemTime->wSecond = tm.tm_sec;
	lpSystemTime->wMilliseconds = ts.tv_nsec / 1000000;
}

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

int DeleteObject(GpRegion region)
{
	return GdipDeleteRegion(region) == 0;
}
