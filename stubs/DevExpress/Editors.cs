// Stand-in for DevExpress (no registry serves it): the editor types that FormMain uses, over
// System.Windows.Forms. The grid shows a RepositoryItemImageComboBox as a combo box cell.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using DevExpress.XtraEditors.Controls;

namespace DevExpress.XtraEditors.Controls
{
    public enum ButtonPredefines { Combo }

    public class EditorButton
    {
        public EditorButton(ButtonPredefines kind) => Kind = kind;

        public ButtonPredefines Kind { get; }
    }

    public class ImageComboBoxItem
    {
        public ImageComboBoxItem(string description, object value, int imageIndex)
        {
            Description = description;
            Value = value;
            ImageIndex = imageIndex;
        }

        public string Description { get; }
        public object Value { get; }
        public int ImageIndex { get; }
    }
}

namespace DevExpress.XtraEditors.Repository
{
    public class RepositoryItem : Component, ISupportInitialize
    {
        public string Name { get; set; }
        public bool AutoHeight { get; set; }
        public bool ReadOnly { get; set; }

        public void BeginInit() { }
        public void EndInit() { }
    }

    public class RepositoryItemImageComboBox : RepositoryItem
    {
        public List<EditorButton> Buttons { get; } = new List<EditorButton>();
        public object LargeImages { get; set; }
        public List<ImageComboBoxItem> Items { get; } = new List<ImageComboBoxItem>();

        /// <summary>
        /// One item a value of T, described by its Description attribute, with the image of its
        /// position.
        /// </summary>
        public void AddEnum<T>()
        {
            foreach (var value in Enum.GetValues(typeof(T)))
            {
                var description = typeof(T).GetField(value.ToString()).GetCustomAttributes(typeof(DescriptionAttribute), false)
                    .Cast<DescriptionAttribute>().Select(x => x.Description).FirstOrDefault() ?? value.ToString();
                Items.Add(new ImageComboBoxItem(description, value, Items.Count));
            }
        }
    }
}
