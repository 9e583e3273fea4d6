using System;
using System.Collections.Generic;
using System.Diagnostics;

using CBIOS4NET;


namespace DataProtection {
  public class DPEncryptionKey {
    private Byte[] _keyValue;
    
    public DPEncryptionKey(Byte[] keyValue) {
      KeyValue = keyValue;
    }

    /// keyType 
    public virtual DPEncryptionKeyType KeyType {
      get {
        return DPEncryptionKeyType.RIJNDAEL_256_OFB;
      }
    }
    /// keyValue 
    public virtual Byte[] KeyValue {
      get {
        return _keyValue;
      }
      set {
        // Only 32-byte keys are accepted; any other length throws DPException 770 and keeps the
        // previous value. A null value throws before the check completes.
        if (value.Length != 32) {
          throw new DPException(770);
        }
        _keyValue = value;
      }
    }
  }

  public class ProtectionHelper {
    /// <summary>
    /// A private constructor means no instance can be created from outside the class.
    /// </summary>
    private ProtectionHelper() { }
  }
  
  /// Describes process with filters.
  public class DPProcess : IDisposable {
    internal List<DPFilter> _filters;
    internal Process _process;

    public DPProcess(Process process) {
      _filters = new List<DPFilter>();
      _process = process;
    }

    /// Clean up code called from Dispose.
    private void finalize() {
      // Disposing stops every filter on the process; a failure from the native call propagates out
      // of Dispose.
      StopFiltering();
    }

    /// Adds filter to the given process.
    public void AddFilter(DPFilter filter, UInt32 timeout) {
      // The filter is started before it is registered, so a failed start leaves the list and the
      // filter's back reference untouched.
      filter.Start(this, timeout);
      this._filters.Add(filter);
      filter._process = this;
    }

    /// Suspends all filters associated with the process.
    public void SuspendFiltering() {
      // Acts on every filter of the process by its id, including filters not held in this list.
      DPException.Verify(Module1.IXBELIA_DP_SuspendAllFilters((uint)_process.Id));
    }
    /// Resumes all filters associated with the process.
    public void ResumeFiltering() {
      DPException.Verify(Module1.IXBELIA_DP_ResumeAllFilters((uint)_process.Id));
    }
    /// Stops all filters associated with the process.
    public void StopFiltering() {
      // The native stop runs first; if it fails, Verify throws and the local filters keep their
      // handles.
      DPException.Verify(Module1.IXBELIA_DP_StopAllFilters((uint)_process.Id));
      int i = 0;
      if (0 < _filters.Count)
      {
          do
          {
              // A zero handle is what IsActive reads as inactive, so later Stop or Suspend calls
              // on these filters throw 769.
              _filters[i].filterHandle = 0;
              _filters[i]._process = null;
              i++;
          }
          while (i < _filters.Count);
      }
      _filters.Clear();
    }

    /// <summary>
    /// Only the explicit Dispose path stops filters; no finalizer is declared, so an undisposed
    /// process leaves its filters running.
    /// </summary>
    protected virtual void Dispose(bool disposing) {
      if (disposing) {
        finalize();
      }
    }
    public void Dispose() {
      Dispose(true);
      GC.SuppressFinalize(this);
    }
  }

  /// Describes encrypting filter.
  public partial class DPFilter : IDisposable {
    protected DPEncryptionKey _key;
    protected String _encryptedFile;
    protected Boolean _createSignature;
    protected String _signatureFile;
      
    internal UInt32 filterHandle;
    internal DPProcess _process;

    /// encryptedFile  
    /// encrKey  
    /// signatureFile  
    public DPFilter(String encryptedFile, DPEncryptionKey encrKey, String signatureFile) {
      filterHandle = 0;
      _process = null;
      _encryptedFile = encryptedFile;
      _key = encrKey;
      _createSignature = true;
      _signatureFile = signatureFile;
    }

    /// encryptedFile  
    /// encrKey  
    public DPFilter(String encryptedFile, DPEncryptionKey encrKey) {
      filterHandle = 0;
      _process = null;
      _encryptedFile = encryptedFile;
      _createSignature = false;
      _key = encrKey;
    }

    /// Stops this filter if it is active.
    private void StopIfActive() {
      // Stop throws when the filter is inactive, so this guard keeps the call from failing.
      if ( IsActive ) {
        Stop(1000);
      }
    }

    /// <summary>
    /// The copy gets a zero handle and no process, so it is inactive and can be added to a process
    /// separately.
    /// </summary>
    public DPFilter Clone() {
      if ( _createSignature ) {
        return new DPFilter(_encryptedFile, _key, _signatureFile);
      }

      return new DPFilter(_encryptedFile, _key);
    }

    /// Shows whether this filter is started in some process or not.
    public virtual Boolean IsActive {
      get {
        Boolean r;

        // A handle of zero means the filter is not started; any other value means it is active.
        if ( 0 == filterHandle ) {
          r = false;
        }
        else {
          r = true;
        }

        return r;
      }
    }

    /// Suspends this filter with the given timeout.
    /// <param name="timeout">For this time filter's state is switched to "Suspending" mode. The filter doesn't
    /// encrypt any files while it is in this mode.
    /// It is treated as obsolete if neither <code>resume</code> nor <code>stop</code> is called within this
    /// time.</param>
    public void Suspend(UInt32 timeout) {
      if ( IsActive ) {
        DPException.Verify(Module1.IXBELIA_DP_SuspendFiltering(filterHandle, timeout));
      }
      else {
        throw new DPException(769);
      }
    }
    
    /// Resumes this filter if it is suspended.
    public void Resume() {
      if ( IsActive ) {
        DPException.Verify(Module1.IXBELIA_DP_ResumeFiltering(filterHandle));
      }
      else {
        throw new DPException(769);
      }
    }

    /// Stops this filter with the given timeout. Filter is guaranteed to encrypt
    /// all pending files before it actually is stopped. Timeout value should
    /// be carefully chosen.
    /// <param name="timeout"> For this time filter's state is switched to "Stopping" mode. The filter doesn't
    /// encrypt any files while it is in this mode.
    /// It is treated as obsolete if it is not stopped within this time.
    /// <code>DPException</code> is thrown in this case.</param>
    public void Stop(UInt32 timeout) {
      if ( IsActive ) {
        DPException.Verify(Module1.IXBELIA_DP_StopFiltering(filterHandle, timeout));
        // Unregisters from the owning process so that StopFiltering later does not touch this
        // filter again.
        this._process._filters.Remove(this);
        this._process = null;
        filterHandle = 0;
      }
      else {
        throw new DPException(769);
      }
    }

    protected virtual void Dispose(bool disposing) {
      if (disposing) {
        if ( IsActive ) {
          // Disposing stops an active filter with a 1000 ms timeout; an inactive filter is left
          // alone, so Dispose does not throw 769.
          Stop(1000);
        }
      }
    }
    public void Dispose() {
      Dispose(true);
      GC.SuppressFinalize(this);
    }
  }
}
