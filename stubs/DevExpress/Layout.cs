// Stand-in for DevExpress (no registry serves it): the layout control that FormMain uses, over
// System.Windows.Forms. Its item's control fills its area.
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraLayout
{
    public class BaseLayoutItem : Component, ISupportInitialize
    {
        public string Name { get; set; }
        public Point Location { get; set; }
        public Size Size { get; set; }
        public bool TextVisible { get; set; }

        public void BeginInit() { }
        public void EndInit() { }
    }

    public class LayoutControlGroup : BaseLayoutItem
    {
        public DefaultBoolean EnableIndentsWithoutBorders { get; set; }
        public bool GroupBordersVisible { get; set; }
        public List<BaseLayoutItem> Items { get; } = new List<BaseLayoutItem>();
    }

    public class LayoutControlItem : BaseLayoutItem
    {
        private Control control;

        public Size TextSize { get; set; }

        public Control Control
        {
            get => control;
            set
            {
                control = value;
                control.Dock = DockStyle.Fill;
            }
        }
    }

    public class LayoutControl : Panel, ISupportInitialize
    {
        /// <summary>
        /// This stub never arranges Root's items, unlike DevExpress, whose layout control sizes and
        /// places each item's control; here fill docking does that.
        /// </summary>
        public LayoutControlGroup Root { get; set; }

        public void BeginInit() { }
        public void EndInit() { }
    }
}
