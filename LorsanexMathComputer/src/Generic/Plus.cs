/*
 * Addition at Level 0, so any higher-level operator to its right is evaluated first: 2 + 3 × 4
 * gives 14.
 */
namespace Lorsanex.MathComputer.Generic
{
    public class Plus : Operator
    {
        public override byte Level
        {
            get { return 0; }
        }

        public override double Compute(double left, double right)
        {
            return left + right;
        }

        public override string Text
        {
            get { return "+"; }
        }
    }
}
