/*
 * Multiplication at Level 1, tied with Divide, so 8 ÷ 2 × 4 is computed left to right as 16.
 */
namespace Lorsanex.MathComputer.Generic
{
    public class Product : Operator
    {
        public override byte Level
        {
            get { return 1; }
        }

        public override double Compute(double left, double right)
        {
            return left * right;
        }

        public override string Text
        {
            get { return "×"; }
        }
    }
}
