using System.Drawing;

/// <summary>
/// Placeholder for the missing logo art: a blank 80x80 bitmap, the size of the nag screen's logo box.
/// </summary>
internal static class ImageResources
{
    public static Image Logo()
    {
        return new Bitmap(80, 80);
    }
}
