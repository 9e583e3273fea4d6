/*
 * Defines activation record steps that each carry keys, descriptors or dates for one record entry.
 * The AES, extended RSA, extended AES and signature steps hold their values in plain properties
 * and accept only DO_SET or DO_CLEAR as their action. The private and session AES steps and the
 * extended expiration step override Data to turn their contents into the byte payload. For the
 * expiration step, the action chooses between a date text and a day count.
 */
using System;
using System.Collections.Generic;
using System.Text;


namespace CBIOS4NET.RFP {

  /// STEP_AES
  public partial class StepAes : ActivationRecordStep {
    CBU2AESKey _key;
    public virtual CBU2AESKey Key {
      get { return _key; }
      set { _key = value; }
    }
    public virtual ActionType Action {
      get { return _actionType; }
      set {
        // Only DO_SET and DO_CLEAR are stored; any other value throws ArgumentException and leaves
        // the previous action in place.
        switch (value) {
          case ActionType.DO_SET:
          case ActionType.DO_CLEAR: {
              _actionType = value;
              break;
            }
          default: {
              throw new ArgumentException("Not allowed");
            }
        }
      }
    }
  }

  /// STEP_AES_PRIVATE
  public class StepAesPrivate : ActivationRecordStep {
    RijndaelCryptKey _key;
    public virtual RijndaelCryptKey Key {
      get { return _key; }
      set { _key = value; }
    }
    internal override Byte[] Data {
      get {
        // The null check runs before any length is read, so a missing key gives this message
        // rather than a NullReferenceException; despite the wording, Action is not consulted.
        if (_key == null) {
          throw new ArgumentException("Key should be specified " + "with Action = ActionType.DO_SET");
        }
        int keyLength = _key.EncryptionKey.Length;
        // The payload is the encryption key followed directly by the initialization vector; a
        // 32-byte key and 16-byte vector give 48 bytes, with the key at 0–31 and the vector at
        // 32–47.
        Byte[] result = new Byte[keyLength + _key.InitializationVector.Length];
        _key.EncryptionKey.CopyTo(result, 0);
        _key.InitializationVector.CopyTo(result, _key.EncryptionKey.Length);
        return result;
      }
    }
  }

  /// STEP_AES_SESSION
  public class StepAesSession : ActivationRecordStep {
    RijndaelCryptKey _key;
    public virtual RijndaelCryptKey Key {
      get { return _key; }
      set { _key = value; }
    }
    internal override Byte[] Data {
      get {
        // The same key-then-vector layout as the private step, so both steps produce payloads of
        // identical shape from the same key object.
        if (_key == null) {
          throw new ArgumentException("Key should be specified " + "with Action = ActionType.DO_SET");
        }
        int keyLength = _key.EncryptionKey.Length;
        Byte[] result = new Byte[keyLength + _key.InitializationVector.Length];
        _key.EncryptionKey.CopyTo(result, 0);
        _key.InitializationVector.CopyTo(result, _key.EncryptionKey.Length);
        return result;
      }
    }
  }

  /// STEP_RSA_EXT
  public partial class StepRsaEx : ActivationRecordStep {
    CBU2RSAKey _key;
    RsaExDescriptor _desc;
    /// key  
    public virtual CBU2RSAKey Key {
      get { return _key; }
      set { _key = value; }
    }
    public virtual RsaExDescriptor Descriptor {
      get { return _desc; }
      set { _desc = value; }
    }
    /// action  
    public virtual ActionType Action {
      get { return _actionType; }
      set {
        // Same restriction as the AES step: any action other than DO_SET or DO_CLEAR is rejected
        // before it is stored.
        switch (value) {
          case ActionType.DO_SET:
          case ActionType.DO_CLEAR: {
              _actionType = value;
              break;
            }
          default: {
              throw new System.ArgumentException("Not allowed");
            }
        }
      }
    }
  }

  /// STEP_AES_EXT
  public partial class StepAesEx : ActivationRecordStep {
    CBU2AESKey _key;
    AesExDescriptor _desc;
    /// key  
    public virtual CBU2AESKey Key {
      get { return _key; }
      set { _key = value; }
    }
    public virtual AesExDescriptor Descriptor {
      get { return _desc; }
      set { _desc = value; }
    }
    /// action  
    public virtual ActionType Action {
      get { return _actionType; }
      set {
        switch (value) {
          case ActionType.DO_SET:
          case ActionType.DO_CLEAR: {
              _actionType = value;
              break;
            }
          default: {
              throw new System.ArgumentException("Not allowed");
            }
        }
      }
    }
  }




  /// STEP_SIGNATURE
  public partial class StepSignature : ActivationRecordStep {
    CBU2RSAKey _keyA;
    CBU2RSAKey _keyB;
    SignatureData _signatureData;
    /// key A  
    public virtual CBU2RSAKey KeyA {
      get { return _keyA; }
      set { _keyA = value; }
    }
    /// key B  
    public virtual CBU2RSAKey KeyB {
      get { return _keyB; }
      set { _keyB = value; }
    }
    /// signature descriptor  
    public virtual SignatureData SignatureDesc {
      get { return _signatureData; }
      set { _signatureData = value; }
    }
    /// action  
    public virtual ActionType Action {
      get { return _actionType; }
      set {
        switch (value) {
          case ActionType.DO_SET:
          case ActionType.DO_CLEAR: {
              _actionType = value;
              break;
            }
          default: {
              throw new System.ArgumentException("Not allowed");
            }
        }
      }
    }
  }

  /// STEP_EXPIRATION_DATE_EX
  public class StepExpirationDateEx : StepExpirationDate {
    System.Nullable<DateTime> _timeStamp;
    public StepExpirationDateEx()
      : base() {
      // This runs after the base constructor, so the extended data object type replaces whatever
      // type the base assigned.
      _doType = DataObjectType.DOExpirationDateEx;
    }
    /// timeStamp  
    public virtual System.Nullable<DateTime> TimeStamp {
      get { return _timeStamp; }
      set { _timeStamp = value; }
    }
    internal override Byte[] Data {
      get {
        Byte[] result;
        // DO_SET sends a date text; any other action sends the day count instead.
        if (Action == ActionType.DO_SET) {
          IFormatProvider cultureEnGb = new System.Globalization.CultureInfo("en-GB", true);
          // A null TimeStamp is replaced by the local time at the moment Data is read, so two
          // reads can produce different payloads.
          DateTime ts = TimeStamp == null ? DateTime.Now : TimeStamp.Value;
          // The fixed en-GB culture keeps English month abbreviations and the 24-hour pattern
          // regardless of the thread's current culture.
          String eds = ExpirationDate.ToString("dd MMM yyyy HH:mm:ss", cultureEnGb);
          String tss = ts.ToString("dd MMM yyyy", cultureEnGb);
          // The payload is ASCII "expiration, timestamp", where only the expiration part carries a
          // time of day; the parameter is zeroed for this form.
          result = System.Text.Encoding.ASCII.GetBytes(String.Format("{0}, {1}", eds, tss));
          _dwParameter = 0;
        } else {
          // Without a day count the payload is an empty array; otherwise it is the four bytes of
          // the uint in the machine's byte order.
          if (DaysCount == null)
            result = new Byte[0];
          else {
            uint dc = DaysCount.Value;
            result = BitConverter.GetBytes(dc);
          }
        }
        return result;
      }
    }
  }
}
