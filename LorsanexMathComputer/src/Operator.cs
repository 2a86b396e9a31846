/*
 * Binary operator base; a higher Level binds tighter in Computer's evaluation.
 */
namespace Lorsanex.MathComputer
{
    public abstract class Operator:Input
    {
        public abstract byte Level { get; }
        public abstract double Compute(double left, double right);
    }
}
