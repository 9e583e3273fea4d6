using System;
using System.Globalization;
using System.IO;
using System.Security.Cryptography;
using CBIOS4NET.RFP;

namespace CBIOS4NET
{
	/// <summary>
	/// Signed data objects: every change carries the developer's signature of the data and the
	/// box name, which the box checks with the developer's public key.
	/// </summary>
	public abstract unsafe partial class CryptoDataObject
	{
		/// <summary>
		/// Signs data for the box named <paramref name="boxName"/>: an RSA (PKCS#1, MD5) signature
		/// of the data followed by the box name as a 4-byte word.
		/// </summary>
		public static Byte[] CreateSignature(Byte[] data, int boxName, RSAParameters rsaKeyPair)
		{
			using (RSACryptoServiceProvider rsa = new RSACryptoServiceProvider())
			{
				rsa.ImportParameters(rsaKeyPair);
				return rsa.SignData(StepBytes.Of(data, (uint)boxName), new MD5CryptoServiceProvider());
			}
		}

		/// <summary>
		/// Runs an action on the object in the box; the driver gets the data length as a 4-byte
		/// word, the data, then the signature.
		/// </summary>
		private static void Run(int handle, int actionId, int dwParameter, Byte[] data, Byte[] signature, Byte[] password)
		{
			byte[] buffer = StepBytes.Of((uint)(data?.Length ?? 0), data, signature);
			fixed (byte* b = buffer, p = BoxInfo.Password(password))
				CBIOSException.Verify(Module1.TEOS_DoOperation((uint)handle, (uint)actionId, b, (uint)buffer.Length, (uint)dwParameter, p));
		}

		private protected void Clear(Byte[] password) => DOCall.Clear(this, password);
		private protected void Dec(UInt32 value, Byte[] password) => DOCall.Do(this, ActionType.DO_DEC, value, password);
		private protected bool Verify(Byte[] data, Byte[] password) => DOCall.Verify(this, data, password);

		/// <summary>A date, with an optional time stamp, as text: "05 Mar 2030 12:00:00, 01 Jan 2025".</summary>
		private protected static Byte[] GetByteArray(DateTime value, ValueType timeStamp)
		{
			IFormatProvider enGb = new CultureInfo("en-GB", true);
			string text = value.ToString("dd MMM yyyy HH:mm:ss", enGb);
			if (timeStamp is DateTime ts)
				text += ", " + ts.ToString("dd MMM yyyy", enGb);
			return DOCall.Ascii(text);
		}
	}

	public partial class CryptoDataObjectMemory
	{
		public virtual byte[] Get(byte[] password) => DOCall.Get(this, 0, password);
		public virtual int GetSize(byte[] password) => Get(password).Length;
	}

	public partial class CryptoDataObjectBinding
	{
		/// <summary>The binding state (the first word of the object's value).</summary>
		public DOBindingStatus GetStatus(byte[] password) => (DOBindingStatus)BitConverter.ToUInt32(DOCall.Get(this, 0, password), 0);
		public void Bind(byte[] password) => Run((int)ActionType.DO_BIND, new byte[0], null, password);
		/// <summary>The activation request of a bound box, to be answered by the developer.</summary>
		public byte[] GenerateActivation(byte[] password) => DOCall.Get(this, 1, password);
		public void Activate(byte[] activation, byte[] password) => Run((int)ActionType.DO_BIND, 1, activation, null, password);
	}
}
