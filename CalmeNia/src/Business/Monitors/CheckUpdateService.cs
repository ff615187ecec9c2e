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
                var model = repository.Deserialize().Find(x => x.Name.Equals(serviceName, StringComparison.OrdinalIgnoreCase));

                if (model != null)
                {
                    var _serviceVersion = new Version(GlobalProperties.ServiceModule.Version);
                    var _modelVersion = new Version(model.Version);
                    if (_serviceVersion < _modelVersion)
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
