// Stand-in for DevExpress (no registry serves it): the Utils types that FormMain's designer uses,
// over System.Windows.Forms.
using System.Collections.Generic;
using System.ComponentModel;

namespace DevExpress.Utils
{
    public enum DefaultBoolean { Default, True, False }

    /// <summary>
    /// The serialized images of an ImageCollection; the window ships none.
    /// </summary>
    public class ImageCollectionStreamer { }

    public class ImageCollection : Component, ISupportInitialize
    {
        public ImageCollection(IContainer container) => container.Add(this);

        public ImageCollectionStreamer ImageStream { get; set; }
        public ImageNames Images { get; } = new ImageNames();

        public void BeginInit() { }
        public void EndInit() { }
    }

    public class ImageNames
    {
        private readonly Dictionary<int, string> names = new Dictionary<int, string>();

        public void SetKeyName(int index, string name) => names[index] = name;
    }
}
