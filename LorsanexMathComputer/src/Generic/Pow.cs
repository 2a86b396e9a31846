/*
 * Exponent operator at Level 2, the highest, so 2 × 3 ^ 2 gives 18; the result comes from
 * Math.Pow.
 */
using System;

namespace Lorsanex.MathComputer.Generic
{
    public class Pow : Operator
    {
        public override byte Level
        {
            get { return 2; }
        }

        public override double Compute(double left, double right)
        {
            return Math.Pow(left, right);
        }

        public override string Text
        {
            get { return "^"; }
        }
    }
}
