namespace M48Lib.Communication.Workers
{
	/// <summary>
	/// Socket variant of the smart worker. The workspace constructors ask the user for the address
	/// and port and set up the TCP connection at once.
	/// </summary>
	public class SmartSocketWorker : SmartWorker
    {
        /// <summary>
        /// Just an interface polymorphism override base class
        /// </summary>
        /// <returns></returns>
        public override string WorkerType()
        {
            return "SmartEmbeddedSocket";
        }

        /// <summary>
        /// Just an interface polymorphism override base class
        /// </summary>
        /// <returns></returns>
        public override string WorkerText()
        {
            return "Socket connection";
        }

        /// <summary>
        /// Just an interface polymorphism override base class
        /// </summary>
        /// <returns></returns>
        public override bool UploadSupported()
        {
            return true;
        }
        /// <summary>
        /// Just an interface polymorphism override base class
        /// </summary>
        /// <returns></returns>
        public override bool RomDownloadSupported()
        {
            return false;
        }
        /// <summary>
        /// Just an interface polymorphism override base class
        /// </summary>
        /// <returns></returns>
        public override bool RamDownloadSupported()
        {
            return true;
        }

        public SmartSocketWorker() { }
        public SmartSocketWorker(MyApp.Workspace workspace) :base(workspace)
        {
            // The parameterless constructor skips this, so no address is asked for or set.
            AddressQuery();
        }
        public SmartSocketWorker(MyApp.Workspace workspace, MyApp.BaseForm.BaseFormCollection base_forms) : base (workspace, base_forms)
        {
            AddressQuery();
        }

        private void AddressQuery()
        { 
            var address_dlg = new CommonLibVB.AddressForm();
            // Cancelling the dialog only sets CancelRun. The connection is still set up below with
            // whatever address and port the dialog holds.
            if (address_dlg.ShowDialog() == System.Windows.Forms.DialogResult.Cancel)
            {
                CancelRun = true;
            }

            SetTcpClientCommunication(address_dlg.CurrentAddress, address_dlg.CurrentPort);
        }
    }
}
