/*
 * Holds four double-precision padding sides for layout code that scales margins and later rounds
 * them to a WinForms Padding.
 */
namespace CommonLib
{
  [System.Serializable]
  public class PaddingF : System.ICloneable
  {
    public double Left { get; set; }
    public double Top { get; set; }
    public double Right { get; set; }
    public double Bottom { get; set; }

    public PaddingF()
    {
    }

    public PaddingF(double all)
    {
      Left = all;
      Top = all;
      Right = all;
      Bottom = all;
    }

    public PaddingF(PaddingF p)
    {
      Left = p.Left;
      Top = p.Top;
      Right = p.Right;
      Bottom = p.Bottom;
    }

    public PaddingF(System.Windows.Forms.Padding p)
    {
      Left = (double)p.Left;
      Top = (double)p.Top;
      Right = (double)p.Right;
      Bottom = (double)p.Bottom;
    }

    public PaddingF(double left, double top, double right, double bottom)
    {
      Left = left;
      Top = top;
      Right = right;
      Bottom = bottom;
    }

    /// <summary>
    /// Clone returns an independent copy through the copying constructor.
    /// </summary>
    public object Clone()
    {
      PaddingF p = new PaddingF(this);
      return p;
    }

    /// <summary>
    /// Scale multiplies all four sides by the same factor, so a factor of 1.5 turns 4 into 6.
    /// </summary>
    public void Scale(double f)
    {
      Left *= f;
      Top *= f;
      Right *= f;
      Bottom *= f;
    }

    /// <summary>
    /// Math.Round uses banker's rounding by default, so 2.5 becomes 2 and 3.5 becomes 4. Each side
    /// is rounded on its own.
    /// </summary>
    public System.Windows.Forms.Padding Round()
    {
      var p = new System.Windows.Forms.Padding();
      p.Left = (int)System.Math.Round(Left);
      p.Top = (int)System.Math.Round(Top);
      p.Right = (int)System.Math.Round(Right);
      p.Bottom = (int)System.Math.Round(Bottom);
      return p;
    }
  }
}
