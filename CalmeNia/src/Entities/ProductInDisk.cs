/*
 * Per-product record kept in the product lists, one list per licence plus a licence-less list that
 * holds the service's own entry.
 */
using System.Collections.Generic;

namespace CalmeNia.Entities
{
    /// <summary>
    /// A product as installed, with the state of its staged update.
    /// </summary>
    public class ProductInDisk
    {
        public string Name { get; set; }
        public string Version { get; set; }
        public string OldVersion { get; set; }
        public List<ProductFile> Files { get; set; } = new List<ProductFile>();
        public List<ProductFile> OldFiles { get; set; } = new List<ProductFile>();
        public string FilesPath { get; set; }
        public string DownloadURL { get; set; }
        public List<Executable> Executables { get; set; } = new List<Executable>();
        public bool ExecuteCHK { get; set; }
        public bool IsDownload { get; set; }
        public bool IsExtracted { get; set; }
        /// <summary>
        /// Set when the catalog offers a newer version, and cleared once each installation holding
        /// the module has been updated.
        /// </summary>
        public bool HasUpdate { get; set; }
    }
}
