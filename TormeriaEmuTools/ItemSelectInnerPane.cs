/*
 * Lays out a list of data manipulators as a grid of ItemSelectEx editors, filling each column top
 * to bottom before starting the next. Add records each entry, notes whether it is editable and
 * widens the shared label width. Render then rebuilds every editor from that state. Clear must run
 * before a fresh list is added, because label width only grows. Focus events from the editors are
 * raised again through this pane's own events.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

namespace Tormeria.EmuTools
{
  public class ItemSelectInnerPane : System.Windows.Forms.UserControl
  {
    public event EventHandler ItemGotFocus;
    public event EventHandler ItemLostFocus;

    /// <summary> 
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.Container components = null;
    // propertyvars
    int  ItemDefaultLabelWidth = 0;
    /// <summary>
    /// Default editor size, measured once in the constructor and used as the layout unit.
    /// </summary>
    int  ItemWidth             = 0;
    int  ItemHeight            = 0;
    ArrayList Items            = new ArrayList();
    /// <summary>
    /// Keyed by manipulator Name with null values, so entries that share a name share editability,
    /// and adding an editable duplicate name throws.
    /// </summary>
    Hashtable EditableItems    = new Hashtable();
    int  ItemLabelWidth        = 0;
    bool showFocusRect         = false;
    bool minMax                = true;
    public ItemSelectInnerPane()
    {
      // This call is required by the Windows.Forms Designer.
      InitializeComponent();

      // A throwaway editor is created only to read its default height, width and label width, then
      // disposed.
      ItemSelectEx guiel = new ItemSelectEx();
      ItemHeight = guiel.Height;
      ItemWidth  = guiel.Width;
      // bad habit, but will reduce hassle 
      ItemDefaultLabelWidth = guiel.LabelWidth;
      guiel.Dispose();
    }

    /// <summary> 
    /// Clean up any resources being used.
    /// </summary>
    protected override void Dispose( bool disposing )
    {
      if( disposing )
      {
        if (components != null) 
        {
          components.Dispose();
        }
      }
      base.Dispose( disposing );
    }

    #region Component Designer generated code
    /// <summary> 
    /// Required method for Designer support - do not modify 
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      this.Name = "ItemSelectInnerPane";
      this.Size = new System.Drawing.Size(152, 80);
    }
    #endregion

    public void Clear()
    {
      this.Controls.Clear();
      Items.Clear();
      EditableItems.Clear();
      // Reset so the label width can shrink for the next list.
      ItemLabelWidth = 0;
    }
    
    public void Add(IDataManipulator manip, bool editable)
    {
      Items.Add(manip);
      if(editable)
      {
        EditableItems.Add(manip.Name, null);
      }
      // Figure out the width of this item's label
      SizeF labelSize;
      using(Graphics g = this.CreateGraphics())
      {
        labelSize = g.MeasureString(manip.Name, this.Font);
      }

      Size itemSize = labelSize.ToSize();
      // Keeps the widest label seen plus one pixel.
      if((itemSize.Width + 1) > this.ItemLabelWidth) 
      {
        ItemLabelWidth = itemSize.Width + 1;
      }
    }

    public void Render()
    {
      this.Controls.Clear();

        // Shrinks or widens the editor by how much the label differs from the default, e.g. 200 -
        // (80 - 60) = 180.
        int itemWidth = ItemWidth - (ItemDefaultLabelWidth - ItemLabelWidth);

        // Example: height 80 with 20-pixel items gives 4 per column, so 10 items need 3 columns.
        int nPerCol = (int)Math.Floor((double)this.ClientRectangle.Height / ItemHeight);
        int nCols   = (int)Math.Ceiling((double)Items.Count / nPerCol);

        // A pane shorter than one item ends up with no editors.
        if(nPerCol < 1) return;
        this.Width = nCols * (2 + itemWidth);
        int xPos, yPos;
        int col = 0;
        int nCol = 0;
        yPos = 0; xPos = 2;
        foreach(IDataManipulator manip in Items)
        {
          ItemSelectEx editor = new ItemSelectEx();
          editor.GotFocus  += new EventHandler(itemSel_GotFocus);
          editor.LostFocus += new EventHandler(itemSel_LostFocus);
          // MinMax and the focus setting are read here, so changing them affects only the next
          // Render.
          editor.MinVisible = MinMax;
          editor.MaxVisible = MinMax;
          if(EditableItems.ContainsKey(manip.Name))
          {
            editor.ReadOnly = false;
          }
          else
          {
            // Read-only entries always hide min and max, whatever MinMax says.
            editor.ReadOnly = true;
            editor.MinVisible = false;
            editor.MaxVisible = false;
          }
          editor.ShowFocus = showFocusRect;
          editor.SetData(manip);
          editor.LabelWidth = ItemLabelWidth;
          editor.Width      = itemWidth;
          editor.Top        = yPos;
          editor.Left       = xPos;
          editor.Visible    = true;
          this.Controls.Add(editor);

          yPos += ItemHeight;
          col++;
          if(col >= nPerCol)
          {
            nCol++;
            yPos = 0;
            xPos = 2 + nCol * itemWidth;
            col = 0;
          }
        }
    }

    public bool ShowFocusRect
    {
      set 
      {
        showFocusRect = value;
      }
    }

    private void itemSel_GotFocus(object sender, EventArgs e)
    {
      if(ItemGotFocus != null) 
      {
        // Passes the individual editor as sender, so handlers know which item changed focus.
        ItemGotFocus(sender, e);
      }
    }
    
    private void itemSel_LostFocus(object sender, EventArgs e)
    {
      if(ItemLostFocus != null) 
      {
        ItemLostFocus(sender, e);
      }
    }

    public bool MinMax
    {
      set 
      {
        minMax = value;
      }
      get 
      {
        return minMax;
      }
    }
  }
}
