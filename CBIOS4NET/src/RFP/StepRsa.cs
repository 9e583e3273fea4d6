/*
 * Activation record step carrying a CBU2RSAKey; its Action accepts only DO_SET or DO_CLEAR, and
 * any other ActionType makes the setter throw ArgumentException without changing the inherited
 * _actionType.
 */
using System;

namespace CBIOS4NET.RFP
{
    public partial class StepRsa : ActivationRecordStep
    {
        private CBU2RSAKey _key;

        public virtual CBU2RSAKey Key
        {
            get { return _key; }
            set { _key = value; }
        }

        public virtual ActionType Action
        {
            get
            {
                return _actionType;
            }
            set
            {
                switch (value)
                {
                    case ActionType.DO_SET:
                    case ActionType.DO_CLEAR:
                        _actionType = value;
                        break;

                    default:
                        throw new System.ArgumentException("Not allowed");
                }
            }
        }
    }
}
