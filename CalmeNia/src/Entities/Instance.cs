using System.Collections.Generic;

namespace CalmeNia.Entities
{
    /// <summary>
    /// One installation of the product under a licence, with the modules it holds.
    /// </summary>
    public class Instance
    {
        public string License { get; set; }
        public string NameInstallation { get; set; }
        public string FolderPathInstallation { get; set; }
        public List<Module> Modules { get; set; } = new List<Module>();
    }
}
