// Stand-in for DevExpress (no registry serves it): the ribbon that FormMain uses, over
// System.Windows.Forms. Each page is a tab, each group a box of buttons that raise ItemClick.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.XtraBars
{
    /// <summary>
    /// EndInit lays the ribbon out once, from each page's groups and their ItemLinks, and draws
    /// only LargeImage on the buttons.
    /// </summary>
    public delegate void ItemClickEventHandler(object sender, ItemClickEventArgs e);

    public class ItemClickEventArgs : EventArgs
    {
        public ItemClickEventArgs(BarItem item) => Item = item;

        public BarItem Item { get; }
    }

    public class BarItemImageOptions
    {
        public Image Image { get; set; }
        public Image LargeImage { get; set; }
    }

    public class BarItem : Component
    {
        public int Id { get; set; }
        public string Name { get; set; }
        public string Caption { get; set; }
        public BarItemImageOptions ImageOptions { get; } = new BarItemImageOptions();

        public event ItemClickEventHandler ItemClick;

        public void PerformClick() => ItemClick?.Invoke(this, new ItemClickEventArgs(this));
    }

    public class BarButtonItem : BarItem { }
}

namespace DevExpress.XtraBars.Ribbon
{
    public class RibbonPageGroup
    {
        public string Name { get; set; }
        public string Text { get; set; }
        public List<BarItem> ItemLinks { get; } = new List<BarItem>();
    }

    public class RibbonPage
    {
        public string Name { get; set; }
        public string Text { get; set; }
        public List<RibbonPageGroup> Groups { get; } = new List<RibbonPageGroup>();
    }

    public class RibbonControl : TabControl, ISupportInitialize
    {
        public RibbonControl() => Dock = DockStyle.Top;

        public BarItem ExpandCollapseItem { get; } = new BarItem();
        public BarItem SearchEditItem { get; } = new BarItem();
        public List<BarItem> Items { get; } = new List<BarItem>();
        public List<RibbonPage> Pages { get; } = new List<RibbonPage>();
        public int MaxItemId { get; set; }

        public void BeginInit() { }

        /// <summary>
        /// Builds the tabs once the designer has filled the pages, groups and links.
        /// </summary>
        public void EndInit()
        {
            // Pages or links added after EndInit are never shown in this stub, whereas a
            // DevExpress ribbon shows pages added at run time.
            foreach (var page in Pages)
            {
                var groups = new FlowLayoutPanel { Dock = DockStyle.Fill };
                foreach (var group in page.Groups)
                {
                    var box = new GroupBox { Text = group.Text, AutoSize = true };
                    var buttons = new FlowLayoutPanel { Location = new Point(3, 16), AutoSize = true, WrapContents = false };
                    foreach (var item in group.ItemLinks)
                    {
                        var button = new Button { Text = item.Caption, Image = item.ImageOptions.LargeImage, TextImageRelation = TextImageRelation.ImageAboveText, AutoSize = true };
                        button.Click += (sender, e) => item.PerformClick();
                        buttons.Controls.Add(button);
                    }
                    box.Controls.Add(buttons);
                    groups.Controls.Add(box);
                }
                var tab = new TabPage(page.Text);
                tab.Controls.Add(groups);
                TabPages.Add(tab);
            }
        }
    }
}
