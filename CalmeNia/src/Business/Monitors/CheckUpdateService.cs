/*
 * Marks the global service status as UPDATE when the on-disk product matching the service module's
 * name, compared case-insensitively, has a newer version; the status is never reset here.
 */
using CalmeNia.Classes;
using System;

namespace CalmeNia.Business.Monitors
{
    public class CheckUpdateService : BaseMonitor
    {
        string serviceName;

        public CheckUpdateService()
        {
            serviceName = GlobalProperties.ServiceModule.Name;
        }

        protected override void Process()
        {
            try
            {
                var repository = new Persistence.ProductsInDisk();
                var product = repository.Deserialize().Find(x => x.Name.Equals(serviceName, StringComparison.OrdinalIgnoreCase));

                if (product != null)
                {
                    // System.Version compares numerically, so "1.9" is lower than "1.10"; a
                    // version string that does not parse throws out of Process.
                    var serviceVersion = new Version(GlobalProperties.ServiceModule.Version);
                    var productVersion = new Version(product.Version);
                    if (serviceVersion < productVersion)
                    {
                        GlobalProperties.ServiceStatus = Enums.ServiceStatus.UPDATE;
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                base.Process();
            }
        }
    }
}
