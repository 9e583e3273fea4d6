namespace CBIOS4NET
{
	// The key data objects that the activation builder creates, in this build's data-object model
	// (Main.cs): an RSA key cell, the distributor's and the client's built-in RSA keys, and the
	// fixed, private and session AES keys.

	public class DataObjectRsa : DataObjectRsaBase
	{
		public DataObjectRsa(uint handle, uint offset) : base(handle, DataObjectType.DORsa, offset) { }
	}

	public class DataObjectRsaDistributor : DataObjectRsaBase
	{
		public DataObjectRsaDistributor(uint handle) : base(handle, DataObjectType.DORsaDistibutor, 0) { }
	}

	public class DataObjectRsaClient : DataObjectRsaBase
	{
		public DataObjectRsaClient(uint handle) : base(handle, DataObjectType.DORsaClient, 0) { }
	}

	public class DataObjectAesFixed : DataObjectAesBase
	{
		public DataObjectAesFixed(uint handle) : base(handle, DataObjectType.DOAesFixed) { }
	}

	public class DataObjectAesPrivate : DataObjectAesBase
	{
		public DataObjectAesPrivate(uint handle) : base(handle, DataObjectType.DOAesPrivate) { }
	}

	public class DataObjectAesSession : DataObjectAesBase
	{
		public DataObjectAesSession(uint handle) : base(handle, DataObjectType.DOAesSession) { }
	}
}
