using System;
using CBIOS4NET.RFP;

namespace CBIOS4NET.RFP
{
        /// <summary>
        ///     A step that will be processed in scope of network licences (enforced + version licences). Modifies state of enforced network licence.
        /// </summary>
        public partial class StepNetLicenceEx : ActivationRecordStep
        {
            private DONetLicenceExData _licences;

            /// <summary>
            /// The licence data object is stored by reference.
            /// </summary>
            public virtual DONetLicenceExData Licences
            {
                get { return _licences; }
                set { _licences = value; }
            }

            public virtual ActionType Action
            {
                get { return _actionType; }
                set
                {
                    // Accepts SET, CLEAR, UNLIMITED and INC. Unlike StepBinding, UNLIMITED is
                    // allowed. Other values throw ArgumentException and keep the current action.
                    switch (value)
                    {
                        case ActionType.DO_SET:
                        case ActionType.DO_CLEAR:
                        case ActionType.DO_UNLIMITED:
                        case ActionType.DO_INC:
                            _actionType = value;
                            break;

                        default:
                            throw new System.ArgumentException("Not allowed");
                    }
                }
            }
        }
    }
