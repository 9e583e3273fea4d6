using System;
using System.Runtime.InteropServices;
using System.Diagnostics.CodeAnalysis;

namespace CBIOS4NET
{
    /// <summary>
    /// Interface has to be implemented by all data objects which support ability to
    /// be verified (Data Objects:
    /// <see cref="CBIOS4NET.Protection.v1.DOExpirationDate"/>,
    /// <see cref="CBIOS4NET.Protection.v1.DOExpirationDateEx"/>,
    /// <see cref="CBIOS4NET.Protection.v1.DONumberOfDays"/>,
    /// <see cref="CBIOS4NET.Protection.v1.DOTimeAllowed"/>,
    /// <see cref="CBIOS4NET.Protection.v1.DORunCounter"/>).
    /// This does not allow you to call verification on data objects
    /// like <see cref="CBIOS4NET.Protection.v1.DOSignature"/>,
    /// <see cref="CBIOS4NET.Protection.v1.DODWORD"/>,
    /// <see cref="CBIOS4NET.Protection.v1.DOPasswordHash"/>. 
    /// Execution of Verify method will subtract cost amount defined in RFP.                
    /// </summary>
    public interface IDOVerifiable
		{
			/// <summary>
			/// Executes verification of Data Object with passed string password
			/// </summary>
			/// <param name="password">Password that will be used in verification process</param>
      [return: MarshalAs(UnmanagedType.U1)]
			bool Verify(string password);

			/// <summary>
			/// Executes verification of Data Object with passed passwprd as byte array.
			/// </summary>
			/// <param name="password"> Password that will be used in verification process.</param>
      [return: MarshalAs(UnmanagedType.U1)]
			bool Verify(byte[] password);

			/// <summary>
			/// Executes verification of Data Object without password.
			/// </summary>
      [return: MarshalAs(UnmanagedType.U1)]
      bool Verify();
		}

    /// <summary>
    /// Interface is to be implemented by all data objects which allow sales control. Execution of 
    /// Inc method will add cost amount defined in RFP.
    /// </summary>
    public interface IDOIncrementable
		{
			/// <summary>
			/// Executes increment of data object with passed certificate and passwprd as string
			/// </summary>
			/// <param name="signature"></param>
			/// <param name="password">Password that will be used in verification process.</param>
			void Inc(byte[] signature, string password);

			/// <summary>
			/// Executes increment of data object with passed certificate and passwprd as string
			/// </summary>
			/// <param name="signature"></param>
			/// <param name="password">Password that will be used in verification process.</param>
			void Inc(byte[] signature, byte[] password);

			/// <summary>
			/// Executes increment of data object with passed certificate.
      /// </summary>
      /// <param name="signature">Specifies signature of the data object.</param>
      /// <seealso cref="CBIOS4NET.SignatureData"/>
			void Inc(byte[] signature);
		}

    /// <summary>
    /// Object allow usage count to be decremented when using an application or part of an application.
    /// The interface has to be implemented by all data objects which allow time or NumberOfDays usage control.
    /// (See description for: <see cref="CBIOS4NET.Protection.v1.DONumberOfDays"/>)
    /// Execution of Dec method will subtract cost amount defined in RFP.
    /// </summary>
    public interface IDODecrementable
		{
			/// <summary>
			/// Executes decrement of Data Object
			/// </summary>
			/// <param name="password">Password that will be used in verification process</param>
			void Dec(string password);

			/// <summary>
			/// Executes decrement of Data Object
			/// </summary>
			/// <param name="password">Password that will be used in verification process</param>
			void Dec(byte[] password);

			/// <summary>
			/// Executes decrement of Data Object
			/// </summary>
			void Dec();
		}

    /// <summary>
    /// Object allow turning off time based usage limitation. 
    /// The interface has to be implemented by all data objects which allow time-based usage control 
    /// (<see cref="CBIOS4NET.Protection.v1.DONumberOfDays"/>, 
    /// <see cref="CBIOS4NET.Protection.v1.DOTimeAllowed"/>, 
    /// <see cref="CBIOS4NET.Protection.v1.DOExpirationDate"/>, 
    /// <see cref="CBIOS4NET.Protection.v1.DOExpirationDateEx"/>).
    /// </summary>
    public interface IDOUnlimitable
		{
			/// <summary>
			/// Turns off usage control of the Data Object.
			/// </summary>
			/// <param name="signature">Specifies Signature data object.</param>
			/// <param name="password">Password that will be used in verification process</param>
			void Unlimited(byte[] signature, string password);

			/// <summary>
			/// Executes turn off of decrementation Data Object using passed certificate and password as an array of bytes.
			/// </summary>
			/// <param name="signature">Specifies Signature data object.</param>
			/// <param name="password">Password that will be used in verification process</param>
			void Unlimited(byte[] signature, byte[] password);

			/// <summary>
			/// Executes turn off of decrementation Data Object using passed certificate and password as an array of bytes.
			/// </summary>
			/// <param name="signature">Specifies Signature data object.</param>
			void Unlimited(byte[] signature);
		}

    /// <summary>
    /// Object allow usage count to be reset. 
    /// The interface has to be implemented by all data objects which allow usage control
    /// </summary>
    /// <remarks>
    /// Numbers supported: <see cref="CBIOS4NET.Protection.v1.DOExpirationDate"/>, 
    /// <see cref="CBIOS4NET.Protection.v1.DOExpirationDateEx"/>, 
    /// <see cref="CBIOS4NET.Protection.v1.DONumberOfDays"/>, 
    /// <see cref="CBIOS4NET.Protection.v1.DOTimeAllowed"/>,
    /// <see cref="CBIOS4NET.Protection.v1.DORunCounter"/>
    /// </remarks>
    public interface IDOClearable
		{
			/// <summary>
			/// Executes clear of Data Object
			/// </summary>
			/// <param name="password">Password that will be used in verification process</param>
			void Clear(string password);

			/// <summary>
			/// Executes clear of Data Object
			/// </summary>
			/// <param name="password">Password that will be used in verification process</param>
			void Clear(byte[] password);

			/// <summary>
			/// Executes clear of Data Object
			/// </summary>
			void Clear();
		}
}
