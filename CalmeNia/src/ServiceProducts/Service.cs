/*
 * SOAP client for the products web service. Each client takes its endpoint from Settings when it
 * is constructed. GetProductos sends the licence and product id as a wrapped document-literal
 * request in the tempuri namespace, with AuthSoapHdValue attached as a SOAP header, and casts the
 * first response part to a Producto array. The event-argument classes only pass an exception, a
 * cancel flag and user state to their base.
 */
namespace CalmeNia.ServiceProducts
{
    using System.ComponentModel;
    using System.Web.Services;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;

    /// <summary>
    /// Client of the products web service; its Url comes from the service's config file.
    /// </summary>
    [WebServiceBinding(Name = "ServiceSoap", Namespace = "http://tempuri.org/")]
    public partial class Service : SoapHttpClientProtocol
    {
        /// <summary>
        /// Assign before calling GetProductos; the SoapHeader attribute names this field, so the
        /// call serializes its value into the request header.
        /// </summary>
        public AuthSoapHd AuthSoapHdValue;

        public Service()
        {
            // Read once here; changing the setting later does not move an existing client, only
            // clients built afterwards.
            this.Url = global::CalmeNia.Properties.Settings.Default.CalmeNia_ServiceProducts_Service;
        }

        [SoapHeader("AuthSoapHdValue")]
        [SoapDocumentMethod("http://tempuri.org/GetProductos", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public Producto[] GetProductos(string licencia, int idProducto)
        {
            // Invoke returns the response's values in order with the return value first, so
            // results[0] holds the products.
            object[] results = this.Invoke("GetProductos", new object[] { licencia, idProducto });
            return ((Producto[])(results[0]));
        }
    }

    [XmlType(Namespace = "http://tempuri.org/")]
    [XmlRoot(Namespace = "http://tempuri.org/", IsNullable = false)]
    public partial class AuthSoapHd : SoapHeader
    {
        /// <summary>
        /// Both values are serialized as child elements of the AuthSoapHd header in the tempuri
        /// namespace.
        /// </summary>
        public string UserName { get; set; }
        public string Password { get; set; }
    }

    [XmlType(Namespace = "http://tempuri.org/")]
    public partial class Producto
    {
        public string Nombre { get; set; }
        public string Version { get; set; }
    }

    public partial class HelloWorldCompletedEventArgs : AsyncCompletedEventArgs
    {
        internal HelloWorldCompletedEventArgs(System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { }
    }

    public partial class GetProductosCompletedEventArgs : AsyncCompletedEventArgs
    {
        internal GetProductosCompletedEventArgs(System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { }
    }

    public partial class GetLastProductsCompletedEventArgs : AsyncCompletedEventArgs
    {
        internal GetLastProductsCompletedEventArgs(System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { }
    }

    public partial class GetInstalacionCompletedEventArgs : AsyncCompletedEventArgs
    {
        internal GetInstalacionCompletedEventArgs(System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { }
    }

    public partial class GetHistorialVersionesCompletedEventArgs : AsyncCompletedEventArgs
    {
        internal GetHistorialVersionesCompletedEventArgs(System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { }
    }
}
