using System;
using System.IO;

namespace CBIOS4NET.RFP
{
	// The payloads of the key and licence steps, as the activation record hands them to the
	// driver: numbers as 4-byte little-endian words, a descriptor as its five fields in order,
	// an RSA key as modulus then exponent. A step without a key (DO_CLEAR) sends only the rest.

	public partial class StepAes
	{
		internal override byte[] Data => Key?.Key ?? new byte[0];
	}

	public partial class StepAesEx
	{
		internal override byte[] Data => StepBytes.Of(Descriptor.keyIndex, (uint)Descriptor.location, (uint)Descriptor.mode, Descriptor.updateDescr, Descriptor.reserved, Key?.Key);
	}

	public partial class StepRsa
	{
		internal override byte[] Data => StepBytes.Of(Key?.Modulus, Key?.Exponent);
	}

	public partial class StepRsaEx
	{
		internal override byte[] Data => StepBytes.Of(StepBytes.Of(Descriptor), Key?.Modulus, Key?.Exponent);
	}

	public partial class StepSignature
	{
		internal override byte[] Data => StepBytes.Of(StepBytes.Of(SignatureDesc.keyA), StepBytes.Of(SignatureDesc.keyB),
			(uint)SignatureDesc.hashType, (uint)SignatureDesc.timeStampSize, KeyA?.Modulus, KeyA?.Exponent, KeyB?.Modulus, KeyB?.Exponent);
	}

	public partial class StepNetLicenceEx
	{
		internal override byte[] Data => StepBytes.Of(new byte[] { Licences.bNetLic, Licences.bRuleId }, BitConverter.GetBytes(Licences.wReserved));
	}

	internal static class StepBytes
	{
		/// <summary>Concatenates byte arrays (null ones are skipped) and uint words.</summary>
		internal static byte[] Of(params object[] parts)
		{
			MemoryStream ms = new MemoryStream();
			foreach (object part in parts)
			{
				byte[] bytes = part is uint word ? BitConverter.GetBytes(word) : part as byte[];
				if (bytes != null) ms.Write(bytes, 0, bytes.Length);
			}
			return ms.ToArray();
		}

		internal static byte[] Of(RsaExDescriptor d) => Of(d.keyIndex, (uint)d.location, (uint)d.mode, d.updateDescr, d.reserved);
	}
}
