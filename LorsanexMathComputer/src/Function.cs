/*
 * Base for one-argument tokens that Computer applies to the following operand.
 */
namespace Lorsanex.MathComputer
{
    public abstract class Function:Input
    {
        public abstract double Compute(double value);
    }
}
