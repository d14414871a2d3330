using System.Runtime.InteropServices; // For DLL import
using System.Drawing;                 // For bitmap manipulations
using System.Drawing.Imaging;         // For bitmap transparency

public sealed class SystemParameters
{
    // Declare necessary functions from DLLs
    // For more information see https://pinvoke.net/
    [DllImport("user32.dll", CharSet = CharSet.Auto)]
    private static extern unsafe bool SystemParametersInfo(uint uiAction, uint uiParam, void* pvParam, int fWinIni);

    // Size-prefixed structure passed to SystemParametersInfo
    public struct SystemFlagsInfo
    {
        /// <summary>
        /// Size must hold the structure's byte size before each call. With two ints, sizeof gives
        /// 8.
        /// </summary>
        public int Size, Flags;
    }

    private SystemParameters() { } // Prevent accidental initialization attempts

    // Reads a system setting: action 72 fills a SystemFlagsInfo structure, other actions a single boolean
    public static unsafe bool GetSystemFlag(int action)
    {
        // Value read by single-boolean queries: a Win32 BOOL, four bytes
        int enabled;

        // Structure read by action 72
        SystemParameters.SystemFlagsInfo info = default(SystemParameters.SystemFlagsInfo);

        // Used/needed by SystemParametersInfo
        uint uiAction = (uint)action;
        uint uiParam = 0;
        int fWinIni = 0;

        switch (action)
        {
            case 72:
                // Specify struct size
                info.Size = sizeof(SystemParameters.SystemFlagsInfo);
                // The structure size is passed twice, once in the Size field and once as uiParam.
                SystemParametersInfo(uiAction, (uint)sizeof(SystemParameters.SystemFlagsInfo), &info, 2);  // fWinIni set to SPIF_SENDCHANGE

                return info.Flags != 0;  // Return true if it's not 0

            default:
                // Sending a pointer to SystemParametersInfo
                enabled = 0;
                SystemParametersInfo(uiAction, uiParam, &enabled, fWinIni);
                return enabled != 0;  // Return true if it's not 0
        } // action
    } // GetSystemFlag

    // Enables/Disables system behavior
    public static unsafe bool SetSystemFlag(int action, bool enable)
    {
        // Used/needed by SystemParametersInfo
        uint uiAction = (uint)action;
        uint uiParam = 0; uint pvParam = 0;

        // Structure passed by action 73
        SystemParameters.SystemFlagsInfo info;

        switch (action)
        {
            case 37:
            case 75:
                // The flag is passed as uiParam: 1 if enable is true, otherwise 0
                if (enable) uiParam = 1; else uiParam = 0;

                // For these actions the flag goes in uiParam and pvParam is null.
                return SystemParametersInfo(uiAction, uiParam, null, 2);

            case 73:

                // Set this variable's size then its value to 1
                // if the parameter enable is true, otherwise set it to 0
                info.Size = sizeof(SystemParameters.SystemFlagsInfo);
                if (enable)  // Bool is not 1 or 0, bool is true or false so we need to convert it
                    info.Flags = 1; else info.Flags = 0;

                unsafe
                {
                    return SystemParametersInfo(uiAction, (uint)sizeof(SystemParameters.SystemFlagsInfo), &info, 2); // SPIF_SENDWININICHANGE
                }

            default:
                // The flag is passed as pvParam: 1 if enable is true, otherwise 0
                if (enable) pvParam = 1;

                // Here pvParam carries the flag itself cast to a pointer, not an address. When
                // enable is true, the pointer value is 1.
                return SystemParametersInfo(uiAction, 0, (void*)pvParam, 2); // SPIF_SENDWININICHANGE
        }
    }

    // Set miscellaneous values
    public static unsafe bool SetSystemValue(int action, int value)
    {
        // The address of the local copy of value is passed, so the setting is read from that int
        // during the call.
        return SystemParametersInfo((uint)action, 0, &value, 2);
    }

    // Reads a null-terminated string from a native pointer
    public static unsafe string PtrToString(nint pointer)
    {
        return new string((char*)pointer);
    }
} // SystemParameters

/// <summary>
/// Both methods change the caller's bitmap in place. They lock the whole image while pixels are
/// rewritten.
/// </summary>
public class BitmapColorReplacer
{
    // Makes every pixel of the given color transparent.
    public static unsafe void ReplaceColorWithTransparent(Bitmap bitmap, Color color)
    {
        // The transparentizer will set the bitmap locking mode to ReadWrite.
        BitmapData bitmapData = bitmap.LockBits(new Rectangle(0, 0, bitmap.Width, bitmap.Height), ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb);

        int replacedPixel = color.ToArgb();
        // Color.Transparent has alpha 0, so changed pixels become fully see-through.
        int replacementPixel = Color.Transparent.ToArgb();
        // This counts pixels, not bytes. For example, a 100×50 bitmap gives 5000 ints from Scan0.
        int numPixels = bitmap.Width * bitmap.Height;

        // Each pixel is read as one int because the lock asks for Format32bppArgb, so it lines up
        // with Color.ToArgb. The match is exact, alpha included: a pixel with the same RGB but
        // different alpha is left as it is.
        int* pixels = (int*)bitmapData.Scan0;
        for (int pixelIndex = 0; pixelIndex < numPixels; pixelIndex++)
          if (pixels[pixelIndex] == replacedPixel) pixels[pixelIndex] = replacementPixel;

        // Unlock it, preventing memory leaks
        bitmap.UnlockBits(bitmapData);
    }

    // Replaces every pixel of one color with another color
    public static unsafe void ReplaceColor(Bitmap bitmap, Color oldColor, Color newColor)
    {
        // The transparentizer will set the bitmap locking mode to ReadWrite.
        BitmapData bitmapData = bitmap.LockBits(new Rectangle(0, 0, bitmap.Width, bitmap.Height), ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb);

        int replacedPixel = oldColor.ToArgb();
        int replacementPixel = newColor.ToArgb();
        int numPixels = bitmap.Width * bitmap.Height;

        int* pixels = (int*)bitmapData.Scan0;
        for (int pixelIndex = 0; pixelIndex < numPixels; pixelIndex++)
          if (pixels[pixelIndex] == replacedPixel) pixels[pixelIndex] = replacementPixel;

        // Unlock it, preventing memory leaks
        bitmap.UnlockBits(bitmapData);
    }
} // BitmapColorReplacer

/// <summary>
/// Marker attribute without members.
/// </summary>
public class MarkerAttribute : System.Attribute
{
} // MarkerAttribute
