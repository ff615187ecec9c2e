namespace CalmeNia.Entities
{
    /// <summary>
    /// A file of a product, named relative to the product's folder.
    /// </summary>
    public class ProductFile
    {
        public string Name { get; set; }
    }
}
