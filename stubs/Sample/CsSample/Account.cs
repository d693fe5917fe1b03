using System;
using System.Collections.Generic;

namespace CsSample
{
    /// <summary>
    /// A bank account with its movements.
    /// </summary>
    [Serializable]
    public class Account
    {
        private readonly List<decimal> _movements = new List<decimal>();
        private string _owner;
        internal static int Opened;

        public Account(string owner)
        {
            _owner = owner;
            Opened++;
        }

        public string Owner
        {
            get { return _owner; }
            set { _owner = value; }
        }

        public decimal Balance
        {
            get
            {
                decimal total = 0;
                foreach (var m in _movements)
                {
                    total += m;
                }
                return total;
            }
        }

        public void Deposit(decimal amount)
        {
            if (amount <= 0)
            {
                throw new ArgumentOutOfRangeException("amount");
            }
            _movements.Add(amount);
        }

        protected virtual bool CanWithdraw(decimal amount)
        {
            return Balance >= amount;
        }
    }
}
