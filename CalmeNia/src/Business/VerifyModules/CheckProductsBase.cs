/*
 * Base for catalog readers; each subclass returns the catalog's product list.
 */
using CalmeNia.Entities.Response;
using System.Collections.Generic;

namespace CalmeNia.Business.VerifyModules
{
    public abstract class CheckProductsBase
    {
        public abstract List<Product> GetProducts();
    }
}
