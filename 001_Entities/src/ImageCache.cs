internal sealed partial class ImageCache {
    /// <summary>
    /// Each field is static, so a single image per slot is shared by all code in the process; like
    /// any static reference field, it stays null until assigned.
    /// </summary>
    private static System.Drawing.Image image01;
    private static System.Drawing.Image image02;
    private static System.Drawing.Image image03;
    private static System.Drawing.Image image04;
    private static System.Drawing.Image image05;
    private static System.Drawing.Image image06;
    private static System.Drawing.Image image07;
    private static System.Drawing.Image image08;
    private static System.Drawing.Image image09;
    private static System.Drawing.Image image10;
    private static System.Drawing.Image image11;
    private static System.Drawing.Image image12;
    private static System.Drawing.Image image13;
    private static System.Drawing.Image image14;
    private static System.Drawing.Image image15;
    /// <summary>
    /// Unlike its neighbours, this slot is typed System.Drawing.Icon rather than Image.
    /// </summary>
    private static System.Drawing.Icon icon;
    private static System.Drawing.Image image16;
    private static System.Drawing.Image image17;
    /// <summary>
    /// The private constructor stops code outside the class from creating instances, so these
    /// static images are reached through the type itself.
    /// </summary>
    private ImageCache() {
    }
}
