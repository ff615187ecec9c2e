/*
 * Two static, in-memory registries of products, each a list guarded by its own lock object that is
 * public, so callers can also hold it. Add and Remove change the list. FindByName and both Exist
 * overloads match on Name with a case-sensitive Equals. GetModules and GetProducts hand back the
 * list itself.
 */
using CalmeNia.Entities;
using CalmeNia.Entities.Response;
using System.Collections.Generic;

namespace CalmeNia.Business.ModulesUpdate
{
    public static class MonitoredProducts
    {
        /// <summary>
        /// Shared by every caller in the process. All members read or change it only while holding
        /// lockObject.
        /// </summary>
        private static List<Product> ListProducts = new List<Product>();
        public static readonly object lockObject = new object();

        public static void Add(Product product)
        {
            lock (lockObject)
            {
                ListProducts.Add(product);
            }
        }

        public static void Remove(Product product)
        {
            lock (lockObject)
            {
                ListProducts.Remove(product);
            }
        }
        /// <summary>
        /// Returns the first product whose Name equals name exactly, or null if none matches.
        /// </summary>
        public static Product FindByName(string name)
        {
            lock (lockObject)
            {
                return ListProducts.Find(x => x.Name.Equals(name));
            }
        }

        /// <summary>
        /// Matches by Name, not by reference, so a different instance with the same name counts as
        /// present.
        /// </summary>
        public static bool Exist(Product product)
        {
            lock (lockObject)
            {
                return ListProducts.Find(x => x.Name.Equals(product.Name)) != null;
            }
        }

        public static bool Exist(string name)
        {
            lock (lockObject)
            {
                return ListProducts.Find(x => x.Name.Equals(name)) != null;
            }
        }
        /// <summary>
        /// Returns the live list, not a copy, and the lock is released on return. A caller that
        /// enumerates it while other threads add or remove has to hold lockObject itself.
        /// </summary>
        public static List<Product> GetModules()
        {
            lock (lockObject)
            {
                return ListProducts;
            }
        }
    }

    /// <summary>
    /// Same pattern for ProductInDisk records, with a separate list and a separate lock, so holding
    /// one lock does not guard the other registry.
    /// </summary>
    [System.Obsolete("Ya no se usara una clase estatica")]
    public static class MonitoredProductsInDisk
    {
        private static List<ProductInDisk> ListProducts = new List<ProductInDisk>();
        public static readonly object lockObject = new object();

        public static void Add(ProductInDisk productInDisk)
        {
            lock (lockObject)
            {
                ListProducts.Add(productInDisk);
            }
        }

        public static void Remove(ProductInDisk productInDisk)
        {
            lock (lockObject)
            {
                ListProducts.Remove(productInDisk);
            }
        }
        public static ProductInDisk FindByName(string name)
        {
            lock (lockObject)
            {
                return ListProducts.Find(x => x.Name.Equals(name));
            }
        }

        public static bool Exist(ProductInDisk productInDisk)
        {
            lock (lockObject)
            {
                return ListProducts.Find(x => x.Name.Equals(productInDisk.Name)) != null;
            }
        }

        public static bool Exist(string name)
        {
            lock (lockObject)
            {
                return ListProducts.Find(x => x.Name.Equals(name)) != null;
            }
        }
        public static List<ProductInDisk> GetProducts()
        {
            lock (lockObject)
            {
                return ListProducts;
            }
        }
    }
}
