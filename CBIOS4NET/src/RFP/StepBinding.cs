using System;
using CBIOS4NET.RFP;

namespace CBIOS4NET.RFP
{
		/// <summary>
		/// A step that will be processed in scope of group licence. Modifies state of binding licence.
		/// </summary>
        public class StepBinding : ActivationRecordStep
        {
            private byte[] _data;

            /// <summary>
            /// The array is stored by reference, not copied.
            /// </summary>
            public virtual byte[] Activation
            {
                get { return _data; }
                set { _data = value; }
            }

            public virtual ActionType Action
            {
                get { return _actionType; }
                set
                {
                    // Only SET, INC and CLEAR are accepted. Any other value throws
                    // ArgumentException and leaves the current action unchanged.
                    switch (value)
                    {
                        case ActionType.DO_SET:
                        case ActionType.DO_INC:
                        case ActionType.DO_CLEAR:
                            _actionType = value;
                            break;

                        default:
                            throw new System.ArgumentException("Not allowed");
                    }
                }
            }

            internal override byte[] Data
            {
                // Reading Data has a side effect. For INC with activation data present, the step
                // parameter is set to 1; otherwise the parameter is left as it is.
                get
                {
                    // no activation parameter to be used in SET/CLEAR/UNLIMITED combinations.
                    if (_actionType == ActionType.DO_INC && _data != null)
                    {
                        _dwParameter = 1;
                    }

                    return _data;
                }
            }
        }
    }
