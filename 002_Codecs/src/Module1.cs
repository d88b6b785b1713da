/*
 * Declares unmanaged entry points for GDI drawing, Windows global and local memory, C runtime
 * string and memory routines and a PDF rendering library, and builds a set of static image helpers
 * on top of them. The helpers cover progress callbacks, 16- and 32-bit channel masks and the
 * shifts that scale a channel to 8 bits, rounding, the color-reduction dispatch, a palette lookup
 * table, median-cut color boxes over 15-bit colors, octree nodes and palette checks for grayscale
 * bitmaps. Many structures are handled as raw byte blocks at fixed offsets, with links between
 * them stored as 32-bit ints, so those layouts and a 32-bit process are preconditions. Blocks from
 * GlobalAlloc are locked right away and callers keep the locked pointer; FreeColorRects shows how
 * such a pointer is turned back into its handle to release it.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

#nullable disable
internal partial class Module1
{
    /// <summary>
    /// Cdecl allocator of p0 bytes; GetBitMasks and GetMasksShift get their 16-byte result buffers
    /// here and hand the pointer to their caller.
    /// </summary>
    [DllImport("", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void* @new(uint p0);

    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int PatBlt(HDC__* p0, int p1, int p2, int p3, int p4, uint p5);

    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void* GlobalHandle(void* p0);

    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe uint SetTextColor(HDC__* p0, uint p1);

    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int DeleteDC(HDC__* p0);

    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe HFONT__* CreateFontA(int p0, int p1, int p2, int p3, int p4, uint p5, uint p6, uint p7, uint p8, uint p9, uint p10, uint p11, uint p12, byte* p13);

    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void* GlobalFree(void* p0);

    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int GdiFlush();

    [DllImport("", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void delete(void* p0);

    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern uint GetLastError();

    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int SetBkMode(HDC__* p0, int p1);

    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int DeleteObject(void* p0);

    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int GlobalUnlock(void* p0);

    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void* SelectObject(HDC__* p0, void* p1);

    [DllImport("", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void* memset(void* p0, int p1, uint p2);

    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe HDC__* CreateCompatibleDC(HDC__* p0);

    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe uint RealizePalette(HDC__* p0);

    /// <summary>
    /// The flag value 66 used throughout is GMEM_MOVEABLE | GMEM_ZEROINIT, so every block starts
    /// zeroed and must be locked to get a usable pointer; the zeroing is what lets the node and
    /// rectangle code leave fields unset.
    /// </summary>
    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void* GlobalAlloc(uint p0, uint p1);

    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe HPALETTE__* SelectPalette(HDC__* p0, HPALETTE__* p1, int p2);

    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern uint GetTickCount();

    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void* GlobalLock(void* p0);

    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int GetTextExtentPointA(HDC__* p0, byte* p1, int p2, tagSIZE* p3);

    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int TextOutA(HDC__* p0, int p1, int p2, byte* p3, int p4);

    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void* LocalFree(void* p0);

    [DllImport("", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int abs(int p0);

    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void* LocalAlloc(uint p0, uint p1);

    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int IntersectRect(tagRECT* p0, tagRECT* p1, tagRECT* p2);

    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int IsBadReadPtr(void* p0, uint p1);

    [DllImport("", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void* memcpy(void* p0, void* p1, uint p2);

    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int IsBadStringPtrA(byte* p0, uint p1);

    [DllImport("", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void FreeArray(void* p0);

    [DllImport("", SetLastError = true)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int IsBadWritePtr(void* p0, uint p1);

    [DllImport("", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe byte* strncpy(byte* p0, byte* p1, uint p2);

    [DllImport("", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void* memchr(void* p0, int p1, uint p2);

    [DllImport("", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe byte* strcpy(byte* p0, byte* p1);

    [DllImport("", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe uint strlen(byte* p0);

    [DllImport("", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int memcmp(void* p0, void* p1, uint p2);

    [DllImport("", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void* AllocateArray(uint p0);

    [DllImport("", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void* memmove(void* p0, void* p1, uint p2);

    /// <summary>
    /// The PDF entry points are declared without SetLastError, so GetLastError after them reports
    /// nothing set by these calls through the marshaller.
    /// </summary>
    [DllImport("", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void FPDF_RenderPage(HDC__* p0, void* p1, int p2, int p3, int p4, int p5, int p6, int p7);

    [DllImport("", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void FPDF_CloseDocument(void* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void FPDF_UnlockDLL(byte* p0, byte* p1);

    [DllImport("", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void* FPDF_LoadPage(void* p0, int p1);

    [DllImport("", CallingConvention = CallingConvention.Cdecl)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    internal static extern unsafe void* FPDF_LoadCustomDocument(FPDF_FILEACCESS* p0, byte* p1);

    [DllImport("", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double FPDF_GetPageHeight(void* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void FPDF_ClosePage(void* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void FPDF_InitLibrary(void* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double FPDF_GetPageWidth(void* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int FPDF_GetPageCount(void* p0);

    [DllImport("", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe int atoi(byte* p0);

    [DllImport("", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int _stricmp(byte* p0, byte* p1);

    [DllImport("", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void Sleep(uint p0);

    /// <summary>
    /// Notifies procHandler only on rows where y is a multiple of mod, so with mod 10 the rows 0,
    /// 10, 20 report and the rest are skipped.
    /// </summary>
    internal static void RaiseProgress(
      int y,
      int cy,
      int mod,
      DRARITEC.ImageMan.ProcessEventHandler procHandler,
      object pThis)
    {
      // mod must be nonzero; a zero mod throws DivideByZeroException here, before the null-handler
      // check.
      if (y % mod != 0)
        return;
      if (procHandler == null)
        return;
      DRARITEC.ImageMan.ProcessEventArgs processEventArgs = new DRARITEC.ImageMan.ProcessEventArgs(y, cy);
      procHandler(pThis, processEventArgs);
      // The event args are disposed only if they implement IDisposable, once the handler has
      // returned.
      IDisposable disposable = (object) processEventArgs as IDisposable;
      if (disposable != null)
        disposable.Dispose();
    }

    /// <summary>
    /// Same throttling as RaiseProgress, but returns true only when the handler actually ran and
    /// set Cancel; rows skipped by mod and a null handler always give false.
    /// </summary>
    internal static bool RaiseProgressCancelable(
      int y,
      int cy,
      int mod,
      DRARITEC.ImageMan.ProcessEventHandler procHandler,
      object pThis)
    {
      bool flag = false;
      if (y % mod == 0 && procHandler != null)
      {
        DRARITEC.ImageMan.ProcessEventArgs processEventArgs = new DRARITEC.ImageMan.ProcessEventArgs(y, cy);
        procHandler(pThis, processEventArgs);
        if (processEventArgs.Cancel)
          flag = true;
        IDisposable disposable = (object) processEventArgs as IDisposable;
        if (disposable != null)
          disposable.Dispose();
      }
      return flag;
    }

    /// <summary>
    /// Returns four uint masks in the order red, green, blue, alpha, in a 16-byte buffer the caller
    /// owns.
    /// </summary>
    internal static unsafe uint* GetBitMasks(DRARITEC.ImageMan.ImImage imImg)
    {
      uint* masks = (uint*) Module1.@new(16U);
      masks[3] = 0U;
      masks[2] = 0U;
      masks[1] = 0U;
      masks[0] = 0U;
      // A null image yields all-zero masks, as does any bit depth other than 16 or 32.
      if (imImg == null)
        return masks;
      if (imImg.BitDepth == 16)
      {
        // Masks wider than 16 bits cannot apply to a 16-bit pixel, so they are zeroed and then
        // force the fallback below.
        masks[0] = imImg.RedMask > 65535U ? 0U : imImg.RedMask;
        masks[1] = imImg.GreenMask > 65535U ? 0U : imImg.GreenMask;
        masks[2] = imImg.BlueMask > 65535U ? 0U : imImg.BlueMask;
        // Any overlap between channels or any empty channel falls back to 5-5-5 with the top bit
        // as alpha.
        if ((masks[0] & masks[1]) != 0U || ((masks[0] | masks[1]) & masks[2]) != 0U || masks[0] == 0U || masks[1] == 0U || masks[2] == 0U)
        {
          masks[0] = 0x7C00U;
          masks[1] = 0x03E0U;
          masks[2] = 0x001FU;
          masks[3] = 0x8000U;
        }
        else if (masks[3] == 0U || (masks[0] & masks[1]) != 0U || ((masks[0] | masks[1]) & masks[2]) != 0U || ((masks[0] | masks[1] | masks[2]) & masks[3]) != 0U)
        {
          // Alpha is still zero from the initialisation at this point, so it becomes every bit the
          // color masks leave free: 5-5-5 masks sum to 0x7FFF and give alpha 0x8000, while 5-6-5
          // masks fill all 16 bits and give alpha 0.
          masks[3] = (masks[0] | masks[1] | masks[2]) ^ 0xFFFFU;
        }
      }
      else if (imImg.BitDepth == 32)
      {
        // 32-bit masks are taken unchanged, with no width limit.
        masks[0] = imImg.RedMask;
        masks[1] = imImg.GreenMask;
        masks[2] = imImg.BlueMask;
        // The fallback fires when some bit belongs to all three channels or a channel is empty,
        // and then uses 8-8-8 with the top byte as alpha.
        if ((masks[0] & masks[1] & masks[2]) != 0U || masks[0] == 0U || masks[1] == 0U || masks[2] == 0U)
        {
          masks[0] = 0x00FF0000U;
          masks[1] = 0x0000FF00U;
          masks[2] = 0x000000FFU;
          masks[3] = 0xFF000000U;
        }
        else if ((masks[0] & masks[1] & masks[2] & masks[3]) != 0U || masks[3] == 0U)
        {
          // Alpha is zero here as well, so it becomes the complement of the color masks: FF0000,
          // FF00 and FF give 0xFF000000.
          masks[3] = (masks[0] | masks[1] | masks[2]) ^ 0xFFFFFFFFU;
        }
      }
      return masks;
    }

    /// <summary>
    /// For each of the four masks, finds the highest set bit and records how far to shift so that
    /// bit lands on bit 7: a left shift goes into shifts[index] and a right shift into shifts[index
    /// + 4].
    /// </summary>
    internal static unsafe short* GetMasksShift(uint* dwMasks)
    {
      short* shifts = (short*) Module1.@new(16U);
      // Only one slot of each left/right pair is ever written, so the other must already be zero;
      // a zero mask leaves both at zero.
      Module1.memset((void*) shifts, 0, 16U);
      for (int index = 0; index < 4; ++index)
      {
        // Scans from bit 31 down and stops at the first set bit, e.g. red 0x7C00 has top bit 14,
        // giving shifts[4] = 7, and blue 0x001F has top bit 4, giving shifts[2] = 3.
        for (short bit = 31; bit >= (short) 0; --bit)
        {
          uint bitValue = 1U << bit;
          if ((bitValue & dwMasks[index]) != 0U)
          {
            if (bit > (short) 7)
              shifts[index + 4] = (short) (bit - 7);
            else
              shifts[index] = (short) (7 - bit);
            break;
          }
        }
      }
      return shifts;
    }

    /// <summary>
    /// Integer division rounded to nearest, with halves rounded up: 7/2 has remainder 1, which is
    /// not below 2/2 = 1, so the result is 4; 5/4 has remainder 1 below 2, so the result is 1.
    /// </summary>
    internal static int Round(int dividend, int divisor)
    {
      int num1;
      // A zero or negative divisor returns 0 rather than dividing.
      if (divisor < 1)
      {
        num1 = 0;
      }
      else if (1 == divisor)
      {
        num1 = dividend;
      }
      else
      {
        int num2 = dividend % divisor;
        // For a negative dividend the remainder is never positive, so it is always below divisor /
        // 2 and the result truncates toward zero: -7/2 gives -3.
        int num3 = num2 < divisor / 2 ? dividend / divisor : dividend / divisor + 1;
        num1 = num3;
      }
      return num1;
    }

    /// <summary>
    /// Picks the reduction path by target color count: exactly 2 dithers to black and white, any
    /// other count up to 256 (including zero or negative) goes to palette reduction, and more than
    /// 256 goes to the full-color path.
    /// </summary>
    internal static DRARITEC.ImageMan.ImImage InternalReduceColors(
      DRARITEC.ImageMan.ImImage imImg,
      int nColors,
      uint lFlags,
      DRARITEC.ImageMan.ImPalette palette,
      DRARITEC.ImageMan.PixelFormat pixelFormat,
      DRARITEC.ImageMan.ProcessEventHandler processHandler,
      object pThis)
    {
      DRARITEC.ImageMan.ImImage result = (DRARITEC.ImageMan.ImImage) null;
      if (imImg == null)
        return (DRARITEC.ImageMan.ImImage) null;
      if (nColors == 2)
        result = Module1.DitherToBW(imImg, lFlags, processHandler, pThis);
      else if (nColors <= 256)
        result = Module1.ReduceColorToColor(imImg, nColors, lFlags, palette, processHandler, pThis);
      else if (nColors > 256)
        result = Module1.FullColorToFullColor(imImg, nColors, lFlags, pixelFormat, processHandler, pThis);
      return result;
    }

    /// <summary>
    /// Builds a lookup block of 3076 bytes: an int color count, a 256-int table indexed by red
    /// level from offset 4, then 8-byte palette entries from offset 1028, which leaves room for at
    /// most 256 entries.
    /// </summary>
    internal static unsafe tagColorDistanceStuff* InitTransPal(
      int nColors,
      tagRGBQUAD* lpPal)
    {
      tagColorDistanceStuff* p = (tagColorDistanceStuff*) Module1.GlobalLock(Module1.GlobalAlloc(66U, 3076U));
      if (p == null)
        return null;
      byte* table = (byte*) p;
      // RGBQUAD stores blue, green, red, so each entry copies palette bytes 2, 1, 0 into entry
      // bytes 4, 5, 6 as red, green, blue, after the original palette index.
      byte* colors = (byte*) lpPal;
      *(int*) table = nColors;
      for (int index = 0; index < nColors; ++index)
      {
        byte* entry = table + 1028 + index * 8;
        *(int*) entry = index;
        entry[4] = colors[index * 4 + 2];
        entry[5] = colors[index * 4 + 1];
        entry[6] = colors[index * 4];
      }
      // The entries are sorted in place after copying, so the int at the start of each entry is
      // what keeps the link back to the original palette index.
      Module1.SortPaletteEntries((imgPal*) (table + 1028), 0, nColors - 1);
      int entryIndex = 0;
      // For each red level, the table stores the first entry whose red is at least that level,
      // moving forward only; with sorted reds 0, 128 and 255, level 0 maps to entry 0, levels 1 to
      // 128 to entry 1, and 129 to 255 to entry 2.
      for (int red = 0; red < 256; ++red)
      {
        while ((int) table[1028 + entryIndex * 8 + 4] < red)
        {
          ++entryIndex;
          // Past the last entry the search sticks at nColors - 1, so every higher red level maps
          // to the final entry.
          if (entryIndex >= nColors)
          {
            entryIndex = nColors - 1;
            break;
          }
        }
        *(int*) (table + 4 + red * 4) = entryIndex;
      }
      // The caller receives the locked pointer and has to release it through its global handle.
      return p;
    }

    /// <summary>
    /// table must hold 256 bytes; each slot i gets GammaValue(gamma, i), so the table maps a byte
    /// straight to its corrected value.
    /// </summary>
    internal static unsafe void BuildGammaTable(byte* table, int gamma)
    {
      for (int index = 255; index >= 0; --index)
        table[index] = Module1.GammaValue(gamma, (byte) index);
    }

    /// <summary>
    /// Allocates one zeroed 24-byte color box: next link at 0, first and last list index as ushorts
    /// at 4 and 6, pixel total at 8, per-channel min/max bytes at 12 to 17, the split axis letter
    /// at 18 and the average color at 19 to 21.
    /// </summary>
    internal static unsafe tagColorRect* AllocColorRect()
    {
      return (tagColorRect*) Module1.GlobalLock(Module1.GlobalAlloc(66U, 24U));
    }

    /// <summary>
    /// Keeps the box list ordered by pixel total, largest first, with the link stored at offset 0
    /// of each box.
    /// </summary>
    internal static unsafe void InsertColorRect(tagColorRect** head, tagColorRect* lpCR)
    {
      // An empty list becomes a one-element list with a null link.
      if (*(int*) head == 0)
      {
        *(int*) head = (int) lpCR;
        *(int*) lpCR = 0;
        return;
      }
      tagColorRect* current = (tagColorRect*) *(int*) head;
      tagColorRect* previous = null;
      while (current != null)
      {
        // A new box goes before the first box with a strictly smaller total, so among equal totals
        // it lands after the existing ones: inserting 30 into 50, 30, 10 places it between the
        // existing 30 and 10.
        if (*(int*) ((byte*) lpCR + 8) > *(int*) ((byte*) current + 8))
        {
          *(int*) lpCR = (int) current;
          if (previous != null)
            *(int*) previous = (int) lpCR;
          else
            *(int*) head = (int) lpCR;
          return;
        }
        // If no smaller box is found the loop ends with previous on the tail, and the new box is
        // appended there.
        previous = current;
        current = (tagColorRect*) *(int*) current;
      }
      *(int*) previous = (int) lpCR;
      *(int*) lpCR = 0;
    }

    /// <summary>
    /// Frees every box in the list, each one back through the handle that GlobalHandle recovers
    /// from its locked pointer.
    /// </summary>
    internal static unsafe void FreeColorRects(tagColorRect* head)
    {
      tagColorRect* current = head;
      while (current != null)
      {
        // The next link has to be read before the block is unlocked and freed.
        tagColorRect* next = (tagColorRect*) *(int*) current;
        Module1.GlobalUnlock(Module1.GlobalHandle((void*) current));
        Module1.GlobalFree(Module1.GlobalHandle((void*) current));
        current = next;
      }
    }

    /// <summary>
    /// Recomputes a box from the color-list slice [first, last] stored at offsets 4 and 6, both
    /// inclusive: its per-channel bounds, its pixel total from the histogram, and the axis with the
    /// widest range.
    /// </summary>
    internal static unsafe void ShrinkColorRect(ushort* lpHist, ushort* lpColorList, tagColorRect* lpCR)
    {
      byte* rect = (byte*) lpCR;
      // Minimums start at 31 and maximums at 0, the limits of a 5-bit channel, so the first color
      // sets both.
      rect[16] = (byte) 31;
      rect[14] = (byte) 31;
      rect[12] = (byte) 31;
      rect[17] = (byte) 0;
      rect[15] = (byte) 0;
      rect[13] = (byte) 0;
      *(int*) (rect + 8) = 0;
      for (int index = (int) *(ushort*) (rect + 4); index <= (int) *(ushort*) (rect + 6); ++index)
      {
        // Colors are 15-bit values with red in bits 10-14, green in bits 5-9 and blue in bits 0-4,
        // and each one also indexes the histogram.
        int color = (int) lpColorList[index];
        byte num = (byte) (color >> 10 & 31);
        if (num < rect[12])
          rect[12] = num;
        if (num > rect[13])
          rect[13] = num;
        num = (byte) (color & 31);
        if (num < rect[16])
          rect[16] = num;
        if (num > rect[17])
          rect[17] = num;
        num = (byte) (color >> 5 & 31);
        if (num < rect[14])
          rect[14] = num;
        if (num > rect[15])
          rect[15] = num;
        *(int*) (rect + 8) += (int) lpHist[color];
      }
      // Ties favour red, then green: ranges of R 4, G 10 and B 10 pick 'G'.
      int redRange = (int) rect[13] - (int) rect[12];
      int greenRange = (int) rect[15] - (int) rect[14];
      int blueRange = (int) rect[17] - (int) rect[16];
      if (redRange >= greenRange && redRange >= blueRange)
        rect[18] = (byte) 'R';
      else if (greenRange >= redRange && greenRange >= blueRange)
        rect[18] = (byte) 'G';
      else
        rect[18] = (byte) 'B';
    }

    /// <summary>
    /// Compares the 5-bit channel named by Color and returns 1 or 0; any letter other than 'R' or
    /// 'G' compares blue.
    /// </summary>
    internal static int IsColorLess(byte Color, int Color1, int Color2)
    {
      int num;
      if (Color == (byte) 'R')
        num = (byte) (Color1 >> 10 & 31) < (byte) (Color2 >> 10 & 31) ? 1 : 0;
      else if (Color == (byte) 'G')
        num = (byte) (Color1 >> 5 & 31) < (byte) (Color2 >> 5 & 31) ? 1 : 0;
      else
        num = (byte) (Color1 & 31) < (byte) (Color2 & 31) ? 1 : 0;
      return num;
    }

    /// <summary>
    /// Sorts the inclusive range [first, last] in place by one 5-bit channel with a hole-filling
    /// quicksort.
    /// </summary>
    internal static unsafe void SortColorList(ushort* lpColorList, byte Color, int first, int last)
    {
      int index = first;
      // First skips the prefix that is already strictly ascending; if that run reaches last, the
      // range is already in order.
      if (index < last)
      {
        while (Module1.IsColorLess(Color, (int) lpColorList[index], (int) lpColorList[index + 1]) != 0 && index < last)
          ++index;
      }
      if (index == last)
        return;
      int num = last;
      // The pivot is the element where the ascending run stopped, so the whole skipped prefix is
      // below it and already on the correct side.
      int pivot = (int) lpColorList[index];
      // Alternately fills the hole from the right with an element the pivot is not less than, and
      // from the left with an element not less than the pivot, until both ends meet at the pivot's
      // final slot.
      while (index != num)
      {
        while (index != num && Module1.IsColorLess(Color, pivot, (int) lpColorList[num]) != 0)
          --num;
        if (index != num)
        {
          lpColorList[index] = lpColorList[num];
          ++index;
          while (index != num && Module1.IsColorLess(Color, (int) lpColorList[index], pivot) != 0)
            ++index;
          if (index != num)
          {
            lpColorList[num] = lpColorList[index];
            --num;
          }
        }
      }
      lpColorList[index] = (ushort) pivot;
      // Both sides are sorted by recursion, the left one including the skipped prefix;
      // single-element ranges return at once.
      if (first < num)
        Module1.SortColorList(lpColorList, Color, first, num - 1);
      if (index >= last)
        return;
      Module1.SortColorList(lpColorList, Color, index + 1, last);
    }

    /// <summary>
    /// Sets a box's representative color to the histogram-weighted mean of its 5-bit channels,
    /// scaled to 8 bits.
    /// </summary>
    internal static unsafe void ComputeRectColor(ushort* lpHist, ushort* lpColorList, tagColorRect* lpCR)
    {
      byte* rect = (byte*) lpCR;
      int num1 = 0;
      int num2 = 0;
      int num3 = 0;
      for (int index = (int) *(ushort*) (rect + 4); index <= (int) *(ushort*) (rect + 6); ++index)
      {
        int num4 = (int) lpColorList[index];
        num1 += (int) (byte) (num4 >> 10 & 31) * (int) lpHist[num4];
        num2 += (int) (byte) (num4 >> 5 & 31) * (int) lpHist[num4];
        num3 += (int) (byte) (num4 & 31) * (int) lpHist[num4];
      }
      // The divisor is the pixel total left by ShrinkColorRect, so that must run first; a zero
      // total throws DivideByZeroException.
      int count = *(int*) (rect + 8);
      rect[19] = (byte) (num1 / count);
      rect[20] = (byte) (num2 / count);
      rect[21] = (byte) (num3 / count);
      // Shifting left by 3 maps 5-bit values onto 8 bits, 31 becoming 248; e.g. reds 10 with count
      // 3 and 20 with count 1 average to 50/4 = 12 and give 96.
      rect[19] = (byte) ((int) rect[19] << 3);
      rect[21] = (byte) ((int) rect[21] << 3);
      rect[20] = (byte) ((int) rect[20] << 3);
    }

    /// <summary>
    /// Walks an octree depth first, children in order 0 to 7, writing one palette entry per leaf
    /// and advancing *pIndex, so the palette must have room for every leaf.
    /// </summary>
    internal static unsafe void GetPaletteColors(_NODE* pTree, tagPALETTEENTRY* pPalEntries, int* pIndex)
    {
      byte* node = (byte*) pTree;
      // The node's first int marks a leaf; a leaf holds its pixel count at offset 4 and channel
      // sums at 8, 12 and 16.
      if (*(int*) node != 0)
      {
        // Entry bytes 0, 1 and 2 are peRed, peGreen and peBlue, each set to the channel sum
        // divided by the pixel count.
        byte* entry = (byte*) pPalEntries + *pIndex * 4;
        int pixelCount = *(int*) (node + 4);
        entry[0] = (byte) (*(int*) (node + 8) / pixelCount);
        entry[1] = (byte) (*(int*) (node + 12) / pixelCount);
        entry[2] = (byte) (*(int*) (node + 16) / pixelCount);
        ++*pIndex;
      }
      else
      {
        // Child links are eight 32-bit ints from offset 20; zero links are skipped.
        for (int child = 0; child < 8; ++child)
        {
          int childNode = *(int*) (node + 20 + child * 4);
          if (childNode != 0)
            Module1.GetPaletteColors((_NODE*) childNode, pPalEntries, pIndex);
        }
      }
    }

    /// <summary>
    /// Allocates a zeroed 56-byte octree node, or returns null with no counter changed if
    /// allocation fails.
    /// </summary>
    internal static unsafe _NODE* CreateNode(
      int nLevel,
      int nColorBits,
      int* pLeafCount,
      _NODE** pReducibleNodes)
    {
      byte* node = (byte*) Module1.GlobalLock(Module1.GlobalAlloc(66U, 56U));
      if (node == null)
        return null;
      *(int*) node = nLevel == nColorBits ? 1 : 0;
      // A node at depth nColorBits is a leaf and bumps the leaf count; any other node is pushed
      // onto the reducible list for its level, with its link at offset 52 taking the old head of
      // pReducibleNodes[nLevel].
      if (*(int*) node != 0)
      {
        ++*pLeafCount;
      }
      else
      {
        *(int*) (node + 52) = *(int*) ((byte*) pReducibleNodes + nLevel * 4);
        *(int*) ((byte*) pReducibleNodes + nLevel * 4) = (int) node;
      }
      return (_NODE*) node;
    }

    /// <summary>
    /// Counts trailing zero bits, i.e. the position of the lowest set bit: 0x03E0 gives 5, and 0
    /// gives -1.
    /// </summary>
    internal static int GetRightShiftCount(uint dwVal)
    {
      for (int rightShiftCount = 0; rightShiftCount < 32; ++rightShiftCount)
      {
        if ((dwVal & 1U) != 0U)
          return rightShiftCount;
        dwVal >>= 1;
      }
      return -1;
    }

    /// <summary>
    /// Counts the set bits in the mask and returns 8 minus that count, so shifting an extracted
    /// field left by the result scales it to 8 bits.
    /// </summary>
    internal static int GetLeftShiftCount(uint dwVal)
    {
      int num = 0;
      for (int index = 0; index < 32 /*0x20*/; ++index)
      {
        if (((int) dwVal & 1) != 0)
          ++num;
        dwVal >>= 1;
      }
      // A 5-bit mask like 0x001F gives 3, an 8-bit mask gives 0, and a mask wider than 8 bits
      // gives a negative count, e.g. 0x3FF gives -2.
      return 8 - num;
    }

    internal static unsafe int OptionCount(void* hBlk)
    {
      int num;
      // A null block counts as empty; otherwise the count is read straight from the int at offset
      // 8, with no lock or check.
      if (IntPtr.Zero == (IntPtr) hBlk)
      {
        num = 0;
      }
      else
      {
        // element count of the option map
        num = *(int*) ((byte*) hBlk + 8);
      }
      return num;
    }

    /// <summary>
    /// Flag bit 4 wins first and keeps only the low byte, so type 12 with value 0x1234 gives 0x34;
    /// bit 8 or bit 16 alone keeps the whole value, and no flag gives 0.
    /// </summary>
    internal static uint ResolveINT(uint dwType, uint dwTemp)
    {
      uint num = 0;
      if (((int) dwType & 4) != 0)
        num = dwTemp & 255U;
      else if (((int) dwType & 8) != 0)
        num = dwTemp;
      else if (((int) dwType & 16 /*0x10*/) != 0)
        num = dwTemp;
      return num;
    }

    /// <summary>
    /// Rounds halves up by testing the fraction, so 2.5 gives 3; for negatives the cast truncates
    /// toward zero and the fraction is never 0.5 or more, so -2.7 gives -2.
    /// </summary>
    internal static int round(double val)
    {
      int num1;
      if (val - (double) (int) val < 0.5)
        num1 = (int) val;
      else
        num1 = (int) val + 1;
      return num1;
    }

    /// <summary>
    /// Returns 1 if the DIB palette is an exact ascending gray ramp for its bit depth, otherwise 0;
    /// bit depths other than 1, 4 and 8 return 1 without any check.
    /// </summary>
    internal static unsafe int grayscale(tagBITMAPINFO* lpDIB)
    {
      byte* header = (byte*) lpDIB;
      // The palette follows the header, and its offset is biSize (offset 0) taken as 16 bits.
      byte* palette = header + (ushort) *(int*) header;
      // biClrUsed at offset 32 gives the palette size; if it is zero, 1 << biBitCount (offset 14)
      // masked to 9 bits is used, giving 2, 16 or 256 for 1, 4 or 8 bits.
      int usedColors = *(int*) (header + 32) != 0 ? *(int*) (header + 32) : 1 << (int) *(ushort*) (header + 14) & 511;
      short colorCount = (short) usedColors;
      switch (*(ushort*) (header + 14))
      {
        // One-bit images need black at entry 0 and white at entry 1, each with equal blue, green
        // and red; the color count is not checked here.
        case 1:
          for (uint index = 0; index < 2U; ++index)
          {
            byte* entry = palette + index * 4U;
            if (entry[2] != entry[1] || entry[1] != entry[0] || (uint) entry[0] != index * 255U)
              return 0;
          }
          break;
        // Four-bit images need at least 16 colors, with entries 0 to 14 equal to index * 17 (0,
        // 17, 34 ... 238).
        case 4:
          if (colorCount < (short) 16)
            return 0;
          for (uint index = 0; index < 15U; ++index)
          {
            byte* entry = palette + index * 4U;
            if (entry[2] != entry[1] || entry[1] != entry[0] || (uint) entry[0] != index * 17U)
              return 0;
          }
          break;
        // Eight-bit images need 256 colors, with entries 0 to 254 equal to their own index.
        case 8:
          if (colorCount < (short) 256)
            return 0;
          for (uint index = 0; index < 255U; ++index)
          {
            byte* entry = palette + index * 4U;
            if (entry[2] != entry[1] || entry[1] != entry[0] || (uint) entry[0] != index)
              return 0;
          }
          break;
      }
      return 1;
    }

    /// <summary>
    /// Looser than grayscale: accepts gray palettes in either direction with some tolerance, and
    /// returns false for any bit depth other than 1, 4 or 8.
    /// </summary>
    internal static unsafe bool bidirectional_grayscale(tagBITMAPINFO* lpDIB)
    {
      byte* header = (byte*) lpDIB;
      byte* palette = header + (ushort) *(int*) header;
      // Palette size comes from biClrUsed, or from 1 << biBitCount when biClrUsed is zero.
      int colorCount = *(int*) (header + 32) != 0 ? *(int*) (header + 32) : 1 << (int) *(ushort*) (header + 14) & 511;
      switch (*(ushort*) (header + 14))
      {
        // Each of the two entries must be gray and either 0 or 255, in either order.
        case 1:
          for (uint index = 0; index < 2U; ++index)
          {
            byte* entry = palette + index * 4U;
            if (entry[2] != entry[1] || entry[1] != entry[0] || entry[0] != (byte) 0 && entry[0] != byte.MaxValue)
              return false;
          }
          break;
        // All 16 entries must be gray; the direction comes from comparing the red byte of entry 0
        // (palette[2]) with that of entry 15 (palette[62]).
        case 4:
          if (colorCount < 16)
            return false;
          for (uint index = 0; index < 16U; ++index)
          {
            byte* entry = palette + index * 4U;
            if (entry[2] != entry[1] || entry[1] != entry[0])
              return false;
          }
          if (palette[2] < palette[62])
          {
            // Ascending: entry i may hold 16i - 16 through 16(i + 1), so entry 15 accepts 224 to
            // 255 and entry 0 accepts 0 to 16.
            for (uint index = 0; index < 16U; ++index)
            {
              uint red = (uint) palette[index * 4U + 2U];
              if (red + 16U < index * 16U || red > (index + 1U) * 16U)
                return false;
            }
          }
          else
          {
            // Descending: entry i may hold 16(15 - i) through 16(17 - i), so entry 0 accepts 240
            // to 255 and entry 15 accepts 0 to 32.
            for (uint index = 0; index < 16U; ++index)
            {
              uint red = (uint) palette[index * 4U + 2U];
              if (red < (15U - index) * 16U || red > (17U - index) * 16U)
                return false;
            }
          }
          break;
        case 8:
          if (colorCount < 256)
            return false;
          // Each entry must be gray and equal to its index or one off from it, or 253, 255, or 255
          // minus its index, which covers both directions.
          for (uint index = 0; index < 256U; ++index)
          {
            byte* entry = palette + index * 4U;
            uint gray = (uint) entry[0];
            if (entry[2] != entry[1] || entry[1] != entry[0] || gray != index && gray != index + 1U && gray != index - 1U && gray != 253U && gray != 255U && gray != 255U - index)
              return false;
          }
          break;
        // Any other bit depth is not a gray palette here.
        default:
          return false;
      }
      return true;
    }
}
