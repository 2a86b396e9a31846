/*
 * Subtraction at Level 0, the lowest, so Computer groups chains left to right: 8 - 3 - 1 gives 4.
 */
namespace Lorsanex.MathComputer.Generic
{
    public class Minus : Operator
    {
        public override byte Level
        {
            get { return 0; }
        }

        public override double Compute(double left, double right)
        {
            return left - right;
        }

        public override string Text
        {
            get { return "-"; }
        }
    }
}
