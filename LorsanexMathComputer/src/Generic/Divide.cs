/*
 * Level 1 division operator, binding tighter than Plus and Minus; dividing by zero gives infinity
 * or NaN per double arithmetic.
 */
namespace Lorsanex.MathComputer.Generic
{
    public class Divide : Operator
    {
        public override byte Level
        {
            get { return 1; }
        }

        public override double Compute(double left, double right)
        {
            return left / right;
        }

        public override string Text
        {
            get { return "÷"; }
        }
    }
}
