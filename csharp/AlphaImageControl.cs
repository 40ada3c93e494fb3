namespace CustomControls
{
    public enum BlendOperation : byte
    {
        /// <summary>
        /// Sets the destination bitmap with the blended result of the source and destination bitmaps.
        /// </summary>
        AC_SRC_OVER = 0x00
    }

    public enum BlendFlags : byte
    {
        /// <summary>
        /// Currently must be zero.
        /// </summary>
        Zero = 0x00
    }

    public enum SourceConstantAlpha : byte
    {
        /// <summary>
        /// Transparent - fully transparent source image
        /// </summary>
        Transparent = 0x00,
        /// <summary>
        /// Opaque - i.e. alpha value is 255
        /// </summary>
        Opaque = 0xFF
    }

    public enum AlphaFormat : byte
    {
        /// <summary>
        /// This flag is set when the bitmap has an Alpha channel (that is, per-pixel alpha).
        /// Note that the APIs use premultiplied alpha, which means that the red, green and blue channel values in the bitmap must be pre-multiplied with the alpha channel value. For example, if the alpha channel value is x, the red, green and blue channels must be multiplied by x and divided by 0xff prior to the call.
        /// </summary>
        AC_SRC_ALPHA = 0x01
    }

    public struct BlendFunction
    {
        public byte BlendOp; //source image only. Must be AC_SRC_OVER
        public byte BlendFlags; //source image only. Must be zero
        public byte SourceConstantAlpha; //source image only. Specifies an alpha transparency value to be used on the entire source bitmap. The SourceConstantAlpha value is combined with any per-pixel alpha values in the source bitmap. If you set SourceConstantAlpha to 0x00, it is assumed that your image is transparent. Set the SourceConstantAlpha value to 0xff to indicate it is opaque.
        public byte AlphaFormat; //non-zero member of the AlphaFormat enumeration.
    }
}
