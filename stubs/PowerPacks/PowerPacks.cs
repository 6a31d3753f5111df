// Stand-in for Microsoft.VisualBasic.PowerPacks, which can't be had here: a plain shape that only
// keeps the place and size that the main window gives it, and its container.
namespace Microsoft.VisualBasic.PowerPacks
{
   public class ShapeContainer
   {
   }

   public class RectangleShape
   {
      public int Top { get; set; }
      public int Left { get; set; }
      public int Width { get; set; }
      public int Height { get; set; }
   }
}
