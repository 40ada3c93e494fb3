/*
 * Wraps five GDI calls for drawing rounded rectangles with solid brushes so the same code runs on
 * Windows CE and desktop Windows. Each call is declared twice, once from coredll and once from
 * gdi32. Each public wrapper checks Environment.OSVersion.Platform on every call and forwards to
 * the matching import. An import is bound only when it is first called, so the library for the
 * other platform is never loaded. The class keeps no state between calls.
 */
using System;
using System.Runtime.InteropServices;


namespace CustomControls
{
    class NativeMethods
    {
        #region Unmanged functions for CE
        /// <summary>
        /// Windows CE imports use suffixed names, with EntryPoint giving the real export, so they
        /// can sit beside the desktop versions.
        /// </summary>
        [DllImport("coredll", EntryPoint = "RoundRect")]
        extern static bool RoundRectCE(IntPtr hdc, int nLeftRect, int nTopRect, int nRightRect, int nBottomRect, int nWidth, int nHeight);
        [DllImport("coredll", EntryPoint = "CreateSolidBrush")]
        extern static IntPtr CreateSolidBrushCE(int crColor);
        [DllImport("coredll", EntryPoint = "SelectObject")]
        extern static IntPtr SelectObjectCE(IntPtr hdc, IntPtr hgdiobj);
        [DllImport("coredll", EntryPoint = "DeleteObject")]
        extern static bool DeleteObjectCE(IntPtr hObject);
        [DllImport("coredll", EntryPoint = "GetStockObject")]
        extern static IntPtr GetStockObjectCE(int fnObject);
        #endregion

        #region Unmanged functions for NOT CE
        /// <summary>
        /// Desktop imports are the same exports taken from gdi32.
        /// </summary>
        [DllImport("gdi32", EntryPoint = "RoundRect")]
        extern static bool RoundRectWin(IntPtr hdc, int nLeftRect, int nTopRect, int nRightRect, int nBottomRect, int nWidth, int nHeight);
        [DllImport("gdi32", EntryPoint = "CreateSolidBrush")]
        extern static IntPtr CreateSolidBrushWin(int crColor);
        [DllImport("gdi32", EntryPoint = "SelectObject")]
        extern static IntPtr SelectObjectWin(IntPtr hdc, IntPtr hgdiobj);
        [DllImport("gdi32", EntryPoint = "DeleteObject")]
        extern static bool DeleteObjectWin(IntPtr hObject);
        [DllImport("gdi32", EntryPoint = "GetStockObject")]
        extern static IntPtr GetStockObjectWin(int fnObject);
        #endregion

        #region Common interface
        /// <summary>
        /// The last two arguments are the width and height of the ellipse that rounds the corners.
        /// The shape is drawn with the brush currently selected into hdc. Returns false if drawing
        /// fails.
        /// </summary>
        internal static bool RoundRect(IntPtr hdc, int nLeftRect, int nTopRect, int nRightRect, int nBottomRect, int nWidth, int nHeight)
        {
            bool retValue = false;

            if (Environment.OSVersion.Platform == PlatformID.WinCE)
            {
                retValue = RoundRectCE(hdc, nLeftRect, nTopRect, nRightRect, nBottomRect, nWidth, nHeight);
            }
            else
            {
                retValue = RoundRectWin(hdc, nLeftRect, nTopRect, nRightRect, nBottomRect, nWidth, nHeight);
            }

            return retValue;
        }

        /// <summary>
        /// crColor is a COLORREF laid out as 0x00BBGGRR, so pure red is 0x0000FF. The caller owns
        /// the returned brush and must free it with DeleteObject.
        /// </summary>
        internal static IntPtr CreateSolidBrush(int crColor)
        {
            IntPtr retValue = IntPtr.Zero;

            if (Environment.OSVersion.Platform == PlatformID.WinCE)
            {
                retValue = CreateSolidBrushCE(crColor);
            }
            else
            {
                retValue = CreateSolidBrushWin(crColor);
            }

            return retValue;
        }

        /// <summary>
        /// Returns the object previously selected into hdc. Put it back before the new object is
        /// deleted.
        /// </summary>
        internal static IntPtr SelectObject(IntPtr hdc, IntPtr hgdiobj)
        {
            IntPtr retValue = IntPtr.Zero;

            if (Environment.OSVersion.Platform == PlatformID.WinCE)
            {
                retValue = SelectObjectCE(hdc, hgdiobj);
            }
            else
            {
                retValue = SelectObjectWin(hdc, hgdiobj);
            }

            return retValue;
        }

        /// <summary>
        /// Frees a handle from CreateSolidBrush. It should not be called while that handle is still
        /// selected into a device context.
        /// </summary>
        internal static bool DeleteObject(IntPtr hObject)
        {
            bool retValue = false;

            if (Environment.OSVersion.Platform == PlatformID.WinCE)
            {
                retValue = DeleteObjectCE(hObject);
            }
            else
            {
                retValue = DeleteObjectWin(hObject);
            }

            return retValue;
        }

        /// <summary>
        /// Stock handles belong to the system and need no DeleteObject.
        /// </summary>
        internal static IntPtr GetStockObject(int fnObject)
        {
            IntPtr retValue = IntPtr.Zero;

            if (Environment.OSVersion.Platform == PlatformID.WinCE)
            {
                retValue = GetStockObjectCE(fnObject);
            }
            else
            {
                retValue = GetStockObjectWin(fnObject);
            }

            return retValue;
        }
        #endregion
    }
}
