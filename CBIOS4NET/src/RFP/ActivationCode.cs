/*
 * Builds activation codes and reads request packets through the driver's RFP calls.
 * MakeActivationCodeCore runs on the ThreadContext's thread, creates a native sequence from the
 * records' map, adds each record after its steps, applies the optional session and private keys,
 * then generates the code and copies it into a managed array. Request.Load releases any earlier
 * request, loads the packet, translates it with the optional keys, and keeps only the base fields
 * the packet marks as present.
 */
using System;

namespace CBIOS4NET.RFP
{
	public unsafe partial class ActivationSequenceBuilder
	{
		/// <summary>
		/// Builds the activation code for a box: the map of the records' data objects, then each
		/// record with its steps (action, handle, payload, parameter), the optional AES keys, and
		/// the code encrypted for the box with the request's keys.
		/// </summary>
		private static Byte[] MakeActivationCodeCore(ThreadContext tc, UInt32 transactionMark, DecryptKeys keys, RijndaelCryptKey keySession, RijndaelCryptKey keyPrivate, ActivationRecord[] records)
		{
			// Off the context's thread, the method re-invokes itself there with the same arguments
			// and returns that result.
			if (tc.InvokeRequired)
				return (Byte[])tc.Invoke(new MakeActivationCodeCoreDeleg(MakeActivationCodeCore), new object[] { tc, transactionMark, keys, keySession, keyPrivate, records });
			byte[] map = CreateMap(records);
			void* seq;
			fixed (byte* m = map)
				CBIOSException.Verify(Module1.RFP_ActSeqCreate(&seq, transactionMark, m, (uint)map.Length));
			// Once the sequence exists, the finally block frees it whether generation succeeds or
			// any Verify throws.
			try
			{
				foreach (ActivationRecord record in records)
				{
					void* rec;
					ActivationRecordEx ex = record as ActivationRecordEx;
					// A null check size is passed as uint.MaxValue.
					CBIOSException.Verify(ex == null ? Module1.RFP_ActSeqRecCreate(&rec, seq, record.AppId)
						: Module1.RFP_ActSeqRecCreateEx(&rec, seq, record.AppId, (uint)ex.UpdateMode, ex.NewRAM1Size, ex.NewRAM2Size, ex.NewRAM3Size,
							ex.CheckRAM1Size ?? uint.MaxValue, ex.CheckRAM2Size ?? uint.MaxValue, ex.CheckRAM3Size ?? uint.MaxValue));
					foreach (ActivationRecordStep step in record)
					{
						// A step with null data is sent as an empty array of length 0.
						byte[] data = step.Data ?? new byte[0];
						fixed (byte* d = data)
							CBIOSException.Verify(Module1.RFP_ActSeqAddStep(rec, (uint)step._actionType, step._handle, d, (uint)data.Length, step._dwParameter));
					}
					// A record joins the sequence only after all its steps are added.
					CBIOSException.Verify(Module1.RFP_ActSeqAddRec(seq, rec));
				}
				if (keySession != null)
					fixed (byte* k = keySession.EncryptionKey, iv = keySession.InitializationVector)
						CBIOSException.Verify(Module1.RFP_ActSeqUpdateKeySession(seq, k, iv));
				if (keyPrivate != null)
					fixed (byte* k = keyPrivate.EncryptionKey, iv = keyPrivate.InitializationVector)
						CBIOSException.Verify(Module1.RFP_ActSeqUpdateKeyPrivate(seq, k, iv));
				byte* code;
				uint size;
				// With null keys both pointers are null, since fixed on a null array yields a null
				// pointer.
				fixed (byte* pub = keys?.RSAUserPublicKey, priv = keys?.RSADistribPrivateKey)
					CBIOSException.Verify(Module1.RFP_GenerateActCode(&code, &size, seq, pub, priv));
				// The driver's size bytes are copied before RFP_Free releases its buffer, so the
				// result is independent of it.
				byte[] result = new byte[size];
				for (int i = 0; i < size; i++) result[i] = code[i];
				Module1.RFP_Free(code);
				return result;
			}
			finally
			{
				Module1.RFP_ActSeqFree(seq);
			}
		}
	}

	public unsafe partial class Request
	{
		/// <summary>
		/// Loads a request packet made by a box and reads its base parameters; those the packet
		/// encrypts are read with the keys.
		/// </summary>
		public void Load(byte[] data, DecryptKeys keys)
		{
			// Clearing first means a failed load leaves no stale handle or fields from the
			// previous request.
			FreeRequest();
			void* h;
			fixed (byte* d = data)
				CBIOSException.Verify(Module1.RFP_LoadRequest(&h, d, (uint)data.Length));
			hRequest = h;
			CbiosDriver.RequestRec r;
			fixed (byte* pub = keys?.RSAUserPublicKey, priv = keys?.RSADistribPrivateKey)
				CBIOSException.Verify(Module1.RFP_TranslateRequestFromHandle(&r, h, pub, priv));
			_mask = (RequestEncryptionMask)r.NotEncryptedMask;
			// CheckMask needs every bit of the pattern in Present; for example, if only
			// REQUEST_USER_ID is set, UserId is read and the other fields stay null.
			_transactionMark = CheckMask(r.Present, (uint)RequestEncryptionMask.REQUEST_TRANS_MARK) ? r.TransactionMark : (uint?)null;
			_userId = CheckMask(r.Present, (uint)RequestEncryptionMask.REQUEST_USER_ID) ? r.UserId : (uint?)null;
			_projectId = CheckMask(r.Present, (uint)RequestEncryptionMask.REQUEST_PROJ_ID) ? r.ProjectId : (uint?)null;
			_userParameter = CheckMask(r.Present, (uint)RequestEncryptionMask.REQUEST_PARAM) ? r.UserParameter : (uint?)null;
		}
	}
}
