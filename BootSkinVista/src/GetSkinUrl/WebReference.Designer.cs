namespace BootSkinVista.GetSkinUrl {
    using System.ComponentModel;
    using System.Configuration;
    using System.Threading;
    using System.Web.Services;
    using System.Web.Services.Protocols;

    /// <summary>
    /// Proxy of the GetSkinUrl web service; its address is the GetSkinUrlService setting.
    /// </summary>
    [WebServiceBinding(Name="SkinUrlServiceSoap", Namespace="http://tempuri.org/")]
    public partial class SkinUrlService : SoapHttpClientProtocol {

        private SendOrPostCallback GetSkinURLOperationCompleted;

        public SkinUrlService() {
            this.Url = ConfigurationManager.AppSettings["GetSkinUrlService"];
        }

        public event GetSkinURLCompletedEventHandler GetSkinURLCompleted;

        [SoapDocumentMethod("http://tempuri.org/GetSkinURL", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/")]
        public string GetSkinURL() {
            object[] results = this.Invoke("GetSkinURL", new object[0]);
            return ((string)(results[0]));
        }

        public void GetSkinURLAsync() {
            if ((this.GetSkinURLOperationCompleted == null)) {
                this.GetSkinURLOperationCompleted = new SendOrPostCallback(this.OnGetSkinURLOperationCompleted);
            }
            this.InvokeAsync("GetSkinURL", new object[0], this.GetSkinURLOperationCompleted, null);
        }

        private void OnGetSkinURLOperationCompleted(object arg) {
            if ((this.GetSkinURLCompleted != null)) {
                InvokeCompletedEventArgs invokeArgs = ((InvokeCompletedEventArgs)(arg));
                this.GetSkinURLCompleted(this, new GetSkinURLCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")]
    public delegate void GetSkinURLCompletedEventHandler(object sender, GetSkinURLCompletedEventArgs e);

    public partial class GetSkinURLCompletedEventArgs : AsyncCompletedEventArgs {

        private object[] results;

        internal GetSkinURLCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        public string Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }
}
