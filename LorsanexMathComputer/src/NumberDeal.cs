/*
 * Base for postfix tokens that Computer applies to the value before them.
 */
namespace Lorsanex.MathComputer
{
    public abstract class NumberDeal:Input
    {
        public abstract double Compute(double value);
    }
}
