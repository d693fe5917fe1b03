using VbSample;

namespace CsSample
{
    /// <summary>
    /// Opens customers of the VB project at a branch.
    /// </summary>
    public class Branch
    {
        public Customer Open(string name, decimal firstDeposit)
        {
            Customer customer = new Customer(name);
            customer.Deposit(firstDeposit);
            return customer;
        }
    }
}
