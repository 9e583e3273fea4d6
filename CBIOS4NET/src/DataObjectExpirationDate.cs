using System;
namespace CBIOS4NET
{
    /// <summary>
    /// Expiration date data object. Can be used to create expirable application.
    /// </summary>
    public partial class DataObjectExpirationDate : DataObject
    {
        /// <summary>
        /// Initializes an instance of the CBIOS4NET.DataObjectExpirationDate class.
        /// </summary>
        /// <param name="handle">Data object handle.</param>
        /// <param name="ram">RAM number in which the data object is placed.</param>
        /// <param name="offset">Byte offset to the first byte in the RAM segment.</param>        
        public DataObjectExpirationDate(UInt32 handle, RAM ram, UInt32 offset)
            : base(handle, ram, DataObjectType.DOExpirationDate, offset)
        {
        }

        /// <summary>
        /// Sets the expiration date.
        /// </summary>
        public virtual DateTime ExpirationDate
        {
            set
            {
                // Null password; only a segment with no write protection accepts this.
                SetExpirationDate(value, (String)null);
            }
        }

        /// <summary>
        /// Verify if data object is not expired.
        /// </summary>
        /// <returns>Returns True if the DO is not expired; otherwise false.</returns>
        /// <exception cref="CBIOS4NET.CBIOSException">Thrown when verification failed.</exception>         
        [Obsolete("Verify without specifying password is deprecated", false)]
        public bool Verify()
        {
            // A null password; the box decides whether it may read the object without one.
            return Verify((String)null);
        }

        /// <summary>
        /// Removes an expiration limit.
        /// </summary>
        [Obsolete("Unlimited without specifying password is deprecated", false)]
        public void Unlimited()
        {
            Unlimited((String)null);
        }

        /// <summary>
        /// Increases the expiration date. Increase by 1 day the expiration date of the data object.
        /// The DO has to Verify OK before.
        /// </summary>
        /// <exception cref="CBIOS4NET.CBIOSException">Thrown when target RAM segment is not accessible with provided password.</exception>
        public void Inc(byte[] password)
        {
            // A single day is passed as days = 1 to the overload with a count.
            Inc(1, password);
        }


        /// <summary>
        /// Increases the expiration date. Increase by 1 day the expiration date of the data object.
        /// The DO has to Verify OK before.
        /// </summary>
        /// <param name="password">If RAM segment is protected for reading or writing,the password must match the afore defined readpassword 
        /// or writepassword respectively. This string password to be converted to UTF8 format before passing to all the key related functions such as
        /// Encrypt/Decrypt, SetKey, UpdateKeySession and when setting the passwords with SetPassword.String is zero-limited.</param>
        /// <exception cref="CBIOS4NET.CBIOSException">Thrown when target RAM segment is not accessible with provided password.</exception>
        public void Inc(string password)
        {
            // Same one-day step as the byte password overload.
            Inc(1, password);
        }

        /// <summary>
        /// Increases the expiration date. Increase to the specified number of days the 
        /// expiration date of the data object.The DO has to Verify OK before.
        /// </summary>
        /// <param name="days">Number of days</param>
        [Obsolete("Inc without specifying password is deprecated", false)]
        public void Inc(UInt32 days)
        {
            // The day count goes through unchanged with a null password.
            Inc(days, (String)null);
        }

        /// <summary>
        /// Increases the expiration date. Increase by 1 day the 
        /// expiration date of the data object.The DO has to Verify OK before.
        /// </summary>
        [Obsolete("Inc without specifying password is deprecated", false)]
        public void Inc()
        {
            Inc(1, (String)null);
        }

        /// <summary>
        /// Decreases the expiration date. Decrease by 1 day the expiration date of the data object.
        /// The DO has to Verify OK before.
        /// </summary>
        /// <exception cref="CBIOS4NET.CBIOSException">Thrown when target RAM segment is not accessible with provided password.</exception>
        public void Dec(byte[] password)
        {
            // One-day decrement through the count overload.
            Dec(1, password);
        }

        /// <summary>
        /// Decreases the expiration date. Decrease by 1 day the expiration date of the data object.
        /// The DO has to Verify OK before.
        /// </summary>
        /// <param name="password">If RAM segment is protected for reading or writing,the password must match the afore defined readpassword 
        /// or writepassword respectively. This string password to be converted to UTF8 format before passing to all the key related functions such as
        /// Encrypt/Decrypt, SetKey, UpdateKeySession and when setting the passwords with SetPassword.String is zero-limited.</param>
        /// <exception cref="CBIOS4NET.CBIOSException">Thrown when target RAM segment is not accessible with provided password.</exception>
        public void Dec(string password)
        {
            // Same one-day step as the byte password overload.
            Dec(1, password);
        }

        /// <summary>
        /// Decreases the expiration date. Decrease by specified number of days the 
        /// expiration date of the data object.The DO has to Verify OK before
        /// </summary>
        /// <param name="days">Number of days</param>
        [Obsolete("Dec without specifying password is deprecated", false)]
        public void Dec(UInt32 days)
        {
            // A null password works only where the segment is not protected.
            Dec(days, (String)null);
        }

        /// <summary>
        /// Decreases the expiration date. Decrease by 1 day the expiration date of the data object.
        /// The DO has to Verify OK before.
        /// </summary>
        [Obsolete("Dec without specifying password is deprecated", false)]
        public void Dec()
        {
            Dec(1, (String)null);
        }


        /// <summary>
        /// Clears an expiration date.
        /// </summary>
        [Obsolete("Clear without specifying password is deprecated", false)]
        public void Clear()
        {
            // No password is given, so a protected segment is expected to refuse.
            Clear((String)null);
        }

        private delegate void __tc_ClearByte_deleg(byte[] password);
        private delegate void __tc_Clear_deleg(string password);
        private delegate void __tc_DecByte_deleg(uint days, byte[] password);
        private delegate void __tc_Dec_deleg(uint days, string password);
        private delegate uint __tc_GetDaysLeft_deleg();
        private delegate DateTime __tc_GetExpirationDate_deleg();
        private delegate void __tc_IncByte_deleg(uint days, byte[] password);
        private delegate void __tc_Inc_deleg(uint days, string password);
        private delegate void __tc_SetExpirationDateByte_deleg(DateTime value, byte[] password);
        private delegate void __tc_SetExpirationDate_deleg(DateTime value, string password);
        private delegate void __tc_UnlimitedByte_deleg(byte[] password);
        private delegate void __tc_Unlimited_deleg(string password);
        private delegate bool __tc_VerifyByte_deleg(byte[] password);
        private delegate bool __tc_Verify_deleg(string password);

    }
}
