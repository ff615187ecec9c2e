using CalmeNia.Enums;
using System.Collections.Generic;

namespace CalmeNia.Entities.Response
{
    /// <summary>
    /// A product version of the catalog; Modulos.xml is a serialized List&lt;Product&gt;.
    /// </summary>
    public class Product
    {
        public string Name { get; set; }
        public string Version { get; set; }
        public UpdateType UpdateType { get; set; }
        public List<ProductFile> Files { get; set; } = new List<ProductFile>();
        public string DownloadURL { get; set; }
        public List<Executable> Executables { get; set; } = new List<Executable>();
        public bool ExecuteCHK { get; set; }
    }
}
