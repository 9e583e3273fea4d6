/*
 * Public class with only an empty constructor and no state.
 */
using System;
using System.Windows.Forms;
using System.Security.Cryptography;

namespace CBIOS4NET.RFP {
	public class Activator {
		public Activator() {
		}
	}
}
