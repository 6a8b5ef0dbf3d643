using System.ServiceModel;

namespace LanraFen
{
    /// <summary>
    /// Duplex channel to the scan server. The binding comes from the named client endpoint in the
    /// program's configuration (system.serviceModel/client), the address from the caller.
    /// </summary>
    public class LanraFenerverChannel : DuplexClientBase<ILanraFenerver>
    {
        public LanraFenerverChannel(InstanceContext callbackInstance, string endpointConfigurationName, string remoteAddress)
            : base(callbackInstance, endpointConfigurationName, new EndpointAddress(remoteAddress))
        {
        }

        public ILanraFenerver Server
        {
            get { return this.Channel; }
        }

        /// <summary>
        /// Closes within the binding's close timeout (Mono's ClientBase.Close waits a fixed minute
        /// whatever the binding says).
        /// </summary>
        public new void Close()
        {
            this.InnerChannel.Close(this.Endpoint.Binding.CloseTimeout);
        }
    }
}
